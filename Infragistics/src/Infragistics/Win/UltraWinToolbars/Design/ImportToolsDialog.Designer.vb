Namespace Infragistics.Win.UltraWinToolbars.Design

	Partial Class ImportToolsDialog
		Inherits System.Windows.Forms.Form

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				If Not (components Is Nothing) Then
					components.Dispose()
				End If
			End If
			MyBase.Dispose(disposing)
		End Sub

		Private components As System.ComponentModel.IContainer

		Private Sub InitializeComponent()
			Me.components = New System.ComponentModel.Container
			Me.pnlPreviewManager = New System.Windows.Forms.Panel
			Me.cmdGetFilename = New System.Windows.Forms.Button
			Me.txtFilename = New System.Windows.Forms.TextBox
			Me.lblFilename = New System.Windows.Forms.Label
			Me.ofdLayoutFile = New System.Windows.Forms.OpenFileDialog
			Me.pnlBottomNavigation = New System.Windows.Forms.Panel
			Me.lblHorzLine = New System.Windows.Forms.Label
			Me.buttonCancel = New System.Windows.Forms.Button
			Me.buttonNext = New System.Windows.Forms.Button
			Me.buttonBack = New System.Windows.Forms.Button
			Me.pnlStepChooseLayoutFile = New System.Windows.Forms.Panel
			Me.lblChooseLayoutInstructions = New System.Windows.Forms.Label
			Me.pnlStepToolsList = New System.Windows.Forms.Panel
			Me.lvwTools = New System.Windows.Forms.ListView
			Me.lvwToolsColumnKey = New System.Windows.Forms.ColumnHeader
			Me.lvwToolsColumnCaption = New System.Windows.Forms.ColumnHeader
			Me.lvwToolsColumnCategory = New System.Windows.Forms.ColumnHeader
			Me.lvwToolsColumnShortcut = New System.Windows.Forms.ColumnHeader
			Me.lvwToolsColumnToolType = New System.Windows.Forms.ColumnHeader
			Me.ilToolImages = New System.Windows.Forms.ImageList(Me.components)
			Me.lblToolsPageOverview = New System.Windows.Forms.Label
			Me.pnlStepToolbarsList = New System.Windows.Forms.Panel
			Me.lblToolbarsPageOverview = New System.Windows.Forms.Label
			Me.lvwToolbars = New System.Windows.Forms.ListView
			Me.lvwToolbarsColumnKey = New System.Windows.Forms.ColumnHeader
			Me.lvwToolbarsColumnCaption = New System.Windows.Forms.ColumnHeader
			Me.lvwToolbarsColumnType = New System.Windows.Forms.ColumnHeader
			Me.pnlStepPopupMenuList = New System.Windows.Forms.Panel
			Me.lblPopupMenusPageOverview = New System.Windows.Forms.Label
			Me.lvwPopupMenus = New System.Windows.Forms.ListView
			Me.lvwPopupMenusColumnKey = New System.Windows.Forms.ColumnHeader
			Me.lvwPopupMenusColumnCaption = New System.Windows.Forms.ColumnHeader
			Me.lvwPopupMenusColumnCategory = New System.Windows.Forms.ColumnHeader
			Me.lvwPopupMenusColumnShortcut = New System.Windows.Forms.ColumnHeader
			Me.pnlTopDescription = New System.Windows.Forms.Panel
			Me.lblHorzLineTop = New System.Windows.Forms.Label
			Me.lblHeaderSubtitle = New System.Windows.Forms.Label
			Me.lblHeaderTitle = New System.Windows.Forms.Label
			Me.pnlLeftSpacer = New System.Windows.Forms.Panel
			Me.pnlStepImporting = New System.Windows.Forms.Panel
			Me.lblOverallProgress = New System.Windows.Forms.Label
			Me.prgImport = New System.Windows.Forms.ProgressBar
			Me.lblTaskProgress = New System.Windows.Forms.Label
			Me.prgTask = New System.Windows.Forms.ProgressBar
			Me.pnlBottomNavigation.SuspendLayout()
			Me.pnlStepChooseLayoutFile.SuspendLayout()
			Me.pnlStepToolsList.SuspendLayout()
			Me.pnlStepToolbarsList.SuspendLayout()
			Me.pnlStepPopupMenuList.SuspendLayout()
			Me.pnlTopDescription.SuspendLayout()
			Me.pnlStepImporting.SuspendLayout()
			Me.SuspendLayout()
			'
			'pnlPreviewManager
			'
			Me.pnlPreviewManager.Location = New System.Drawing.Point(304, 144)
			Me.pnlPreviewManager.Name = "pnlPreviewManager"
			Me.pnlPreviewManager.Size = New System.Drawing.Size(32, 24)
			Me.pnlPreviewManager.TabIndex = 1
			Me.pnlPreviewManager.Visible = False
			'
			'cmdGetFilename
			'
			Me.cmdGetFilename.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.cmdGetFilename.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
			Me.cmdGetFilename.Location = New System.Drawing.Point(442, 64)
			Me.cmdGetFilename.Name = "cmdGetFilename"
			Me.cmdGetFilename.Size = New System.Drawing.Size(22, 20)
			Me.cmdGetFilename.TabIndex = 11
			Me.cmdGetFilename.Text = "..."
			Me.cmdGetFilename.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
			'
			'txtFilename
			'
			Me.txtFilename.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.txtFilename.BackColor = System.Drawing.SystemColors.Control
			Me.txtFilename.Location = New System.Drawing.Point(8, 64)
			Me.txtFilename.Name = "txtFilename"
			Me.txtFilename.Size = New System.Drawing.Size(426, 21)
			Me.txtFilename.TabIndex = 10
			Me.txtFilename.Text = ""
			'
			'lblFilename
			'
			Me.lblFilename.AutoSize = True
			Me.lblFilename.Location = New System.Drawing.Point(8, 48)
			Me.lblFilename.Name = "lblFilename"
			Me.lblFilename.Size = New System.Drawing.Size(62, 14)
			Me.lblFilename.TabIndex = 9
			Me.lblFilename.Text = "Layout File:"
			'
			'pnlBottomNavigation
			'
			Me.pnlBottomNavigation.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblHorzLine, Me.buttonCancel, Me.buttonNext, Me.buttonBack})
			Me.pnlBottomNavigation.Dock = System.Windows.Forms.DockStyle.Bottom
			Me.pnlBottomNavigation.Location = New System.Drawing.Point(0, 296)
			Me.pnlBottomNavigation.Name = "pnlBottomNavigation"
			Me.pnlBottomNavigation.Size = New System.Drawing.Size(506, 48)
			Me.pnlBottomNavigation.TabIndex = 13
			'
			'lblHorzLine
			'
			Me.lblHorzLine.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.lblHorzLine.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
			Me.lblHorzLine.Location = New System.Drawing.Point(4, 0)
			Me.lblHorzLine.Name = "lblHorzLine"
			Me.lblHorzLine.Size = New System.Drawing.Size(498, 3)
			Me.lblHorzLine.TabIndex = 11
			'
			'buttonCancel
			'
			Me.buttonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
			Me.buttonCancel.ImeMode = System.Windows.Forms.ImeMode.NoControl
			Me.buttonCancel.Location = New System.Drawing.Point(432, 16)
			Me.buttonCancel.Name = "buttonCancel"
			Me.buttonCancel.Size = New System.Drawing.Size(64, 24)
			Me.buttonCancel.TabIndex = 10
			Me.buttonCancel.Text = "Cancel"
			'
			'buttonNext
			'
			Me.buttonNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.buttonNext.ImeMode = System.Windows.Forms.ImeMode.NoControl
			Me.buttonNext.Location = New System.Drawing.Point(352, 16)
			Me.buttonNext.Name = "buttonNext"
			Me.buttonNext.Size = New System.Drawing.Size(64, 24)
			Me.buttonNext.TabIndex = 8
			Me.buttonNext.Text = "&Next >"
			'
			'buttonBack
			'
			Me.buttonBack.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.buttonBack.Enabled = False
			Me.buttonBack.ImeMode = System.Windows.Forms.ImeMode.NoControl
			Me.buttonBack.Location = New System.Drawing.Point(288, 16)
			Me.buttonBack.Name = "buttonBack"
			Me.buttonBack.Size = New System.Drawing.Size(64, 24)
			Me.buttonBack.TabIndex = 7
			Me.buttonBack.Text = "< &Back"
			'
			'pnlStepChooseLayoutFile
			'
			Me.pnlStepChooseLayoutFile.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblChooseLayoutInstructions, Me.lblFilename, Me.txtFilename, Me.cmdGetFilename, Me.pnlPreviewManager})
			Me.pnlStepChooseLayoutFile.Location = New System.Drawing.Point(56, 96)
			Me.pnlStepChooseLayoutFile.Name = "pnlStepChooseLayoutFile"
			Me.pnlStepChooseLayoutFile.Size = New System.Drawing.Size(474, 224)
			Me.pnlStepChooseLayoutFile.TabIndex = 15
			'
			'lblChooseLayoutInstructions
			'
			Me.lblChooseLayoutInstructions.Location = New System.Drawing.Point(0, 16)
			Me.lblChooseLayoutInstructions.Name = "lblChooseLayoutInstructions"
			Me.lblChooseLayoutInstructions.Size = New System.Drawing.Size(418, 32)
			Me.lblChooseLayoutInstructions.TabIndex = 12
			Me.lblChooseLayoutInstructions.Text = "Choose the layout file from which the Tools and/or Toolbars will be loaded."
			'
			'pnlStepToolsList
			'
			Me.pnlStepToolsList.Controls.AddRange(New System.Windows.Forms.Control() {Me.lvwTools, Me.lblToolsPageOverview})
			Me.pnlStepToolsList.Location = New System.Drawing.Point(8, 112)
			Me.pnlStepToolsList.Name = "pnlStepToolsList"
			Me.pnlStepToolsList.Size = New System.Drawing.Size(474, 224)
			Me.pnlStepToolsList.TabIndex = 16
			'
			'lvwTools
			'
			Me.lvwTools.AllowColumnReorder = True
			Me.lvwTools.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.lvwTools.CheckBoxes = True
			Me.lvwTools.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.lvwToolsColumnKey, Me.lvwToolsColumnCaption, Me.lvwToolsColumnCategory, Me.lvwToolsColumnShortcut, Me.lvwToolsColumnToolType})
			Me.lvwTools.FullRowSelect = True
			Me.lvwTools.GridLines = True
			Me.lvwTools.Location = New System.Drawing.Point(0, 64)
			Me.lvwTools.Name = "lvwTools"
			Me.lvwTools.Size = New System.Drawing.Size(456, 152)
			Me.lvwTools.SmallImageList = Me.ilToolImages
			Me.lvwTools.TabIndex = 4
			Me.lvwTools.View = System.Windows.Forms.View.Details
			'
			'lvwToolsColumnKey
			'
			Me.lvwToolsColumnKey.Text = "Key"
			Me.lvwToolsColumnKey.Width = 120
			'
			'lvwToolsColumnCaption
			'
			Me.lvwToolsColumnCaption.Text = "Caption"
			Me.lvwToolsColumnCaption.Width = 108
			'
			'lvwToolsColumnCategory
			'
			Me.lvwToolsColumnCategory.Text = "Category"
			Me.lvwToolsColumnCategory.Width = 120
			'
			'lvwToolsColumnShortcut
			'
			Me.lvwToolsColumnShortcut.Text = "Shortcut"
			Me.lvwToolsColumnShortcut.Width = 80
			'
			'lvwToolsColumnToolType
			'
			Me.lvwToolsColumnToolType.Text = "Tool Type"
			'
			'ilToolImages
			'
			Me.ilToolImages.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
			Me.ilToolImages.ImageSize = New System.Drawing.Size(16, 16)
			Me.ilToolImages.TransparentColor = System.Drawing.Color.Transparent
			'
			'lblToolsPageOverview
			'
			Me.lblToolsPageOverview.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.lblToolsPageOverview.Location = New System.Drawing.Point(0, 8)
			Me.lblToolsPageOverview.Name = "lblToolsPageOverview"
			Me.lblToolsPageOverview.Size = New System.Drawing.Size(456, 56)
			Me.lblToolsPageOverview.TabIndex = 5
			Me.lblToolsPageOverview.Text = "Select the tools that should be imported. By default, tools on the checked Toolba" & _
			"rs and PopupMenuTools from the previous steps will be checked."
			'
			'pnlStepToolbarsList
			'
			Me.pnlStepToolbarsList.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblToolbarsPageOverview, Me.lvwToolbars})
			Me.pnlStepToolbarsList.Location = New System.Drawing.Point(24, 72)
			Me.pnlStepToolbarsList.Name = "pnlStepToolbarsList"
			Me.pnlStepToolbarsList.Size = New System.Drawing.Size(474, 224)
			Me.pnlStepToolbarsList.TabIndex = 17
			'
			'lblToolbarsPageOverview
			'
			Me.lblToolbarsPageOverview.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.lblToolbarsPageOverview.Location = New System.Drawing.Point(0, 8)
			Me.lblToolbarsPageOverview.Name = "lblToolbarsPageOverview"
			Me.lblToolbarsPageOverview.Size = New System.Drawing.Size(456, 56)
			Me.lblToolbarsPageOverview.TabIndex = 1
			Me.lblToolbarsPageOverview.Text = "Select the toolbars that should be imported. By default all of the tools on each" & _
			" selected toolbar will be imported as well. This includes the tools within Popup" & _
			"MenuTools that are located on the checked toolbars."
			'
			'lvwToolbars
			'
			Me.lvwToolbars.AllowColumnReorder = True
			Me.lvwToolbars.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.lvwToolbars.CheckBoxes = True
			Me.lvwToolbars.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.lvwToolbarsColumnKey, Me.lvwToolbarsColumnCaption, Me.lvwToolbarsColumnType})
			Me.lvwToolbars.FullRowSelect = True
			Me.lvwToolbars.GridLines = True
			Me.lvwToolbars.Location = New System.Drawing.Point(0, 64)
			Me.lvwToolbars.Name = "lvwToolbars"
			Me.lvwToolbars.Size = New System.Drawing.Size(456, 152)
			Me.lvwToolbars.TabIndex = 0
			Me.lvwToolbars.View = System.Windows.Forms.View.Details
			'
			'lvwToolbarsColumnKey
			'
			Me.lvwToolbarsColumnKey.Text = "Key"
			Me.lvwToolbarsColumnKey.Width = 146
			'
			'lvwToolbarsColumnCaption
			'
			Me.lvwToolbarsColumnCaption.Text = "Caption"
			Me.lvwToolbarsColumnCaption.Width = 141
			'
			'lvwToolbarsColumnType
			'
			Me.lvwToolbarsColumnType.Text = "Type"
			Me.lvwToolbarsColumnType.Width = 108
			'
			'pnlStepPopupMenuList
			'
			Me.pnlStepPopupMenuList.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblPopupMenusPageOverview, Me.lvwPopupMenus})
			Me.pnlStepPopupMenuList.Location = New System.Drawing.Point(24, 88)
			Me.pnlStepPopupMenuList.Name = "pnlStepPopupMenuList"
			Me.pnlStepPopupMenuList.Size = New System.Drawing.Size(474, 224)
			Me.pnlStepPopupMenuList.TabIndex = 18
			'
			'lblPopupMenusPageOverview
			'
			Me.lblPopupMenusPageOverview.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.lblPopupMenusPageOverview.Location = New System.Drawing.Point(0, 8)
			Me.lblPopupMenusPageOverview.Name = "lblPopupMenusPageOverview"
			Me.lblPopupMenusPageOverview.Size = New System.Drawing.Size(456, 56)
			Me.lblPopupMenusPageOverview.TabIndex = 3
			Me.lblPopupMenusPageOverview.Text = "Select the PopupMenuTools that should be imported. By default, all tools within " & _
			"the PopupMenuTool's Tools collection will be imported as well."
			'
			'lvwPopupMenus
			'
			Me.lvwPopupMenus.AllowColumnReorder = True
			Me.lvwPopupMenus.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.lvwPopupMenus.CheckBoxes = True
			Me.lvwPopupMenus.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.lvwPopupMenusColumnKey, Me.lvwPopupMenusColumnCaption, Me.lvwPopupMenusColumnCategory, Me.lvwPopupMenusColumnShortcut})
			Me.lvwPopupMenus.FullRowSelect = True
			Me.lvwPopupMenus.GridLines = True
			Me.lvwPopupMenus.Location = New System.Drawing.Point(0, 64)
			Me.lvwPopupMenus.Name = "lvwPopupMenus"
			Me.lvwPopupMenus.Size = New System.Drawing.Size(456, 152)
			Me.lvwPopupMenus.TabIndex = 2
			Me.lvwPopupMenus.View = System.Windows.Forms.View.Details
			'
			'lvwPopupMenusColumnKey
			'
			Me.lvwPopupMenusColumnKey.Text = "Key"
			Me.lvwPopupMenusColumnKey.Width = 120
			'
			'lvwPopupMenusColumnCaption
			'
			Me.lvwPopupMenusColumnCaption.Text = "Caption"
			Me.lvwPopupMenusColumnCaption.Width = 108
			'
			'lvwPopupMenusColumnCategory
			'
			Me.lvwPopupMenusColumnCategory.Text = "Category"
			Me.lvwPopupMenusColumnCategory.Width = 120
			'
			'lvwPopupMenusColumnShortcut
			'
			Me.lvwPopupMenusColumnShortcut.Text = "Shortcut"
			Me.lvwPopupMenusColumnShortcut.Width = 80
			'
			'pnlTopDescription
			'
			Me.pnlTopDescription.BackColor = System.Drawing.Color.White
			Me.pnlTopDescription.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblHorzLineTop, Me.lblHeaderSubtitle, Me.lblHeaderTitle})
			Me.pnlTopDescription.Dock = System.Windows.Forms.DockStyle.Top
			Me.pnlTopDescription.Name = "pnlTopDescription"
			Me.pnlTopDescription.Size = New System.Drawing.Size(506, 60)
			Me.pnlTopDescription.TabIndex = 19
			'
			'lblHorzLineTop
			'
			Me.lblHorzLineTop.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.lblHorzLineTop.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
			Me.lblHorzLineTop.Location = New System.Drawing.Point(4, 57)
			Me.lblHorzLineTop.Name = "lblHorzLineTop"
			Me.lblHorzLineTop.Size = New System.Drawing.Size(498, 3)
			Me.lblHorzLineTop.TabIndex = 12
			'
			'lblHeaderSubtitle
			'
			Me.lblHeaderSubtitle.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
				  Or System.Windows.Forms.AnchorStyles.Left) _
				  Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.lblHeaderSubtitle.Location = New System.Drawing.Point(40, 28)
			Me.lblHeaderSubtitle.Name = "lblHeaderSubtitle"
			Me.lblHeaderSubtitle.Size = New System.Drawing.Size(456, 28)
			Me.lblHeaderSubtitle.TabIndex = 1
			Me.lblHeaderSubtitle.Text = "This will contain a brief description of the current page."
			'
			'lblHeaderTitle
			'
			Me.lblHeaderTitle.AutoSize = True
			Me.lblHeaderTitle.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
			Me.lblHeaderTitle.Location = New System.Drawing.Point(16, 8)
			Me.lblHeaderTitle.Name = "lblHeaderTitle"
			Me.lblHeaderTitle.Size = New System.Drawing.Size(156, 14)
			Me.lblHeaderTitle.TabIndex = 0
			Me.lblHeaderTitle.Text = "Import Tools And Toolbars"
			'
			'pnlLeftSpacer
			'
			Me.pnlLeftSpacer.Dock = System.Windows.Forms.DockStyle.Left
			Me.pnlLeftSpacer.Location = New System.Drawing.Point(0, 60)
			Me.pnlLeftSpacer.Name = "pnlLeftSpacer"
			Me.pnlLeftSpacer.Size = New System.Drawing.Size(32, 236)
			Me.pnlLeftSpacer.TabIndex = 20
			'
			'pnlStepImporting
			'
			Me.pnlStepImporting.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblOverallProgress, Me.prgImport, Me.lblTaskProgress, Me.prgTask})
			Me.pnlStepImporting.Location = New System.Drawing.Point(36, 64)
			Me.pnlStepImporting.Name = "pnlStepImporting"
			Me.pnlStepImporting.Size = New System.Drawing.Size(474, 224)
			Me.pnlStepImporting.TabIndex = 21
			'
			'lblOverallProgress
			'
			Me.lblOverallProgress.AutoSize = True
			Me.lblOverallProgress.Location = New System.Drawing.Point(32, 20)
			Me.lblOverallProgress.Name = "lblOverallProgress"
			Me.lblOverallProgress.Size = New System.Drawing.Size(162, 14)
			Me.lblOverallProgress.TabIndex = 1
			Me.lblOverallProgress.Text = "Importing Tools and Toolbars..."
			'
			'prgImport
			'
			Me.prgImport.Location = New System.Drawing.Point(32, 40)
			Me.prgImport.Name = "prgImport"
			Me.prgImport.Size = New System.Drawing.Size(368, 20)
			Me.prgImport.Step = 1
			Me.prgImport.TabIndex = 0
			'
			'lblTaskProgress
			'
			Me.lblTaskProgress.AutoSize = True
			Me.lblTaskProgress.Location = New System.Drawing.Point(32, 84)
			Me.lblTaskProgress.Name = "lblTaskProgress"
			Me.lblTaskProgress.Size = New System.Drawing.Size(21, 14)
			Me.lblTaskProgress.TabIndex = 1
			Me.lblTaskProgress.Text = "{0}"
			'
			'prgTask
			'
			Me.prgTask.Location = New System.Drawing.Point(32, 104)
			Me.prgTask.Name = "prgTask"
			Me.prgTask.Size = New System.Drawing.Size(368, 20)
			Me.prgTask.Step = 1
			Me.prgTask.TabIndex = 0
			'
			'ImportToolsDialog
			'
			Me.AcceptButton = Me.buttonNext
			Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
			Me.CancelButton = Me.buttonCancel
			Me.ClientSize = New System.Drawing.Size(506, 344)
			Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.pnlStepImporting, Me.pnlStepToolsList, Me.pnlLeftSpacer, Me.pnlBottomNavigation, Me.pnlTopDescription, Me.pnlStepChooseLayoutFile, Me.pnlStepToolbarsList, Me.pnlStepPopupMenuList})
			Me.Font = New System.Drawing.Font("Tahoma", 8.25!)
			Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
			Me.MaximizeBox = False
			Me.MinimizeBox = False
			Me.Name = "ImportToolsDialog"
			Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
			Me.Text = "Import Tools And Toolbars Wizard"
			AddHandler Me.Load, New System.EventHandler(AddressOf Me.ImportToolsDialog_Load)
			Me.pnlBottomNavigation.ResumeLayout(False)
			Me.pnlStepChooseLayoutFile.ResumeLayout(False)
			Me.pnlStepToolsList.ResumeLayout(False)
			Me.pnlStepToolbarsList.ResumeLayout(False)
			Me.pnlStepPopupMenuList.ResumeLayout(False)
			Me.pnlTopDescription.ResumeLayout(False)
			Me.pnlStepImporting.ResumeLayout(False)
			Me.ResumeLayout(False)
		End Sub

		Private WithEvents pnlPreviewManager As System.Windows.Forms.Panel
		Private WithEvents cmdGetFilename As System.Windows.Forms.Button
		Private WithEvents txtFilename As System.Windows.Forms.TextBox
		Private WithEvents lblFilename As System.Windows.Forms.Label
		Private WithEvents ofdLayoutFile As System.Windows.Forms.OpenFileDialog
		Private WithEvents pnlBottomNavigation As System.Windows.Forms.Panel
		Private WithEvents buttonCancel As System.Windows.Forms.Button
		Private WithEvents buttonNext As System.Windows.Forms.Button
		Private WithEvents buttonBack As System.Windows.Forms.Button
		Private WithEvents pnlStepChooseLayoutFile As System.Windows.Forms.Panel
		Private WithEvents pnlStepToolsList As System.Windows.Forms.Panel
		Private WithEvents pnlStepToolbarsList As System.Windows.Forms.Panel
		Private WithEvents pnlStepPopupMenuList As System.Windows.Forms.Panel
		Private WithEvents pnlTopDescription As System.Windows.Forms.Panel
		Private WithEvents lblChooseLayoutInstructions As System.Windows.Forms.Label
		Private WithEvents pnlLeftSpacer As System.Windows.Forms.Panel
		Private WithEvents lblHorzLine As System.Windows.Forms.Label
		Private WithEvents lblHorzLineTop As System.Windows.Forms.Label
		Private WithEvents lblHeaderTitle As System.Windows.Forms.Label
		Private WithEvents lblHeaderSubtitle As System.Windows.Forms.Label
		Private WithEvents lvwToolbars As System.Windows.Forms.ListView
		Private WithEvents lvwToolbarsColumnKey As System.Windows.Forms.ColumnHeader
		Private WithEvents lvwToolbarsColumnCaption As System.Windows.Forms.ColumnHeader
		Private WithEvents lvwToolbarsColumnType As System.Windows.Forms.ColumnHeader
		Private WithEvents lblToolbarsPageOverview As System.Windows.Forms.Label
		Private WithEvents lvwPopupMenus As System.Windows.Forms.ListView
		Private WithEvents lvwPopupMenusColumnKey As System.Windows.Forms.ColumnHeader
		Private WithEvents lvwPopupMenusColumnShortcut As System.Windows.Forms.ColumnHeader
		Private WithEvents lvwPopupMenusColumnCaption As System.Windows.Forms.ColumnHeader
		Private WithEvents lvwPopupMenusColumnCategory As System.Windows.Forms.ColumnHeader
		Private WithEvents lblToolsPageOverview As System.Windows.Forms.Label
		Private WithEvents lvwTools As System.Windows.Forms.ListView
		Private WithEvents lvwToolsColumnKey As System.Windows.Forms.ColumnHeader
		Private WithEvents lvwToolsColumnCaption As System.Windows.Forms.ColumnHeader
		Private WithEvents lvwToolsColumnCategory As System.Windows.Forms.ColumnHeader
		Private WithEvents lvwToolsColumnShortcut As System.Windows.Forms.ColumnHeader
		Private WithEvents lblPopupMenusPageOverview As System.Windows.Forms.Label
		Private WithEvents lvwToolsColumnToolType As System.Windows.Forms.ColumnHeader
		Private WithEvents ilToolImages As System.Windows.Forms.ImageList
		Private pnlStepImporting As System.Windows.Forms.Panel
		Private prgImport As System.Windows.Forms.ProgressBar
		Private lblOverallProgress As System.Windows.Forms.Label
		Private lblTaskProgress As System.Windows.Forms.Label
		Private prgTask As System.Windows.Forms.ProgressBar

	End Class

End Namespace
