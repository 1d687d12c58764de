Namespace Infragistics.Win.UltraWinToolbars

	Partial Friend Class OptionSetsCollectionTypeEditorForm2
		Inherits System.Windows.Forms.Form
		Private chAllowAllUp As System.Windows.Forms.CheckBox
		Private txtName As System.Windows.Forms.TextBox
		Private label1 As System.Windows.Forms.Label
		Private cmdCancel As System.Windows.Forms.Button
		Private cmdOK As System.Windows.Forms.Button
		Private components As System.ComponentModel.Container = Nothing

		Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				If Not (components Is Nothing) Then
					components.Dispose()
				End If
			End If
			MyBase.Dispose(disposing)
		End Sub

#Region "Windows Form Designer generated code"
		''' <summary>
		''' Required method for Designer support - do not modify
		''' the contents of this method with the code editor.
		''' </summary>
		Private Sub InitializeComponent()
			Me.chAllowAllUp = New System.Windows.Forms.CheckBox
			Me.txtName = New System.Windows.Forms.TextBox
			Me.label1 = New System.Windows.Forms.Label
			Me.cmdCancel = New System.Windows.Forms.Button
			Me.cmdOK = New System.Windows.Forms.Button
			Me.SuspendLayout()
			' 
			' chAllowAllUp
			' 
			Me.chAllowAllUp.Checked = True
			Me.chAllowAllUp.CheckState = System.Windows.Forms.CheckState.Checked
			Me.chAllowAllUp.Location = New System.Drawing.Point(8, 56)
			Me.chAllowAllUp.Name = "chAllowAllUp"
			Me.chAllowAllUp.Size = New System.Drawing.Size(320, 16)
			Me.chAllowAllUp.TabIndex = 2
			Me.chAllowAllUp.Text = "&Allow all buttons in the set to be in the up position"
			' 
			' txtName
			' 
			Me.txtName.Location = New System.Drawing.Point(8, 24)
			Me.txtName.Name = "txtName"
			Me.txtName.Size = New System.Drawing.Size(312, 20)
			Me.txtName.TabIndex = 1
			Me.txtName.Text = ""
			AddHandler Me.txtName.TextChanged, AddressOf Me.txtName_TextChanged
			' 
			' label1
			' 
			Me.label1.Location = New System.Drawing.Point(8, 8)
			Me.label1.Name = "label1"
			Me.label1.Size = New System.Drawing.Size(64, 16)
			Me.label1.TabIndex = 0
			Me.label1.Text = "&Name"
			' 
			' cmdCancel
			' 
			Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
			Me.cmdCancel.Location = New System.Drawing.Point(248, 88)
			Me.cmdCancel.Name = "cmdCancel"
			Me.cmdCancel.Size = New System.Drawing.Size(72, 24)
			Me.cmdCancel.TabIndex = 4
			Me.cmdCancel.Text = "Cancel"
			AddHandler Me.cmdCancel.Click, AddressOf Me.cmdCancel_Click
			' 
			' cmdOK
			' 
			Me.cmdOK.Enabled = False
			Me.cmdOK.Location = New System.Drawing.Point(168, 88)
			Me.cmdOK.Name = "cmdOK"
			Me.cmdOK.Size = New System.Drawing.Size(72, 24)
			Me.cmdOK.TabIndex = 3
			Me.cmdOK.Text = "OK"
			AddHandler Me.cmdOK.Click, AddressOf Me.cmdOK_Click
			' 
			' OptionSetsCollectionTypeEditorForm2
			' 
			Me.AcceptButton = Me.cmdOK
			Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
			Me.CancelButton = Me.cmdCancel
			Me.ClientSize = New System.Drawing.Size(330, 120)
			Me.ControlBox = False
			Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.cmdCancel, Me.cmdOK, Me.txtName, Me.label1, Me.chAllowAllUp})
			Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
			Me.Name = "OptionSetsCollectionTypeEditorForm2"
			Me.ShowInTaskbar = False
			Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
			Me.Text = "New OptionSet"
			Me.ResumeLayout(False)

		End Sub
#End Region

	End Class
End Namespace
