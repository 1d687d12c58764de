Namespace Infragistics.Win.Misc.Design

	Partial Class ResolveControlContainerDialog
		Inherits System.Windows.Forms.Form

		''' <summary>
		''' Disposes any resources held by the resolve container control dialog.
		''' </summary>
		Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				If Not (Me.components Is Nothing) Then
					Me.components.Dispose()
				End If
			End If
			MyBase.Dispose(disposing)
		End Sub

		Private picQuestion As System.Windows.Forms.PictureBox
		Private optRecommended As System.Windows.Forms.RadioButton
		Private optAll As System.Windows.Forms.RadioButton
		Private lblMain As System.Windows.Forms.Label
		Private lstControls As System.Windows.Forms.ListBox
		Private chDontShowDialogAgain As System.Windows.Forms.CheckBox
		Private cmdOK As System.Windows.Forms.Button
		Private cmdCancel As System.Windows.Forms.Button
		Private lblHorizontalLine As System.Windows.Forms.Label
		Private optNone As System.Windows.Forms.RadioButton

#Region "Windows Form Designer generated code"
		Private components As System.ComponentModel.Container = Nothing

		Private Sub InitializeComponent()
			Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ResolveControlContainerDialog))
			Me.picQuestion = New System.Windows.Forms.PictureBox()
			Me.optRecommended = New System.Windows.Forms.RadioButton()
			Me.optAll = New System.Windows.Forms.RadioButton()
			Me.lblMain = New System.Windows.Forms.Label()
			Me.lblHorizontalLine = New System.Windows.Forms.Label()
			Me.lstControls = New System.Windows.Forms.ListBox()
			Me.chDontShowDialogAgain = New System.Windows.Forms.CheckBox()
			Me.cmdOK = New System.Windows.Forms.Button()
			Me.cmdCancel = New System.Windows.Forms.Button()
			Me.optNone = New System.Windows.Forms.RadioButton()
			Me.SuspendLayout()
			' 
			' picQuestion
			' 
			Me.picQuestion.Image = CType(resources.GetObject("picQuestion.Image"), System.Drawing.Bitmap)
			Me.picQuestion.Location = New System.Drawing.Point(12, 8)
			Me.picQuestion.Name = "picQuestion"
			Me.picQuestion.Size = New System.Drawing.Size(40, 40)
			Me.picQuestion.TabIndex = 1
			Me.picQuestion.TabStop = False
			' 
			' optRecommended
			' 
			Me.optRecommended.Checked = True
			Me.optRecommended.Location = New System.Drawing.Point(12, 92)
			Me.optRecommended.Name = "optRecommended"
			Me.optRecommended.Size = New System.Drawing.Size(96, 40)
			Me.optRecommended.TabIndex = 2
			Me.optRecommended.TabStop = True
			Me.optRecommended.Text = "Recommended Controls"
			AddHandler Me.optRecommended.CheckedChanged, New System.EventHandler(AddressOf Me.optRecommended_CheckedChanged)
			' 
			' optAll
			' 
			Me.optAll.Location = New System.Drawing.Point(12, 136)
			Me.optAll.Name = "optAll"
			Me.optAll.Size = New System.Drawing.Size(96, 28)
			Me.optAll.TabIndex = 3
			Me.optAll.Text = "All Controls"
			AddHandler Me.optAll.CheckedChanged, New System.EventHandler(AddressOf Me.optAll_CheckedChanged)
			' 
			' lblMain
			' 
			Me.lblMain.Anchor = (CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles))
			Me.lblMain.Location = New System.Drawing.Point(60, 8)
			Me.lblMain.Name = "lblMain"
			Me.lblMain.Size = New System.Drawing.Size(316, 56)
			Me.lblMain.TabIndex = 0
			Me.lblMain.Text = "The 'ControlContainer' property of the layout manager determines which controls w" & "ill be managed by the component. The children of the 'ControlContainer' will be a" & "utomatically positioned by the layout manager."
			' 
			' lblHorizontalLine
			' 
			Me.lblHorizontalLine.Anchor = (CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles))
			Me.lblHorizontalLine.BorderStyle = Windows.Forms.BorderStyle.Fixed3D
			Me.lblHorizontalLine.Location = New System.Drawing.Point(8, 72)
			Me.lblHorizontalLine.Name = "lblHorizontalLine"
			Me.lblHorizontalLine.Size = New System.Drawing.Size(368, 3)
			Me.lblHorizontalLine.TabIndex = 1
			' 
			' lstControls
			' 
			Me.lstControls.Anchor = (CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles))
			Me.lstControls.Location = New System.Drawing.Point(120, 88)
			Me.lstControls.Name = "lstControls"
			Me.lstControls.Size = New System.Drawing.Size(248, 121)
			Me.lstControls.TabIndex = 4
			AddHandler Me.lstControls.SelectedIndexChanged, New System.EventHandler(AddressOf Me.lstControls_SelectedIndexChanged)
			' 
			' chDontShowDialogAgain
			' 
			Me.chDontShowDialogAgain.Anchor = (CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles))
			Me.chDontShowDialogAgain.Location = New System.Drawing.Point(8, 238)
			Me.chDontShowDialogAgain.Name = "chDontShowDialogAgain"
			Me.chDontShowDialogAgain.Size = New System.Drawing.Size(208, 16)
			Me.chDontShowDialogAgain.TabIndex = 5
			Me.chDontShowDialogAgain.Text = "Don't show me this dialog again"
			' 
			' cmdOK
			' 
			Me.cmdOK.Anchor = (CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles))
			Me.cmdOK.DialogResult = Windows.Forms.DialogResult.OK
			Me.cmdOK.Location = New System.Drawing.Point(216, 232)
			Me.cmdOK.Name = "cmdOK"
			Me.cmdOK.Size = New System.Drawing.Size(80, 22)
			Me.cmdOK.TabIndex = 6
			Me.cmdOK.Text = "OK"
			AddHandler Me.cmdOK.Click, New System.EventHandler(AddressOf Me.cmdOK_Click)
			' 
			' cmdCancel
			' 
			Me.cmdCancel.Anchor = (CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles))
			Me.cmdCancel.DialogResult = Windows.Forms.DialogResult.Cancel
			Me.cmdCancel.Location = New System.Drawing.Point(296, 232)
			Me.cmdCancel.Name = "cmdCancel"
			Me.cmdCancel.Size = New System.Drawing.Size(80, 22)
			Me.cmdCancel.TabIndex = 7
			Me.cmdCancel.Text = "Cancel"
			AddHandler Me.cmdCancel.Click, New System.EventHandler(AddressOf Me.cmdCancel_Click)
			' 
			' optNone
			' 
			Me.optNone.Location = New System.Drawing.Point(12, 172)
			Me.optNone.Name = "optNone"
			Me.optNone.Size = New System.Drawing.Size(96, 28)
			Me.optNone.TabIndex = 3
			Me.optNone.Text = "None"
			AddHandler Me.optNone.CheckedChanged, New System.EventHandler(AddressOf Me.optNone_CheckedChanged)
			' 
			' ResolveControlContainerDialog
			' 
			Me.AcceptButton = Me.cmdOK
			Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
			Me.CancelButton = Me.cmdCancel
			Me.ClientSize = New System.Drawing.Size(384, 262)
			Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.cmdOK, Me.chDontShowDialogAgain, Me.lstControls, Me.lblHorizontalLine, Me.lblMain, Me.optRecommended, Me.picQuestion, Me.optAll, Me.cmdCancel, Me.optNone})
			Me.Font = New System.Drawing.Font("Tahoma", 8.25F)
			Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
			Me.MaximizeBox = False
			Me.MinimizeBox = False
			Me.Name = "ResolveControlContainerDialog"
			Me.StartPosition = Windows.Forms.FormStartPosition.CenterParent
			Me.Text = "Resolve 'ControlContainer' Property"
			AddHandler Me.Load, New System.EventHandler(AddressOf Me.ResolveControlContainerDialog_Load)
			Me.ResumeLayout(False)

		End Sub

#End Region ' Windows Form Designer generated code

	End Class

End Namespace
