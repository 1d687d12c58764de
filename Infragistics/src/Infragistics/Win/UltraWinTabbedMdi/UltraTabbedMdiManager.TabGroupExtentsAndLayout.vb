#Region "Using directives"
Imports System.ComponentModel
Imports System.Collections.Specialized
Imports System.Security.Permissions
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTabs
#End Region 'Using directives

Namespace Infragistics.Win.UltraWinTabbedMdi

    Partial Public Class UltraTabbedMdiManager

#Region "Reserved.VB"
        Inherits UltraComponentControlManagerBase
        Implements IUltraLicensedComponent
        Implements IImageListProvider
        Implements ISupportInitialize
        Implements Infragistics.Win.UltraWinTabs.ITabbedMdiManager

#End Region 'Reserved.VB


#Region "MDI Only Members"

#Region "Variables"

        Private _delayedRedraw As IAsyncResult

        Private _tabGroupControls As HybridDictionary
        Private _splitterControls As HybridDictionary

#End Region 'Variables

#Region "TabGroup/TabGroupCollection manipulation methods"

        ''' <summary>
        ''' Collapses needless nesting. A group with no tabs and exactly one child group is replaced
        ''' by that child, or by that child's children if it has groups of its own. Tabless groups
        ''' with several children are searched recursively.
        ''' </summary>
        Private Function RemoveUnnecessaryGroupLevelsHelper(ByVal parent As MdiTabGroup) As Boolean
            Dim groups As MdiTabGroupsCollection = If(parent Is Nothing, Me.TabGroups, parent.TabGroups)
            Dim i As Integer = 0
            Dim hasRemovedGroup As Boolean = False

            While (i < groups.Count)
                Dim child As MdiTabGroup = groups(i)
                ' i now points just past child, so groups moved out of it land directly after it
                ' and are visited by this loop on its next passes.
                i += 1
                If Not child.HasTabs Then
                    If child.HasTabGroups AndAlso child.TabGroups.Count = 1 Then
                        If Not child.TabGroups(0).HasTabGroups Then
                            Dim groupToMove As MdiTabGroup = child.TabGroups(0)
                            Me.ReparentTabGroup(groupToMove, parent, i)
                            groupToMove.InitializeExtent(child.Extent)
                            If Me.IsActiveTabGroupMaximized AndAlso Me.MaximizedTabGroup IsNot Nothing Then
                                ' when one of the groups is maximized, the extents of the other groups are
                                ' not changed, so cache the extent because it may be used later
                                groupToMove.CachePreMaximizedExtent(child.ExtentForAdjustments)
                            End If
                        Else
                            ' reparent the kids to the current group
                            Dim kidCount As Integer = child.TabGroups(0).TabGroups.Count
                            ' Iterating backwards while always inserting at i keeps the original
                            ' order. Kids A, B, C are inserted as C, then B in front of it, then
                            ' A, which gives A, B, C at i.
                            For k As Integer = kidCount - 1 To 0 Step -1
                                Dim groupToMove As MdiTabGroup = child.TabGroups(0).TabGroups(k)
                                ' Only the last moved kid takes over the collapsed child's
                                ' splitter width. This happens only when the child needed a
                                ' splitter and the kid, in its old place, did not.
                                Dim needsSplitter As Boolean = Me.TabGroupManager.NeedsSplitter(child) AndAlso Not Me.TabGroupManager.NeedsSplitter(groupToMove) AndAlso k = kidCount - 1
                                Me.ReparentTabGroup(groupToMove, parent, i)

                                ' better visual representation
                                If needsSplitter Then
                                    groupToMove.InitializeExtent(groupToMove.Extent + Me.SplitterWidth)

                                    If Me.IsActiveTabGroupMaximized AndAlso Me.MaximizedTabGroup IsNot Nothing Then
                                        ' when one of the groups is maximized, the extents of the other groups are
                                        ' not changed, so cache the extent because it may be used later
                                        groupToMove.CachePreMaximizedExtent(groupToMove.ExtentForAdjustments + Me.SplitterWidth)
                                    End If
                                End If
                            Next k
                        End If
                        hasRemovedGroup = True
                        ' The emptied child gives up its space, since its extent went to the group
                        ' or groups moved out of it.
                        child.InitializeExtent(0)
                    ElseIf Me.RemoveUnnecessaryGroupLevelsHelper(child) Then
                        hasRemovedGroup = True
                    End If
                End If
            End While

            ' True when any level was collapsed here or in a nested call.
            Return hasRemovedGroup
        End Function

        ''' <summary>
        ''' The group leaves its current collection before the insert, so it never sits in two
        ''' collections and newIndex is read without it.
        ''' </summary>
        Private Sub ReparentTabGroup(ByVal groupToMove As MdiTabGroup, ByVal newParent As MdiTabGroup, ByVal newIndex As Integer)
            If groupToMove.ParentCollection IsNot Nothing Then
                groupToMove.ParentCollection.Remove(groupToMove)
            End If

            Dim groups As MdiTabGroupsCollection = If(newParent Is Nothing, Me.TabGroups, newParent.TabGroups)
            groups.Insert(newIndex, groupToMove)
            ' The parent link is set after the insert so it matches the collection that now holds
            ' the group.
            groupToMove.InitializeParentTabGroup(newParent)
        End Sub

        Private Sub RepositionTabInTabGroup(ByVal tab As MdiTab, ByVal newIndex As Integer)
            ' can't reposition something that doesn't exist.
            '
            If tab Is Nothing Then
                Exit Sub
            End If

            ' we can't reposition a tab in a group if it is hidden.
            ' 
            If tab.TabGroup Is Nothing Then
                Exit Sub
            End If

            If DirectCast(tab, ITabItem).Index = newIndex Then
                Exit Sub
            End If

            tab.TabGroup.Tabs.Reposition(tab, newIndex)

            ' notify accessiblity clients that the tabs were reordered
            Dim groupControl As MdiTabGroupControl = tab.TabGroup.Manager.GetTabGroupControl(tab.TabGroup)
            If groupControl IsNot Nothing Then
                groupControl.AccessibilityNotifyClientsInternal(AccessibleEvents.Reorder, -1)
            End If
        End Sub

        Private Sub SplitTabGroup(ByVal tabToAdd As MdiTab, ByVal groupToSplit As MdiTabGroup, ByVal relation As RelativePosition, ByVal newOrientation As Orientation)
            ' we can't split a tab group with a tab for which no form has been created
            If Not tabToAdd.IsFormVisible Then
                Throw New InvalidOperationException(SR.GetString(Nothing, "LE_V2_Exception_35"))
            ElseIf Me.TabGroups.Count = 0 Then
                Throw New InvalidOperationException(SR.GetString(Nothing, "LE_V2_Exception_46"))
            End If

            ' Without room for another group, a split can only work by emptying the tab's current
            ' group, so the tab must be the only one there.
            If Not Me.CanCreateNewGroup Then
                ' when no new group can be created, the tab must be the only one in its group
                If tabToAdd.TabGroup Is Nothing OrElse tabToAdd.TabGroup.Tabs.Count <> 1 Then
                    Throw New InvalidOperationException(SR.GetString(Nothing, "LE_V2_Exception_47"))
                End If
            End If

            ' Before keeps the split group's index so the new group goes in front of it, while
            ' After uses the next index. A root drop starts at 0.
            Dim groupIndex As Integer = If(groupToSplit Is Nothing, 0, groupToSplit.Index)
            If relation = RelativePosition.After Then
                groupIndex += 1
            End If

            Dim groupOrientation As Orientation = If(groupToSplit Is Nothing, Me.Orientation, groupToSplit.ParentOrientation)
            Dim createNewGroupLevel As Boolean = groupOrientation <> newOrientation

            ' With a single root group, switching the manager's orientation gives the requested
            ' split without adding a nesting level.
            If createNewGroupLevel AndAlso Me.TabGroups.Count = 1 AndAlso groupToSplit Is Me.TabGroups(0) Then
                ' case 16179 - set the orientation of the control and then add in the requested position
                Me.Orientation = newOrientation
                createNewGroupLevel = False
            End If

            If groupToSplit Is Nothing AndAlso Not createNewGroupLevel Then
                ' case 28966 - when dropping at the start or end of the root level, 
                ' insert the new group before the first or after the last group.
                createNewGroupLevel = False
                If relation = RelativePosition.Before Then
                    groupIndex = 0
                Else
                    groupIndex = Me.TabGroups.Count
                End If
            ElseIf createNewGroupLevel Then
                ' case 14868 - drag into existing groups and direct child of root level
                ' If creating a new group (splitting a group), don't create a new level if a second-level group is being split
                If groupToSplit IsNot Nothing AndAlso groupToSplit.HasTabGroups Then
                    createNewGroupLevel = False
                    If relation = RelativePosition.Before Then
                        groupToSplit = groupToSplit.TabGroups(0)
                        groupIndex = 0
                    Else
                        groupToSplit = groupToSplit.TabGroups(groupToSplit.TabGroups.Count - 1)
                        groupIndex = groupToSplit.Index + 1
                    End If
                Else
                    ' The new level holds only the split group, so 0 puts the new group before it
                    ' and 1 puts it after.
                    groupIndex = If(relation = RelativePosition.Before, 0, 1)
                End If
            End If

            ' Paired with ResumeLayout(True) in the Finally, so groups are positioned once at the
            ' end, also when the move is cancelled or throws.
            Me.SuspendLayout() ' don't try to do anything (such as re-initialize extents) while making layout changes

            Try
                Dim targetGroup As MdiTabGroup
                Dim newGroup As MdiTabGroup = Nothing

                If createNewGroupLevel Then
                    ' The new container takes over the split group's place and extent. For a root
                    ' drop it starts at index 0 with the whole common extent.
                    Dim insertionIndex As Integer = If(groupToSplit Is Nothing, 0, groupToSplit.Index)
                    Dim insertionExtent As Integer = If(groupToSplit Is Nothing, Me.CommonMdiClientExtent, groupToSplit.ExtentForAdjustments)

                    ' Create a totally new group at the current level that is the same size as the
                    ' current group
                    newGroup = Me.CreateNewTabGroup(insertionIndex, insertionExtent,
                        If(groupToSplit Is Nothing, Nothing, groupToSplit.Parent))

                    If Me.IsActiveTabGroupMaximized AndAlso Me.MaximizedTabGroup IsNot Nothing Then
                        newGroup.CachePreMaximizedExtent(insertionExtent)
                    End If

                    If groupToSplit Is Nothing Then
                        ' Set the orientation before moving
                        Me.Orientation = newOrientation
                    End If

                    If groupToSplit Is Nothing Then
                        ' case 28966 - shuffle all the groups over
                        For i As Integer = Me.TabGroups.Count - 1 To 1 Step -1
                            Dim group As MdiTabGroup = Me.TabGroups(i)
                            If group IsNot newGroup Then
                                Me.ReparentTabGroup(group, newGroup, newGroup.Index)
                            End If
                        Next i
                    Else
                        ' Move the group being split into the new group
                        Me.ReparentTabGroup(groupToSplit, newGroup, newGroup.TabGroups.Count)
                    End If

                    ' Add a new group to contain the tab that is being moved
                    targetGroup = Me.CreateNewTabGroup(groupIndex, 0, If(groupToSplit Is Nothing, Nothing, newGroup))
                Else
                    If groupToSplit Is Nothing Then
                        ' Add a new group to the root to contain the tab on a particular side of the root.
                        targetGroup = Me.CreateNewTabGroup(groupIndex, 0, Nothing)
                    Else
                        ' If splitting an existing group (not creating a new group level), add 
                        ' a new group of 0 extent.  The extent will be updated subsequent 
                        ' to this chunk.
                        targetGroup = Me.CreateNewTabGroup(groupIndex, 0, groupToSplit.Parent)
                    End If
                End If

                ' Recalculate extent
                Dim insertionGroupInitialExtent As Integer = If(groupToSplit Is Nothing, 0, groupToSplit.ExtentForAdjustments)
                ' The target group is new and empty, so the tab always goes in at index 0.
                Dim insertionTabIndex As Integer = 0
                Dim beforeMovedArgs As New MdiTabMovingEventArgs(tabToAdd, targetGroup, insertionTabIndex)
                Me.InvokeEvent(TabbedMdiEventIds.TabMoving, beforeMovedArgs)
                ' On cancel the groups created above still hold no tabs, hence the empty-group
                ' cleanup before returning. The Finally still resumes layout.
                If beforeMovedArgs.Cancel Then
                    Me.RemoveEmptyTabGroups()
                    Return
                End If

                If groupToSplit Is Nothing Then
                    ' When dropping at the root, resize the existing groups as necessary and 
                    '  provide initial extent for new group
                    If createNewGroupLevel Then
                        ' Recalculate extents of existing groups and new group
                        Dim newGroupExtent As Integer = Me.AvailableMdiClientExtent \ Me.CalculateTabGroupRowsColsHelper(Nothing, Me.Orientation)
                        Dim group As MdiTabGroup() = {newGroup, targetGroup}
                        Dim groups As New MdiTabGroupsCollection(group)
                        Dim newExtents As Integer() = {Me.AvailableMdiClientExtent - newGroupExtent, newGroupExtent}

                        Me.UpdateTabGroupExtentsHelper(groups, newExtents, True)

                    Else
                        ' If dropping into existing group level, set the 
                        ' extent of the new group to be the same as the existing groups.
                        Dim newGroupInitialExtent As Integer = Me.AvailableMdiClientExtent \ (Me.CalculateTabGroupRowsColsHelper(Nothing, Me.Orientation) - 1)
                        targetGroup.InitializeExtent(newGroupInitialExtent)
                        Me.InitializeTabGroupExtents(True)

                    End If

                Else
                    ' The split group no longer belongs to a manager, so the new group takes over
                    ' its whole former extent.
                    If groupToSplit.Manager Is Nothing Then
                        ' Give the new group the extent of the group that was split
                        Dim groupsArray As MdiTabGroup() = {targetGroup}
                        Dim groups As New MdiTabGroupsCollection(groupsArray)

                        Dim extentsArray As Integer() = {insertionGroupInitialExtent}
                        Me.UpdateTabGroupExtentsHelper(groups, extentsArray, True)

                    Else
                        ' Split the group into two halves
                        Dim newGroupExtent As Integer = insertionGroupInitialExtent \ 2
                        Dim groupsArray As MdiTabGroup() = {groupToSplit, targetGroup}
                        Dim groups As New MdiTabGroupsCollection(groupsArray)
                        Dim newExtents As Integer() = {insertionGroupInitialExtent - newGroupExtent, newGroupExtent}

                        Me.UpdateTabGroupExtentsHelper(groups, newExtents, True)

                    End If
                End If

                ' Move through the API to enable locking down the API.
                Me.MoveTab(tabToAdd, targetGroup, insertionTabIndex, False, False)

                Dim afterMovedArgs As New MdiTabEventArgs(tabToAdd)
                Me.InvokeEvent(TabbedMdiEventIds.TabMoved, afterMovedArgs)
            Finally
                Me.ResumeLayout(True)
            End Try
        End Sub

        ''' <summary>
        ''' Each row or column of nested groups needs room for at least one splitter. Example:
        ''' splitter width 4 and a group spanning 3 columns in its parent's direction give a minimum
        ''' of 12. A leaf or Nothing counts as 1.
        ''' </summary>
        Private Function GetMinimumTabGroupExtent(ByVal tabGroup As MdiTabGroup) As Integer
            Dim tabGroupRowOrCols As Integer = 1
            If tabGroup IsNot Nothing AndAlso tabGroup.HasTabGroups Then
                tabGroupRowOrCols = Me.CalculateTabGroupRowsColsHelper(tabGroup, tabGroup.ParentOrientation)
            End If

            Return Me.SplitterWidth * tabGroupRowOrCols
        End Function

        Friend Sub UpdateTabGroupExtent(ByVal tabGroup As MdiTabGroup, ByVal newExtent As Integer)
            ' While updating, the extent is only stored. The flag makes the resize events fire
            ' after EndUpdate even when this value equals the old one.
            If Me.IsUpdating Then
                ' this insures that the events are fired after EndUpdate regardless of whether or 
                ' not the extent changes in this call.
                Me.invokeTabGroupResized = True
                tabGroup.InitializeExtent(newExtent)
                Return
            End If

            ' Get rid of any old tab group resizing requests that may be pending
            Me.currentTabGroupExtentVersion += 1

            Dim index As Integer = tabGroup.Index
            Dim count As Integer = Me.TabGroups.Count

            ' A lone root group always fills the whole available extent, whatever was requested.
            If count = 1 Then
                Dim singleExtent As Integer() = {Me.AvailableMdiClientExtent}
                Dim singleTabGroup As MdiTabGroup() = {tabGroup}
                Dim singleGroups As New MdiTabGroupsCollection(singleTabGroup)
                Me.UpdateTabGroupExtentsHelper(singleGroups, singleExtent, True)
                Return
            End If

            ' Don't allow a tab group to be less than the minimum size
            Dim adjStackedExtent As Integer = Me.GetMinimumTabGroupExtent(tabGroup)
            ' Example: with a minimum of 4, a request of 2 or 4 becomes 4.
            If newExtent <= adjStackedExtent Then
                newExtent = adjStackedExtent
            End If

            ' The neighbour absorbs the opposite change so the sum stays constant. Example:
            ' growing a 300 group to 350 shrinks a 300 neighbour to 250.
            Dim delta As Integer = newExtent - tabGroup.ExtentForAdjustments
            Dim index2 As Integer = tabGroup.Index
            ' The tab group to resize is typically the next one,
            ' but if that group is at the end we have to use the previous one
            '
            Dim index3 As Integer = If(index2 = tabGroup.ParentCollection.Count - 1, index2 - 1, index2 + 1)
            Dim tabGroup2 As MdiTabGroup = tabGroup.ParentCollection(index3)

            Dim adjStackedExtent2 As Integer = Me.GetMinimumTabGroupExtent(tabGroup2)
            Dim adjExtent2 As Integer = tabGroup2.ExtentForAdjustments
            adjExtent2 -= delta

            ' if the second group's extent will go
            ' below its minimum then make room for it
            '
            If adjExtent2 <= adjStackedExtent2 Then
                newExtent += adjExtent2 - adjStackedExtent2
                adjExtent2 = adjStackedExtent2
            End If

            Dim newExtents As Integer() = {newExtent, adjExtent2}
            Dim groupsToResize As MdiTabGroup() = {tabGroup, tabGroup2}
            Dim groups As New MdiTabGroupsCollection(groupsToResize)
            Me.UpdateTabGroupExtentsHelper(groups, newExtents, True)
        End Sub

        ''' <summary>
        ''' newExtents runs parallel to groupsToResize and needs at least as many entries. Children
        ''' of resized groups are added to the same collection, so one resizing event covers the
        ''' whole change.
        ''' </summary>
        Private Function UpdateTabGroupExtentsHelper(ByVal groupsToResize As MdiTabGroupsCollection, ByVal newExtents As Integer(), ByVal invokeEvents As Boolean) As Boolean
            Dim extentInfos As New TabGroupExtentInfoCollection(10)
            For i As Integer = 0 To groupsToResize.Count - 1
                extentInfos.Add(groupsToResize(i), newExtents(i))
            Next i

            If Me.IsActiveTabGroupMaximized AndAlso Me.MaximizedTabGroup IsNot Nothing Then
                ' when one of the groups is maximized, the extents of the groups are not changed
                ' directly, so cache the extent because it may be used later
                For i As Integer = 0 To groupsToResize.Count - 1
                    groupsToResize(i).CachePreMaximizedExtent(newExtents(i))
                Next i
            End If

            ' If a group has child tab groups, also initialize their extents.
            For i As Integer = 0 To groupsToResize.Count - 1
                Dim info As TabGroupExtentInfo = extentInfos(i)
                If info.TabGroup.HasTabGroups Then
                    Dim childExtent As Integer = info.NewExtent
                    ' Subtract from the extent if there is a splitter.
                    If Me.TabGroupManager.NeedsSplitter(info.TabGroup) Then
                        childExtent -= Me.SplitterWidth
                    End If

                    Me.InitializeTabGroupExtentsHelper(extentInfos, info.TabGroup.TabGroups, Me.CalculateCommonExtent(info.TabGroup.Parent), childExtent)
                End If
            Next i

            Return Me.UpdateTabGroupExtentsHelper(extentInfos, invokeEvents)
        End Function

        ''' <summary>
        ''' Returns True only when extents were applied. It returns False when nothing changed, when
        ''' TabGroupResizing was cancelled, or when a newer resize started from that event.
        ''' </summary>
        Private Function UpdateTabGroupExtentsHelper(ByVal extentInfos As TabGroupExtentInfoCollection, ByVal invokeEvents As Boolean) As Boolean
            ' Also indicate if a consumer canceled the operation
            '
            Dim anyExtentChanged As Boolean = False
            ' When no extent differs, no events fire at all.
            For Each info As TabGroupExtentInfo In extentInfos
                If info.IsExtentDifferent Then
                    anyExtentChanged = True
                    Exit For
                End If
            Next info

            If Not anyExtentChanged Then
                Return False
            End If

            ' Captured before TabGroupResizing fires. A handler that starts another resize bumps
            ' the version, and this request is then dropped without applying any extent.
            Dim currentVersion As Integer = Me.currentTabGroupExtentVersion

            Dim canceled As Boolean = False

            Dim args As MdiTabGroupResizingEventArgs = Nothing

            ' Fire the resize event.  If it is canceled, do not perform the resize.  
            '
            If invokeEvents Then
                args = extentInfos.CreateTabGroupResizingArgs()

                Me.InvokeEvent(TabbedMdiEventIds.TabGroupResizing, args)
                canceled = args.Cancel
            End If

            ' Better to exit out if the operation was canceled
            ' or if another resize is triggered.
            '
            If canceled OrElse currentVersion <> Me.currentTabGroupExtentVersion Then
                Return False
            End If

            ' Extents are applied under a layout suspension so positioning happens once after all
            ' of them. VerifyTabGroupExtents reinitializes them first if the sums do not match.
            Me.SuspendLayout()
            Try
                ' Set the new tab group extent 
                For Each info As TabGroupExtentInfo In extentInfos
                    info.TabGroup.InitializeExtent(info.NewExtent)
                Next info
                Me.VerifyTabGroupExtents()
            Finally
                Me.ResumeLayout(True)
            End Try

            If invokeEvents Then
                ' The resized event carries the root collection, not only the groups passed in.
                Dim asargs As New MdiTabGroupResizedEventArgs(Me._tabGroups)
                Me.InvokeEvent(TabbedMdiEventIds.TabGroupResized, asargs)
            End If

            Return True
        End Function

        Private Sub InitializeTabGroupExtents(ByVal invokeResizeEvents As Boolean)
            Me.InitializeTabGroupExtents(invokeResizeEvents, False)
        End Sub

        ''' <summary>
        ''' force skips the allocation check below and recomputes all extents even when their sums
        ''' already match.
        ''' </summary>
        Private Sub InitializeTabGroupExtents(ByVal invokeResizeEvents As Boolean, ByVal force As Boolean)
            ' We do not need to initalize the extents while the extent initialization
            ' is suspended or while the manager is initializing
            '
            If Me.suspendExtentInitialization Then
                Return
            ElseIf Not Me.HasTabGroups OrElse Me.IsInitializing Then
                Exit Sub
            End If

            ' Only reinitialize if there is a problem.
            '
            If Not force AndAlso Me.AreTabGroupExtentsAllocated() Then
                Return
            End If

            Dim extentInfos As New TabGroupExtentInfoCollection()

            Me.InitializeTabGroupExtentsHelper(extentInfos, Me.TabGroups, Me.AvailableMdiClientExtent, Me.CommonMdiClientExtent)

            Me.UpdateTabGroupExtentsHelper(extentInfos, invokeResizeEvents)

        End Sub

        Private Sub VerifyTabGroupExtents()
            If Me.AreTabGroupExtentsAllocated() Then
                Return
            End If

            ' Suspend then resume layout - this will initialize the extents.
            Me.SuspendLayout()
            Try
                Me.InitializeTabGroupExtents(False)
            Finally
                ' False means this call does not position controls itself. When nested, an outer
                ' ResumeLayout(True) does that.
                Me.ResumeLayout(False)
            End Try
        End Sub

        Private Function AreTabGroupExtentsAllocated() As Boolean
            Return Me.AreTabGroupExtentsAllocatedHelper(Me.TabGroups, Me.AvailableMdiClientExtent)
        End Function

        ''' <summary>
        ''' Each level must sum exactly to its available extent, and each nested level to its
        ''' parent's sizable extent. Example: 300 + 500 in 800 passes, while 300 + 499 fails. An
        ''' empty level passes only when the available extent is 0.
        ''' </summary>
        Private Function AreTabGroupExtentsAllocatedHelper(ByVal groups As MdiTabGroupsCollection, ByVal availableExtent As Integer) As Boolean
            Dim totalExtent As Integer = 0

            For Each tabGroup As MdiTabGroup In groups
                totalExtent += tabGroup.Extent
            Next tabGroup

            If availableExtent <> totalExtent Then
                Return False
            End If

            For Each tabGroup As MdiTabGroup In groups
                If tabGroup.HasTabGroups AndAlso (Not Me.AreTabGroupExtentsAllocatedHelper(tabGroup.TabGroups, Me.CalculateSizableExtent(tabGroup))) Then
                    Return False
                End If
            Next tabGroup

            Return True
        End Function

        ''' <summary>
        ''' Counts leaf groups along targetOrientation. Groups laid out in that direction add up,
        ''' and groups laid out across it take the largest. Example: a leaf plus a group holding two
        ''' leaves stacked the other way gives 1 + 1 = 2. Nothing means the root level, and an empty
        ''' level gives 0.
        ''' </summary>
        Private Function CalculateTabGroupRowsColsHelper(ByVal tabGroup As MdiTabGroup, ByVal targetOrientation As Orientation) As Integer
            If tabGroup IsNot Nothing AndAlso Not tabGroup.HasTabGroups Then
                Return 1
            End If

            Dim groups As MdiTabGroupsCollection = If(tabGroup Is Nothing, Me.TabGroups, tabGroup.TabGroups)
            Dim childTabGroupsPerRowCol As Integer = 0

            For Each group As MdiTabGroup In groups
                If group.ParentOrientation = targetOrientation Then
                    childTabGroupsPerRowCol += Me.CalculateTabGroupRowsColsHelper(group, targetOrientation)
                Else
                    childTabGroupsPerRowCol = Math.Max(childTabGroupsPerRowCol, Me.CalculateTabGroupRowsColsHelper(group, targetOrientation))
                End If
            Next group

            Return childTabGroupsPerRowCol
        End Function

        Private Sub RefreshMaximizedTabGroupExtents()
            If Me.MaximizedTabGroup IsNot Nothing Then
                If Me.IsInitializing Then
                    Return
                End If

                Me.SuspendLayout()
                Try
                    ' reset the extent of the groups to force the extents to be
                    ' allocated again.
                    For Each tabGroup As MdiTabGroup In Me.TabGroups.GetNestedTabGroups(False)
                        ' No group keeps a stale extent. Together with force below, every level is
                        ' reallocated.
                        tabGroup.InitializeExtent(-1)
                    Next tabGroup

                    Me.DirtyTabGroups(TabbedMdiPropertyIds.Extent)

                    Me.InitializeTabGroupExtents(False, True)
                Finally
                    Me.ResumeLayout(True)
                End Try
            End If
        End Sub

