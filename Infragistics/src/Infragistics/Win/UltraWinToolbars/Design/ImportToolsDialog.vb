' Drives a wizard that loads a saved toolbars layout into a hidden preview UltraToolbarsManager,
' lists its toolbars, popup menus and other tools as checkable ListView items, and copies the
' checked ones into the manager being edited. Check changes on toolbars and menus are queued and
' handled after the ListView applies them, so the new state can cascade to the tools those owners
' contain. The buttons walk ChooseLayout, Toolbars, PopupMenus and Tools in that order. Finish on
' the Tools step runs PerformImport, which adds root tools first, then menu children, then
' toolbars.
Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinToolbars



Namespace Infragistics.Win.UltraWinToolbars.Design

#Region "ImportToolsDialog Class"

	Partial Friend Class ImportToolsDialog

		Friend Sub New(ByVal manager As UltraToolbarsManager)
			MyBase.New()

			' This call is required by the Windows Form Designer.
			InitializeComponent()

			' The manager that receives the imported tools; the dialog only reads the preview
			' manager and writes into this one during PerformImport.
			Me.managerBeingUpdated = manager

			' The preview manager holds the loaded layout as the source of every ListView item's
			' Tag, so nothing from the file touches the target manager until Finish.
			Me.previewManager = New UltraToolbarsManager

			' Docking gives the preview manager a container; LoadToolInformation hides it after a
			' layout loads.
			Me.previewManager.DockWithinContainer = Me.pnlPreviewManager

			' One pending-event queue per owner list, read by ItemCheckHelper to coalesce check
			' changes until the deferred handler runs.
			Me.checkChangeMenuList = New ArrayList(5)
			Me.checkChangeToolbarList = New ArrayList(5)

			Me.InitializeDialogStrings()
		End Sub

#Region "Members"

		Private managerBeingUpdated As UltraToolbarsManager
		Private previewManager As UltraToolbarsManager

		''' <summary>
		''' Owners already visited during one EnsureToolsAreSelected pass, so menus that contain
		''' each other cannot recurse forever.
		''' </summary>
		Private tempSelectedToolsList As ArrayList

		Private currentStepValue As WizardStep
		''' <summary>
		''' Owners whose uncheck is currently in progress; UncheckToolHelper ignores tool instances
		''' on these owners when deciding whether a shared tool is still in use.
		''' </summary>
		Private tempUncheckToolList As ArrayList

		Private checkChangeToolbarList As ArrayList
		Private checkChangeMenuList As ArrayList

#End Region 'Members

#Region "Private Enums"

		''' <summary>
		''' Declared in wizard order; Navigate moves one member at a time, and Importing is only
		''' entered from PerformImport.
		''' </summary>
		Private Enum WizardStep
			ChooseLayout
			Toolbars
			PopupMenus
			Tools
			Importing
		End Enum

#End Region 'Private Enums

#Region "Event Handlers"

		Private Sub cmdGetFilename_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdGetFilename.Click
			With Me.ofdLayoutFile
				.AddExtension = False
				.CheckFileExists = True
				.RestoreDirectory = False

				' The lists and image list are emptied before loading so items from a previous
				' file never mix with the new one.
				If .ShowDialog(Me) = DialogResult.OK Then
					Me.lvwPopupMenus.Items.Clear()
					Me.lvwToolbars.Items.Clear()
					Me.lvwTools.Items.Clear()

					Me.ilToolImages.Images.Clear()
					' Color.Transparent marks "no transparent color chosen yet"; AddToolsToList or
					' LoadToolInformation replaces it.
					Me.ilToolImages.TransparentColor = Color.Transparent

					' Attempt to load the tool information from the file specified.
					If Me.LoadToolInformation(.FileName) Then
						Me.txtFilename.Text = .FileName
					Else
						' An empty filename keeps Next disabled on the ChooseLayout step, because
						' VerifyButtons checks the text length.
						Me.txtFilename.Text = String.Empty
					End If
				End If

			End With

			' Runs whether or not the dialog was accepted, so Next always reflects the current
			' filename.
			Me.VerifyButtons()
		End Sub

		Private Sub buttonBack_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonBack.Click
			Me.Navigate(False, False)
		End Sub

		Private Sub buttonNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonNext.Click
			' Back passes validateStep False while Next passes True, so only forward moves go
			' through the step validation block in Navigate.
			Me.Navigate(True, True)
		End Sub

		Private Sub buttonCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonCancel.Click
			Me.Close()
		End Sub

		Private Sub ImportToolsDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs)
			Me.Navigate(WizardStep.ChooseLayout)
		End Sub

		Private Sub lvwTools_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lvwTools.ItemCheck
			' Tool items have no children to cascade to, so a tool check only re-evaluates whether
			' Finish can be enabled.
			Me.VerifyButtons()
		End Sub

		Private Sub lvwToolbars_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lvwToolbars.ItemCheck
			Dim list As ListView = TryCast(sender, ListView)
			Dim item As ListViewItem = list.Items(e.Index)
			' The Tag is the UltraToolbar stored by LoadToolInformation; its Tools collection is
			' what a check or uncheck cascades to.
			Dim toolbar As UltraToolbar = DirectCast(item.Tag, UltraToolbar)

			Me.ItemCheckHelper(list, Me.checkChangeToolbarList, toolbar.Tools, e)
		End Sub

		Private Sub lvwPopupMenus_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lvwPopupMenus.ItemCheck
			Dim list As ListView = TryCast(sender, ListView)
			Dim item As ListViewItem = list.Items(e.Index)
			' The Tag is the PopupMenuTool stored by AddToolsToList, whose child tools get the
			' cascaded check state.
			Dim tool As PopupMenuTool = DirectCast(item.Tag, PopupMenuTool)

			Me.ItemCheckHelper(list, Me.checkChangeMenuList, tool.Tools, e)
		End Sub

