' A design-time dialog that converts a toolbars manager tool into another tool type. On load it
' fills a read-only combo showing the tool's current type, a destination combo of other types, and
' a list of the tool's instances. Picking a destination marks the instances the new type cannot
' show and sets an error on the combo. On OK, ConvertToolType builds a replacement tool, places a
' copy next to each eligible instance, removes the old root tool and hands its key to the new one.
' All of this runs inside BeginUpdate/EndUpdate.
Namespace Infragistics.Win.UltraWinToolbars.Design
	Partial Friend Class CustomizeDialogConvertTool

#Region "Member variables"
		''' <summary>
		''' The tool being converted, set once in the constructor and read by the load, OK and
		''' placement-check handlers.
		''' </summary>
		Private toolToConvert As ToolBase
#End Region

#Region "Constructor"
		Friend Sub New(ByVal toolToConvert As ToolBase)
			If (toolToConvert Is Nothing) Then
				Throw New ArgumentNullException
			End If

	        InitializeComponent()
	        ' Runs after InitializeComponent because it writes text into controls that method
	        ' creates.
	        InitializeDialogStrings()

			Me.toolToConvert = toolToConvert

			Me.MaximizeBox	= True
			Me.MinimizeBox  = True
			Me.ControlBox   = True

			' The later assignments win, so the form ends as a fixed dialog with a control box but
			' no maximize or minimize buttons.
			Me.FormBorderStyle	= FormBorderStyle.FixedDialog
			Me.MaximizeBox		= False
			Me.MinimizeBox		= False
		End Sub
#End Region

