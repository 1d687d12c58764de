' Exposes a grid layout's properties and rebinds it to data, mostly through sub-objects that are
' created on first read and whose SubObjectPropChanged events are all routed to the layout's
' shared SubObjectPropChangeHandler, so changes inside children reach the layout. Each persisted
' setting has a ShouldSerializeX and ResetX pair for the designer. The aggregate ShouldSerialize
' ORs the checks together, and Reset calls the resets in sequence while _initializingAllSubItems
' is raised. Binding runs from ListManagerUpdated, which trims the bands to band zero, may drill
' into a single child list and binds band zero; ApplyLoadedBands then copies bands captured
' through BandsSerializer onto the live Bands, dirties cached metrics and fires InitializeLayout
' once. The selection strategy providers prefer the override's strategy and otherwise use a
' SelectionStrategyExtended instance cached on the layout for each kind.
#Region "Imports"

Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Win

#End Region

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGridLayout
        Inherits KeyedSubObjectBase
        Implements ISelectionStrategyProvider

#Region "Implementation Code"


#Region "Private Variables"


        ' ViewStyle
        '

        ' ViewStyleBand
        '

        ' Borderstyle
        '

        ' InterBandSpacing
        '

        Private appearanceHolders_ As AppearanceHolder()







#End Region ' Private Variables


#Region "Properties"


        ''' <summary>
        ''' Creates the holder slot for the index on first use and subscribes it to the change
        ''' handler only at creation, so repeated calls don't stack handlers. Every call reattaches
        ''' the holder to the layout's Appearances pool, which forces that pool into existence,
        ''' before returning the holder's appearance. Because the holder is created here, calling
        ''' this just to read a value leaves an allocated slot behind.
        ''' </summary>
        Friend Function GetAppearance(ByVal index As LayoutAppearanceIndex) As AppearanceBase

            If Me.AppearanceHolders(index) Is Nothing Then
                Me.AppearanceHolders(index) = New AppearanceHolder()

                AddHandler Me.appearanceHolders_(index).SubObjectPropChanged, _
                    Me.SubObjectPropChangeHandler
            End If

            Me.AppearanceHolders(index).Collection = Me.Appearances

            Return Me.AppearanceHolders(index).Appearance
        End Function

        ''' <summary>
        ''' Holder creation works as in GetAppearance. If the same appearance reference is assigned
        ''' again, nothing is written and no notification is raised. Otherwise the pool is attached
        ''' before the appearance is assigned. The change is then announced under the property id
        ''' that AppearancePropIds maps from the index, so each slot reports as its own property.
        ''' </summary>
        Private Sub SetAppearance(ByVal index As LayoutAppearanceIndex, ByVal appearance As AppearanceBase)
            If Me.AppearanceHolders(index) Is Nothing Then
                Me.AppearanceHolders(index) = New AppearanceHolder()

                AddHandler Me.appearanceHolders_(index).SubObjectPropChanged, _
                    Me.SubObjectPropChangeHandler
            End If

            If Not appearance Is Me.AppearanceHolders(index).Appearance Then

                Me.AppearanceHolders(index).Collection = Me.Appearances
                Me.AppearanceHolders(index).Appearance = appearance

                Me.NotifyPropChange(AppearancePropIds(index), Nothing)
            End If

        End Sub

        ''' <summary>
        ''' True only when this exact instance is the grid's DisplayLayout. A layout with no grid,
        ''' or another layout object belonging to the same grid, reports False.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property IsDisplayLayout() As Boolean
            Get
                Return ((Me._grid IsNot Nothing) AndAlso (Me Is Me._grid.DisplayLayout))
            End Get
        End Property

        ''' <summary>
        ''' Reference check against the grid's PrintLayout. BorderStyleResolved relies on it to pick
        ''' a Solid default border when printing.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsPrintLayout() As Boolean
            Get
                Return Me._grid IsNot Nothing AndAlso Me Is Me._grid.PrintLayout
            End Get
        End Property

        ''' <summary>
        ''' Gives the data area element's rectangle inside its borders. Before that element exists
        ''' it gives Rectangle.Empty, so callers test IsEmpty rather than checking for Nothing.
        ''' </summary>
        Friend ReadOnly Property DataArea() As Rectangle
            Get
                Dim elem As UIElement = Me.DataAreaElement
                Return If(elem IsNot Nothing, elem.RectInsideBorders, Rectangle.Empty)
            End Get
        End Property

        ''' <summary>
        ''' Fixed border style for splitter bars, and the only input to the border part of
        ''' SplitterBarWidth.
        ''' </summary>
        Friend ReadOnly Property BorderStyleSplitter() As UIElementBorderStyle
            Get
                Return UIElementBorderStyle.Raised
            End Get
        End Property

        ''' <summary>
        ''' The width is a fixed 3-pixel bar plus the splitter border's thickness on both sides. For
        ''' example, a thickness of 2 gives 3 + 2 * 2 = 7 pixels.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property SplitterBarWidth() As Integer
            Get
                Dim borderThickness As Integer = Me.GetBorderThickness(Me.BorderStyleSplitter)
                Dim barWidth As Integer = 3
                Return barWidth + 2 * borderThickness
            End Get
        End Property

#End Region ' Properties


