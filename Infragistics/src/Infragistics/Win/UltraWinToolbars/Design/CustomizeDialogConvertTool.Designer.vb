Imports System.Resources

Namespace Infragistics.Win.UltraWinToolbars.Design
	Partial Friend Class CustomizeDialogConvertTool
	    Inherits System.Windows.Forms.Form

#Region "Member variables"
	    Private components As System.ComponentModel.IContainer
		Private btnOk As System.Windows.Forms.Button
		Private btnCancel As System.Windows.Forms.Button
		Private lvwColumnOwner As System.Windows.Forms.ColumnHeader
		Private lvwColumnIndex As System.Windows.Forms.ColumnHeader
		Private lvwToolInstances As System.Windows.Forms.ListView
		Private cboDestinationType As System.Windows.Forms.ComboBox
		Private cboToolToConvertType As System.Windows.Forms.ComboBox
		Private txtToolToConvertKey As System.Windows.Forms.TextBox
	    Private ilStateImages As ImageList
		Private lblInstances As System.Windows.Forms.Label
		Private lblToolKey As System.Windows.Forms.Label
		Private lblCurrentToolType As System.Windows.Forms.Label
		Private lblNewToolType As System.Windows.Forms.Label
		Private errorProvider1 As ErrorProvider
		Private lblHorzLine As Label
#End Region

#Region "Dispose"
		Protected Overrides Sub Dispose([disposing] As Boolean)
			If [disposing] AndAlso ( Not components Is Nothing) Then
				components.Dispose()
			End If
			MyBase.Dispose([disposing])
		End Sub
#End Region