#End Region 'Event Handlers

#Region "Private Properties"

		Private Property CurrentStep() As WizardStep
			Get
				Return Me.currentStepValue
			End Get
			Set(ByVal value As WizardStep)
				' The panel is switched before the step is stored, and VerifyButtons runs after,
				' because it reads CurrentStep to set the buttons.
				Me.ShowControl(value)
				Me.currentStepValue = value
				Me.VerifyButtons()

				Select Case Me.currentStepValue
					Case WizardStep.ChooseLayout
						Me.lblHeaderTitle.Text = SR.GetString("ImportToolsWizard_ChooseLayoutTitle")
						Me.lblHeaderSubtitle.Text = SR.GetString("ImportToolsWizard_ChooseLayoutSubtitle")

					Case WizardStep.Toolbars
						Me.lblHeaderTitle.Text = SR.GetString("ImportToolsWizard_SelectToolbarsTitle")
						Me.lblHeaderSubtitle.Text = SR.GetString("ImportToolsWizard_SelectToolbarsSubtitle")

					Case WizardStep.PopupMenus
						Me.lblHeaderTitle.Text = SR.GetString("ImportToolsWizard_SelectMenusTitle")
						Me.lblHeaderSubtitle.Text = SR.GetString("ImportToolsWizard_SelectMenusSubtitle")

					Case WizardStep.Tools
						Me.lblHeaderTitle.Text = SR.GetString("ImportToolsWizard_SelectToolsTitle")
						Me.lblHeaderSubtitle.Text = SR.GetString("ImportToolsWizard_SelectToolsSubtitle")

					Case WizardStep.Importing
						Me.lblHeaderTitle.Text = SR.GetString("ImportToolsWizard_ImportingTitle")
						Me.lblHeaderSubtitle.Text = SR.GetString("ImportToolsWizard_ImportingSubtitle")
				End Select
			End Set
		End Property

#End Region 'Private Properties

#Region "Private Methods"

#Region "AddToolsToList"

		Private Sub AddToolsToList(ByVal list As System.Windows.Forms.ListView, ByVal includeMenuTools As Boolean, ByVal includeNonMenuTools As Boolean, ByVal addToolType As Boolean)
			list.BeginUpdate()

			Dim item As ListViewItem
			Dim propFlags As AppearancePropFlags
			Dim data As AppearanceData
			Dim image As Image

			' Every tool in the preview manager's root collection is a candidate; the two flags
			' let one method fill both the tools list (non-menus) and the menus list (menus only).
			For Each currentTool As ToolBase In Me.previewManager.Tools
				If TypeOf currentTool Is MdiMergePlaceholderTool Then
					Continue For
				End If

				If TypeOf currentTool Is PopupMenuTool AndAlso includeMenuTools = False Then
					Continue For
				End If

				If Not (TypeOf currentTool Is PopupMenuTool) AndAlso includeNonMenuTools = False Then
					Continue For
				End If

				item = New ListViewItem
				item.Text = currentTool.Key
				' Subitems are added in column order (caption, category, shortcut, then type when
				' addToolType is set) and must stay aligned with the column headers named in
				' InitializeDialogStrings.
				item.SubItems.Add(currentTool.CaptionResolved)
				item.SubItems.Add(currentTool.CategoryResolved)
				item.SubItems.Add(currentTool.SharedProps.ShortcutString)

				If addToolType Then
					item.SubItems.Add(currentTool.GetType().Name)
				End If

				' The Tag links the row back to the preview tool; PerformImport, IsObjectChecked
				' and the cascade helpers all depend on it.
				item.Tag = currentTool

				propFlags = AppearancePropFlags.Image
				data = New AppearanceData

				' Only the Image property is requested, so the resolved appearance is used just to
				' find a picture for the row.
				currentTool.ResolveAppearanceHelper(False, False, data, propFlags, False, False, False)
				If (data.Image IsNot Nothing) Then
					' Image indexes in the layout are resolved against the target manager's small
					' image list, not the preview manager's.
					image = data.GetImage(Me.managerBeingUpdated.ImageListSmall)
					If (image IsNot Nothing) Then
						If TypeOf image Is Bitmap AndAlso Me.ilToolImages.TransparentColor = Color.Transparent Then
							' The first bitmap's bottom-left pixel becomes the image list's
							' transparent color, but only while the Color.Transparent marker is
							' still in place, so later images cannot override it.
							Me.ilToolImages.TransparentColor = (CType(image, Bitmap)).GetPixel(0, image.Height - 1)
						End If

						Me.ilToolImages.Images.Add(image)
						' The row points at the image just appended, which is always the last
						' index.
						item.ImageIndex = Me.ilToolImages.Images.Count - 1
					End If
				End If

				list.Items.Add(item)
			Next currentTool

			' Sorting runs once after all rows are added, while updates are suspended, rather than
			' per insert.
			list.Sort()

			list.EndUpdate()
		End Sub

