' Holds the tabs of unpinned panes along one edge of a dock manager's host, keeping one tab
' manager per originating group pane in a TabGroupsCollection. Unpinning a pane moves its tab out
' of its group's own tab list into that group's manager here, and pinning it again returns the tab
' at its visible index. After each change, UpdateSize recomputes the control's thickness from the
' largest group and hides the control when no groups remain. Drawing is done by a lazily created
' UI element. UnpinnedTabAreaInfo and UnpinnedTabGroupInfo take serializable snapshots of group
' order, tab order and selection by pane ID, and SortGroupsAndItems replays them through the two
' comparers.
#Region "Imports"

Imports System.Drawing
Imports System.Windows.Forms
Imports System.ComponentModel
Imports Infragistics.Win.UltraWinDock.Design
Imports System.ComponentModel.Design
Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinTabs

#End Region

Namespace Infragistics.Win.UltraWinDock

    ''' <summary>
    ''' Hidden from the toolbox and paired with UnpinnedTabAreaControlDesigner, which refuses
    ''' dropped child controls.
    ''' </summary>
    <ToolboxItem(False)> _
    <Designer(GetType(UnpinnedTabAreaControlDesigner), GetType(IDesigner))> _
    Public Class UnpinnedTabArea
        Inherits DockControlBase
        Implements IDockingArea, IUltraControlElement

#Region "Constants"

        ' Space we reserve on each end of the control
        Friend Const ExtraSpace As Integer = 2

        ' The desired distance between groups
        Friend Const InterGroupSpace As Integer = 11

#End Region

#Region "Constructor(s)"

        Public Sub New()
            MyBase.New()

            ' Fixed width and height keep the size that UpdateSize sets from being changed by
            ' auto-scaling. Because the area is not selectable, it never takes keyboard focus, and
            ' it does not use the standard double-click behavior.
            Me.SetStyle(System.Windows.Forms.ControlStyles.FixedHeight, True)
            Me.SetStyle(System.Windows.Forms.ControlStyles.FixedWidth, True)
            Me.SetStyle(System.Windows.Forms.ControlStyles.Selectable, False)
            Me.SetStyle(System.Windows.Forms.ControlStyles.StandardClick, True)
            Me.SetStyle(System.Windows.Forms.ControlStyles.StandardDoubleClick, False)

            ' Applies the changed style bits to the control.
            Me.UpdateStyles()
        End Sub

#End Region

#Region "Properties & Indexers"

#Region "Not Browsable"

        ' The control's UIElement class
        Private controlElement As UnpinnedTabAreaUIElement = Nothing

        Protected Overrides ReadOnly Property ControlUIElement() As ControlUIElementBase
            Get
                ' The element is built only once an owner exists, because it needs the dock
                ' manager; before that this returns Nothing. If the owner is not a dock manager,
                ' the element is created with a Nothing manager.
                If Me.controlElement Is Nothing AndAlso MyBase.Owner IsNot Nothing Then
                    Me.controlElement = New UnpinnedTabAreaUIElement(Me, TryCast(MyBase.Owner, UltraDockManager))
                End If

                Return Me.controlElement
            End Get
        End Property

        Private tabGroupsValue As TabGroupsCollection = Nothing

        ' Exposes the groups of tabs
        Friend ReadOnly Property TabGroups() As TabGroupsCollection
            Get
                ' Created on first access, so an area with no unpinned panes still returns an
                ' empty collection rather than Nothing.
                If Me.tabGroupsValue Is Nothing Then
                    Me.tabGroupsValue = New TabGroupsCollection()
                End If

                Return Me.tabGroupsValue
            End Get
        End Property

        ' Returns True if the control is docked vertically.
        Friend ReadOnly Property IsVertical() As Boolean
            Get
                ' Fill and None count as horizontal, so UpdateSize then adjusts Height.
                Return Me.Dock = DockStyle.Left OrElse Me.Dock = DockStyle.Right
            End Get
        End Property

#End Region

#Region "Browsable"

        <Browsable(False)> _
        Public ReadOnly Property Manager() As UltraDockManager
            Get
                Return TryCast(MyBase.Owner, UltraDockManager)
            End Get
        End Property

#End Region

#End Region

#Region "Methods"

#Region "Not Browsable"
#End Region

#End Region

#Region "Overridden"
        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
            ' Raised by both the group managers and the panes hooked in AddUnpinnedPane; any
            ' property change marks the child elements for repositioning.
            Me.ControlUIElement.DirtyChildElements(True)
        End Sub
#End Region

