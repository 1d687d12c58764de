#Region "Imports"

Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports Infragistics.Win
Imports Infragistics.Win.Layout
Imports Infragistics.Win.UltraWinScrollBar


#End Region ' Imports

Namespace Infragistics.Win.UltraWinGrid

#Region "ScrollRegionBase Class"

    ' /// <summary>
    ' /// Base class for the individual scroll regions.
    ' /// </summary>
    ' /// <remarks>
    ' /// <para class="body">Grid splitting divides the grid into <see cref="ScrollRegionBase">scrollable regions</see> 
    ' /// by <see cref="SplitterBar">SplitterBars</see>. When the splitter bars have been added or the grid has been split, 
    ' /// the grid will have many scrollable regions. In other words, you will be able to scroll each region, thus 
    ' /// scrolling within the entire grid. When the grid has split vertically, or split horizontally, it will have more 
    ' /// than one region. One region is considered active - meaning that key presses will cause the grid to scroll with 
    ' /// the active region. The active region can be determined by the <see cref="LayoutBase.ActiveRowScrollRegion"/>.</para>
    ' /// <para class="body">The <see cref="ScrollRegionsCollectionBase">RowScrollRegionsCollections</see> and 
    ' /// <see cref="ScrollRegionsCollectionBase">ColScrollRegionsCollections</see> contain all the scrollable regions. 
    ' /// The grid will have one initial scroll region. When other regions are created they are automatically added to the
    ' /// grid's RowScrollRegions or ColScrollRegions collections.</para>
    ' /// </remarks>
    Public MustInherit Class ScrollRegionBase
        Inherits SubObjectBase

        Friend lastScrollType As ScrollEventType

#Region "Private Variables"

        Protected collectionValue As ScrollRegionsCollectionBase = Nothing    ' /*** the collection which contains this item ***/
        Private hiddenValue As Boolean = False                                ' /*** the hidden property ***/

        Private scrollbarValue As Win.UltraWinGrid.Scrollbar                  ' /*** the scrollbar member ***/
        Private sizingModeValue As Win.UltraWinGrid.SizingMode                ' /*** the sizing mode member ***/

        Private originValue As Integer = 0                                    ' /*** the origin (upper left visible row or column's zero-based index) ***/
        Private extentValue As Integer = 0                                    ' /*** the extent (number of visible rows or columns) ***/

        Private exclusiveItemsValue As HeadersCollection = Nothing

#End Region ' Private Variables

#Region "Protected Variables"

        Protected scrollbarRectSet As Boolean = False

        Protected scrollbarRectValue As Rectangle
        Protected scrollbarPositionDirty As Boolean = False
        Protected regenerating As Boolean = False
        Protected originCached As Boolean = False

        Protected cachedScrollOriginValue As Integer
        Protected extentLastResize As Integer
        Protected scrolling As Boolean = False
        Protected regeneratedDuringScrolling As Boolean = False
        Protected eventInterrupted As Boolean = False
        Protected dirtyGridElement As Boolean = False
        Protected scrollBarInfoValue As ScrollBarInfo = Nothing
        Protected clonedFromRegion As ScrollRegionBase = Nothing

#End Region ' Protected Variables

#Region "Private Variables"

        Private inOnScrollValue As Boolean = False

#End Region ' Private Variables

#Region "Constants"

        Friend Shared ReadOnly SCROLL_ORIGIN_BASE As Integer = 1073741824

#End Region ' Constants

#Region "Constructor"

        '  /// <summary>
        '  /// Initializes a new <see cref="ScrollRegionBase"/>instance
        '  /// </summary>
        Friend Sub New()
        End Sub

#End Region ' Constructor

#Region "Properties"

#Region "Layout - Exposed"

        '  /// <summary>
        '  /// Returns a reference to the <see cref="Layout"/>'s <c>Layout</c>object. (Read-only)
        '  /// </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
                Public ReadOnly Property Layout() As UltraGridLayout
            Get
                ' Layout is Nothing until InitCollection assigns a collection.
                If Not Me.collectionValue Is Nothing Then
                    Return collectionValue.Layout
                End If
                Return Nothing
            End Get
        End Property

#End Region 'Layout - Exposed

