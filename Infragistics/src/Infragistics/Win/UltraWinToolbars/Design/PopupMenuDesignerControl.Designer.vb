Namespace Infragistics.Win.UltraWinToolbars.Design
    Partial Class PopupMenuDesignerControl
        Inherits System.Windows.Forms.UserControl

        Private lstMenuTools As Infragistics.Win.IGControls.IGListBox
        Private lstAvailableTools As Infragistics.Win.IGControls.IGListBox
        Private pnlMenuTools As System.Windows.Forms.Panel
        Private pnlAvailableTools As System.Windows.Forms.Panel
        Private lblAvailableTools As Label
        Private spltVertical As Splitter
        Private lblPostMenuComboSpacer As Label
        Private pnlMenus As Panel
        Private cboPopupMenus As ComboBox
        Private btnNewMenu As Button
        Private lblToolInstructions As Label
        Private lblMenuTools As Label
        Private lblSpacer As Label

        'Form overrides dispose to clean up the component list.
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.Container = Nothing

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        Private Sub InitializeComponent()
            Me.lstMenuTools = New Infragistics.Win.IGControls.IGListBox()
            Me.lstAvailableTools = New Infragistics.Win.IGControls.IGListBox()
            Me.pnlMenuTools = New System.Windows.Forms.Panel()
            Me.pnlMenus = New System.Windows.Forms.Panel()
            Me.btnNewMenu = New System.Windows.Forms.Button()
            Me.cboPopupMenus = New System.Windows.Forms.ComboBox()
            Me.lblPostMenuComboSpacer = New System.Windows.Forms.Label()
            Me.pnlAvailableTools = New System.Windows.Forms.Panel()
            Me.lblAvailableTools = New System.Windows.Forms.Label()
            Me.lblToolInstructions = New System.Windows.Forms.Label()
            Me.spltVertical = New System.Windows.Forms.Splitter()
            Me.lblMenuTools = New System.Windows.Forms.Label()
            Me.lblSpacer = New System.Windows.Forms.Label()
            Me.pnlMenuTools.SuspendLayout()
            Me.pnlMenus.SuspendLayout()
            Me.pnlAvailableTools.SuspendLayout()
            Me.SuspendLayout()
            '
            'lstMenuTools
            '
            Me.lstMenuTools.AllowDrop = True
            Me.lstMenuTools.AutoDragItems = True
            Me.lstMenuTools.Dock = System.Windows.Forms.DockStyle.Fill
            Me.lstMenuTools.DrawInsertionMark = True
            Me.lstMenuTools.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
            Me.lstMenuTools.IntegralHeight = False
            Me.lstMenuTools.Location = New System.Drawing.Point(0, 52)
            Me.lstMenuTools.Name = "lstMenuTools"
            Me.lstMenuTools.Size = New System.Drawing.Size(292, 332)
            Me.lstMenuTools.TabIndex = 1
            AddHandler Me.lstMenuTools.MeasureItem, New MeasureItemEventHandler(AddressOf Me.OnMeasureTool)
            AddHandler Me.lstMenuTools.DoubleClick, AddressOf Me.lstMenuTools_DoubleClick
            AddHandler Me.lstMenuTools.DragOver, New DragEventHandler(AddressOf Me.lstMenuTools_DragOver)
            AddHandler Me.lstMenuTools.DragDrop, New DragEventHandler(AddressOf Me.lstMenuTools_DragDrop)
            AddHandler Me.lstMenuTools.QueryContinueDrag, New QueryContinueDragEventHandler(AddressOf Me.lstMenuTools_QueryContinueDrag)
            AddHandler Me.lstMenuTools.MouseUp, New MouseEventHandler(AddressOf Me.lstMenuTools_MouseUp)
            AddHandler Me.lstMenuTools.DrawItem, New DrawItemEventHandler(AddressOf Me.OnDrawTool)
            '
            'lstAvailableTools
            '
            Me.lstAvailableTools.AutoDragItems = True
            Me.lstAvailableTools.Dock = System.Windows.Forms.DockStyle.Fill
            Me.lstAvailableTools.DrawInsertionMark = True
            Me.lstAvailableTools.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
            Me.lstAvailableTools.IntegralHeight = False
            Me.lstAvailableTools.Location = New System.Drawing.Point(0, 116)
            Me.lstAvailableTools.Name = "lstAvailableTools"
            Me.lstAvailableTools.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
            Me.lstAvailableTools.Size = New System.Drawing.Size(300, 268)
            Me.lstAvailableTools.TabIndex = 1
            AddHandler Me.lstAvailableTools.MeasureItem, New MeasureItemEventHandler(AddressOf Me.OnMeasureTool)
            AddHandler Me.lstAvailableTools.QueryContinueDrag, New QueryContinueDragEventHandler(AddressOf Me.lstAvailableTools_QueryContinueDrag)
            AddHandler Me.lstAvailableTools.DrawItem, New DrawItemEventHandler(AddressOf Me.OnDrawTool)
            '
            'pnlMenuTools
            '
            Me.pnlMenuTools.Controls.AddRange(New System.Windows.Forms.Control() {Me.lstMenuTools, Me.pnlMenus, Me.lblPostMenuComboSpacer})
            Me.pnlMenuTools.Dock = System.Windows.Forms.DockStyle.Left
            Me.pnlMenuTools.Name = "pnlMenuTools"
            Me.pnlMenuTools.Size = New System.Drawing.Size(292, 384)
            Me.pnlMenuTools.TabIndex = 4
            '
            'pnlMenus
            '
            Me.pnlMenus.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblMenuTools, Me.btnNewMenu, Me.cboPopupMenus})
            Me.pnlMenus.Dock = System.Windows.Forms.DockStyle.Top
            Me.pnlMenus.Location = New System.Drawing.Point(0, 7)
            Me.pnlMenus.Name = "pnlMenus"
            Me.pnlMenus.Size = New System.Drawing.Size(292, 45)
            Me.pnlMenus.TabIndex = 4
            '
            'btnNewMenu
            '
            Me.btnNewMenu.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.btnNewMenu.Location = New System.Drawing.Point(244, 20)
            Me.btnNewMenu.Name = "btnNewMenu"
            Me.btnNewMenu.Size = New System.Drawing.Size(48, 21)
            Me.btnNewMenu.TabIndex = 4
            Me.btnNewMenu.Text = "New..."
            AddHandler Me.btnNewMenu.Click, New EventHandler(AddressOf Me.btnNewMenu_Click)
            '
            'cboPopupMenus
            '
            Me.cboPopupMenus.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.cboPopupMenus.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
            Me.cboPopupMenus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cboPopupMenus.Location = New System.Drawing.Point(0, 20)
            Me.cboPopupMenus.Name = "cboPopupMenus"
            Me.cboPopupMenus.Size = New System.Drawing.Size(240, 21)
            Me.cboPopupMenus.TabIndex = 3
            AddHandler Me.cboPopupMenus.SelectedIndexChanged, New EventHandler(AddressOf Me.cboPopupMenus_SelectedIndexChanged)
            AddHandler Me.cboPopupMenus.MeasureItem, New MeasureItemEventHandler(AddressOf Me.OnMeasureTool)
            AddHandler Me.cboPopupMenus.DrawItem, New DrawItemEventHandler(AddressOf Me.OnDrawTool)
            '
            'lblPostMenuComboSpacer
            '
            Me.lblPostMenuComboSpacer.Dock = System.Windows.Forms.DockStyle.Top
            Me.lblPostMenuComboSpacer.Name = "lblPostMenuComboSpacer"
            Me.lblPostMenuComboSpacer.Size = New System.Drawing.Size(292, 7)
            Me.lblPostMenuComboSpacer.TabIndex = 3
            '
            'pnlAvailableTools
            '
            Me.pnlAvailableTools.Controls.AddRange(New System.Windows.Forms.Control() {Me.lstAvailableTools, Me.lblAvailableTools, Me.lblToolInstructions, Me.lblSpacer})
            Me.pnlAvailableTools.Dock = System.Windows.Forms.DockStyle.Fill
            Me.pnlAvailableTools.Location = New System.Drawing.Point(300, 0)
            Me.pnlAvailableTools.Name = "pnlAvailableTools"
            Me.pnlAvailableTools.Size = New System.Drawing.Size(300, 384)
            Me.pnlAvailableTools.TabIndex = 5
            AddHandler Me.pnlAvailableTools.Resize, New EventHandler(AddressOf Me.pnlAvailableTools_Resize)
            '
            'lblAvailableTools
            '
            Me.lblAvailableTools.Dock = System.Windows.Forms.DockStyle.Top
            Me.lblAvailableTools.Location = New System.Drawing.Point(0, 96)
            Me.lblAvailableTools.Name = "lblAvailableTools"
            Me.lblAvailableTools.Size = New System.Drawing.Size(300, 20)
            Me.lblAvailableTools.TabIndex = 2
            Me.lblAvailableTools.Text = "Available Tools:"
            '
            'lblToolInstructions
            '
            Me.lblToolInstructions.Dock = System.Windows.Forms.DockStyle.Top
            Me.lblToolInstructions.Location = New System.Drawing.Point(0, 32)
            Me.lblToolInstructions.Name = "lblToolInstructions"
            Me.lblToolInstructions.Size = New System.Drawing.Size(300, 64)
            Me.lblToolInstructions.TabIndex = 3
            Me.lblToolInstructions.Text = "The following is a list of the current tools that can be placed on the menu. To " & _
                "update the menu, select the menu to edit in the combo box and then drag tools fro" & _
                "m the list below into the list on the left."
            '
            'spltVertical
            '
            Me.spltVertical.Location = New System.Drawing.Point(292, 0)
            Me.spltVertical.Name = "spltVertical"
            Me.spltVertical.Size = New System.Drawing.Size(8, 384)
            Me.spltVertical.TabIndex = 6
            Me.spltVertical.TabStop = False
            '
            'lblMenuTools
            '
            Me.lblMenuTools.AutoSize = True
            Me.lblMenuTools.Location = New System.Drawing.Point(4, 4)
            Me.lblMenuTools.Name = "lblMenuTools"
            Me.lblMenuTools.Size = New System.Drawing.Size(76, 13)
            Me.lblMenuTools.TabIndex = 5
            Me.lblMenuTools.Text = "Current Menu:"
            Me.lblMenuTools.TextAlign = System.Drawing.ContentAlignment.BottomLeft
            '
            'lblSpacer
            '
            Me.lblSpacer.Dock = System.Windows.Forms.DockStyle.Top
            Me.lblSpacer.Name = "lblSpacer"
            Me.lblSpacer.Size = New System.Drawing.Size(300, 32)
            Me.lblSpacer.TabIndex = 4
            '
            'PopupMenuDesignerControl
            '
            Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.pnlAvailableTools, Me.spltVertical, Me.pnlMenuTools})
            Me.Name = "PopupMenuDesignerControl"
            Me.Size = New System.Drawing.Size(600, 384)
            AddHandler Me.Load, New EventHandler(AddressOf Me.PopupMenuDesignerControl_Load)
            Me.pnlMenuTools.ResumeLayout(False)
            Me.pnlMenus.ResumeLayout(False)
            Me.pnlAvailableTools.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub

    End Class 'PopupMenuDesignerControl
End Namespace