#End Region 'TabGroup/TabGroupCollection manipulation methods

#Region "MdiTab manipulation methods and properties"

        ''' <summary>
        ''' Returns Nothing, not an empty array, when there are no forms or none of them is a Form.
        ''' Other items are skipped. Two passes size the array exactly, so forms must not change
        ''' between them.
        ''' </summary>
        Private Function CreateMdiTabs(ByVal forms As ICollection) As MdiTab()
            If (forms Is Nothing) OrElse (forms.Count = 0) Then
                Return Nothing
            End If

            Dim count As Integer = 0
            For Each mdiForm As Object In forms
                If TypeOf mdiForm Is Form Then
                    count += 1
                End If
            Next mdiForm

            If count = 0 Then
                Return Nothing
            End If

            Dim tabs As MdiTab() = New MdiTab(count - 1) {}
            Dim index As Integer = 0
            For Each mdiForm As Object In forms
                If TypeOf mdiForm Is Form Then
                    tabs(index) = Me.CreateMdiTab(TryCast(mdiForm, Form))
                    index += 1
                End If
            Next mdiForm

            Return tabs
        End Function

#End Region 'MdiTab manipulation methods and properties


#Region "TabGroup manipulation methods"

        ''' <summary>
        ''' Falls back from the group's own control to the MDI parent, then the MDI client, and
        ''' finally the default control font.
        ''' </summary>
        Private Function GetBaseFont(ByVal tabGroup As MdiTabGroup) As Font
            ' get font from MdiTabGroupControl instance as they may have different fonts.
            Dim groupControl As MdiTabGroupControl = TryCast(Me.TabGroupControls(tabGroup), MdiTabGroupControl)
            If groupControl IsNot Nothing Then
                Return groupControl.Font
            ElseIf Me.MdiParent IsNot Nothing Then
                Return Me.MdiParent.Font
            ElseIf Me.mdiClient IsNot Nothing Then
                Return Me.mdiClient.Font
            Else
                Return Control.DefaultFont
            End If
        End Function

#End Region 'TabGroup manipulation methods


#Region "MdiTabForm manipulation methods"

        Private Sub InitializeMdiTabForms(ByVal restore As Boolean)
            Try
                Me.SuspendLayout()
                Me.InitializeMdiTabFormsHelper(restore)
            Finally
                Me.ResumeLayout(False)
            End Try
        End Sub

        Private Sub InitializeMdiTabFormsHelper(ByVal restore As Boolean)
            If restore Then
                ' restore the settings of the forms that were modified. 
                Me.SetRedraw(False)
                For Each tabGroup As MdiTabGroup In Me.TabGroups.GetNestedTabGroups(True)
                    For Each tab As MdiTab In tabGroup.Tabs
                        If tab.IsCustomTab Then
                            tab.CustomMdiTab.IsMdiTab = False
                        End If

                        tab.RestoreTabFormSettings()
                    Next tab
                Next tabGroup

                ' Hidden tabs belong to no group, so they are handled separately.
                For Each tab As MdiTab In Me.HiddenTabs
                    If tab.IsCustomTab Then
                        tab.CustomMdiTab.IsMdiTab = False
                    End If

                    tab.RestoreTabFormSettings()
                Next tab
                Me.SetRedraw(True)

            Else
                For Each tabGroup As MdiTabGroup In Me.TabGroups.GetNestedTabGroups(True)
                    For Each tab As MdiTab In tabGroup.Tabs
                        Me.InitializeTabFormSettings(tab)
                    Next tab
                Next tabGroup

                For Each tab As MdiTab In Me.HiddenTabs
                    Me.InitializeTabFormSettings(tab)
                Next tab
            End If
        End Sub

#End Region 'MdiTabForm manipulation methods


#Region "Methods"

#Region "SkinningHelpers"

        Private Sub SynchronizeSplitterProperties()
            ' Skipped while initializing or disabled.
            If Me.IsInitializing OrElse Not Me.Enabled Then
                Return
            End If

            For Each tabGroup As MdiTabGroup In Me.TabGroups.GetNestedTabGroups(False)
                Dim splitter As SplitterBarControl = TryCast(Me.SplitterControls(tabGroup), SplitterBarControl)
                If splitter IsNot Nothing Then
                    splitter.BorderStyle = Me.SplitterBorderStyleResolved
                    splitter.Orientation = tabGroup.ParentOrientation
                    splitter.ResolveAppearanceCallback = Me.SplitterAppearanceCallback
                    ' Splitters cannot be dragged while a group is maximized.
                    splitter.Enabled = Me.MaximizedTabGroup Is Nothing
                End If
            Next tabGroup
        End Sub

#End Region 'Skinning Helpers

#Region "MdiTab manipulation methods and properties"

        Private Function TabGroupFromPosition(ByVal tabGroup As MdiTabGroup, ByVal position As MdiTabGroupPosition) As MdiTabGroup
            Dim newGroup As MdiTabGroup = Nothing
            ' Bail instead of trying to reposition some group if there are no tab groups.
            '
            If Not Me.HasTabGroups Then
                Return Nothing
            End If

            Select Case position

                Case MdiTabGroupPosition.First
                    newGroup = tabGroup.ParentCollection(0)
                    Exit Select

                Case MdiTabGroupPosition.Last
                    newGroup = tabGroup.ParentCollection(tabGroup.ParentCollection.Count - 1)
                    Exit Select

                Case MdiTabGroupPosition.Next, MdiTabGroupPosition.Previous
                    Dim oldTabGroupIndex As Integer = 0
                    Dim newTabGroupIndex As Integer
                    If tabGroup IsNot Nothing Then
                        oldTabGroupIndex = tabGroup.Index
                    End If

                    If position = MdiTabGroupPosition.Next Then
                        newTabGroupIndex = oldTabGroupIndex + 1
                    Else
                        newTabGroupIndex = oldTabGroupIndex - 1
                    End If

                    ' Next and Previous clamp at the ends, so the first group's Previous and the
                    ' last group's Next return the group itself. AddSplitterIntersection relies on
                    ' that.
                    If newTabGroupIndex < 0 Then
                        newTabGroupIndex = 0
                    ElseIf newTabGroupIndex > tabGroup.ParentCollection.Count - 1 Then
                        newTabGroupIndex = tabGroup.ParentCollection.Count - 1
                    End If

                    newGroup = tabGroup.ParentCollection(newTabGroupIndex)
                    Exit Select

            End Select

            Return newGroup
        End Function

        Private Function GetTabFromForm(ByVal form As Form, ByVal verifyFormIsInitialized As Boolean, ByVal verifyTabGroup As Boolean, ByVal createIfNull As Boolean) As MdiTab
            Dim tab As MdiTab = Me.GetTabFromForm(form)

            If tab IsNot Nothing Then
                If verifyFormIsInitialized AndAlso Not tab.IsFormInitialized Then
                    Me.InitializeTabFormSettings(tab)
                End If

                ' Don't verify the tab group while the InitializeTab event is in progress.
                Dim isInitializingTab As Boolean = Me.EventManager.InProgress(TabbedMdiEventIds.InitializeTab)

                If verifyTabGroup AndAlso Not isInitializingTab Then
                    ' A visible form without a group gets one, and a hidden form loses its group.
                    If tab.IsFormVisible AndAlso tab.TabGroup Is Nothing Then
                        Me.AddTabToTabGroup(tab)
                    ElseIf Not tab.IsFormVisible AndAlso tab.TabGroup IsNot Nothing Then
                        Me.RemoveTabFromTabGroup(tab)
                    End If
                End If
            ElseIf createIfNull AndAlso (Me.MdiParent IsNot Nothing) AndAlso Not Me.IsRestoringTabs AndAlso Not Me.restoringTabGroup AndAlso form IsNot Nothing AndAlso form.IsMdiChild AndAlso form.MdiParent Is Me.MdiParent AndAlso Not form.IsDisposed AndAlso Not form.Disposing AndAlso Not Me.IsDisposing Then

                Me.CreateTabsForForms(New Form() {form})
                tab = Me.GetTabFromForm(form)
            End If

            Return tab
        End Function

        ''' <summary>
        ''' Searches grouped tabs, then hidden tabs. Returns Nothing when the form has no tab.
        ''' </summary>
        Private Function GetTabFromForm(ByVal form As Form) As MdiTab
            ' Search through the hidden tabs as well.
            '
            For Each tabGroup As MdiTabGroup In Me.TabGroups.GetNestedTabGroups(True)
                For Each tab As MdiTab In tabGroup.Tabs
                    If tab.Form Is form Then
                        Return tab
                    End If
                Next tab
            Next tabGroup

            For Each tab As MdiTab In Me.HiddenTabs
                If tab.Form Is form Then
                    Return tab
                End If
            Next tab
            Return Nothing
        End Function

        Private Sub CacheLastActiveTabGroup()
            Dim tab As MdiTab = Me.ActiveTab

            ' cache the last group that contained a tab
            If tab IsNot Nothing AndAlso tab.TabGroup IsNot Nothing AndAlso tab.TabGroup IsNot Me.lastActiveTabGroup Then
                Me.lastActiveTabGroup = tab.TabGroup
            ElseIf tab Is Nothing AndAlso Me.lastActiveTabGroup IsNot Nothing Then
                ' With no active tab, the cached group is kept unless it has left the manager.
                If Me.lastActiveTabGroup.Manager Is Nothing OrElse Me.lastActiveTabGroup.Index < 0 Then
                    Me.lastActiveTabGroup = Nothing
                End If
            End If
        End Sub