#Region "ClonedFrom - Protected"

        '  /// <summary>
        '  /// Gets a reference to the cloned region. 
        '  /// </summary>
        Protected ReadOnly Property ClonedFrom() As ScrollRegionBase
            Get
                Return clonedFromRegion
            End Get
        End Property

#End Region ' Protected Property 'ClonedFrom'

#Region "IsClone - Public"

        '  /// <summary>
        '  /// True if this region is a clone.
        '  /// </summary>
        Public ReadOnly Property IsClone() As Boolean
            Get
                Return Not Nothing Is Me.clonedFromRegion
            End Get
        End Property

#End Region ' Public Property 'IsClone'

#Region "ScrollBarInfo - Friend"

        Friend ReadOnly Property ScrollBarInfo() As ScrollBarInfo
            Get
                If Me.scrollBarInfoValue Is Nothing Then
                    ' With no layout, the scrollbar is created without an owning control, and
                    ' ScrollBarLook and PriorityScrolling keep their defaults.
                    Dim control As UltraControlBase = If(Me.Layout Is Nothing, _
                        Nothing, _
                        Me.Layout.Grid)

                    ' IsVerticalScrollbar is fixed at creation. A derived class must be able to
                    ' answer it on first access, since the orientation is never rebuilt
                    ' afterwards.
                    If Me.IsVerticalScrollbar Then
                        Me.scrollBarInfoValue = New ScrollBarInfo(control, System.Windows.Forms.Orientation.Vertical, Nothing)
                    Else
                        Me.scrollBarInfoValue = New ScrollBarInfo(control, System.Windows.Forms.Orientation.Horizontal, Nothing)
                    End If

                    If Not Me.Layout Is Nothing Then
                        Me.scrollBarInfoValue.ScrollBarLook = Me.Layout.ScrollBarLook
                    End If
                    ' This handler is attached only once, because the scrollbar is built lazily
                    ' under the Nothing check above. OnDispose detaches it.
                    AddHandler Me.scrollBarInfoValue.Scroll, New ScrollEventHandler(AddressOf Me.OnScroll)
                    Me.scrollBarInfoValue.AutoDisable = True
                    If Not Me.Layout Is Nothing Then
                        Me.scrollBarInfoValue.PriorityScrolling = Me.Layout.PriorityScrolling
                    End If

                End If

                Return Me.scrollBarInfoValue
            End Get
        End Property

        Friend ReadOnly Property HasScrollBarInfo() As Boolean
            Get
                Return Not Me.scrollBarInfoValue Is Nothing
            End Get
        End Property

#End Region ' Friend Property 'ScrollBarInfo'

#End Region ' Properties

#Region "Methods"

#Region "OnScroll - Friend"

        Friend ReadOnly Property InOnScroll() As Boolean
            Get
                Return Me.inOnScrollValue
            End Get
        End Property


        ''' <summary>
        ''' invalidateRegion defaults to False.
        ''' </summary>
        Friend Function OnScroll(ByVal scrollBar As Infragistics.Win.UltraWinScrollBar.ScrollBarInfo, ByVal scrollType As ScrollEventType, ByVal exitEditMode As Boolean) As Boolean
            Return Me.OnScroll(scrollBar, scrollType, exitEditMode, False)
        End Function


        ''' <summary>
        ''' Exits edit mode by default and does not invalidate the region.
        ''' </summary>
        Friend Function OnScroll(ByVal scrollBar As Infragistics.Win.UltraWinScrollBar.ScrollBarInfo, ByVal scrollType As ScrollEventType) As Boolean
            Return Me.OnScroll(scrollBar, scrollType, True, False)
        End Function


        Friend Sub OnScroll(ByVal sender As Object, ByVal e As ScrollEventArgs)

            If Not Me.Layout.ActiveCell Is Nothing AndAlso Me.Layout.ActiveCell.IsInEditMode Then

                Me.Layout.ActiveCell.ExitEditMode()

                ' ExitEditMode can leave the cell editing, so this is checked again. If it is
                ' still editing, the scroll must not happen. NewValue is set back to the current
                ' value so the thumb does not move, and the scroll is cancelled.
                If Not Me.Layout.ActiveCell Is Nothing AndAlso Me.Layout.ActiveCell.IsInEditMode Then

                    ' if still in edit mode, cancel out and return
                    ' see if were called from a scrollbar
                    If TypeOf sender Is ScrollBarInfo Then

                        ' set the newvalue/oldvalue to be the same
                        e.NewValue = DirectCast(sender, ScrollBarInfo).Value

                        ' cancel the scroll
                        DirectCast(sender, ScrollBarInfo).CancelScroll(True)
                    End If

                    Return

                End If
            End If

            ' The new position is pushed into the scrollbar before the overridable OnScroll runs,
            ' so the derived scroll logic reads the position being scrolled to.
            Me.scrollBarInfoValue.Value = e.NewValue

            ' InOnScroll stays True only for the duration of the derived scroll. Finally clears it
            ' even if that call throws.
            Me.inOnScrollValue = True
            Try
                ' Sender must be a ScrollBarInfo here; DirectCast throws for anything else. This
                ' overload exits edit mode and passes False for invalidateRegion.
                Me.OnScroll(DirectCast(sender, ScrollBarInfo), e.Type)
            Finally
                Me.inOnScrollValue = False
            End Try

            ' The event reports whatever value the scrollbar holds after the derived scroll, so
            ' any change made there is what the thumb shows.
            e.NewValue = Me.scrollBarInfoValue.Value

        End Sub

