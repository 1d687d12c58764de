Namespace Infragistics.Win.UltraWinToolbars

    Partial Public Class CustomizeDialogNewToolbar

#Region " System Generated "

		Private label1 As System.Windows.Forms.Label
        Private txtToolbarName As System.Windows.Forms.TextBox
        Private label2 As System.Windows.Forms.Label
        Private coLocation As System.Windows.Forms.ComboBox
        Private components As System.ComponentModel.IContainer = Nothing
        Private cmdOK As System.Windows.Forms.Button
        Private cmdCancel As System.Windows.Forms.Button
        Private pnlToolbarType As System.Windows.Forms.Panel
        Private pnlName As System.Windows.Forms.Panel
        Private pnlLocation As System.Windows.Forms.Panel
        Private pnlButtons As System.Windows.Forms.Panel
        Private coToolbarType As System.Windows.Forms.ComboBox
        Private lblToolbarType As System.Windows.Forms.Label

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (Me.components Is Nothing) Then
                    Me.components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
		End Sub 'Dispose

        Private Sub InitializeComponent()

			Me.label1 = New System.Windows.Forms.Label
			Me.txtToolbarName = New System.Windows.Forms.TextBox
			Me.cmdOK = New System.Windows.Forms.Button
			Me.cmdCancel = New System.Windows.Forms.Button
			Me.label2 = New System.Windows.Forms.Label
			Me.coLocation = New System.Windows.Forms.ComboBox
			Me.pnlToolbarType = New System.Windows.Forms.Panel
			Me.coToolbarType = New System.Windows.Forms.ComboBox
			Me.lblToolbarType = New System.Windows.Forms.Label
			Me.pnlName = New System.Windows.Forms.Panel
			Me.pnlLocation = New System.Windows.Forms.Panel
			Me.pnlButtons = New System.Windows.Forms.Panel
			Me.pnlToolbarType.SuspendLayout()
			Me.pnlName.SuspendLayout()
			Me.pnlLocation.SuspendLayout()
			Me.pnlButtons.SuspendLayout()
			Me.SuspendLayout()
			'
			'label1
			'
			Me.label1.Location = New System.Drawing.Point(8, 8)
			Me.label1.Name = "label1"
			Me.label1.Size = New System.Drawing.Size(160, 16)
			Me.label1.TabIndex = 0
			Me.label1.Text = "&Toolbar name:"
			'
			'txtToolbarName
			'
			Me.txtToolbarName.Location = New System.Drawing.Point(8, 28)
			Me.txtToolbarName.Name = "txtToolbarName"
			Me.txtToolbarName.Size = New System.Drawing.Size(256, 21)
			Me.txtToolbarName.TabIndex = 1
			Me.txtToolbarName.Text = ""
			AddHandler Me.txtToolbarName.TextChanged, AddressOf Me.txtToolbarName_TextChanged
			'
			'cmdOK
			'
			Me.cmdOK.Enabled = False
			Me.cmdOK.Location = New System.Drawing.Point(112, 8)
			Me.cmdOK.Name = "cmdOK"
			Me.cmdOK.Size = New System.Drawing.Size(72, 24)
			Me.cmdOK.TabIndex = 0
			Me.cmdOK.Text = "OK"
			AddHandler Me.cmdOK.Click, AddressOf Me.cmdOK_Click
			'
			'cmdCancel
			'
			Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
			Me.cmdCancel.Location = New System.Drawing.Point(192, 8)
			Me.cmdCancel.Name = "cmdCancel"
			Me.cmdCancel.Size = New System.Drawing.Size(72, 24)
			Me.cmdCancel.TabIndex = 1
			Me.cmdCancel.Text = "Cancel"
			AddHandler Me.cmdCancel.Click, AddressOf Me.cmdCancel_Click
			'
			'label2
			'
			Me.label2.Location = New System.Drawing.Point(8, 8)
			Me.label2.Name = "label2"
			Me.label2.Size = New System.Drawing.Size(80, 16)
			Me.label2.TabIndex = 0
			Me.label2.Text = "Location:"
			'
			'coLocation
			'
			Me.coLocation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
			Me.coLocation.Location = New System.Drawing.Point(8, 24)
			Me.coLocation.Name = "coLocation"
			Me.coLocation.Size = New System.Drawing.Size(256, 21)
			Me.coLocation.TabIndex = 1
			'
			'pnlToolbarType
			'
			Me.pnlToolbarType.Controls.AddRange(New System.Windows.Forms.Control() {Me.coToolbarType, Me.lblToolbarType})
			Me.pnlToolbarType.Dock = System.Windows.Forms.DockStyle.Top
			Me.pnlToolbarType.Location = New System.Drawing.Point(0, 52)
			Me.pnlToolbarType.Name = "pnlToolbarType"
			Me.pnlToolbarType.Size = New System.Drawing.Size(272, 48)
			Me.pnlToolbarType.TabIndex = 1
			'
			'coToolbarType
			'
			Me.coToolbarType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
			Me.coToolbarType.Location = New System.Drawing.Point(8, 24)
			Me.coToolbarType.Name = "coToolbarType"
			Me.coToolbarType.Size = New System.Drawing.Size(256, 21)
			Me.coToolbarType.TabIndex = 1
			'
			'lblToolbarType
			'
			Me.lblToolbarType.Location = New System.Drawing.Point(8, 8)
			Me.lblToolbarType.Name = "lblToolbarType"
			Me.lblToolbarType.Size = New System.Drawing.Size(144, 16)
			Me.lblToolbarType.TabIndex = 0
			Me.lblToolbarType.Text = "Toolbar Type:"
			'
			'pnlName
			'
			Me.pnlName.Controls.AddRange(New System.Windows.Forms.Control() {Me.label1, Me.txtToolbarName})
			Me.pnlName.Dock = System.Windows.Forms.DockStyle.Top
			Me.pnlName.Name = "pnlName"
			Me.pnlName.Size = New System.Drawing.Size(272, 52)
			Me.pnlName.TabIndex = 0
			'
			'pnlLocation
			'
			Me.pnlLocation.Controls.AddRange(New System.Windows.Forms.Control() {Me.coLocation, Me.label2})
			Me.pnlLocation.Dock = System.Windows.Forms.DockStyle.Top
			Me.pnlLocation.Location = New System.Drawing.Point(0, 100)
			Me.pnlLocation.Name = "pnlLocation"
			Me.pnlLocation.Size = New System.Drawing.Size(272, 48)
			Me.pnlLocation.TabIndex = 2
			'
			'pnlButtons
			'
			Me.pnlButtons.Controls.AddRange(New System.Windows.Forms.Control() {Me.cmdCancel, Me.cmdOK})
			Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Top
			Me.pnlButtons.Location = New System.Drawing.Point(0, 148)
			Me.pnlButtons.Name = "pnlButtons"
			Me.pnlButtons.Size = New System.Drawing.Size(272, 40)
			Me.pnlButtons.TabIndex = 3
			'
			'CustomizeDialogNewToolbar
			'
			Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
			Me.ClientSize = New System.Drawing.Size(272, 192)
			Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.pnlButtons, Me.pnlLocation, Me.pnlToolbarType, Me.pnlName})
			Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
			Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
			Me.MaximizeBox = False
			Me.MinimizeBox = False
			Me.Name = "CustomizeDialogNewToolbar"
			Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
			Me.Text = "New Toolbar"
			AddHandler Me.Load, AddressOf Me.CustomizeDialogNewToolbar_Load
			Me.pnlToolbarType.ResumeLayout(False)
			Me.pnlName.ResumeLayout(False)
			Me.pnlLocation.ResumeLayout(False)
			Me.pnlButtons.ResumeLayout(False)
			Me.ResumeLayout(False)

		End Sub 'InitializeComponent

#End Region ' System Generated

    End Class
End Namespace
