' Lets a designer edit the contents of popup menus owned by an UltraToolbarsManager. A combo lists
' the manager's popup menus, one list shows the tools of the selected menu with separator rows
' between groups, and another lists the tools that can be added. Drops on the menu list edit the
' selected menu's Tools collection directly: a drag that started inside that list moves one tool,
' and any other drag carrying an object array copies tools in. After each edit, the menu list is
' rebuilt from the collection. The QueryContinueDrag handlers keep two flags that tell the drag
' handlers which kind of drag is running, and the Friend methods let outside code resync the lists
' when tools are created or deleted.
Imports System.Windows.Forms
Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.IGControls

Namespace Infragistics.Win.UltraWinToolbars.Design

    Friend Class PopupMenuDesignerControl
        Inherits UserControl

        ''' <summary>
        ''' Extra pixels added below the measured height of the wrapped instruction text when the
        ''' label is resized.
        ''' </summary>
        Private Const PaddingBelowInstructions As Integer = 8

        ''' <summary>
        ''' Source for all three lists; its PopupManager is also told to close popups when a drag
        ''' starts.
        ''' </summary>
        Private toolbarBeingDesigned As UltraToolbarsManager
        ''' <summary>
        ''' Used to show a tool's context menu and passed to the new-menu dialog.
        ''' </summary>
        Private customizer As IToolbarCustomizer

        ''' <summary>
        ''' True only while the base OnResize runs, so OnLayout can tell layouts caused by a resize
        ''' from other layouts.
        ''' </summary>
        Private isResizing As Boolean = False
        ''' <summary>
        ''' Control width at the last resize-driven layout; while it is zero, OnLayout falls back to
        ''' splitting the width in half.
        ''' </summary>
        Private lastWidth As Integer = 0

        Public Sub New(ByVal customizer As IToolbarCustomizer, ByVal toolbarBeingDesigned As UltraToolbarsManager)
            Me.InitializeComponent()

            Me.toolbarBeingDesigned = toolbarBeingDesigned
            Me.customizer = customizer

            Me.InitializeDialogStrings()
        End Sub

#Region "Overrides"

        ''' <summary>
        ''' The previous flag value is saved and restored instead of being reset to False, so a
        ''' nested resize keeps the outer state, and Finally restores it even if the base call
        ''' throws.
        ''' </summary>
        Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
            Dim originalIsResizing As Boolean = Me.isResizing
            Me.isResizing = True
            Try
                MyBase.OnResize(e)
            Finally
                Me.isResizing = originalIsResizing
            End Try
        End Sub


        ''' <summary>
        ''' On a resize, keeps pnlMenuTools at the same fraction of the control's width. Example:
        ''' the last width was 400 and the panel was 200, so the ratio is 0.5; at a new width of 600
        ''' the panel becomes 300.
        ''' </summary>
        Protected Overrides Sub OnLayout(ByVal e As System.Windows.Forms.LayoutEventArgs)
            If Me.isResizing Then
                Dim lw As Integer = Me.lastWidth
                ' Layout is suspended while the panel width changes, and ResumeLayout(True) then
                ' runs the pending layout once.
                Me.SuspendLayout()
                Dim ratio As Decimal = 0.5D
                If lw <> 0 Then
                    ratio = CType((CType(Me.pnlMenuTools.Width, Decimal) / CType(lw, Decimal)), Decimal)
                End If

                ' Clamping to at least 1 keeps the ratio from falling to zero, which would
                ' otherwise hold the panel at zero width on every later resize.
                Me.pnlMenuTools.Width = Math.Max(CInt(Math.Truncate(CType((Me.Width * ratio), Decimal))), 1)

                Me.lastWidth = Me.Width
                Me.ResumeLayout(True)
            End If

            MyBase.OnLayout(e)
        End Sub

#End Region 'Overrides

#Region "Properties"
        ''' <summary>
        ''' Nothing when the combo has no selection or the wrapped tool is not a PopupMenuTool.
        ''' </summary>
        Private ReadOnly Property SelectedMenu() As PopupMenuTool
            Get
                Dim wrapper As ToolWrapper = CType(Me.cboPopupMenus.SelectedItem, ToolWrapper)
                If Not wrapper Is Nothing Then
                    Return TryCast(wrapper.Tool, PopupMenuTool)
                End If

                Return Nothing
            End Get
        End Property


        ''' <summary>
        ''' Casts the selected row without a type check; separator rows also return their wrapper's
        ''' Tool.
        ''' </summary>
        Private ReadOnly Property SelectedToolInMenu() As ToolBase
            Get
                If Me.lstMenuTools.SelectedItem Is Nothing Then
                    Return Nothing
                End If

                Return CType(Me.lstMenuTools.SelectedItem, ToolWrapper).Tool
            End Get
        End Property