#Region "Event handlers"
		Private Sub CustomizeDialogConvertTool_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
			If (Me.toolToConvert Is Nothing) Then
				Return
			End If

			Dim newListItem As ListViewItem

			Me.txtToolToConvertKey.Text = Me.toolToConvert.Key

			' Built-in (non-custom) types are offered as destinations only when the manager's
			' ShowBuiltInToolTypesInCustomizer is true.
			Dim excludeStockTypes As Boolean = Not Me.toolToConvert.ToolbarsManager.ShowBuiltInToolTypesInCustomizer

			' The current-type combo excludes nothing and preselects the tool's own type; the
			' destination combo below leaves that type out.
			Me.InitializeToolTypeList(Me.cboToolToConvertType, Nothing, Me.toolToConvert, False)

			Me.InitializeToolTypeList(Me.cboDestinationType, Me.toolToConvert, Nothing, excludeStockTypes)

			Me.lvwToolInstances.Items.Clear()

			For Each toolInst As ToolBase In Me.toolToConvert.SharedProps.ToolInstances
				newListItem = New ListViewItem

				' Menu-owned instances are listed only when the owning menu is a root tool, the
				' same rule ConvertToolType uses to choose which instances to replace; ownerless
				' instances are skipped at the Continue.
				If toolInst.OwnerIsMenuInternal = False OrElse toolInst.OwningMenuInternal.IsRootTool Then
					If toolInst.OwnerIsMenuInternal Then
						newListItem.Text = String.Format(SR.GetString("ConvertToolDlg_OwnerDescriptionMenu"), toolInst.OwningMenuInternal.Key)
					ElseIf toolInst.OwnerIsToolbarInternal Then
						newListItem.Text = String.Format(SR.GetString("ConvertToolDlg_OwnerDescriptionToolbar"), toolInst.OwningToolbarInternal.Key)
					ElseIf toolInst.OwnerIsNull Then
						Continue For
					Else
						newListItem.Text = String.Format(SR.GetString("ConvertToolDlg_OwnerDescriptionOther"), toolInst.OwnerInternal.GetType().Name)
					End If

					' Tag keeps the instance so the placement check can read its owner and
					' orientation.
					newListItem.SubItems.Add(toolInst.Index.ToString())
					newListItem.Tag = toolInst
					Me.lvwToolInstances.Items.Add(newListItem)
				End If
			Next

			' The placement check ran before the instance list was filled, so run it again now.
			If Me.cboDestinationType.SelectedIndex <> -1 Then
				Me.cboDestinationType_SelectedIndexChanged(Me.cboDestinationType, EventArgs.Empty)
			End If

			' With no destination type to choose, OK stays disabled.
			Me.btnOk.Enabled = (Me.cboDestinationType.Items.Count > 0)
		End Sub

		''' <summary>
		''' Walks the global ToolTypes table and skips the task pane id, any type subclassing
		''' TaskPaneTool, optionally non-custom types, and the excluded tool's own type; it
		''' remembers the definition matching defaultTool for selection.
		''' </summary>
		Private Sub InitializeToolTypeList(ByVal combo As ComboBox, ByVal toolToExclude As ToolBase, ByVal defaultTool As ToolBase, ByVal excludeStockTypes As Boolean)
			combo.Items.Clear()

			Dim dictEnumerator As IDictionaryEnumerator = UltraToolbarsManager.ToolTypes.GetEnumerator()
			Dim defaultToolDef As Object = Nothing

			While dictEnumerator.MoveNext()
				Dim toolDef As ToolDefinition = TryCast(UltraToolbarsManager.ToolTypes(dictEnumerator.Key), ToolDefinition)

				If Not (toolDef Is Nothing) AndAlso toolDef.ToolID <> UltraToolbarsManager.TASKPANE_TOOLID AndAlso DesignerUtilities.GetPlacementInfo(toolDef).ToolType.IsSubclassOf(GetType(TaskPaneTool)) = False Then
					If excludeStockTypes AndAlso toolDef.IsCustom = False Then
						Continue While
					End If

					If toolToExclude Is Nothing OrElse DesignerUtilities.IsSameToolType(toolToExclude, toolDef) = False Then
						combo.Items.Add(toolDef)

						If Not defaultTool Is Nothing AndAlso DesignerUtilities.IsSameToolType(defaultTool, toolDef) Then
							defaultToolDef = toolDef
						End If
					End If
				End If
			End While

			If combo.Items.Count > 0 Then
				' Sorting happens before SelectedItem is set, so selecting by object still finds
				' the right row after the reorder.
				combo.Sorted = True
			End If

			combo.SelectedItem = defaultToolDef

			' When no default matched (always the case for the destination combo), the first item
			' in sorted order is selected.
			If combo.SelectedIndex = -1 AndAlso combo.Items.Count > 0 Then
				combo.SelectedIndex = 0
			End If
		End Sub

		Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
			' A null selection reaches ConvertToolType, which then returns without changing
			' anything.
			ConvertToolType(toolToConvert, TryCast(Me.cboDestinationType.SelectedItem, ToolDefinition))
		End Sub

		Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Me.Close()
		End Sub
#End Region

#Region "ConvertTool"
		Public Shared Sub ConvertToolType(ByVal toolToConvert As ToolBase, ByVal toolDefinition As ToolDefinition)
			Dim tm As UltraToolbarsManager = toolToConvert.ToolbarsManager
			Dim rootTool As ToolBase = toolToConvert.SharedProps.RootTool

			' A missing definition or root tool leaves the manager untouched.
			If toolDefinition Is Nothing OrElse rootTool Is Nothing Then
				Return
			End If

			' A temporary GUID key stops the new tool from clashing with the root key while both
			' tools are in the Tools collection; the real key is applied after the root is
			' removed.
			Dim newKey As String = Guid.NewGuid().ToString()
			Dim rootKey As String = rootTool.Key

			Dim newTool As ToolBase = toolDefinition.ToolProvider.CreateToolInstance(toolDefinition.ToolID, newKey)

			' The Finally ensures EndUpdate runs even if adding or copying throws; changes already
			' made are not rolled back.
			tm.BeginUpdate()

			Dim tempCollection As ToolsCollection
			Dim getResultTool As ToolBase

			Try
				tm.Tools.Add(newTool)

				newTool.CopyToolSettings(rootTool)

				For Each toolInst As ToolBase In rootTool.SharedProps.ToolInstances
					' Do not convert the root tool
					If toolInst.IsRootTool Then
						Continue For
					End If

					' Don't convert tools that are not owned by a menu located on a toolbar 
					' because those instances should already have been removed.
					If toolInst.OwnerIsMenuInternal Then
						If Not toolInst.OwningMenuInternal.IsRootTool Then
							Continue For
						End If
					End If

					If Not toolInst.ParentCollection Is Nothing Then
						tempCollection = TryCast(toolInst.ParentCollection, ToolsCollection)

						If Not tempCollection Is Nothing Then
							' The copy goes in at Index + 1, right after the instance it replaces.
							' For example, an instance at 2 gets its replacement at 3.
							getResultTool = tempCollection.InsertTool(toolInst.Index + 1, newTool.Key)
							' Settings are copied from each specific instance, on top of the
							' shared settings already copied from the root.
							getResultTool.CopyToolSettings(toolInst)
						End If
					End If
				Next

				tm.Tools.Remove(rootTool)

				' Now that the original tool has been removed, set the name of the new tool 
				' to the name of the tool that was deleted.
				newTool.Key = rootKey
			Finally
				tm.EndUpdate()
			End Try
		End Sub
#End Region

#Region "cboDestinationType_SelectedIndexChanged"
		''' <summary>
		''' The handler also runs from Load, so it must cope with an empty instance list.
		''' </summary>
		Private Sub cboDestinationType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Dim toolDefination As ToolDefinition = TryCast(Me.cboDestinationType.SelectedItem, ToolDefinition)
			Dim info As ToolPlacementInfo = DesignerUtilities.GetPlacementInfo(toolDefination)
			Dim newToolTypeRestrictsPlacement As Boolean

			' A task pane on either side always forces a per-instance check. A destination that
			' subclasses the current type needs none, and neither does one with identical menu,
			' toolbar and vertical-toolbar visibility. Any other destination is checked.
			If info.ToolId = UltraToolbarsManager.TASKPANE_TOOLID OrElse TypeOf Me.toolToConvert Is TaskPaneTool Then
				newToolTypeRestrictsPlacement = True
			ElseIf info.ToolType.IsSubclassOf(Me.toolToConvert.GetType()) Then
				newToolTypeRestrictsPlacement = False
			ElseIf info.IsVisibleOnMenus = Me.toolToConvert.IsVisibleOnMenus AndAlso info.IsVisibleOnToolbars = Me.toolToConvert.IsVisibleOnToolbars AndAlso info.IsVisibleOnVerticalToolbars = Me.toolToConvert.IsVisibleOnVerticalToolbars Then
				newToolTypeRestrictsPlacement = False
			Else
				newToolTypeRestrictsPlacement = True
			End If

			Me.lvwToolInstances.BeginUpdate()

			Dim showError As Boolean = False
			Dim isVisibleAtDestination As Boolean
			Dim ointernal As ToolBase

			For Each item As ListViewItem In Me.lvwToolInstances.Items
				isVisibleAtDestination = True

				If newToolTypeRestrictsPlacement Then
					ointernal = TryCast(item.Tag, ToolBase)

					' The checks go in order: menu ownership (only when the destination shows on
					' menus), then vertical orientation, then toolbar ownership. An instance
					' matching none is marked not visible.
					If ointernal.OwnerIsMenuInternal AndAlso info.IsVisibleOnMenus Then
						isVisibleAtDestination = info.IsVisibleOnMenus
					ElseIf ointernal.IsVertical Then
						isVisibleAtDestination = info.IsVisibleOnVerticalToolbars
					ElseIf ointernal.OwnerIsToolbarInternal Then
						isVisibleAtDestination = info.IsVisibleOnToolbars
					Else
						isVisibleAtDestination = False
					End If
				End If

				If isVisibleAtDestination Then
					' -1 clears the row's icon; 0 shows the first image of the list view's image
					' list to flag the row.
					item.ImageIndex = -1
				Else
					item.ImageIndex = 0
					showError = True
				End If
			Next

			Me.lvwToolInstances.EndUpdate()

			If showError Then
				Dim errorText As String

				' The message names the first placement the destination cannot show, checking
				' menus, then toolbars, then vertical toolbars. If all three are allowed, the
				' error text is empty.
				If info.IsVisibleOnMenus = False Then
					errorText = SR.GetString("ConvertToolDlg_NotVisibleOnMenus")
				ElseIf info.IsVisibleOnToolbars = False Then
					errorText = SR.GetString("ConvertToolDlg_NotVisibleOnToolbars")
				ElseIf info.IsVisibleOnVerticalToolbars = False Then
					errorText = SR.GetString("ConvertToolDlg_NotVisibleOnVertToolbars")
				Else
					errorText = Nothing
				End If

				Me.errorProvider1.SetError(Me.cboDestinationType, errorText)
			Else
				Me.errorProvider1.SetError(Me.cboDestinationType, Nothing)
			End If
		End Sub
#End Region

#Region "InitializeDialogStrings"
		''' <summary>
		''' Loads the localized captions for the labels, columns, buttons and title.
		''' </summary>
		Private Sub InitializeDialogStrings()
			Me.lblNewToolType.Text = SR.GetString("ConvertToolDlg_NewToolType")
			Me.lblCurrentToolType.Text = SR.GetString("ConvertToolDlg_CurrentToolType")
			Me.lblToolKey.Text = SR.GetString("ConvertToolDlg_ToolKey")
			Me.lblInstances.Text = SR.GetString("ConvertToolDlg_ToolInstances")
			Me.lvwColumnOwner.Text = SR.GetString("ConvertToolDlg_OwnerColumn")
			Me.lvwColumnIndex.Text = SR.GetString("ConvertToolDlg_IndexColumn")
			Me.Text = SR.GetString("ConvertToolDlg_Title")
			Me.btnCancel.Text = SR.GetString("ConvertToolDlg_Cancel")
			Me.btnOk.Text = SR.GetString("ConvertToolDlg_OK")
		End Sub
#End Region

	End Class
End Namespace