#Region "Friend"

        ' Adds an UnpinnedTabItemUI to the tab area.
        ' Called when unpinning a pane.
        Friend Sub AddUnpinnedPane(ByVal pane As DockableControlPane)
            ' First determine what group the pane belongs to
            ' and if there is a UnpinnedTabInfoUI for that group
            Dim group As DockableGroupPane = pane.Parent
            ' Panes are grouped by their parent group pane. The first pane unpinned from a group
            ' creates that group's manager and hooks its change notifications.
            Dim info As UnpinnedTabManager = Me.TabGroups.TabInfoFromPane(group)

            If info Is Nothing Then
                info = New UnpinnedTabManager(group)

                ' add the handler to the tabinfo
                AddHandler info.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                Me.TabGroups.Add(info)
            End If

            ' Remove the pane/tab from the original dockable group collection. This allows the tab area
            ' to control the tab ordering when panes are being moved around.
            group.TabInfo.Tabs.Remove(pane.Tab)
            pane.ResetTabItemTag()

            ' Add this pane to the existing tab item and add the pane/tab also. We need to check if the
            ' tabs collection already contains the specific tab because we might be re-adding a pane that 
            ' was previously removed by the RemoveUnpinnedPane() method.
            If Not info.Tabs.Contains(pane.Tab) Then
                info.Tabs.Add(pane.Tab)
                AddHandler pane.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            ' Mark this as the active tab and the first displayed tab, if necessary
            info.SelectedTabItem = pane
            ' After the new pane is selected, display restarts at the group's first visible tab.
            If info.FirstVisibleTabItem IsNot Nothing Then
                info.FirstDisplayedTabItem = info.FirstVisibleTabItem
            End If

            info.Dirty(True, False, True)

            ' Adding a tab can make a group thicker, so the area's size is recomputed.
            Me.UpdateSize()
        End Sub

        Friend Sub RemoveUnpinnedPane(ByVal pane As DockableControlPane)
            ' First determine if there is a UnpinnedTabInfoUI for that group
            Dim group As DockableGroupPane = pane.Parent
            Dim info As UnpinnedTabManager = Me.TabGroups.TabInfoFromPane(group)

            ' Remove the tab and pane from the info. We do not verify here that it exists.
            info.Tabs.Remove(pane.Tab)
            pane.ResetTabItemTag()
            ' Removing the last tab drops the whole group: its manager is taken out of the
            ' collection, unhooked and disposed. Otherwise only the group's layout is marked
            ' dirty.
            If info.Tabs.Count = 0 Then
                Me.TabGroups.Remove(info)
                RemoveHandler info.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                info.Dispose()
            Else
                info.Dirty(True, True, False)
            End If

            ' remove the property change notification
            RemoveHandler pane.SubObjectPropChanged, Me.SubObjectPropChangeHandler

            ' The tab goes back into the group's own tab list at the pane's visible index, and the
            ' Contains check keeps it from being listed twice.
            Dim removedIndex As Integer = group.GetVisibleIndexOf(pane)
            If Not group.TabInfo.Tabs.Contains(pane.Tab) Then
                group.TabInfo.Tabs.Insert(removedIndex, pane.Tab)
            End If

            Me.UpdateSize()
        End Sub

        Friend Sub UpdateSize()
            ' If there are no tabgroups, shrink to nothing.
            If Me.TabGroups.Count = 0 Then
                ' Only the docked thickness is zeroed; the length along the edge is left to
                ' docking.
                If Me.IsVertical Then
                    Me.Width = 0
                Else
                    Me.Height = 0
                End If
                Me.Visible = False

                Return
            End If

            Dim extent As Integer = 0

            Dim tabGroup As UnpinnedTabManager

            ' Calculate the extent including accounting for
            ' the app styling effects
            Dim borders As UIElementBorderWidths
            ' The first pass measures every group unconstrained (virtual screen size, TabHeight
            ' -1) and keeps the largest required extent. The second pass gives each group exactly
            ' its required size and that common extent as its tab height, so all groups share one
            ' thickness. For example, groups needing 20 and 24 both get 24.
            For Each tabGroup In Me.TabGroups
                tabGroup.AvailableSize = System.Windows.Forms.SystemInformation.VirtualScreen.Size
                tabGroup.TabHeight = -1

                extent = Math.Max(tabGroup.GetRequiredExtent(), extent)
            Next
            For Each tabGroup In Me.TabGroups
                tabGroup.AvailableSize = tabGroup.GetRequiredSize()
                tabGroup.TabHeight = extent
            Next

            ' Adjust for the extra space
            extent += ExtraSpace


            'get the border widths
            borders = DrawUtility.CalculateBorderWidths( _
                            Me.Manager.BorderStyleUnpinnedTabAreaResolved, _
                            Border3DSide.All, _
                            Me.ControlUIElement)

            ' Account for the border width and set the height of the scrollable area
            If Me.IsVertical Then
                ' For example, an extent of 24 plus ExtraSpace 2 plus a border of 1 on each side
                ' gives a Width of 28 when docked left or right; when docked top or bottom, the
                ' same sum becomes the Height.
                extent += borders.Left + borders.Right
                Me.Width = extent
            Else
                extent += borders.Top + borders.Bottom
                Me.Height = extent
            End If

            ' Visibility is decided by the dock manager even when groups exist.
            Me.Visible = Me.Manager.IsUnpinnedTabAreaVisible(Me)

            ' Child elements are repositioned because group sizes and tab heights have changed.
            Me.ControlUIElement.DirtyChildElements()
        End Sub

        ''' <summary>
        ''' True when the pane's parent group has a manager in this area, whether or not this
        ''' particular pane's tab is among its tabs.
        ''' </summary>
        Friend Function ContainsPane(ByVal pane As DockableControlPane) As Boolean
            Dim group As DockableGroupPane = pane.Parent
            Dim tabInfo As UnpinnedTabManager = Me.TabGroups.TabInfoFromPane(group)

            Return tabInfo IsNot Nothing
        End Function

        ''' <summary>
        ''' Returns False when the group has no manager here. Otherwise each of its tabs is passed
        ''' to AddUnpinnedPane, which files it under the manager found for the pane's parent at that
        ''' time; the old manager is then removed, unhooked and disposed, and True is returned.
        ''' </summary>
        Friend Function ProcessRemovedGroupPane(ByVal group As DockableGroupPane) As Boolean
            Dim uiInfo As UnpinnedTabManager = Me.TabGroups.TabInfoFromPane(group)

            ' If there is no tab info for this group then nothing to do
            If uiInfo Is Nothing Then
                Return False
            End If

            ' Process all panes and remove the tab info
            Dim controlPane As DockableControlPane
            For Each tab As ITabItem In uiInfo.Tabs
                controlPane = TryCast(tab, DockableControlPane)

                Me.AddUnpinnedPane(controlPane)
            Next tab

            Me.TabGroups.Remove(uiInfo)

            RemoveHandler uiInfo.SubObjectPropChanged, Me.SubObjectPropChangeHandler

            uiInfo.Dispose()


            Return True
        End Function

#End Region

#Region "Private"

#End Region

#Region "IDockingArea Interface implementation"

        ' IDockingArea.PriorityLevel
        Private ReadOnly Property IDockingArea_PriorityLevel() As Integer Implements Infragistics.Win.UltraWinDock.IDockingArea.PriorityLevel
            Get
                ' Vertical and horizontal placements use separate priority constants from
                ' DockingAreaManager. Fill and any other Dock value, such as None, give 0.
                Select Case Me.Dock
                    Case DockStyle.Left, DockStyle.Right
                        Return DockingAreaManager.PRIORITY_LEVEL_UNPINNED_TAB_AREA_VERTICAL
                    Case DockStyle.Top, DockStyle.Bottom
                        Return DockingAreaManager.PRIORITY_LEVEL_UNPINNED_TAB_AREA_HORIZONTAL
                    Case DockStyle.Fill
                        Return 0
                End Select

                Return 0
            End Get
        End Property

#End Region ' IDockingArea Interface implementation    

#Region "IUltraControlElement members"
        ''' <summary>
        ''' Exposes the same lazily built element as ControlUIElement.
        ''' </summary>
        Private ReadOnly Property IUltraControlElement_MainUIElement() As ControlUIElementBase Implements IUltraControlElement.MainUIElement
            Get
                Return Me.ControlUIElement
            End Get
        End Property