#End Region 'Properties

#Region "Event handlers"

        ''' <summary>
        ''' Fills the combo and the available list; the menu list starts empty because no menu is
        ''' selected yet.
        ''' </summary>
        Private Sub PopupMenuDesignerControl_Load(ByVal sender As Object, ByVal e As System.EventArgs)
            Me.ResetPopupMenuList()
            Me.ResetMenuToolsList(Nothing)
            Me.ResetAvailableToolsList()
        End Sub

        ''' <summary>
        ''' Owner-draw for any list or combo wired to it; drawing uses the sender's own font and the
        ''' manager's appearance data.
        ''' </summary>
        Private Sub OnDrawTool(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs)
            DesignerUtilities.ProcessDrawItem(Me.toolbarBeingDesigned, CType(sender, Control).Font, sender, e)
        End Sub

        Private Sub OnMeasureTool(ByVal sender As Object, ByVal e As System.Windows.Forms.MeasureItemEventArgs)
            DesignerUtilities.ProcessMeasureItem(Me.toolbarBeingDesigned, CType(sender, Control).Font, sender, e)
        End Sub

        ''' <summary>
        ''' Rebuilds the menu list for the new menu, and rebuilds the available list as well when
        ''' OnNewToolCreated has flagged it.
        ''' </summary>
        Private Sub cboPopupMenus_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Me.ResetMenuToolsList(Me.SelectedMenu)
            If Me.refreshAvailableToolsRequired Then
                Me.ResetAvailableToolsList()
            End If
        End Sub

        ''' <summary>
        ''' With no menu selected, nothing can be dropped. Only object-array data gets an effect;
        ''' other formats keep the default effect.
        ''' </summary>
        Private Sub lstMenuTools_DragOver(ByVal sender As Object, ByVal e As DragEventArgs)


            If Me.SelectedMenu Is Nothing Then
                e.Effect = DragDropEffects.None
                Return
            End If


            Dim dataFormats As Object() = e.Data.GetFormats()

            If e.Data.GetDataPresent(GetType(Object())) Then
                If Me.isDraggingWithinMenuList Then
                    Dim lb As IGListBox = TryCast(sender, IGListBox)
                    Dim pt As Point = lb.PointToClient(New Point(e.X, e.Y))

                    Dim index As Integer = lb.CalculateInsertionIndex(pt)

                    ' A move is refused where it would not change the order: at the dragged row's
                    ' own index, directly below it, or at the end (-1) when the last row is
                    ' dragged. Example: with row 3 selected, insertion indexes 3 and 4 give None.
                    If index = lb.SelectedIndex _
                        OrElse index = lb.SelectedIndex + 1 _
                        OrElse (index = -1 AndAlso lb.SelectedIndex = lb.Items.Count - 1) Then
                        e.Effect = DragDropEffects.None
                        Return
                    End If

                    e.Effect = DragDropEffects.Move
                Else
                    e.Effect = DragDropEffects.Copy
                End If
            End If
        End Sub

        ''' <summary>
        ''' Applies a drop to the selected menu's Tools collection, then rebuilds the list. List
        ''' rows include separators but collection positions do not, so both branches convert a row
        ''' index into a tool position.
        ''' </summary>
        Private Sub lstMenuTools_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs)
            Dim draggedItems As Object() = TryCast(e.Data.GetData(GetType(Object())), Object())
            Dim currentMenu As PopupMenuTool = Me.SelectedMenu
            If draggedItems Is Nothing OrElse currentMenu Is Nothing Then
                Return
            End If


            Dim listTarget As IGListBox = Me.lstMenuTools
            ' A negative insertion index means the drop landed past the last row, so it is treated
            ' as an append.
            Dim insertAt As Integer = listTarget.CurrentInsertionIndex
            If insertAt < 0 Then
                insertAt = listTarget.Items.Count
            End If
            ' Get the new insertion index so we can keep the correct selection after the insert
            Dim newInsertionIndex As Integer = insertAt

            ' Check to see if move or copy
            Dim moving As Boolean = False

            ' In FX 3.5, IGListBox.Items.Contains is checking that the ReferenceEquals(item, o), which means
            ' it is checking for the exact same object instance, but it wasn't doing this in FX 2.0. Therefore
            ' this fails in FX 3.5. To simulate the code in FX 2.0, we must directly create a loop and compare
            ' the items.
            For Each draggedObject As Object In draggedItems

                If listTarget.Items.Contains(draggedObject) Then
                    moving = True
                End If
            Next

            If moving Then
                ' Only single-item moves are handled; a multi-item drag that includes a row
                ' already in the list drops nothing.
                If draggedItems.Length > 1 Then
                    Return
                End If

                ' Get starting index
                Dim selIndex As Integer = listTarget.SelectedIndex
                ' A move assumes the dragged item is the selected row.
                Dim selectedItem As ToolWrapper = CType(listTarget.Items(selIndex), ToolWrapper)

                ' The code treats a separator row directly above a tool as meaning that tool
                ' starts a group. When that tool is moved away, the flag passes to the row below
                ' it so the group break stays in place.
                Dim firstInGroup As Boolean = (selIndex <> 0 AndAlso CType(listTarget.Items(selIndex - 1), ToolWrapper).IsSeparator)
                If firstInGroup Then
                    selectedItem.Tool.InstanceProps.IsFirstInGroup = False
                    If selIndex < listTarget.Items.Count - 1 Then
                        CType(listTarget.Items(selIndex + 1), ToolWrapper).Tool.InstanceProps.IsFirstInGroup = True
                    End If
                End If

                ' When the drop lands right under a separator, the tool now at that row gives up
                ' its group-start flag to the moved tool.
                Dim moveFirstInGroup As Boolean = (insertAt <> 0 AndAlso CType(listTarget.Items(insertAt - 1), ToolWrapper).IsSeparator)
                Dim moveTool As ToolWrapper = If((insertAt = listTarget.Items.Count), Nothing, CType(listTarget.Items(insertAt), ToolWrapper))
                If moveFirstInGroup Then
                    moveTool.Tool.InstanceProps.IsFirstInGroup = False
                    selectedItem.Tool.InstanceProps.IsFirstInGroup = True
                End If

                ' Calc the correct insertion index
                Dim index As Integer = 0
                Dim i As Integer = 0

                ' Counts the non-separator rows above moveTool to get its collection position.
                ' Example: for rows [A, sep, B, C] with moveTool C at row 3, the result is 2. When
                ' moveTool is Nothing, the loop runs to the end and gives the tool count.
                Do While i < listTarget.Items.Count
                    Dim w As ToolWrapper = TryCast(listTarget.Items(i), ToolWrapper)
                    If w Is moveTool Then
                        Exit Do
                    End If

                    If Not w.IsSeparator Then
                        index += 1
                    End If
                    i += 1
                Loop

                currentMenu.Tools.Remove(selectedItem.Tool)

                ' Removing the tool shifts every later position down by one. Example: moving A
                ' (row 0) in front of C at row 3 gives index 2, which drops to 1 after the
                ' removal, so the order becomes B, A, C.
                If insertAt > selIndex Then
                    index -= 1
                    ' Decrement the new insertion index when moving items so we can keep the correct item selected
                    newInsertionIndex -= 1
                End If

                currentMenu.Tools.InternalInsertAt(selectedItem.Tool, index, False)
            Else
                ' We are copying. Figure out if the TO INDEX is separated...
                Dim firstInGroup As Boolean = (insertAt <> 0 AndAlso CType(listTarget.Items(insertAt - 1), ToolWrapper).IsSeparator)
                Dim moveTool As ToolWrapper = If((insertAt = listTarget.Items.Count), Nothing, CType(listTarget.Items(insertAt), ToolWrapper))
                If firstInGroup Then
                    moveTool.Tool.InstanceProps.IsFirstInGroup = False
                    insertAt -= 1
                End If

                ' Calculate the index
                Dim index As Integer = insertAt
                ' Subtracts the separator rows above the insertion point. Example: for rows [A,
                ' sep, B] with a drop at row 2, insertAt becomes 1 and index stays 1, so the copy
                ' goes between A and B and starts the group.
                For i As Integer = 0 To insertAt - 1
                    Dim wrapper As ToolWrapper = TryCast(listTarget.Items(i), ToolWrapper)
                    If wrapper.IsSeparator Then
                        index -= 1
                    End If
                Next i


                Dim first As Boolean = firstInGroup

                ' Entries that are not ToolWrappers are skipped. Each copy goes right after the
                ' previous one, and only the first copy is marked as a group start; the returned
                ' position is used to reach the inserted instance.
                For Each obj As Object In draggedItems
                    Dim dragTool As ToolWrapper = TryCast(obj, ToolWrapper)
                    If dragTool IsNot Nothing Then
                        Dim addedTool As Int32 = currentMenu.Tools.InternalInsertAt(dragTool.Tool, index, False)
                        If first Then
                            currentMenu.Tools(addedTool).InstanceProps.IsFirstInGroup = True
                            first = False
                        End If

                        index += 1
                    End If

                Next obj
            End If

            ' The rebuild runs inside BeginUpdate; the old scroll position and the drop row are
            ' restored only if they still fit the new item count.
            Dim prevTopIndex As Integer = listTarget.TopIndex
            listTarget.BeginUpdate()
            Me.ResetMenuToolsList(currentMenu)

            If prevTopIndex <= listTarget.Items.Count Then
                listTarget.TopIndex = prevTopIndex

            End If

            If newInsertionIndex < listTarget.Items.Count Then
                listTarget.SelectedIndex = newInsertionIndex
            End If

            listTarget.EndUpdate() ' Need to make sure selection is visible again.

        End Sub

        ''' <summary>
        ''' On the first callback of a drag (flag still False), the drag is cancelled if no row is
        ''' selected or a separator is selected, and open popups are closed. The flag then stays
        ''' True until the drop or cancel, and DragOver reads it to choose Move over Copy.
        ''' </summary>
        Private Sub lstMenuTools_QueryContinueDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.QueryContinueDragEventArgs)
            If Not Me.isDraggingWithinMenuList Then
                Dim selectedItem As ToolWrapper = TryCast(Me.lstMenuTools.SelectedItem, ToolWrapper)
                If selectedItem Is Nothing OrElse selectedItem.IsSeparator Then
                    e.Action = DragAction.Cancel
                End If

                Me.toolbarBeingDesigned.PopupManager.CloseAllPopups()
            End If

            Select Case e.Action
                Case DragAction.Cancel, DragAction.Drop
                    Me.isDraggingWithinMenuList = False

                Case Else
                    Me.isDraggingWithinMenuList = True
            End Select
        End Sub ' lstMenuTools_QueryContinueDrag

        ''' <summary>
        ''' Right-click first selects the row under the pointer, with Math.Min keeping the index
        ''' below the item count. The context menu is shown only for real tools, at the screen
        ''' position of the mouse.
        ''' </summary>
        Private Sub lstMenuTools_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
            If e.Button = MouseButtons.Right Then
                Dim list As IGListBox = Me.lstMenuTools
                list.SelectedIndex = Math.Min(list.Items.Count - 1, list.IndexFromPoint(e.X, e.Y))

                Dim wrapper As ToolWrapper = TryCast(list.SelectedItem, ToolWrapper)
                If Not wrapper Is Nothing AndAlso Not wrapper.IsSeparator Then
                    Me.customizer.DisplayToolContextMenu(wrapper.Tool, Control.MousePosition)
                End If
            End If
        End Sub ' lstMenuTools_MouseUp

        ''' <summary>
        ''' Same flag pattern for drags from the available list: popups are closed once, on the
        ''' first callback of each drag.
        ''' </summary>
        Private Sub lstAvailableTools_QueryContinueDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.QueryContinueDragEventArgs)
            If Not Me.isDraggingFromToolList Then
                Me.toolbarBeingDesigned.PopupManager.CloseAllPopups()
            End If

            Select Case e.Action
                Case DragAction.Cancel, DragAction.Drop
                    Me.isDraggingFromToolList = False

                Case Else
                    Me.isDraggingFromToolList = True
            End Select
        End Sub

        ''' <summary>
        ''' Opens the new-tool dialog set up for the popup-menu tool id, shown through
        ''' DesignerUtilities.
        ''' </summary>
        Private Sub btnNewMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim dlg As New CustomizeDialogNewTool(Me.toolbarBeingDesigned, Me.customizer, String.Empty, False, False, False, UltraToolbarsManager.POPUPMENU_TOOLID, True)
            DesignerUtilities.ShowDialog(Me.toolbarBeingDesigned, dlg, True)
        End Sub

        ''' <summary>
        ''' Double-clicking a popup-menu tool inside the current menu selects that submenu in the
        ''' combo. The lookup uses logical comparison, so another instance of the same logical tool
        ''' also matches.
        ''' </summary>
        Private Sub lstMenuTools_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim cursor As Point = Control.MousePosition
            Dim listBox As IGListBox = TryCast(sender, IGListBox)
            If listBox IsNot Nothing AndAlso listBox.IsHandleCreated Then

                cursor = listBox.PointToClient(cursor)
                Dim index As Integer = listBox.IndexFromPoint(cursor)
                If index >= 0 AndAlso index < listBox.Items.Count Then

                    Dim wrapper As ToolWrapper = TryCast(listBox.Items(index), ToolWrapper)
                    If wrapper IsNot Nothing Then

                        If TypeOf wrapper.Tool Is PopupMenuTool Then

                            Dim indexFoundInCombo As Integer = Me.IndexOfTool(Me.cboPopupMenus.Items, wrapper.Tool, True, True)

                            If indexFoundInCombo >= 0 Then
                                Me.cboPopupMenus.SelectedIndex = indexFoundInCombo

                            End If

                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Sizes the instructions label to fit its text wrapped at the panel's client width, plus
        ''' padding. The cached Graphics is released in Finally even if measuring fails.
        ''' </summary>
        Private Sub pnlAvailableTools_Resize(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim label As Label = Me.lblToolInstructions
            Dim gr As Graphics = DrawUtility.GetCachedGraphics(label)
            Try
                Dim size As Size = System.Drawing.Size.Ceiling(DrawUtility.MeasureString(gr, label.Text, label.Font, Me.pnlAvailableTools.ClientSize.Width))
                label.Height = size.Height + PaddingBelowInstructions
            Finally
                DrawUtility.ReleaseCachedGraphics(gr)
            End Try
        End Sub

#End Region 'Event handlers

#Region "Methods"

        ''' <summary>
        ''' Called from outside when a tool is created. New popup menus are added to the combo and
        ''' selected, which rebuilds the menu list.
        ''' </summary>
        Friend Sub OnNewToolCreated(ByVal tool As ToolBase)
            ' If it is a popup menu tool, add it to the combo
            If TypeOf tool Is PopupMenuTool Then
                ' The combo is sorted once it has items, so Add returns the sorted position of the
                ' new entry, and that position is selected.
                Me.cboPopupMenus.SelectedIndex = Me.cboPopupMenus.Items.Add(New ToolWrapper(tool, False))
                Me.ResetMenuToolsList(Me.SelectedMenu)
            End If

            ' If the new tool is not a popup menu and there is no selected menu
            ' then reset the available tool list when the popup menu selection changes
            If Me.SelectedMenu Is Nothing Then
                ' With no menu selected, the available list is flagged to be rebuilt on the next
                ' combo change.
                Me.refreshAvailableToolsRequired = True
            End If

            ' The tool is appended only if it can appear on menus and on the selected menu, which
            ' may be Nothing.
            If tool.IsVisibleOnMenus AndAlso tool.IsVisibleOnMenu(Me.SelectedMenu) Then
                Me.lstAvailableTools.Items.Add(New ToolWrapper(tool, False))
            End If

        End Sub

        ''' <summary>
        ''' Rebuilds the menu list while keeping the user's place. A combo selection is forced first
        ''' when one is possible, and the previous tool is found again by reference.
        ''' </summary>
        Friend Sub RefreshLists()
            If Me.cboPopupMenus.SelectedIndex < 0 AndAlso Me.cboPopupMenus.Items.Count > 0 Then
                Me.cboPopupMenus.SelectedIndex = 0
            End If

            ' Remember everything... selected menu, sel menu tool item and stuff...
            Dim selToolInMenu As ToolBase = Me.SelectedToolInMenu, selMenuIndex As Integer = Me.lstMenuTools.SelectedIndex
            Me.lstMenuTools.BeginUpdate()
            Dim topIndex As Integer = Me.lstMenuTools.TopIndex

            Me.ResetMenuToolsList(Me.SelectedMenu)

            If selToolInMenu IsNot Nothing Then
                Me.lstMenuTools.SelectedIndex = Me.IndexOfTool(Me.lstMenuTools.Items, selToolInMenu)
            End If

            ' If the tool is gone, the old row index is clamped instead. Example: row 7 was
            ' selected and the list now has 5 rows, so row 4 is selected.
            If Me.lstMenuTools.SelectedIndex < 0 AndAlso Me.lstMenuTools.Items.Count > 0 Then
                Me.lstMenuTools.SelectedIndex = Math.Min(selMenuIndex, Me.lstMenuTools.Items.Count - 1)
            End If

            If topIndex >= 0 AndAlso topIndex < Me.lstMenuTools.Items.Count Then
                Me.lstMenuTools.TopIndex = topIndex
            End If

            Me.lstMenuTools.EndUpdate()
        End Sub

        ''' <summary>
        ''' Rebuilds all three lists, then reselects the previous menu and tool by reference; a tool
        ''' that no longer exists gives index -1.
        ''' </summary>
        Friend Sub Reset()
            Dim selMenu As PopupMenuTool = Me.SelectedMenu, selToolInMenu As ToolBase = Me.SelectedToolInMenu


            Me.ResetAvailableToolsList()
            Me.ResetPopupMenuList()

            Me.cboPopupMenus.SelectedIndex = Me.IndexOfTool(Me.cboPopupMenus.Items, CType(selMenu, ToolBase))
            Me.ResetMenuToolsList(Me.SelectedMenu)

            Me.lstMenuTools.SelectedIndex = Me.IndexOfTool(Me.lstMenuTools.Items, selToolInMenu)
        End Sub

        ''' <summary>
        ''' Removes wrappers that match the deleted tool logically, adjusting each selection, then
        ''' rebuilds the menu list for whatever menu is now selected.
        ''' </summary>
        Friend Sub OnToolDeleted(ByVal tool As ToolBase)
            Me.lstAvailableTools.SelectedIndex = Me.RemoveToolFromList(Me.lstAvailableTools.Items, tool, Me.lstAvailableTools.SelectedIndex, True)
            Me.cboPopupMenus.SelectedIndex = Me.RemoveToolFromList(Me.cboPopupMenus.Items, tool, Me.cboPopupMenus.SelectedIndex, True)
            Me.ResetMenuToolsList(Me.SelectedMenu)

        End Sub

        ''' <summary>
        ''' Fills the combo with only the popup-menu tools that are not task-pane tools; sorting is
        ''' turned on only when the combo has items.
        ''' </summary>
        Private Sub ResetPopupMenuList()
            Me.cboPopupMenus.Items.Clear()
            DesignerUtilities.AddCollectionToolsToList(Me.toolbarBeingDesigned.Tools, _
                                                 Me.cboPopupMenus.Items, _
                                                 Nothing, _
                                                 False, _
                                                 False, _
                                                 False, _
                                                 GetType(PopupMenuTool), False, False, False, True, _
                                                 TaskPaneFilterMode.OnlyIncludeNonTaskPaneTools)
            If Me.cboPopupMenus.Items.Count > 0 Then
                Me.cboPopupMenus.Sorted = True
            End If
        End Sub


        ''' <summary>
        ''' Refills the list of tools that can be dropped into a menu, skipping task-pane tools;
        ''' sorting is turned on only when there are items.
        ''' </summary>
        Private Sub ResetAvailableToolsList()
            Me.lstAvailableTools.BeginUpdate()
            Me.lstAvailableTools.Items.Clear()

            DesignerUtilities.AddCollectionToolsToList(Me.toolbarBeingDesigned.Tools, _
                                                 Me.lstAvailableTools.Items, _
                                                 Nothing, _
                                                 False, _
                                                 False, _
                                                 False, _
                                                 Nothing, True, False, False, TaskPaneFilterMode.OnlyIncludeNonTaskPaneTools)
            If Me.lstAvailableTools.Items.Count > 0 Then
                Me.lstAvailableTools.Sorted = True
            End If

            Me.lstAvailableTools.EndUpdate()
        End Sub ' ResetAvailableToolsList


        ''' <summary>
        ''' Clears the menu list and, when a menu is given, fills it from that menu's own Tools
        ''' collection. Passing Nothing leaves the list empty.
        ''' </summary>
        Private Sub ResetMenuToolsList(ByVal menu As PopupMenuTool)
            Me.lstMenuTools.BeginUpdate()
            Me.lstMenuTools.Items.Clear()

            If menu IsNot Nothing Then
                DesignerUtilities.AddCollectionToolsToList(menu.Tools, _
                    Me.lstMenuTools.Items, _
                    Nothing, _
                    True, _
                    False, _
                        False, _
                        Nothing, False, False, False, TaskPaneFilterMode.OnlyIncludeNonTaskPaneTools)


            End If
            Me.lstMenuTools.EndUpdate()
        End Sub 'ResetMenuToolsList


        ''' <summary>
        ''' Removes the first match and returns the selection index that keeps pointing at the same
        ''' item. Example: selected 3 and removed 1 gives 2; removing the selected row 3 keeps 3,
        ''' clamped to Count - 1; an emptied list gives -1.
        ''' </summary>
        Private Function RemoveToolFromList(ByVal list As IList, ByVal tool As ToolBase, ByVal selectedIndex As Integer, ByVal logicalComparison As Boolean) As Integer
            Dim index As Integer = Me.IndexOfTool(list, tool, True, logicalComparison)
            If index >= 0 Then
                list.RemoveAt(index)

                If index < selectedIndex Then
                    selectedIndex -= 1
                End If
            End If

            Return Math.Min(selectedIndex, list.Count - 1)
        End Function 'RemoveToolFromList

        ''' <summary>
        ''' Reference comparison with separators skipped.
        ''' </summary>
        Private Function IndexOfTool(ByVal list As IList, ByVal tool As ToolBase) As Integer
            Return Me.IndexOfTool(list, tool, True, False)
        End Function 'IndexOfTool

        ''' <summary>
        ''' Returns the first matching row, or -1 for a Nothing or empty list or when nothing
        ''' matches. Logical comparison uses IsSameLogicalTool; otherwise the tool instance must be
        ''' identical.
        ''' </summary>
        Private Function IndexOfTool(ByVal list As IList, ByVal tool As ToolBase, ByVal skipSeparator As Boolean, ByVal logicalComparison As Boolean) As Integer

            If list IsNot Nothing AndAlso list.Count > 0 Then
                For i As Integer = 0 To list.Count - 1
                    Dim wrapper As ToolWrapper = TryCast(list(i), ToolWrapper)
                    If wrapper IsNot Nothing _
                        AndAlso wrapper.Tool IsNot Nothing _
                        AndAlso Not (skipSeparator AndAlso wrapper.IsSeparator) Then

                        If logicalComparison AndAlso wrapper.Tool.IsSameLogicalTool(tool) Then
                            Return i
                        ElseIf (Not logicalComparison) AndAlso wrapper.Tool Is tool Then
                            Return i
                        End If
                    End If
                Next i
            End If

            Return -1
        End Function 'IndexOfTool

        ''' <summary>
        ''' Selects the given menu, or falls back to the first entry when it is not in the combo.
        ''' </summary>
        Private Sub SelectMenuToolInCombo(ByVal tool As PopupMenuTool)
            Dim index As Integer = Me.IndexOfTool(Me.cboPopupMenus.Items, CType(tool, ToolBase))
            If index >= 0 Then
                Me.cboPopupMenus.SelectedIndex = index
            ElseIf Me.cboPopupMenus.Items.Count > 0 Then
                Me.cboPopupMenus.SelectedIndex = 0
            End If
        End Sub

        ''' <summary>
        ''' Loads the captions from localized resources by key.
        ''' </summary>
        Private Sub InitializeDialogStrings()
            Me.btnNewMenu.Text = SR.GetString("PopupMenuDesigner_NewMenu")
            Me.lblAvailableTools.Text = SR.GetString("PopupMenuDesigner_AvailableTools")
            Me.lblToolInstructions.Text = SR.GetString("PopupMenuDesigner_Instructions")
            Me.lblMenuTools.Text = SR.GetString("PopupMenuDesigner_CurrentMenu")

        End Sub

#End Region 'Methods

#Region "Data"

        ''' <summary>
        ''' True from the first QueryContinueDrag of a drag in the menu list until it drops or
        ''' cancels.
        ''' </summary>
        Private isDraggingWithinMenuList As Boolean = False
        ''' <summary>
        ''' The same lifetime as above, for drags from the available list.
        ''' </summary>
        Private isDraggingFromToolList As Boolean = False
        ''' <summary>
        ''' Set by OnNewToolCreated; read when the combo selection changes.
        ''' </summary>
        Private refreshAvailableToolsRequired As Boolean

#End Region 'Data


    End Class 'PopupMenuDesignerControl
End Namespace