#End Region 'AddToolsToList

		Private Sub AutoSizeColumns(ByVal list As System.Windows.Forms.ListView)
			For Each column As ColumnHeader In list.Columns
				' In WinForms a ColumnHeader width of -2 asks the ListView to size the column to
				' fit its header text.
				column.Width = -2
			Next column
		End Sub

#Region "ChangeToolCheckedState"

		Private Sub ChangeToolCheckedState(ByVal tool As ToolBase, ByVal newState As Boolean)
			' Menus and other tools live in different lists, so the tool's type picks which list
			' to search.
			Dim list As System.Windows.Forms.ListView = If(TypeOf tool Is PopupMenuTool, Me.lvwPopupMenus, Me.lvwTools)
			Dim item As ListViewItem

			For Each item In list.Items
				' Matching uses IsSameLogicalTool, so an instance inside a menu or toolbar finds
				' the row of its root tool; only the first match is changed.
				If tool.IsSameLogicalTool(TryCast(item.Tag, ToolBase)) Then
					item.Checked = newState
					Exit For
				End If
			Next item
		End Sub

#End Region 'ChangeToolCheckedState

#Region "EnsureToolsAreSelected"

		Private Sub EnsureToolsAreSelected(ByVal tools As ToolsCollectionBase)
			If Me.tempSelectedToolsList Is Nothing Then
				Me.tempSelectedToolsList = New ArrayList(4)
			Else
				Me.tempSelectedToolsList.Clear()
			End If

			' Handlers are detached so the check changes made below do not queue more deferred
			' cascades through ItemCheckHelper.
			RemoveHandler Me.lvwPopupMenus.ItemCheck, AddressOf Me.lvwPopupMenus_ItemCheck
			RemoveHandler Me.lvwToolbars.ItemCheck, AddressOf Me.lvwToolbars_ItemCheck
			RemoveHandler Me.lvwTools.ItemCheck, AddressOf Me.lvwTools_ItemCheck

			Me.lvwPopupMenus.BeginUpdate()
			Me.lvwToolbars.BeginUpdate()
			Me.lvwTools.BeginUpdate()
			' Runs inside BeginUpdate on all three lists so the many check changes repaint once.
			Me.EnsureToolsAreSelectedHelper(tools)
			Me.lvwPopupMenus.EndUpdate()
			Me.lvwToolbars.EndUpdate()
			Me.lvwTools.EndUpdate()

			AddHandler Me.lvwPopupMenus.ItemCheck, AddressOf Me.lvwPopupMenus_ItemCheck
			AddHandler Me.lvwToolbars.ItemCheck, AddressOf Me.lvwToolbars_ItemCheck
			AddHandler Me.lvwTools.ItemCheck, AddressOf Me.lvwTools_ItemCheck

			Me.VerifyButtons()
		End Sub

		Private Sub EnsureToolsAreSelectedHelper(ByVal tools As ToolsCollectionBase)
			' An owner already visited in this pass is skipped, which stops recursion when menus
			' contain each other or the same menu appears twice.
			If Me.tempSelectedToolsList.Contains(tools.Owner) Then
				Return
			End If
			Me.tempSelectedToolsList.Add(tools.Owner)

			For Each tool As ToolBase In tools
				' MDI merge tools are skipped here just as AddToolsToList skips placeholder tools,
				' so no row exists for them.
				If tool.IsMdiMergeTool Then
					Continue For
				End If

				Me.ChangeToolCheckedState(tool, True)

				If TypeOf tool Is PopupMenuTool Then
					' The child collection is taken from the shared root tool, so every tool
					' inside the menu is checked, wherever this instance sits.
					Dim popup As PopupMenuTool = DirectCast(tool.SharedProps.RootTool, PopupMenuTool)
					Me.EnsureToolsAreSelectedHelper(popup.Tools)
				End If
			Next tool
		End Sub

#End Region 'EnsureToolsAreSelected

