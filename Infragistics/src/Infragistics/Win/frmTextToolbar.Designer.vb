Namespace Infragistics.Win

    Partial Friend Class frmTextToolbar
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Dispose the form and its constituent components.
        ''' </summary>
        ''' <param name="disposing">True to call Dispose on child components.</param>
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso Not Me.components Is Nothing Then
                Me.components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

#Region "Windows Form Designer generated code"

        Private components As System.ComponentModel.IContainer
        Private cboFontNames As System.Windows.Forms.ComboBox
        Private cboFontSize As System.Windows.Forms.ComboBox
        Private cmdBold As System.Windows.Forms.Button
        Private cmdItalic As System.Windows.Forms.Button
        Private cmdUnderline As System.Windows.Forms.Button
        Private cmdStrikeout As System.Windows.Forms.Button
        Private toolTip1 As System.Windows.Forms.ToolTip

        ''' <summary>
        ''' Required method for Designer support - do not modify
        ''' the contents of this method with the code editor.
        ''' </summary>
        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
            Me.cboFontNames = New System.Windows.Forms.ComboBox()
            Me.cboFontSize = New System.Windows.Forms.ComboBox()
            Me.cmdBold = New System.Windows.Forms.Button()
            Me.cmdItalic = New System.Windows.Forms.Button()
            Me.cmdUnderline = New System.Windows.Forms.Button()
            Me.cmdStrikeout = New System.Windows.Forms.Button()
            Me.toolTip1 = New System.Windows.Forms.ToolTip(Me.components)
            Me.SuspendLayout()
            '
            'cboFontNames
            '
            Me.cboFontNames.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cboFontNames.Location = New System.Drawing.Point(8, 8)
            Me.cboFontNames.Name = "cboFontNames"
            Me.cboFontNames.Size = New System.Drawing.Size(165, 21)
            Me.cboFontNames.TabIndex = 0
            '
            'cboFontSize
            '
            Me.cboFontSize.Location = New System.Drawing.Point(176, 8)
            Me.cboFontSize.Name = "cboFontSize"
            Me.cboFontSize.Size = New System.Drawing.Size(53, 21)
            Me.cboFontSize.TabIndex = 1
            Me.cboFontSize.Text = "8"
            '
            'cmdBold
            '
            Me.cmdBold.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Me.cmdBold.Font = New System.Drawing.Font("Bookman Old Style", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.cmdBold.Location = New System.Drawing.Point(236, 8)
            Me.cmdBold.Name = "cmdBold"
            Me.cmdBold.Size = New System.Drawing.Size(21, 21)
            Me.cmdBold.TabIndex = 2
            Me.cmdBold.Text = "B"
            '
            'cmdItalic
            '
            Me.cmdItalic.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Me.cmdItalic.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.cmdItalic.Location = New System.Drawing.Point(262, 8)
            Me.cmdItalic.Name = "cmdItalic"
            Me.cmdItalic.Size = New System.Drawing.Size(21, 21)
            Me.cmdItalic.TabIndex = 3
            Me.cmdItalic.Text = "I"
            '
            'cmdUnderline
            '
            Me.cmdUnderline.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Me.cmdUnderline.Font = New System.Drawing.Font("Times New Roman", 10.0!, System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.cmdUnderline.Location = New System.Drawing.Point(288, 8)
            Me.cmdUnderline.Name = "cmdUnderline"
            Me.cmdUnderline.Size = New System.Drawing.Size(21, 21)
            Me.cmdUnderline.TabIndex = 4
            Me.cmdUnderline.Text = "U"
            '
            'cmdStrikeout
            '
            Me.cmdStrikeout.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Me.cmdStrikeout.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Strikeout, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.cmdStrikeout.Location = New System.Drawing.Point(315, 8)
            Me.cmdStrikeout.Name = "cmdStrikeout"
            Me.cmdStrikeout.Size = New System.Drawing.Size(21, 21)
            Me.cmdStrikeout.TabIndex = 5
            Me.cmdStrikeout.Text = "S"
            '
            'frmTextToolbar
            '
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
            Me.ClientSize = New System.Drawing.Size(346, 40)
            Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.cmdStrikeout, Me.cmdUnderline, Me.cmdItalic, Me.cmdBold, Me.cboFontSize, Me.cboFontNames})
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
            Me.Name = "frmTextToolbar"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
            Me.Text = "Fonts"
            Me.TopMost = True
            Me.ResumeLayout(False)

        End Sub

#End Region ' Windows Form Designer generated code

    End Class

End Namespace
