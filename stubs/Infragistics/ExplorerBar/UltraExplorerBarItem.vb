' Stand-in for the control vendor's UltraExplorerBarItem (Infragistics.Win.UltraWinExplorerBar), which is not in the
' code base. Written from the callers in UltraWinExplorerBar: an item of a group with its settings, appearances,
' checked state, layout bookkeeping and mouse handling.
Imports System.ComponentModel
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinExplorerBar

    <TypeConverter(GetType(ExpandableObjectConverter))> _
    Partial Public Class UltraExplorerBarItem
        Inherits KeyedSubObjectBase
        Implements ISelectableItem

        Private _text As String = String.Empty
        Private _toolTipText As String = String.Empty
        Private _visible As Boolean = True
        Private _checked As Boolean
        Private _settings As UltraExplorerBarItemSettings
        Private _settingsResolved As UltraExplorerBarItemSettingsResolved
        Private _virtualRow As Integer
        Private _isBeingRepositioned As Boolean
        Private _accessibilityObject As AccessibleObject

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal key As String)
            MyBase.New(key)
        End Sub

#Region "Owner"

        <Browsable(False)> _
        Public ReadOnly Property Group() As UltraExplorerBarGroup
            Get
                Dim items As UltraExplorerBarItemsCollection = TryCast(Me.PrimaryCollection, UltraExplorerBarItemsCollection)
                If items Is Nothing Then Return Nothing
                Return items.Group
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property ExplorerBar() As UltraExplorerBar
            Get
                Dim g As UltraExplorerBarGroup = Me.Group
                If g Is Nothing Then Return Nothing
                Return g.ExplorerBar
            End Get
        End Property

        Friend Sub Initialize(ByVal items As UltraExplorerBarItemsCollection)
            Me.PrimaryCollection = items
        End Sub

        Friend Overloads Sub NotifyPropChange(ByVal propId As PropertyIds)
            MyBase.NotifyPropChange(propId)
        End Sub

#End Region

