Namespace Infragistics.Win.UltraWinToolbars

	Partial Friend Class OptionSetsCollectionTypeEditorForm
		Inherits System.Windows.Forms.Form
		Private panel1 As System.Windows.Forms.Panel
		Private panel2 As System.Windows.Forms.Panel
		Private liOptionSets As System.Windows.Forms.ListBox
		Private splitter1 As System.Windows.Forms.Splitter
		Private cmdNew As System.Windows.Forms.Button
		Private cmdRemove As System.Windows.Forms.Button
		Private cmdClose As System.Windows.Forms.Button
		Private panel3 As System.Windows.Forms.Panel
		Private propertyGrid1 As Infragistics.Shared.UltraPropPagePropertyGrid
		Private components As System.ComponentModel.Container = Nothing

		''' <summary>
		''' Clean up any resources being used.
		''' </summary>
		Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
			If (disposing) Then
				If Not (components Is Nothing) Then
					components.Dispose()
				End If
				' The selected set outlives the dialog, so its handler is removed with the dialog.
				If Not Me.currentOptionSet Is Nothing Then
					RemoveHandler Me.currentOptionSet.SubObjectPropChanged, AddressOf Me.OnOptionSetPropChanged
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
			Me.liOptionSets = New System.Windows.Forms.ListBox
			Me.panel1 = New System.Windows.Forms.Panel
			Me.cmdClose = New System.Windows.Forms.Button
			Me.cmdRemove = New System.Windows.Forms.Button
			Me.cmdNew = New System.Windows.Forms.Button
			Me.panel2 = New System.Windows.Forms.Panel
			Me.splitter1 = New System.Windows.Forms.Splitter
			Me.panel3 = New System.Windows.Forms.Panel
			Me.propertyGrid1 = New Infragistics.Shared.UltraPropPagePropertyGrid
			Me.panel1.SuspendLayout()
			Me.panel2.SuspendLayout()
			Me.panel3.SuspendLayout()
			Me.SuspendLayout()
			' 
			' liOptionSets
			' 
			Me.liOptionSets.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
						Or System.Windows.Forms.AnchorStyles.Left) _
						Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.liOptionSets.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
			Me.liOptionSets.IntegralHeight = False
			Me.liOptionSets.Location = New System.Drawing.Point(8, 8)
			Me.liOptionSets.Name = "liOptionSets"
			Me.liOptionSets.Size = New System.Drawing.Size(152, 275)
			Me.liOptionSets.TabIndex = 9
			AddHandler Me.liOptionSets.SelectedIndexChanged, AddressOf Me.liOptionSets_SelectedIndexChanged
			' 
			' panel1
			' 
			Me.panel1.Controls.AddRange(New System.Windows.Forms.Control() {Me.cmdClose, Me.cmdRemove, Me.cmdNew})
			Me.panel1.Dock = System.Windows.Forms.DockStyle.Bottom
			Me.panel1.Location = New System.Drawing.Point(0, 288)
			Me.panel1.Name = "panel1"
			Me.panel1.Size = New System.Drawing.Size(440, 40)
			Me.panel1.TabIndex = 10
			' 
			' cmdClose
			' 
			Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.cmdClose.Location = New System.Drawing.Point(344, 8)
			Me.cmdClose.Name = "cmdClose"
			Me.cmdClose.Size = New System.Drawing.Size(88, 24)
			Me.cmdClose.TabIndex = 2
			Me.cmdClose.Text = "Close"
			AddHandler Me.cmdClose.Click, AddressOf Me.cmdClose_Click
			' 
			' cmdRemove
			' 
			Me.cmdRemove.Location = New System.Drawing.Point(184, 8)
			Me.cmdRemove.Name = "cmdRemove"
			Me.cmdRemove.Size = New System.Drawing.Size(152, 24)
			Me.cmdRemove.TabIndex = 1
			Me.cmdRemove.Text = "Remove..."
			AddHandler Me.cmdRemove.Click, AddressOf Me.cmdRemove_Click
			' 
			' cmdNew
			' 
			Me.cmdNew.Location = New System.Drawing.Point(8, 8)
			Me.cmdNew.Name = "cmdNew"
			Me.cmdNew.Size = New System.Drawing.Size(168, 24)
			Me.cmdNew.TabIndex = 0
			Me.cmdNew.Text = "New OptionSet..."
			AddHandler Me.cmdNew.Click, AddressOf Me.cmdNew_Click
			' 
			' panel2
			' 
			Me.panel2.Controls.AddRange(New System.Windows.Forms.Control() {Me.liOptionSets})
			Me.panel2.Dock = System.Windows.Forms.DockStyle.Left
			Me.panel2.Name = "panel2"
			Me.panel2.Size = New System.Drawing.Size(160, 288)
			Me.panel2.TabIndex = 11
			' 
			' splitter1
			' 
			Me.splitter1.Location = New System.Drawing.Point(160, 0)
			Me.splitter1.Name = "splitter1"
			Me.splitter1.Size = New System.Drawing.Size(4, 288)
			Me.splitter1.TabIndex = 12
			Me.splitter1.TabStop = False
			' 
			' panel3
			' 
			Me.panel3.Controls.AddRange(New System.Windows.Forms.Control() {Me.propertyGrid1})
			Me.panel3.Dock = System.Windows.Forms.DockStyle.Fill
			Me.panel3.Location = New System.Drawing.Point(164, 0)
			Me.panel3.Name = "panel3"
			Me.panel3.Size = New System.Drawing.Size(276, 288)
			Me.panel3.TabIndex = 13
			' 
			' propertyGrid1
			' 
			Me.propertyGrid1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
						Or System.Windows.Forms.AnchorStyles.Left) _
						Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.propertyGrid1.CommandsVisibleIfAvailable = True
			Me.propertyGrid1.LargeButtons = False
			Me.propertyGrid1.LineColor = System.Drawing.SystemColors.ScrollBar
			Me.propertyGrid1.Location = New System.Drawing.Point(0, 8)
			Me.propertyGrid1.Name = "propertyGrid1"
			Me.propertyGrid1.PropertySort = System.Windows.Forms.PropertySort.Alphabetical
			Me.propertyGrid1.Size = New System.Drawing.Size(268, 275)
			Me.propertyGrid1.TabIndex = 14
			Me.propertyGrid1.Text = "propertyGrid1"
			Me.propertyGrid1.ToolbarVisible = False
			Me.propertyGrid1.ViewBackColor = System.Drawing.SystemColors.Window
			Me.propertyGrid1.ViewForeColor = System.Drawing.SystemColors.WindowText
			' 
			' OptionSetsCollectionTypeEditorForm
			' 
			Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
			Me.ClientSize = New System.Drawing.Size(440, 328)
			Me.ControlBox = False
			Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.panel3, Me.splitter1, Me.panel2, Me.panel1})
			Me.MinimumSize = New System.Drawing.Size(448, 336)
			Me.Name = "OptionSetsCollectionTypeEditorForm"
			Me.ShowInTaskbar = False
			Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
			Me.Text = "Manage OptionSets"
			Me.panel1.ResumeLayout(False)
			Me.panel2.ResumeLayout(False)
			Me.panel3.ResumeLayout(False)
			Me.ResumeLayout(False)

		End Sub
#End Region

	End Class
End Namespace