#Region "GetControl"

		Private Function GetControl(ByVal [step] As WizardStep) As Control
			Select Case [step]
				Case WizardStep.ChooseLayout
					Return Me.pnlStepChooseLayoutFile
				Case WizardStep.Toolbars
					Return Me.pnlStepToolbarsList
				Case WizardStep.PopupMenus
					Return Me.pnlStepPopupMenuList
				Case WizardStep.Tools
					Return Me.pnlStepToolsList
				Case WizardStep.Importing
					Return Me.pnlStepImporting
			End Select

			' Only reached for a value outside the enum; ShowControl then hides every panel.
			Return Nothing
		End Function

#End Region 'GetControl

#Region "IncrementTask"

		Private Sub IncrementTask()
			' Both bars advance together: prgImport spans the whole import and prgTask only the
			' current phase set up by StartTask.
			Me.prgImport.PerformStep()
			Me.prgTask.PerformStep()
		End Sub

#End Region 'IncrementTask

#Region "InitializeDialogStrings"

		Private Sub InitializeDialogStrings()
			Me.Text = SR.GetString("ImportToolsWizard_Title")

			Me.lblFilename.Text = SR.GetString("ImportToolsWizard_FileNameTitle")

			Me.buttonCancel.Text = SR.GetString("ImportToolsWizard_Cancel")
			Me.buttonNext.Text = SR.GetString("ImportToolsWizard_Next")
			Me.buttonBack.Text = SR.GetString("ImportToolsWizard_Back")

			' ChooseLayout strings.
			Me.lblChooseLayoutInstructions.Text = SR.GetString("ImportToolsWizard_ChooseLayoutOverview")
			Me.ofdLayoutFile.Title = SR.GetString("ImportToolsWizard_OpenLayoutTitle")
			Me.ofdLayoutFile.Filter = SR.GetString("ImportToolsWizard_OpenLayoutFilter")

			' Tools page.
			Me.lvwToolsColumnKey.Text = SR.GetString("ImportToolsWizard_Key")
			Me.lvwToolsColumnCaption.Text = SR.GetString("ImportToolsWizard_Caption")
			Me.lvwToolsColumnCategory.Text = SR.GetString("ImportToolsWizard_Category")
			Me.lvwToolsColumnShortcut.Text = SR.GetString("ImportToolsWizard_Shortcut")
			Me.lvwToolsColumnToolType.Text = SR.GetString("ImportToolsWizard_ToolType")
			Me.lblToolsPageOverview.Text = SR.GetString("ImportToolsWizard_SelectToolsOverview")

			' Toolbar page.
			Me.lblToolbarsPageOverview.Text = SR.GetString("ImportToolsWizard_SelectToolbarsOverview")
			Me.lvwToolbarsColumnKey.Text = SR.GetString("ImportToolsWizard_Key")
			Me.lvwToolbarsColumnCaption.Text = SR.GetString("ImportToolsWizard_Caption")
			Me.lvwToolbarsColumnType.Text = SR.GetString("ImportToolsWizard_ToolbarType")

			' PopupMenu page.
			Me.lblPopupMenusPageOverview.Text = SR.GetString("ImportToolsWizard_SelectMenusOverview")
			Me.lvwPopupMenusColumnKey.Text = SR.GetString("ImportToolsWizard_Key")
			Me.lvwPopupMenusColumnCaption.Text = SR.GetString("ImportToolsWizard_Caption")
			Me.lvwPopupMenusColumnCategory.Text = SR.GetString("ImportToolsWizard_Category")
			Me.lvwPopupMenusColumnShortcut.Text = SR.GetString("ImportToolsWizard_Shortcut")

			' Import page.
			Me.lblOverallProgress.Text = SR.GetString("ImportToolsWizard_OverallProgressLabel")
		End Sub

#End Region 'InitializeDialogStrings

#Region "IsObjectChecked"

		''' <summary>
		''' Returns the checked state of the row representing toolOwner, or False when the object is
		''' of an unlisted type or has no row.
		''' </summary>
		Private Function IsObjectChecked(ByVal toolOwner As Object) As Boolean
			Dim list As ListView
			Dim item As ListViewItem

			' Figure out the target list.
			If TypeOf (toolOwner) Is UltraToolbar Then
				list = Me.lvwToolbars
			ElseIf TypeOf (toolOwner) Is PopupMenuTool Then
				list = Me.lvwPopupMenus
			ElseIf TypeOf (toolOwner) Is ToolBase Then
				list = Me.lvwTools
			Else
				Return False
			End If

			' Find and return the checked state of the target object.
			For Each item In list.Items
				If Me.IsSameObject(item.Tag, toolOwner) Then
					Return item.Checked
				End If
			Next item

			Return False
		End Function

#End Region 'IsObjectChecked

