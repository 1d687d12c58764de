' Provides two abstract bases for the grid. GridItemBase serves selectable, activatable grid
' items: its GetUIElement overloads all end in one abstract GetUIElement, and its InvalidateItem
' overloads all end in one worker, each filling in the layout's active row and column scroll
' regions when the caller leaves them out. It also passes its overridable Selected, Selectable,
' Draggable and IsTabStop members through to ISelectableItem. SpecialBoxBase holds the settings of
' a layout-owned box: hidden flag, border and connector styles, connector color, prompt text and a
' lazily created appearance holder, each with ShouldSerialize and Reset members used by the
' designer, by binary serialization and by InitializeFrom. Its property setters raise
' NotifyPropChange only when the value really changes, and the appearance holder is hooked to or
' unhooked from the sub-object change handler wherever it is created, cloned or disposed.
#Region "Imports"

Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.Serialization

Imports Infragistics.Shared

#End Region

Namespace Infragistics.Win.UltraWinGrid

#Region "GridItemBase"

    '**************************************************
    '
    ' GridItemBase
    '
    '**************************************************
    Public MustInherit Class GridItemBase
        Inherits SubObjectBase
        Implements ISelectableItem

#Region "Private Members"

        ''' <summary>
        ''' Backing flag for the selected state; InternalSelect writes it and raises a Selected
        ''' notification only when the value actually flips, so setting the same value twice
        ''' notifies once.
        ''' </summary>
        Protected selectedValue As Boolean = False

        ''' <summary>
        ''' Abstract hook each derived item type implements; nothing in this base class calls it.
        ''' </summary>
        Friend MustOverride Sub CalcSelectionRange(ByVal newSelection As Selected, ByVal clearExistingSelection As Boolean, ByVal [select] As Boolean, ByVal initialSelection As Selected)

#End Region 'Private Members

#Region "Base Class Overrides"

        '/// <summary>
        '/// Returns the band with which this item is associated.
        '/// </summary>
        Public MustOverride ReadOnly Property Band() As UltraGridBand


        '/// <summary>
        '/// Returns the UI element for the item.
        '/// </summary>
        Public MustOverride Function [GetUIElement](ByVal rsr As RowScrollRegion, ByVal csr As ColScrollRegion, ByVal verifyElements As Boolean) As UIElement


        Friend MustOverride ReadOnly Property PivotOnRowScrollRegion() As Boolean
        Friend MustOverride ReadOnly Property PivotOnColScrollRegion() As Boolean


        '/// <summary>
        '/// Gets or sets the selected state.
        '/// </summary>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public MustOverride Property Selected() As Boolean


        ' This is a resolved version of the Activation property.
        '
        Friend MustOverride ReadOnly Property ActivationResolved() As Activation


        ' This method returns the default SelectionStrategy object
        ' for this item.
        '
        Friend MustOverride ReadOnly Property SelectionStrategyDefault() As ISelectionStrategy


#End Region 'Base Class Overrides

#Region "GetUIElement Overloads"

        ''' <summary>
        ''' Takes the active regions from Band.Layout directly and lets the caller decide whether
        ''' elements are verified, unlike the shorter overloads, which always pass True.
        ''' </summary>
        Public Function [GetUIElement](ByVal verifyElements As Boolean) As UIElement
            Dim layout As UltraGridLayout = Me.Band.Layout
            Return Me.GetUIElement(layout.ActiveRowScrollRegion, layout.ActiveColScrollRegion, verifyElements)
        End Function

        ''' <summary>
        ''' Parameterless form: starts from the grid's active row region, and the next overload adds
        ''' the grid's active column region and verifyElements True.
        ''' </summary>
        Public Function GetUIElement() As UIElement
            Return Me.GetUIElement(Me.Band.Layout.Grid.ActiveRowScrollRegion)
        End Function

        ''' <summary>
        ''' Fills in the grid's active column region for the given row region.
        ''' </summary>
        Public Function GetUIElement(ByVal rsr As RowScrollRegion) As UIElement
            Return Me.GetUIElement(rsr, Me.Band.Layout.Grid.ActiveColScrollRegion)
        End Function

        ''' <summary>
        ''' Fills in the grid's active row region for the given column region.
        ''' </summary>
        Public Function GetUIElement(ByVal csr As ColScrollRegion) As UIElement
            Return Me.GetUIElement(Me.Band.Layout.Grid.ActiveRowScrollRegion, csr)
        End Function

        ''' <summary>
        ''' Every overload without an explicit verifyElements ends here with True, so plain
        ''' GetUIElement calls ask for verified elements.
        ''' </summary>
        Public Function GetUIElement(ByVal rsr As RowScrollRegion, ByVal csr As ColScrollRegion) As UIElement
            Return Me.GetUIElement(rsr, csr, True)
        End Function

#End Region 'GetUIElement Overloads

