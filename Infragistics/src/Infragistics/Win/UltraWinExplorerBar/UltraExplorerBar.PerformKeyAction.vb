' Turns one keyboard action code into changes to the explorer bar's active group or item, checked
' state, group expansion, scroll position, edit mode or raised click events. PerformKeyAction
' first asks KeyActionMappings whether the action is allowed in CurrentState, then runs exactly
' one Select Case branch, and most branches start by calling ExitEditMode. Navigation works by
' index arithmetic on ordered lists the control exposes: ActivateableGroups,
' ActivateableGroupsAndItems (groups and items mixed in one sequence), and each group's
' ActivateableItems. Scrolling branches either move ScrollPosition by one page, call Update and
' then read the laid-out UI elements to choose what to activate, or hand the scroll to the group's
' DoVerticalScroll_Listbar.
#Region "Imports"

Imports Infragistics.Shared
Imports Infragistics.Win.Design
Imports System
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Windows.Forms
Imports System.Collections
Imports System.Diagnostics
Imports System.Security.Permissions

#End Region ' Imports

Namespace Infragistics.Win.UltraWinExplorerBar

    Partial Public Class UltraExplorerBar
        Inherits UltraControlBase

#Region "Public methods"

#Region "PerformKeyAction"

        ''' <summary>
        ''' Performs the specified action as though it were carried out by the user in the user interface.
        ''' </summary>
        ''' <param name="actionCode">The action to be performed.</param>
        ''' <param name="shift">True to simulate that the shift key is depressed; otherwise, false.</param>
        ''' <param name="control">True to simulate that the control key is depressed; otherwise, false.</param>
        ''' <returns>Returns true if the action was successfully performed.</returns>
        ''' <remarks>
        ''' <p class="note"><b>Note:</b> Some actions may not be performed depending on the states of various properties that can be used to disallow particular user interface capabilities. For example, if Appearance.AllowEdit is False, attempting to perform the Rename action will have no effect.</p>
        ''' <seealso cref="Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarAction"/> 
        ''' </remarks>
        Public Overridable Function PerformKeyAction(ByVal actionCode As UltraExplorerBarAction, ByVal shift As Boolean, ByVal control As Boolean) As Boolean

            ' the shift and control parameters are being passed in to support cases where an action may
            ' be carried out differently depending upon whether shift and/or control was depressed; however
            ' no action behaves this way yet, so for the time being these parameters are being ignored

            ' verify that the action specified is allowed in the current state

            If False = Me.KeyActionMappings.IsActionAllowed(actionCode, Me.CurrentState) Then
                ' This is the only False result in the method. A disallowed action returns before
                ' any branch runs, so edit mode, activation and scrolling are left as they were.
                Return False
            End If

            ' Every branch, including one that finds nothing to do or leaves early through Exit
            ' Select, ends at the final Return True. The result therefore shows only that the
            ' action passed the allowed-action check, not that anything moved.
            Select Case actionCode

                Case UltraExplorerBarAction.ActivateAndCheckFirstCurrentlyVisibleGroupOrItem
                    ' Most branches below end any in-place edit first, before the active group or
                    ' item changes. The edit branches further down are the exception.
                    Me.ExitEditMode()
                    ' The branch hands all the work to the helper of the same name. The
                    ' page-up-then-activate branch near the end reuses this helper after
                    ' scrolling.
                    Me.ActivateAndCheckFirstCurrentlyVisibleGroupOrItem()

                Case UltraExplorerBarAction.ActivateAndCheckFirstItemInNextGroup
                    Me.ExitEditMode()
                    ' NextVisibleGroup is measured from the current position. This branch acts
                    ' only when that group exists and has at least one activateable item.
                    Dim nextVisibleGroup As UltraExplorerBarGroup = Me.NextVisibleGroup
                    If Nothing IsNot nextVisibleGroup AndAlso nextVisibleGroup.ActivateableItems.Count > 0 Then
                        ' The move happens only when an item is already active. When only a group
                        ' is active, this branch changes nothing except ending edit mode.
                        If Nothing IsNot Me.ActiveItem Then
                            ' Index 0 of ActivateableItems is the group's first item that can take
                            ' activation, not necessarily its first item in Items.
                            Me.ActiveItem = nextVisibleGroup.ActivateableItems(0)
                            ' Only Default-style and StateButton-style items become checked as
                            ' they take activation. A Button-style item is activated but its
                            ' Checked value is not touched.
                            If Me.ActiveItem.Settings.Style = ItemStyle.Default OrElse Me.ActiveItem.Settings.Style = ItemStyle.StateButton Then
                                Me.ActiveItem.Checked = True
                            End If
                            ' The target group is expanded after its item has been activated, so
                            ' the newly active item sits in an open group.
                            If Nothing IsNot nextVisibleGroup AndAlso nextVisibleGroup.Expanded = False Then
                                nextVisibleGroup.Expanded = True
                            End If
                            If Nothing IsNot nextVisibleGroup AndAlso nextVisibleGroup.Expanded = False Then
                                nextVisibleGroup.Expanded = True
                            End If
                            ' Only when the new item is Button style is the visible-groups manager
                            ' marked dirty here. The same-group variant below marks it dirty
                            ' whatever the item style.
                            If Me.ActiveItem.Settings.Style = ItemStyle.Button Then
                                Me.VisibleGroupsManager.VisibleGroupsDirty = True
                            End If
                            ' This call scrolls the newly active item into view. The flag passed
                            ' here is True, while the last-item and next-item moves below pass
                            ' False.
                            Me.ActiveItem.EnsureItemInView(True)
                        End If
                    End If

                Case UltraExplorerBarAction.ActivateAndCheckFirstItemInSameGroup
                    Me.ExitEditMode()
                    ' The target group comes from one of two sources. An active group qualifies if
                    ' it holds at least one enabled item. Otherwise, when there is no active
                    ' group, the active item's group qualifies if it has activateable items.
                    Dim targetGroup As UltraExplorerBarGroup = Nothing
                    ' Because the second source is reached through ElseIf, an active group with no
                    ' enabled items leaves targetGroup as Nothing. For example, an active group
                    ' whose three items are all disabled ends the branch with no change, even if
                    ' an item is also active.
                    If Nothing IsNot Me.ActiveGroup Then
                        Dim itemsColl As UltraExplorerBarItemsCollection = Me.ActiveGroup.Items
                        If Nothing IsNot itemsColl AndAlso itemsColl.Count > 0 Then
                            ' we can activate the active group if there is at least
                            ' one enabled item in it
                            Dim foundEnabled As Boolean = False

                            ' The loop variable is named grp but runs over the group's items. The
                            ' loop stops at the first item whose resolved settings are enabled.
                            For Each grp As UltraExplorerBarItem In itemsColl
                                If grp.SettingsResolved.Enabled Then
                                    foundEnabled = True
                                    Exit For
                                End If
                            Next

                            If (foundEnabled) Then
                                targetGroup = Me.ActiveGroup
                            End If
                        End If
                    ElseIf Nothing IsNot Me.ActiveItem AndAlso Nothing IsNot Me.ActiveItem.Group Then
                        If Me.ActiveItem.Group.ActivateableItems.Count > 0 Then
                            targetGroup = Me.ActiveItem.Group
                        End If
                    End If

                    If Nothing IsNot targetGroup Then
                        ' The first activateable item of the chosen group becomes active. The
                        ' result is then read back through the ActiveItem property, not from the
                        ' group, before it is checked and scrolled into view.
                        Me.ActiveItem = targetGroup.ActivateableItems(0)
                        If Nothing IsNot Me.ActiveItem Then
                            If Me.ActiveItem.Settings.Style = ItemStyle.Default OrElse Me.ActiveItem.Settings.Style = ItemStyle.StateButton Then
                                Me.ActiveItem.Checked = True
                            End If
                            ' In this branch the visible-groups manager is marked dirty whatever
                            ' the new item's style.
                            Me.VisibleGroupsManager.VisibleGroupsDirty = True
                            Me.ActiveItem.EnsureItemInView(True)
                        End If
                    End If


                Case UltraExplorerBarAction.ActivateAndCheckFirstGroup
                    Me.ExitEditMode()
                    If Me.ActivateableGroups.Count > 0 Then
                        ' Under every check style except ExclusiveWithinGroup, the control's
                        ' currently checked item is unchecked before a group takes activation.
                        ' Under ExclusiveWithinGroup the checked item is left as it is.
                        If Not Me.StateButtonCheckStyleResolved = Infragistics.Win.UltraWinExplorerBar.StateButtonCheckStyle.ExclusiveWithinGroup Then
                            If Not Me.CheckedItem Is Nothing Then
                                Me.CheckedItem.Checked = False
                            End If
                        End If
                        ' The first activateable group becomes active. The Count guard above means
                        ' this runs only when at least one activateable group exists.
                        Me.ActiveGroup = Me.FirstActivateableGroup
                        ' This scrolls the newly active group's header into view.
                        Me.ActiveGroup.InternalEnsureGroupHeaderInView(True)
                    End If

                Case UltraExplorerBarAction.ActivateAndCheckLastCurrentlyVisibleGroupOrItem
                    Me.ExitEditMode()
                    ' This mirrors the first-visible case, delegating to the helper that activates
                    ' and checks the last group or item currently on screen.
                    Me.ActivateAndCheckLastCurrentlyVisibleGroupOrItem()

                Case UltraExplorerBarAction.ActivateAndCheckLastGroup
                    Me.ExitEditMode()
                    If Me.ActivateableGroups.Count > 0 Then
                        ' Checked-item clearing follows the same rule as in the first-group case.
                        If Not Me.StateButtonCheckStyleResolved = Infragistics.Win.UltraWinExplorerBar.StateButtonCheckStyle.ExclusiveWithinGroup Then
                            If Not Me.CheckedItem Is Nothing Then
                                Me.CheckedItem.Checked = False
                            End If
                        End If
                        ' LastActivateableGroup is the counterpart of FirstActivateableGroup, and
                        ' both are guarded by the same Count test.
                        Me.ActiveGroup = Me.LastActivateableGroup
                        Me.ActiveGroup.InternalEnsureGroupHeaderInView(True)
                    End If

                Case UltraExplorerBarAction.ActivateAndCheckLastItemInPreviousGroup
                    Me.ExitEditMode()
                    Dim previousVisGroup As UltraExplorerBarGroup = Me.PreviousVisibleGroup
                    ' The previous visible group is expanded before its item list is read, even
                    ' when it turns out to have no activateable items. This ordering differs from
                    ' the next-group case, which expands only after choosing an item.
                    If Nothing IsNot previousVisGroup AndAlso previousVisGroup.Expanded = False Then
                        previousVisGroup.Expanded = True
                    End If
                    If Nothing IsNot previousVisGroup AndAlso previousVisGroup.ActivateableItems.Count > 0 Then
                        ' Count - 1 selects the last activateable item. For example, a group with
                        ' 4 activateable items yields index 3.
                        Me.ActiveItem = previousVisGroup.ActivateableItems(previousVisGroup.ActivateableItems.Count - 1)
                        If Me.ActiveItem.Settings.Style = ItemStyle.Default OrElse Me.ActiveItem.Settings.Style = ItemStyle.StateButton Then
                            Me.ActiveItem.Checked = True
                        End If
                        ' As in the next-group case, only a Button-style item marks the
                        ' visible-groups manager dirty here.
                        If Me.ActiveItem.Settings.Style = ItemStyle.Button Then
                            Me.VisibleGroupsManager.VisibleGroupsDirty = True
                        End If
                        Me.ActiveItem.EnsureItemInView(False)
                    End If

                Case UltraExplorerBarAction.ActivateAndCheckLastItemInSameGroup
                    Me.ExitEditMode()
                    ' Target-group selection repeats the ActivateAndCheckFirstItemInSameGroup
                    ' rules: an active group with an enabled item first, otherwise the active
                    ' item's group.
                    Dim targetGroup As UltraExplorerBarGroup = Nothing
                    If Nothing IsNot Me.ActiveGroup Then
                        Dim itemsColl As UltraExplorerBarItemsCollection = Me.ActiveGroup.Items

                        If Nothing IsNot itemsColl AndAlso itemsColl.Count > 0 Then
                            ' we can activate the active group if there is at least
                            ' one enabled item in it
                            Dim foundEnabled As Boolean = False

                            For Each grp As UltraExplorerBarItem In itemsColl
                                If grp.SettingsResolved.Enabled Then
                                    foundEnabled = True
                                    Exit For
                                End If
                            Next

                            If (foundEnabled) Then
                                targetGroup = Me.ActiveGroup
                            End If
                        End If
                    ElseIf Nothing IsNot Me.ActiveItem AndAlso Nothing IsNot Me.ActiveItem.Group Then
                        If Me.ActiveItem.Group.ActivateableItems.Count > 0 Then
                            targetGroup = Me.ActiveItem.Group
                        End If
                    End If

                    If Nothing IsNot targetGroup Then
                        ' The target is expanded before its last activateable item is chosen and
                        ' shown.
                        If targetGroup.Expanded = False Then
                            targetGroup.Expanded = True
                        End If
                        ' For a group with 5 activateable items this picks ActivateableItems(4).
                        Me.ActiveItem = targetGroup.ActivateableItems(targetGroup.ActivateableItems.Count - 1)
                        If Nothing IsNot Me.ActiveItem Then
                            If Me.ActiveItem.Settings.Style = ItemStyle.Default OrElse Me.ActiveItem.Settings.Style = ItemStyle.StateButton Then
                                Me.ActiveItem.Checked = True
                            End If
                            Me.VisibleGroupsManager.VisibleGroupsDirty = True
                            Me.ActiveItem.EnsureItemInView(False)
                        End If
                    End If

                Case UltraExplorerBarAction.ActivateAndCheckNextGroupOrItem
                    Me.ExitEditMode()
                    ' With neither a group nor an item active there is no position to step from.
                    ' The branch exits, and the method still returns True.
                    If Nothing Is Me.ActiveGroup AndAlso Nothing Is Me.ActiveItem Then
                        ' nothing is active so just exit
                        Exit Select

                    ElseIf Me.IsActiveItemInCollapsedGroup Then

                        ' This test compares Index with the count of all items in Items, not with
                        ' the activateable ones. For example, in a collapsed group of 5 items, an
                        ' active item with Index 4 counts as last, and activation moves on to the
                        ' next group.
                        If Me.ActiveItem.Index = Me.ActiveItem.Group.Items.Count - 1 Then
                            ' active item is last in collapsed group so try activate next group
                            Dim groupIndex As Integer = -1
                            ' This is a linear search for the item's group among
                            ' ActivateableGroups. If the group is not in that list, groupIndex
                            ' stays -1 and the branch exits with no change.
                            For i As Integer = 0 To Me.ActivateableGroups.Count - 1
                                If Me.ActivateableGroups(i) Is Me.ActiveItem.Group Then
                                    groupIndex = i
                                    Exit For
                                End If
                            Next
                            ' When the group has a successor, that successor becomes the active
                            ' group. This path neither unchecks any item nor scrolls the group
                            ' into view.
                            If groupIndex > -1 Then
                                If groupIndex < Me.ActivateableGroups.Count - 1 Then
                                    ' activate next group in current Style
                                    Me.ActiveGroup = Me.ActivateableGroups(groupIndex + 1)
                                Else
                                    ' When the collapsed group is the last activateable group
                                    ' there is nowhere further to go, so expanding it is the only
                                    ' change.
                                    Me.ActiveItem.Group.Expanded = True
                                End If
                            End If
                            ' The collapsed-group path ends here, so the general stepping below is
                            ' skipped.
                            Exit Select
                        End If

                        ' An active item that is not last in its collapsed group causes the group
                        ' to be expanded. Control then falls through to the general stepping
                        ' below.
                        Me.ActiveItem.Group.Expanded = True

                    End If

                    Dim index As Integer = -1
                    ' A collapsed active group is stepped over at group granularity. The code
                    ' builds a groups-only list from ActivateableGroupsAndItems and moves to the
                    ' group that follows the active one.
                    If Nothing IsNot Me.ActiveGroup AndAlso Not Me.ActiveGroup.ExpandedResolved Then
                        Dim activateableGroupList As New ArrayList()
                        For Each obj As Object In Me.ActivateableGroupsAndItems
                            If TypeOf obj Is UltraExplorerBarGroup Then activateableGroupList.Add(obj)
                        Next
                        ' For example, if the combined list holds G1, I1, G2, G3, the groups-only
                        ' list is G1, G2, G3. With G1 active and collapsed, index 0 leads to G2.
                        ' With G3 active, index 2 equals Count - 1 and nothing changes.
                        index = activateableGroupList.IndexOf(Me.ActiveGroup)
                        If index > -1 AndAlso _
                            index < activateableGroupList.Count - 1 Then

                            If Not Me.StateButtonCheckStyleResolved = Infragistics.Win.UltraWinExplorerBar.StateButtonCheckStyle.ExclusiveWithinGroup Then
                                If Not Me.CheckedItem Is Nothing Then
                                    Me.CheckedItem.Checked = False
                                End If
                            End If
                            Me.ActiveGroup = TryCast(activateableGroupList(index + 1), UltraExplorerBarGroup)
                            Me.ActiveGroup.InternalEnsureGroupHeaderInView(True)
                        End If

                    Else
                        ' For an expanded active group, or when only an item is active, the code
                        ' steps one entry forward in the combined list. That next entry may be
                        ' either a group or an item.
                        index = -1
                        If Nothing IsNot Me.ActiveGroup Then
                            index = Me.ActivateableGroupsAndItems.IndexOf(Me.ActiveGroup)
                        Else
                            ' VSTS 13771: If the item is enabled we can activate it even if the group itself is disabled
                            index = Me.ActivateableGroupsAndItems.IndexOf(Me.ActiveItem)
                        End If
                        ' A position of -1 (not in the list) or the last position has no next
                        ' entry, so activation stays where it is.
                        If index > -1 AndAlso _
                            index < Me.ActivateableGroupsAndItems.Count - 1 Then

                            ' For example, with the list G1, I1, I2, G2 and I2 active at index 2,
                            ' entry 3 is G2. G2 becomes the active group, and the checked item is
                            ' cleared unless the style is ExclusiveWithinGroup.
                            If TypeOf Me.ActivateableGroupsAndItems(index + 1) Is UltraExplorerBarGroup Then

                                If Not Me.StateButtonCheckStyleResolved = Infragistics.Win.UltraWinExplorerBar.StateButtonCheckStyle.ExclusiveWithinGroup Then
                                    If Not Me.CheckedItem Is Nothing Then Me.CheckedItem.Checked = False
                                End If
                                Me.ActiveGroup = TryCast(Me.ActivateableGroupsAndItems(index + 1), UltraExplorerBarGroup)
                                Me.ActiveGroup.InternalEnsureGroupHeaderInView(True)

                            ElseIf TypeOf Me.ActivateableGroupsAndItems(index + 1) Is UltraExplorerBarItem Then

                                ' With G1 active and expanded at index 0 in the same example,
                                ' entry 1 is I1. I1 becomes active, and it is checked if its style
                                ' is Default or StateButton.
                                Me.ActiveItem = TryCast(Me.ActivateableGroupsAndItems(index + 1), UltraExplorerBarItem)
                                If Nothing IsNot Me.ActiveItem Then
                                    If Me.ActiveItem.Settings.Style = ItemStyle.Default OrElse Me.ActiveItem.Settings.Style = ItemStyle.StateButton Then
                                        Me.ActiveItem.Checked = True
                                    End If
                                    Me.ActiveItem.EnsureItemInView(False)
                                End If

                            End If

                        End If
                    End If

                Case UltraExplorerBarAction.ActivateAndCheckPreviousGroupOrItem
                    Me.ExitEditMode()
                    ' As in the next-direction case, there is nothing to step back from when
                    ' neither a group nor an item is active.
                    If Nothing Is Me.ActiveGroup AndAlso Nothing Is Me.ActiveItem Then
                        ' nothing is active so just exit
                        Exit Select

                    ElseIf Me.IsActiveItemInCollapsedGroup Then
                        ' An item with Index 0 in a collapsed group moves activation up to that
                        ' group if the group can be activated, and the branch stops there. If the
                        ' group cannot be activated, the code falls through with the group still
                        ' collapsed.
                        If Me.ActiveItem.Index = 0 Then

                            ' activateable item is the first in a group so activate its parent group
                            If Me.ActiveItem.Group.IsActivateable Then
                                Me.ActiveGroup = Me.ActiveItem.Group
                                Exit Select
                            End If

                        Else
                            ' the item is not first in parent group so expand the parent group

                            If Me.ActiveItem.Index > 0 Then
                                ' An item further down a collapsed group causes the group to be
                                ' expanded. This happens before the combined list is read below.
                                Me.ActiveItem.Group.Expanded = True
                            End If

                        End If

                    End If

                    Dim index As Integer = -1
                    ' The first pass applies only when a group is active. It looks at the group
                    ' just before it in a groups-only list built from ActivateableGroupsAndItems.
                    If Nothing IsNot Me.ActiveGroup Then

                        Dim activateableGroupList As New ArrayList()
                        For Each obj As Object In Me.ActivateableGroupsAndItems
                            If TypeOf obj Is UltraExplorerBarGroup Then activateableGroupList.Add(obj)
                        Next
                        index = activateableGroupList.IndexOf(Me.ActiveGroup)

                        ' Index 0 (the first group) and -1 (not found) skip this pass, and control
                        ' goes straight to the combined-list step.
                        If index > 0 Then
                            Dim group As UltraExplorerBarGroup = TryCast(activateableGroupList(index - 1), UltraExplorerBarGroup)
                            ' Only a collapsed previous group is activated directly here. An
                            ' expanded previous group is left to the second pass, which steps into
                            ' the combined list and can land on that group's last listed item.
                            If Not group.ExpandedResolved Then
                                If Not Me.StateButtonCheckStyleResolved = Infragistics.Win.UltraWinExplorerBar.StateButtonCheckStyle.ExclusiveWithinGroup Then
                                    ' Clearing the checked item follows the same
                                    ' ExclusiveWithinGroup rule used throughout the method.
                                    If Not Me.CheckedItem Is Nothing Then Me.CheckedItem.Checked = False

                                End If
                                Me.ActiveGroup = group
                                Me.ActiveGroup.InternalEnsureGroupHeaderInView(True)
                                Exit Select
                            End If

                        End If

                    End If

                    ' The second pass finds the active group, or else the active item, in the
                    ' combined list and steps one entry back. For example, with G1, I1, I2, G2 and
                    ' G2 active, entry 2 is I2, which becomes active and checked.
                    index = -1
                    If Nothing IsNot Me.ActiveGroup Then
                        index = Me.ActivateableGroupsAndItems.IndexOf(Me.ActiveGroup)
                    Else
                        ' VSTS 13771: If the item is enabled we can activate it even if the group itself is disabled
                        index = Me.ActivateableGroupsAndItems.IndexOf(Me.ActiveItem)
                    End If
                    ' An entry at position 0 has no predecessor, so nothing changes there.
                    If index > -1 AndAlso index > 0 Then

                        ' A group found one step back takes activation through ActiveGroup, and
                        ' its header is scrolled into view.
                        If TypeOf Me.ActivateableGroupsAndItems(index - 1) Is UltraExplorerBarGroup Then
                            If Not Me.StateButtonCheckStyleResolved = Infragistics.Win.UltraWinExplorerBar.StateButtonCheckStyle.ExclusiveWithinGroup Then
                                If Not Me.CheckedItem Is Nothing Then Me.CheckedItem.Checked = False

                            End If
                            Me.ActiveGroup = TryCast(Me.ActivateableGroupsAndItems(index - 1), UltraExplorerBarGroup)
                            Me.ActiveGroup.InternalEnsureGroupHeaderInView(True)

                        ElseIf TypeOf Me.ActivateableGroupsAndItems(index - 1) Is UltraExplorerBarItem Then

                            Me.ActiveItem = TryCast(Me.ActivateableGroupsAndItems(index - 1), UltraExplorerBarItem)
                            If Nothing IsNot Me.ActiveItem Then
                                If Me.ActiveItem.Settings.Style = ItemStyle.Default OrElse Me.ActiveItem.Settings.Style = ItemStyle.StateButton Then
                                    Me.ActiveItem.Checked = True
                                End If
                                ' This backward step passes True when scrolling the item into
                                ' view. The forward variant above passes False.
                                Me.ActiveItem.EnsureItemInView(True)
                            End If

                        End If

                    End If

                ' This is the plain activation counterpart of ActivateAndCheckFirstGroup. It does
                ' not clear the checked item, and a Nothing result from FirstActivateableGroup is
                ' simply ignored.
                Case UltraExplorerBarAction.ActivateFirstGroup
                    Me.ExitEditMode()
                    Dim group As UltraExplorerBarGroup
                    group = Me.FirstActivateableGroup
                    If Not group Is Nothing Then
                        Me.ActiveGroup = group
                        Me.ActiveGroup.InternalEnsureGroupHeaderInView(True)
                    End If

                Case UltraExplorerBarAction.ActivateFirstItemInActiveGroup
                    Me.ExitEditMode()
                    ' The branch needs an active group. When only an item is active, nothing
                    ' changes. The chosen item is not checked.
                    If (Not Me.ActiveGroup Is Nothing) AndAlso (Me.ActiveGroup.ActivateableItems.Count > 0) Then
                        Me.ActiveItem = Me.ActiveGroup.ActivateableItems(0)
                        Me.ActiveItem.EnsureItemInView(False)
                    End If

                Case UltraExplorerBarAction.ActivateFirstItemInFirstGroup
                    Me.ExitEditMode()
                    ' This starts from FirstVisibleGroup, not the first activateable group. If
                    ' that group has no activateable items, nothing happens, even if later groups
                    ' have some.
                    Dim group As UltraExplorerBarGroup = Me.FirstVisibleGroup
                    If (Not group Is Nothing) AndAlso (group.ActivateableItems.Count > 0) Then
                        Me.ActiveItem = group.ActivateableItems(0)
                        Me.ActiveItem.EnsureItemInView(False)
                    End If

                Case UltraExplorerBarAction.ActivateFirstItemInNextGroup
                    Me.ExitEditMode()
                    ' The group comes from NextVisibleGroup. The first activateable item there
                    ' becomes active, without any checking or expanding.
                    Dim group As UltraExplorerBarGroup = Me.NextVisibleGroup
                    If (Not group Is Nothing) AndAlso (group.ActivateableItems.Count > 0) Then
                        Me.ActiveItem = group.ActivateableItems(0)
                        Me.ActiveItem.EnsureItemInView(False)
                    End If

                Case UltraExplorerBarAction.ActivateFirstItemInPreviousGroup
                    Me.ExitEditMode()
                    ' This works the same way with PreviousVisibleGroup, taking that group's first
                    ' activateable item.
                    Dim group As UltraExplorerBarGroup = Me.PreviousVisibleGroup
                    If (Not group Is Nothing) AndAlso (group.ActivateableItems.Count > 0) Then
                        Me.ActiveItem = group.ActivateableItems(0)
                        Me.ActiveItem.EnsureItemInView(False)
                    End If

                Case UltraExplorerBarAction.ActivateFirstItemInSameGroup
                    Me.ExitEditMode()
                    ' This branch relies only on the active item's group. With only a group
                    ' active, nothing changes.
                    If Nothing IsNot Me.ActiveItem AndAlso Nothing IsNot Me.ActiveItem.Group Then
                        If Me.ActiveItem.Group.ActivateableItems.Count > 0 Then
                            Me.ActiveItem = Me.ActiveItem.Group.ActivateableItems(0)
                            Me.ActiveItem.EnsureItemInView(False)
                        End If
                    End If

                Case UltraExplorerBarAction.ActivateGroupContainingActiveItem
                    Me.ExitEditMode()
                    ' The item's group must also report IsActivateable. Otherwise activation stays
                    ' on the item.
                    If Nothing IsNot Me.ActiveItem AndAlso Nothing IsNot Me.ActiveItem.Group AndAlso Me.ActiveItem.Group.IsActivateable Then
                        Me.ActiveGroup = Me.ActiveItem.Group
                        Me.ActiveGroup.InternalEnsureGroupHeaderInView(True)
                    End If

                Case UltraExplorerBarAction.ActivateLastGroup
                    Me.ExitEditMode()
                    ' This is the plain counterpart of ActivateAndCheckLastGroup, with no
                    ' unchecking of the current checked item.
                    If Me.ActivateableGroups.Count > 0 Then
                        Me.ActiveGroup = Me.LastActivateableGroup
                        Me.ActiveGroup.InternalEnsureGroupHeaderInView(True)
                    End If

                Case UltraExplorerBarAction.ActivateLastItemInActiveGroup
                    Me.ExitEditMode()
                    ' The last activateable item of the active group becomes active. This branch
                    ' does not fall back to the active item's group.
                    If Not Me.ActiveGroup Is Nothing AndAlso Me.ActiveGroup.ActivateableItems.Count > 0 Then
                        Me.ActiveItem = Me.ActiveGroup.ActivateableItems(Me.ActiveGroup.ActivateableItems.Count - 1)
                        Me.ActiveItem.EnsureItemInView(False)
                    End If

                Case UltraExplorerBarAction.ActivateLastItemInLastGroup
                    Me.ExitEditMode()
                    ' LastVisibleGroup is used as it stands. A last group with no activateable
                    ' items leaves activation unchanged.
                    Dim group As UltraExplorerBarGroup = Me.LastVisibleGroup
                    If Not group Is Nothing AndAlso group.ActivateableItems.Count > 0 Then
                        Me.ActiveItem = group.ActivateableItems(group.ActivateableItems.Count - 1)
                        Me.ActiveItem.EnsureItemInView(False)
                    End If

                Case UltraExplorerBarAction.ActivateLastItemInNextGroup
                    Me.ExitEditMode()
                    ' This branch takes its group from NextActivateableGroup, whereas
                    ' ActivateFirstItemInNextGroup uses NextVisibleGroup.
                    Dim group As UltraExplorerBarGroup = Me.NextActivateableGroup
                    If (Not group Is Nothing) AndAlso (group.ActivateableItems.Count > 0) Then
                        Me.ActiveItem = group.ActivateableItems(group.ActivateableItems.Count - 1)
                        Me.ActiveItem.EnsureItemInView(False)
                    End If

                Case UltraExplorerBarAction.ActivateLastItemInPreviousGroup
                    Me.ExitEditMode()
                    ' The previous group comes from PreviousVisibleGroup, matching
                    ' ActivateFirstItemInPreviousGroup.
                    Dim group As UltraExplorerBarGroup = Me.PreviousVisibleGroup
                    If Not group Is Nothing AndAlso group.ActivateableItems.Count > 0 Then
                        Me.ActiveItem = group.ActivateableItems(group.ActivateableItems.Count - 1)
                        Me.ActiveItem.EnsureItemInView(False)
                    End If

                Case UltraExplorerBarAction.ActivateLastItemInSameGroup
                    Me.ExitEditMode()
                    ' The active group is tried first, then the active item's group.
                    ' ActivateFirstItemInSameGroup above considers only the item's group.
                    If Not Me.ActiveGroup Is Nothing AndAlso Me.ActiveGroup.ActivateableItems.Count > 0 Then
                        Me.ActiveItem = Me.ActiveGroup.ActivateableItems(Me.ActiveGroup.ActivateableItems.Count - 1)
                        Me.ActiveItem.EnsureItemInView(False)
                    ElseIf Nothing IsNot Me.ActiveItem AndAlso Nothing IsNot Me.ActiveItem.Group AndAlso Me.ActiveItem.Group.ActivateableItems.Count > 0 Then
                        Me.ActiveItem = Me.ActiveItem.Group.ActivateableItems(Me.ActiveItem.Group.ActivateableItems.Count - 1)
                        Me.ActiveItem.EnsureItemInView(False)
                    End If
                Case UltraExplorerBarAction.ActivateNextGroup
                    Me.ExitEditMode()
                    Dim nextActivateableGroup_local As UltraExplorerBarGroup = Me.NextActivateableGroup
                    If (Not nextActivateableGroup_local Is Nothing) Then
                        ' The next activateable group becomes active and its header is scrolled
                        ' into view. The checked state is not touched.
                        Me.ActiveGroup = nextActivateableGroup_local
                        Me.ActiveGroup.InternalEnsureGroupHeaderInView(True)
                    End If

                Case UltraExplorerBarAction.ActivateNextGroupOrItem
                    Me.ExitEditMode()
                    ' This is the same combined-list stepping as ActivateAndCheckNextGroupOrItem,
                    ' minus the collapsed-group handling and any change to checked state.
                    If Nothing Is Me.ActiveGroup AndAlso Nothing Is Me.ActiveItem Then
                        ' nothing is active so just exit
                        Exit Select
                    End If

                    Dim index As Integer = -1
                    If Nothing IsNot Me.ActiveGroup Then
                        index = Me.ActivateableGroupsAndItems.IndexOf(Me.ActiveGroup)
                    Else
                        ' VSTS 13771: If the item is enabled we can activate it even if the group itself is disabled
                        index = Me.ActivateableGroupsAndItems.IndexOf(Me.ActiveItem)
                    End If
                    ' Stepping stops at the last entry. For example, in a 6-entry list an active
                    ' entry at index 5 has no successor.
                    If index > -1 AndAlso index < Me.ActivateableGroupsAndItems.Count - 1 Then

                        If TypeOf Me.ActivateableGroupsAndItems(index + 1) Is UltraExplorerBarGroup Then
                            Me.ActiveGroup = TryCast(Me.ActivateableGroupsAndItems(index + 1), UltraExplorerBarGroup)
                            Me.ActiveGroup.InternalEnsureGroupHeaderInView(True)

                        ElseIf TypeOf Me.ActivateableGroupsAndItems(index + 1) Is UltraExplorerBarItem Then
                            Me.ActiveItem = TryCast(Me.ActivateableGroupsAndItems(index + 1), UltraExplorerBarItem)
                            If Nothing IsNot Me.ActiveItem Then Me.ActiveItem.EnsureItemInView(False)

                        End If

                    End If

                Case UltraExplorerBarAction.ActivateNextItem
                    Me.ExitEditMode()
                    ' ActivateableIndex is the item's position within its group's
                    ' ActivateableItems, so this move never crosses into another group. For
                    ' example, with 3 activateable items, ActivateableIndex 2 equals Count - 1 and
                    ' nothing changes.
                    If Nothing IsNot Me.ActiveItem AndAlso Me.ActiveItem.ActivateableIndex < Me.ActiveItem.Group.ActivateableItems.Count - 1 Then
                        Me.ActiveItem = Me.ActiveItem.Group.ActivateableItems(Me.ActiveItem.ActivateableIndex + 1)
                        Me.ActiveItem.EnsureItemInView(False)
                    End If

                Case UltraExplorerBarAction.ActivatePreviousGroup
                    Me.ExitEditMode()

                    ' In Outlook navigation pane style, while the quick-customize button is
                    ' active, stepping back lands on the last activateable group. That path does
                    ' not call InternalEnsureGroupHeaderInView.
                    If Me.IsOutlookNavigationPaneStyle AndAlso _
                        Me.IsQuickCustomizeButtonActive = True Then
                        Me.ActiveGroup = Me.LastActivateableGroup

                    Else
                        ' Otherwise the previous activateable group becomes active, if there is
                        ' one.
                        Dim prevGrp As UltraExplorerBarGroup = Me.PreviousActivateableGroup
                        If Not prevGrp Is Nothing Then
                            Me.ActiveGroup = prevGrp
                            Me.ActiveGroup.InternalEnsureGroupHeaderInView(True)
                        End If
                    End If

                Case UltraExplorerBarAction.ActivatePreviousGroupOrItem
                    Me.ExitEditMode()
                    ' This is the backward plain-activation counterpart of
                    ' ActivateNextGroupOrItem.
                    If Nothing Is Me.ActiveGroup AndAlso Nothing Is Me.ActiveItem Then
                        ' nothing is active so just exit
                        Exit Select
                    End If

                    Dim index As Integer = -1
                    If Nothing IsNot Me.ActiveGroup Then
                        index = Me.ActivateableGroupsAndItems.IndexOf(Me.ActiveGroup)
                    Else
                        ' VSTS 13771: If the item is enabled we can activate it even if the group itself is disabled
                        index = Me.ActivateableGroupsAndItems.IndexOf(Me.ActiveItem)
                    End If
                    ' Position 0 and -1 have no predecessor, so nothing changes.
                    If index > -1 AndAlso index > 0 Then

                        If TypeOf Me.ActivateableGroupsAndItems(index - 1) Is UltraExplorerBarGroup Then
                            Me.ActiveGroup = TryCast(Me.ActivateableGroupsAndItems(index - 1), UltraExplorerBarGroup)
                            Me.ActiveGroup.InternalEnsureGroupHeaderInView(True)
                        ElseIf TypeOf Me.ActivateableGroupsAndItems(index - 1) Is UltraExplorerBarItem Then
                            Me.ActiveItem = TryCast(Me.ActivateableGroupsAndItems(index - 1), UltraExplorerBarItem)
                            If Nothing IsNot Me.ActiveItem Then Me.ActiveItem.EnsureItemInView(False)
                        End If

                    End If

                Case UltraExplorerBarAction.ActivatePreviousItem
                    Me.ExitEditMode()
                    ' At ActivateableIndex 0 there is no earlier item in the same group, and this
                    ' branch does not move to the previous group.
                    If (Not Me.ActiveItem Is Nothing) AndAlso Me.ActiveItem.ActivateableIndex > 0 Then
                        Me.ActiveItem = Me.ActiveItem.Group.ActivateableItems(Me.ActiveItem.ActivateableIndex - 1)
                        Me.ActiveItem.EnsureItemInView(False)
                    End If

                Case UltraExplorerBarAction.ActivateQuickCustomizeButton
                    Me.ExitEditMode()
                    ' This branch only raises the quick-customize-button flag. The
                    ' ActivatePreviousGroup branch reads that flag when it runs.
                    Me.IsQuickCustomizeButtonActive = True

                Case UltraExplorerBarAction.ActivateFirstGroupOrItem
                    Me.ExitEditMode()
                    ' An empty combined list leaves everything unchanged.
                    If Me.ActivateableGroupsAndItems.Count > 0 Then
                        ' The same first entry is cast to both types. The group interpretation is
                        ' tested first, so a group takes activation and otherwise the item does.
                        Dim firstGroup As UltraExplorerBarGroup = TryCast(Me.ActivateableGroupsAndItems.FirstActivateableGroupOrItem, UltraExplorerBarGroup)
                        Dim firstItem As UltraExplorerBarItem = TryCast(Me.ActivateableGroupsAndItems.FirstActivateableGroupOrItem, UltraExplorerBarItem)
                        If Not firstGroup Is Nothing Then
                            Me.ActiveGroup = firstGroup
                            Me.ActiveGroup.InternalEnsureGroupHeaderInView(True)
                        ElseIf Not firstItem Is Nothing Then
                            Me.ActiveItem = firstItem
                            Me.ActiveItem.EnsureItemInView(False)
                        End If
                    End If

                Case UltraExplorerBarAction.ActivateLastGroupOrItem
                    Me.ExitEditMode()
                    If Me.ActivateableGroupsAndItems.Count > 0 Then
                        ' The last entry is handled the same way as the first entry in the
                        ' previous branch.
                        Dim lastGroup As UltraExplorerBarGroup = TryCast(Me.ActivateableGroupsAndItems.LastActivateableGroupOrItem, UltraExplorerBarGroup)
                        Dim lastItem As UltraExplorerBarItem = TryCast(Me.ActivateableGroupsAndItems.LastActivateableGroupOrItem, UltraExplorerBarItem)
                        If Not lastGroup Is Nothing Then
                            Me.ActiveGroup = lastGroup
                            Me.ActiveGroup.InternalEnsureGroupHeaderInView(True)
                        ElseIf Not lastItem Is Nothing Then
                            Me.ActiveItem = lastItem
                            Me.ActiveItem.EnsureItemInView(False)
                        End If
                    End If

                Case UltraExplorerBarAction.ActivateFirstCurrentlyVisibleGroupOrItem
                    Me.ExitEditMode()
                    Dim objFirstCurrentlyVisGroupOrItem As Object
                    ' The first currently visible group or item is activated directly. Unlike
                    ' ActivateAndCheckFirstCurrentlyVisibleGroupOrItem, nothing is checked, and
                    ' there is no scroll-into-view call.
                    objFirstCurrentlyVisGroupOrItem = Me.FirstCurrentlyVisibleGroupOrItem
                    If Nothing IsNot objFirstCurrentlyVisGroupOrItem Then
                        ' Anything that is not a group is treated as an item. If the TryCast then
                        ' yields Nothing, that value is what gets assigned to ActiveItem.
                        If TypeOf objFirstCurrentlyVisGroupOrItem Is UltraExplorerBarGroup Then
                            Me.ActiveGroup = TryCast(objFirstCurrentlyVisGroupOrItem, UltraExplorerBarGroup)
                        Else
                            Me.ActiveItem = TryCast(objFirstCurrentlyVisGroupOrItem, UltraExplorerBarItem)
                        End If
                    End If

                Case UltraExplorerBarAction.ActivateLastCurrentlyVisibleGroupOrItem
                    Me.ExitEditMode()
                    Dim objLastCurrentlyVisGroupOrItem As Object
                    ' This mirrors the first-visible case using LastCurrentlyVisibleGroupOrItem.
                    objLastCurrentlyVisGroupOrItem = Me.LastCurrentlyVisibleGroupOrItem
                    If Nothing IsNot objLastCurrentlyVisGroupOrItem Then
                        If TypeOf objLastCurrentlyVisGroupOrItem Is UltraExplorerBarGroup Then
                            Me.ActiveGroup = TryCast(objLastCurrentlyVisGroupOrItem, UltraExplorerBarGroup)
                        Else
                            Me.ActiveItem = TryCast(objLastCurrentlyVisGroupOrItem, UltraExplorerBarItem)
                        End If
                    End If

                Case UltraExplorerBarAction.TabNextFromActiveGroupOrItem
                    Me.ExitEditMode()
                    ' The tab target is computed by GetTargetForTabNextFromActiveGroupOrItem. A
                    ' Nothing result means the branch makes no change.
                    Dim objNextGroupOrItem As Object = Me.GetTargetForTabNextFromActiveGroupOrItem()
                    If Nothing IsNot objNextGroupOrItem Then
                        ' Groups have their header scrolled into view, and items are scrolled into
                        ' view with the False flag.
                        If TypeOf objNextGroupOrItem Is UltraExplorerBarGroup Then
                            Dim groupLocal As UltraExplorerBarGroup
                            groupLocal = TryCast(objNextGroupOrItem, UltraExplorerBarGroup)
                            If Nothing IsNot groupLocal Then
                                Me.ActiveGroup = groupLocal
                                Me.ActiveGroup.InternalEnsureGroupHeaderInView(True)

                            End If
                        ElseIf TypeOf objNextGroupOrItem Is UltraExplorerBarItem Then
                            Dim itemLocal As UltraExplorerBarItem
                            itemLocal = TryCast(objNextGroupOrItem, UltraExplorerBarItem)
                            If Nothing IsNot itemLocal Then
                                Me.ActiveItem = itemLocal
                                Me.ActiveItem.EnsureItemInView(False)

                            End If
                        End If
                    End If

                Case UltraExplorerBarAction.TabPreviousFromActiveGroupOrItem
                    Me.ExitEditMode()
                    ' GetTargetForTabPreviousFromActiveGroupOrItem supplies the target, which is
                    ' handled the same way as the tab-next target.
                    Dim objPreviousGroupOrItem As Object = Me.GetTargetForTabPreviousFromActiveGroupOrItem()
                    If Nothing IsNot objPreviousGroupOrItem Then
                        If TypeOf objPreviousGroupOrItem Is UltraExplorerBarGroup Then
                            Dim groupLocal As UltraExplorerBarGroup
                            groupLocal = TryCast(objPreviousGroupOrItem, UltraExplorerBarGroup)
                            If Nothing IsNot groupLocal Then
                                Me.ActiveGroup = groupLocal
                                Me.ActiveGroup.InternalEnsureGroupHeaderInView(True)
                            End If
                        ElseIf TypeOf objPreviousGroupOrItem Is UltraExplorerBarItem Then
                            Dim itemLocal As UltraExplorerBarItem
                            itemLocal = TryCast(objPreviousGroupOrItem, UltraExplorerBarItem)
                            If Nothing IsNot itemLocal Then
                                Me.ActiveItem = itemLocal
                                Me.ActiveItem.EnsureItemInView(False)
                            End If
                        End If
                    End If

                Case UltraExplorerBarAction.ClickActiveGroup
                    Me.ExitEditMode()
                    If Nothing IsNot Me.ActiveGroup Then
                        ' In styles with expandable groups a click toggles Expanded. In other
                        ' styles it selects the group, and a group that is already selected is
                        ' left as it is.
                        If Me.CurrentStyleSupportsExpandableGroups Then
                            Me.ActiveGroup.Expanded = Not Me.ActiveGroup.Expanded

                        ElseIf Me.ActiveGroup.Selected = False Then
                            Me.ActiveGroup.Selected = True

                        End If
                        ' GroupClick is raised whenever a group is active, even when the click
                        ' changed nothing.
                        Me.FireEvent(UltraExplorerBarEventIds.GroupClick, New GroupEventArgs(Me.ActiveGroup))
                    End If

                Case UltraExplorerBarAction.ClickActiveItem
                    Me.ExitEditMode()
                    If Nothing IsNot Me.ActiveItem Then
                        ' A keyboard click only turns a StateButton item on; it never unchecks
                        ' one. This test reads SettingsResolved.Style, whereas the navigation
                        ' branches read Settings.Style.
                        If Me.ActiveItem.SettingsResolved.Style = ItemStyle.StateButton AndAlso _
                            Me.ActiveItem.Checked = False Then

                            Me.ActiveItem.Checked = True
                        End If
                        ' ItemClick is raised for the active item whatever its style or checked
                        ' state.
                        Me.FireEvent(UltraExplorerBarEventIds.ItemClick, New ItemEventArgs(Me.ActiveItem))
                    End If

                ' The edit branches do not call ExitEditMode. They bring the target into view and
                ' then call Rename on it.
                Case UltraExplorerBarAction.EditActiveGroup
                    ' The active group's header is scrolled into view before Rename starts editing
                    ' it.
                    Me.ActiveGroup.InternalEnsureGroupHeaderInView(True)
                    If Not Me.ActiveGroup Is Nothing Then
                        Me.ActiveGroup.Rename()
                    End If

                Case UltraExplorerBarAction.EditActiveItem
                    ' The active item is scrolled into view before Rename starts editing it.
                    Me.ActiveItem.EnsureItemInView(False)
                    If Not Me.ActiveItem Is Nothing Then
                        Me.ActiveItem.Rename()
                    End If

                Case UltraExplorerBarAction.ExitEditMode
                    ' This action only ends the current in-place edit.
                    Me.ExitEditMode()

                Case UltraExplorerBarAction.ScrollPageDown
                    Me.ExitEditMode()

                    ' Explorer-bar style with group scrolling pages the whole group area and then
                    ' picks a new active target from what lands on screen. Other styles page
                    ' inside a single group.
                    If Me.IsExplorerBarStyle AndAlso Me.IsGroupScrollingRequired Then 'Under Explorer bar style, scrolling is achieved by groups else it is achieved by items
                        If Not Me.UIElement Is Nothing Then
                            Dim groupAreaElement As GroupAreaUIElement
                            groupAreaElement = TryCast(Me.UIElement.GetDescendant(GetType(GroupAreaUIElement)), GroupAreaUIElement)
                            If Not groupAreaElement Is Nothing Then
                                ' Scrollbar metrics are reset before ScrollPosition is moved by
                                ' one page, which is the group area's inner height. For example,
                                ' an inner height of 300 adds 300 to the position.
                                Me.ResetScrollbarMetrics()
                                Me.ScrollPosition = Me.ScrollPosition + groupAreaElement.RectInsideBorders.Height
                                ' Update runs before the scan below, so the scan reads element
                                ' rectangles after the scroll has been painted.
                                Me.Update()

                                Dim crrentGroupElement As GroupUIElement = Nothing
                                Dim lastPartiallyVisibleItem As ItemUIElement = Nothing


                                ' Groups are scanned from last to first and, within each group,
                                ' items from last to first. The first activateable item whose
                                ' bottom does not pass the group area's bottom becomes active. For
                                ' example, with an area bottom of 400 and item bottoms of 420 and
                                ' 390, the item ending at 390 is chosen.
                                For i As Integer = groupAreaElement.ChildElements.Count - 1 To 0 Step -1

                                    crrentGroupElement = TryCast(groupAreaElement.ChildElements(i), GroupUIElement)
                                    ' The candidate is reset for each group, so a match from one
                                    ' group never carries into the next.
                                    lastPartiallyVisibleItem = Nothing

                                    If Not crrentGroupElement Is Nothing Then
                                        Dim itemAreaElement As ItemAreaInnerUIElement
                                        itemAreaElement = TryCast(crrentGroupElement.GetDescendant(GetType(ItemAreaInnerUIElement)), ItemAreaInnerUIElement)
                                        If Not itemAreaElement Is Nothing Then

                                            For j As Integer = itemAreaElement.ChildElements.Count - 1 To 0 Step -1

                                                If TypeOf itemAreaElement.ChildElements(j) Is ItemUIElement Then
                                                    Dim currentChildEle As ItemUIElement = TryCast(itemAreaElement.ChildElements(j), ItemUIElement)
                                                    If currentChildEle IsNot Nothing AndAlso _
                                                       currentChildEle.Item.IsActivateable Then
                                                        If currentChildEle.Rect.Bottom <= groupAreaElement.Rect.Bottom Then
                                                            lastPartiallyVisibleItem = currentChildEle
                                                            Exit For
                                                        End If
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If

                                    ' When no item in this group qualified, the group itself is
                                    ' considered, provided it can be activated.
                                    If lastPartiallyVisibleItem Is Nothing Then

                                        If crrentGroupElement Is Nothing OrElse Not crrentGroupElement.Group.IsActivateable Then
                                            Continue For
                                        End If

                                        ' The group's header must end above the area's bottom
                                        ' edge. For example, a top of 370 and a HeaderHeight of 24
                                        ' give 394, which is less than 400, so the group becomes
                                        ' active. Otherwise the scan moves to the group before it.
                                        If crrentGroupElement.Rect.Top + crrentGroupElement.Group.HeaderHeight < (groupAreaElement.Rect.Bottom) Then
                                            Me.ActiveGroup = crrentGroupElement.Group
                                            Exit For
                                        End If

                                        Continue For
                                    End If
                                    Me.ActiveItem = lastPartiallyVisibleItem.Item
                                    Exit For
                                Next
                            End If
                        End If

                    Else

                        ' Outside that mode the active group, or else the active item's group,
                        ' scrolls by one large increment. With neither active, nothing scrolls.
                        Dim targetGroup As UltraExplorerBarGroup = Me.ActiveGroup
                        If targetGroup Is Nothing AndAlso _
                            Not Me.ActiveItem Is Nothing Then

                            targetGroup = Me.ActiveItem.Group

                        End If
                        If Not targetGroup Is Nothing Then
                            targetGroup.DoVerticalScroll_Listbar(ScrollEventType.LargeIncrement)
                        End If
                    End If


                Case UltraExplorerBarAction.ScrollPageDownThenActivateAndCheckLastVisibleGroupOrItem
                    Me.ExitEditMode()

                    ' This branch tests CurrentStyleSupportsScrollableGroups, whereas plain
                    ' ScrollPageDown tests IsExplorerBarStyle.
                    If Me.CurrentStyleSupportsScrollableGroups Then
                        If Me.IsGroupScrollingRequired AndAlso Not Me.UIElement Is Nothing Then

                            Dim groupAreaElement As GroupAreaUIElement
                            groupAreaElement = TryCast(Me.UIElement.GetDescendant(GetType(GroupAreaUIElement)), GroupAreaUIElement)

                            If groupAreaElement IsNot Nothing Then

                                ' If the last visible group's element already ends within the
                                ' area, the view is at its end. The branch exits without scrolling
                                ' or changing activation.
                                If Me.VisibleGroups.Count > 0 Then
                                    Dim lastVisibleGroup As UltraExplorerBarGroup = Me.VisibleGroups(Me.VisibleGroups.Count - 1)
                                    If Not lastVisibleGroup Is Nothing AndAlso Not lastVisibleGroup.UIElement Is Nothing Then
                                        ' For example, a last group ending at 380 inside an area
                                        ' ending at 400 triggers the early exit, while one ending
                                        ' at 450 lets the page scroll proceed.
                                        If lastVisibleGroup.UIElement.RectInsideBorders.Bottom <= groupAreaElement.RectInsideBorders.Bottom Then
                                            Exit Select
                                        End If
                                    End If
                                End If

                                Me.ResetScrollbarMetrics()
                                Me.ScrollPosition = Me.ScrollPosition + groupAreaElement.RectInsideBorders.Height
                                Me.Update()
                                ' After the one-page scroll and repaint, the last group or item
                                ' now on screen is activated and checked.
                                Me.ActivateAndCheckLastCurrentlyVisibleGroupOrItem()
                            End If
                        End If
                    Else
                        Dim targetGroup As UltraExplorerBarGroup = Me.ActiveGroup
                        If targetGroup Is Nothing AndAlso _
                            Not Me.ActiveItem Is Nothing Then

                            targetGroup = Me.ActiveItem.Group

                        End If
                        If Not targetGroup Is Nothing Then
                            ' Styles without scrollable groups fall back to a large-increment
                            ' scroll of the active group or the active item's group.
                            targetGroup.DoVerticalScroll_Listbar(ScrollEventType.LargeIncrement)
                        End If
                    End If

                Case UltraExplorerBarAction.ScrollPageUp
                    Me.ExitEditMode()

                    If Me.IsExplorerBarStyle AndAlso Me.IsGroupScrollingRequired Then
                        If Not Me.UIElement Is Nothing Then
                            Dim groupAreaElement As GroupAreaUIElement
                            groupAreaElement = TryCast(Me.UIElement.GetDescendant(GetType(GroupAreaUIElement)), GroupAreaUIElement)

                            If Nothing IsNot groupAreaElement Then
                                Me.ResetScrollbarMetrics()
                                ' Page up subtracts the group area's inner height from
                                ' ScrollPosition and then repaints, mirroring the page-down
                                ' branch.
                                Me.ScrollPosition = Me.ScrollPosition - groupAreaElement.RectInsideBorders.Height
                                Me.Update()

                                Dim currentGroupElement As GroupUIElement = Nothing
                                Dim firstPartVisibleItemElement As ItemUIElement = Nothing

                                ' Groups are scanned from the top. The first activateable group
                                ' whose element top lies strictly below the area's top edge
                                ' becomes active.
                                For i As Integer = 0 To groupAreaElement.ChildElements.Count - 1

                                    currentGroupElement = TryCast(groupAreaElement.ChildElements(i), GroupUIElement)
                                    firstPartVisibleItemElement = Nothing

                                    If Nothing IsNot currentGroupElement Then

                                        ' The group's own header is tested before its items. A
                                        ' group that starts inside the area therefore wins over
                                        ' any of its items.
                                        If currentGroupElement.Group.IsActivateable AndAlso _
                                            currentGroupElement.Rect.Top > groupAreaElement.Rect.Top Then

                                            Me.ActiveGroup = currentGroupElement.Group
                                            Exit For
                                        Else
                                            Dim innerItemAreaElement As ItemAreaInnerUIElement = TryCast(currentGroupElement.GetDescendant(GetType(ItemAreaInnerUIElement)), ItemAreaInnerUIElement)

                                            If Nothing IsNot innerItemAreaElement Then
                                                ' If the group starts above the area's top edge, its
                                                ' items are scanned in order, and the first
                                                ' activateable item whose top is inside the area is
                                                ' taken. For example, with an area top of 0 and item
                                                ' tops of -90, -60 and 10, the item at 10 becomes
                                                ' active.
                                                For j As Integer = 0 To innerItemAreaElement.ChildElements.Count - 1

                                                    If TypeOf innerItemAreaElement.ChildElements(j) Is ItemUIElement Then

                                                        Dim itemElement As ItemUIElement = TryCast(innerItemAreaElement.ChildElements(j), ItemUIElement)

                                                        If Nothing IsNot itemElement AndAlso itemElement.Item.IsActivateable AndAlso _
                                                            itemElement.Rect.Top > groupAreaElement.Rect.Top Then

                                                            firstPartVisibleItemElement = itemElement
                                                            Exit For
                                                        End If
                                                    End If
                                                Next
                                            End If
                                        End If

                                    End If

                                    ' An item found in this group ends the scan. Otherwise the
                                    ' scan moves on to the next group element.
                                    If Nothing IsNot firstPartVisibleItemElement Then
                                        Me.ActiveItem = firstPartVisibleItemElement.Item
                                        Exit For
                                    End If
                                Next
                            End If
                        End If
                    Else
                        Dim targetGroup As UltraExplorerBarGroup = Me.ActiveGroup
                        If targetGroup Is Nothing AndAlso _
                            Not Me.ActiveItem Is Nothing Then

                            targetGroup = Me.ActiveItem.Group

                        End If
                        If Not targetGroup Is Nothing Then
                            ' Outside explorer-bar group scrolling, page up is a large-decrement
                            ' scroll of the active group or the active item's group.
                            targetGroup.DoVerticalScroll_Listbar(ScrollEventType.LargeDecrement)
                        End If
                    End If


                Case UltraExplorerBarAction.ScrollPageUpThenActivateAndCheckFirstVisibleGroupOrItem
                    Me.ExitEditMode()

                    If Me.CurrentStyleSupportsScrollableGroups Then
                        If Me.IsGroupScrollingRequired AndAlso Not Me.UIElement Is Nothing Then
                            Dim groupAreaElement As GroupAreaUIElement
                            groupAreaElement = TryCast(Me.UIElement.GetDescendant(GetType(GroupAreaUIElement)), GroupAreaUIElement)

                            If Not groupAreaElement Is Nothing Then

                                If Me.VisibleGroups.Count > 0 Then
                                    Dim firstVisibleGroup As UltraExplorerBarGroup = Me.VisibleGroups(0)
                                    If Not firstVisibleGroup Is Nothing AndAlso Not firstVisibleGroup.UIElement Is Nothing Then
                                        ' A first visible group whose top is already at or below
                                        ' the area's top means the view is at its start. The
                                        ' branch exits without scrolling.
                                        If firstVisibleGroup.UIElement.RectInsideBorders.Top >= groupAreaElement.RectInsideBorders.Top Then
                                            Exit Select
                                        End If
                                    End If
                                End If

                                Me.ResetScrollbarMetrics()
                                Me.ScrollPosition = Me.ScrollPosition - groupAreaElement.RectInsideBorders.Height
                                Me.Update()
                                ' After scrolling back one page, the first group or item now on
                                ' screen is activated and checked.
                                Me.ActivateAndCheckFirstCurrentlyVisibleGroupOrItem()
                            End If
                        End If
                    Else
                        Dim targetGroup As UltraExplorerBarGroup = Me.ActiveGroup
                        If targetGroup Is Nothing AndAlso _
                            Not Me.ActiveItem Is Nothing Then

                            targetGroup = Me.ActiveItem.Group

                        End If
                        If Not targetGroup Is Nothing Then
                            targetGroup.DoVerticalScroll_Listbar(ScrollEventType.LargeDecrement)
                        End If
                    End If

                Case UltraExplorerBarAction.ScrollToBottom
                    Me.ExitEditMode()
                    ' In explorer-bar group scrolling the scroll position is set directly. Unlike
                    ' the page branches, activation is not changed here.
                    If Me.IsExplorerBarStyle AndAlso Me.IsGroupScrollingRequired Then
                        Me.ResetScrollbarMetrics()
                        Me.ScrollPosition = 999999
                    Else

                        Dim targetGroup As UltraExplorerBarGroup = Me.ActiveGroup
                        If targetGroup Is Nothing AndAlso _
                            Not Me.ActiveItem Is Nothing Then

                            targetGroup = Me.ActiveItem.Group

                        End If
                        If Not targetGroup Is Nothing Then
                            ' In other styles, ScrollEventType.Last scrolls the active group, or
                            ' the active item's group, to its end.
                            targetGroup.DoVerticalScroll_Listbar(ScrollEventType.Last)
                        End If

                    End If

                Case UltraExplorerBarAction.ScrollToTop
                    Me.ExitEditMode()
                    If Me.IsExplorerBarStyle AndAlso Me.IsGroupScrollingRequired Then
                        Me.ResetScrollbarMetrics()
                        ' Setting ScrollPosition to 0 places the group area at its start, again
                        ' without changing activation.
                        Me.ScrollPosition = 0
                    Else
                        Dim targetGroup As UltraExplorerBarGroup = Me.ActiveGroup
                        If targetGroup Is Nothing AndAlso _
                            Not Me.ActiveItem Is Nothing Then

                            targetGroup = Me.ActiveItem.Group

                        End If
                        If Not targetGroup Is Nothing Then
                            ' ScrollEventType.First scrolls the active group, or the active item's
                            ' group, back to its beginning.
                            targetGroup.DoVerticalScroll_Listbar(ScrollEventType.First)
                        End If
                    End If


                Case UltraExplorerBarAction.ActivateFirstCurrentlyVisibleItem
                    Me.ExitEditMode()
                    ' This applies only outside explorer-bar style and reads the active item's
                    ' group. In explorer-bar style nothing changes, yet True is still returned.
                    If Not Me.IsExplorerBarStyle Then
                        Me.ActiveItem = Me.ActiveItem.Group.FirstVisibleItem
                    End If


                Case UltraExplorerBarAction.ActivateLastCurrentlyVisibleItem
                    Me.ExitEditMode()
                    If Not Me.IsExplorerBarStyle Then
                        ' The last-item counterpart uses LastFullyVisibleItem, while the
                        ' first-item case uses FirstVisibleItem.
                        Me.ActiveItem = Me.ActiveItem.Group.LastFullyVisibleItem
                    End If


                Case UltraExplorerBarAction.DisplayQuickCustomizeMenu
                    Me.ExitEditMode()
                    ' Edit mode ends before the quick-customize menu of the navigation overflow
                    ' button area is shown.
                    Me.ShowNavigationOverflowButtonAreaQuickCustomizeMenu()


                Case Else
#If DEBUG Then

                    ' Unhandled action codes raise this assertion only in DEBUG builds. In other
                    ' builds they fall through to the final Return True.
                    Debug.Assert(False, "unknown or unsupported action code!")
#End If ' DEBUG
            End Select

            ' Every action that passed the allowed-action check reaches this line, whether or not
            ' its branch found a target.
            Return True
        End Function

#End Region 'PerformKeyAction

#End Region 'Public methods

    End Class 'UltraExplorerBar

End Namespace