#End Region 'OnScroll - Friend

#Region "OnDispose - Protected"

        Protected Overrides Sub OnDispose()
            If Not Me.scrollBarInfoValue Is Nothing Then
                ' A new delegate for the same instance and method compares equal, so this removes
                ' the handler added when the scrollbar was created.
                RemoveHandler Me.scrollBarInfoValue.Scroll, New ScrollEventHandler(AddressOf Me.OnScroll)
                Me.scrollBarInfoValue.Dispose()
                Me.scrollBarInfoValue = Nothing
            End If
        End Sub

#End Region 'OnDispose - Protected

#Region "Origin - Public"

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property Origin() As Integer
            Get
                Return Me.originValue
            End Get
            Set(ByVal Value As Integer)
                Me.originValue = Value
            End Set
        End Property

#End Region 'Origin - Public

#Region "GetObjectData - Friend"

        Friend Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            If Me.ShouldSerializeHidden Then
                Utils.SerializeProperty(info, "Hidden", Me.hiddenValue)
            End If
            If Me.ShouldSerializeScrollbar() Then
                Utils.SerializeProperty(info, "Scrollbar", Me.Scrollbar)
            End If
            If Me.ShouldSerializeSizingMode Then
                Utils.SerializeProperty(info, "SizingMode", Me.SizingMode)
            End If

            ' Extent is written every time, unlike Hidden, Scrollbar and SizingMode, which are
            ' written only when they differ from their defaults.
            Utils.SerializeProperty(info, "Extent", Me.extentValue)

            SerializeTag(info)

        End Sub

#End Region ' Friend Method 'GetObjectData'

#End Region ' Methods

#Region "Non-Public Properties and Methods"

        Friend Sub InitCollection(ByVal collection As ScrollRegionsCollectionBase)
            Me.collectionValue = collection
        End Sub

        Friend ReadOnly Property Collection() As ScrollRegionsCollectionBase
            Get
                Return Me.collectionValue
            End Get
        End Property

        Friend Property Extent() As Integer
            Get
                Return Me.extentValue
            End Get
            Set(ByVal Value As Integer)
                Me.extentValue = Value
            End Set
        End Property

#End Region ' Non-Public Properties and Methods