#Region "IsSameObject"

		Private Function IsSameObject(ByVal toolOwner As Object, ByVal potentialOwner As Object) As Boolean
			' Reference or value equality wins first; otherwise two ToolBase objects match when
			' they are the same logical tool, so a child instance matches its root tool's row.
			If Equals(toolOwner, potentialOwner) Then
				Return True
			End If

			Dim tool As ToolBase = TryCast(toolOwner, ToolBase)
			Dim owner As ToolBase = TryCast(potentialOwner, ToolBase)

			Return tool IsNot Nothing AndAlso owner IsNot Nothing AndAlso tool.IsSameLogicalTool(owner)
		End Function

#End Region 'IsSameObject

#Region "ItemCheckHelper"

		Private Sub ItemCheckHelper(ByVal list As ListView, ByVal argList As ArrayList, ByVal tools As ToolsCollectionBase, ByVal e As System.Windows.Forms.ItemCheckEventArgs)
			' ItemCheck fires before the ListView applies the new state, so the first event for
			' this list schedules ProcessPendingListViewChecks with BeginInvoke to run after the
			' change has taken effect.
			If argList.Count = 0 Then
				argList.Add(e)
				Dim d As New ProcessPendingItemCheckHandler(AddressOf Me.ProcessPendingListViewChecks)
				Me.BeginInvoke(d, New Object() {list, argList, tools})
			Else
				' Look for this item's index in the list and remove it if it exists.
				Dim args As ItemCheckEventArgs

				Dim i As Integer
				' Later events for the same row replace earlier ones, so a row toggled twice
				' before the deferred call runs is processed once with its final value. Walking
				' backwards keeps the indexes valid while removing.
				For i = argList.Count - 1 To 0 Step -1
					args = TryCast(argList.Item(i), ItemCheckEventArgs)
					If args.Index = e.Index Then
						argList.RemoveAt(i)
					End If
				Next i

				' Add this index to the list.
				argList.Add(e)
			End If
		End Sub

#End Region 'ItemCheckHelper

#Region "LoadLayout"

		Private Function LoadLayout(ByVal filename As String) As Boolean
			' Assume the file is in binary form first.
			Try
				Me.previewManager.LoadFromBinary(filename)
				Return True
			Catch
			End Try

			' Maybe it's in xml form.
			Try
				Me.previewManager.LoadFromXml(filename)
				Return True
			Catch
			End Try

			Return False
		End Function

#End Region 'LoadLayout

#Region "LoadToolInformation"

		Private Function LoadToolInformation(ByVal filename As String) As Boolean

			' The preview manager is emptied first so a failed or partial load cannot leave tools
			' from a previous file.
			Me.previewManager.Toolbars.Clear()
			Me.previewManager.Tools.Clear()

			' When neither loader accepts the file, the lists stay empty because
			' cmdGetFilename_Click cleared them.
			If Me.LoadLayout(filename) = False Then
				Return False
			End If

			Me.previewManager.Visible = False

			' A transparent color saved with the layout takes precedence over the one
			' AddToolsToList would guess from the first bitmap.
			If Me.previewManager.ShouldSerializeImageTransparentColor Then
				Me.ilToolImages.TransparentColor = Me.previewManager.ImageTransparentColor
			End If

			' Populate the tools list.
			Me.AddToolsToList(Me.lvwTools, False, True, True)

			' Populate the menu tools list.
			Me.AddToolsToList(Me.lvwPopupMenus, True, False, False)

			' Populate the toolbars list.
			Me.lvwToolbars.BeginUpdate()
			Me.lvwToolbars.Items.Clear()

			Dim item As ListViewItem

			For Each currentToolbar As UltraToolbar In Me.previewManager.Toolbars
				item = New ListViewItem
				item.Text = currentToolbar.Key
				item.SubItems.Add(currentToolbar.Text)

				' The type column shows whether the toolbar is the main menu bar, which
				' PerformImport may demote on import.
				item.SubItems.Add(If(currentToolbar.IsMainMenuBar, SR.GetString("ImportToolsWizard_ToolbarTypeMenubar"), SR.GetString("ImportToolsWizard_ToolbarTypeToolbar")))

				item.Tag = currentToolbar
				Me.lvwToolbars.Items.Add(item)
			Next currentToolbar

			Me.lvwToolbars.Sort()
			Me.lvwToolbars.EndUpdate()

			' Auto-size the columns.
			Me.AutoSizeColumns(Me.lvwPopupMenus)
			Me.AutoSizeColumns(Me.lvwTools)
			Me.AutoSizeColumns(Me.lvwToolbars)

			' A file that loads but defines neither tools nor toolbars counts as a failure, so its
			' name is not kept and Next stays disabled.
			Return Me.previewManager.Tools.Count > 0 OrElse Me.previewManager.Toolbars.Count > 0
		End Function

#End Region 'LoadToolInformation

