Namespace Infragistics.Win.UltraWinToolbars

    Partial Friend Class MoreItemsDialog
        Inherits System.Windows.Forms.Form

        Private cmdClose As System.Windows.Forms.Button
        Private cmdOK As System.Windows.Forms.Button
        Private lstItems As System.Windows.Forms.ListBox

        Private components As System.ComponentModel.Container = Nothing

#Region "Dispose"

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If components IsNot Nothing Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

#End Region ' Dispose

#Region "Windows Form Designer generated code"
        ''' <summary>
        ''' Required method for Designer support - do not modify
        ''' the contents of this method with the code editor.
        ''' </summary>
        Private Sub InitializeComponent()
            Me.cmdClose = New System.Windows.Forms.Button()
            Me.cmdOK = New System.Windows.Forms.Button()
            Me.lstItems = New System.Windows.Forms.ListBox()
            Me.SuspendLayout()
            ' 
            ' cmdClose
            ' 
            Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.cmdClose.Location = New System.Drawing.Point(296, 40)
            Me.cmdClose.Name = "cmdClose"
            Me.cmdClose.Size = New System.Drawing.Size(80, 23)
            Me.cmdClose.TabIndex = 2
            Me.cmdClose.Text = "&Close"
            AddHandler Me.cmdClose.Click, AddressOf Me.cmdClose_Click
            ' 
            ' cmdOK
            ' 
            Me.cmdOK.Enabled = False
            Me.cmdOK.Location = New System.Drawing.Point(296, 11)
            Me.cmdOK.Name = "cmdOK"
            Me.cmdOK.Size = New System.Drawing.Size(80, 23)
            Me.cmdOK.TabIndex = 1
            Me.cmdOK.Text = "&OK"
            AddHandler Me.cmdOK.Click, AddressOf Me.cmdOK_Click
            ' 
            ' lstItems
            ' 
            Me.lstItems.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
            Me.lstItems.IntegralHeight = False
            Me.lstItems.Location = New System.Drawing.Point(10, 11)
            Me.lstItems.Name = "lstItems"
            Me.lstItems.Size = New System.Drawing.Size(278, 197)
            Me.lstItems.TabIndex = 0
            AddHandler Me.lstItems.DoubleClick, AddressOf Me.lstItems_DoubleClick
            AddHandler Me.lstItems.DrawItem, AddressOf Me.lstItems_DrawItem
            AddHandler Me.lstItems.SelectedIndexChanged, AddressOf Me.lstItems_SelectedIndexChanged
            ' 
            ' MoreItemsDialog
            ' 
            Me.AcceptButton = Me.cmdOK
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
            Me.CancelButton = Me.cmdClose
            Me.ClientSize = New System.Drawing.Size(384, 217)
            Me.ControlBox = False
            Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lstItems, Me.cmdClose, Me.cmdOK})
            Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "MoreItemsDialog"
            Me.Text = "More Items..."
            AddHandler Me.Load, AddressOf Me.MoreItemsDialog_Load
            Me.ResumeLayout(False)

        End Sub
#End Region

    End Class

End Namespace