#Region "InvalidateItem Overloads"

        ''' <summary>
        ''' The InvalidateItem overloads below only supply defaults: a missing region becomes the
        ''' active one and a missing recalcRects becomes False, that is, a plain repaint.
        ''' </summary>
        Friend Sub InvalidateItem(ByVal rsr As RowScrollRegion, ByVal csr As ColScrollRegion)
            Me.InvalidateItem(rsr, csr, False)
        End Sub

        Friend Sub InvalidateItem(ByVal rsr As RowScrollRegion)
            Me.InvalidateItem(rsr, Me.Band.Layout.Grid.ActiveColScrollRegion, False)
        End Sub

        Friend Sub InvalidateItem(ByVal csr As ColScrollRegion)
            Me.InvalidateItem(Me.Band.Layout.Grid.ActiveRowScrollRegion, csr, False)
        End Sub


        Friend Sub InvalidateItem()
            Me.InvalidateItem(Me.Band.Layout.Grid.ActiveRowScrollRegion, Me.Band.Layout.Grid.ActiveColScrollRegion, False)
        End Sub

        ''' <summary>
        ''' Unlike the overloads above, this one and the next take the missing active region from
        ''' Band.Layout rather than Band.Layout.Grid.
        ''' </summary>
        Friend Sub InvalidateItem(ByVal rsr As RowScrollRegion, ByVal recalcRects As Boolean)
            Me.InvalidateItem(rsr, Me.Band.Layout.ActiveColScrollRegion, recalcRects)
        End Sub

        Friend Sub InvalidateItem(ByVal csr As ColScrollRegion, ByVal recalcRects As Boolean)
            Me.InvalidateItem(Me.Band.Layout.ActiveRowScrollRegion, csr, recalcRects)
        End Sub

        Friend Sub InvalidateItem(ByVal recalcRects As Boolean)
            Me.InvalidateItem(Me.Band.Layout.Grid.ActiveRowScrollRegion, Me.Band.Layout.Grid.ActiveColScrollRegion, recalcRects)
        End Sub

        ''' <summary>
        ''' Worker behind every InvalidateItem overload; it marks only this item's element in one
        ''' row/column region pair for repaint or re-layout.
        ''' </summary>
        Friend Sub InvalidateItem(ByVal rsr As RowScrollRegion, ByVal csr As ColScrollRegion, ByVal recalcRects As Boolean)
            ' While the grid is in an update batch nothing is invalidated, so callers need not
            ' check IsUpdating themselves.
            If Me.Band IsNot Nothing AndAlso Me.Band.Layout IsNot Nothing AndAlso Me.Band.Layout.Grid IsNot Nothing AndAlso Me.Band.Layout.Grid.IsUpdating Then
                Return
            End If

            ' verifyElements False just looks up an existing element; an item that is not
            ' currently shown in this region pair yields Nothing and nothing is done.
            Dim element As UIElement = Me.GetUIElement(rsr, csr, False)

            If element IsNot Nothing Then
                ' recalcRects True marks the child elements dirty so their positions are
                ' recomputed, which is heavier than a repaint; False only invalidates the
                ' element's area.
                If recalcRects Then
                    element.DirtyChildElements()
                Else
                    element.Invalidate()
                End If
            End If
        End Sub

        Friend Sub InvalidateItemAllRegions()
            Me.InvalidateItemAllRegions(False)
        End Sub

        ''' <summary>
        ''' Invalidates the item in every visible row/column region pair. Example: two visible row
        ''' regions and three column regions with one hidden make 2 x 2 = 4 InvalidateItem calls.
        ''' </summary>
        Friend Sub InvalidateItemAllRegions(ByVal recalcRects As Boolean)
            If Me.Band IsNot Nothing AndAlso Me.Band.Layout IsNot Nothing AndAlso Me.Band.Layout.Grid IsNot Nothing AndAlso Me.Band.Layout.Grid.IsUpdating Then
                Return
            End If

            ' Both collections come from the band's layout; the IsUpdating guard above has already
            ' returned during update batches.
            Dim rsrs As RowScrollRegionsCollection = Me.Band.Layout.RowScrollRegions
            Dim csrs As ColScrollRegionsCollection = Me.Band.Layout.ColScrollRegions
            Dim i As Integer
            Dim j As Integer


            ' Hidden or Nothing regions are skipped on both axes, so no element is looked up in a
            ' region that is not shown.
            For i = 0 To rsrs.Count - 1
                If (rsrs(i) IsNot Nothing) AndAlso Not rsrs(i).Hidden Then

                    For j = 0 To csrs.Count - 1
                        If csrs(j) IsNot Nothing AndAlso Not csrs(j).Hidden Then
                            Me.InvalidateItem(rsrs(i), csrs(j), recalcRects)
                        End If
                    Next
                End If
            Next
        End Sub
#End Region 'InvalidateItem Overloads