#Region "Methods"


        ''' <summary>
        ''' Returns True at the first sub-property that reports something to persist, so the layout
        ''' is written when any one of them differs from its default. This list and Reset are kept
        ''' separately: Key and Tag appear only here, and FilterOperatorsValueList only in Reset. A
        ''' new persisted property needs an entry in both.
        ''' </summary>
        Protected Friend Function ShouldSerialize() As Boolean

            Return Me.ShouldSerializeAddNewBox() _
                                    OrElse Me.ShouldSerializeAppearance() _
                                    OrElse Me.ShouldSerializeAppearances() _
                                    OrElse Me.ShouldSerializeBands() _
                                    OrElse Me.ShouldSerializeBorderStyleCaption() _
                                    OrElse Me.ShouldSerializeCaptionAppearance() _
                                    OrElse Me.ShouldSerializeColScrollRegions() _
                                    OrElse Me.ShouldSerializeBorderStyle() _
                                    OrElse Me.ShouldSerializeInterBandSpacing() _
                                    OrElse Me.ShouldSerializeKey() _
                                    OrElse Me.ShouldSerializeMaxColScrollRegions() _
                                    OrElse Me.ShouldSerializeMaxRowScrollRegions() _
                                    OrElse Me.ShouldSerializeOverride() _
                                    OrElse Me.ShouldSerializeRowConnectorColor() _
                                    OrElse Me.ShouldSerializeRowConnectorStyle() _
                                    OrElse Me.ShouldSerializeRowScrollRegions() _
                                    OrElse Me.ShouldSerializeScrollbars() _
                                    OrElse Me.ShouldSerializeTabNavigation() _
                                    OrElse Me.ShouldSerializeTag() _
                                    OrElse Me.ShouldSerializeValueLists() _
                                    OrElse Me.ShouldSerializeViewStyle() _
                                    OrElse Me.ShouldSerializeViewStyleBand() _
                                    OrElse Me.ShouldSerializeAutoFitStyle() _
                                    OrElse Me.ShouldSerializeAppearanceHolders() _
                                    OrElse Me.ShouldSerializeScrollBarLook() _
                                    OrElse Me.ShouldSerializeScrollStyle() _
                                    OrElse Me.ShouldSerializeMaxBandDepth() _
                                    OrElse Me.ShouldSerializePriorityScrolling() _
                                    OrElse Me.ShouldSerializeFilterDropDownButtonImage() _
                                    OrElse Me.ShouldSerializeFilterDropDownButtonImageActive() _
                                    OrElse Me.ShouldSerializeSummaryButtonImage() _
                                    OrElse Me.ShouldSerializeUseFixedHeaders() _
                                    OrElse Me.ShouldSerializeFixedHeaderOnImage() _
                                    OrElse Me.ShouldSerializeFixedHeaderOffImage() _
                                    OrElse Me.ShouldSerializeFixedRowOnImage() _
                                    OrElse Me.ShouldSerializeFixedRowOffImage() _
                                    OrElse Me.ShouldSerializeColumnScrollbarSmallChange() _
                                    OrElse Me.ShouldSerializeScrollBounds() _
                                    OrElse Me.ShouldSerializeLoadStyle() _
                                    OrElse Me.ShouldSerializeCaptionVisible() _
                                    OrElse Me.ShouldSerializeNewColumnLoadStyle() _
                                    OrElse Me.ShouldSerializeNewBandLoadStyle() _
                                    OrElse Me.ShouldSerializeGroupByBox()

        End Function

        ''' <summary>
        ''' Returns each sub-property to its default in the order listed, starting with GroupByBox.
        ''' Subscribers to change notifications can read _initializingAllSubItems to tell that a
        ''' bulk reset is running. Resets that go through property setters, such as BorderStyle and
        ''' InterBandSpacing, raise their notifications while the flag is up.
        ''' </summary>
        Public Sub Reset()
            ' We can get a flurry of notifications when layout or one of its child
            ' properties is reset. So indicate the start of this process.
            '
            Me._initializingAllSubItems = True

            Me.ResetGroupByBox()
            Me.ResetAddNewBox()
            Me.ResetAppearance()
            Me.ResetAppearanceHolders()
            Me.ResetAutoFitStyle()
            Me.ResetBands()
            Me.ResetInterBandSpacing()
            Me.ResetBorderStyle()
            Me.ResetBorderStyleCaption()
            Me.ResetCaptionAppearance()
            Me.ResetColScrollRegions()
            Me.ResetMaxColScrollRegions()
            Me.ResetMaxRowScrollRegions()
            Me.ResetOverride()
            Me.ResetRowConnectorColor()
            Me.ResetRowConnectorStyle()
            Me.ResetRowScrollRegions()
            Me.ResetScrollbars()
            Me.ResetTabNavigation()
            Me.ResetValueLists()
            Me.ResetViewStyle()
            Me.ResetViewStyleBand()
            Me.ResetScrollBarLook()
            Me.ResetScrollStyle()
            Me.ResetMaxBandDepth()
            Me.ResetPriorityScrolling()
            Me.ResetFilterDropDownButtonImage()
            Me.ResetFilterDropDownButtonImageActive()
            Me.ResetSummaryButtonImage()
            Me.ResetUseFixedHeaders()
            Me.ResetFixedHeaderOnImage()
            Me.ResetFixedHeaderOffImage()
            Me.ResetFixedRowOnImage()
            Me.ResetFixedRowOffImage()
            Me.ResetColumnScrollbarSmallChange()
            Me.ResetScrollBounds()
            Me.ResetLoadStyle()
            Me.ResetCaptionVisible()
            Me.ResetFilterOperatorsValueList()
            Me.ResetNewColumnLoadStyle()
            Me.ResetNewBandLoadStyle()

            ' Lowered only after the last reset, so every notification raised during the run sees
            ' the flag set.
            Me._initializingAllSubItems = False
        End Sub

        ''' <summary>
        ''' Created on first read and wired to the change handler. On every read where it is empty
        ''' and a grid is attached, a first region is created, unless the grid is Initializing and
        ''' not inside InitializeLayout. In that state the getter can return an empty collection,
        ''' and callers must allow for a zero count.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
         Public ReadOnly Property ColScrollRegions() As ColScrollRegionsCollection

            Get
                If Me._colScrollRegions Is Nothing Then
                    Me._colScrollRegions = New ColScrollRegionsCollection(Me)

                    AddHandler Me._colScrollRegions.SubObjectPropChanged, _
                            Me.SubObjectPropChangeHandler
                End If

                ' Ensure that there is at least one range
                '
                If Me._colScrollRegions.Count < 1 AndAlso Not Me._grid Is Nothing Then

                    ' Check to make sure we don't get into recursive loop. If the grid
                    ' is being initialized, then don't try to intialize it here.
                    ' Instead wait for Initialize to be called.
                    '
                    If Me._grid.InInitializeLayout OrElse Not Me._grid.Initializing Then
                        ' Reached when the grid is inside InitializeLayout or is not initializing
                        ' at all.
                        Me._colScrollRegions.InitFirstRegion()
                    End If
                End If

                Return Me._colScrollRegions
            End Get
        End Property

        ''' <summary>
        ''' Lets callers test for the collection without running the getter's lazy creation and
        ''' first-region setup.
        ''' </summary>
        Friend ReadOnly Property ColScrollRegionsAllocated() As Boolean
            Get
                Return Not (Nothing Is Me._colScrollRegions)
            End Get
        End Property

        ''' <summary>
        ''' Reads the field instead of the property, so a serialization check never allocates the
        ''' collection or creates a region. An unallocated collection has nothing to persist.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeColScrollRegions() As Boolean
            Return ((Not Me._colScrollRegions Is Nothing) AndAlso Me._colScrollRegions.ShouldSerialize)
        End Function

        ''' <summary>
        ''' No-op when the collection was never allocated, which again avoids the getter's side
        ''' effects.
        ''' </summary>
        Public Sub ResetColScrollRegions()
            If Not Me._colScrollRegions Is Nothing Then
                Me._colScrollRegions.Reset()
            End If
        End Sub

        ''' <summary>
        ''' Uses the same lazy-creation and first-region rule as ColScrollRegions, including the
        ''' possibly empty result while the grid is initializing outside InitializeLayout.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property RowScrollRegions() As RowScrollRegionsCollection

            Get
                If Me._rowScrollRegions Is Nothing Then
                    Me._rowScrollRegions = New RowScrollRegionsCollection(Me)

                    AddHandler Me._rowScrollRegions.SubObjectPropChanged, _
                            Me.SubObjectPropChangeHandler
                End If

                ' Ensure that there is at least one range
                '
                If Me._rowScrollRegions.Count < 1 AndAlso Not Me._grid Is Nothing Then

                    ' Check to make sure we don't get into recursive loop. If the row
                    ' is being initialized, then don't try to intialize it here.
                    ' Instead wait for Initialize to be called at which point we
                    ' call InitFirsRegion again.
                    ' Also added a new property on the UltraGrid that allows us to
                    ' check if we are inside a call to InitializeLayout so we know
                    ' we are not initializing some other rows.
                    ' 
                    If Me._grid.InInitializeLayout OrElse Not Me._grid.Initializing Then
                        Me._rowScrollRegions.InitFirstRegion()
                    End If
                End If

                Return Me._rowScrollRegions
            End Get
        End Property

        ''' <summary>
        ''' Like the column check, this works on the field, so checking never creates the
        ''' collection.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeRowScrollRegions() As Boolean
            Return ((Not Me._rowScrollRegions Is Nothing) AndAlso Me._rowScrollRegions.ShouldSerialize)
        End Function

        ''' <summary>
        ''' Does nothing if the collection was never allocated.
        ''' </summary>
        Public Sub ResetRowScrollRegions()
            If Not Me._rowScrollRegions Is Nothing Then
                Me._rowScrollRegions.Reset()
            End If
        End Sub

        ''' <summary>
        ''' Display text is chosen in this order: a non-empty Key; otherwise the layout's position
        ''' in its primary collection, for example "0" for the first layout; otherwise the type name
        ''' when the layout belongs to no collection.
        ''' </summary>
        Public Overrides Function ToString() As String
            If Me.Key Is Nothing OrElse Me.Key.Length = 0 Then
                If Not Me.PrimaryCollection Is Nothing Then
                    Return Me.PrimaryCollection.IndexOf(Me).ToString
                End If

                Return Me.GetType().Name
            End If

            Return Me.Key
        End Function
        ''' <summary>
        ''' Backed by the Default appearance slot. The setter resynchronizes the grid's back color
        ''' even when SetAppearance found the same reference and raised no notification.
        ''' CaptionAppearance does not do this resynchronization.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), LocalizedDescription("LD_UltraGridLayout_P_Appearance"), LocalizedCategory("LC_Appearance")> _
        Public Overloads Property Appearance() As AppearanceBase
            Get
                Return Me.GetAppearance(LayoutAppearanceIndex.Default)
            End Get
            Set(ByVal Value As AppearanceBase)
                Me.SetAppearance(LayoutAppearanceIndex.Default, Value)

                ' Synchronize with the grid background color
                Me.SynchGridBackColor()
            End Set
        End Property
        ''' <summary>
        ''' Asks GetHasAppearance for the Default slot instead of going through the Appearance
        ''' getter, which would create the holder as a side effect.
        ''' </summary>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasAppearance() As Boolean
            Get
                Return Me.GetHasAppearance(LayoutAppearanceIndex.Default)
            End Get
        End Property

        ''' <summary>
        ''' Delegates to the index-based overload for the Default slot.
        ''' </summary>
        Protected Function ShouldSerializeAppearance() As Boolean
            Return Me.ShouldSerializeAppearance(LayoutAppearanceIndex.Default)
        End Function

        ''' <summary>
        ''' Clears the Default slot and then resynchronizes the grid's back color, matching the
        ''' setter's behavior.
        ''' </summary>
        Public Sub ResetAppearance()
            Me.ResetAppearance(LayoutAppearanceIndex.Default)

            ' Synchronize with the grid background color
            Me.SynchGridBackColor()
        End Sub

        ''' <summary>
        ''' Shared pool that the appearance holders and ValueLists attach to. It is created and
        ''' wired to the change handler on first read.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraGridLayout_P_Appearances"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Appearances() As AppearancesCollection
            Get
                If Me._appearances Is Nothing Then
                    Me._appearances = New AppearancesCollection(Me)

                    AddHandler Me._appearances.SubObjectPropChanged, _
                                Me.SubObjectPropChangeHandler

                End If

                Return Me._appearances
            End Get
        End Property

        ''' <summary>
        ''' Persisted only when the pool exists and holds at least one appearance; an allocated but
        ''' empty pool is not written.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeAppearances() As Boolean

            If Not Me._appearances Is Nothing AndAlso Me._appearances.Count > 0 Then
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Scans the slots, skipping ones that were never created, and stops at the first holder
        ''' with something to persist. A Nothing array, or one with only empty slots, gives False.
        ''' </summary>
        Private Function ShouldSerializeAppearanceHolders() As Boolean
            Dim i As Integer

            If Not Me.appearanceHolders_ Is Nothing Then
                For i = 0 To Me.appearanceHolders_.Length - 1
                    If Not Me.appearanceHolders_(i) Is Nothing Then
                        If Me.appearanceHolders_(i).ShouldSerialize Then Return True
                    End If
                Next
            End If

            Return False
        End Function

        ''' <summary>
        ''' Clears the pool in place rather than replacing it, so holders and value lists that
        ''' reference it keep the same instance. If the pool was never allocated, nothing is cleared
        ''' and no notification is raised.
        ''' </summary>
        Public Sub ResetAppearances()
            If Not Me._appearances Is Nothing Then
                Me._appearances.Clear()

                ' Notify prop change so that other grids using the same layout
                ' pick up the reset appearances collection.
                '
                Me.NotifyPropChange(PropertyIds.Appearances)

            End If
        End Sub

        ''' <summary>
        ''' Backed by the Caption slot. Unlike Appearance, changing it does not touch the grid's
        ''' back color.
        ''' </summary>
        <LocalizedDescription("LD_UltraGridLayout_P_CaptionAppearance"), LocalizedCategory("LC_Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Overloads Property CaptionAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(LayoutAppearanceIndex.Caption)
            End Get
            Set(ByVal Value As AppearanceBase)
                Me.SetAppearance(LayoutAppearanceIndex.Caption, Value)
            End Set
        End Property
        ''' <summary>
        ''' Checks the Caption slot without creating its holder.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasCaptionAppearance() As Boolean
            Get
                Return Me.GetHasAppearance(LayoutAppearanceIndex.Caption)
            End Get
        End Property

        ''' <summary>
        ''' Delegates to the index-based overload for the Caption slot.
        ''' </summary>
        Protected Function ShouldSerializeCaptionAppearance() As Boolean
            Return Me.ShouldSerializeAppearance(LayoutAppearanceIndex.Caption)
        End Function

        ''' <summary>
        ''' Clears only the Caption slot, with no back-color resynchronization.
        ''' </summary>
        Public Sub ResetCaptionAppearance()
            Me.ResetAppearance(LayoutAppearanceIndex.Caption)
        End Sub

        ''' <summary>
        ''' When first created, the collection gets band zero at once, so Bands(0) is valid before
        ''' any data source exists. Every read, not just the first, then calls
        ''' EnsureDataSourceAttached, which can bind the grid's data source on the spot. Reading
        ''' this property can therefore start binding work, which is why the serialization and reset
        ''' checks below use _bands directly.
        ''' </summary>
        <LocalizedDescription("LD_UltraGridLayout_P_Bands"), LocalizedCategory("LC_Data"), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property Bands() As BandsCollection
            Get
                If Me._bands Is Nothing Then
                    Me._bands = New BandsCollection(Me)

                    AddHandler Me._bands.SubObjectPropChanged, _
                                Me.SubObjectPropChangeHandler
                    'Add the band zero object into the band collection so the
                    'the user can set props on the band before a datasource
                    'is set and data is loaded
                    Me._bands.InternalAdd(Nothing, Nothing, Nothing)
                End If

                Me.EnsureDataSourceAttached()

                Return Me._bands
            End Get
        End Property

        ''' <summary>
        ''' Binding is attempted until it has succeeded once; dataSourceAttachedAtLeastOnce then
        ''' latches True and later calls do nothing. The in_ flag blocks reentry, because the work
        ''' below reads Bands, whose getter calls this method again. Evaluating the condition also
        ''' reads Rows, whose getter builds a rows collection from band zero if none exists yet.
        ''' </summary>
        Private Sub EnsureDataSourceAttached()
            ' If the associated grid has not yet created
            ' a binding manager, force it to do so here.
            If Not Me.dataSourceAttachedAtLeastOnce AndAlso _
                Not Me.in_EnsureDataSourceAttached AndAlso _
                Not (Me.Rows Is Nothing) AndAlso _
                Not (Me.Rows.Band Is Nothing) Then

                Me.in_EnsureDataSourceAttached = True
                Try
                    ' The layout counts as attached as soon as band zero already has a binding
                    ' manager, which skips the forced bind.
                    Me.dataSourceAttachedAtLeastOnce = _
                        (Not Me._bands Is Nothing AndAlso _
                            Me._bands.Count > 0 AndAlso _
                            Not Me._bands(0).BindingManager Is Nothing)


                    ' Check whether any band is bound to a data source prior to calling
                    ' VerifyDataSourceAttached. in_EnsureDataSourceAttached is set to true
                    ' before calling VerifyDataSourceAttached so that we don't get into an
                    ' infinite recursion.
                    ' 
                    If Not Me.dataSourceAttachedAtLeastOnce AndAlso Not Me._grid Is Nothing _
                        AndAlso Not Me._grid.Initializing AndAlso Not Me.Disposed _
                        AndAlso Not Me._grid.DataSource Is Nothing AndAlso Not Me._grid.BindingContext Is Nothing _
                        AndAlso 1 = Me.Bands.Count AndAlso Nothing Is Me.Bands(0).BindingManager Then

                        ' The forced bind runs only when all of these hold: the grid has a data
                        ' source and a binding context, it is not initializing, the layout is not
                        ' disposed, and exactly one band exists with no binding manager. If
                        ' VerifyDataSourceAttached throws, the latch stays False and Finally still
                        ' clears the reentry flag, so a later read of Bands tries again.
                        Me._grid.VerifyDataSourceAttached()
                        Me.dataSourceAttachedAtLeastOnce = True
                    End If

                Finally
                    Me.in_EnsureDataSourceAttached = False
                End Try

            End If
        End Sub

        ''' <summary>
        ''' Set by ApplyLoadedBands once bands exist. ListManagerUpdated reads it after binding to
        ''' decide whether to fire InitializeLayout and notify a combo.
        ''' </summary>
        Private ReadOnly Property LoadedBandsApplied() As Boolean
            Get
                Return Me._loadedBandsApplied
            End Get
        End Property


        ''' <summary>
        ''' Copies band settings captured during deserialization onto the live bands, then
        ''' invalidates cached layout so the grid redraws. _inApplyLoadedBands is True for the whole
        ''' call and is cleared in Finally, including on the early exits. Those exits happen when
        ''' there is no grid, no binding context, no data source outside design mode, or an
        ''' UltraGrid that is printing with Printing_DontInitializeRows set.
        ''' </summary>
        Friend Sub ApplyLoadedBands()
            Me._inApplyLoadedBands = True

            Try
                ' Check if there is a binding manager if we are not in design mode or if
                ' the datasource is null, return w.o doing anything.
                '
                If Me.Grid Is Nothing _
                        OrElse Me.Grid.BindingContext Is Nothing _
                        OrElse (Me.Grid.DataSource Is Nothing AndAlso Not Me.Grid.DesignMode) Then

                    Exit Sub

                End If

                ' Only an UltraGrid carries the printing flag; other grid types continue past this
                ' check.
                Dim ultraGrid As UltraGrid = TryCast(Me.Grid, UltraGrid)
                If ultraGrid IsNot Nothing AndAlso ultraGrid.Printing_DontInitializeRows Then
                    Return
                End If

                ' Goes through the Bands getter, so this check can itself trigger
                ' EnsureDataSourceAttached.
                If Me.Bands.Count > 0 Then

                    ' Set before the copy, so ListManagerUpdated treats the bands as applied even
                    ' when no serializer was loaded.
                    Me._loadedBandsApplied = True

                    ' Call this if the first band collection is different than the one 
                    ' that's attached to the layout.
                    ' 
                    If Not Me.loadedBands Is Nothing Then
                        ' InitializeFrom runs when the serializer is empty or its first entry is a
                        ' different object from the live band zero. When BandsSerializer has
                        ' mirrored the live bands, both first entries are the same reference and
                        ' the copy is skipped.
                        If _
                            Me.loadedBands.Count <= 0 _
                            OrElse Not ReferenceEquals(Me.loadedBands(0), Me.Bands(0)) Then

                            Me.Bands.InitializeFrom(Me.loadedBands, PropertyCategories.All)

                        End If
                    End If

                    'Only init Band appearanceHolders
                    '
                    Me.Bands.InitAppearanceHolders()

                    ' Dropped after use, so the next BandsSerializer read starts a fresh
                    ' serializer, and a second call here finds Nothing and reapplies nothing.
                    Me.loadedBands = Nothing

                    ' InitializeLayout fires here only when band zero has columns and the event
                    ' has not fired yet for the grid. The rows are then marked dirty if they
                    ' exist.
                    If Me.Bands(0).Columns.Count > 0 Then
                        If Me._grid.InitializeLayoutFired = False Then
                            Me._grid.FireInitializeLayout(New Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs(Me))
                        End If

                        If Not Me._rows Is Nothing Then
                            ' Force grid to regenerate ColumnUIElements because width of elements
                            ' may be different after VerifyBindingLists is called.
                            '
                            Me._rows.DirtyRows()
                        End If

                    End If

                    ' Invalidation order: band origins, then visible rows, then column metrics are
                    ' dirtied and rebuilt with InitializeMetrics, and finally the whole grid
                    ' element is dirtied.
                    Me.Bands.DirtyOrigins()
                    Me.RowScrollRegions.DirtyAllVisibleRows()
                    Me.ColScrollRegions.DirtyMetrics(False)

                    Me.ColScrollRegions.InitializeMetrics()

                    Me.DirtyGridElement(True)
                End If
            Finally
                Me._inApplyLoadedBands = False
            End Try
        End Sub

        ''' <summary>
        ''' With AlwaysSerializeBandsAndColumns on, any allocated non-empty collection is written;
        ''' otherwise bands are written only if some band reports its own changes. Reading _bands
        ''' avoids creating band zero or starting EnsureDataSourceAttached just to check.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeBands() As Boolean
            If Not Me._bands Is Nothing Then

                If Me._bands.Count > 0 AndAlso Me.AlwaysSerializeBandsAndColumns Then
                    Return True
                End If

                For Each bandTmp As UltraGridBand In Me._bands
                    If bandTmp.ShouldSerialize Then
                        Return True
                    End If
                Next
            End If

            Return False
        End Function

        ''' <summary>
        ''' Designer-facing view of the bands for code serialization. Settings deserialized into it
        ''' are later applied by ApplyLoadedBands. It is refilled from the live Bands in two cases.
        ''' The first is a plain UltraGridLayout, not a subclass, whose bands exist while the
        ''' serializer is empty. The second is a design-mode grid that is not initializing, is
        ''' serializing and is not inside the list-manager setter, and either has a binding manager
        ''' or an empty serializer. Each copied band is flagged addedInBandsSerializer.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
        Public ReadOnly Property BandsSerializer() As BandsSerializer
            Get
                If Me.loadedBands Is Nothing Then
                    Me.loadedBands = New BandsSerializer(Me)
                End If

                ' We also need to set the loadedBands from Bands collection if all we've done
                ' is just grow the Bands collection manually.
                '
                If ( _
                        ( _
                            Me.GetType() Is GetType(UltraGridLayout) AndAlso _
                            Not Me._bands Is Nothing AndAlso _
                            Me.loadedBands.Count <= 0 _
                        ) OrElse _
                        ( _
                            Not Me._grid Is Nothing AndAlso Not Me._grid.Initializing AndAlso _
                            Me._grid.DesignMode AndAlso _
                            ( _
                                Not Me.Grid.BindingManager Is Nothing OrElse _
                                Me.loadedBands.Count <= 0 _
                            ) AndAlso _
                            ( _
                                Not Me._grid.InternalInSet_ListManager AndAlso _
                                Me._grid.IsSerializing _
                            ) _
                        ) _
                    ) Then

                    ' Cleared before refilling, so repeated reads don't duplicate entries.
                    ' Iterating Bands here can also trigger EnsureDataSourceAttached.
                    Me.loadedBands.Clear()

                    Dim bandTmp As UltraGridBand
                    For Each bandTmp In Me.Bands
                        Me.loadedBands.Add(bandTmp)

                        If Not bandTmp Is Nothing Then
                            bandTmp.addedInBandsSerializer = True
                        End If
                    Next
                End If

                Return Me.loadedBands
            End Get
        End Property


        ''' <summary>
        ''' Empties the serializer but keeps the instance, whereas ApplyLoadedBands drops it. Does
        ''' nothing when no serializer exists.
        ''' </summary>
        Friend Sub InternalClearLoadedBands()
            If Not Me.loadedBands Is Nothing Then


                Me.loadedBands.Clear()

            End If
        End Sub

        ''' <summary>
        ''' Returns the field without the refill logic of BandsSerializer. The result is Nothing
        ''' when no serializer exists or after ApplyLoadedBands has consumed it.
        ''' </summary>
        Friend ReadOnly Property LoadedBandsInternal() As BandsSerializer
            Get
                Return Me.loadedBands
            End Get
        End Property

        ''' <summary>
        ''' Uses the same rule as Bands, so the bands and their serializer are either both persisted
        ''' or both skipped.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected Function ShouldSerializeBandsSerializer() As Boolean
            Return Me.ShouldSerializeBands()
        End Function

        ''' <summary>
        ''' Resets each band's settings in place. The bands themselves, including band zero, stay in
        ''' the collection.
        ''' </summary>
        Public Sub ResetBands()
            If Not Me._bands Is Nothing Then
                Dim bandTmp As UltraGridBand
                For Each bandTmp In Me._bands
                    bandTmp.Reset()
                Next
            End If
        End Sub


        ''' <summary>
        ''' Builds the band and column structure from a data source without leaving rows bound.
        ''' While _extractDataStructureOnly is True, ListManagerUpdated discards loadedBands instead
        ''' of applying them. Afterwards any rows collection is cleared and unbound. Finally resets
        ''' the flag even on the early exits for a missing grid or binding manager.
        ''' </summary>
        Friend Sub ExtractDataStructure(ByVal dataSource As Object, ByVal dataMember As String)
            Try
                Me._extractDataStructureOnly = True

                ' From here on, this local hides the field of the same name.
                Dim _grid As UltraGridBase = Me.Grid
                If _grid Is Nothing Then
                    Exit Sub
                End If

                Dim listMngr As BindingManagerBase = _grid.BindingContext(dataSource, dataMember)

                If listMngr Is Nothing Then
                    Exit Sub
                End If

                Me.ListManagerUpdated(listMngr)

                If Not Me._rows Is Nothing Then
                    Me._rows.InternalClearHelper()
                    Me._rows.UnBind()
                End If
            Finally
                Me._extractDataStructureOnly = False
            End Try
        End Sub

        Friend ReadOnly Property ExtractDataStructureOnly() As Boolean
            Get
                Return Me._extractDataStructureOnly
            End Get
        End Property

        ''' <summary>
        ''' Rebinds against the grid's current binding manager; does nothing when there is no grid.
        ''' </summary>
        Friend Sub ListManagerUpdated()
            If Me.Grid IsNot Nothing Then
                Me.ListManagerUpdated(Me.Grid.BindingManager)
            End If
        End Sub

        ''' <summary>
        ''' Main rebinding path. Calculation-manager notifications are suspended for the body and
        ''' resumed in Finally. With no binding manager, it tears down rows and bands and dirties
        ''' the regions. Otherwise it trims the bands to band zero, may drill into a single child
        ''' list, binds band zero, and then applies or discards the loaded bands. InitializeLayout
        ''' and the combo notification run only after notifications have resumed.
        ''' </summary>
        Private Sub ListManagerUpdated(ByVal bindingManager As BindingManagerBase)
            If Me._grid Is Nothing Then
                Return
            End If

            Me.SuspendCalcManagerNotifications()

            Try

                ' Captures MaxBandDepth at the start of every rebind, including the unbind case.
                Me.maxBandDepthCurrentlyEnforced = Me.MaxBandDepth

                ' if the new listmanager is null, then remove the rows
                ' collection object and exit.
                If bindingManager Is Nothing Then
                    ' The active row is cleared before its rows are disposed.
                    If Not Me._grid Is Nothing Then
                        Me._grid.ClearActiveRow()
                    End If

                    ' Rows are cleared and unbound before disposal. Setting the field to Nothing
                    ' lets the Rows getter build a fresh collection on the next read.
                    If Not Me._rows Is Nothing Then
                        Me._rows.InternalClearHelper()
                        Me._rows.UnBind()
                        Me._rows.Dispose()

                        Me._rows = Nothing
                    End If

                    ' With _bands set to Nothing, the next Bands read recreates the collection
                    ' with a new band zero.
                    If Not Me._bands Is Nothing Then
                        Me._bands.Dispose()
                        Me._bands = Nothing
                    End If
                    ' Checked through the fields, so regions that were never allocated are not
                    ' created just to be dirtied.
                    If Not Me._colScrollRegions Is Nothing Then
                        Me.synchronizedColListsDirty = True
                        Me.ColScrollRegions.DirtyMetrics(True)
                    End If

                    If Not Me._rowScrollRegions Is Nothing Then
                        Me.RowScrollRegions.DirtyAllVisibleRows(True)
                    End If

                    Me.DirtyGridElement(True)

                    ' Exit Sub inside the Try still runs Finally, so notifications resume; the
                    ' InitializeLayout step after the Try is skipped.
                    Exit Sub
                End If

                ' Band zero is added if the collection is empty, for example after the unbind
                ' branch disposed it. Any bands beyond band zero are removed and passed to
                ' InitListManager.
                Dim bandsToConsumeArray As UltraGridBand() = Nothing

                If Me.Bands.Count < 1 Then
                    'Add the band zero object into the band collection 
                    Me.Bands.InternalAdd(Nothing, Nothing, Nothing)
                ElseIf Me.Bands.Count > 1 Then
                    bandsToConsumeArray = Me.Bands.ClearAllButBandZero()
                End If

                Dim dataMember As String = Me._grid.DataMember

                ' Take into acount the one-to-one case. In one-to-one cases
                ' verify the data members and adjust the grid's datamember
                ' and the binding manager.
                '
                If Not bindingManager Is Nothing Then
                    ' Drill-down rule: every property of the bound item must be a list type that
                    ' is not an array. If that holds, the first such property's name is appended
                    ' to the data member and a manager for that path is fetched. If the item has
                    ' no properties at all, relationshipString stays Nothing and the original
                    ' manager is kept.
                    Dim bindingInfoFields As PropertyDescriptorCollection = bindingManager.GetItemProperties()
                    Dim invalidValue As Boolean = False
                    Dim relationshipString As String = Nothing

                    Dim bindingInfoField As PropertyDescriptor
                    For Each bindingInfoField In bindingInfoFields
                        If _
                            GetType(IList).IsAssignableFrom(bindingInfoField.PropertyType) _
                            AndAlso Not GetType(Array).IsAssignableFrom(bindingInfoField.PropertyType) Then

                            If relationshipString Is Nothing Then
                                relationshipString = bindingInfoField.Name
                            End If
                        Else
                            ' A single property that is not a list, or that is an array, stops the
                            ' scan and cancels the drill-down.
                            invalidValue = True
                            Exit For
                        End If
                    Next

                    ' If there is one relationship in the dataSource then call listmanagerUpdated for it
                    If Not invalidValue AndAlso Not relationshipString Is Nothing Then
                        ' Example: data member "Orders" with item properties Lines and Notes, both
                        ' lists, becomes "Orders.Lines". With an empty data member the path is
                        ' just "Lines". A scalar property such as an Integer Id would have
                        ' prevented this.
                        If dataMember IsNot Nothing AndAlso dataMember.Length <> 0 Then
                            dataMember = dataMember & "." & relationshipString
                        Else
                            dataMember = relationshipString
                        End If

                        ' The manager is fetched from the grid's binding context using the grid's
                        ' DataSource and the extended path.
                        bindingManager = Me.Grid.BindingContext(Me.Grid.DataSource, dataMember)

                    End If
                End If

                ' Band zero is bound with the possibly extended data member; the grid's own
                ' DataMember property is not changed here.
                Me._bands(0).InitListManager(bindingManager, dataMember, bandsToConsumeArray)

                ' During ExtractDataStructure the deserialized bands are discarded rather than
                ' applied, so this pass does not set LoadedBandsApplied.
                If Not Me.ExtractDataStructureOnly Then

                    Me.ApplyLoadedBands()
                Else
                    Me.loadedBands = Nothing
                End If
            Finally
                Me.ResumeCalcManagerNotifications()
            End Try

            ' Runs outside the suspended-notification block. It uses the same
            ' InitializeLayoutFired check as ApplyLoadedBands, which may already have fired the
            ' event.
            If Me.LoadedBandsApplied Then
                If Not Me._grid.InitializeLayoutFired Then
                    Me._grid.FireInitializeLayout(New InitializeLayoutEventArgs(Me))
                End If

                ' For an UltraCombo, InternalDataSourceInitialized is called after every pass in
                ' which the loaded bands count as applied.
                Dim udc As UltraCombo = TryCast(Me._grid, UltraCombo)

                If Not udc Is Nothing Then
                    udc.InternalDataSourceInitialized()
                End If
            End If

        End Sub


        ''' <summary>
        ''' Hosts that are not an UltraGrid get no strategy. Otherwise an existing override's
        ''' strategy is used when it is not Nothing. The fallback is a SelectionStrategyExtended
        ''' cached on the layout and created once. HasOverride tests the field, so this never
        ''' allocates an override. The row, group-by-row and column providers below follow the same
        ''' pattern, each with its own cached instance.
        ''' </summary>
        Private ReadOnly Property ISelectionStrategyProvider_SelectionStrategyCell() As SelectionStrategyBase Implements ISelectionStrategyProvider.SelectionStrategyCell
            Get
                Dim _grid As UltraGrid = TryCast(Me._grid, UltraGrid)

                If Nothing Is _grid Then
                    Return Nothing
                End If

                Dim selectionStrategy As SelectionStrategyBase = Nothing

                If Me.HasOverride Then
                    selectionStrategy = DirectCast(Me.overrideObj, ISelectionStrategyProvider).SelectionStrategyCell
                End If

                If selectionStrategy Is Nothing Then
                    If Me.selectionStrategyCell Is Nothing Then
                        Me.selectionStrategyCell = New SelectionStrategyExtended(_grid)
                    End If

                    selectionStrategy = Me.selectionStrategyCell
                End If

                Return selectionStrategy
            End Get
        End Property

        ''' <summary>
        ''' Same resolution as the cell provider, using the override's row strategy and the cached
        ''' row fallback.
        ''' </summary>
        Private ReadOnly Property ISelectionStrategyProvider_SelectionStrategyRow() As SelectionStrategyBase Implements ISelectionStrategyProvider.SelectionStrategyRow
            Get
                Dim _grid As UltraGrid = TryCast(Me._grid, UltraGrid)

                If Nothing Is _grid Then
                    Return Nothing
                End If

                Dim selectionStrategy As SelectionStrategyBase = Nothing

                If Me.HasOverride Then
                    selectionStrategy = DirectCast(Me.overrideObj, ISelectionStrategyProvider).SelectionStrategyRow
                End If

                If selectionStrategy Is Nothing Then
                    If Me.selectionStrategyRow Is Nothing Then
                        Me.selectionStrategyRow = New SelectionStrategyExtended(_grid)
                    End If

                    selectionStrategy = Me.selectionStrategyRow
                End If

                Return selectionStrategy
            End Get
        End Property


        ''' <summary>
        ''' Same resolution as the cell provider, using the override's group-by-row strategy and its
        ''' own cached fallback.
        ''' </summary>
        Private ReadOnly Property ISelectionStrategyProvider_SelectionStrategyGroupByRow() As SelectionStrategyBase Implements ISelectionStrategyProvider.SelectionStrategyGroupByRow
            Get
                Dim _grid As UltraGrid = TryCast(Me._grid, UltraGrid)

                If Nothing Is _grid Then
                    Return Nothing
                End If

                Dim selectionStrategy As SelectionStrategyBase = Nothing

                If Me.HasOverride Then
                    selectionStrategy = DirectCast(Me.overrideObj, ISelectionStrategyProvider).SelectionStrategyGroupByRow
                End If

                If selectionStrategy Is Nothing Then
                    If Me.selectionStrategyGroupByRow Is Nothing Then
                        Me.selectionStrategyGroupByRow = New SelectionStrategyExtended(_grid)
                    End If

                    selectionStrategy = Me.selectionStrategyGroupByRow
                End If

                Return selectionStrategy
            End Get
        End Property

        ''' <summary>
        ''' Same resolution as the cell provider, using the override's column strategy and its own
        ''' cached fallback.
        ''' </summary>
        Private ReadOnly Property ISelectionStrategyProvider_SelectionStrategyColumn() As SelectionStrategyBase Implements ISelectionStrategyProvider.SelectionStrategyColumn
            Get
                Dim _grid As UltraGrid = TryCast(Me._grid, UltraGrid)

                If Nothing Is _grid Then
                    Return Nothing
                End If

                Dim selectionStrategy As SelectionStrategyBase = Nothing

                If Me.HasOverride Then
                    selectionStrategy = DirectCast(Me.overrideObj, ISelectionStrategyProvider).SelectionStrategyColumn
                End If

                If selectionStrategy Is Nothing Then
                    If Me.selectionStrategyColumn Is Nothing Then
                        Me.selectionStrategyColumn = New SelectionStrategyExtended(_grid)
                    End If

                    selectionStrategy = Me.selectionStrategyColumn
                End If

                Return selectionStrategy
            End Get
        End Property

        ''' <summary>
        ''' Created on first read as an empty collection tied to band zero. Reading Bands(0) here
        ''' can bind the data source through EnsureDataSourceAttached. The field is assigned before
        ''' Initialize runs, so a reentrant read of Rows during initialization gets this same, not
        ''' yet initialized, collection instead of creating another.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False), EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public ReadOnly Property Rows() As RowsCollection
            Get
                If Me._rows Is Nothing Then

                    Me._rows = RowsCollection.CreateEmptyRowsCollection()

                    ' The rows collection will always have a band. The RowsCollection is based completely off the
                    ' band that created it.
                    Me._rows.Initialize(Me.Bands(0), Nothing, Nothing)

                    ' Call DirtyRows instead of calling verify bindings as we need to do extract
                    ' related table. Also we need to call Initialize regardless to do any post 
                    ' initialization.
                    '
                    Me._rows.DirtyRows()

                    ' This is like an Initialized event for the RowsCollection.
                    Me._rows.FireInitializeRowsCollection()
                End If

                Return Me._rows
            End Get
        End Property

        ''' <summary>
        ''' Lets callers test for rows without triggering the getter's creation and binding work.
        ''' </summary>
        Friend ReadOnly Property IsRowsCollectionAllocated() As Boolean
            Get
                Return Not (Nothing Is Me._rows)
            End Get
        End Property

        ''' <summary>
        ''' The next read of Rows builds a new collection.
        ''' </summary>
        Friend Sub DisposeRows()
            If Not Me._rows Is Nothing Then
                Me._rows.Dispose()
                Me._rows = Nothing
            End If
        End Sub



        ''' <summary>
        ''' Strategy object chosen from ViewStyle and ViewStyleBand, created only while the field is
        ''' Nothing and then reused. With no grid or an UltraGrid: for MultiBand, Horizontal gives
        ''' ViewStyleHorizontal, Vertical gives ViewStyleVertical, and any other band style gives
        ''' ViewStyleOutlookGroupBy. For a single band, OutlookGroupBy gives
        ''' ViewStyleOutlookGroupBySingle and anything else gives ViewStyleSingle. Any other grid
        ''' type gets ViewStyleSingle regardless of the settings.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Friend ReadOnly Property ViewStyleImpl() As ViewStyleBase
            Get
                If Me._viewStyleImpl Is Nothing Then
                    If Me._grid Is Nothing OrElse TypeOf Me._grid Is UltraGrid Then
                        If Me._viewStyle = ViewStyle.MultiBand Then
                            If Me._viewStyleBand = ViewStyleBand.Horizontal Then
                                Me._viewStyleImpl = New ViewStyleHorizontal(Me)
                            ElseIf Me._viewStyleBand = ViewStyleBand.Vertical Then
                                Me._viewStyleImpl = New ViewStyleVertical(Me)
                            Else
                                Me._viewStyleImpl = New ViewStyleOutlookGroupBy(Me)
                            End If
                        Else
                            If Me.ViewStyleBand = ViewStyleBand.OutlookGroupBy Then
                                Me._viewStyleImpl = New ViewStyleOutlookGroupBySingle(Me)
                            Else
                                Me._viewStyleImpl = New ViewStyleSingle(Me)
                            End If
                        End If
                    Else
                        Me._viewStyleImpl = New ViewStyleSingle(Me)
                    End If
                End If

                Return Me._viewStyleImpl
            End Get
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_UltraGridLayout_P_Override")> _
        Public Property Override() As UltraGridOverride
            Get
                ' Return the Override object. Allocate one if
                ' it doesn't exist.
                '
                If Me.overrideObj Is Nothing Then
                    ' Merely reading Override allocates one, after which HasOverride reports True
                    ' and the selection providers start consulting it.
                    Me.overrideObj = New UltraGridOverride(Me)

                    AddHandler Me.overrideObj.SubObjectPropChanged, _
                        Me.SubObjectPropChangeHandler
                End If

                Return Me.overrideObj
            End Get
            Set(ByVal Value As UltraGridOverride)
                ' A same-reference assignment is ignored without notification. Otherwise the
                ' handler moves from the old object to the new one, so only the current override
                ' passes changes up. Assigning Nothing is accepted and leaves HasOverride False
                ' until the next read of the getter.
                If Not Value Is Me.overrideObj Then
                    If Not Me.overrideObj Is Nothing Then
                        RemoveHandler Me.overrideObj.SubObjectPropChanged, _
                            Me.SubObjectPropChangeHandler
                    End If
                    Me.overrideObj = Value
                    If Not Me.overrideObj Is Nothing Then
                        AddHandler Me.overrideObj.SubObjectPropChanged, _
                            Me.SubObjectPropChangeHandler
                    End If
                    Me.NotifyPropChange(PropertyIds.Override, Nothing)
                End If
            End Set
        End Property
        ''' <summary>
        ''' Field test used by the serialization, reset and selection code so they don't allocate an
        ''' override through the getter.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasOverride() As Boolean
            Get
                Return Not (Nothing Is Me.overrideObj)
            End Get
        End Property
        ''' <summary>
        ''' Returns the field directly, which may be Nothing.
        ''' </summary>
        Friend ReadOnly Property OverrideInternal() As UltraGridOverride
            Get
                Return Me.overrideObj
            End Get
        End Property
        ''' <summary>
        ''' An override that was never allocated has nothing to persist.
        ''' </summary>
        Protected Function ShouldSerializeOverride() As Boolean
            Return Me.HasOverride AndAlso Me.overrideObj.ShouldSerialize
        End Function

        ''' <summary>
        ''' Resets the existing override in place; the object and its handler stay attached.
        ''' </summary>
        Public Sub ResetOverride()
            If Me.HasOverride Then
                Me.overrideObj.Reset()
            End If
        End Sub

        ''' <summary>
        ''' Created over the shared Appearances pool, so the first read also creates that pool.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), LocalizedDescription("LD_UltraGridLayout_P_ValueLists"), LocalizedCategory("LC_Data")> _
        Public ReadOnly Property ValueLists() As ValueListsCollection
            Get
                If Me._valuelists Is Nothing Then
                    Me._valuelists = New ValueListsCollection(Me.Appearances)

                    AddHandler Me._valuelists.SubObjectPropChanged, _
                                Me.SubObjectPropChangeHandler
                End If

                Return Me._valuelists
            End Get
        End Property

        ''' <summary>
        ''' Persisted only when the collection exists and is non-empty.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeValueLists() As Boolean
            Return Me.HasValueLists AndAlso Me._valuelists.Count > 0
        End Function

        ''' <summary>
        ''' Clears in place and raises no property-change notification itself, unlike
        ''' ResetAppearances.
        ''' </summary>
        Public Sub ResetValueLists()
            If Not Me._valuelists Is Nothing Then
                Me._valuelists.Clear()
            End If

        End Sub
        ''' <summary>
        ''' Field test that does not trigger lazy creation.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property HasValueLists() As Boolean
            Get
                Return Not (Nothing Is Me._valuelists)
            End Get
        End Property

        ''' <summary>
        ''' Created on first read and wired to the change handler.
        ''' </summary>
        <LocalizedCategory("LC_Display"), LocalizedDescription("LD_UltraGridLayout_P_GroupByBox"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property GroupByBox() As GroupByBox
            Get
                If Me._groupByBox Is Nothing Then
                    Me._groupByBox = New GroupByBox(Me)

                    AddHandler Me._groupByBox.SubObjectPropChanged, _
                        Me.SubObjectPropChangeHandler
                End If

                Return Me._groupByBox
            End Get
        End Property

        ''' <summary>
        ''' HasGroupByBox is tested first, so a missing box is never created just to be checked.
        ''' </summary>
        Protected Function ShouldSerializeGroupByBox() As Boolean
            Return Me.HasGroupByBox AndAlso Me.GroupByBox.ShouldSerialize
        End Function

        ''' <summary>
        ''' Resets an existing box in place; a missing box is not created.
        ''' </summary>
        Public Sub ResetGroupByBox()
            If Me.HasGroupByBox Then
                Me.GroupByBox.Reset()
            End If
        End Sub

        ''' <summary>
        ''' Field test that does not trigger lazy creation.
        ''' </summary>
        Friend ReadOnly Property HasGroupByBox() As Boolean
            Get
                Return Not (Nothing Is Me._groupByBox)
            End Get
        End Property



        ''' <summary>
        ''' Created on first read and wired to the change handler.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), LocalizedDescription("LD_UltraGridLayout_P_AddNewBox"), LocalizedCategory("LC_Display")> _
        Public ReadOnly Property AddNewBox() As AddNewBox
            Get
                If Me._addNewBox Is Nothing Then
                    Me._addNewBox = New AddNewBox(Me)

                    AddHandler Me._addNewBox.SubObjectPropChanged, _
                                Me.SubObjectPropChangeHandler
                End If

                Return Me._addNewBox
            End Get
        End Property
        ''' <summary>
        ''' Field test that does not trigger lazy creation.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property HasAddNewBox() As Boolean
            Get
                Return Not (Nothing Is Me._addNewBox)
            End Get
        End Property

        ''' <summary>
        ''' A box that was never allocated is not persisted.
        ''' </summary>
        Protected Function ShouldSerializeAddNewBox() As Boolean
            Return Me.HasAddNewBox AndAlso Me._addNewBox.ShouldSerialize
        End Function

        ''' <summary>
        ''' Resets an existing box in place; a missing box is not created.
        ''' </summary>
        Public Sub ResetAddNewBox()
            If Me.HasAddNewBox Then
                Me._addNewBox.Reset()
            End If
        End Sub
        ''' <summary>
        ''' Same reference as _grid. It is Nothing for a layout not attached to a grid, which many
        ''' members here check before use.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property Grid() As UltraGridBase
            Get
                Return Me._grid
            End Get
        End Property

        ''' <summary>
        ''' Default resolves to Solid for the grid's print layout and to InsetSoft for any other
        ''' layout; explicit values pass through unchanged.
        ''' </summary>
        Friend ReadOnly Property BorderStyleResolved() As UIElementBorderStyle
            Get
                If Me._borderStyle = UIElementBorderStyle.Default Then

                    If Me.IsPrintLayout = True Then
                        Return UIElementBorderStyle.Solid
                    End If

                    Return UIElementBorderStyle.InsetSoft
                End If

                Return Me._borderStyle
            End Get
        End Property

        <LocalizedDescription("LD_UltraGridLayout_P_BorderStyle"), LocalizedCategory("LC_Display")> _
        Public Property BorderStyle() As UIElementBorderStyle
            Get
                Return Me._borderStyle
            End Get
            Set(ByVal Value As UIElementBorderStyle)
                ' Reassigning the current value returns before validation, so it never throws and
                ' raises no notification.
                If Value <> Me._borderStyle Then
                    'Only defined UIElementBorderStyle values are valid
                    If Not System.Enum.IsDefined(GetType(UIElementBorderStyle), Value) Then
                        ' Rejects integers cast to UIElementBorderStyle that name no enum member.
                        Throw New ArgumentException(SR.GetString("LE_ArgumentException_163"))
                    End If


                    Me._borderStyle = Value
                    Me.NotifyPropChange(PropertyIds.BorderStyle, Nothing)

                End If
            End Set
        End Property

        ''' <summary>
        ''' Default is the only value not written. ResetBorderStyle goes through the setter, so a
        ''' notification fires whenever the value actually changes.
        ''' </summary>
        Protected Function ShouldSerializeBorderStyle() As Boolean
            Return Me._borderStyle <> UIElementBorderStyle.Default
        End Function

        Public Sub ResetBorderStyle()
            Me.BorderStyle = UIElementBorderStyle.Default
        End Sub

        <LocalizedCategory("LC_Display"), LocalizedDescription("LD_UltraGridLayout_P_InterBandSpacing")> _
        Public Property InterBandSpacing() As Integer
            Get
                Return Me._interBandSpacing
            End Get
            Set(ByVal Value As Integer)
                ' As with BorderStyle, an equal value returns before validation. Negative values
                ' throw; zero is allowed.
                If Value <> Me._interBandSpacing Then
                    If Value < 0 Then
                        Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_163"), SR.GetString("LE_ArgumentOutOfRangeException_332"))
                    End If

                    Me._interBandSpacing = Value

                    Me.NotifyPropChange(PropertyIds.InterBandSpacing, Nothing)
                End If
            End Set
        End Property

        ''' <summary>
        ''' 5 is treated as the default: any other spacing is persisted. ResetInterBandSpacing
        ''' assigns 5 through the setter, so it raises InterBandSpacing only when the spacing was
        ''' something else.
        ''' </summary>
        Protected Function ShouldSerializeInterBandSpacing() As Boolean
            Return Me._interBandSpacing <> 5
        End Function

        Public Sub ResetInterBandSpacing()
            Me.InterBandSpacing = 5
        End Sub

#End Region ' Methods

#End Region ' Implementation Code

    End Class


End Namespace