#Region "Public Properties and Methods"

        '  /// <summary>
        '  /// Returns if this scroll region is the first visible region (Read-Only)
        '  /// </summary>
        Public ReadOnly Property IsFirstVisibleRegion() As Boolean
            Get
                ' A clone answers for the region it was cloned from. Otherwise collectionValue
                ' must already be set through InitCollection.
                If Not Me.clonedFromRegion Is Nothing Then
                    Return clonedFromRegion.IsFirstVisibleRegion
                Else
                    Return Me Is collectionValue.FirstVisibleRegion
                End If
            End Get
        End Property


        '  /// <summary>
        '  /// Returns if this scroll region is the last visible region (Read-Only)
        '  /// </summary>
        Public ReadOnly Property IsLastVisibleRegion() As Boolean
            Get
                ' Same clone delegation as IsFirstVisibleRegion.
                If Not Me.clonedFromRegion Is Nothing Then
                    Return clonedFromRegion.IsLastVisibleRegion
                Else
                    Return Me Is collectionValue.LastVisibleRegion
                End If
            End Get
        End Property

        Friend Property ScrollbarRect() As Rectangle
            Get
                Return Me.scrollbarRectValue
            End Get
            Set(ByVal Value As Rectangle)

                ' if the scrollbar rect has been set and the value passed in is equal to the 
                ' current value then just return. otherwise if the current region has it's scrollbar 
                ' already set and a new value is set then position the scrollbar.
                If Me.scrollbarRectSet AndAlso Me.ScrollbarRect.Equals(Value) Then
                    Return
                End If

                Me.scrollbarRectValue = Value
                Me.scrollbarRectSet = True
                If Me.scrollbarRectValue.IsEmpty Then

                    ' The field is read instead of the ScrollBarInfo property, so an empty rect
                    ' never creates a scrollbar just to hide it.
                    If Not Me.scrollBarInfoValue Is Nothing AndAlso Me.scrollBarInfoValue.Visible Then
                        Me.scrollBarInfoValue.Hide()
                    End If

                Else
                    ' A new non-empty rect repositions the scrollbar and resets its scroll info.
                    Me.PositionScrollbar(True)
                End If
            End Set
        End Property

#Region "SetOriginAndExtent - Friend"

        Friend Overridable Sub SetOriginAndExtent(ByVal origin As Integer, ByVal extent As Integer)
            ' Even when origin and extent are unchanged, the scrollbar is still positioned, but
            ' its scroll info is not reset.
            If Me.originValue = origin AndAlso Me.extentValue = extent Then
                Me.PositionScrollbar(False)
                Return
            End If

            Me.originValue = origin
            Me.extentValue = extent
            Me.PositionScrollbar(True)
        End Sub

#End Region 'SetOriginAndExtent - Friend

#Region "AreAnyOtherScrollRegionsVisible - Private"

        Private Function AreAnyOtherScrollRegionsVisible() As Boolean
            ' A clone checks visibility from the point of view of the region it was cloned from.
            If Not Me.clonedFromRegion Is Nothing Then
                Return clonedFromRegion.AreAnyOtherScrollRegionsVisible()
            End If

            Dim collection As ScrollRegionsCollectionBase = Me.Collection
            If Not collection Is Nothing Then
                For i As Integer = 0 To collection.Count - 1
                    Dim scrollRegion As ScrollRegionBase = TryCast(collection.GetItem(i), ScrollRegionBase)

                    ' Non-region items and this region itself are skipped.
                    If Not scrollRegion Is Nothing AndAlso scrollRegion IsNot Me AndAlso Not scrollRegion.Hidden Then
                        Return True
                    End If

                Next i
            End If

            Return False
        End Function

#End Region 'AreAnyOtherScrollRegionsVisible - Private

#Region "Hidden"

        '  /// <summary>
        '  /// Determines if the scroll region is displayed. If there are no other visible regions and you set 
        '  /// this property to true, an exception will be thrown.
        '  /// </summary>
        Public Property Hidden() As Boolean
            Get
                Return Me.hiddenValue
            End Get

            Set(ByVal Value As Boolean)
                If Value <> Me.hiddenValue Then

                    ' Only other regions are counted, so hiding the last visible region throws
                    ' before any state changes.
                    If Value AndAlso Not Me.AreAnyOtherScrollRegionsVisible Then
                        Throw New ArgumentException(SR.GetString("LE_ArgumentException_258"))
                    End If

                    ' The grid's active region is moved off this region before the flag is set.
                    ' Each disposal is guarded so that hiding during teardown skips the reset.
                    If Value AndAlso Not Me.Disposed AndAlso Not Me.Layout Is Nothing AndAlso Not Me.Layout.Disposed AndAlso Not Me.Layout.Grid Is Nothing AndAlso Not Me.Layout.Grid.IsDisposed Then
                        If Me Is Me.Layout.ActiveColScrollRegion Then
                            Me.Layout.Grid.InternalResetActiveColScrollRegion()
                        ElseIf Me Is Me.Layout.ActiveRowScrollRegion Then
                            Me.Layout.Grid.InternalResetActiveRowScrollRegion()
                        End If
                    End If

                    Me.hiddenValue = Value


                    If Not Me.Layout Is Nothing Then
                        Me.Layout.DirtyGridElement()
                    End If

                End If
            End Set
        End Property


        Protected Function ShouldSerializeHidden() As Boolean
            ' Only True is persisted, since False is the default.
            Return Me.hiddenValue
        End Function

        Public Sub ResetHidden()
            ' Setting Hidden to False never reaches the exception above, so resetting is always
            ' allowed.
            Me.Hidden = False
        End Sub

