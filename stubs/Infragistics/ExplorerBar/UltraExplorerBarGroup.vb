' Stand-in for the control vendor's UltraExplorerBarGroup (Infragistics.Win.UltraWinExplorerBar), which is not in the
' code base. Written from the callers in UltraWinExplorerBar: a group of the explorer bar with its items, settings,
' expansion, selection, layout bookkeeping and container control.
Imports System.ComponentModel
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinExplorerBar

    <TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Class UltraExplorerBarGroup
        Inherits KeyedSubObjectBase
        Implements ISelectableItem

        Friend Const VERTICAL_SPACING_BETWEEN_ITEM_ICONS As Integer = 4

        Private _text As String = String.Empty
        Private _toolTipText As String = String.Empty
        Private _visible As Boolean = True
        Private _expanded As Boolean = True
        Private _items As UltraExplorerBarItemsCollection
        Private _settings As UltraExplorerBarGroupSettings
        Private _itemSettings As UltraExplorerBarItemSettings
        Private _settingsResolved As UltraExplorerBarGroupSettingsResolved
        Private _visibleItemsManager As VisibleItemsManager
        Private _container As UltraExplorerBarContainerControl
        Private _virtualRect As Rectangle
        Private _virtualRectNavigationGroupHeaderArea As Rectangle
        Private _virtualRectNavigationOverflowButtonArea As Rectangle
        Private _top As Integer
        Private _itemScrollPosition As Integer
        Private _cachedHeaderHeight As Integer = -1
        Private _itemSortVersion As Integer
        Private _isBeingRepositioned As Boolean
        Private _ignoreContainerControlResize As Boolean
        Private _containerControlNeedsRefresh As Boolean
        Private _accessibilityObject As AccessibleObject
        Friend lastMouseButtonDownOnHeader As MouseButtons = MouseButtons.None

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal key As String)
            MyBase.New(key)
        End Sub