#Region "SetFocusAndActivate Overloads"

        ''' <summary>
        ''' Base behaviour activates nothing; it only reports whether the item's resolved activation
        ''' is Disabled. Derived items override this with the real focus and activation work.
        ''' </summary>
        Friend Overridable Function SetFocusAndActivate(ByVal byMouse As Boolean, ByVal enterEditMode As Boolean, ByVal byTabKey As Boolean) As Boolean
            Return Me.IsDisabled
        End Function 'SetFocusAndActivate overload


        ''' <summary>
        ''' The shorter overloads fill in defaults: byMouse True when nothing is given, and
        ''' enterEditMode and byTabKey False.
        ''' </summary>
        Friend Overridable Function SetFocusAndActivate() As Boolean
            Return Me.SetFocusAndActivate(True, False, False)
        End Function

        Friend Overridable Function SetFocusAndActivate(ByVal byMouse As Boolean) As Boolean
            Return Me.SetFocusAndActivate(byMouse, False, False)
        End Function

        Friend Overridable Function SetFocusAndActivate(ByVal byMouse As Boolean, ByVal enterEditMode As Boolean) As Boolean
            Return Me.SetFocusAndActivate(byMouse, enterEditMode, False)
        End Function

        ''' <summary>
        ''' Derived from ActivationResolved, so it follows whatever activation rule the concrete
        ''' item resolves.
        ''' </summary>
        Friend Overridable ReadOnly Property IsDisabled() As Boolean
            Get
                Return Me.ActivationResolved = Activation.Disabled
            End Get
        End Property

#End Region 'SetFocusAndActivate Overloads

#Region "Activated"

        ' Activated property on GridItemBase so the row can forward
        ' the activate call to this property.
        '
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overridable Property Activated() As Boolean
            Get
                ' The base item is never activated: the getter always returns False and the setter
                ' ignores its value; derived types that support activation override both.
                Return False
            End Get
            Set(ByVal Value As Boolean)
            End Set
        End Property


#End Region 'Activated

#Region "Selectable"

        ''' <summary>
        ''' Base defaults: every item is selectable, none is draggable, and every item is a tab
        ''' stop, until a derived type overrides these.
        ''' </summary>
        Protected Friend Overridable ReadOnly Property Selectable() As Boolean
            Get
                Return True
            End Get
        End Property
#End Region 'Selectable

#Region "Draggable"

        Protected Friend Overridable ReadOnly Property Draggable() As Boolean
            Get
                Return False
            End Get
        End Property
#End Region 'Draggable

#Region "Misc Shared Elements"

        Public Overridable ReadOnly Property IsTabStop() As Boolean
            Get
                Return True
            End Get
        End Property

#End Region 'Misc Shared Elements

#Region "Internal Methods"

        ''' <summary>
        ''' Changes the selected flag without going through the Selected property, raising a
        ''' Selected notification only on a real change.
        ''' </summary>
        Friend Overridable Sub InternalSelect(ByVal value As Boolean)
            If selectedValue <> value Then
                selectedValue = value
                Me.NotifyPropChange(PropertyIds.Selected, Nothing)
            End If
        End Sub

        ''''''''''''''''''''''''''''
        ' Type conversion routines
        ''''''''''''''''''''''''''''
        Friend Overridable Function GetRow() As UltraGridRow
            ' Base returns Nothing; only an override in a row-based type produces a row, so
            ' callers can treat Nothing as "not a row".
            Return Nothing
        End Function 'GetRow


        ''' <summary>
        ''' Same pattern as GetRow: Nothing unless a column-based type overrides it.
        ''' </summary>
        Friend Overridable Function GetColumn() As UltraGridColumn
            Return Nothing
        End Function


        Friend Overridable Sub AddToCollection(ByVal selectedValue As Selected)
            ' this will be overridden in data bound objects to add the specified
            ' object to the object's collection
        End Sub

        Friend Overridable Sub RemoveFromCollection(ByVal selectedValue As Selected)
            ' this will be overridden in data bound objects to remove the specified
            ' object from the object's collection
        End Sub

        ''' <summary>
        ''' No-op in the base; derived types override it when they need to record an initial
        ''' selection.
        ''' </summary>
        Friend Overridable Sub SetInitialSelection(ByVal currentSelection As Selected, ByVal initialSelection As Selected)
        End Sub

        ' Represents the overall selection state for this object
        '
        Friend MustOverride ReadOnly Property SelectChangeType() As SelectChange


#End Region 'Internal Methods

#Region "ISelectableItem Interface"

        ''' <summary>
        ''' Private explicit implementations forward to the overridable members, so ISelectableItem
        ''' callers always see a derived type's overrides.
        ''' </summary>
        Private ReadOnly Property IsSelected() As Boolean Implements ISelectableItem.IsSelected
            Get
                Return Me.Selected
            End Get
        End Property

        Private ReadOnly Property IsSelectable() As Boolean Implements ISelectableItem.IsSelectable
            Get
                Return Me.Selectable
            End Get
        End Property

        Private ReadOnly Property IsDraggable() As Boolean Implements ISelectableItem.IsDraggable
            Get
                Return Me.Draggable
            End Get
        End Property

        Private ReadOnly Property ISelectableItem_IsTabStop() As Boolean Implements ISelectableItem.IsTabStop
            Get
                Return Me.IsTabStop
            End Get
        End Property


#End Region

    End Class 'GridItemBase

    '/// <summary>
    '/// Generic framework for elements of the grid which can be activated.
    '/// </summary>
    Public MustInherit Class ActivateableGridItemBase
        Inherits GridItemBase

#Region "Methods"

        ''' <summary>
        ''' Repaints the item in the active regions only, whether focus was gained or lost;
        ''' fGotFocus is not used here.
        ''' </summary>
        Friend Overridable Sub OnGridFocusChange(ByVal fGotFocus As Boolean)
            Me.InvalidateItem()
        End Sub
#End Region 'Methods

    End Class 'ActivateableGridItemBase

#End Region 'GridItemBase

#Region "SpecialBoxBase"

    ''' <summary>
    ''' ExpandableObjectConverter lets a property grid expand the box into its individual settings.
    ''' </summary>
    <Serializable(), _
    TypeConverter(GetType(ExpandableObjectConverter))> _
    Public MustInherit Class SpecialBoxBase
        Inherits SubObjectBase