#Region "Navigate"

		Private Sub Navigate(ByVal forward As Boolean, ByVal validateStep As Boolean)
			If validateStep Then
				Select Case Me.CurrentStep
					Case WizardStep.ChooseLayout
						' No validation required in step one.

					Case WizardStep.Toolbars
						' No validation required in step two.

					Case WizardStep.PopupMenus
						' No validation required in step three.

					Case WizardStep.Tools
						' No validation required in step four.

					Case WizardStep.Importing
						' No validation required in step five.

				End Select
			End If

			Dim nextStep As WizardStep

			' From Tools, Next finishes: the import runs and the dialog closes with OK instead of
			' showing another step.
			Select Case Me.CurrentStep
				Case WizardStep.ChooseLayout
					If forward = False Then
						Return
					End If

					nextStep = WizardStep.Toolbars

				Case WizardStep.Toolbars
					nextStep = If(forward, WizardStep.PopupMenus, WizardStep.ChooseLayout)

				Case WizardStep.PopupMenus
					nextStep = If(forward, WizardStep.Tools, WizardStep.Toolbars)

				Case WizardStep.Tools
					If forward Then
						' PerformImport switches to the Importing step itself, so the progress
						' panel is visible while tools are copied.
						Me.PerformImport()

						Me.DialogResult = DialogResult.OK
						Me.Close()

						Return
					End If

					nextStep = WizardStep.PopupMenus

				Case WizardStep.Importing
					' Importing is a terminal step: Next does nothing, and Back would return to
					' Tools, although VerifyButtons disables it there.
					If forward Then
						Return
					End If
					nextStep = WizardStep.Tools

				Case Else
					Return

			End Select

			Me.Navigate(nextStep)
		End Sub

		Private Sub Navigate(ByVal [step] As WizardStep)
			' Assigning through the property switches panels, header text and buttons together.
			Me.CurrentStep = [step]
		End Sub

#End Region 'Navigate

#Region "PerformImport"

		Private Sub PerformImport()
			Dim manager As UltraToolbarsManager = Me.managerBeingUpdated

			Me.Navigate(WizardStep.Importing)

			Cursor.Current = Cursors.WaitCursor

			' This is done to prevent all the code that gets executed
			' from an AboutToAddToCollection event handler from getting executed.
			'
			Dim prevDesignerChangeNotificationsEnabled As Boolean = CType(manager, IUltraComponent).DesignerChangeNotificationsEnabled
			CType(manager, IUltraComponent).DesignerChangeNotificationsEnabled = False

			Me.previewManager.BeginUpdate()
			manager.BeginUpdate()

			Me.prgImport.Value = 0
			' Menus are counted twice because each checked menu advances the bar once as a root
			' tool and once when its children are added. For example, 2 menus, 1 toolbar and 3
			' tools give 2 + 1 + 3 + 2 = 8 steps.
			Me.prgImport.Maximum = Me.lvwPopupMenus.CheckedIndices.Count + _
									Me.lvwToolbars.CheckedIndices.Count + _
									Me.lvwTools.CheckedIndices.Count + _
									Me.lvwPopupMenus.CheckedIndices.Count

			Me.prgTask.Value = 0
			Me.StartTask(Me.lvwPopupMenus.CheckedIndices.Count + Me.lvwTools.CheckedIndices.Count, SR.GetString("ImportToolsWizard_ImportTaskRootTools"))

			' Add each root tool.
			Dim itemTool As ToolBase

			' Root tools are added before any toolbar or menu children, because the AddTool calls
			' below look child tools up by key in manager.Tools.
			For Each item As ListViewItem In Me.lvwTools.CheckedItems
				itemTool = TryCast(item.Tag, ToolBase)
				'It is possible for the user to add multiple tools to the ToolbarsManager
				'from this design time wizard control. Therefore check to make sure the tool
				'is not added prior to adding it.
				'
				If Not manager.Tools.Exists(itemTool.Key) Then
					' A clone is added, so the target manager never holds an object owned by the
					' preview manager.
					manager.Tools.Add(itemTool.CloneTool)
				End If
				Me.IncrementTask()
			Next item

			Dim itemPopupMenu As ToolBase

			For Each item As ListViewItem In Me.lvwPopupMenus.CheckedItems
				itemPopupMenu = TryCast(item.Tag, ToolBase)
				'See comment in the code above.
				If Not manager.Tools.Exists(itemPopupMenu.Key) Then
					manager.Tools.Add(itemPopupMenu.CloneTool)
				End If
				Me.IncrementTask()
			Next item

			' Add the child tools.
			Me.StartTask(Me.lvwPopupMenus.CheckedIndices.Count, SR.GetString("ImportToolsWizard_ImportTaskMenuTools"))

			Dim parentSourceTool As PopupMenuTool

			Dim parentDestinationTool As PopupMenuTool

			For Each item As ListViewItem In Me.lvwPopupMenus.CheckedItems
				parentSourceTool = DirectCast(item.Tag, PopupMenuTool)

				' Children are copied only when the key resolves to a menu; if the target already
				' had a non-menu tool with that key, this menu is skipped and the bar is not
				' advanced.
				If TypeOf (manager.Tools.Item(parentSourceTool.Key)) Is PopupMenuTool Then
					parentDestinationTool = TryCast(manager.Tools.Item(parentSourceTool.Key), PopupMenuTool)

					For Each childSourceTool As ToolBase In parentSourceTool.Tools
						' Only children whose own row is checked are added, so unchecking a tool
						' removes it from every imported menu and toolbar.
						If Me.IsObjectChecked(childSourceTool) Then
							Dim childDestinationTool As ToolBase = parentDestinationTool.Tools.AddTool(childSourceTool.Key)
							childDestinationTool.CopyToolSettings(childSourceTool)
						End If
					Next childSourceTool

					Me.IncrementTask()
				End If
			Next item

			' Add the toolbars.
			Me.StartTask(Me.lvwToolbars.CheckedIndices.Count, SR.GetString("ImportToolsWizard_ImportTaskToolbars"))

			Dim sourceToolbar As UltraToolbar
			Dim destinationToolbar As UltraToolbar

			For Each item As ListViewItem In Me.lvwToolbars.CheckedItems
				sourceToolbar = DirectCast(item.Tag, UltraToolbar)

				' A toolbar key already in the target is reused rather than cloned, and the
				' checked tools are appended to it.
				If manager.Toolbars.Exists(sourceToolbar.Key) = False Then
					destinationToolbar = sourceToolbar.Clone()
					' A manager that already has a MainMenuBar gets the imported
					' toolbar as a regular toolbar.
					'
					If manager.MainMenuBar IsNot Nothing AndAlso destinationToolbar.IsMainMenuBar Then
						destinationToolbar.IsMainMenuBar = False
					End If
					manager.Toolbars.Add(destinationToolbar)
				Else
					destinationToolbar = manager.Toolbars(sourceToolbar.Key)
				End If

				For Each tool As ToolBase In sourceToolbar.Tools
					If Me.IsObjectChecked(tool) Then
						Dim toolDestination As ToolBase = destinationToolbar.Tools.AddTool(tool.Key)
						toolDestination.CopyToolSettings(tool)
					End If
				Next tool

				Me.IncrementTask()
			Next item

			' Updates end in reverse order of BeginUpdate, and notifications are restored only
			' after the target manager has finished updating.
			manager.EndUpdate()
			Me.previewManager.EndUpdate()

			CType(manager, IUltraComponent).DesignerChangeNotificationsEnabled = prevDesignerChangeNotificationsEnabled

			Cursor.Current = Cursors.Default
		End Sub