#End Region 'Hidden

#Region "Invalidate - Friend"

        Friend Sub Invalidate(ByVal intersectRect As Rectangle)
            ' Does nothing unless this layout is the one the grid displays.
            If Not Me.Layout.IsDisplayLayout Then
                Return
            End If

            If intersectRect.IntersectsWith(Me.Rect) Then
                ' Rectangle is a value type and was passed ByVal, so Intersect clips only the
                ' local copy to this region's rect before the invalidate.
                intersectRect.Intersect(Me.Rect)
                Me.Layout.Grid.ControlForGridDisplay.Invalidate(intersectRect)
            End If
        End Sub

#End Region ' Invalidate

#Region "Invalidate - Friend"

        Friend Sub Invalidate()
            If Not Me.Layout.IsDisplayLayout Then
                Return
            End If

            ' Invalidates the whole region.
            Me.Layout.Grid.ControlForGridDisplay.Invalidate(Me.Rect)
        End Sub

#End Region ' Invalidate

#Region "ShouldSerialize - Public"

        '  /// <summary>
        '  /// Similar to ShouldSerialize<i>Property</i> methods offered by Visual Designers. Returns true if any of the scroll region properties have a non-default value.
        '  /// </summary>
        Public Overridable Function ShouldSerialize() As Boolean
            ' Extent and Origin are not counted, so a region with only a nondefault extent reports
            ' False here even though GetObjectData still writes it.
            Return Me.ShouldSerializeHidden OrElse Me.ShouldSerializeScrollbar() OrElse Me.ShouldSerializeSizingMode OrElse Me.ShouldSerializeTag()
        End Function

#End Region ' ShouldSerialize

#Region "Reset - Public"

        '  /// <summary>
        '  /// Resets the <see cref="ScrollRegionBase"/> to its default state/configuration.
        '  /// </summary>
        Public Overridable Sub Reset()
            Me.ResetHidden()
            Me.ResetScrollbar()
            Me.ResetSizingMode()
            Me.ResetTag()
        End Sub

#End Region ' Reset

#Region "Scrollbar"

        '  /// <summary>
        '  /// Determines if the scrollable region will display it's scrollbar when in a synchronized state. The default 
        '  /// setting is ScrollBar.Default, which allows the ScrollbarSynchronized setting in the LayoutScrollbars object to 
        '  /// take affect. 
        '  /// </summary>
        Public Property Scrollbar() As Win.UltraWinGrid.Scrollbar

            Get
                Return Me.scrollbarValue
            End Get

            Set(ByVal Value As Win.UltraWinGrid.Scrollbar)

                If Value <> Me.scrollbarValue Then

                    ' Validation runs only when the value changes. Values outside the enum are
                    ' rejected and the old value is kept.
                    If Not System.Enum.IsDefined(GetType(Win.UltraWinGrid.Scrollbar), Value) Then
                        Throw New ArgumentException(SR.GetString("LE_ArgumentException_259"))
                    End If

                    Me.scrollbarValue = Value

                    ' Listeners are notified only on an actual change.
                    Me.NotifyPropChange(PropertyIds.Scrollbar, Nothing)

                End If


            End Set

        End Property


        Protected Function ShouldSerializeScrollbar() As Boolean
            Return Me.scrollbarValue <> Win.UltraWinGrid.Scrollbar.Default
        End Function

        '  /// <summary>
        '  /// Resets the <see cref="Scrollbar"/> property to its default value (<c>Scrollbar.Default</c>)
        '  /// </summary>
        Public Sub ResetScrollbar()
            Me.Scrollbar = Win.UltraWinGrid.Scrollbar.Default
        End Sub

