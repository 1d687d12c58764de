' Shows a dialog for rearranging the tools inside one menu-bar popup or one toolbar. On load, two
' combo boxes are filled. ProcessTools walks the tool tree depth-first and uses a StackEx to build
' each entry's display path. The enabled combo decides which ToolsHolder feeds LoadToolsList,
' which rebuilds lstTools and then refreshes the buttons. Each add, delete, move or reset changes
' the underlying ToolsCollection, reloads the list and then restores a selection. Modify Selection
' hands off to the owner CustomizeDialog's context menu and listens for its closed and clicked
' events until this dialog closes.
#Region "Imports statements"

Imports System.Text
Imports System.ComponentModel
Imports Infragistics.Win.UltraWinToolbars.Design
Imports System.ComponentModel.Design

Imports Infragistics.Win.IGControls

#End Region

Namespace Infragistics.Win.UltraWinToolbars

	''' <summary>
	''' Only one combo is expected to be enabled at a time. The two option buttons switch between
	''' them, and every lookup below checks the menu-bar combo before the toolbar combo.
	''' </summary>
	Public Class CustomizeDialogRearrangeCommands
        Private toolbarsManager As UltraToolbarsManager = Nothing
        ''' <summary>
        ''' Owning dialog; it supplies the tool context menu used by Modify Selection and the events
        ''' this dialog subscribes to.
        ''' </summary>
        Private ownerCustomizeDialog As CustomizeDialog = Nothing
        ''' <summary>
        ''' Records whether the owner's context-menu events are hooked, so they are attached at most
        ''' once and detached only if they were attached.
        ''' </summary>
        Private hookedCustomizeDialogContextMenuClosedOrClickedEvent As Boolean = False
        ''' <summary>
        ''' Tool whose context menu was last opened from Modify Selection; after the menu closes,
        ''' its row is found again so it stays selected across the reload.
        ''' </summary>
        Private modifySelectionTool As ToolBase = Nothing

        Public Sub New(ByVal toolbarsManager As UltraToolbarsManager, ByVal customizeDialog As CustomizeDialog)
            MyBase.New()

            '
            ' Required for Win Form Designer support
            '
            Me.InitializeComponent()

            Me.toolbarsManager = toolbarsManager
            Me.ownerCustomizeDialog = customizeDialog

            Me.InitializeDialogStrings()

            ' The box settings below leave the control box on and maximize and minimize off, so
            ' the fixed dialog shows only a close button.
            Me.MaximizeBox = True
            Me.MinimizeBox = True
            Me.ControlBox = True
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False

        End Sub 'New

        ''' <summary>
        ''' Detaches from the owner's events so the owner no longer calls back into this dialog once
        ''' it is closed.
        ''' </summary>
        Protected Overrides Sub OnClosed(ByVal e As System.EventArgs)
            MyBase.OnClosed(e)

            If Me.hookedCustomizeDialogContextMenuClosedOrClickedEvent Then
                RemoveHandler Me.ownerCustomizeDialog.OnToolContextMenuClosed, AddressOf OnToolContextMenuClosedOrClicked
                RemoveHandler Me.ownerCustomizeDialog.OnToolContextMenuClicked, AddressOf OnToolContextMenuClosedOrClicked
                Me.hookedCustomizeDialogContextMenuClosedOrClickedEvent = False
            End If
        End Sub

        Private Sub InitializeDialogStrings()
            Me.Text = SR.GetString("CustomizeDlgRearrangeCommands_Title")

            Me.lblChoose.Text = SR.GetString("CustomizeDlgRearrangeCommands_Choose")
            Me.opMenuBar.Text = SR.GetString("CustomizeDlgRearrangeCommands_MenuBar")
            Me.opToolbar.Text = SR.GetString("CustomizeDlgRearrangeCommands_Toolbar")
            Me.lblCommands.Text = SR.GetString("CustomizeDlgRearrangeCommands_Commands")


            Me.cmdAdd.Text = SR.GetString("CustomizeDlgRearrangeCommands_Add")
            Me.cmdDelete.Text = SR.GetString("CustomizeDlgRearrangeCommands_Delete")
            Me.cmdMoveUp.Text = SR.GetString("CustomizeDlgRearrangeCommands_MoveUp")
            Me.cmdMoveDown.Text = SR.GetString("CustomizeDlgRearrangeCommands_MoveDown")
            Me.cmdModifySelection.Text = SR.GetString("CustomizeDlgRearrangeCommands_ModifySelection")

            Me.cmdReset.Text = SR.GetString("CustomizeDlgRearrangeCommands_Reset")
            Me.cmdClose.Text = SR.GetString("CustomizeDlgRearrangeCommands_Close")
        End Sub


        ''' <summary>
        ''' Only main-menu-bar toolbars are read, and the toolbar itself is not pushed or listed.
        ''' Each entry is one of its popup menus, so paths start at a top-level menu.
        ''' </summary>
        Private Sub LoadMenubarCombo()
			Dim path As New StackEx()
			For Each toolbar As UltraToolbar In Me.toolbarsManager.Toolbars
				If toolbar.IsMainMenuBar Then Me.ProcessTools(toolbar.Tools, path, Me.coMenubar)
			Next toolbar
			If Me.coMenubar.Items.Count > 0 Then Me.coMenubar.SelectedIndex = 0
		End Sub 'LoadMenubarCombo


		''' <summary>
		''' Lists each visible toolbar as an entry of its own. Only toolbars that are not the main
		''' menu bar also list their popup menus, because those menus already appear in the menu-bar
		''' combo. Push and Pop around each toolbar keep the shared path balanced.
		''' </summary>
		Private Sub LoadToolbarCombo()
			Dim path As New StackEx()

			Dim hld As ToolsHolder
			For Each toolbar As UltraToolbar In Me.toolbarsManager.Toolbars
				' If the toolbar is not visible, then don't show the context menu or a tool
				' for it in the list.
				'
				If toolbar.VisibleResolved Then
					path.Push(toolbar)

					hld = New ToolsHolder(toolbar, path.ToStringArray())

					Me.coToolbar.Items.Add(hld)

					If Not toolbar.IsMainMenuBar Then Me.ProcessTools(toolbar.Tools, path, Me.coToolbar)

					path.Pop()
				End If
			Next toolbar
			If Me.coToolbar.Items.Count > 0 Then Me.coToolbar.SelectedIndex = 0
		End Sub 'LoadToolbarCombo


		''' <summary>
		''' Routes to the enabled combo's selected holder. If neither combo is enabled or has a
		''' selection, nothing is reloaded and the buttons are not refreshed.
		''' </summary>
		Private Sub LoadToolsList()
			If Me.coMenubar.Enabled AndAlso Me.coMenubar.SelectedIndex > -1 Then
				Me.LoadToolsList(TryCast(Me.coMenubar.Items(Me.coMenubar.SelectedIndex), ToolsHolder))
				Return
			End If

			If Me.coToolbar.Enabled AndAlso Me.coToolbar.SelectedIndex > -1 Then Me.LoadToolsList(TryCast(Me.coToolbar.Items(Me.coToolbar.SelectedIndex), ToolsHolder))
		End Sub 'LoadToolsList


        ''' <summary>
        ''' A Nothing holder skips the rebuild but still refreshes the buttons. BeginUpdate and
        ''' EndUpdate bracket the clear-and-refill so the owner-drawn list repaints once.
        ''' </summary>
        Private Sub LoadToolsList(ByVal holder As ToolsHolder)
            If holder IsNot Nothing Then
                Me.lstTools.BeginUpdate()

                Me.lstTools.Items.Clear()

                Dim cat As New CategoryWrapper(SR.GetString("CustomizeCategoryAllCommands"), CategoryType.AllCommands)

                ' A holder wraps either a popup menu or a toolbar; the popup check comes first,
                ' and the Toolbar branch is only a fallback.
                If holder.PopupMenuTool IsNot Nothing Then
                    DesignerUtilities.AddCollectionToolsToList(holder.PopupMenuTool.Tools, Me.lstTools, cat, False, True)
                ElseIf holder.Toolbar IsNot Nothing Then
                    DesignerUtilities.AddCollectionToolsToList(holder.Toolbar.Tools, Me.lstTools, cat, False, True)
                End If

                If Me.lstTools.Items.Count > 0 Then Me.lstTools.SelectedIndex = 0

                Me.lstTools.EndUpdate()
            End If

            Me.SetButtonsEnabledStatus()
        End Sub 'LoadToolsList


		''' <summary>
		''' Recursive and depth-first. Each popup menu is pushed onto currentPath before its entry
		''' is built, so the entry's path includes itself. It is popped after its children are
		''' processed, so the stack is back to its entry state on return.
		''' </summary>
		Private Sub ProcessTools(ByVal tools As ToolsCollection, ByVal currentPath As StackEx, ByVal combo As ComboBox)
			For Each tool As ToolBase In tools
				If TypeOf tool Is PopupMenuTool Then
					Dim shouldSkip As Boolean = False

					Dim pmt As PopupMenuTool = TryCast(tool, PopupMenuTool)
					' Walks up the chain of owning menus and compares each ancestor's key with
					' this tool's key. Example: an instance of menu "File" nested somewhere under
					' "File" finds a matching ancestor and is skipped, which keeps the recursion
					' from looping through the same menu forever.
					Do While pmt IsNot Nothing AndAlso pmt.OwnerIsMenuInternal
						If pmt.OwningMenuInternal.Key = tool.Key Then
							shouldSkip = True
							Exit Do
						End If

						pmt = pmt.OwningMenuInternal
					Loop

					If Not shouldSkip Then
						currentPath.Push(tool)

						Dim hld As New ToolsHolder(tool, currentPath.ToStringArray())
						combo.Items.Add(hld)

						Me.ProcessTools(CType(tool, PopupMenuTool).Tools, currentPath, combo)
						currentPath.Pop()
					End If
				End If
			Next tool
		End Sub 'ProcessTools


		''' <summary>
		''' Add needs a selected container in the active combo. Delete and Modify need a selected
		''' row. The move buttons depend on the row position and on whether the row is a separator.
		''' </summary>
		Private Sub SetButtonsEnabledStatus()
			If (Me.coMenubar.Enabled AndAlso Me.coMenubar.SelectedIndex < 0) OrElse (Me.coToolbar.Enabled AndAlso Me.coToolbar.SelectedIndex < 0) Then
				Me.cmdAdd.Enabled = False
			Else
				Me.cmdAdd.Enabled = True
			End If

			Me.cmdModifySelection.Enabled = (Me.lstTools.SelectedIndex > -1)
			' Copied before Modify is narrowed further down, so Delete stays enabled for separator
			' rows. Deleting a separator removes only the group break.
			Me.cmdDelete.Enabled = Me.cmdModifySelection.Enabled

			' Row 0 has nothing above it. At row 1, a separator or a tool that starts a group
			' cannot move up. Example: SelectedIndex 0 disables the button, 1 with a separator
			' disables it, and 3 enables it.
			If Me.lstTools.SelectedIndex < 1 Then
				Me.cmdMoveUp.Enabled = False
			ElseIf Me.lstTools.SelectedIndex = 1 Then
				Dim curWrapper As ToolWrapper = Me.CurrentSelectedToolWrapper
				If curWrapper IsNot Nothing Then
					If Not curWrapper.IsSeparator AndAlso curWrapper.Tool.IsFirstInGroupResolved Then
						Me.cmdMoveUp.Enabled = False
					ElseIf curWrapper.IsSeparator Then
						Me.cmdMoveUp.Enabled = False
					Else
						Me.cmdMoveUp.Enabled = True
					End If
				Else
					Me.cmdMoveUp.Enabled = False
				End If
			Else
				Me.cmdMoveUp.Enabled = True
			End If

            Dim selectedWrapper As ToolWrapper = Me.CurrentSelectedToolWrapper

            ' The last row cannot move down. On the second-to-last row only a tool can; a
            ' separator there stays put. A SelectedIndex of -1 falls to the Else branch, leaving
            ' the button enabled unless the list has exactly one item.
            If Me.lstTools.SelectedIndex = (Me.lstTools.Items.Count - 1) Then
                Me.cmdMoveDown.Enabled = False
            ElseIf Me.lstTools.SelectedIndex = (Me.lstTools.Items.Count - 2) Then
                If selectedWrapper IsNot Nothing Then
                    If Not selectedWrapper.IsSeparator Then
                        Me.cmdMoveDown.Enabled = True
                    Else
                        Me.cmdMoveDown.Enabled = False
                    End If
                Else
                    Me.cmdMoveDown.Enabled = False
                End If
            Else
                Me.cmdMoveDown.Enabled = True
            End If

            ' Overrides the earlier assignment: Modify Selection is never offered for a separator
            ' row or when no row is selected.
            If selectedWrapper IsNot Nothing Then
                Me.cmdModifySelection.Enabled = Not selectedWrapper.IsSeparator
            Else
                Me.cmdModifySelection.Enabled = False
            End If
        End Sub 'SetButtonsEnabledStatus


		''' <summary>
		''' Returns the tools of the container chosen in the enabled combo. Returns Nothing when
		''' neither combo is enabled, when nothing is selected, or when the holder wraps neither a
		''' popup nor a toolbar.
		''' </summary>
		Private ReadOnly Property CurrentSelectedToolsCollection() As ToolsCollection
			Get
				Dim hld As ToolsHolder = Nothing

				If Me.coMenubar.Enabled Then
					If Me.coMenubar.SelectedIndex < 0 Then Return Nothing
					hld = TryCast(Me.coMenubar.Items(Me.coMenubar.SelectedIndex), ToolsHolder)
				ElseIf Me.coToolbar.Enabled Then
					If Me.coToolbar.SelectedIndex < 0 Then Return Nothing
					hld = TryCast(Me.coToolbar.Items(Me.coToolbar.SelectedIndex), ToolsHolder)
				Else
					Return Nothing
				End If

				If hld IsNot Nothing AndAlso hld.PopupMenuTool IsNot Nothing Then Return hld.PopupMenuTool.Tools
				If hld IsNot Nothing AndAlso hld.Toolbar IsNot Nothing Then Return hld.Toolbar.Tools

				Return Nothing
			End Get
		End Property 'CurrentSelectedToolsCollection


		Private ReadOnly Property CurrentSelectedTool() As ToolBase
			Get
                Dim wrapper As ToolWrapper = Me.CurrentSelectedToolWrapper

                If wrapper IsNot Nothing Then
                    Return wrapper.Tool
                Else
                    Return Nothing
                End If
            End Get
		End Property 'CurrentSelectedTool


		''' <summary>
		''' TryCast yields Nothing for list items that are not ToolWrapper instances, so callers
		''' must handle Nothing even when a row is selected.
		''' </summary>
		Private ReadOnly Property CurrentSelectedToolWrapper() As ToolWrapper
			Get
				If Me.lstTools.SelectedIndex < 0 Then Return Nothing
				Return TryCast(Me.lstTools.Items(Me.lstTools.SelectedIndex), ToolWrapper)
			End Get
		End Property


		''' <summary>
		''' The combos are filled before the buttons are set. Setting SelectedIndex inside the
		''' loaders raises SelectedIndexChanged, which fills the tool list only if that combo is
		''' already enabled.
		''' </summary>
		Private Sub CustomizeDialogRearrangeCommands_Load(ByVal sender As Object, ByVal e As EventArgs)
			Me.LoadMenubarCombo()
			Me.LoadToolbarCombo()

			Me.SetButtonsEnabledStatus()
		End Sub 'CustomizeDialogRearrangeCommands_Load


		''' <summary>
		''' Runs on both check and uncheck. It disables the other combo first, so the combo-first
		''' lookups route to the menu bar. It then calls the combo handler directly to reload the
		''' list, because the combo selection itself has not changed.
		''' </summary>
		Private Sub opMenuBar_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
			Me.coToolbar.Enabled = False
			Me.coMenubar.Enabled = True
			Me.coMenubar_SelectedIndexChanged(Me.coMenubar, New EventArgs())
		End Sub 'opMenuBar_CheckedChanged


		Private Sub opToolbar_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
			Me.coMenubar.Enabled = False
			Me.coToolbar.Enabled = True
			Me.coToolbar_SelectedIndexChanged(Me.coToolbar, New EventArgs())
		End Sub 'opToolbar_CheckedChanged


		Private Sub coMenubar_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
			If Me.coMenubar.Enabled AndAlso Me.coMenubar.SelectedIndex > -1 Then Me.LoadToolsList(TryCast(Me.coMenubar.Items(Me.coMenubar.SelectedIndex), ToolsHolder))
		End Sub 'coMenubar_SelectedIndexChanged


		Private Sub coToolbar_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
			If Me.coToolbar.Enabled AndAlso Me.coToolbar.SelectedIndex > -1 Then Me.LoadToolsList(TryCast(Me.coToolbar.Items(Me.coToolbar.SelectedIndex), ToolsHolder))
		End Sub 'coToolbar_SelectedIndexChanged


		''' <summary>
		''' Drawing and measuring of the owner-drawn tool list is delegated to DesignerUtilities,
		''' passing the manager so tools render with its settings.
		''' </summary>
		Private Sub lstTools_DrawItem(ByVal sender As Object, ByVal e As DrawItemEventArgs)
			DesignerUtilities.ProcessDrawItem(Me.toolbarsManager, Me, sender, e)
		End Sub 'lstTools_DrawItem


		Private Sub lstTools_MeasureItem(ByVal sender As Object, ByVal e As MeasureItemEventArgs)
			DesignerUtilities.ProcessMeasureItem(Me.toolbarsManager, Me, sender, e)
		End Sub 'lstTools_MeasureItem


		Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs)
			Me.Close()
		End Sub 'cmdClose_Click


		Private Sub lstTools_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
			Me.SetButtonsEnabledStatus()
		End Sub 'lstTools_SelectedIndexChanged


		''' <summary>
		''' Inserts the chosen tool at the selected tool's index in the collection, just before it,
		''' or at 0 when no tool is selected. If the selected tool is not found, IndexOf gives -1
		''' and nothing is inserted. After the reload the same row number is selected again.
		''' </summary>
		Private Sub cmdAdd_Click(ByVal sender As Object, ByVal e As EventArgs)
			Dim dlg As New CustomizeDialogAddCommand(Me.toolbarsManager)

			dlg.ShowDialog(Me)

			If dlg.DialogResult = DialogResult.OK Then
				If dlg.SelectedTool Is Nothing Then Return
				Dim tools As ToolsCollection = Me.CurrentSelectedToolsCollection

				If tools IsNot Nothing Then
					Dim curTool As ToolBase = Me.CurrentSelectedTool

					Dim selIx As Integer = If(curTool Is Nothing, 0, tools.IndexOf(curTool))

					If selIx > -1 Then
						Try
							Dim index As Integer = If(Me.lstTools.SelectedIndex >= 0, Me.lstTools.SelectedIndex, 0)

							tools.InternalInsertAt(dlg.SelectedTool, selIx, False)

							Me.LoadToolsList()

							Me.lstTools.SelectedIndex = index
						Catch ex As Exception
							If Me Is Nothing Then
								Throw ex
							End If
						End Try
					End If
				End If
			End If

			dlg.Dispose()
		End Sub 'cmdAdd_Click


		''' <summary>
		''' A separator row carries the tool that starts its group. Deleting the separator clears
		''' that tool's first-in-group flag and keeps the tool. Deleting a tool row removes the tool
		''' from the collection.
		''' </summary>
		Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim wrapper As ToolWrapper = Me.CurrentSelectedToolWrapper
            If wrapper Is Nothing Then Return

            Dim tool As ToolBase = Me.CurrentSelectedTool
            If tool Is Nothing Then Return

            If wrapper.IsSeparator Then
                Try
                    Dim selIndex As Integer = Me.lstTools.SelectedIndex

                    tool.CustomizedIsFirstInGroup = DefaultableBoolean.[False]

                    Me.LoadToolsList()

                    Me.lstTools.SelectedIndex = selIndex
                Catch ex As Exception
                    If (Me Is Nothing) Then
                        ' The exception is swallowed to avoid exposing a dialog to the users.
                        '
                        Throw ex
                    End If
                End Try

                Return
            Else
                Dim tools As ToolsCollection = Me.CurrentSelectedToolsCollection

                If tools IsNot Nothing Then
                    Dim selIndex As Integer = Me.lstTools.SelectedIndex

                    tools.Remove(tool)

                    Me.LoadToolsList()

                    ' Keeps the selection at the same row, clamped to the new end. Example: with 5
                    ' rows, deleting row 4 leaves 4 rows; 4 is not less than 4, so row 3 is
                    ' selected.
                    If selIndex < Me.lstTools.Items.Count Then
                        Me.lstTools.SelectedIndex = selIndex
                    ElseIf Me.lstTools.Items.Count > 0 Then
                        Me.lstTools.SelectedIndex = Me.lstTools.Items.Count - 1
                    End If
                End If
            End If
        End Sub 'cmdDelete_Click

        ''' <summary>
        ''' A separator moves by shifting the group break: the current tool loses the flag and the
        ''' tool before it gains it. Example: in tools [A, B, C] with the break before C (i = 2),
        ''' the break moves to before B. i &gt; 1 keeps the break from moving above the first tool.
        ''' </summary>
        Private Sub cmdMoveUp_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim wrapper As ToolWrapper = Me.CurrentSelectedToolWrapper
            If wrapper Is Nothing Then Return

            Dim [tool] As ToolBase = wrapper.Tool
            If [tool] Is Nothing Then Return

            Dim tools As ToolsCollection = Me.CurrentSelectedToolsCollection
            If tools Is Nothing Then Return

            Dim i As Integer = tools.IndexOf(wrapper.Tool)

            If wrapper.IsSeparator Then
                If i > 1 Then
                    Try
                        Dim selIndex As Integer = Me.lstTools.SelectedIndex

                        tool.CustomizedIsFirstInGroup = DefaultableBoolean.[False]
                        tools(i - 1).CustomizedIsFirstInGroup = DefaultableBoolean.[True]

                        Me.LoadToolsList()

                        ' Moving the break one tool up moves its row up by exactly one, so the row
                        ' can be computed directly.
                        Me.lstTools.SelectedIndex = selIndex - 1
                    Catch ex As Exception
                        If (Me Is Nothing) Then
                            ' The exception is swallowed to avoid exposing a dialog to the users.
                            '
                            Throw ex
                        End If
                    End Try
                End If

                Return
            End If

            If i > 0 Then
                Try
                    Dim selIndex As Integer = Me.lstTools.SelectedIndex

                    ' After a real move, separator rows can shift around the tool. The new row is
                    ' therefore located by identity instead of assuming selIndex - 1.
                    tools.ChangeIndexOf([tool], i - 1)

                    Me.LoadToolsList()

                    Me.lstTools.SelectedIndex = Me.IndexOfTool(Me.lstTools.Items, [tool])
                Catch ex As Exception
                    If (Me Is Nothing) Then
                        ' The exception is swallowed to avoid exposing a dialog to the users.
                        '
                        Throw ex
                    End If
                End Try
            End If
        End Sub 'cmdMoveUp_Click


		''' <summary>
		''' Returns the first non-separator row whose wrapper holds this exact tool instance
		''' (reference comparison), or -1. Separator rows are skipped because they hold the same
		''' tool as the row after them.
		''' </summary>
		Private Function IndexOfTool(ByVal list As IList, ByVal [tool] As ToolBase) As Integer
			If list IsNot Nothing AndAlso list.Count > 0 Then
				For index As Integer = 0 To list.Count - 1
					Dim wrapper As ToolWrapper = TryCast(list(index), ToolWrapper)
					If wrapper IsNot Nothing AndAlso wrapper.Tool IsNot Nothing AndAlso Not wrapper.IsSeparator AndAlso wrapper.Tool Is [tool] Then Return index
				Next index
			End If

			Return -1
		End Function 'IndexOfTool


        ''' <summary>
        ''' Mirrors move up. A separator shifts the group break one tool later: the current tool
        ''' loses the flag and tools(i + 1) gains it, and the row index rises by one. Example: in
        ''' [A, B, C] with the break before B (i = 1), the break moves to before C. A tool row
        ''' changes its collection index, and its row is then found again.
        ''' </summary>
        Private Sub cmdMoveDown_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim wrapper As ToolWrapper = Me.CurrentSelectedToolWrapper
            If wrapper Is Nothing Then Return

            Dim [tool] As ToolBase = wrapper.Tool
            If [tool] Is Nothing Then Return

            Dim tools As ToolsCollection = Me.CurrentSelectedToolsCollection
            If tools Is Nothing Then Return

            Dim i As Integer = tools.IndexOf(wrapper.Tool)

            If wrapper.IsSeparator Then
                ' The next tool must exist, so a break before the last tool cannot move further
                ' down.
                If i < (tools.Count - 1) Then
                    Try
                        Dim selIndex As Integer = Me.lstTools.SelectedIndex

                        tool.CustomizedIsFirstInGroup = DefaultableBoolean.[False]
                        tools(i + 1).CustomizedIsFirstInGroup = DefaultableBoolean.[True]

                        Me.LoadToolsList()

                        Me.lstTools.SelectedIndex = selIndex + 1
                    Catch ex As Exception
                        If (Me Is Nothing) Then
                            ' The exception is swallowed to avoid exposing a dialog to the users.
                            '
                            Throw ex
                        End If
                    End Try
                End If

                Return
            End If

            If i < (tools.Count - 1) Then
                Try
                    Dim selIndex As Integer = Me.lstTools.SelectedIndex

                    tools.ChangeIndexOf([tool], i + 1)

                    Me.LoadToolsList()

                    Me.lstTools.SelectedIndex = Me.IndexOfTool(Me.lstTools.Items, [tool])
                Catch ex As Exception
                    If (Me Is Nothing) Then
                        ' The exception is swallowed to avoid exposing a dialog to the users.
                        '
                        Throw ex
                    End If
                End Try
            End If
        End Sub 'cmdMoveDown_Click

		''' <summary>
		''' Opens the owner's context menu for the selected tool just below the button. The button's
		''' screen rectangle is passed as the area the menu should not cover. The list is reloaded
		''' from the event handler, after the menu closes or an item is clicked, because a menu
		''' command can change the tool.
		''' </summary>
		Private Sub cmdModifySelection_Click(ByVal sender As Object, ByVal e As EventArgs)
			Dim tool As ToolBase = Me.CurrentSelectedTool
			If tool Is Nothing Then Return

			Dim pt As Point = Me.cmdModifySelection.PointToScreen(New Point(0, Me.cmdModifySelection.Height))
			Dim excludeRect As Rectangle = Me.cmdModifySelection.RectangleToScreen(Me.cmdModifySelection.ClientRectangle)

			Me.modifySelectionTool = Me.CurrentSelectedTool

			' Hooked only once per dialog lifetime; OnClosed removes the handlers when this flag
			' is set.
			If Not Me.hookedCustomizeDialogContextMenuClosedOrClickedEvent Then
				AddHandler Me.ownerCustomizeDialog.OnToolContextMenuClosed, AddressOf OnToolContextMenuClosedOrClicked
				AddHandler Me.ownerCustomizeDialog.OnToolContextMenuClicked, AddressOf OnToolContextMenuClosedOrClicked
				Me.hookedCustomizeDialogContextMenuClosedOrClickedEvent = True
			End If

			Me.ownerCustomizeDialog.DisplayToolContextMenu(tool, pt, excludeRect, DropDownPosition.BelowExclusionRect)
		End Sub 'cmdModifySelection_Click

        ''' <summary>
        ''' Asks for confirmation with No as the default button, then resets the customizations of
        ''' the whole selected collection. Afterwards the previous row number is restored, or the
        ''' last row if the list got shorter.
        ''' </summary>
        Private Sub cmdReset_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim resetTitle As String
            Dim resetMessage As String

            ' The Else branch also covers the case where neither combo is enabled; the toolbar
            ' wording and text are then used.
            If Me.coMenubar.Enabled Then
                resetTitle = SR.GetString("CustomizeDlgRearrangeCommands_ResetMenuTitle")
                resetMessage = SR.GetString("CustomizeDlgRearrangeCommands_ResetMenuMessage", Me.coMenubar.Text)
            Else
                resetTitle = SR.GetString("CustomizeDlgRearrangeCommands_ResetToolbarTitle")
                resetMessage = SR.GetString("CustomizeDlgRearrangeCommands_ResetToolbarMessage", Me.coToolbar.Text)
            End If

            Dim dr As DialogResult = MessageBox.Show(Me, resetMessage, resetTitle, _
               MessageBoxButtons.YesNo, _
               MessageBoxIcon.Question, _
               MessageBoxDefaultButton.Button2)

            If dr = DialogResult.Yes Then
                Dim index As Integer = Me.lstTools.SelectedIndex

                Dim tools As ToolsCollection = Me.CurrentSelectedToolsCollection
                If tools IsNot Nothing Then tools.ResetCustomizations()

                Me.LoadToolsList()

                If index > -1 AndAlso Me.lstTools.Items.Count > 0 Then
                    If index < Me.lstTools.Items.Count Then
                        Me.lstTools.SelectedIndex = index
                    Else
                        Me.lstTools.SelectedIndex = Me.lstTools.Items.Count - 1
                    End If
                End If
            End If
        End Sub 'cmdReset_Click


		''' <summary>
		''' Reloads the list, which selects row 0, and then moves the selection to the remembered
		''' tool's non-separator row. If the tool is no longer present, row 0 stays selected.
		''' </summary>
		Friend Sub OnToolContextMenuClosedOrClicked(ByVal sender As Object, ByVal e As EventArgs)
			Me.LoadToolsList()

			If Me.modifySelectionTool IsNot Nothing Then
				For i As Integer = 0 To Me.lstTools.Items.Count - 1
					Dim wrapper As ToolWrapper = TryCast(Me.lstTools.Items(i), ToolWrapper)

					If wrapper IsNot Nothing AndAlso wrapper.Tool Is Me.modifySelectionTool AndAlso Not wrapper.IsSeparator Then
						Me.lstTools.SelectedIndex = i
						Return
					End If
				Next i
			End If
		End Sub 'OnToolContextMenuClosedOrClicked 


		''' <summary>
		''' Combo item that pairs a toolbar or popup menu with its display path. The combos show it
		''' through ToString.
		''' </summary>
		Private Class ToolsHolder
			Friend Sub New(ByVal toolsHolder As Object, ByVal toolsHolderPath As String())
				Me.holder = toolsHolder
				Me.toolsHolderPath = toolsHolderPath
			End Sub 'New

			''' <summary>
			''' Joins the path parts with " | ". Example: {"Standard", "Edit"} becomes "Standard |
			''' Edit"; an empty path gives an empty string.
			''' </summary>
			Public Overrides Function ToString() As String
				Dim sb As New StringBuilder(200)

				For Each hldr As String In Me.toolsHolderPath
					If sb.Length > 0 Then
						sb.Append(" | ")
					End If
					sb.Append(hldr)
				Next hldr

				Return sb.ToString()
			End Function 'ToString

			''' <summary>
			''' At most one of PopupMenuTool and Toolbar is non-Nothing, depending on the runtime
			''' type of the wrapped object.
			''' </summary>
			Friend ReadOnly Property PopupMenuTool() As PopupMenuTool
				Get
					Return TryCast(Me.holder, PopupMenuTool)
				End Get
			End Property 'PopupMenuTool


			Friend ReadOnly Property Toolbar() As UltraToolbar
				Get
					Return TryCast(Me.holder, UltraToolbar)
				End Get
			End Property 'Toolbar


			Private toolsHolderPath As String()
			Private holder As [Object] = Nothing
		End Class 'ToolsHolder


		''' <summary>
		''' Stack of the toolbar and popup menus from the root to the current tool, used to build
		''' display paths.
		''' </summary>
		Private Class StackEx
			Inherits Stack
			Friend Sub New()
				MyBase.New()
			End Sub 'New


			''' <summary>
			''' Stack enumeration runs from the top down, so the captions are collected leaf-first
			''' and then reversed. Items that are neither a toolbar nor a popup menu are skipped,
			''' and the "&amp;" mnemonic markers are removed. Example: pushing toolbar "Standard"
			''' and then popup "&amp;Edit" gives ["Standard", "Edit"].
			''' </summary>
			Friend Function ToStringArray() As String()
				Dim arl As New ArrayList(5)
				Dim e As IEnumerator = MyBase.GetEnumerator()

				While e.MoveNext()

					If TypeOf e.Current Is UltraToolbar Then
						arl.Add(CType(e.Current, UltraToolbar).Text.Replace("&", ""))
					ElseIf TypeOf e.Current Is PopupMenuTool Then
						arl.Add(CType(e.Current, PopupMenuTool).CustomizerCaptionResolved.Replace("&", ""))
					End If
				End While
				arl.TrimToSize()
				' ToArray with the String type produces a typed String array, which is what
				' Array.Reverse and the caller expect.
				Dim pathArr As String() = TryCast((arl.ToArray(GetType([String]))), String())
				Array.Reverse(pathArr)
				Return pathArr
			End Function 'ToStringArray
		End Class 'StackEx

	End Class 'CustomizeDialogRearrangeCommands

End Namespace
