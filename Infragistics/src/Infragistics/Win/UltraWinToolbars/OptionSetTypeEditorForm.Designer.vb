Namespace Infragistics.Win.UltraWinToolbars

    Partial Friend Class OptionSetTypeEditorForm
        Inherits System.Windows.Forms.Form

#Region "Private Vars"

        Private cmdNew As System.Windows.Forms.Button
        Private cmdClose As System.Windows.Forms.Button
        Private colName As System.Windows.Forms.ColumnHeader
        Private AllowAllUp As System.Windows.Forms.ColumnHeader
        Private lvOptionSets As System.Windows.Forms.ListView
        Private label1 As System.Windows.Forms.Label
        Private chAllowAllUp As System.Windows.Forms.CheckBox
        Private txtName As System.Windows.Forms.TextBox
        Private pnlAddNew As System.Windows.Forms.Panel
        Private cmdEnter As System.Windows.Forms.Button
        Private label2 As System.Windows.Forms.Label

        Private contextMenu1 As System.Windows.Forms.ContextMenu
        Private mnuRemoveOptionSet As System.Windows.Forms.MenuItem
        Private components As System.ComponentModel.Container = Nothing
#End Region

#Region "Dispose"

        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub


#End Region ' Dispose

#Region "InitializeComponent"

        Private Sub InitializeComponent()

            Me.cmdNew = New System.Windows.Forms.Button
            Me.cmdClose = New System.Windows.Forms.Button
            Me.lvOptionSets = New System.Windows.Forms.ListView
            Me.colName = New System.Windows.Forms.ColumnHeader
            Me.AllowAllUp = New System.Windows.Forms.ColumnHeader
            Me.contextMenu1 = New System.Windows.Forms.ContextMenu
            Me.mnuRemoveOptionSet = New System.Windows.Forms.MenuItem()
            Me.chAllowAllUp = New System.Windows.Forms.CheckBox
            Me.txtName = New System.Windows.Forms.TextBox
            Me.label1 = New System.Windows.Forms.Label
            Me.pnlAddNew = New System.Windows.Forms.Panel
            Me.cmdEnter = New System.Windows.Forms.Button
            Me.label2 = New System.Windows.Forms.Label
            Me.pnlAddNew.SuspendLayout()
            Me.SuspendLayout()
            '
            'cmdNew
            '
            Me.cmdNew.Enabled = False
            Me.cmdNew.Location = New System.Drawing.Point(8, 48)
            Me.cmdNew.Name = "cmdNew"
            Me.cmdNew.Size = New System.Drawing.Size(224, 24)
            Me.cmdNew.TabIndex = 4
            Me.cmdNew.Text = "&Add New Option Set"
            AddHandler Me.cmdNew.Click, AddressOf Me.cmdNew_Click
            '
            'cmdClose
            '
            Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.cmdClose.FlatStyle = System.Windows.Forms.FlatStyle.Popup
            Me.cmdClose.Location = New System.Drawing.Point(128, 240)
            Me.cmdClose.Name = "cmdClose"
            Me.cmdClose.Size = New System.Drawing.Size(80, 24)
            Me.cmdClose.TabIndex = 1
            Me.cmdClose.TabStop = False
            Me.cmdClose.Text = "Close"
            AddHandler Me.cmdClose.Click, AddressOf Me.cmdClose_Click
            '
            'lvOptionSets
            '
            Me.lvOptionSets.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colName, Me.AllowAllUp})
            Me.lvOptionSets.ContextMenu = Me.contextMenu1
            Me.lvOptionSets.FullRowSelect = True
            Me.lvOptionSets.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
            Me.lvOptionSets.HideSelection = False
            Me.lvOptionSets.Location = New System.Drawing.Point(8, 8)
            Me.lvOptionSets.MultiSelect = False
            Me.lvOptionSets.Name = "lvOptionSets"
            Me.lvOptionSets.Size = New System.Drawing.Size(240, 96)
            Me.lvOptionSets.TabIndex = 0
            Me.lvOptionSets.View = System.Windows.Forms.View.Details
            AddHandler Me.lvOptionSets.MouseUp, AddressOf Me.lvOptionSets_MouseUp
            AddHandler Me.lvOptionSets.KeyUp, AddressOf Me.lvOptionSets_KeyUp
            '
            'colName
            '
            Me.colName.Text = "Name"
            Me.colName.Width = 115
            '
            'AllowAllUp
            '
            Me.AllowAllUp.Text = "AllowAllUp"
            Me.AllowAllUp.Width = 120
            '
            'contextMenu1
            '
            Me.contextMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuRemoveOptionSet})
            AddHandler Me.contextMenu1.Popup, AddressOf Me.contextMenu1_Popup
            '
            'mnuRemoveOptionSet
            '
            Me.mnuRemoveOptionSet.Index = 0
            Me.mnuRemoveOptionSet.Text = "Remove OptionSet..."
            AddHandler Me.mnuRemoveOptionSet.Click, AddressOf Me.mnuRemoveOptionSet_Click
            '
            'chAllowAllUp
            '
            Me.chAllowAllUp.Checked = True
            Me.chAllowAllUp.CheckState = System.Windows.Forms.CheckState.Checked
            Me.chAllowAllUp.Enabled = False
            Me.chAllowAllUp.Location = New System.Drawing.Point(104, 21)
            Me.chAllowAllUp.Name = "chAllowAllUp"
            Me.chAllowAllUp.Size = New System.Drawing.Size(128, 16)
            Me.chAllowAllUp.TabIndex = 3
            Me.chAllowAllUp.Text = "Allow All &Up"
            '
            'txtName
            '
            Me.txtName.Location = New System.Drawing.Point(8, 19)
            Me.txtName.Name = "txtName"
            Me.txtName.Size = New System.Drawing.Size(88, 20)
            Me.txtName.TabIndex = 2
            Me.txtName.Text = ""
            AddHandler Me.txtName.TextChanged, AddressOf Me.txtName_TextChanged
            '
            'label1
            '
            Me.label1.Location = New System.Drawing.Point(8, 4)
            Me.label1.Name = "label1"
            Me.label1.Size = New System.Drawing.Size(64, 16)
            Me.label1.TabIndex = 1
            Me.label1.Text = "&Name"
            '
            'pnlAddNew
            '
            Me.pnlAddNew.BackColor = System.Drawing.SystemColors.Control
            Me.pnlAddNew.Controls.AddRange(New System.Windows.Forms.Control() {Me.chAllowAllUp, Me.cmdNew, Me.txtName, Me.label1})
            Me.pnlAddNew.Location = New System.Drawing.Point(8, 120)
            Me.pnlAddNew.Name = "pnlAddNew"
            Me.pnlAddNew.Size = New System.Drawing.Size(240, 80)
            Me.pnlAddNew.TabIndex = 7
            '
            'cmdEnter
            '
            Me.cmdEnter.FlatStyle = System.Windows.Forms.FlatStyle.Popup
            Me.cmdEnter.Location = New System.Drawing.Point(16, 240)
            Me.cmdEnter.Name = "cmdEnter"
            Me.cmdEnter.Size = New System.Drawing.Size(88, 24)
            Me.cmdEnter.TabIndex = 8
            Me.cmdEnter.TabStop = False
            Me.cmdEnter.Text = "Enter"
            AddHandler Me.cmdEnter.Click, AddressOf Me.cmdEnter_Click
            '
            'label2
            '
            Me.label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Me.label2.Location = New System.Drawing.Point(0, 112)
            Me.label2.Name = "label2"
            Me.label2.Size = New System.Drawing.Size(247, 1)
            Me.label2.TabIndex = 9
            '
            'OptionSetTypeEditorForm
            '
            Me.AcceptButton = Me.cmdEnter
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
            Me.CancelButton = Me.cmdClose
            Me.ClientSize = New System.Drawing.Size(256, 208)
            Me.ControlBox = False
            Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.label2, Me.cmdEnter, Me.pnlAddNew, Me.lvOptionSets, Me.cmdClose})
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
            Me.MaximumSize = New System.Drawing.Size(256, 208)
            Me.Name = "OptionSetTypeEditorForm"
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
            AddHandler Me.Load, AddressOf Me.OptionSetTypeEditorForm_Load
            Me.pnlAddNew.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub

#End Region ' InitializeComponent

    End Class

End Namespace