#End Region 'MdiTab manipulation methods and properties

#Region "Layout Methods"

        ''' <summary>
        ''' Calls nest, and each one needs a matching ResumeLayout.
        ''' </summary>
        Private Function SuspendLayout() As Integer
            Me.suspendLayoutRequests += 1
            Return Me.suspendLayoutRequests
        End Function


        Private Function ResumeLayout(ByVal positionControls As Boolean) As Integer
            ' return if called without a matching SuspendLayout call
            '
            If suspendLayoutRequests = 0 Then
                Return 0
            End If

            Me.suspendLayoutRequests -= 1

            ' Positioning happens only when the outermost resume asks for it. An inner
            ' ResumeLayout(True) inside an outer ResumeLayout(False) positions nothing.
            If Me.suspendLayoutRequests = 0 AndAlso positionControls Then
                Me.PositionAndSizeTabGroups()
            End If

            Return suspendLayoutRequests
        End Function


#End Region 'Layout Methods


        Private Function GetTabGroupFromSplitter(ByVal splitter As SplitterBarControl) As MdiTabGroup
            If splitter IsNot Nothing Then
                For Each tabGroup As MdiTabGroup In Me.TabGroups.GetNestedTabGroups(False)
                    If Me.SplitterControls(tabGroup) Is splitter Then
                        Return tabGroup
                    End If
                Next tabGroup
            End If

            Return Nothing
        End Function

        Private Sub CachedMdiClientSize()
            Me.lastMdiClientSize = Me.MdiClientSize
        End Sub

        ''' <summary>
        ''' Everything is reset under one layout suspension, so groups are positioned once at the
        ''' end.
        ''' </summary>
        Private Sub ResetComponent(ByVal deserializing As Boolean)
            Me.SuspendLayout()
            Try
                Me.ResetAllowHorizontalTabGroups()
                Me.ResetAllowVerticalTabGroups()
                Me.ResetAppearance()
                Me.ResetAppearances()
                Me.ResetCursor()

                ' Deserializing keeps the current image list.
                If Not deserializing Then
                    Me.ResetImageList()
                End If

                Me.ResetImageSize()
                Me.ResetImageTransparentColor()
                Me.ResetMaxTabGroups()
                Me.ResetOrientation()
                Me.ResetShowToolTips()
                Me.ResetSplitterAppearance()
                Me.ResetSplitterBorderStyle()
                Me.ResetSplitterWidth()
                Me.ResetTabGroups()
                Me.ResetTabGroupSettings()
                Me.ResetTabSettings()
                Me.ResetUseMnemonics()

                Me.ResetBorderColor()
                Me.BorderStyle = MdiClientBorderStyle.Solid
                Me.ResetAllowNestedTabGroups()
                Me.ResetMaximizedTabGroupDisplayStyle()
                Me.ResetIsActiveTabGroupMaximized()
                Me.ResetAllowMaximize()
                Me.AlphaBlendMode = Infragistics.Win.AlphaBlendMode.Optimized
                Me.FlatMode = False
                Me.SupportThemes = True
                Me.Enabled = True
            Finally
                Me.ResumeLayout(True)
            End Try
        End Sub

        ''' <summary>
        ''' Follows the focus chain down from control and toggles focus on the control that holds
        ''' it. Only the first child containing focus is followed.
        ''' </summary>
        Private Sub ReactivateFocusedControl(ByVal control As Control)
            If control Is Nothing OrElse Not control.ContainsFocus Then
                Return
            End If

            If control.Focused Then
                Using focusHelper As New FocusHelper()
                    focusHelper.ToggleFocus(control)
                End Using
            End If

            For Each childControl As Control In control.Controls
                If childControl.Focused OrElse childControl.ContainsFocus Then
                    Me.ReactivateFocusedControl(childControl)
                    Exit For
                End If
            Next childControl
        End Sub

        Private Sub SetRedraw(ByVal redrawOn As Boolean)
            ' After a SecurityException this stays a no-op for the rest of the component's life.
            If Me.mdiClient Is Nothing OrElse Not Me.hasUnmanagedCodeRights Then
                Return
            End If

            Dim permission As New SecurityPermission(SecurityPermissionFlag.UnmanagedCode)
            Try
                ' The assert lets the native call run when callers further up the stack lack
                ' unmanaged-code permission.
                permission.Assert()

                ' Pass in whether or not to add the redraw to the events queue
                '
                NativeWindowMethods.SetRedraw(Me.mdiClient, redrawOn, redrawOn)

                ' re-activate any focused control now (6289)
                If redrawOn AndAlso Me.mdiClient IsNot Nothing Then
                    Me.ReactivateFocusedControl(Me.mdiClient)
                End If

            Catch ex As System.Security.SecurityException
                ' If a security exception occurred, don't bother trying this w/o security rights
                Me.hasUnmanagedCodeRights = False

            End Try
        End Sub


        Private Sub UpdateBorderStyle()
            ' if we aren't subclassing the mdi client, there's no way to verify the border style.
            If Not Me.IsMdiClientSubclassed Then
                Return
            End If
            Me.mdiClientSubclasser.VerifyBorderStyle()
        End Sub

        Private Sub DisableMdiClientRedraw()
            ' Check for the disposing flag before trying to use the window handle.
            '
            If Me.mdiClient IsNot Nothing AndAlso Me.mdiClient.IsHandleCreated AndAlso Not Me.mdiClient.IsDisposed AndAlso Not Me.mdiClient.Disposing Then
                ' Unlike SetRedraw, this asserts no permission and does not re-activate focus.
                NativeWindowMethods.SetRedraw(Me.mdiClient, False, False)
            End If
        End Sub

        ''' <summary>
        ''' Only one delayed redraw is pending at a time.
        ''' </summary>
        Private Sub DelayedRedraw()
            If Me.WaitingForDelayedRedraw Then
                Exit Sub
            End If

            ' If the handle isn't created yet, we can't call BeginInvoke, so wait
            ' for the application to become idle instead.
            '
            If Me.MdiParent Is Nothing OrElse Not Me.MdiParent.IsHandleCreated Then
                ' hookedIdle records that the Idle handler was attached.
                Me.hookedIdle = True
                AddHandler Application.Idle, AddressOf OnApplicationIdle
            Else
                Me._delayedRedraw = Me.MdiParent.BeginInvoke(New MethodInvoker(AddressOf Me.DelayedMdiClientRedraw))

            End If
        End Sub

        Private Sub RefreshSplitterIntersections()
            Dim splitterBorderStyle As UIElementBorderStyle = Me.SplitterBorderStyleResolved
            ' Only the left border width is used, taken as the width on every side.
            Dim splitterBorderWidth As Integer = DrawUtility.CalculateBorderWidths(splitterBorderStyle, Border3DSide.All, Nothing).Left
            ' Intersections exist only between splitters of nested groups, and only when a border
            ' is drawn.
            Dim hasIntersection As Boolean = ((Me.HasNestedTabGroups) AndAlso splitterBorderWidth > 0)
            Dim adjustSplitterRect As Integer = 0

            Select Case splitterBorderStyle
                ' For these styles the rectangle narrows by the border width across the splitter.
                ' In every case it lengthens by the border width at both ends so it reaches
                ' crossing splitters. Example: border 1 turns a vertical 4 x 200 splitter into 2 x
                ' 202.
                Case UIElementBorderStyle.Dotted, UIElementBorderStyle.Dashed, UIElementBorderStyle.Solid
                    adjustSplitterRect = -splitterBorderWidth
                    Exit Select
                Case Else
                    adjustSplitterRect = 0
                    Exit Select
            End Select

            For Each tabGroup As MdiTabGroup In Me.TabGroups.GetNestedTabGroups(False)
                Dim splitter As SplitterBarControl = TryCast(Me.SplitterControls(tabGroup), SplitterBarControl)
                If splitter IsNot Nothing Then
                    splitter.RemoveIntersections()
                    If hasIntersection Then
                        Dim splitterRect As Rectangle = Me.TabGroupManager.GetSplitterControlRectangle(tabGroup)

                        If splitter.Orientation = Orientation.Vertical Then
                            splitterRect.Inflate(adjustSplitterRect, splitterBorderWidth)
                        Else
                            splitterRect.Inflate(splitterBorderWidth, adjustSplitterRect)
                        End If

                        ' check the groups in all parent levels that have a
                        ' different orientation
                        Dim parent As MdiTabGroup = tabGroup.Parent
                        Dim beforeGroup As MdiTabGroup = Nothing
                        Dim afterGroup As MdiTabGroup = Nothing
                        ' Walks up the ancestors until one intersection has been looked for on
                        ' each side. Only ancestors laid out across this splitter can be crossed
                        ' by it.
                        While parent IsNot Nothing AndAlso (beforeGroup Is Nothing OrElse afterGroup Is Nothing)

                            ' at each level, if a group has a different orientation then check to see if the
                            ' splitter rect intersects the splitter associated with that item
                            '
                            If parent.ParentOrientation <> splitter.Orientation Then
                                If beforeGroup Is Nothing Then
                                    beforeGroup = Me.AddSplitterIntersection(parent, RelativePosition.Before, splitterRect)
                                End If
                                If afterGroup Is Nothing Then
                                    afterGroup = Me.AddSplitterIntersection(parent, RelativePosition.After, splitterRect)
                                End If
                            End If
                            parent = parent.Parent

                        End While
                    End If
                End If
            Next tabGroup
        End Sub

        ''' <summary>
        ''' Returns the group whose splitter was checked even when the two do not cross, so the
        ''' caller stops searching higher levels on that side. Nothing means no splitter exists on
        ''' that side.
        ''' </summary>
        Private Function AddSplitterIntersection(ByVal tabGroup As MdiTabGroup, ByVal position As RelativePosition, ByVal splitterRect As Rectangle) As MdiTabGroup
            Dim splitterGroup As MdiTabGroup
            If position = RelativePosition.Before Then
                ' A splitter follows its group, so the splitter before tabGroup belongs to the
                ' previous group.
                splitterGroup = Me.TabGroupFromPosition(tabGroup, MdiTabGroupPosition.Previous)

                ' if there is no 
                ' group before then no intersection is possible
                '
                If splitterGroup Is tabGroup Then
                    Return Nothing
                End If
            Else
                ' if the tab group doesn't support a splitter
                ' then it won't have one after it
                '
                If Not Me.TabGroupManager.NeedsSplitter(tabGroup) Then
                    Return Nothing
                End If
                splitterGroup = tabGroup
            End If

            Dim controlRect As Rectangle = Me.TabGroupManager.GetSplitterControlRectangle(splitterGroup)
            ' compare the rectangles to see if they intersect. If
            ' so, add the intersection
            '
            If (Not controlRect.IsEmpty) AndAlso splitterRect.IntersectsWith(controlRect) Then
                Dim splitter As SplitterBarControl = TryCast(Me.SplitterControls(splitterGroup), SplitterBarControl)
                splitter.AddIntersection(splitterRect)
            End If

            Return splitterGroup
        End Function

        Private Overloads Sub InvalidateControls(ByVal dirtyElements As Boolean, ByVal invalidate As Boolean, ByVal invalidateSplitters As Boolean, ByVal invalidateTabGroups As Boolean)
            If invalidateTabGroups Then
                For Each groupControl As MdiTabGroupControl In Me.TabGroupControls.Values
                    Dim element As UIElement = DirectCast(groupControl, IUltraControlElement).MainUIElement

                    If element IsNot Nothing Then

                        If dirtyElements Then
                            ' Elements that are being drawn or have no handle are only dirtied,
                            ' not invalidated.
                            element.DirtyChildElements(invalidate AndAlso element.Control.IsHandleCreated AndAlso Not element.IsDrawing)
                        ElseIf invalidate AndAlso element.Control.IsHandleCreated Then
                            element.Invalidate(False)
                        End If
                    End If
                Next groupControl
            End If

            If invalidateSplitters Then
                For Each splitter As SplitterBarControl In Me.SplitterControls.Values
                    Dim element As UIElement = DirectCast(splitter, IUltraControlElement).MainUIElement

                    If element IsNot Nothing Then
                        If dirtyElements Then
                            element.DirtyChildElements(invalidate AndAlso element.Control.IsHandleCreated AndAlso Not element.IsDrawing)
                        ElseIf invalidate AndAlso element.Control.IsHandleCreated Then
                            element.Invalidate(False)
                        End If
                    End If
                Next splitter
            End If
        End Sub

#End Region 'Methods

#End Region 'MDI Only Members

    End Class  'UltraTabbedMdiManager

End Namespace