#Region "Owner"

        Friend ReadOnly Property ParentCollection() As UltraExplorerBarGroupsCollection
            Get
                Return TryCast(Me.PrimaryCollection, UltraExplorerBarGroupsCollection)
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property ExplorerBar() As UltraExplorerBar
            Get
                Dim groups As UltraExplorerBarGroupsCollection = Me.ParentCollection
                If groups Is Nothing Then Return Nothing
                Return groups.ExplorerBar
            End Get
        End Property

        ''' <summary>Links the group (and its items) to the collection it was deserialized into.</summary>
        Friend Sub Initialize(ByVal groups As UltraExplorerBarGroupsCollection)
            Me.PrimaryCollection = groups
            For Each item As UltraExplorerBarItem In Me.Items
                item.Initialize(Me.Items)
            Next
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
                    Me.DirtyCachedHeaderHeight()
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
                    Dim bar As UltraExplorerBar = Me.ExplorerBar
                    If bar IsNot Nothing Then
                        bar.VisibleGroupsManager.VisibleGroupsDirty = True
                        If Not value AndAlso bar.SelectedGroup Is Me Then bar.InternalSetSelectedGroup(Nothing)
                    End If
                    Me.NotifyPropChange(PropertyIds.Visible)
                End If
            End Set
        End Property

        ''' <summary>Whether the group's items show. Setting it goes through the control, which fires
        ''' GroupExpanding/GroupCollapsing (cancelable) and GroupExpanded/GroupCollapsed.</summary>
        Public Property Expanded() As Boolean
            Get
                Return Me._expanded
            End Get
            Set(ByVal value As Boolean)
                If value = Me._expanded Then Return
                Dim bar As UltraExplorerBar = Me.ExplorerBar
                If bar Is Nothing OrElse bar.IsInitializing OrElse bar.IsDeserializing Then
                    Me._expanded = value
                    Return
                End If
                Dim e As New CancelableGroupEventArgs(Me, False)
                bar.FireEvent(If(value, UltraExplorerBarEventIds.GroupExpanding, UltraExplorerBarEventIds.GroupCollapsing), e)
                If e.Cancel Then Return
                bar.AnimateGroupExpansion(Me)
            End Set
        End Property

        ''' <summary>Sets the expanded state without events (the control has fired them).</summary>
        Friend Sub InternalSetExpanded(ByVal value As Boolean)
            Me._expanded = value
            Me.DirtyCachedHeaderHeight()
            Me.VisibleItemsManager.VisibleItemsDirty = True
            Dim bar As UltraExplorerBar = Me.ExplorerBar
            If bar IsNot Nothing Then
                bar.VisibleGroupsManager.GroupPositionsDirty = True
                If bar.UIElement IsNot Nothing Then bar.UIElement.DirtyChildElements(True)
            End If
        End Sub

        Friend ReadOnly Property ExpandedResolved() As Boolean
            Get
                Dim bar As UltraExplorerBar = Me.ExplorerBar
                If bar Is Nothing OrElse bar.CurrentStyleSupportsExpandableGroups Then Return Me._expanded
                Return Me.Selected
            End Get
        End Property

        ''' <summary>The selected group of a list bar, navigation pane or toolbox (the one showing its items).</summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property Selected() As Boolean
            Get
                Dim bar As UltraExplorerBar = Me.ExplorerBar
                Return bar IsNot Nothing AndAlso bar.SelectedGroup Is Me
            End Get
            Set(ByVal value As Boolean)
                Dim bar As UltraExplorerBar = Me.ExplorerBar
                If bar Is Nothing Then Return
                If value Then
                    bar.SelectedGroup = Me
                ElseIf bar.SelectedGroup Is Me Then
                    bar.SelectedGroup = Nothing
                End If
            End Set
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property Active() As Boolean
            Get
                Dim bar As UltraExplorerBar = Me.ExplorerBar
                Return bar IsNot Nothing AndAlso bar.ActiveGroup Is Me
            End Get
            Set(ByVal value As Boolean)
                Dim bar As UltraExplorerBar = Me.ExplorerBar
                If bar Is Nothing Then Return
                If value Then
                    bar.ActiveGroup = Me
                ElseIf bar.ActiveGroup Is Me Then
                    bar.ActiveGroup = Nothing
                End If
            End Set
        End Property

        Public ReadOnly Property Items() As UltraExplorerBarItemsCollection
            Get
                If Me._items Is Nothing Then
                    Me._items = New UltraExplorerBarItemsCollection(Me)
                    AddHandler Me._items.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me._items
            End Get
        End Property

        Public ReadOnly Property Settings() As UltraExplorerBarGroupSettings
            Get
                If Me._settings Is Nothing Then
                    Me._settings = New UltraExplorerBarGroupSettings(Me)
                    AddHandler Me._settings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me._settings
            End Get
        End Property

        Public ReadOnly Property ItemSettings() As UltraExplorerBarItemSettings
            Get
                If Me._itemSettings Is Nothing Then
                    Me._itemSettings = New UltraExplorerBarItemSettings(Me)
                    AddHandler Me._itemSettings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me._itemSettings
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property SettingsResolved() As UltraExplorerBarGroupSettingsResolved
            Get
                If Me._settingsResolved Is Nothing Then Me._settingsResolved = New UltraExplorerBarGroupSettingsResolved(Me)
                Return Me._settingsResolved
            End Get
        End Property

        Public Property Container() As UltraExplorerBarContainerControl
            Get
                Return Me._container
            End Get
            Set(ByVal value As UltraExplorerBarContainerControl)
                If value Is Me._container Then Return
                Me.DetachContainerControl()
                Me._container = value
                Me.AttachContainerControl()
                Me.NotifyPropChange(PropertyIds.Container)
            End Set
        End Property

        Public Function ShouldSerializeContainer() As Boolean
            Return Me._container IsNot Nothing
        End Function

        <Browsable(False)> _
        Public ReadOnly Property VisibleIndex() As Integer
            Get
                Dim bar As UltraExplorerBar = Me.ExplorerBar
                If bar Is Nothing Then Return -1
                Return bar.VisibleGroups.IndexOf(Me)
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property UIElement() As GroupUIElement
            Get
                Dim bar As UltraExplorerBar = Me.ExplorerBar
                If bar Is Nothing OrElse bar.UIElement Is Nothing Then Return Nothing
                Return TryCast(LaidOutElements.Find(bar.UIElement, GetType(GroupUIElement), Me), GroupUIElement)
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property AccessibilityObject() As AccessibleObject
            Get
                If Me._accessibilityObject Is Nothing Then Me._accessibilityObject = New AccessibleObject()
                Return Me._accessibilityObject
            End Get
        End Property

        Friend ReadOnly Property NavigationPaneHeaderAccesibleObject() As AccessibleObject
            Get
                Return Me.AccessibilityObject
            End Get
        End Property

        Friend ReadOnly Property OverflowButtonAccesibleObject() As AccessibleObject
            Get
                Return Me.AccessibilityObject
            End Get
        End Property

        ''' <summary>Starts editing the group's header text.</summary>
        Public Sub Rename()
            Dim bar As UltraExplorerBar = Me.ExplorerBar
            If bar Is Nothing OrElse Me._isInEditMode OrElse Not Me.SettingsResolved.AllowEdit Then Return
            bar.ActiveGroup = Me
            Dim header As UIElement = Me.UltraExplorerBarGroupHeaderUIElement
            bar.EnterEditMode(Me, If(header Is Nothing, Rectangle.Empty, header.Rect), Me._text)
        End Sub

        ''' <summary>Scrolls the control so the group shows.</summary>
        Public Sub EnsureGroupInView()
            Me.InternalEnsureGroupHeaderInView(False)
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

        Private _enabled As Boolean = True

        Public Property Enabled() As Boolean
            Get
                Return Me._enabled
            End Get
            Set(ByVal value As Boolean)
                If value <> Me._enabled Then
                    Me._enabled = value
                    If Me.ExplorerBar IsNot Nothing Then Me.ExplorerBar.VisibleGroupsManager.ActivateableGroupsDirty = True
                    Me.NotifyPropChange(PropertyIds.Enabled)
                End If
            End Set
        End Property

        Friend ReadOnly Property EnabledResolved() As Boolean
            Get
                Dim bar As UltraExplorerBar = Me.ExplorerBar
                If bar IsNot Nothing AndAlso bar.IsDesignMode Then Return True
                Return Me._enabled AndAlso (bar Is Nothing OrElse bar.Enabled)
            End Get
        End Property

        Friend ReadOnly Property VisibleResolved() As Boolean
            Get
                Return Me._visible
            End Get
        End Property

        Friend ReadOnly Property IsActivateable() As Boolean
            Get
                Return Me.VisibleResolved AndAlso Me.EnabledResolved
            End Get
        End Property

        Friend ReadOnly Property ActivateableIndex() As Integer
            Get
                Dim bar As UltraExplorerBar = Me.ExplorerBar
                If bar Is Nothing Then Return -1
                Return bar.ActivateableGroups.IndexOf(Me)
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

        Friend ReadOnly Property IsControlContainer() As Boolean
            Get
                Return Me.SettingsResolved.Style = GroupStyle.ControlContainer
            End Get
        End Property

        Friend ReadOnly Property IsLastVisibleGroup() As Boolean
            Get
                Dim bar As UltraExplorerBar = Me.ExplorerBar
                Return bar IsNot Nothing AndAlso bar.VisibleGroups.Count > 0 AndAlso bar.VisibleGroups(bar.VisibleGroups.Count - 1) Is Me
            End Get
        End Property

        Friend ReadOnly Property IsDropHighlightGroup() As Boolean
            Get
                Dim bar As UltraExplorerBar = Me.ExplorerBar
                Return bar IsNot Nothing AndAlso bar.IsGroupDragging AndAlso bar.GroupDragDropInfo.DropGroup Is Me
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

        ''' <summary>The style of an item whose own setting is Default.</summary>
        Friend ReadOnly Property DefaultItemStyle() As ItemStyle
            Get
                Dim style As ItemStyle = Me.ItemSettings.Style
                If style = ItemStyle.Default AndAlso Me.ExplorerBar IsNot Nothing Then style = Me.ExplorerBar.ItemSettings.Style
                If style = ItemStyle.Default Then style = UltraExplorerBarUtility.GetDefaultItemStyle(Me.ExplorerBar)
                Return style
            End Get
        End Property

        ''' <summary>The item of the group that is checked, if any.</summary>
        Friend ReadOnly Property CheckedItem() As UltraExplorerBarItem
            Get
                For Each item As UltraExplorerBarItem In Me.Items
                    If item.Checked Then Return item
                Next
                Return Nothing
            End Get
        End Property

        Friend ReadOnly Property ItemSortVersion() As Integer
            Get
                Return Me._itemSortVersion
            End Get
        End Property

        Friend Sub OnItemsCollectionSorted()
            Me._itemSortVersion += 1
            Me.VisibleItemsManager.VisibleItemsDirty = True
        End Sub

        Friend Sub InternalNotifyPropChange(ByVal propId As PropertyIds)
            Me.NotifyPropChange(propId)
        End Sub

        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
            Me.DirtyCachedHeaderHeight()
            Me.VisibleItemsManager.VisibleItemsDirty = True
            If Me.ExplorerBar IsNot Nothing Then
                Me.ExplorerBar.ActivateableGroupsAndItemsDirty = True
                Me.ExplorerBar.VisibleGroupsManager.GroupPositionsDirty = True
            End If
            Me.NotifyPropChange(propChange.PropId, propChange)
        End Sub

        Public Sub ResetImagePaddingSmall()
        End Sub

#End Region

#Region "Items"

        Friend ReadOnly Property VisibleItemsManager() As VisibleItemsManager
            Get
                If Me._visibleItemsManager Is Nothing Then Me._visibleItemsManager = New VisibleItemsManager(Me)
                Return Me._visibleItemsManager
            End Get
        End Property

        Friend ReadOnly Property VisibleItems() As ItemArrayList
            Get
                Return Me.VisibleItemsManager.VisibleItems
            End Get
        End Property

        Friend ReadOnly Property ActivateableItems() As ItemArrayList
            Get
                Return Me.VisibleItemsManager.ActivateableItems
            End Get
        End Property

        Friend Property ItemScrollPosition() As Integer
            Get
                Return Me._itemScrollPosition
            End Get
            Set(ByVal value As Integer)
                Me._itemScrollPosition = Math.Max(0, Math.Min(value, Math.Max(0, Me.VisibleItemsManager.RowHeights.Count - 1)))
            End Set
        End Property

        Friend ReadOnly Property IsLastItemFullyVisible() As Boolean
            Get
                Return Me.ItemAreaScrollHeight <= Me.ItemAreaHeight + Me.ScrolledHeight
            End Get
        End Property

        Private ReadOnly Property ScrolledHeight() As Integer
            Get
                Dim total As Integer = 0
                Dim rows As ArrayList = Me.VisibleItemsManager.RowHeights
                For i As Integer = 0 To Math.Min(Me._itemScrollPosition, rows.Count) - 1
                    total += CInt(rows(i))
                Next
                Return total
            End Get
        End Property

        ''' <summary>The height all the group's item rows take.</summary>
        Friend ReadOnly Property ItemAreaScrollHeight() As Integer
            Get
                Dim total As Integer = 0
                For Each h As Integer In Me.VisibleItemsManager.RowHeights
                    total += h
                Next
                Return total
            End Get
        End Property

        ''' <summary>The height of the group's item area as it is shown.</summary>
        Friend ReadOnly Property ItemAreaHeight() As Integer
            Get
                If Me.IsControlContainer Then Return Me.SettingsResolved.ContainerHeight
                Dim bar As UltraExplorerBar = Me.ExplorerBar
                If bar IsNot Nothing AndAlso Not bar.CurrentStyleSupportsExpandableGroups AndAlso Me.Selected Then
                    Return Math.Max(0, bar.Height - Me.HeaderHeight * Math.Max(1, bar.VisibleGroups.Count))
                End If
                Return Me.ItemAreaScrollHeight + Me.ItemAreaFrame.Height
            End Get
        End Property

        ''' <summary>Scrolls a list bar group's items by a row or a page.</summary>
        Friend Sub DoVerticalScroll_Listbar(ByVal type As ScrollEventType)
            Dim rows As Integer = Me.VisibleItemsManager.RowHeights.Count
            Select Case type
                Case ScrollEventType.SmallDecrement, ScrollEventType.LargeDecrement
                    Me.ItemScrollPosition = Me._itemScrollPosition - 1
                Case ScrollEventType.SmallIncrement, ScrollEventType.LargeIncrement
                    If Not Me.IsLastItemFullyVisible Then Me.ItemScrollPosition = Me._itemScrollPosition + 1
                Case ScrollEventType.First
                    Me.ItemScrollPosition = 0
                Case ScrollEventType.Last
                    Me.ItemScrollPosition = rows - 1
            End Select
            Dim element As UIElement = Me.UIElement
            If element IsNot Nothing Then element.DirtyChildElements(True)
        End Sub

        ''' <summary>The width the items take in the group's item area.</summary>
        Friend ReadOnly Property ItemAreaWidth() As Integer
            Get
                Dim bar As UltraExplorerBar = Me.ExplorerBar
                If bar Is Nothing Then Return 0
                Return Math.Max(0, bar.ClientSize.Width - bar.MarginsResolved.Left - bar.MarginsResolved.Right - Me.ItemAreaFrame.Width)
            End Get
        End Property

        ''' <summary>What the item area adds around its items: the outer and inner margins and the two borders
        ''' (Width: left and right together; Height: top and bottom together).</summary>
        Private ReadOnly Property ItemAreaFrame() As Size
            Get
                Dim outer As Margins = Me.Settings.ItemAreaOuterMarginsResolved
                Dim inner As Margins = Me.Settings.ItemAreaInnerMarginsResolved
                Return New Size(outer.Left + outer.Right + inner.Left + inner.Right + 4, outer.Top + outer.Bottom + inner.Top + inner.Bottom + 4)
            End Get
        End Property

        ''' <summary>The first item shown in the item area (after scrolling).</summary>
        Friend ReadOnly Property FirstVisibleItem() As UltraExplorerBarItem
            Get
                For Each item As UltraExplorerBarItem In Me.VisibleItems
                    If item.VirtualRow >= Me._itemScrollPosition Then Return item
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>The last item whose row shows whole in the item area.</summary>
        Friend ReadOnly Property LastFullyVisibleItem() As UltraExplorerBarItem
            Get
                Dim result As UltraExplorerBarItem = Nothing
                Dim rows As ArrayList = Me.VisibleItemsManager.RowHeights
                For Each item As UltraExplorerBarItem In Me.VisibleItems
                    If item.VirtualRow < Me._itemScrollPosition Then Continue For
                    Dim bottom As Integer = 0
                    For i As Integer = Me._itemScrollPosition To Math.Min(item.VirtualRow, rows.Count - 1)
                        bottom += CInt(rows(i))
                    Next
                    If bottom <= Me.ItemAreaHeight Then result = item
                Next
                Return result
            End Get
        End Property

        Friend Sub EnsureCheckedItemOrFirstItemVisible()
            Dim item As UltraExplorerBarItem = Me.CheckedItem
            If item Is Nothing AndAlso Me.VisibleItems.Count > 0 Then item = Me.VisibleItems(0)
            If item IsNot Nothing Then item.EnsureItemInView(False)
        End Sub