#End Region 'PerformImport

#Region "ProcessPendingListViewChecks"

		Private Delegate Sub ProcessPendingItemCheckHandler(ByVal list As ListView, ByVal argList As ArrayList, ByVal tools As ToolsCollectionBase)
		Private Sub ProcessPendingListViewChecks(ByVal list As ListView, ByVal argList As ArrayList, ByVal tools As ToolsCollectionBase)
			Dim e As ItemCheckEventArgs
			Dim item As ListViewItem
			' The pending events are copied and the list emptied first, so an ItemCheck raised
			' while they are processed queues a fresh deferred call.
			Dim pending As New ArrayList(argList)
			argList.Clear()
			For Each e In pending
				item = list.Items(e.Index)
				' The owner's tool collection is read from the row's Tag, so the tools argument
				' from the scheduling call is replaced for every queued event.
				If TypeOf item.Tag Is UltraToolbar Then
					tools = DirectCast(item.Tag, UltraToolbar).Tools
				Else
					tools = DirectCast(item.Tag, PopupMenuTool).Tools
				End If

				' Indeterminate values fall through both branches and cascade nothing.
				If e.NewValue = CheckState.Checked Then
					Me.EnsureToolsAreSelected(tools)
				ElseIf e.NewValue = CheckState.Unchecked Then
					Me.UncheckToolHelper(tools)
				End If
			Next e
		End Sub

#End Region 'ProcessPendingListViewChecks

#Region "ShowControl"

		Private Sub ShowControl(ByVal [step] As WizardStep)
			Me.SuspendLayout()

			' Every step panel is listed so exactly one is shown, enabled and docked to fill while
			' the rest are hidden, disabled and undocked.
			Dim controlList As Control() = {Me.pnlStepChooseLayoutFile, _
											Me.pnlStepPopupMenuList, _
											Me.pnlStepToolbarsList, _
											Me.pnlStepToolsList, _
											Me.pnlStepImporting}
			Dim targetControl As Control = Me.GetControl([step])
			Dim ctlTemp As Control

			For Each ctlTemp In controlList
				If targetControl Is ctlTemp Then
					ctlTemp.BringToFront()
					ctlTemp.Enabled = True
					ctlTemp.Visible = True
					ctlTemp.Dock = DockStyle.Fill
				Else
					ctlTemp.SendToBack()
					ctlTemp.Enabled = False
					ctlTemp.Visible = False
					ctlTemp.Dock = DockStyle.None
				End If
			Next ctlTemp

			Me.ResumeLayout()
		End Sub