#Region "Public properties"

        <Localizable(True)> _
        Public Property Text() As String
            Get
                Return Me._text
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then value = String.Empty
                If value <> Me._text Then
                    Me._text = value
                    Me.NotifyPropChange(PropertyIds.Text)
                End If
            End Set
        End Property

        Public Property ToolTipText() As String
            Get
                Return Me._toolTipText
            End Get
            Set(ByVal value As String)
                Me._toolTipText = If(value, String.Empty)
            End Set
        End Property

        Friend ReadOnly Property ToolTipTextResolved() As String
            Get
                If Me._toolTipText.Length > 0 Then Return Me._toolTipText
                Return Me._text
            End Get
        End Property

        Public Property Visible() As Boolean
            Get
                Return Me._visible
            End Get
            Set(ByVal value As Boolean)
                If value <> Me._visible Then
                    Me._visible = value
                    If Me.Group IsNot Nothing Then Me.Group.VisibleItemsManager.VisibleItemsDirty = True
                    Me.NotifyPropChange(PropertyIds.Visible)
                End If
            End Set
        End Property

        ''' <summary>The checked state of a state button item. Setting it goes through the control, which
        ''' fires ItemCheckStateChanging/Changed and unchecks the other items as its StateButtonCheckStyle says.</summary>
        Public Property Checked() As Boolean
            Get
                Return Me._checked
            End Get
            Set(ByVal value As Boolean)
                If value = Me._checked Then Return
                Dim bar As UltraExplorerBar = Me.ExplorerBar
                If bar Is Nothing OrElse bar.IsInitializing OrElse bar.IsDeserializing Then
                    Me._checked = value
                    Return
                End If
                bar.CheckItem(Me, value, True)
            End Set
        End Property

        Friend Sub InternalSetChecked(ByVal value As Boolean)
            Me._checked = value
            Dim element As UIElement = Me.UIElement
            If element IsNot Nothing Then element.DirtyChildElements(True)
        End Sub

        Friend ReadOnly Property CheckedResolved() As Boolean
            Get
                Return Me._checked AndAlso Me.IsStateButtonStyle
            End Get
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property Active() As Boolean
            Get
                Dim bar As UltraExplorerBar = Me.ExplorerBar
                Return bar IsNot Nothing AndAlso bar.ActiveItem Is Me
            End Get
            Set(ByVal value As Boolean)
                Dim bar As UltraExplorerBar = Me.ExplorerBar
                If bar Is Nothing Then Return
                If value Then
                    bar.ActiveItem = Me
                ElseIf bar.ActiveItem Is Me Then
                    bar.ActiveItem = Nothing
                End If
            End Set
        End Property

        Public ReadOnly Property Settings() As UltraExplorerBarItemSettings
            Get
                If Me._settings Is Nothing Then
                    Me._settings = New UltraExplorerBarItemSettings(Me)
                    AddHandler Me._settings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me._settings
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property SettingsResolved() As UltraExplorerBarItemSettingsResolved
            Get
                If Me._settingsResolved Is Nothing Then Me._settingsResolved = New UltraExplorerBarItemSettingsResolved(Me)
                Return Me._settingsResolved
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property VisibleIndex() As Integer
            Get
                If Me.Group Is Nothing Then Return -1
                Return Me.Group.VisibleItems.IndexOf(Me)
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property UIElement() As ItemUIElementBase
            Get
                Dim groupElement As UIElement = UltraExplorerBarUtility.GetGroupUIElement(Me.Group)
                If groupElement Is Nothing Then Return Nothing
                Return TryCast(LaidOutElements.Find(groupElement, GetType(ItemUIElementBase), Me), ItemUIElementBase)
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property AccessibilityObject() As AccessibleObject
            Get
                If Me._accessibilityObject Is Nothing Then Me._accessibilityObject = New AccessibleObject()
                Return Me._accessibilityObject
            End Get
        End Property

        ''' <summary>A copy of the item (text, key-less, settings' style), for a drag copy.</summary>
        Public Function Clone() As UltraExplorerBarItem
            Dim copy As New UltraExplorerBarItem()
            copy._text = Me._text
            copy._toolTipText = Me._toolTipText
            copy._visible = Me._visible
            copy.Settings.Style = Me.Settings.Style
            copy.Tag = Me.Tag
            Return copy
        End Function

        ''' <summary>Starts editing the item's text.</summary>
        Public Sub Rename()
            Dim bar As UltraExplorerBar = Me.ExplorerBar
            If bar Is Nothing OrElse Me._isInEditMode OrElse Not Me.SettingsResolved.AllowEdit Then Return
            bar.ActiveItem = Me
            Dim element As UIElement = Me.UIElement
            bar.EnterEditMode(Me, If(element Is Nothing, Rectangle.Empty, element.Rect), Me._text)
        End Sub

        ''' <summary>Scrolls the control (and a list bar group) so the item shows.</summary>
        Public Sub EnsureItemInView(ByVal invalidate As Boolean)
            Dim g As UltraExplorerBarGroup = Me.Group
            If g Is Nothing OrElse g.ExplorerBar Is Nothing Then Return
            If Me.VirtualRow < g.ItemScrollPosition Then
                g.ItemScrollPosition = Me.VirtualRow
            End If
            g.InternalEnsureGroupHeaderInView(invalidate)
        End Sub

#End Region

#Region "Resolved state"

        Private ReadOnly Property IsSelectable() As Boolean Implements ISelectableItem.IsSelectable
            Get
                Return Me.IsActivateable
            End Get
        End Property

        Private ReadOnly Property IsTabStop() As Boolean Implements ISelectableItem.IsTabStop
            Get
                Return Me.IsActivateable
            End Get
        End Property

        Private ReadOnly Property IsDraggable() As Boolean Implements ISelectableItem.IsDraggable
            Get
                Return Me.IsActivateable
            End Get
        End Property

        Private ReadOnly Property IsSelected() As Boolean Implements ISelectableItem.IsSelected
            Get
                Return Me.Active
            End Get
        End Property

        Friend ReadOnly Property VisibleResolved() As Boolean
            Get
                Return Me._visible
            End Get
        End Property

        Friend ReadOnly Property IsActivateable() As Boolean
            Get
                Return Me.VisibleResolved AndAlso Me.SettingsResolved.Enabled AndAlso Not Me.IsLabelStyle AndAlso Not Me.IsSeparatorStyle
            End Get
        End Property

        Friend ReadOnly Property ActivateableIndex() As Integer
            Get
                If Me.Group Is Nothing Then Return -1
                Return Me.Group.ActivateableItems.IndexOf(Me)
            End Get
        End Property

        Private _isInEditMode As Boolean

        Friend Property IsInEditMode() As Boolean
            Get
                Return Me._isInEditMode
            End Get
            Set(ByVal value As Boolean)
                Me._isInEditMode = value
            End Set
        End Property

        Friend ReadOnly Property IsHotTracking() As Boolean
            Get
                Dim element As UIElement = Me.UIElement
                Return element IsNot Nothing AndAlso element.IsMouseOver AndAlso Me.SettingsResolved.HotTracking
            End Get
        End Property

        Friend ReadOnly Property IsStateButtonStyle() As Boolean
            Get
                Return Me.SettingsResolved.Style = ItemStyle.StateButton
            End Get
        End Property

        Friend ReadOnly Property IsButtonStyle() As Boolean
            Get
                Return Me.SettingsResolved.Style = ItemStyle.Button
            End Get
        End Property

        Friend ReadOnly Property IsLabelStyle() As Boolean
            Get
                Return Me.SettingsResolved.Style = ItemStyle.Label
            End Get
        End Property

        Friend ReadOnly Property IsLabel() As Boolean
            Get
                Return Me.IsLabelStyle
            End Get
        End Property

        Friend ReadOnly Property IsSeparatorStyle() As Boolean
            Get
                Return Me.SettingsResolved.Style = ItemStyle.Separator
            End Get
        End Property

        Friend ReadOnly Property IsDropHighlightItem() As Boolean
            Get
                Dim bar As UltraExplorerBar = Me.ExplorerBar
                Return bar IsNot Nothing AndAlso bar.IsItemDragging AndAlso bar.ItemDragDropInfo.DropItem Is Me
            End Get
        End Property

        Friend Property IsBeingRepositioned() As Boolean
            Get
                Return Me._isBeingRepositioned
            End Get
            Set(ByVal value As Boolean)
                Me._isBeingRepositioned = value
            End Set
        End Property

        ''' <summary>A drag moves the item unless only copying is allowed.</summary>
        Friend ReadOnly Property DragOperationType() As ItemDragOperation
            Get
                If Me.SettingsResolved.AllowDragMove = ItemDragStyle.None AndAlso Me.SettingsResolved.AllowDragCopy <> ItemDragStyle.None Then Return ItemDragOperation.Copy
                If (Control.ModifierKeys And Keys.Control) = Keys.Control AndAlso Me.SettingsResolved.AllowDragCopy <> ItemDragStyle.None Then Return ItemDragOperation.Copy
                Return ItemDragOperation.Move
            End Get
        End Property

        Friend ReadOnly Property HasCustomEditor() As Boolean
            Get
                Return Me.Settings.Editor IsNot Nothing
            End Get
        End Property

        Friend ReadOnly Property IsDisplayingInkButton() As Boolean
            Get
                Return False
            End Get
        End Property

        Friend ReadOnly Property IsDisplayingLargeImages() As Boolean
            Get
                Dim g As UltraExplorerBarGroup = Me.Group
                If g Is Nothing Then Return False
                Select Case g.SettingsResolved.Style
                    Case GroupStyle.LargeImages, GroupStyle.LargeImagesWithText, GroupStyle.LargeImagesWithTextBelow
                        Return True
                End Select
                Return False
            End Get
        End Property

        Friend ReadOnly Property IsDisplayingImagesOnly() As Boolean
            Get
                Dim g As UltraExplorerBarGroup = Me.Group
                If g Is Nothing Then Return False
                Return g.SettingsResolved.Style = GroupStyle.LargeImages OrElse g.SettingsResolved.Style = GroupStyle.SmallImages
            End Get
        End Property

        Friend ReadOnly Property IsDisplayingImage() As Boolean
            Get
                Return Me.ImageSize.Width > 0 AndAlso Not Me.IsSeparatorStyle
            End Get
        End Property

        Friend ReadOnly Property ImageSize() As Size
            Get
                Dim bar As UltraExplorerBar = Me.ExplorerBar
                If bar Is Nothing Then Return Size.Empty
                Return If(Me.IsDisplayingLargeImages, bar.ImageSizeLarge, bar.ImageSizeSmall)
            End Get
        End Property

        Friend ReadOnly Property ImagePadding() As Padding
            Get
                Dim bar As UltraExplorerBar = Me.ExplorerBar
                If bar Is Nothing Then Return Me.ImagePaddingSmall
                Return If(Me.IsDisplayingLargeImages, bar.Metrics.Item.ImagePaddingLarge, Me.ImagePaddingSmall)
            End Get
        End Property

        Friend ReadOnly Property ImagePaddingSmall() As Padding
            Get
                Return New Padding(2, 2, 2, 2)
            End Get
        End Property

        ''' <summary>Whether the text is wider than the item's text area on one line.</summary>
        Friend ReadOnly Property TextRequiresMultipleLines() As Boolean
            Get
                Dim element As UIElement = Me.UIElement
                Dim bar As UltraExplorerBar = Me.ExplorerBar
                If element Is Nothing OrElse bar Is Nothing Then Return False
                Return TextRenderer.MeasureText(Me._text, bar.Font).Width > element.Rect.Width
            End Get
        End Property

        Friend ReadOnly Property BorderStyleItemArea() As UIElementBorderStyle
            Get
                Return If(Me.Group Is Nothing, UIElementBorderStyle.None, Me.Group.SettingsResolved.BorderStyleItemArea)
            End Get
        End Property

        Friend ReadOnly Property BorderStyleItemImageArea() As UIElementBorderStyle
            Get
                Return If(Me.IsHotTracking AndAlso Me.SettingsResolved.HotTrackStyle = ItemHotTrackStyle.HighlightImage, Me.SettingsResolved.HotTrackBorderStyle, UIElementBorderStyle.None)
            End Get
        End Property

        Friend ReadOnly Property BorderStyleItemTextArea() As UIElementBorderStyle
            Get
                Return If(Me.IsHotTracking AndAlso Me.SettingsResolved.HotTrackStyle = ItemHotTrackStyle.HighlightText, Me.SettingsResolved.HotTrackBorderStyle, UIElementBorderStyle.None)
            End Get
        End Property

#End Region

#Region "Layout"

        Friend Property VirtualRow() As Integer
            Get
                Return Me._virtualRow
            End Get
            Set(ByVal value As Integer)
                Me._virtualRow = value
            End Set
        End Property

        ''' <summary>The item's place in its group's item area, before scrolling.</summary>
        Friend ReadOnly Property VirtualRect() As Rectangle
            Get
                Dim g As UltraExplorerBarGroup = Me.Group
                If g Is Nothing OrElse g.ExplorerBar Is Nothing Then Return Rectangle.Empty
                Dim rows As ArrayList = g.VisibleItemsManager.RowHeights
                Dim top As Integer = 0
                For i As Integer = 0 To Math.Min(Me._virtualRow, rows.Count) - 1
                    top += CInt(rows(i))
                Next
                Dim height As Integer = If(Me._virtualRow < rows.Count, CInt(rows(Me._virtualRow)), 0)
                Dim columns As Integer = Math.Max(1, g.ExplorerBar.ColumnCount)
                Dim spacing As Integer = g.ExplorerBar.ColumnSpacing
                Dim width As Integer = Math.Max(0, (g.ItemAreaWidth - (columns - 1) * spacing) \ columns)
                Dim column As Integer = Math.Max(0, Me.VisibleIndex) Mod columns
                Return New Rectangle(column * (width + spacing), top, width, height)
            End Get
        End Property

        ''' <summary>Moves the item before or after another (in the other's group) after a drag.</summary>
        Friend Sub Reposition(ByVal target As UltraExplorerBarItem, ByVal position As ItemPosition)
            Dim source As UltraExplorerBarGroup = Me.Group
            If target Is Nothing OrElse target.Group Is Nothing OrElse source Is Nothing Then Return
            Me._isBeingRepositioned = True
            Try
                source.Items.Remove(Me)
                Dim index As Integer = target.Group.Items.IndexOf(target)
                If position = ItemPosition.Next OrElse position = ItemPosition.Last Then index += 1
                target.Group.Items.Insert(index, Me)
            Finally
                Me._isBeingRepositioned = False
            End Try
        End Sub

        Friend Function IsPointInClickArea() As Boolean
            Dim bar As UltraExplorerBar = Me.ExplorerBar
            If bar Is Nothing Then Return False
            Return Me.IsPointInClickArea(bar.PointToClient(Control.MousePosition))
        End Function

        Friend Function IsPointInClickArea(ByVal point As Point) As Boolean
            Dim element As UIElement = Me.UIElement
            Return element IsNot Nothing AndAlso element.Rect.Contains(point)
        End Function

        Friend Sub DoMouseDown(ByVal e As MouseEventArgs)
            Dim bar As UltraExplorerBar = Me.ExplorerBar
            If bar Is Nothing OrElse e.Button <> MouseButtons.Left Then Return
            If Me.IsActivateable Then bar.ActiveItem = Me
        End Sub

        ''' <summary>A click: activates the item, toggles a state button, and fires ItemClick.</summary>
        Friend Sub DoClick()
            Dim bar As UltraExplorerBar = Me.ExplorerBar
            If bar Is Nothing OrElse Not Me.IsActivateable Then Return
            bar.ActiveItem = Me
            If Me.IsStateButtonStyle Then
                If Not Me._checked Then
                    Me.Checked = True
                ElseIf Me.Group.SettingsResolved.AllowItemUncheck Then
                    Me.Checked = False
                End If
            End If
            bar.FireEvent(UltraExplorerBarEventIds.ItemClick, New ItemEventArgs(Me))
        End Sub