#End Region

#Region "Layout"

        Friend Property Top() As Integer
            Get
                Return Me._top
            End Get
            Set(ByVal value As Integer)
                Me._top = value
            End Set
        End Property

        ''' <summary>The group's height: its header, and its item area when expanded.</summary>
        Friend ReadOnly Property Height() As Integer
            Get
                Dim h As Integer = Me.HeaderHeight
                If Me.ExpandedResolved Then h += Me.ItemAreaHeight
                Return h
            End Get
        End Property

        Friend ReadOnly Property HeaderHeight() As Integer
            Get
                Dim bar As UltraExplorerBar = Me.ExplorerBar
                If bar Is Nothing Then Return 0
                If Not Me.SettingsResolved.HeaderVisible Then Return 0
                If Me._cachedHeaderHeight < 0 Then Me._cachedHeaderHeight = bar.Metrics.Header.GetHeight(Me, bar.ClientSize.Width)
                Return Me._cachedHeaderHeight
            End Get
        End Property

        Friend Sub DirtyCachedHeaderHeight()
            Me._cachedHeaderHeight = -1
        End Sub

        Friend Function DoesHeaderHeightChangeWithState(ByVal state As GroupHeaderState) As Boolean
            Return False
        End Function

        Friend Property VirtualRect() As Rectangle
            Get
                Dim bar As UltraExplorerBar = Me.ExplorerBar
                If bar IsNot Nothing Then bar.VisibleGroupsManager.VerifyPositions()
                Return Me._virtualRect
            End Get
            Set(ByVal value As Rectangle)
                Me._virtualRect = value
            End Set
        End Property

        Friend Property VirtualRectNavigationGroupHeaderArea() As Rectangle
            Get
                Return Me._virtualRectNavigationGroupHeaderArea
            End Get
            Set(ByVal value As Rectangle)
                Me._virtualRectNavigationGroupHeaderArea = value
            End Set
        End Property

        Friend Property VirtualRectNavigationOverflowButtonArea() As Rectangle
            Get
                Return Me._virtualRectNavigationOverflowButtonArea
            End Get
            Set(ByVal value As Rectangle)
                Me._virtualRectNavigationOverflowButtonArea = value
            End Set
        End Property

        ''' <summary>Scrolls the control so the group's header shows.</summary>
        Friend Sub InternalEnsureGroupHeaderInView(ByVal invalidate As Boolean)
            Dim bar As UltraExplorerBar = Me.ExplorerBar
            If bar Is Nothing OrElse Not bar.CurrentStyleSupportsExpandableGroups Then Return
            bar.VisibleGroupsManager.VerifyPositions()
            If Me._top < bar.ScrollPosition Then
                bar.ScrollPosition = Me._top
            ElseIf Me._top + Me.HeaderHeight > bar.ScrollPosition + bar.ClientSize.Height Then
                bar.ScrollPosition = Math.Max(0, Me._top + Me.HeaderHeight - bar.ClientSize.Height)
            End If
            If invalidate AndAlso bar.UIElement IsNot Nothing Then bar.UIElement.DirtyChildElements(True)
        End Sub

        Friend ReadOnly Property UltraExplorerBarGroupHeaderUIElement() As UltraExplorerBarGroupHeaderUIElement
            Get
                Dim element As UIElement = Me.UIElement
                If element Is Nothing Then Return Nothing
                Return TryCast(LaidOutElements.Find(element, GetType(UltraExplorerBarGroupHeaderUIElement), Me), UltraExplorerBarGroupHeaderUIElement)
            End Get
        End Property

        Friend ReadOnly Property NavigationOverflowButtonUIElement() As NavigationOverflowButtonUIElement
            Get
                Dim bar As UltraExplorerBar = Me.ExplorerBar
                If bar Is Nothing OrElse bar.UIElement Is Nothing Then Return Nothing
                Return TryCast(LaidOutElements.Find(bar.UIElement, GetType(NavigationOverflowButtonUIElement), Me), NavigationOverflowButtonUIElement)
            End Get
        End Property

        Friend ReadOnly Property NavigationOverflowButtonImageList() As ImageList
            Get
                Dim bar As UltraExplorerBar = Me.ExplorerBar
                If bar Is Nothing Then Return Nothing
                Return If(bar.UseLargeNavigationOverflowButtonImages, bar.ImageListLarge, bar.ImageListSmall)
            End Get
        End Property

        Friend ReadOnly Property ExpansionIndicatorImage() As Image
            Get
                Dim bar As UltraExplorerBar = Me.ExplorerBar
                If bar Is Nothing Then Return Nothing
                Return If(Me._expanded, bar.ExpansionIndicatorExpandedImage, bar.ExpansionIndicatorCollapsedImage)
            End Get
        End Property

        ''' <summary>A click on the header: expands or collapses an explorer bar group, selects the group otherwise.</summary>
        Friend Sub DoHeaderClick()
            Dim bar As UltraExplorerBar = Me.ExplorerBar
            If bar Is Nothing Then Return
            bar.FireEvent(UltraExplorerBarEventIds.GroupClick, New GroupEventArgs(Me))
            If bar.CurrentStyleSupportsExpandableGroups Then
                Me.Expanded = Not Me._expanded
            Else
                bar.SelectedGroup = Me
            End If
        End Sub

#End Region

#Region "Appearances"

        Friend Sub ResolveHeaderAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal isActive As Boolean, ByVal isHotTracking As Boolean, ByVal isSelected As Boolean, ByVal isInEditMode As Boolean, ByVal isNavigationPaneHeader As Boolean, ByVal isPressed As Boolean)
            Dim appearances As UltraExplorerBarGroupAppearances = Me.Settings.AppearancesSmall
            If isInEditMode AndAlso appearances.HasEditAppearance Then appearances.EditAppearance.MergeData(appearance, requestedProps)
            If isHotTracking AndAlso appearances.HasHeaderHotTrackAppearance Then appearances.HeaderHotTrackAppearance.MergeData(appearance, requestedProps)
            If isSelected AndAlso appearances.HasSelectedHeaderAppearance Then appearances.SelectedHeaderAppearance.MergeData(appearance, requestedProps)
            If isActive AndAlso appearances.HasActiveHeaderAppearance Then appearances.ActiveHeaderAppearance.MergeData(appearance, requestedProps)
            If appearances.HasHeaderAppearance Then appearances.HeaderAppearance.MergeData(appearance, requestedProps)
            Me.ResolveFromControl(appearance, requestedProps)
        End Sub

        Friend Sub ResolveInnerItemAreaAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Dim appearances As UltraExplorerBarGroupAppearances = Me.Settings.AppearancesSmall
            If appearances.HasItemAreaAppearance Then appearances.ItemAreaAppearance.MergeData(appearance, requestedProps)
            Me.ResolveFromControl(appearance, requestedProps)
        End Sub

        Friend Sub ResolveOuterItemAreaAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Dim appearances As UltraExplorerBarGroupAppearances = Me.Settings.AppearancesSmall
            If appearances.HasAppearance Then appearances.Appearance.MergeData(appearance, requestedProps)
            Me.ResolveFromControl(appearance, requestedProps)
        End Sub

        Friend Sub ResolveNavigationOverflowButtonAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            ResolveNavigationOverflowButtonAppearanceHelper(appearance, requestedProps, Me, False, Me.Selected, False, False, Nothing, Nothing)
        End Sub

        Friend Shared Sub ResolveNavigationOverflowButtonAppearanceHelper(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal group As UltraExplorerBarGroup, ByVal isHotTracking As Boolean, ByVal isSelected As Boolean, ByVal isPressed As Boolean, ByVal isActive As Boolean, ByVal explorerBar As UltraExplorerBar, ByVal element As UIElement)
            If group IsNot Nothing Then
                Dim appearances As UltraExplorerBarGroupAppearances = group.Settings.AppearancesSmall
                If isHotTracking AndAlso appearances.HasNavigationOverflowButtonHotTrackAppearance Then appearances.NavigationOverflowButtonHotTrackAppearance.MergeData(appearance, requestedProps)
                If isSelected AndAlso appearances.HasNavigationOverflowButtonSelectedAppearance Then appearances.NavigationOverflowButtonSelectedAppearance.MergeData(appearance, requestedProps)
                If appearances.HasNavigationOverflowButtonAppearance Then appearances.NavigationOverflowButtonAppearance.MergeData(appearance, requestedProps)
                If explorerBar Is Nothing Then explorerBar = group.ExplorerBar
            End If
            If explorerBar IsNot Nothing AndAlso explorerBar.HasAppearance Then explorerBar.Appearance.MergeData(appearance, requestedProps)
        End Sub

        Private Sub ResolveFromControl(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Dim bar As UltraExplorerBar = Me.ExplorerBar
            If bar Is Nothing Then Return
            Dim appearances As UltraExplorerBarGroupAppearances = bar.GroupSettings.AppearancesSmall
            If appearances.HasAppearance Then appearances.Appearance.MergeData(appearance, requestedProps)
            If bar.HasAppearance Then bar.Appearance.MergeData(appearance, requestedProps)
        End Sub

#End Region

#Region "Container control"

        Friend Property IgnoreContainerControlResize() As Boolean
            Get
                Return Me._ignoreContainerControlResize
            End Get
            Set(ByVal value As Boolean)
                Me._ignoreContainerControlResize = value
            End Set
        End Property

        Friend Property ContainerControlNeedsRefresh() As Boolean
            Get
                Return Me._containerControlNeedsRefresh
            End Get
            Set(ByVal value As Boolean)
                Me._containerControlNeedsRefresh = value
            End Set
        End Property

        Friend Sub InitializeContainerControl()
            If Me._container Is Nothing AndAlso Me.IsControlContainer AndAlso Me.ExplorerBar IsNot Nothing Then
                Me._container = New UltraExplorerBarContainerControl()
            End If
            Me.AttachContainerControl()
        End Sub

        Friend Sub AttachContainerControl()
            Dim bar As UltraExplorerBar = Me.ExplorerBar
            If Me._container Is Nothing OrElse bar Is Nothing Then Return
            If Not bar.Controls.Contains(Me._container) Then bar.Controls.Add(Me._container)
            Me._containerControlNeedsRefresh = True
        End Sub

        Friend Sub DetachContainerControl()
            If Me._container Is Nothing Then Return
            If Me._container.Parent IsNot Nothing Then Me._container.Parent.Controls.Remove(Me._container)
        End Sub

        Friend Sub DestroyContainerControl()
            Me.DetachContainerControl()
            If Me._container IsNot Nothing Then Me._container.Dispose()
            Me._container = Nothing
        End Sub

        Friend Sub VerifyContainerControl()
            If Me.IsControlContainer AndAlso Me._container IsNot Nothing AndAlso Me._container.Parent Is Nothing Then Me.AttachContainerControl()
        End Sub

        Friend Sub SetContainerControlVisibleStatus(ByVal visible As Boolean)
            If Me._container IsNot Nothing Then Me._container.Visible = visible AndAlso Me.IsControlContainer
        End Sub

#End Region

    End Class

    ''' <summary>A list of items, in display order.</summary>
    Friend Class ItemArrayList
        Inherits ArrayList

        Default Public Shadows ReadOnly Property Item(ByVal index As Integer) As UltraExplorerBarItem
            Get
                Return DirectCast(MyBase.Item(index), UltraExplorerBarItem)
            End Get
        End Property
    End Class

    ''' <summary>Keeps a group's visible and activateable items and the heights of its item rows.</summary>
    Friend Class VisibleItemsManager

        Private ReadOnly _group As UltraExplorerBarGroup
        Private ReadOnly _visibleItems As New ItemArrayList()
        Private ReadOnly _activateableItems As New ItemArrayList()
        Private ReadOnly _rowHeights As New ArrayList()
        Private _visibleItemsDirty As Boolean = True

        Friend Sub New(ByVal group As UltraExplorerBarGroup)
            Me._group = group
        End Sub

        Friend Property VisibleItemsDirty() As Boolean
            Get
                Return Me._visibleItemsDirty
            End Get
            Set(ByVal value As Boolean)
                Me._visibleItemsDirty = value
            End Set
        End Property

        Friend ReadOnly Property VisibleItems() As ItemArrayList
            Get
                Me.Verify()
                Return Me._visibleItems
            End Get
        End Property

        Friend ReadOnly Property ActivateableItems() As ItemArrayList
            Get
                Me.Verify()
                Return Me._activateableItems
            End Get
        End Property

        ''' <summary>The height of each row of items (one item a row, or as many as the columns in a multi-column group).</summary>
        Friend ReadOnly Property RowHeights() As ArrayList
            Get
                Me.Verify()
                Return Me._rowHeights
            End Get
        End Property

        Private Sub Verify()
            If Not Me._visibleItemsDirty Then Return
            Me._visibleItemsDirty = False
            If Me._group.ExplorerBar IsNot Nothing Then Me._group.ExplorerBar.ActivateableGroupsAndItemsDirty = True
            Me._visibleItems.Clear()
            Me._activateableItems.Clear()
            Me._rowHeights.Clear()
            For Each item As UltraExplorerBarItem In Me._group.Items
                If item.VisibleResolved Then
                    Me._visibleItems.Add(item)
                    If item.IsActivateable Then Me._activateableItems.Add(item)
                End If
            Next
            Dim bar As UltraExplorerBar = Me._group.ExplorerBar
            If bar Is Nothing Then Return
            Dim columns As Integer = Math.Max(1, bar.ColumnCount)
            Dim row As Integer = 0
            For i As Integer = 0 To Me._visibleItems.Count - 1
                Dim item As UltraExplorerBarItem = Me._visibleItems(i)
                Dim height As Integer = bar.Metrics.Item.GetHeight(item)
                item.VirtualRow = i \ columns
                If i Mod columns = 0 Then
                    Me._rowHeights.Add(height)
                Else
                    Me._rowHeights(Me._rowHeights.Count - 1) = Math.Max(CInt(Me._rowHeights(Me._rowHeights.Count - 1)), height)
                End If
            Next
        End Sub
    End Class

End Namespace