#End Region 'IUltraControlElement members 

    End Class

#Region "TabGroupsCollection Class"

    ''' <summary>
    ''' Ordered list of the group tab managers of one tab area. It keeps each manager at most once
    ''' and finds a group's manager by reference.
    ''' </summary>
    Friend Class TabGroupsCollection
        Inherits SubObjectsCollectionBase

        ''' <summary>
        ''' Passed to the base class as InitialCapacity; it is 3 unless the other constructor sets
        ''' it.
        ''' </summary>
        Private capacity As Integer = 3

        Friend Sub New()
        End Sub

        Friend Sub New(ByVal initialCapacity As Integer)
            Me.New()
            Me.capacity = initialCapacity
        End Sub

        Public Overrides ReadOnly Property IsReadOnly() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overrides ReadOnly Property InitialCapacity() As Integer
            Get
                Return Me.capacity
            End Get
        End Property

        Default Friend ReadOnly Property Item(ByVal index As Integer) As UnpinnedTabManager
            Get
                Return TryCast(Me.GetItem(index), UnpinnedTabManager)
            End Get
        End Property

        Friend Sub Add(ByVal info As UnpinnedTabManager)
            ' Appending goes through Insert, so adding a manager that is already present is
            ' ignored.
            Me.Insert(Me.Count, info)
        End Sub

        Friend Sub Remove(ByVal info As UnpinnedTabManager)
            ' Removing a manager that is not present does nothing.
            If Not Me.Contains(info) Then
                Return
            End If

            Me.InternalRemove(info)
        End Sub

        Friend Sub RemoveAt(ByVal index As Integer)
            ' Looks the item up by index and then removes it by identity.
            Me.Remove(Me(index))
        End Sub

        Friend Sub Clear()
            Me.InternalClear()
        End Sub

        Friend Sub Insert(ByVal index As Integer, ByVal info As UnpinnedTabManager)
            If Me.Contains(info) Then
                Return
            End If

            Me.InternalInsert(index, info)
        End Sub

        ' Returns the tab manager for the specified group, if there is one
        Friend Function TabInfoFromPane(ByVal group As DockableGroupPane) As UnpinnedTabManager
            ' A Nothing group throws rather than returning Nothing, so callers must pass the
            ' parent of a pane that has one.
            If group Is Nothing Then
                Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_55"))
            End If

            ' Linear scan comparing by reference; returns Nothing when the group has no manager
            ' here.
            For Each info As UnpinnedTabManager In Me
                If info.Group Is group Then
                    Return info
                End If
            Next info

            Return Nothing
        End Function

        ' Restores the order of the groups and of their tabs
        Friend Sub SortGroupsAndItems(ByVal tabAreaInfo As UnpinnedTabAreaInfo)
            If tabAreaInfo Is Nothing Then
                Return
            End If

            ' With no snapshot or no groups, there is nothing to reorder.
            If Me.Count = 0 Then
                Return
            End If

            ' Groups are ordered by their position in the snapshot, then each group's tabs are
            ' ordered by the saved pane order and the saved selected pane is reselected by
            ' InternalId. A group missing from the snapshot keeps its tab order and selection.
            Me.List.Sort(New UnpinnedTabGroupSortComparer(tabAreaInfo))

            Dim groupInfo As UnpinnedTabGroupInfo
            For Each tabGroup As UnpinnedTabManager In Me
                groupInfo = tabAreaInfo.GetGroup(tabGroup.Group)

                If groupInfo IsNot Nothing Then
                    tabGroup.Tabs.Sort(New UnpinnedTabItemSortComparer(groupInfo))

                    For Each pane As DockablePaneBase In tabGroup.Tabs
                        If pane.InternalId = groupInfo.SelectedPaneId Then
                            tabGroup.SelectedTabItem = pane
                            Exit For
                        End If
                    Next pane
                End If
            Next tabGroup
        End Sub

    End Class