#End Region ' Scrollbar

#Region "SizingMode"

        '  /// <summary>
        '  /// Returns or sets a value determining the scrollregion's sizing mode. The default setting is <b>SizingMode.Free</b>
        '  /// which allows the user to size this region freely. When the setting <b>SizingMode.Fixed</b> is used the region will 
        '  /// remain a fixed size and the user will not be allowed to resize it.
        '  /// </summary>
        '  /// <remarks><seealso cref="SizingMode"/> enumeration</remarks>
        Public Property SizingMode() As Win.UltraWinGrid.SizingMode

            Get
                Return Me.sizingModeValue
            End Get

            Set(ByVal Value As Win.UltraWinGrid.SizingMode)

                If Value <> Me.sizingModeValue Then

                    ' Values outside the enum are rejected and the old mode is kept.
                    If Not System.Enum.IsDefined(GetType(Win.UltraWinGrid.SizingMode), Value) Then
                        Throw New ArgumentException(SR.GetString("LE_ArgumentException_260"))
                    End If

                    Me.sizingModeValue = Value

                    Me.NotifyPropChange(PropertyIds.SizingMode, Nothing)

                End If


            End Set

        End Property

        Protected Function ShouldSerializeSizingMode() As Boolean
            Return Me.sizingModeValue <> Win.UltraWinGrid.SizingMode.Free
        End Function

        '  /// <summary>
        '  /// Resets the <see cref="SizingMode"/> to its default state
        '  /// </summary>
        Public Sub ResetSizingMode()
            Me.SizingMode = Win.UltraWinGrid.SizingMode.Free
        End Sub

#End Region ' SizingMode

#End Region ' Public Properties and Methods

#Region "Protected Methods"

#Region "ShowScrollbar"

        Protected Sub ShowScrollbar(ByVal show As Boolean, ByVal resetScrollInfo As Boolean)
            If show Then
                ' Goes through the property, so the scrollbar is created here if it does not exist
                ' yet.
                Me.ScrollBarInfo.Show()
            Else
                Me.ScrollBarInfo.Hide()
            End If

            If resetScrollInfo Then
                Me.ResetScrollInfo()
            End If
        End Sub

#End Region ' ShowScrollbar

#Region "ScrollbarResolved - Protected"

        Protected ReadOnly Property ScrollbarResolved() As Win.UltraWinGrid.Scrollbar
            Get
                ' A clone takes its setting from the region it was cloned from, ignoring its own
                ' Scrollbar value.
                If Me.IsClone Then
                    Return ClonedFrom.ScrollbarResolved
                End If

                ' Default defers to the layout's resolved Scrollbars. An orientation-specific
                ' setting shows the bar only on matching regions, and Automatic maps to
                ' ShowIfNeeded.
                If Win.UltraWinGrid.Scrollbar.Default = Me.Scrollbar Then
                    Select Case Me.Layout.ScrollbarsResolved
                        Case Scrollbars.None
                            Return Win.UltraWinGrid.Scrollbar.Hide


                        Case Scrollbars.Vertical
                            If Me.IsVerticalScrollbar() Then
                                Return Win.UltraWinGrid.Scrollbar.Show
                            Else
                                Return Win.UltraWinGrid.Scrollbar.Hide
                            End If


                        Case Scrollbars.Horizontal
                            If Me.IsVerticalScrollbar() Then
                                Return Win.UltraWinGrid.Scrollbar.Hide
                            Else
                                Return Win.UltraWinGrid.Scrollbar.Show
                            End If


                        Case Scrollbars.Both
                            Return Win.UltraWinGrid.Scrollbar.Show


                        Case Scrollbars.Automatic
                            Return Win.UltraWinGrid.Scrollbar.ShowIfNeeded


                        ' Any other layout value falls back to showing the bar.
                        Case Else
                            Return Win.UltraWinGrid.Scrollbar.Show
                    End Select
                Else
                    Return Me.Scrollbar
                End If
            End Get
        End Property

#End Region ' ScrollbarResolved - Protected