#Region "Windows Form Designer generated code"
		Private Sub InitializeComponent()
	        Me.components = New System.ComponentModel.Container
	        Dim resources As ResourceManager = New ResourceManager(GetType(CustomizeDialogConvertTool))
	        Me.txtToolToConvertKey = New System.Windows.Forms.TextBox
	        Me.cboToolToConvertType = New System.Windows.Forms.ComboBox
	        Me.cboDestinationType = New System.Windows.Forms.ComboBox
	        Me.lvwToolInstances = New System.Windows.Forms.ListView
	        Me.lvwColumnOwner = New System.Windows.Forms.ColumnHeader
	        Me.lvwColumnIndex = New System.Windows.Forms.ColumnHeader
	        Me.ilStateImages = New System.Windows.Forms.ImageList(Me.components)
	        Me.lblInstances = New System.Windows.Forms.Label
	        Me.lblToolKey = New System.Windows.Forms.Label
	        Me.lblCurrentToolType = New System.Windows.Forms.Label
	        Me.lblNewToolType = New System.Windows.Forms.Label
	        Me.btnOk = New System.Windows.Forms.Button
	        Me.btnCancel = New System.Windows.Forms.Button
	        Me.errorProvider1 = New System.Windows.Forms.ErrorProvider
	        Me.lblHorzLine = New System.Windows.Forms.Label
	        Me.SuspendLayout()
	        '
	        'txtToolToConvertKey
	        '
	        Me.txtToolToConvertKey.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
	                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
	        Me.txtToolToConvertKey.Location = New System.Drawing.Point(136, 48)
	        Me.txtToolToConvertKey.Name = "txtToolToConvertKey"
	        Me.txtToolToConvertKey.ReadOnly = True
	        Me.txtToolToConvertKey.Size = New System.Drawing.Size(200, 21)
	        Me.txtToolToConvertKey.TabIndex = 4
	        Me.txtToolToConvertKey.Text = ""
	        '
	        'cboToolToConvertType
	        '
	        Me.cboToolToConvertType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
	                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
	        Me.cboToolToConvertType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
	        Me.cboToolToConvertType.Enabled = False
	        Me.cboToolToConvertType.Location = New System.Drawing.Point(136, 72)
	        Me.cboToolToConvertType.Name = "cboToolToConvertType"
	        Me.cboToolToConvertType.Size = New System.Drawing.Size(200, 21)
	        Me.cboToolToConvertType.TabIndex = 6
	        '
	        'cboDestinationType
	        '
	        Me.cboDestinationType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
	                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
	        Me.cboDestinationType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
	        Me.errorProvider1.SetIconAlignment(Me.cboDestinationType, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
	        Me.cboDestinationType.Location = New System.Drawing.Point(136, 8)
	        Me.cboDestinationType.Name = "cboDestinationType"
	        Me.cboDestinationType.Size = New System.Drawing.Size(200, 21)
	        Me.cboDestinationType.TabIndex = 1
	        AddHandler Me.cboDestinationType.SelectedIndexChanged, New System.EventHandler(AddressOf Me.cboDestinationType_SelectedIndexChanged)
	        '
	        'lvwToolInstances
	        '
	        Me.lvwToolInstances.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
	                    Or System.Windows.Forms.AnchorStyles.Left) _
	                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
	        Me.lvwToolInstances.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.lvwColumnOwner, Me.lvwColumnIndex})
	        Me.lvwToolInstances.FullRowSelect = True
	        Me.lvwToolInstances.GridLines = True
	        Me.lvwToolInstances.Location = New System.Drawing.Point(8, 124)
	        Me.lvwToolInstances.Name = "lvwToolInstances"
	        Me.lvwToolInstances.Size = New System.Drawing.Size(328, 126)
	        Me.lvwToolInstances.SmallImageList = Me.ilStateImages
	        Me.lvwToolInstances.TabIndex = 8
	        Me.lvwToolInstances.View = System.Windows.Forms.View.Details
	        '
	        'lvwColumnOwner
	        '
	        Me.lvwColumnOwner.Text = "Owner"
	        Me.lvwColumnOwner.Width = 200
	        '
	        'lvwColumnIndex
	        '
	        Me.lvwColumnIndex.Text = "Index"
	        Me.lvwColumnIndex.Width = 70
	        '
	        'ilStateImages
	        '
	        Me.ilStateImages.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
	        Me.ilStateImages.ImageSize = New System.Drawing.Size(16, 16)
	        Me.ilStateImages.ImageStream = CType(resources.GetObject("ilStateImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
	        Me.ilStateImages.TransparentColor = System.Drawing.Color.Transparent
	        '
	        'lblInstances
	        '
	        Me.lblInstances.AutoSize = True
	        Me.lblInstances.Location = New System.Drawing.Point(8, 104)
	        Me.lblInstances.Name = "lblInstances"
	        Me.lblInstances.Size = New System.Drawing.Size(81, 14)
	        Me.lblInstances.TabIndex = 7
	        Me.lblInstances.Text = "Tool Instances:"
	        '
	        'lblToolKey
	        '
	        Me.lblToolKey.AutoSize = True
	        Me.lblToolKey.Location = New System.Drawing.Point(8, 52)
	        Me.lblToolKey.Name = "lblToolKey"
	        Me.lblToolKey.Size = New System.Drawing.Size(26, 14)
	        Me.lblToolKey.TabIndex = 3
	        Me.lblToolKey.Text = "Key:"
	        '
	        'lblCurrentToolType
	        '
	        Me.lblCurrentToolType.AutoSize = True
	        Me.lblCurrentToolType.Location = New System.Drawing.Point(8, 76)
	        Me.lblCurrentToolType.Name = "lblCurrentToolType"
	        Me.lblCurrentToolType.Size = New System.Drawing.Size(99, 14)
	        Me.lblCurrentToolType.TabIndex = 5
	        Me.lblCurrentToolType.Text = "Current Tool Type:"
	        '
	        'lblNewToolType
	        '
	        Me.lblNewToolType.AutoSize = True
	        Me.lblNewToolType.Location = New System.Drawing.Point(8, 12)
	        Me.lblNewToolType.Name = "lblNewToolType"
	        Me.lblNewToolType.Size = New System.Drawing.Size(83, 14)
	        Me.lblNewToolType.TabIndex = 0
	        Me.lblNewToolType.Text = "New Tool Type:"
	        '
	        'btnOk
	        '
	        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
	        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
	        Me.btnOk.Enabled = False
	        Me.btnOk.Location = New System.Drawing.Point(184, 258)
	        Me.btnOk.Name = "btnOk"
	        Me.btnOk.Size = New System.Drawing.Size(72, 24)
	        Me.btnOk.TabIndex = 9
	        Me.btnOk.Text = "OK"
	        AddHandler Me.btnOk.Click, New System.EventHandler(AddressOf Me.btnOk_Click)
	        '
	        'btnCancel
	        '
	        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
	        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
	        Me.btnCancel.Location = New System.Drawing.Point(264, 258)
	        Me.btnCancel.Name = "btnCancel"
	        Me.btnCancel.Size = New System.Drawing.Size(72, 24)
	        Me.btnCancel.TabIndex = 10
	        Me.btnCancel.Text = "Cancel"
	        AddHandler Me.btnCancel.Click, New System.EventHandler(AddressOf Me.btnCancel_Click)
	        '
	        'errorProvider1
	        '
	        Me.errorProvider1.DataMember = Nothing
	        Me.errorProvider1.Icon = CType(resources.GetObject("errorProvider1.Icon"), System.Drawing.Icon)
	        '
	        'lblHorzLine
	        '
	        Me.lblHorzLine.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
	        Me.lblHorzLine.Location = New System.Drawing.Point(8, 36)
	        Me.lblHorzLine.Name = "lblHorzLine"
	        Me.lblHorzLine.Size = New System.Drawing.Size(328, 2)
	        Me.lblHorzLine.TabIndex = 2
	        '
	        'CustomizeDialogConvertTool
	        '
	        Me.AcceptButton = Me.btnOk
	        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
	        Me.CancelButton = Me.btnCancel
	        Me.ClientSize = New System.Drawing.Size(344, 288)
	        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblHorzLine, Me.btnOk, Me.btnCancel, Me.lblInstances, Me.lblToolKey, Me.lblCurrentToolType, Me.lblNewToolType, Me.lvwToolInstances, Me.cboToolToConvertType, Me.txtToolToConvertKey, Me.cboDestinationType})
	        Me.Font = New System.Drawing.Font("Tahoma", 8.25!)
	        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
	        Me.MaximizeBox = False
	        Me.MinimizeBox = False
	        Me.Name = "CustomizeDialogConvertTool"
	        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
	        Me.Text = "Tool Type Conversion"
	        AddHandler Me.Load, New System.EventHandler(AddressOf Me.CustomizeDialogConvertTool_Load)
	        Me.ResumeLayout(False)

	    End Sub
#End Region

	End Class
End Namespace
