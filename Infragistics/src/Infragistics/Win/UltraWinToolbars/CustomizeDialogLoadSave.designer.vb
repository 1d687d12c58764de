Option Strict On
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Drawing


Namespace Infragistics.Win.UltraWinToolbars

    ''' <summary>
    ''' Load/Save dialog for the toolbars manager layout.
    ''' </summary>
    Partial Class CustomizeDialogLoadSave
        Inherits System.Windows.Forms.Form

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)


            If disposing Then
                If (Not components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)

        End Sub
        Private cmdLoadSave As Button
        Private cmdClose As Button
        Private opLoad As RadioButton
        Private opSave As RadioButton
        Private txtFilename As TextBox
        Private opXml As RadioButton
        Private opBinary As RadioButton
        Private cmdGetFilename As Button
        Private grpOption As GroupBox
        Private grpFormat As GroupBox
        Private lblFilename As Label
        Private components As System.ComponentModel.Container = Nothing

        Private Sub InitializeComponent()
            Me.cmdLoadSave = New Button
            Me.cmdClose = New Button
            Me.opLoad = New RadioButton
            Me.grpOption = New GroupBox
            Me.opSave = New RadioButton
            Me.lblFilename = New Label
            Me.txtFilename = New TextBox
            Me.grpFormat = New GroupBox
            Me.opXml = New RadioButton
            Me.opBinary = New RadioButton
            Me.cmdGetFilename = New Button
            Me.grpOption.SuspendLayout()
            Me.grpFormat.SuspendLayout()
            Me.SuspendLayout()
            '
            'cmdLoadSave
            '
            Me.cmdLoadSave.Enabled = False
            Me.cmdLoadSave.Location = New System.Drawing.Point(288, 14)
            Me.cmdLoadSave.Name = "cmdLoadSave"
            Me.cmdLoadSave.Size = New System.Drawing.Size(72, 24)
            Me.cmdLoadSave.TabIndex = 9
            Me.cmdLoadSave.Text = "Load"
            AddHandler Me.cmdLoadSave.Click, AddressOf Me.cmdLoadSave_Click
            '
            'cmdClose
            '
            Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.cmdClose.Location = New System.Drawing.Point(288, 46)
            Me.cmdClose.Name = "cmdClose"
            Me.cmdClose.Size = New System.Drawing.Size(72, 24)
            Me.cmdClose.TabIndex = 10
            Me.cmdClose.Text = "Close"
            AddHandler Me.cmdClose.Click, AddressOf Me.cmdClose_Click
            '
            'opLoad
            '
            Me.opLoad.Checked = True
            Me.opLoad.Location = New System.Drawing.Point(16, 24)
            Me.opLoad.Name = "opLoad"
            Me.opLoad.Size = New System.Drawing.Size(88, 16)
            Me.opLoad.TabIndex = 1
            Me.opLoad.TabStop = True
            Me.opLoad.Text = "Load"
            AddHandler Me.opLoad.CheckedChanged, AddressOf Me.opLoad_CheckedChanged
            '
            'grpOption
            '
            Me.grpOption.Controls.AddRange(New Control() {Me.opSave, Me.opLoad})
            Me.grpOption.Location = New System.Drawing.Point(11, 9)
            Me.grpOption.Name = "grpOption"
            Me.grpOption.Size = New System.Drawing.Size(120, 80)
            Me.grpOption.TabIndex = 0
            Me.grpOption.TabStop = False
            Me.grpOption.Text = "Option"
            '
            'opSave
            '
            Me.opSave.Location = New System.Drawing.Point(16, 51)
            Me.opSave.Name = "opSave"
            Me.opSave.Size = New System.Drawing.Size(88, 16)
            Me.opSave.TabIndex = 2
            Me.opSave.Text = "Save"
            AddHandler Me.opSave.CheckedChanged, AddressOf Me.opSave_CheckedChanged
            '
            'lblFilename
            '
            Me.lblFilename.Location = New System.Drawing.Point(11, 106)
            Me.lblFilename.Name = "lblFilename"
            Me.lblFilename.Size = New System.Drawing.Size(232, 16)
            Me.lblFilename.TabIndex = 6
            Me.lblFilename.Text = "File"
            '
            'txtFilename
            '
            Me.txtFilename.BackColor = System.Drawing.SystemColors.Control
            Me.txtFilename.Location = New System.Drawing.Point(11, 122)
            Me.txtFilename.Name = "txtFilename"
            Me.txtFilename.Size = New System.Drawing.Size(229, 21)
            Me.txtFilename.TabIndex = 7
            Me.txtFilename.Text = ""
            AddHandler Me.txtFilename.TextChanged, AddressOf Me.txtFilename_TextChanged
            '
            'grpFormat
            '
            Me.grpFormat.Controls.AddRange(New Control() {Me.opXml, Me.opBinary})
            Me.grpFormat.Location = New System.Drawing.Point(144, 9)
            Me.grpFormat.Name = "grpFormat"
            Me.grpFormat.Size = New System.Drawing.Size(120, 80)
            Me.grpFormat.TabIndex = 3
            Me.grpFormat.TabStop = False
            Me.grpFormat.Text = "Format"
            '
            'opXml
            '
            Me.opXml.Location = New System.Drawing.Point(16, 51)
            Me.opXml.Name = "opXml"
            Me.opXml.Size = New System.Drawing.Size(88, 16)
            Me.opXml.TabIndex = 5
            Me.opXml.Text = "XML"
            '
            'opBinary
            '
            Me.opBinary.Checked = True
            Me.opBinary.Location = New System.Drawing.Point(16, 24)
            Me.opBinary.Name = "opBinary"
            Me.opBinary.Size = New System.Drawing.Size(88, 16)
            Me.opBinary.TabIndex = 4
            Me.opBinary.TabStop = True
            Me.opBinary.Text = "Binary"
            '
            'cmdGetFilename
            '
            Me.cmdGetFilename.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.cmdGetFilename.Location = New System.Drawing.Point(242, 122)
            Me.cmdGetFilename.Name = "cmdGetFilename"
            Me.cmdGetFilename.Size = New System.Drawing.Size(22, 20)
            Me.cmdGetFilename.TabIndex = 8
            Me.cmdGetFilename.Text = "..."
            Me.cmdGetFilename.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            AddHandler Me.cmdGetFilename.Click, AddressOf Me.cmdGetFilename_Click
            '
            'CustomizeDialogLoadSave
            '
            Me.AcceptButton = Me.cmdLoadSave
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
            Me.CancelButton = Me.cmdClose
            Me.ClientSize = New System.Drawing.Size(371, 155)
            Me.ControlBox = False
            Me.Controls.AddRange(New Control() {Me.cmdGetFilename, Me.txtFilename, Me.lblFilename, Me.grpOption, Me.cmdClose, Me.cmdLoadSave, Me.grpFormat})
            Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "CustomizeDialogLoadSave"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "Load/Save Configuration"
            Me.grpOption.ResumeLayout(False)
            Me.grpFormat.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub

    End Class

End Namespace