#Region "Private Members"

        ''' <summary>
        ''' Starts True to match the base DefaultHidden; the constructor's Reset then sets it from
        ''' the overridable DefaultHidden anyway.
        ''' </summary>
        Private hiddenValue As Boolean = True

        ''' <summary>
        ''' Created on first use by the Appearance getter or setter; stays Nothing for boxes whose
        ''' appearance is never touched.
        ''' </summary>
        Private appearanceHolder As AppearanceHolder = Nothing

        ''' <summary>
        ''' Nothing after the serialization constructor until InitLayout supplies the owning layout.
        ''' </summary>
        Private layoutValue As UltraGridLayout = Nothing

        ''' <summary>
        ''' Nothing means "use DefaultPrompt"; an empty assignment is stored as a single space, not
        ''' Nothing.
        ''' </summary>
        Private promptValue As String = Nothing

#End Region 'Private Members

#Region "Constructor"

        ''' <summary>
        ''' Reset is overridable and runs here, so a derived Reset, DefaultHidden or DefaultPrompt
        ''' runs before the derived constructor body has set up its own state.
        ''' </summary>
        Protected Sub New(ByVal layout As UltraGridLayout)
            Me.layoutValue = layout
            Me.Reset()
        End Sub

#End Region 'Constructor

#Region "Appearance"
        '/// <summary>
        '/// Contains formatting attributes of the box.
        '/// </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
        LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_SpecialBoxBase_P_Appearance")> _
        Public Property Appearance() As AppearanceBase
            Get
                ' Merely reading Appearance creates the holder and hooks its change event, so a
                ' box becomes observable through it even if nothing is assigned.
                Dim appHolder As AppearanceHolder = Me.appearanceHolder

                If appHolder Is Nothing Then

                    appHolder = New AppearanceHolder()
                    AddHandler appHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                    Me.appearanceHolder = appHolder
                End If

                ' Re-points the holder at the layout's shared Appearances collection on every
                ' read, so it resolves against the current layout.
                If Me.Layout IsNot Nothing Then
                    appHolder.Collection = Me.layoutValue.Appearances
                End If

                Return appHolder.Appearance
            End Get
            Set(ByVal Value As AppearanceBase)
                ' Proceeds when there is no holder yet, the holder has no appearance, or a
                ' different object is being assigned; assigning the same appearance again is a
                ' no-op.
                If Me.appearanceHolder Is Nothing OrElse Not Me.appearanceHolder.HasAppearance OrElse Me.appearanceHolder.Appearance IsNot Value Then
                    Dim appHolder As AppearanceHolder = Me.appearanceHolder

                    If appHolder Is Nothing Then

                        appHolder = New AppearanceHolder()
                        AddHandler appHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                        Me.appearanceHolder = appHolder
                    End If

                    If Me.Layout IsNot Nothing Then
                        appHolder.Collection = Me.layoutValue.Appearances
                    End If

                    ' The holder is created and bound to the collection before the value is
                    ' stored, the same order the getter uses.
                    appHolder.Appearance = Value

                    Me.NotifyPropChange(PropertyIds.Appearance, Nothing)
                End If
            End Set
        End Property


        ''' <summary>
        ''' Serialized only when an appearance exists and the holder itself reports non-default
        ''' content.
        ''' </summary>
        Protected Function ShouldSerializeAppearance() As Boolean
            Return Me.HasAppearance AndAlso Me.appearanceHolder.ShouldSerialize()
        End Function
        '/// <summary>
        '/// Returns a boolean indicating whether the Appearance property has been set.
        '/// </summary>
        '/// <value>Returns a value of true if the it has been set.</value>
        '/// 
        '/// <seealso cref="Appearance"/>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasAppearance() As Boolean
            Get
                Return Me.appearanceHolder IsNot Nothing AndAlso Me.appearanceHolder.HasAppearance
            End Get
        End Property

        '/// <summary>
        '/// Resets the Appearance object to its virgin state.
        '/// </summary>
        '/// <seealso cref="Appearance"/>
        '/// <seealso cref="HasAppearance"/>
        Public Sub ResetAppearance()
            ' Clears the holder's appearance but keeps the holder and its event hook, so later
            ' assignments notify normally.
            If Me.HasAppearance Then
                Me.appearanceHolder.Reset()
                Me.NotifyPropChange(PropertyIds.Appearance)
            End If
        End Sub

#End Region 'Appearance

#Region "Layout"

        Friend ReadOnly Property Layout() As UltraGridLayout
            Get
                Return Me.layoutValue
            End Get
        End Property

#End Region 'Layout

#Region "Hidden"

        ' Overridable default value of the Hidden property.
        '
        Friend Overridable ReadOnly Property DefaultHidden() As Boolean
            Get
                ' Base default for Hidden; derived boxes that are shown by default override it,
                ' and ShouldSerializeHidden and ResetHidden both compare against it.
                Return True
            End Get
        End Property

        <LocalizedCategory("LC_Display"), LocalizedDescription("LD_SpecialBoxBase_P_Hidden")> _
        Public Property Hidden() As Boolean
            Get
                Return Me.hiddenValue
            End Get
            Set(ByVal Value As Boolean)
                If Me.hiddenValue <> Value Then
                    Me.hiddenValue = Value

                    Me.NotifyPropChange(PropertyIds.Hidden, Nothing)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeHidden() As Boolean
            Return Me.hiddenValue <> Me.DefaultHidden
        End Function

        Public Sub ResetHidden()
            Me.Hidden = Me.DefaultHidden
        End Sub

#End Region 'Hidden

#Region "BorderStyle"

        Private borderStyleValue As UIElementBorderStyle

        <LocalizedCategory("LC_Display"), LocalizedDescription("LD_SpecialBoxBase_P_BorderStyle")> _
        Public Property BorderStyle() As UIElementBorderStyle
            Get
                Return Me.borderStyleValue
            End Get
            Set(ByVal Value As UIElementBorderStyle)
                ' The equality check comes before the enum check, so assigning the current value
                ' never throws, even an undefined one.
                If Value <> Me.borderStyleValue Then
                    If Not [Enum].IsDefined(GetType(UIElementBorderStyle), Value) Then
                        Throw New ArgumentException(SR.GetString("LE_ArgumentException_163"))
                    End If

                    Me.borderStyleValue = Value

                    Me.NotifyPropChange(PropertyIds.BorderStyle, Nothing)
                End If
            End Set
        End Property ' Accessors

        ''' <summary>
        ''' Default is UIElementBorderStyle.Default; only other values are serialized.
        ''' </summary>
        Protected Function ShouldSerializeBorderStyle() As Boolean
            Return Me.borderStyleValue <> UIElementBorderStyle.Default
        End Function

        Public Sub ResetBorderStyle()
            Me.BorderStyle = UIElementBorderStyle.[Default]
        End Sub