#End Region

#Region "Appearances"

        Friend Sub ResolveAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Me.ResolveAppearanceHelper(appearance, requestedProps, Me.IsInEditMode, Me.IsHotTracking, Me.Active, Me.CheckedResolved, Me.IsDisplayingLargeImages, False)
        End Sub

        Friend Sub ResolveAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal isInEditMode As Boolean, ByVal isHotTracking As Boolean, ByVal isActive As Boolean, ByVal isChecked As Boolean, ByVal isLarge As Boolean)
            Me.ResolveAppearanceHelper(appearance, requestedProps, isInEditMode, isHotTracking, isActive, isChecked, isLarge, False)
        End Sub

        Friend Sub ResolveAppearanceHelper(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal isInEditMode As Boolean, ByVal isHotTracking As Boolean, ByVal isActive As Boolean, ByVal isChecked As Boolean, ByVal isLarge As Boolean, ByVal resolveBackgroundAsHotTracking As Boolean)
            Dim sources As New List(Of UltraExplorerBarItemSettings)()
            sources.Add(Me.Settings)
            If Me.Group IsNot Nothing Then sources.Add(Me.Group.ItemSettings)
            If Me.ExplorerBar IsNot Nothing Then sources.Add(Me.ExplorerBar.ItemSettings)
            For Each settings As UltraExplorerBarItemSettings In sources
                Dim appearances As UltraExplorerBarItemAppearances = If(isLarge, settings.AppearancesLarge, settings.AppearancesSmall)
                If isInEditMode AndAlso appearances.HasEditAppearance Then appearances.EditAppearance.MergeData(appearance, requestedProps)
                If (isHotTracking OrElse resolveBackgroundAsHotTracking) AndAlso appearances.HasHotTrackAppearance Then appearances.HotTrackAppearance.MergeData(appearance, requestedProps)
                If isChecked AndAlso appearances.HasCheckedAppearance Then appearances.CheckedAppearance.MergeData(appearance, requestedProps)
                If isActive AndAlso appearances.HasActiveAppearance Then appearances.ActiveAppearance.MergeData(appearance, requestedProps)
                If appearances.HasAppearance Then appearances.Appearance.MergeData(appearance, requestedProps)
            Next
            If Me.ExplorerBar IsNot Nothing AndAlso Me.ExplorerBar.HasAppearance Then Me.ExplorerBar.Appearance.MergeData(appearance, requestedProps)
        End Sub

#End Region

    End Class

End Namespace