#End Region 'ShowControl

#Region "StartTask"

		Private Sub StartTask(ByVal maxValue As Integer, ByVal taskDescription As String)
			Me.lblTaskProgress.Text = taskDescription
			' Update forces the label to repaint now, since the import runs on the UI thread
			' without returning to the message loop between phases.
			Me.lblTaskProgress.Update()

			Me.prgTask.Value = Me.prgTask.Minimum
			Me.prgTask.Maximum = maxValue
		End Sub

#End Region 'StartTask

#Region "UncheckToolHelper"

		Private Sub UncheckToolHelper(ByVal tools As ToolsCollectionBase)
			If Me.tempUncheckToolList Is Nothing Then
				Me.tempUncheckToolList = New ArrayList(3)
			End If
			' The owner is recorded for the whole call so instances on it, or on any owner further
			' up an uncheck in progress, are not counted as still in use.
			Me.tempUncheckToolList.Add(tools.Owner)

			' Build a list of the tools that need to be unchecked.
			Dim toolList As New ArrayList(5)
			Dim sharedInstancesChecked As Integer
			Dim isToolListed As Boolean

			For Each tool As ToolBase In tools
				sharedInstancesChecked = 0

				' A tool stays checked if any other instance of it sits on a checked owner that is
				' not being unchecked. For example, a tool on toolbar A and menu B: unchecking A
				' finds the instance on checked B, counts 1, and leaves the tool checked.
				For Each sharedInstance As ToolBase In tool.SharedProps.ToolInstances
					If Me.IsSameObject(sharedInstance.OwnerInternal, tools.Owner) = False Then
						isToolListed = False
						For Each toolOwner As Object In Me.tempUncheckToolList
							If Me.IsSameObject(sharedInstance.OwnerInternal, toolOwner) = True Then
								isToolListed = True
								Exit For
							End If
						Next toolOwner

						' Root instances live in the manager's own collection rather than on a
						' toolbar or menu, so they never keep a tool checked.
						If Not sharedInstance.IsRootTool AndAlso isToolListed = False AndAlso Me.IsObjectChecked(sharedInstance.OwnerInternal) = True Then
							sharedInstancesChecked += 1
						End If
					End If
				Next sharedInstance

				If sharedInstancesChecked = 0 Then
					toolList.Add(tool)
				End If
			Next tool

			' Find and uncheck all tools in the list.
			Dim list As ListView
			Dim item As ListViewItem
			Dim sourceTool As ToolBase

			For Each targetTool As ToolBase In toolList
				list = If(TypeOf targetTool Is PopupMenuTool, Me.lvwPopupMenus, Me.lvwTools)

				For i As Integer = list.Items.Count - 1 To 0 Step -1
					item = list.Items(i)
					sourceTool = TryCast(item.Tag, ToolBase)
					If sourceTool.IsSameLogicalTool(targetTool) Then
						' Handlers stay attached here, so unchecking a menu row queues its own
						' deferred cascade through lvwPopupMenus_ItemCheck.
						list.Items(i).Checked = False
					End If
				Next i
			Next targetTool

			' Removed once this owner is done so later, unrelated unchecks are not influenced by
			' it.
			Me.tempUncheckToolList.Remove(tools.Owner)

			Me.VerifyButtons()
		End Sub

#End Region 'UncheckToolHelper

#Region "VerifyButtons"

		Private Sub VerifyButtons()
			' The caption is reset each time because only the Tools step relabels Next as Finish.
			Me.buttonNext.Text = SR.GetString("ImportToolsWizard_Next")
			Me.buttonCancel.Enabled = True

			Select Case Me.CurrentStep
				Case WizardStep.ChooseLayout
					Me.buttonBack.Enabled = False
					Me.buttonNext.Enabled = Me.txtFilename.Text.Length > 0

				Case WizardStep.Toolbars
					Me.buttonBack.Enabled = True
					Me.buttonNext.Enabled = True

				Case WizardStep.PopupMenus
					Me.buttonBack.Enabled = True
					Me.buttonNext.Enabled = True

				Case WizardStep.Tools
					Me.buttonBack.Enabled = True
					' Finish needs at least one checked row in any list; checking nothing would
					' import nothing.
					Me.buttonNext.Enabled = Me.lvwPopupMenus.CheckedItems.Count > 0 OrElse Me.lvwToolbars.CheckedItems.Count > 0 OrElse Me.lvwTools.CheckedItems.Count > 0

					Me.buttonNext.Text = SR.GetString("ImportToolsWizard_Finish")

				Case WizardStep.Importing
					' While importing every button is disabled, including Cancel, so the dialog
					' cannot be closed mid-import.
					Me.buttonBack.Enabled = False
					Me.buttonNext.Enabled = False
					Me.buttonCancel.Enabled = False

			End Select
		End Sub

#End Region 'VerifyButtons

#End Region 'Private Methods

	End Class

#End Region 'ImportToolsDialog Class

End Namespace