#End Region 'BorderStyle

#Region "ButtonConnectorStyle"
        '/// <summary>
        '/// Defines the border that surrounds the popup button (if available).
        '/// </summary>
        Private buttonConnectorStyleValue As UIElementBorderStyle

        '/// <summary>
        '/// Defines the border that surrounds the popup button (if available).
        '/// </summary>
        <LocalizedDescription("LD_SpecialBoxBase_P_ButtonConnectorStyle"), LocalizedCategory("LC_Appearance")> _
        Public Property ButtonConnectorStyle() As UIElementBorderStyle
            ' Conditionally update.
            '
            ' Accessors
            Get
                Return Me.buttonConnectorStyleValue
            End Get
            Set(ByVal Value As UIElementBorderStyle)
                ' Same pattern as BorderStyle: compare, validate that the value is a defined enum
                ' member, store, notify.
                If Value <> Me.buttonConnectorStyleValue Then
                    If Not [Enum].IsDefined(GetType(UIElementBorderStyle), Value) Then
                        Throw New ArgumentException(SR.GetString("LE_ArgumentException_268"))
                    End If

                    Me.buttonConnectorStyleValue = Value

                    Me.NotifyPropChange(PropertyIds.ButtonConnectorStyle, Nothing)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeButtonConnectorStyle() As Boolean
            Return Me.buttonConnectorStyleValue <> UIElementBorderStyle.[Default]
        End Function

        ''' <summary>
        ''' Writes the field directly instead of going through the setter, so resetting raises no
        ''' ButtonConnectorStyle notification.
        ''' </summary>
        Public Sub ResetButtonConnectorStyle()
            Me.buttonConnectorStyleValue = UIElementBorderStyle.Default
        End Sub
#End Region 'ButtonConnectorStyle