#Region "IsVerticalScrollbar"

        Protected MustOverride ReadOnly Property IsVerticalScrollbar() As Boolean

#End Region ' IsVerticalScrollbar

#End Region ' Protected Methods

#Region "ExclusiveItems - Internal"

        Friend ReadOnly Property ExclusiveItems() As HeadersCollection
            Get
                ' Created on first access with an initial capacity of 0. Callers that only need to
                ' test for content should use HasExclusiveItems, which never creates the
                ' collection.
                If Me.exclusiveItemsValue Is Nothing Then
                    Me.exclusiveItemsValue = New HeadersCollection(0)
                End If
                Return Me.exclusiveItemsValue
            End Get
        End Property


        Friend ReadOnly Property HasExclusiveItems() As Boolean
            Get
                Return Not Me.exclusiveItemsValue Is Nothing AndAlso Me.exclusiveItemsValue.Count > 0
            End Get
        End Property

#End Region ' ExclusiveItems - Internal

#Region "WillScrollbarBeShown - Friend"

        Friend Function WillScrollbarBeShown() As Boolean
            Return Me.WillScrollbarBeShown(ScrollbarVisibility.Check)
        End Function


        Friend ReadOnly Property CanScrollbarBeShown() As Boolean
            Get
                Dim resolved As Win.UltraWinGrid.Scrollbar = Me.ScrollbarResolved

                ' Only Hide rules the scrollbar out; Default and unknown values count as showable.
                Select Case resolved
                    Case Win.UltraWinGrid.Scrollbar.Show, Win.UltraWinGrid.Scrollbar.ShowIfNeeded
                        Return True


                    Case Win.UltraWinGrid.Scrollbar.Hide
                        Return False


                    Case Else
                        Return True
                End Select
            End Get

        End Property

#End Region ' WillScrollbarBeShown - Friend

#Region "CachedScrollOrigin - Friend"

        Friend ReadOnly Property CachedScrollOrigin() As Integer
            Get
                ' The cached value is stored offset by SCROLL_ORIGIN_BASE and the offset is
                ' removed here. For example, a cached value of base + 13 reads as 13.
                Return Me.cachedScrollOriginValue - SCROLL_ORIGIN_BASE
            End Get
        End Property

#End Region ' CachedScrollOrigin

#Region "BrushOrigin - Friend"

        Friend ReadOnly Property BrushOrigin() As Integer
            Get
                ' Uses the raw offset value, not CachedScrollOrigin. Because SCROLL_ORIGIN_BASE is
                ' a multiple of 8, the result matches the unoffset origin's phase while the raw
                ' value is non-negative. For example, raw = base + 13 gives 5. A negative raw
                ' value gives a result between -7 and 0, since Mod keeps the sign of the dividend.
                Return Me.cachedScrollOriginValue Mod 8
            End Get
        End Property

#End Region ' BrushOrigin

#Region "PenOrigin - Friend"

        Friend ReadOnly Property PenOrigin() As Integer
            Get
                ' Same reasoning as BrushOrigin with a period of 2. For example, raw = base + 13
                ' gives 1.
                Return Me.cachedScrollOriginValue Mod 2
            End Get
        End Property

#End Region ' PenOrigin

#Region "MustOverride"

        Protected MustOverride Sub ResetScrollInfo()
        Friend MustOverride Function OnScroll(ByVal scrollBar As Infragistics.Win.UltraWinScrollBar.ScrollBarInfo, ByVal scrollType As ScrollEventType, ByVal exitEditMode As Boolean, ByVal invalidateRegion As Boolean) As Boolean

        Friend MustOverride Sub CheckIfSizeChanged()
        Friend MustOverride Function WillScrollbarBeShown(ByVal assumeRowScrollbarsVisible As ScrollbarVisibility) As Boolean
        Friend MustOverride Sub PositionScrollbar(ByVal resetScrollInfo As Boolean)
        Public MustOverride ReadOnly Property IsActiveScrollRegion() As Boolean
        Public MustOverride ReadOnly Property Rect() As Rectangle

#End Region ' MustOverride

    End Class 'ScrollRegionBase

#End Region ' ScrollRegionBase Class

End Namespace ' Infragistics.Win.UltraWinGrid
