Namespace Infragistics.Win.UltraWinSchedule

Partial Class RecurrenceEditTypeDialog

#Region "Windows Form Designer generated code"

	Protected Overrides Sub Dispose(disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(RecurrenceEditTypeDialog))
		Me.pictWarning = New System.Windows.Forms.PictureBox()
		Me.imageList1 = New System.Windows.Forms.ImageList(Me.components)
		Me.optSeries = New System.Windows.Forms.RadioButton()
		Me.cmdOk = New System.Windows.Forms.Button()
		Me.cmdCancel = New System.Windows.Forms.Button()
		Me.optOccurrence = New System.Windows.Forms.RadioButton()
		Me.SuspendLayout()
		' 
		' pictWarning
		' 
		Me.pictWarning.Location = New System.Drawing.Point(9, 10)
		Me.pictWarning.Name = "pictWarning"
		Me.pictWarning.Size = New System.Drawing.Size(32, 32)
		Me.pictWarning.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
		Me.pictWarning.TabIndex = 0
		Me.pictWarning.TabStop = False
		' 
		' imageList1
		' 
		Me.imageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
		Me.imageList1.ImageSize = New System.Drawing.Size(32, 32)
		Me.imageList1.ImageStream = (DirectCast(resources.GetObject("imageList1.ImageStream"), System.Windows.Forms.ImageListStreamer))
		Me.imageList1.TransparentColor = System.Drawing.Color.Magenta
		' 
		' optSeries
		' 
		Me.optSeries.Location = New System.Drawing.Point(56, 88)
		Me.optSeries.Name = "optSeries"
		Me.optSeries.Size = New System.Drawing.Size(192, 16)
		Me.optSeries.TabIndex = 3
		' 
		' cmdOk
		' 
		Me.cmdOk.Location = New System.Drawing.Point(52, 112)
		Me.cmdOk.Name = "cmdOk"
		Me.cmdOk.TabIndex = 4
		AddHandler Me.cmdOk.Click, AddressOf Me.cmd_Click
		' 
		' cmdCancel
		' 
		Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdCancel.Location = New System.Drawing.Point(140, 112)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.TabIndex = 5
		AddHandler Me.cmdCancel.Click, AddressOf Me.cmd_Click
		' 
		' optOccurrence
		' 
		Me.optOccurrence.Checked = True
		Me.optOccurrence.Font = New System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (CByte(0)))
		Me.optOccurrence.Location = New System.Drawing.Point(56, 64)
		Me.optOccurrence.Name = "optOccurrence"
		Me.optOccurrence.Size = New System.Drawing.Size(192, 16)
		Me.optOccurrence.TabIndex = 2
		Me.optOccurrence.TabStop = True
		' 
		' RecurrenceEditTypeDialog
		' 
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
		Me.CancelButton = Me.cmdCancel
		Me.ClientSize = New System.Drawing.Size(262, 143)
		Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.cmdCancel, Me.cmdOk, Me.optSeries, Me.optOccurrence, Me.pictWarning})
		Me.Font = New System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (CByte(0)))
		Me.Name = "RecurrenceEditTypeDialog"
		AddHandler Me.Closing, AddressOf Me.RecurrenceEditTypeDialog_Closing
		Me.ResumeLayout(False)
	End Sub 'InitializeComponent
#End Region ' Windows Form Designer generated code

    Private imageList1 As System.Windows.Forms.ImageList
    Private pictWarning As System.Windows.Forms.PictureBox
    Private components As System.ComponentModel.IContainer
    Private cmdOk As System.Windows.Forms.Button
    Private cmdCancel As System.Windows.Forms.Button
    Private optSeries As System.Windows.Forms.RadioButton
    Private optOccurrence As System.Windows.Forms.RadioButton

End Class

End Namespace