#Region "InitializeFrom"

        '/// <summary>
        '/// Copies all of the properties from the <paramref name="source"/>.
        '/// </summary>
        '/// <param name="source">The object to copy properties from.</param>
        Friend Overridable Sub InitializeFrom(ByVal source As SpecialBoxBase, ByVal categories As PropertyCategories)
            ' Copies nothing unless the General bit is in categories; other category bits alone
            ' return at once.
            If (categories And PropertyCategories.General) = 0 Then
                Return
            End If

            ' Values go through the public setters, so each changed property notifies and the
            ' style values are validated again.
            Me.Hidden = source.hiddenValue
            Me.BorderStyle = source.borderStyleValue
            Me.ButtonConnectorStyle = source.buttonConnectorStyleValue
            Me.ButtonConnectorColor = source.buttonConnectorColorValue

            ' When the source has no holder, this box keeps its own. Otherwise the old holder is
            ' unhooked first, so it no longer raises changes into this box, and the clone is
            ' hooked in its place.
            If Not source.appearanceHolder Is Nothing Then
                If Me.appearanceHolder IsNot Nothing Then
                    RemoveHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Me.appearanceHolder = source.appearanceHolder.Clone()
                AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            ' Uses the raw source field. If source.promptValue is Nothing while this box has a
            ' prompt, the setter stores a single space rather than restoring the default.
            Me.Prompt = source.promptValue

            ' The tag is copied only when the source would serialize it, and it is written to the
            ' field directly without a notification.
            If source.ShouldSerializeTag() Then
                Me.tagValue = source.Tag
            End If
        End Sub

#End Region 'InitializeFrom

