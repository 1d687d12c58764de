Imports System.ComponentModel
Imports System.ComponentModel.Design

Namespace Infragistics.Win.UltraWinToolbars

    ''' <summary>
    ''' The UltraToolbarsManager component is a container for toolbars and their tools.
    ''' </summary>
    Partial Public Class UltraToolbarsManager
        Inherits UltraComponentControlManagerBase

#Region "MergeMdiChildToolbarsHelper"

        ''' <summary>
        ''' Merges the active child manager's root tools into this manager as a merge-join. The
        ''' first walk pairs this manager's cached root tools with the child's and sets hide and
        ''' replace flags. The second walk pairs the chosen child tools with MergedTools. Both walks
        ''' assume their two lists are ordered by ToolListComparer. The child list is never sorted
        ''' here, so CachedToolsList is expected to be in that order already.
        ''' </summary>
        Private Sub MergeMdiChildRootTools(ByVal childToolbarsManager As UltraToolbarsManager)
            Dim toolbarsRootTools As ArrayList = Me.CachedToolsList
            Dim childToolbarsRootTools As ArrayList = childToolbarsManager.CachedToolsList
            Dim toolsToMerge As New ArrayList(childToolbarsRootTools.Count)
            Dim i As Integer = 0
            Dim j As Integer = 0
            Dim toolComparer As IComparer = New ToolListComparer

            Dim allToolsMerged As Boolean = False
            For i = 0 To childToolbarsRootTools.Count - 1

                Dim childTool As ToolBase = TryCast(childToolbarsRootTools(i), ToolBase)

                If Not allToolsMerged AndAlso (i < childToolbarsRootTools.Count) Then
                    ' Parent tools that sort before the current child tool have no counterpart in
                    ' the child. Their flags from an earlier merge are reset so they show normally
                    ' again.
                    While (j < toolbarsRootTools.Count) AndAlso toolComparer.Compare(toolbarsRootTools(j), childTool) < 0
                        Dim parentTool As ToolBase = TryCast(toolbarsRootTools(j), ToolBase)

                        ' Reset the merge flags of the parent tools that have no counterpart
                        ' in the child toolbars manager.
                        '
                        If TypeOf parentTool Is PopupMenuTool Then
                            DirectCast(parentTool, PopupMenuTool).IsReplacedByMdiChildMenu = False
                            parentTool.InternalSetUnderlyingTool(Nothing)
                        End If
                        parentTool.IsHiddenByMdiMerge = False

                        j += 1
                    End While
                End If

                ' Once every parent tool has been passed, allToolsMerged skips the comparisons
                ' below. Without it, toolbarsRootTools(j) would be read past the end. Every child
                ' tool left over is then handled as having no counterpart.
                If j >= toolbarsRootTools.Count Then
                    allToolsMerged = True
                End If

                ' An equal comparison pairs the parent tool with this child tool. j moves on after
                ' the pairing, so each parent tool matches at most one child tool.
                If Not allToolsMerged AndAlso toolComparer.Compare(toolbarsRootTools(j), childTool) = 0 Then
                    Dim toolToMergeIn As ToolBase = TryCast(toolbarsRootTools(j), ToolBase)
                    Dim mergeType As MenuMergeType = Me.ResolveMergeType(toolToMergeIn, childTool)

                    ' A replacement left by an earlier merge is undone before the merge type is
                    ' applied. A Replace from the previous child therefore never carries over.
                    If TypeOf toolToMergeIn Is PopupMenuTool Then

                        DirectCast(toolToMergeIn, PopupMenuTool).IsReplacedByMdiChildMenu = False
                        toolToMergeIn.InternalSetUnderlyingTool(Nothing)
                    End If

                    ' Add and a non-popup Replace queue the child tool for MergedTools. MergeItems
                    ' and Remove queue nothing. Remove and a non-popup Replace hide the parent
                    ' tool.
                    Select Case mergeType
                        Case MenuMergeType.Add
                            toolsToMerge.Add(childTool)
                            toolToMergeIn.IsHiddenByMdiMerge = False
                            Exit Select
                        Case MenuMergeType.MergeItems
                            toolToMergeIn.IsHiddenByMdiMerge = False
                            Exit Select
                        Case MenuMergeType.Remove
                            toolToMergeIn.IsHiddenByMdiMerge = True
                            Exit Select
                        Case MenuMergeType.Replace
                            ' Popup menu tools are replaced by setting the child tool as the underlying tool.
                            If TypeOf toolToMergeIn Is PopupMenuTool Then

                                toolToMergeIn.IsHiddenByMdiMerge = False
                                DirectCast(toolToMergeIn, PopupMenuTool).IsReplacedByMdiChildMenu = True
                                toolToMergeIn.InternalSetUnderlyingTool(childTool)

                            Else
                                toolsToMerge.Add(childTool)
                                toolToMergeIn.IsHiddenByMdiMerge = True
                            End If
                            Exit Select
                    End Select
                    j += 1
                Else
                    ' Merge type here only applies to tools that don't have counterparts in
                    ' the parent's root tools.
                    '
                    Select Case childTool.SharedProps.MergeType
                        Case MenuMergeType.Default
                            ' the tool is added below
                        Case MenuMergeType.Add
                            ' the tool is added below
                        Case MenuMergeType.Replace
                            ' the tool is added below
                        Case Else
                            ' A child tool with no counterpart is queued only for Default, Add or
                            ' Replace. Any other merge type, such as MergeItems or Remove, has
                            ' nothing to merge into, so the tool is dropped.
                            Continue For
                    End Select

                    toolsToMerge.Add(childTool)

                End If

            Next i

            ' Reset the flags of any tools in the toolbarsRootTools collection that didn't have
            ' counterparts in the child toolbars manager.
            '
            If Not allToolsMerged Then
                ' Parent tools that sort after the last child tool have no counterpart either, so
                ' their flags are reset the same way.
                While j < toolbarsRootTools.Count
                    Dim parentTool As ToolBase = TryCast(toolbarsRootTools(j), ToolBase)

                    If TypeOf parentTool Is PopupMenuTool Then
                        DirectCast(parentTool, PopupMenuTool).IsReplacedByMdiChildMenu = False
                        parentTool.InternalSetUnderlyingTool(Nothing)
                    End If
                    parentTool.IsHiddenByMdiMerge = False
                    j += 1
                End While
            End If

            ' Now compare the tools to merge with the tools in the MergedTools collection and
            ' either link them with the existing tools or add placeholder tools for them.
            '
            Dim toolsToSort As ArrayList = Me.MergedTools.CloneIntoArrayList()
            ' A sorted copy is walked, so the order of the MergedTools collection itself is left
            ' unchanged.
            If toolsToSort.Count > 1 Then
                toolsToSort.Sort(toolComparer)
            End If

            Dim k As Integer = 0
            Dim allChildToolsMerged As Boolean = False
            ' toolsToMerge keeps the child's root order, so this second walk depends on that order
            ' matching ToolListComparer as well.
            For i = 0 To toolsToMerge.Count - 1

                ' Hide the merged tools that have no counterpart in the tools to merge.
                ' ------------------------------------------------------------------------------------
                If Not allChildToolsMerged AndAlso (i < toolsToMerge.Count) Then
                    ' Merged tools with no counterpart in this child are hidden rather than
                    ' removed. They stay in MergedTools and are linked again when a later child
                    ' has a matching tool.
                    While (k < toolsToSort.Count) AndAlso toolComparer.Compare(toolsToSort(k), toolsToMerge(i)) < 0
                        Dim parentTool As ToolBase = CType(toolsToSort(k), ToolBase)
                        parentTool.IsHiddenByMdiMerge = True
                        k += 1
                    End While
                End If
                ' -----------------------------------------------------------------------------------

                If k >= toolsToSort.Count Then
                    allChildToolsMerged = True
                End If

                Dim mergedTool As ToolBase = TryCast(toolsToMerge(i), ToolBase)
                ' A matching merged tool from an earlier merge is relinked to the new child tool,
                ' so no second placeholder with the same key is added.
                If Not allChildToolsMerged AndAlso toolComparer.Compare(toolsToSort(k), toolsToMerge(i)) = 0 Then

                    Dim toolInMergedTools As ToolBase = TryCast(toolsToSort(k), ToolBase)
                    toolInMergedTools.InternalSetUnderlyingTool(mergedTool)
                    toolInMergedTools.IsHiddenByMdiMerge = False
                    k += 1
                    ' The flag is set here too. Otherwise the next pass would read toolsToSort(k)
                    ' past the end.
                    If k >= toolsToSort.Count Then
                        allChildToolsMerged = True
                    End If
                Else
                    ' The tool does not exist, so add a merge placeholder tool for it.
                    '
                    Dim placeHolderTool As ToolBase = Nothing
                    ' A popup menu gets a real PopupMenuTool marked IsMdiChildMenu.
                    ' MergeMdiChildMenuTools looks for exactly these in MergedTools to merge their
                    ' items. Every other tool gets an MdiMergePlaceholderTool.
                    If TypeOf mergedTool Is PopupMenuTool Then

                        placeHolderTool = New PopupMenuTool(mergedTool.Key)
                        DirectCast(placeHolderTool, PopupMenuTool).IsMdiChildMenu = True
                    Else
                        placeHolderTool = New MdiMergePlaceholderTool(mergedTool.Key)
                    End If

                    ' Use the internal method to avoid the validation.
                    '
                    Me.MergedTools.InternalAdd(placeHolderTool)

                    ' The placeholder becomes its own root tool, so its shared props refer to it
                    ' and not to the child tool.
                    placeHolderTool.SharedProps.InternalSetRootTool(placeHolderTool)

                    ' New placeholders go into MergedTools but not into toolsToSort, so the rest
                    ' of this walk never compares against them.
                    placeHolderTool.InternalSetUnderlyingTool(mergedTool)
                End If

            Next i

            ' Hide any tools in the toolsToSort collection that didn't have counterparts in
            ' the tools to merge.
            '
            If Not allChildToolsMerged Then
                ' Merged tools that sort after the last tool to merge belong to no current child
                ' tool and are hidden.
                While k < toolsToSort.Count
                    Dim parentTool As ToolBase = CType(toolsToSort(k), ToolBase)
                    parentTool.IsHiddenByMdiMerge = True
                    k += 1
                End While
            End If

        End Sub

        ''' <summary>
        ''' Merges the child manager's toolbars into this manager's Toolbars. A child toolbar is
        ''' either overlaid on a parent toolbar with the same key or added as a clone marked
        ''' IsMdiMergeToolbar. A final pass then hides or docks every merge toolbar depending on
        ''' whether it belongs to ActiveMdiChildManager.
        ''' </summary>
        Private Sub MergeMdiChildToolbars(ByVal childToolbarsManager As UltraToolbarsManager)

            ' Fire the OnBeforeMdiMerge notification on all the toolbars.
            For Each parentToolbar As UltraToolbar In Me.Toolbars
                parentToolbar.OnBeforeMdiMerge()
            Next parentToolbar

            ' A copy is sorted by dock position, so the child's Toolbars collection keeps its own
            ' order.
            Dim sortedToolbars As New System.Collections.ArrayList(childToolbarsManager.Toolbars)
            Dim toolbarComparer As IComparer = New UltraToolbar.ToolbarDockPositionComparer
            If sortedToolbars.Count > 1 Then
                sortedToolbars.Sort(toolbarComparer)
            End If
            For Each childToolbar As UltraToolbar In sortedToolbars

                Dim index As Integer
                ' The child's main menu bar is merged separately below. Toolbars whose type is not
                ' Normal are never merged.
                If childToolbar.IsMainMenuBar OrElse childToolbar.ToolbarType <> ToolbarType.Normal Then
                    Continue For
                End If

                index = Me.Toolbars.IndexOf(childToolbar.Key)

                ' BR22251
                ' We need to tell if the index corresponds with a toolbar which is a different type than the child toolbar,
                ' because we have special logic to handle that case.
                ' For example, a child TaskPane toolbar with the same key as a parent TaskPane toolbar should not simply
                ' overlay the parent TaskPane toolbar.
                Dim isTypeMismatchCase As Boolean = index >= 0 AndAlso
                    (TypeOf Me.Toolbars(index) Is UltraTaskPaneToolbar) <> (TypeOf childToolbar Is UltraTaskPaneToolbar)

                ' A collision key exists only when the two toolbars differ in being a task pane. A
                ' non-Nothing keyCollision marks that case in the branches below. For example, a
                ' child key "Tasks" gives "_mdichild.merge.collision.key_Tasks".
                Dim keyCollision As String = If(isTypeMismatchCase, "_mdichild.merge.collision.key_" & childToolbar.Key, Nothing)

                ' A collision toolbar left by an earlier merge is reused and pointed at the new
                ' child toolbar. Its settings follow the child only while it is a merge toolbar.
                If isTypeMismatchCase AndAlso Me.Toolbars.Exists(keyCollision) Then
                    Dim keyCollisionToolbar As UltraToolbar = Me.Toolbars(keyCollision)
                    If keyCollisionToolbar.IsMdiMergeToolbar Then
                        keyCollisionToolbar.InternalSetToolbarSettings(childToolbar.Settings)

                        ' TFS59571
                        ' If the toolbar is a TaskPaneToolbar, we need to set the settings for the navigation menu as well.
                        If TypeOf keyCollisionToolbar Is UltraTaskPaneToolbar AndAlso TypeOf childToolbar Is UltraTaskPaneToolbar Then
                            DirectCast(keyCollisionToolbar, UltraTaskPaneToolbar).InternalSetNavigationMenuSettings(DirectCast(childToolbar, UltraTaskPaneToolbar).NavigationMenuSettings)
                        End If
                    End If

                    keyCollisionToolbar.InternalSetUnderlyingToolbar(childToolbar)
                ElseIf index >= 0 AndAlso Me.Toolbars(index).IsMainMenuBar AndAlso Not isTypeMismatchCase AndAlso Me.Toolbars.Exists(ToolbarsCollection.MDI_CHILD_TOOLBAR_RESERVED_KEY) Then

                    ' A child toolbar whose key matches the parent's main menu bar is overlaid on
                    ' the toolbar already added under the reserved key, not on the main menu bar.
                    Dim mdiChildToolbar As UltraToolbar = Me.Toolbars(ToolbarsCollection.MDI_CHILD_TOOLBAR_RESERVED_KEY)
                    If mdiChildToolbar.IsMdiMergeToolbar Then
                        mdiChildToolbar.InternalSetToolbarSettings(childToolbar.Settings)
                    End If
                    mdiChildToolbar.InternalSetUnderlyingToolbar(childToolbar)

                ElseIf index < 0 OrElse Me.Toolbars(index).IsMainMenuBar OrElse keyCollision IsNot Nothing Then

                    ' Reached when no parent toolbar has the key, when the key belongs to the main
                    ' menu bar and no reserved-key toolbar exists yet, or when the types mismatch
                    ' and no collision toolbar exists yet. The clone is marked IsMdiMergeToolbar
                    ' so the final pass hides or docks it.
                    Dim clonedToolbar As UltraToolbar = childToolbar.Clone()
                    clonedToolbar.IsMdiMergeToolbar = True

                    clonedToolbar.InternalSetToolbarSettings(childToolbar.Settings)
                    clonedToolbar.InitialDockPending = True

                    If keyCollision IsNot Nothing Then
                        ' The collision key is set before the clone is added, so it never clashes
                        ' with the parent toolbar that already has the child's key.
                        clonedToolbar.Key = keyCollision

                        ' TFS59571
                        ' If the toolbar is a TaskPaneToolbar, we need to set the settings for the navigation menu as well.
                        If TypeOf clonedToolbar Is UltraTaskPaneToolbar AndAlso TypeOf childToolbar Is UltraTaskPaneToolbar Then
                            DirectCast(clonedToolbar, UltraTaskPaneToolbar).InternalSetNavigationMenuSettings(DirectCast(childToolbar, UltraTaskPaneToolbar).NavigationMenuSettings)
                        End If

                        Me.Toolbars.InternalAdd(clonedToolbar, True)
                    ElseIf index < 0 OrElse Me.Toolbars(index).IsMainMenuBar Then

                        ' When the parent toolbar with the same key is the main menu bar, use the
                        ' reserved key for the mdi child toolbar.
                        ' --------------------------------------------------------------------------
                        If index >= 0 Then
                            ' The reserved key keeps the clone from taking the main menu bar's
                            ' key.
                            clonedToolbar.Key = ToolbarsCollection.MDI_CHILD_TOOLBAR_RESERVED_KEY
                            Me.Toolbars.InternalAdd(clonedToolbar, True)
                        Else
                            Me.Toolbars.Add(clonedToolbar)
                        End If
                        ' --------------------------------------------------------------------------
                    End If

                    clonedToolbar.InternalSetUnderlyingToolbar(childToolbar)

                Else

                    ' Same key and same kind: the parent toolbar is overlaid on the child toolbar.
                    ' Settings are copied only when the parent toolbar is itself a merge toolbar,
                    ' so a parent's own toolbar keeps its settings.
                    Dim parentToolbar As UltraToolbar = Me.Toolbars(index)
                    If Not parentToolbar.IsMainMenuBar Then
                        If parentToolbar.IsMdiMergeToolbar Then

                            parentToolbar.InternalSetToolbarSettings(childToolbar.Settings)

                            ' TFS59571
                            ' If the toolbar is a TaskPaneToolbar, we need to set the settings for the navigation menu as well.
                            If TypeOf parentToolbar Is UltraTaskPaneToolbar AndAlso TypeOf childToolbar Is UltraTaskPaneToolbar Then
                                DirectCast(parentToolbar, UltraTaskPaneToolbar).InternalSetNavigationMenuSettings(DirectCast(childToolbar, UltraTaskPaneToolbar).NavigationMenuSettings)
                            End If
                        End If

                        parentToolbar.InternalSetUnderlyingToolbar(childToolbar)
                    End If
                End If
            Next childToolbar


            ' The child main menu bar never goes through the loop above. It is merged into the
            ' parent's main menu bar or added as a clone under MDI_MAIN_MENU_RESERVED_KEY.
            Dim childMainMenuBar As UltraToolbar = childToolbarsManager.MainMenuBar
            If childMainMenuBar IsNot Nothing Then
                ' Set the child main menu bar as the underlying toolbar of the parent's main menu bar.
                '
                Dim parentMainMenuBar As UltraToolbar = Me.MainMenuBar
                If parentMainMenuBar IsNot Nothing Then
                    parentMainMenuBar.IsHiddenByMdiMerge = False

                    ' BR07313
                    ' Only set the underlying toolbar if the IsMdiMergeToolbar is true.
                    '
                    If parentMainMenuBar.IsMdiMergeToolbar Then
                        ' A parent main menu bar that is not a merge toolbar is only unhidden. It
                        ' gets no underlying toolbar.
                        parentMainMenuBar.InternalSetUnderlyingToolbar(childMainMenuBar)
                    End If
                Else
                    ' The parent has no main menu bar, so add a clone of the child's main menu bar
                    ' with the reserved key.
                    '
                    Dim clonedToolbar As UltraToolbar = childMainMenuBar.Clone()
                    clonedToolbar.IsMdiMergeToolbar = True

                    clonedToolbar.InternalSetToolbarSettings(childMainMenuBar.Settings)

                    clonedToolbar.Key = ToolbarsCollection.MDI_MAIN_MENU_RESERVED_KEY
                    Me.Toolbars.InternalAdd(clonedToolbar, True)


                    clonedToolbar.InternalSetUnderlyingToolbar(childMainMenuBar)
                End If
            End If

            ' Hide the merge toolbars that don't belong to the active mdi child manager and
            ' dock the ones that do.
            ' -----------------------------------------------------------------------------------------
            For Each toolbar As UltraToolbar In Me.Toolbars

                ' Merge toolbars are never removed here. Those left from another child manager, or
                ' with no underlying toolbar, are hidden. Those of the active child manager are
                ' unhidden and docked if visible.
                If toolbar.IsMdiMergeToolbar Then

                    If toolbar.UnderlyingToolbar Is Nothing OrElse toolbar.UnderlyingToolbar.ToolbarsManager IsNot Me.ActiveMdiChildManager Then
                        toolbar.IsHiddenByMdiMerge = True
                    Else

                        ' Set IsHiddenByMdiMerge to false to make sure that newly merged toolbars
                        ' that were hidden by a previous merge don't remain in the hidden state.
                        '
                        If toolbar.IsHiddenByMdiMerge Then
                            toolbar.IsHiddenByMdiMerge = False
                        End If

                        If toolbar.VisibleResolved Then

                            ' Ultra toolbars always need to be in a valid area, therefore
                            ' the AddToolbarToDockArea method will by default set the initial
                            ' dock position of the toolbar to the top if necessary
                            AddToolbarToDockArea(toolbar)
                        End If
                    End If
                End If
            Next toolbar
            ' -----------------------------------------------------------------------------------------

        End Sub

        ''' <summary>
        ''' Merges the tools of each toolbar with the tools of its underlying child toolbar. Passing
        ''' Nothing clears the tools merged before. ActiveMdiChildManager must be set whenever this
        ''' manager has a main menu bar, because it is dereferenced there.
        ''' </summary>
        Private Sub MergeMdiChildToolbarTools()
            Dim dockArea As UltraToolbarsDockArea
            If Not Me.MainMenuBar Is Nothing Then
                If Me.ActiveMdiChildManager.MainMenuBar IsNot Nothing Then
                    Me.MainMenuBar.Tools.MergeMdiChildTools(Me.ActiveMdiChildManager.MainMenuBar.Tools)
                Else
                    Me.MainMenuBar.Tools.MergeMdiChildTools(Nothing)
                End If

                dockArea = GetToolbarDockArea(Me.MainMenuBar)
                If Not dockArea Is Nothing Then
                    dockArea.ReparentContainedControls(Me.MainMenuBar, True)
                End If
            End If

            For Each tb As UltraToolbar In Me.Toolbars
                If Not tb.IsMainMenuBar Then

                    ' A toolbar with no underlying toolbar gets Nothing, which removes the child
                    ' tools of a previous merge.
                    If Not tb.UnderlyingToolbar Is Nothing Then
                        tb.Tools.MergeMdiChildTools(tb.UnderlyingToolbar.Tools)
                    Else
                        tb.Tools.MergeMdiChildTools(Nothing)
                    End If

                    If Not tb.TearawayToolOwner Is Nothing Then
                        If Not tb.TearawayToolOwner.PopupTool Is Nothing Then
                            ' UWT397
                            ' Reattach popup and tearaway toolbars to their owning tools.
                            '
                            Select Case tb.ToolbarType
                                Case ToolbarType.Popup
                                    tb.TearawayToolOwner.PopupTool.ReattachPopupToolbarOnMerge(tb)
                                Case ToolbarType.Tearaway
                                    DirectCast(tb.TearawayToolOwner.PopupTool, TearawayToolBase).ReattachTearawayToolbar(tb)
                            End Select
                        End If
                    End If

                    ' Only visible toolbars have their contained controls reparented after their
                    ' tools changed.
                    If tb.VisibleResolved Then

                        dockArea = GetToolbarDockArea(tb)
                        If Not dockArea Is Nothing Then
                            dockArea.ReparentContainedControls(tb, True)
                        End If
                    End If

                    ' UWT818
                    ' Called here so that it gets called after the tools have been merged.
                    '
                    tb.OnAfterMdiMergeChildTools()

                End If
            Next tb

        End Sub

        ''' <summary>
        ''' Merges menu items in two passes. The first covers the popup placeholders in MergedTools.
        ''' The second covers this manager's own popup menus, whose underlying menu may come from
        ''' the merge or from a key lookup in the child manager.
        ''' </summary>
        Private Sub MergeMdiChildMenuTools()
            ' BR04106
            ' 
            For Each mergedTool As ToolBase In MergedTools
                ' Merge the tools of the placeholder menu with the tools of its underlying menu
                If TypeOf mergedTool Is PopupMenuTool Then
                    Dim placeHolderMenu As PopupMenuTool = TryCast(mergedTool, PopupMenuTool)
                    Dim mdiChildMenu As PopupMenuTool = TryCast(mergedTool.UnderlyingTool, PopupMenuTool)

                    If placeHolderMenu IsNot Nothing AndAlso mdiChildMenu IsNot Nothing Then
                        placeHolderMenu.Tools.MergeMdiChildTools(mdiChildMenu.Tools)
                    End If
                End If
            Next mergedTool

            For Each tool As ToolBase In Me.Tools
                If TypeOf tool Is PopupMenuTool Then
                    Dim menu As PopupMenuTool = TryCast(tool, PopupMenuTool)
                    If Not menu.IsHiddenByMdiMerge Then
                        ' A menu whose UnderlyingTool is the menu itself counts as having no
                        ' underlying menu.
                        Dim underlyingMenu As PopupMenuTool = If(menu Is menu.UnderlyingTool, Nothing, TryCast(menu.UnderlyingTool, PopupMenuTool))
                        If underlyingMenu Is Nothing Then

                            ' First look in the merged tools
                            Dim mergedMenu As PopupMenuTool = TryCast(Me.MergedTools(DirectCast(tool, Infragistics.Shared.IKeyedSubObjectEx).KeyLowercaseInterned, ToolTypeID.GetToolTypeIDFromType(GetType(PopupMenuTool))), PopupMenuTool)
                            ' The child manager is searched by key only when no visible merged
                            ' menu has this key. When a visible one exists, underlyingMenu stays
                            ' Nothing and the Else below clears this menu's merged items.
                            If mergedMenu Is Nothing OrElse mergedMenu.IsHiddenByMdiMerge Then

                                ' TFS32426
                                ' In the MDI child, a hidden popupMenuTool and visible popupMenuTool can share the same Key.
                                If Me.ActiveMdiChildManager IsNot Nothing Then
                                    Dim indexOfExistingTool As Integer = Me.ActiveMdiChildManager.Tools.IndexOf(menu.Key)
                                    If indexOfExistingTool >= 0 Then
                                        underlyingMenu = TryCast(Me.ActiveMdiChildManager.Tools(indexOfExistingTool), PopupMenuTool)
                                    End If
                                End If
                            End If
                        End If

                        If underlyingMenu IsNot Nothing AndAlso underlyingMenu IsNot menu Then
                            Dim mergeType As MenuMergeType = Me.ResolveMergeType(menu, underlyingMenu)

                            ' Only MergeItems and Replace merge the child's items. Any other merge
                            ' type leaves this menu's tools as they are.
                            If (mergeType = MenuMergeType.MergeItems) OrElse (mergeType = MenuMergeType.Replace) Then
                                menu.InternalSetUnderlyingTool(underlyingMenu)
                                menu.Tools.MergeMdiChildTools(underlyingMenu.Tools)
                            End If
                        Else
                            menu.Tools.MergeMdiChildTools(Nothing)
                        End If
                    End If
                End If
            Next tool

        End Sub

        ''' <summary>
        ''' The flag being True means the toolbar drag start has not been sent yet. It is cleared
        ''' only after DragItemStart succeeds. Any failure ends the toolbar drag instead.
        ''' </summary>
        Private Sub NotifyToolbarDragStart()
            ' If are not waiting to send the drag begin event then return. This flag is 
            ' set to true when entering customize mode. And as soon as user tries to 
            ' drag something, we fire the DragItemStart event for the first toolbar
            ' or the tool drag operation.
            If Not Me.waitingToSendToolbarDragStart Then
                Return
            End If

            Try
                If Me.Customizing Then
                    If Not Me.CustomizeDialog Is Nothing Then
                        Me.CustomizeDialog.DragItemStart(DragItemType.Toolbar)
                    End If
                End If

                Me.waitingToSendToolbarDragStart = False

            Catch
                ' BR10707
                ' If any code in the customize dialog code fails, then end the toolbar drag.
                '
                Me.OnDragToolbarEnd()
            End Try
        End Sub

        Private Sub NotifyToolbarDragEnd()
            ' A drag end is sent only after a start was sent, so the dialog gets them in pairs.
            If Me.waitingToSendToolbarDragStart Then
                Return
            End If

            ' First reset the flag and then notify the customize dialog of the drag end.
            ' 
            Me.waitingToSendToolbarDragStart = True

            If Me.Customizing Then
                If Not Me.CustomizeDialog Is Nothing Then
                    Me.CustomizeDialog.DragItemEnd(DragItemType.Toolbar)
                End If
            End If
        End Sub

        ' UWT1125
        ' Fire the TimerTick events of the manager on the floating windows as well.
        '
        Private Sub NotifyFloatingWindowsOfToolbarFadeTimerChange()
            If Not (Me._floatingWindows Is Nothing) Then
                For Each floatingWindow As FloatingToolbarWindowBase In Me._floatingWindows
                    floatingWindow.OnFloatingToolbarFadeTimer()
                Next
            End If
        End Sub

        Private Sub NotifyToolsOfCustomizeModeChange()
            Me.NotifyToolsOfCustomizeModeChangeHelper(Me.Tools)
            If Not (Me._mergedTools Is Nothing) Then
                Me.NotifyToolsOfCustomizeModeChangeHelper(Me._mergedTools)
            End If
        End Sub

        ''' <summary>
        ''' Each root tool and each of its instances is notified. Begin or end follows _customizing,
        ''' so that field must be set before this is called.
        ''' </summary>
        Private Sub NotifyToolsOfCustomizeModeChangeHelper(ByVal tools As ToolsCollectionBase)
            For Each tool As ToolBase In tools
                If Me._customizing Then
                    tool.OnCustomizeModeBegin()
                Else
                    tool.OnCustomizeModeEnd()
                End If

                For Each instance As ToolBase In tool.SharedProps.ToolInstances
                    If Me._customizing Then
                        instance.OnCustomizeModeBegin()
                    Else
                        instance.OnCustomizeModeEnd()
                    End If
                Next instance
            Next tool
        End Sub

        Private Sub OnActivationChanged(ByVal sender As Object, ByVal e As DropDownManager.ActivationChangedEventArgs)
            ' Guards against reentrant calls while the activation change is being handled.
            If Me.inOnActivationChanged Then
                Return
            End If

            Me.inOnActivationChanged = True
            Try

                If e.Type = DropDownManager.ActivationChangeType.ActivateApp Then

                    If Me.Customizing Then
                        Dim dialog As CustomizeDialog = Me._customizeDialog
                    End If

                End If
            Finally
                Me.inOnActivationChanged = False
            End Try

        End Sub

        Private Sub OnActiveMdiChildResize(ByVal sender As Object, ByVal e As EventArgs)
            ' Check if the window was maximized or restored or minimized state
            ' and rearrange the toolbars/menus accordingly
            Me.CheckMdiChildWindowState()
        End Sub

        Private Sub OnActiveMdiChildDisposed(ByVal sender As Object, ByVal e As EventArgs)

            ' If the active mdi child manager disposes then set the ActiveMdiChildManager to null.
            Me.InternalSetActiveMdiChildManager(Nothing, True)

        End Sub

        ''' <summary>
        ''' Runs only when this component is removed. The dock within container is unregistered
        ''' before the reference to it is cleared.
        ''' </summary>
        Private Sub OnComponentRemoving(ByVal sender As Object, ByVal e As ComponentEventArgs)
            ' If this component is being removed then get rid of the hooked receivers and
            ' the docking areas.
            '
            If e.Component Is Me Then

                Me.UnhookComponentChangeService()
                Me.DestroyDockingAreas()

                Me.UnregisterDockWithinContainer()
                Me._dockWithinContainer = Nothing
            End If
        End Sub

        Private Sub OnComponentRename(ByVal sender As Object, ByVal e As ComponentRenameEventArgs)
            ' UWT1051
            ' Dock area components' site names are updated when the dock within container is renamed.

            If e.Component Is Me._dockWithinContainer Then
                If Me.dockAreas Is Nothing Then
                    Return

                End If

                ' Expects exactly four sited dock areas. For a container named "Form1", the top
                ' area gets "_Form1" followed by DOCK_AREA_NAME_SUFFIX and then "Top".
                For dockIndex As Integer = 0 To 3
                    Dim newName As String = String.Format("_{0}{1}{2}", Me._dockWithinContainer.Name, DOCK_AREA_NAME_SUFFIX, Me.dockAreas(dockIndex).Dock.ToString())
                    Me.dockAreas(dockIndex).Site.Name = newName
                Next

            End If

        End Sub

        ' Form Level ContextMenu Support
        '
        Private Sub OnContextMenuPopup(ByVal sender As Object, ByVal e As EventArgs)
            ' Finds the ContextMenuUltra key for the menu being shown. For a control, the control
            ' is checked first and then its parents, and the nearest match wins. Without a source
            ' control, the registered entries are searched for this menu. An entry's key may be a
            ' Control or a NotifyIcon.
            Dim menu As ContextMenu = TryCast(sender, ContextMenu)
            If menu Is Nothing Then
                Return
            End If

            Dim sourceControl As NotifyIcon = Nothing
            Dim sourceForm As Control = menu.SourceControl

            ' Check the controls' parent hierarchy to see if we can find the context in the 
            ' ContextMenuUltra list.
            Dim contextKey As String = Nothing
            If sourceForm IsNot Nothing Then
                contextKey = Me.GetContextMenuUltra(sourceForm)
                If contextKey Is Nothing Then

                    Dim parent As Control = sourceForm.Parent
                    While parent IsNot Nothing
                        contextKey = Me.GetContextMenuUltra(parent)
                        If contextKey IsNot Nothing Then
                            Exit While
                        End If
                        parent = parent.Parent
                    End While
                End If
            Else
                ' Check all the controls (and notify icons) that are associated with
                ' contextMenuUltras to see if we have the context menu we just popped up.
                '
                If Me.contextMenuUltras IsNot Nothing Then

                    For Each entry As DictionaryEntry In Me.contextMenuUltras
                        Dim contextMenuData As ContextMenuUltraData = TryCast(entry.Value, ContextMenuUltraData)
                        If contextMenuData IsNot Nothing AndAlso contextMenuData.Menu Is menu Then
                            contextKey = contextMenuData.Key
                            sourceForm = TryCast(entry.Key, Control)
                            If sourceForm IsNot Nothing Then
                                Exit For
                            End If
                            sourceControl = TryCast(entry.Key, NotifyIcon)
                            Exit For
                        End If
                    Next
                End If
            End If

            ' If one of the form's context keys in ContextMenuUltra is a key of a toolbar or the 
            ' manager or a menu tool then show it.
            '
            If contextKey Is Nothing Then
                Return
            End If

            Try
                ' A tray icon has no control to own the popup. An off-screen, topmost form that
                ' stays out of the taskbar is shown and activated to act as the owner. The key
                ' must name a PopupToolBase in Tools, or nothing is shown.
                If sourceControl IsNot Nothing Then
                    Dim tool As PopupToolBase = Nothing

                    If Me.Tools.Exists(contextKey) Then
                        tool = TryCast(Me.Tools(contextKey), PopupToolBase)
                    End If

                    If tool IsNot Nothing Then
                        Dim ownerForm As NotifyIconOwnerForm

                        ownerForm = New NotifyIconOwnerForm(tool)
                        ownerForm.ShowInTaskbar = False
                        ownerForm.StartPosition = FormStartPosition.Manual
                        ownerForm.Location = New Point(-10000, -10000)
                        ownerForm.TopMost = True
                        ownerForm.Show()
                        ownerForm.Activate()

                        ' The popup drops below a 2 by 2 area at the mouse. With the mouse at
                        ' (500, 300), it opens below y = 302.
                        Dim excludeRect As New Rectangle(Control.MousePosition, New Size(2, 2))
                        Me.ShowPopup(contextKey, Control.MousePosition, Nothing, excludeRect, DropDownPosition.BelowExclusionRect, ownerForm, True)
                    End If
                Else                ' ContextMenu is assigned to a form/control

                    Dim location As Point

                    ' For Shift+F10 there is no useful mouse point, so the popup is centred on the
                    ' control's client area. A screen rectangle from (100, 200) to (500, 400)
                    ' gives (300, 300), using integer division.
                    If Me.contextMenuShiftF10KeyPending Then
                        Dim rect As Rectangle = sourceForm.RectangleToScreen(sourceForm.ClientRectangle)
                        location = New Point((rect.Left + rect.Right) \ 2, (rect.Top + rect.Bottom) \ 2)
                    Else
                        location = Control.MousePosition
                    End If

                    Me.ShowPopup(contextKey, location, sourceForm)
                End If

            Catch

            End Try
        End Sub

        ' BR11604
        '
        Private Sub OnDesignerHost_Activated(ByVal sender As Object, ByVal e As EventArgs)
            ' Floating windows are shown on designer activation only when the toolbars are not
            ' hidden.
            If Not Me.HideToolbarsResolved Then
                Me.ShowFloatingWindows(True)
            End If
        End Sub

        Private Sub OnDesignerHost_Deactivated(ByVal sender As Object, ByVal e As EventArgs)
            Me.ShowFloatingWindows(False)
        End Sub

        ''' <summary>
        ''' Runs after an editor of a tool enters edit mode. It may force focus into the edited
        ''' control, hands the font MRU list to a font editor, captures the owning toolbar, and
        ''' makes the tool active and the one being edited.
        ''' </summary>
        Private Sub OnEditor_AfterEnterEditMode(ByVal sender As Object, ByVal e As EventArgs)

            ' UWT1325
            ' Reset flag that indicates that an editor has wanted to process enter key so
            ' enter press won't make it to the toolbar tool of the editor.
            '
            Me.editorWantedLastKeyDown = False

            Dim editor As EmbeddableEditorBase = TryCast(sender, EmbeddableEditorBase)
            If editor Is Nothing Then
                Return
            End If

            ' If the editor isn't in edit mode anymore then return
            '
            If Not editor.IsInEditMode Then
                Return
            End If

            ' If the editor is in edit mode but cannot accept focus then try forcing it
            ' to accept focus.
            '
            If Not editor.CanFocus Then
                Dim elemBeingEdited As UIElement = editor.ElementBeingEdited

                If Not elemBeingEdited Is Nothing Then

                    Try
                        ' BR00708
                        ' The following code is in a try-catch block because it may fail in
                        ' partially trusted code.
                        ' 
                        Dim uiPermission As System.Security.Permissions.UIPermission = Nothing
                        ' The UIPermission assert is made only when HasSamePublicKey holds for the
                        ' edited control's type. Any failure in this block is swallowed and the
                        ' method carries on.
                        If Infragistics.Shared.DisposableObject.HasSamePublicKey(elemBeingEdited.Control.[GetType]()) Then
                            uiPermission = New System.Security.Permissions.UIPermission(System.Security.Permissions.UIPermissionWindow.AllWindows)
                            uiPermission.Assert()
                        End If

                        If editor.CanFocus Then
                            elemBeingEdited.Control.FindForm().Activate()
                            elemBeingEdited.Control.Focus()
                        End If
                    Catch
                    End Try
                End If

                ' If the editor is no longer in edit mode then return.
                '
                If Not editor.IsInEditMode Then
                    Return
                End If
            End If

            ' ElementBeingEdited is expected to be set here. Edit mode was confirmed above.
            Dim tool As ToolBase = TryCast(editor.ElementBeingEdited.GetContext(GetType(ToolBase)), ToolBase)
            If tool Is Nothing Then
                Return
            End If

            ' UWT1024
            ' Associate the MRU list with the FontListTool editor.
            '
            Dim fontEditor As FontNameEditor = TryCast(editor, FontNameEditor)
            Dim fontTool As FontListTool = TryCast(tool, FontListTool)
            If (Not fontTool Is Nothing) AndAlso (Not fontEditor Is Nothing) Then
                fontEditor.MRUList = fontTool.MruItems.All
            End If

            ' UWT903
            ' Capture the toolbar of the tool being edited so that the toolbars are not
            ' replaced while the editor is in edit mode.
            '
            If Not tool.OwningToolbarInternal Is Nothing Then
                Me.ToolbarWithCapture = tool.OwningToolbarInternal
            End If

            ' UWT1070
            ' ----------------------------------------------------------------------------------------------------
            Me.InternalSetActiveTool(tool, True, True)

            ' Edit mode is checked again after the active tool changes. The tool is recorded as
            ' being edited only while its editor is still in edit mode.
            If editor.IsInEditMode Then

                Me.InternalSetToolBeingEdited(tool)
            End If
            ' ----------------------------------------------------------------------------------------------------

        End Sub

        ''' <summary>
        ''' ResumeAutoCloseUp is always called first. This pairs it with the SuspendAutoCloseUp in
        ''' OnEditor_AfterDropdown. A Point.Empty result means no mouse down was recorded, so the
        ''' dropdown is kept open.
        ''' </summary>
        Private Sub OnEditor_AfterCloseup(ByVal sender As Object, ByVal e As EventArgs)
            Dim pointOfMouseDown As Point = DropDownManager.ResumeAutoCloseUp()

            Dim editor As EmbeddableEditorBase = TryCast(sender, EmbeddableEditorBase)
            If editor Is Nothing Then
                DropDownManager.CloseDropDown(Nothing)
                Return
            End If

            ' Don't close the dropdown if there was no mouse down, or if the mouse was pressed
            ' within one of the owned forms of the editor's form while that form is active.
            '
            Dim shouldClose As Boolean = True
            If Point.Empty = pointOfMouseDown Then
                shouldClose = False
            Else
                Try
                    If Not editor.ElementBeingEdited Is Nothing Then
                        Dim elemCtl As Control = editor.ElementBeingEdited.Control
                        If Not elemCtl Is Nothing Then

                            Dim activeForm As Form = Form.ActiveForm

                            Dim elemForm As Form = elemCtl.FindForm()
                            Dim currentForm As Form = elemForm
                            Dim isChildForm As Boolean = False, containsPointOfMouseDown As Boolean = False
                            ' The walk stops at the first form without an owner. That form's
                            ' activation and bounds are not tested.
                            While Not currentForm.Owner Is Nothing
                                If currentForm Is activeForm Then
                                    isChildForm = True
                                End If

                                If currentForm.Bounds.Contains(pointOfMouseDown) Then
                                    containsPointOfMouseDown = True
                                End If

                                currentForm = currentForm.Owner
                            End While

                            ' The dropdown stays open only when a form on the owner chain is the
                            ' active form and some form on the chain contains the mouse-down
                            ' point. Any exception leaves shouldClose True.
                            If isChildForm Then
                                If containsPointOfMouseDown Then
                                    shouldClose = False
                                End If
                            End If
                        End If
                    End If
                Catch
                End Try
            End If

            Dim tool As ToolBase = TryCast(editor.ElementBeingEdited.GetContext(GetType(ToolBase)), ToolBase)
            If shouldClose Then
                DropDownManager.CloseDropDown(Nothing)
            End If

            ' AfterToolCloseup is raised whether or not the dropdown was closed. It is not raised
            ' when the element has no tool.
            If tool Is Nothing Then Return
            Me.FireEvent(ToolbarEventIds.AfterToolCloseup, New ToolDropdownEventArgs(tool, Nothing))
        End Sub

        ' BR03717
        Private Sub OnEditor_AfterDropdown(ByVal sender As Object, ByVal e As EventArgs)
            Dim editor As EmbeddableEditorBase = TryCast(sender, EmbeddableEditorBase)

            If editor Is Nothing Then
                Return
            End If

            Dim tool As ToolBase = TryCast(editor.ElementBeingEdited.GetContext(GetType(ToolBase)), ToolBase)

            If (tool Is Nothing) Then
                Return
            End If

            ' Once the dropdown itself has been dropped down, the AutoCloseUp ability
            ' is suspended during the life of that dropdown.
            DropDownManager.SuspendAutoCloseUp()

            Me.FireEvent(ToolbarEventIds.AfterToolDropdown, New ToolDropdownEventArgs(tool, Nothing))

        End Sub

        Private Sub OnEditor_AfterExitEditMode(ByVal sender As Object, ByVal e As EventArgs)

            ' UWT1325
            ' Reset flag that indicates that an editor has wanted to process enter key so
            ' enter press won't make it to the toolbar tool of the editor.
            '
            Me.editorWantedLastKeyDown = False

            If Not Me.ToolBeingEdited Is Nothing Then
                ' Both values are read before PerformExitEditModeTasks, so the checks below use
                ' the tool that was being edited.
                Dim currentToolbeing As ToolBase = Me.ToolBeingEdited
                Dim currentEditor As EmbeddableEditorBase = Me.ToolBeingEdited.Editor


                Me.PerformExitEditModeTasks()


                ' ToolBeingEdited is cleared only once its editor has left edit mode.
                If currentEditor Is Nothing OrElse Not currentEditor.IsInEditMode Then
                    ' If the editor is no longer in edit mode, then reset ToolBeingEdited.
                    Me.InternalSetToolBeingEdited(Nothing)
                End If

                ' When the tool being edited has exited edit mode and no popup is displayed,
                ' move the focus out of the tool's control.
                ' 
                If currentToolbeing IsNot Nothing AndAlso Me.CurrentPopupControl Is Nothing Then

                    Dim toolElement As UIElement = currentToolbeing.UIElement

                    ' Focus is moved only while the tool's control still holds it and the
                    ' container has a handle. Otherwise focus the user gave elsewhere would be
                    ' taken away.
                    If toolElement IsNot Nothing AndAlso toolElement.Control.Focused AndAlso Not Nothing Is Me.DockWithinContainer AndAlso Me.DockWithinContainer.IsHandleCreated Then
                        ' Give the focus to the active mdi child, if there is one, rather than
                        ' to the mdi container.
                        ' 
                        Dim dockWithinForm As Form = TryCast(Me.DockWithinContainer, Form)

                        ' In an MDI container, focus goes to the next control of the active child
                        ' form.
                        If dockWithinForm IsNot Nothing AndAlso dockWithinForm.IsMdiContainer AndAlso dockWithinForm.ActiveMdiChild IsNot Nothing Then
                            dockWithinForm.ActiveMdiChild.SelectNextControl(Nothing, True, True, True, True)
                        Else
                            Me.DockWithinContainer.SelectNextControl(Nothing, True, True, True, True)
                        End If
                    End If
                End If
                ' ----------------------------------------------------------------------------------------------------

                If Me.IsTaskPaneToolbarActive(Me.LastActiveTaskPane) Then
                    Me.InvalidateActiveTaskPaneToolbar()
                Else
                    Me.VerifyActiveTaskPaneToolbar()
                End If

            End If
        End Sub

        Private Sub OnEditor_BeforeDropDown(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
            Dim editor As EmbeddableEditorBase = TryCast(sender, EmbeddableEditorBase)
            If editor Is Nothing Then Return

            Dim tool As ToolBase = TryCast(editor.ElementBeingEdited.GetContext(GetType(ToolBase)), ToolBase)

            If (tool Is Nothing) Then
                Return
            End If

            Dim args As BeforeToolDropdownEventArgs = New BeforeToolDropdownEventArgs(tool, Nothing)
            Me.FireEvent(ToolbarEventIds.BeforeToolDropdown, args)
            e.Cancel = args.Cancel

        End Sub

        Private Sub OnEditor_BeforeEnterEditMode(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)

            Dim editor As EmbeddableEditorBase = TryCast(sender, EmbeddableEditorBase)
            If editor Is Nothing Then Return
            ' UWT1070
            ' ----------------------------------------------------------------------------------------------------
            Dim tool As ToolBase = TryCast(editor.ElementBeingEdited.GetContext(GetType(ToolBase)), ToolBase)

            ' Check for null
            ' 
            If tool Is Nothing Then Return

            ' If a tool is still being edited then cleanup the reference to its editor and tool.
            '
            If Not (Me._toolBeingEdited Is Nothing) Then
                ' Cleanup for a tool still marked as being edited is done before another tool
                ' becomes active.
                Me.PerformExitEditModeTasks()
            End If

            ' Any exception from the activation is swallowed. The cancel below then refuses edit
            ' mode when the tool did not become active.
            If Not (tool Is Me.ActiveTool) Then
                Try
                    ' BR03895
                    ' Invalidate the popup of the owning menu in case it is dropped down.
                    '
                    If Not tool Is Nothing AndAlso Not tool.OwningMenuInternal Is Nothing AndAlso Not tool.OwningMenuInternal.MenuAgent Is Nothing AndAlso Not tool.OwningMenuInternal.MenuAgent.PopupControl Is Nothing Then
                        tool.OwningMenuInternal.MenuAgent.PopupControl.Invalidate()
                    End If


                    ' Added try catch because if the tool is not existing in the menu
                    ' then it would throw an exception. 
                    Me.ActiveTool = tool
                Catch
                End Try

            End If


            ' Edit mode is entered only for the tool that is now ActiveTool.
            e.Cancel = Not (tool Is Me.ActiveTool)

            ' BR15055
            '
            If Not e.Cancel Then
                ' The click count rises only when edit mode is allowed.
                tool.IncrementClickCount()
            End If
        End Sub

        Private Sub OnEditor_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            ' Accessibility related enhancements
            ' Fire ToolKeyDown event at this level as well so that the edit box that's
            ' displayed doesn't stop the keys.
            '
            Dim args As New ToolKeyEventArgs(Me.ActiveTool, e.KeyData)
            ' ToolKeyDown is raised before the Escape and Enter handling. A handler that sets
            ' Handled stops both.
            Me.FireEvent(ToolbarEventIds.ToolKeyDown, args)
            If args.Handled Then
                e.Handled = True
                Return
            End If

            If e.KeyCode = Keys.Escape Then
                ' If esc is pressed in the edit area of the combo then cancel the
                ' editing operation instead of just closing the dropdown.
                '
                Dim editor As EmbeddableEditorBase = TryCast(sender, EmbeddableEditorBase)
                If editor Is Nothing Then
                    Return
                End If

                ' Escape ends editing only while in edit mode, with the list closed, and when the
                ' editor doesn't take Escape as an input key. Otherwise the editor keeps it, for
                ' example to close its dropdown.
                If (Not editor.IsInEditMode) OrElse editor.IsDroppedDown OrElse editor.IsInputKey(e.KeyData) Then
                    Return
                End If

                editor.ExitEditMode(True, False)
                e.Handled = True
            End If

            ' If the user pressed enter on an editor then raise the ToolClick event.
            '
            If e.KeyCode = Keys.Enter Then
                Dim editor As EmbeddableEditorBase = TryCast(sender, EmbeddableEditorBase)
                If editor Is Nothing Then
                    Return
                End If

                Dim tool As ToolBase = TryCast(editor.ElementBeingEdited.GetContext(GetType(ToolBase)), ToolBase)
                If tool Is Nothing Then
                    Return
                End If

                ' BR15055
                '
                tool.IncrementClickCount()

                ' Enter clicks the tool without checking edit mode. The click count is raised
                ' first, as on entering edit mode.
                tool.OnToolClick()

                e.Handled = True

                ' Auto-dismissal of popup tools and menu item actions.
                '
                If tool.OwnerIsMenuInternal Then
                    ' A tool on a menu closes every open popup after the click.
                    Me.PopupManager.CloseAllPopups()
                End If
            End If

        End Sub

        Private Sub OnEditor_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
            ' Accessibility related enhancements
            ' Fire ToolKeyPress event at this level as well so that the edit box that's
            ' displayed doesn't stop the keys.
            '
            Dim args As New ToolKeyPressEventArgs(Me.ActiveTool, e.KeyChar)
            Me.FireEvent(ToolbarEventIds.ToolKeyPress, args)
            If args.Handled Then
                e.Handled = True
            End If
        End Sub

        Private Sub OnEditor_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
            ' Accessibility related enhancements
            ' Fire ToolKeyUp event at this level as well so that the edit box that's
            ' displayed doesn't stop the keys.
            '
            Dim args As New ToolKeyEventArgs(Me.ActiveTool, e.KeyData)
            Me.FireEvent(ToolbarEventIds.ToolKeyUp, args)
            If args.Handled Then
                e.Handled = True
            End If
        End Sub

        Private Sub OnEditor_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
            Dim editor As EmbeddableEditorBase = TryCast(sender, EmbeddableEditorBase)

            If (editor Is Nothing) Then
                Return

            End If

            If editor.ElementBeingEdited Is Nothing Then Return
            Dim tool As ToolBase = TryCast(editor.ElementBeingEdited.GetContext(GetType(ToolBase)), ToolBase)

            If (tool Is Nothing) Then
                Return
            End If

            tool.OnSelectionChanged()

        End Sub

        Private Sub OnEditor_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Dim editor As EmbeddableEditorBase = TryCast(sender, EmbeddableEditorBase)

            If (editor Is Nothing) Then
                Return
            End If

            Dim tool As ToolBase = TryCast(editor.ElementBeingEdited.GetContext(GetType(ToolBase)), ToolBase)
            If tool Is Nothing Then Return
            tool.OnValueChanged()
        End Sub

        ''' <summary>
        ''' Closed and Disposed both remove the window, so the first of the two takes it out of
        ''' FloatingWindows. Each handler detaches only itself.
        ''' </summary>
        Private Sub OnFloatingWindowClosed(ByVal sender As Object, ByVal e As EventArgs)
            Dim floatingForm As Form = TryCast(sender, Form)
            Me.FloatingWindows.Remove(floatingForm)
            If Not floatingForm Is Nothing Then
                RemoveHandler floatingForm.Closed, AddressOf Me.OnFloatingWindowClosed
            End If
        End Sub

        Private Sub OnFloatingWindowDisposed(ByVal sender As Object, ByVal e As EventArgs)
            Dim floatingForm As Form = TryCast(sender, Form)

            Me.FloatingWindows.Remove(floatingForm)
            If Not floatingForm Is Nothing Then
                RemoveHandler floatingForm.Disposed, AddressOf Me.OnFloatingWindowDisposed
            End If
        End Sub

        Private Sub OnFormActivated(ByVal sender As Object, ByVal e As EventArgs)
            ' Any edit in progress is ended before the floating windows and the task pane are
            ' refreshed.
            Me.ForceExitEditMode(True)

            ' BR11604
            ' Only do this if we are not a child of another manager.
            ' 
            If Me.mdiParentManager Is Nothing Then
                ' A child manager leaves its floating windows to the parent manager.
                Me.ShowFloatingWindows(Me.Visible)
            End If

            Me.VerifyActiveTaskPaneToolbar()
            Me.InvalidateActiveTaskPaneToolbar()
        End Sub

        Private Sub OnFormLocationChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' While the message filter is active, or for a child manager, moving the form leaves
            ' open popups alone.
            If Not Me.messageFilterActive AndAlso Me.mdiParentManager Is Nothing Then
                Me.PopupManager.CloseAllPopups()
            End If
        End Sub

        Private Sub OnFormSizeChanged(ByVal sender As Object, ByVal e As EventArgs)
            If Not Me.messageFilterActive AndAlso Me.mdiParentManager Is Nothing Then
                Me.PopupManager.CloseAllPopups()
            End If

            Dim resizedForm As Form = TryCast(sender, Form)
            ' Floating windows react only to a change of WindowState, not to every resize.
            ' Resizing within Normal leaves them alone. Minimizing hides them, and restoring shows
            ' them only when the form is active.
            If Not resizedForm Is Nothing AndAlso Me.cachedFormWindowState <> resizedForm.WindowState Then
                Me.cachedFormWindowState = resizedForm.WindowState

                ' If the form has been minimized or the form is hidden then hide
                ' all the floating windows.
                '
                If Not resizedForm.Visible OrElse (resizedForm.WindowState = FormWindowState.Minimized) Then
                    Me.ShowFloatingWindows(False)
                Else
                    ' UWT13
                    ' Show the floating windows only if the form is active.
                    '
                    If Me.IsFormActive Then
                        Me.ShowFloatingWindows(True)
                    End If
                End If
            End If
        End Sub


#End Region

    End Class

End Namespace
