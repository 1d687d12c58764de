Namespace Infragistics.Win.UltraWinTabControl.Design

	Partial Friend Class ConvertTabControlDialog

        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso Not (components Is Nothing) Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub 'Dispose

#Region "Windows Form Designer generated code"

        Private Sub InitializeComponent()
            Me.cmdCancel = New System.Windows.Forms.Button
            Me.cmdOK = New System.Windows.Forms.Button
            Me.lblTabControl = New System.Windows.Forms.Label
            Me.cmbTabControl = New System.Windows.Forms.ComboBox
            Me.grpOptions = New System.Windows.Forms.GroupBox
            Me.chkSetKeyValues = New System.Windows.Forms.CheckBox
            Me.chkDeleteTabControl = New System.Windows.Forms.CheckBox
            Me.chkReparent = New System.Windows.Forms.CheckBox
            Me.grpOptions.SuspendLayout()
            Me.SuspendLayout()
            '
            'cmdCancel
            '
            Me.cmdCancel.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
            Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.cmdCancel.Location = New System.Drawing.Point(314, 250)
            Me.cmdCancel.Name = "cmdCancel"
            Me.cmdCancel.Size = New System.Drawing.Size(128, 24)
            Me.cmdCancel.TabIndex = 4
            Me.cmdCancel.Text = "Cancel"
            AddHandler Me.cmdCancel.Click, New System.EventHandler(AddressOf Me.cmdCancel_Click)
            '
            'cmdOK
            '
            Me.cmdOK.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
            Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.cmdOK.Location = New System.Drawing.Point(178, 250)
            Me.cmdOK.Name = "cmdOK"
            Me.cmdOK.Size = New System.Drawing.Size(128, 24)
            Me.cmdOK.TabIndex = 3
            Me.cmdOK.Text = "OK"
            AddHandler Me.cmdOK.Click, New System.EventHandler(AddressOf Me.cmdOK_Click)
            '
            'lblTabControl
            '
            Me.lblTabControl.Anchor = (System.Windows.Forms.AnchorStyles.Top Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right))
            Me.lblTabControl.Location = New System.Drawing.Point(8, 8)
            Me.lblTabControl.Name = "lblTabControl"
            Me.lblTabControl.Size = New System.Drawing.Size(434, 24)
            Me.lblTabControl.TabIndex = 0
            Me.lblTabControl.Text = "Select &TabControl to convert:"
            Me.lblTabControl.TextAlign = System.Drawing.ContentAlignment.BottomLeft
            '
            'cmbTabControl
            '
            Me.cmbTabControl.Anchor = (System.Windows.Forms.AnchorStyles.Top Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right))
            Me.cmbTabControl.Location = New System.Drawing.Point(24, 40)
            Me.cmbTabControl.Name = "cmbTabControl"
            Me.cmbTabControl.Size = New System.Drawing.Size(418, 21)
            Me.cmbTabControl.TabIndex = 1
            AddHandler Me.cmbTabControl.SelectedIndexChanged, New System.EventHandler(AddressOf Me.cmbTabControl_SelectedIndexChanged)
            '
            'grpOptions
            '
            Me.grpOptions.Anchor = (System.Windows.Forms.AnchorStyles.Top Or (System.Windows.Forms.AnchorStyles.Bottom Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)))
            Me.grpOptions.Controls.AddRange(New System.Windows.Forms.Control() {Me.chkSetKeyValues, Me.chkDeleteTabControl, Me.chkReparent})
            Me.grpOptions.Enabled = False
            Me.grpOptions.Location = New System.Drawing.Point(16, 80)
            Me.grpOptions.Name = "grpOptions"
            Me.grpOptions.Size = New System.Drawing.Size(426, 152)
            Me.grpOptions.TabIndex = 2
            Me.grpOptions.TabStop = False
            Me.grpOptions.Text = "&Options"
            '
            'chkSetKeyValues
            '
            Me.chkSetKeyValues.Anchor = (System.Windows.Forms.AnchorStyles.Top Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right))
            Me.chkSetKeyValues.Checked = True
            Me.chkSetKeyValues.CheckState = System.Windows.Forms.CheckState.Checked
            Me.chkSetKeyValues.Location = New System.Drawing.Point(24, 32)
            Me.chkSetKeyValues.Name = "chkSetKeyValues"
            Me.chkSetKeyValues.Size = New System.Drawing.Size(392, 24)
            Me.chkSetKeyValues.TabIndex = 3
            Me.chkSetKeyValues.Text = "Set UltraTab '&Key' properties to TabPage 'Text' properties"
            '
            'chkDeleteTabControl
            '
            Me.chkDeleteTabControl.Anchor = (System.Windows.Forms.AnchorStyles.Top Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right))
            Me.chkDeleteTabControl.Checked = True
            Me.chkDeleteTabControl.CheckState = System.Windows.Forms.CheckState.Checked
            Me.chkDeleteTabControl.Location = New System.Drawing.Point(24, 100)
            Me.chkDeleteTabControl.Name = "chkDeleteTabControl"
            Me.chkDeleteTabControl.Size = New System.Drawing.Size(392, 24)
            Me.chkDeleteTabControl.TabIndex = 1
            Me.chkDeleteTabControl.Text = "&Delete TabControl after conversion is completed."
            '
            'chkReparent
            '
            Me.chkReparent.Anchor = (System.Windows.Forms.AnchorStyles.Top Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right))
            Me.chkReparent.Checked = True
            Me.chkReparent.CheckState = System.Windows.Forms.CheckState.Checked
            Me.chkReparent.Location = New System.Drawing.Point(24, 66)
            Me.chkReparent.Name = "chkReparent"
            Me.chkReparent.Size = New System.Drawing.Size(392, 24)
            Me.chkReparent.TabIndex = 0
            Me.chkReparent.Text = "Re-&parent child controls from each TabPage"
            AddHandler Me.chkReparent.CheckedChanged, New System.EventHandler(AddressOf Me.chkReparent_CheckedChanged)
            '
            'ConvertTabControlDialog
            '
            Me.AcceptButton = Me.cmdOK
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
            Me.CancelButton = Me.cmdCancel
            Me.ClientSize = New System.Drawing.Size(458, 288)
            Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.grpOptions, Me.cmdCancel, Me.cmdOK, Me.lblTabControl, Me.cmbTabControl})
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "ConvertTabControlDialog"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "Convert Tab Control"
            AddHandler Me.Load, New System.EventHandler(AddressOf Me.ConvertTabControlDialog_Load)
            Me.grpOptions.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub 'InitializeComponent

#End Region ' Windows Form Designer generated code

        Private cmdCancel As System.Windows.Forms.Button
        Private cmdOK As System.Windows.Forms.Button
        Private chkReparent As System.Windows.Forms.CheckBox
        Private lblTabControl As System.Windows.Forms.Label
        Private cmbTabControl As System.Windows.Forms.ComboBox
        Private grpOptions As System.Windows.Forms.GroupBox
        Private chkDeleteTabControl As System.Windows.Forms.CheckBox
        Private chkSetKeyValues As System.Windows.Forms.CheckBox
        Private components As System.ComponentModel.Container = Nothing

    End Class
End Namespace