#Region "ButtonConnectorColor"
        '/// <summary>
        '/// Defines the color of the popup button's border lines. (When shown with
        '/// grid lines present).
        '/// </summary>
        Private buttonConnectorColorValue As Color

        '/// <summary>
        '/// Defines the color of the popup button's border lines. (When shown with
        '/// grid lines present).
        '/// </summary>
        <LocalizedDescription("LD_SpecialBoxBase_P_ButtonConnectorColor"), LocalizedCategory("LC_Appearance")> _
        Public Property ButtonConnectorColor() As Color
            ' Conditionally update.
            '
            ' Accessors
            Get
                Return Me.buttonConnectorColorValue
            End Get
            Set(ByVal Value As Color)
                ' Color uses value equality, so assigning an equal color causes no notification.
                If Value <> Me.buttonConnectorColorValue Then
                    Me.buttonConnectorColorValue = Value

                    Me.NotifyPropChange(PropertyIds.ButtonConnectorColor, Nothing)
                End If
            End Set
        End Property

        ''' <summary>
        ''' DarkBlue is the default connector color; both the serialization test and the reset use
        ''' it.
        ''' </summary>
        Protected Function ShouldSerializeButtonConnectorColor() As Boolean
            Return Me.buttonConnectorColorValue <> Color.DarkBlue
        End Function

        Public Sub ResetButtonConnectorColor()
            Me.ButtonConnectorColor = Color.DarkBlue
        End Sub
#End Region 'ButtonConnectorColor

#Region "ShouldSerialize, Reset"

        ''' <summary>
        ''' True as soon as any one setting differs from its default, including the tag.
        ''' </summary>
        Public Overridable Function ShouldSerialize() As Boolean
            Return Me.ShouldSerializeBorderStyle() _
                OrElse Me.ShouldSerializeButtonConnectorColor() _
                OrElse Me.ShouldSerializeButtonConnectorStyle() _
                OrElse Me.ShouldSerializeHidden() _
                OrElse Me.ShouldSerializePrompt() _
                OrElse Me.ShouldSerializeTag() _
                OrElse Me.ShouldSerializeAppearance()
        End Function

        ''' <summary>
        ''' Restores each setting to its default; the tag is not reset here.
        ''' </summary>
        Public Overridable Sub Reset()
            Me.ResetBorderStyle()
            Me.ResetButtonConnectorColor()
            Me.ResetButtonConnectorStyle()
            Me.ResetHidden()
            Me.ResetPrompt()
            Me.ResetAppearance()
        End Sub

#End Region 'ShouldSerialize, Reset

#Region "Base Class Overrides"

        ''' <summary>
        ''' Returns True after forwarding the change as an Appearance change when it came from this
        ''' box's own root appearance; False lets a derived caller handle other sources.
        ''' </summary>
        Friend Function OnSubObjectPropChangedHelper(ByVal propChange As PropChangeInfo) As Boolean
            If Me.HasAppearance AndAlso Me.appearanceHolder.RootAppearance Is propChange.Source Then
                Me.NotifyPropChange(PropertyIds.Appearance, propChange)
            Else
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Unhooks and clears the holder before the base disposal so the appearance no longer
        ''' raises changes into a disposed box.
        ''' </summary>
        Protected Overrides Sub OnDispose()
            If Me.appearanceHolder IsNot Nothing Then
                RemoveHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me.appearanceHolder.Reset()
                Me.appearanceHolder = Nothing
            End If

            MyBase.OnDispose()
        End Sub

#End Region 'Base Class Overrides

#Region "Public Methods"

        ''' <summary>
        ''' Default form resolves every render and cursor property.
        ''' </summary>
        Public Sub ResolveAppearance(ByRef appData As AppearanceData)
            Me.ResolveAppearance(appData, AppearancePropFlags.AllRenderAndCursor)
        End Sub ' ResolveAppearance

        Public Sub ResolveAppearance(ByRef appData As AppearanceData, ByVal requestedProps As AppearancePropFlags)
            Dim context As ResolveAppearanceContext = New ResolveAppearanceContext(GetType(UltraGridLayout), requestedProps)

            ' The box's own appearance is merged first, so anything it sets wins over the
            ' fallbacks below.
            Me.Appearance.MergeData(appData, context.UnresolvedProps)

            ' Allow caller to specify other defaults.
            '
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 Then
                ' BackColor falls back to SystemColors.ControlDark only when it was requested and
                ' nothing set it.
                If Not appData.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                    appData.BackColor = SystemColors.ControlDark
                End If
            End If
            ' Set the default forecolor to the highlight color.
            '
            If (requestedProps And AppearancePropFlags.ForeColor) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
                appData.ForeColor = SystemColors.Highlight
            End If


            ' Text alignment is assigned unconditionally, replacing whatever the merge produced.
            appData.TextHAlign = HAlign.Left
            appData.TextVAlign = VAlign.Middle

            ' A fixed mask clears certain flag bits from UnresolvedProps; if none remain, the font
            ' fallback below is skipped.
            context.UnresolvedProps = context.UnresolvedProps And CType(-49, AppearancePropFlags)

            If context.UnresolvedProps = 0 Then
                Return
            End If

            ' When no font size was set (0), it becomes 110% of the grid font. Example: a 10 pt
            ' grid font gives 10 * 110 / 100 = 11 pt.
            If (context.UnresolvedProps And AppearancePropFlags.FontData) <> 0 Then
                If appData.FontData.SizeInPoints = 0 Then
                    ' Default font height is larger than the grid's font by a certain percentage.
                    '
                    appData.FontData.SizeInPoints = Me.Layout.Grid.Font.SizeInPoints * 110.0F / 100.0F
                End If
                context.UnresolvedProps = context.UnresolvedProps Or AppearancePropFlags.FontData
            End If
        End Sub ' Resolve

        ''' <summary>
        ''' Searches the layout's element tree for a descendant of this box's runtime type whose
        ''' context is this box; does nothing if the layout has no element yet or the box is not
        ''' shown.
        ''' </summary>
        Public Sub Refresh()
            Dim element As UIElement = Me.Layout.UIElement

            If element IsNot Nothing Then
                element = element.GetDescendant(MyBase.GetType(), Me)

                If element IsNot Nothing Then
                    ' Invalidate(True) so it's invoked recursively.
                    '
                    element.Invalidate(True)
                End If
            End If
        End Sub


#End Region 'Public Methods

#Region "Public Methods Normally Implemented by UIElement"

        ''' <summary>
        ''' The cursor comes from the element's parent, so the element passed in must have one.
        ''' </summary>
        Public Function [GetCursor](ByVal element As HeaderUIElement) As System.Windows.Forms.Cursor
            Return element.Parent.Cursor
        End Function

#End Region 'Public Methods Normally Implemented By UIElement

#Region "PromptSize"

        ''' <summary>
        ''' Overridable hook so a derived box can resolve the prompt's font differently from the box
        ''' appearance; the base simply resolves it normally.
        ''' </summary>
        Friend Overridable Sub InternalResolvePromptAppearance(ByRef appData As AppearanceData, ByVal flags As AppearancePropFlags)
            Me.ResolveAppearance(appData, flags)
        End Sub

        '/// <summary>
        '/// Gets the size needed to display the prompt.
        '/// </summary>
        Friend ReadOnly Property PromptSize() As Size
            Get
                ' A blank or whitespace-only prompt gives Size.Empty. Example: if the measured
                ' prompt is 50x13, the result is 52x13 after the 2-pixel margin.
                Dim result As Size = Size.Empty

                If Me.Prompt.Trim().Length > 0 Then

                    Dim appData As AppearanceData = New AppearanceData()

                    ' Only FontData is requested, because only the font affects the measured text
                    ' size.
                    Me.InternalResolvePromptAppearance(appData, AppearancePropFlags.FontData)

                    result = Me.Layout.CalculateFontSize(appData, Me.Prompt)
                    result.Width = result.Width + 2 ' add some room at the right
                End If

                Return result
            End Get
        End Property

#End Region 'PromptSize

#Region "Prompt"

        Friend MustOverride ReadOnly Property DefaultPrompt() As String
        ' prompt
        <LocalizedCategory("LC_Display"), Localizable(True), LocalizedDescription("LD_SpecialBoxBase_P_Prompt")> _
        Public Property Prompt() As String
            Get
                ' A stored value of at least one character, including the single space described
                ' below, hides DefaultPrompt.
                If Not Me.promptValue Is Nothing AndAlso Me.promptValue.Length >= 1 Then
                    Return Me.promptValue
                End If
                Return Me.DefaultPrompt
            End Get
            Set(ByVal Value As String)
                If Not String.Equals(Me.promptValue, Value) Then
                    ' Nothing or an empty string is stored as one space. Example: Prompt = ""
                    ' makes Prompt return " ", ShouldSerializePrompt True and PromptSize Empty;
                    ' only ResetPrompt brings DefaultPrompt back.
                    If Value Is Nothing OrElse Value.Length < 1 Then
                        Me.promptValue = " "
                    Else
                        Me.promptValue = Value
                    End If

                    Me.NotifyPropChange(PropertyIds.Prompt)
                End If
            End Set
        End Property

        Protected Function ShouldSerializePrompt() As Boolean
            Return Not Me.promptValue Is Nothing AndAlso Me.promptValue.Length > 0
        End Function ' ShouldSerializePrompt()

        ' Reset methods
        '
        Public Sub ResetPrompt()
            ' Clears the stored prompt so DefaultPrompt is shown again, and notifies even when the
            ' prompt was already Nothing.
            Me.promptValue = Nothing
            Me.NotifyPropChange(PropertyIds.Prompt)
        End Sub

#End Region 'Prompt

#Region "Base Class Overrides"

        '/// <summary>
        '/// Returns an empty string.
        '/// </summary>
        Public Overrides Function ToString() As String
            Return String.Empty
        End Function

#End Region 'Base Class Overrides

#Region "ISerializable Implementation"

        ' Serialize the members of this instance.
        '
        Friend Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' Writes only settings that differ from their defaults; the entry names must match the
            ' Case labels in the serialization constructor.
            If Me.ShouldSerializeBorderStyle() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "BorderStyle", CObj(Me.BorderStyle))
            End If

            If Me.ShouldSerializeAppearance() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "AppearanceHolder", Me.appearanceHolder)
            End If

            If Me.ShouldSerializeButtonConnectorStyle() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ButtonConnectorStyle", CObj(Me.ButtonConnectorStyle))
            End If

            If Me.ShouldSerializeButtonConnectorColor() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ButtonConnectorColor", CObj(Me.ButtonConnectorColor))
            End If


            If Me.ShouldSerializeHidden() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Hidden", CObj(Me.hiddenValue))
            End If

            If Me.ShouldSerializePrompt() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Prompt", Me.Prompt)
            End If

            Me.SerializeTag(info)
        End Sub

        ' Serialization constructor
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' Reset runs first so any entry missing from the stream keeps its default value;
            ' layoutValue stays Nothing until InitLayout is called.
            Me.Reset()

            Dim member As SerializationEntry
            Dim e As SerializationInfoEnumerator = info.GetEnumerator()

            While e.MoveNext()

                ' Load current SerializationEntry into local for reuse
                ' 
                member = e.Current

                ' Entries with unrecognized names are ignored.
                Select Case member.Name
                    Case TagSerializationName
                        Me.DeserializeTag(member)
                        '
                    Case "AppearanceHolder"
                        ' The holder is assigned straight to the field, bypassing the Appearance
                        ' setter and its notification; OnInitLayout later binds it to the layout's
                        ' collection.
                        appearanceHolder = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(member, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                        '
                    Case "BorderStyle"
                        ' Goes through the setter, so an undefined stored style throws
                        ' ArgumentException.
                        Me.BorderStyle = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(member, GetType(UIElementBorderStyle), Me.borderStyleValue), UIElementBorderStyle)
                        '
                    Case "ButtonConnectorStyle"
                        Me.ButtonConnectorStyle = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(member, GetType(UIElementBorderStyle), Me.buttonConnectorStyleValue), UIElementBorderStyle)
                        '
                    Case "ButtonConnectorColor"
                        Me.ButtonConnectorColor = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(member, GetType(Color), Me.buttonConnectorColorValue), Color)
                        '
                    Case "Hidden"
                        Me.Hidden = CBool(Infragistics.Shared.Serialization.Utils.DeserializeProperty(member, GetType(Boolean), Me.hiddenValue))
                        '
                    Case "Prompt"
                        ' Goes through the Prompt setter, so an empty stored string becomes a
                        ' single space.
                        Me.Prompt = CStr(Infragistics.Shared.Serialization.Utils.DeserializeProperty(member, GetType(String), Me.promptValue))
                        '
                End Select
            End While


        End Sub

#End Region 'ISerializable Implementation

#Region "OnInitLayout"

        ''' <summary>
        ''' Attaches the box to a layout after construction, for example after deserialization, then
        ''' lets OnInitLayout rebind dependent state.
        ''' </summary>
        Friend Sub InitLayout(ByVal layout As UltraGridLayout)
            Me.layoutValue = layout
            Me.OnInitLayout()
        End Sub

        Friend Overridable Sub OnInitLayout()
            ' Binds an existing appearance holder to the new layout's Appearances collection;
            ' without a holder or layout nothing needs binding.
            If Not Me.layoutValue Is Nothing AndAlso Not Me.appearanceHolder Is Nothing Then
                Me.appearanceHolder.Collection = Me.layoutValue.Appearances
            End If
        End Sub
#End Region 'OnInitLayout

    End Class

#End Region 'SpecialBoxBase

End Namespace