#End Region

#Region "UnpinnedTabAreaInfo class"

    ''' <summary>
    ''' Serializable snapshot of one tab area: its docked side and, for each group in current order,
    ''' an UnpinnedTabGroupInfo.
    ''' </summary>
    <Serializable()> _
    Friend Class UnpinnedTabAreaInfo

        Private tabGroups() As UnpinnedTabGroupInfo
        Private areaSide As DockedSide

        Friend Sub New(ByVal tabArea As UnpinnedTabArea)
            Me.areaSide = UltraDockManager.DockStyleToDockedSide(tabArea.Dock)
            ' Sized to the group count; with no groups, the upper bound of -1 yields an empty
            ' array.
            Me.tabGroups = New UnpinnedTabGroupInfo(tabArea.TabGroups.Count - 1) {}

            For i As Integer = 0 To Me.tabGroups.Length - 1
                Me.tabGroups(i) = New UnpinnedTabGroupInfo(tabArea.TabGroups(i))
            Next i
        End Sub

        Friend ReadOnly Property TabAreaSide() As DockedSide
            Get
                Return Me.areaSide
            End Get
        End Property

        ''' <summary>
        ''' Gives a group's position in the snapshot, matched by InternalId. A group that is not in
        ''' the snapshot also gets 0, so it sorts together with the first saved group.
        ''' </summary>
        Friend Function GetGroupIndex(ByVal group As DockableGroupPane) As Integer
            For i As Integer = 0 To Me.tabGroups.Length - 1
                If group.InternalId = Me.tabGroups(i).GroupId Then
                    Return i
                End If
            Next i

            Return 0
        End Function

        ''' <summary>
        ''' Same lookup as GetGroupIndex, but returns the group's record, or Nothing when the group
        ''' is absent.
        ''' </summary>
        Friend Function GetGroup(ByVal group As DockableGroupPane) As UnpinnedTabGroupInfo
            For i As Integer = 0 To Me.tabGroups.Length - 1
                If group.InternalId = Me.tabGroups(i).GroupId Then
                    Return Me.tabGroups(i)
                End If
            Next i

            Return Nothing
        End Function

    End Class

#End Region

#Region "UnpinnedTabGroupInfo class"

    ''' <summary>
    ''' Records one group's ID, the IDs of its panes in tab order and the ID of its selected pane.
    ''' </summary>
    <Serializable()> _
    Friend Class UnpinnedTabGroupInfo

        Private groupPaneId As Guid
        Private controlPaneOrder() As Guid
        Private selectedId As Guid

        Friend Sub New(ByVal tabGroup As UnpinnedTabManager)
            Me.groupPaneId = tabGroup.Group.InternalId
            Me.controlPaneOrder = New Guid(tabGroup.Tabs.Count - 1) {}

            For i As Integer = 0 To Me.controlPaneOrder.Length - 1
                Dim pane As DockablePaneBase = CType(tabGroup.Tabs(i), DockablePaneBase)
                Me.controlPaneOrder(i) = pane.InternalId
            Next i

            ' Expects a selected tab to exist; its ID is what SortGroupsAndItems later reselects.
            Me.selectedId = CType(tabGroup.SelectedTabItem, DockablePaneBase).InternalId
        End Sub

        Private Sub New()
        End Sub

        Friend ReadOnly Property GroupId() As Guid
            Get
                Return Me.groupPaneId
            End Get
        End Property

        Friend ReadOnly Property SelectedPaneId() As Guid
            Get
                Return Me.selectedId
            End Get
        End Property

        ''' <summary>
        ''' Position of the pane in the saved order; for example, with saved order X, Y, Z, pane Z
        ''' gives 2. Unknown panes give 0, tying with the first saved pane.
        ''' </summary>
        Friend Function GetPaneIndex(ByVal pane As DockablePaneBase) As Integer
            For i As Integer = 0 To Me.controlPaneOrder.Length - 1
                If pane.InternalId = Me.controlPaneOrder(i) Then
                    Return i
                End If
            Next i

            Return 0
        End Function

    End Class

#End Region

#Region "Sort Comparers"

    ''' <summary>
    ''' Orders group managers by their index in an UnpinnedTabAreaInfo.
    ''' </summary>
    Friend Class UnpinnedTabGroupSortComparer
        Implements IComparer

        Private tabAreaInfo As UnpinnedTabAreaInfo

        Friend Sub New(ByVal tabAreaInfo As UnpinnedTabAreaInfo)
            Me.tabAreaInfo = tabAreaInfo
        End Sub

        Private Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim groupX As UnpinnedTabManager = TryCast(x, UnpinnedTabManager)
            Dim groupY As UnpinnedTabManager = TryCast(y, UnpinnedTabManager)

            Dim indexX As Integer = Me.tabAreaInfo.GetGroupIndex(groupX.Group)
            Dim indexY As Integer = Me.tabAreaInfo.GetGroupIndex(groupY.Group)

            ' Returns -1, 1 or 0 from the two indexes: with saved groups A, B, comparing B (1)
            ' with A (0) returns 1, which puts B after A.
            If indexX < indexY Then
                Return -1
            End If

            If indexX > indexY Then
                Return 1
            End If

            Return 0
        End Function

    End Class

    ''' <summary>
    ''' Orders panes by their index in one UnpinnedTabGroupInfo, using the same three-way comparison
    ''' as the group comparer.
    ''' </summary>
    Friend Class UnpinnedTabItemSortComparer
        Implements IComparer

        Private groupInfo As UnpinnedTabGroupInfo

        Friend Sub New(ByVal groupInfo As UnpinnedTabGroupInfo)
            Me.groupInfo = groupInfo
        End Sub

        Private Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim paneX As DockablePaneBase = TryCast(x, DockablePaneBase)
            Dim paneY As DockablePaneBase = TryCast(y, DockablePaneBase)

            Dim indexX As Integer = Me.groupInfo.GetPaneIndex(paneX)
            Dim indexY As Integer = Me.groupInfo.GetPaneIndex(paneY)

            If indexX < indexY Then
                Return -1
            End If

            If indexX > indexY Then
                Return 1
            End If

            Return 0
        End Function

    End Class

#End Region

End Namespace
