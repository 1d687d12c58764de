Namespace Infragistics.Win.UltraWinToolbars

    Partial Public Class CustomizeDialogRearrangeCommands
        Inherits System.Windows.Forms.Form

        Private lblChoose As System.Windows.Forms.Label
        Private opMenuBar As Infragistics.Win.IGControls.IGRadioButton
        Private opToolbar As Infragistics.Win.IGControls.IGRadioButton
        Private label2 As System.Windows.Forms.Label
        Private cmdReset As Infragistics.Win.IGControls.IGButton
        Private cmdAdd As Infragistics.Win.IGControls.IGButton
        Private cmdDelete As Infragistics.Win.IGControls.IGButton
        Private cmdMoveUp As Infragistics.Win.IGControls.IGButton
        Private cmdMoveDown As Infragistics.Win.IGControls.IGButton
        Private cmdClose As Infragistics.Win.IGControls.IGButton
        Private coMenubar As System.Windows.Forms.ComboBox
        Private coToolbar As System.Windows.Forms.ComboBox
        Private lstTools As System.Windows.Forms.ListBox
        Private cmdModifySelection As Infragistics.Win.IGControls.IGButton
        Private lblCommands As System.Windows.Forms.Label
        Private components As System.ComponentModel.Container = Nothing

        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

#Region "Designer Generated Code"

        Private Sub InitializeComponent()
            Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(CustomizeDialogRearrangeCommands))
            Me.lblChoose = New System.Windows.Forms.Label()
            Me.opMenuBar = New Infragistics.Win.IGControls.IGRadioButton()
            Me.opToolbar = New Infragistics.Win.IGControls.IGRadioButton()
            Me.coMenubar = New System.Windows.Forms.ComboBox()
            Me.coToolbar = New System.Windows.Forms.ComboBox()
            Me.lblCommands = New System.Windows.Forms.Label()
            Me.label2 = New System.Windows.Forms.Label()
            Me.lstTools = New System.Windows.Forms.ListBox()
            Me.cmdReset = New Infragistics.Win.IGControls.IGButton()
            Me.cmdAdd = New Infragistics.Win.IGControls.IGButton()
            Me.cmdDelete = New Infragistics.Win.IGControls.IGButton()
            Me.cmdMoveUp = New Infragistics.Win.IGControls.IGButton()
            Me.cmdMoveDown = New Infragistics.Win.IGControls.IGButton()
            Me.cmdClose = New Infragistics.Win.IGControls.IGButton()
            Me.cmdModifySelection = New Infragistics.Win.IGControls.IGButton()
            Me.SuspendLayout()
            '
            'lblChoose
            '
            Me.lblChoose.Location = New System.Drawing.Point(8, 8)
            Me.lblChoose.Name = "lblChoose"
            Me.lblChoose.Size = New System.Drawing.Size(304, 16)
            Me.lblChoose.TabIndex = 0
            Me.lblChoose.Text = "Choose a menu or toolbar to rearrange:"
            '
            'opMenuBar
            '
            Me.opMenuBar.Checked = True
            Me.opMenuBar.Location = New System.Drawing.Point(12, 29)
            Me.opMenuBar.Name = "opMenuBar"
            Me.opMenuBar.Size = New System.Drawing.Size(82, 16)
            Me.opMenuBar.TabIndex = 1
            Me.opMenuBar.TabStop = True
            Me.opMenuBar.Text = "Menu &Bar:"
            AddHandler Me.opMenuBar.CheckedChanged, AddressOf Me.opMenuBar_CheckedChanged
            '
            'opToolbar
            '
            Me.opToolbar.Location = New System.Drawing.Point(12, 53)
            Me.opToolbar.Name = "opToolbar"
            Me.opToolbar.Size = New System.Drawing.Size(82, 16)
            Me.opToolbar.TabIndex = 1
            Me.opToolbar.Text = "&Toolbar:"
            AddHandler Me.opToolbar.CheckedChanged, AddressOf Me.opToolbar_CheckedChanged
            '
            'coMenubar
            '
            Me.coMenubar.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.coMenubar.Location = New System.Drawing.Point(102, 24)
            Me.coMenubar.Name = "coMenubar"
            Me.coMenubar.Size = New System.Drawing.Size(224, 21)
            Me.coMenubar.TabIndex = 2
            AddHandler Me.coMenubar.SelectedIndexChanged, AddressOf Me.coMenubar_SelectedIndexChanged
            '
            'coToolbar
            '
            Me.coToolbar.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.coToolbar.Enabled = False
            Me.coToolbar.Location = New System.Drawing.Point(102, 48)
            Me.coToolbar.Name = "coToolbar"
            Me.coToolbar.Size = New System.Drawing.Size(224, 21)
            Me.coToolbar.TabIndex = 2
            AddHandler Me.coToolbar.SelectedIndexChanged, AddressOf Me.coToolbar_SelectedIndexChanged
            '
            'lblCommands
            '
            Me.lblCommands.Location = New System.Drawing.Point(6, 80)
            Me.lblCommands.Name = "lblCommands"
            Me.lblCommands.Size = New System.Drawing.Size(66, 16)
            Me.lblCommands.TabIndex = 3
            Me.lblCommands.Text = "&Commands:"
            '
            'label2
            '
            Me.label2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
            Me.label2.Location = New System.Drawing.Point(72, 88)
            Me.label2.Name = "label2"
            Me.label2.Size = New System.Drawing.Size(256, 2)
            Me.label2.TabIndex = 4
            '
            'lstTools
            '
            Me.lstTools.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
            Me.lstTools.IntegralHeight = False
            Me.lstTools.Location = New System.Drawing.Point(13, 102)
            Me.lstTools.Name = "lstTools"
            Me.lstTools.Size = New System.Drawing.Size(211, 256)
            Me.lstTools.TabIndex = 5
            AddHandler Me.lstTools.MeasureItem, AddressOf Me.lstTools_MeasureItem
            AddHandler Me.lstTools.DrawItem, AddressOf Me.lstTools_DrawItem
            AddHandler Me.lstTools.SelectedIndexChanged, AddressOf Me.lstTools_SelectedIndexChanged
            '
            'cmdReset
            '
            Me.cmdReset.Location = New System.Drawing.Point(13, 368)
            Me.cmdReset.Name = "cmdReset"
            Me.cmdReset.TabIndex = 6
            Me.cmdReset.Text = "&Reset..."
            AddHandler Me.cmdReset.Click, AddressOf Me.cmdReset_Click
            '
            'cmdAdd
            '
            Me.cmdAdd.Location = New System.Drawing.Point(232, 102)
            Me.cmdAdd.Name = "cmdAdd"
            Me.cmdAdd.Size = New System.Drawing.Size(104, 23)
            Me.cmdAdd.TabIndex = 6
            Me.cmdAdd.Text = "&Add..."
            AddHandler Me.cmdAdd.Click, AddressOf Me.cmdAdd_Click
            '
            'cmdDelete
            '
            Me.cmdDelete.Location = New System.Drawing.Point(232, 134)
            Me.cmdDelete.Name = "cmdDelete"
            Me.cmdDelete.Size = New System.Drawing.Size(104, 23)
            Me.cmdDelete.TabIndex = 6
            Me.cmdDelete.Text = "&Delete"
            AddHandler Me.cmdDelete.Click, AddressOf Me.cmdDelete_Click
            '
            'cmdMoveUp
            '
            Me.cmdMoveUp.Location = New System.Drawing.Point(232, 166)
            Me.cmdMoveUp.Name = "cmdMoveUp"
            Me.cmdMoveUp.Size = New System.Drawing.Size(104, 23)
            Me.cmdMoveUp.TabIndex = 6
            Me.cmdMoveUp.Text = "Move &Up"
            AddHandler Me.cmdMoveUp.Click, AddressOf Me.cmdMoveUp_Click
            '
            'cmdMoveDown
            '
            Me.cmdMoveDown.Location = New System.Drawing.Point(232, 198)
            Me.cmdMoveDown.Name = "cmdMoveDown"
            Me.cmdMoveDown.Size = New System.Drawing.Size(104, 23)
            Me.cmdMoveDown.TabIndex = 6
            Me.cmdMoveDown.Text = "Move Dow&n"
            AddHandler Me.cmdMoveDown.Click, AddressOf Me.cmdMoveDown_Click
            '
            'cmdClose
            '
            Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.cmdClose.Location = New System.Drawing.Point(261, 368)
            Me.cmdClose.Name = "cmdClose"
            Me.cmdClose.TabIndex = 6
            Me.cmdClose.Text = "Close"
            AddHandler Me.cmdClose.Click, AddressOf Me.cmdClose_Click
            '
            'cmdModifySelection
            '
            Me.cmdModifySelection.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.cmdModifySelection.Enabled = False
            Me.cmdModifySelection.Image = CType(resources.GetObject("cmdModifySelection.Image"), System.Drawing.Bitmap)
            Me.cmdModifySelection.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
            Me.cmdModifySelection.Location = New System.Drawing.Point(232, 232)
            Me.cmdModifySelection.Name = "cmdModifySelection"
            Me.cmdModifySelection.Size = New System.Drawing.Size(104, 24)
            Me.cmdModifySelection.TabIndex = 9
            Me.cmdModifySelection.Text = "Modify Selection"
            Me.cmdModifySelection.TextAlign = System.Drawing.ContentAlignment.BottomLeft
            AddHandler Me.cmdModifySelection.Click, AddressOf Me.cmdModifySelection_Click
            '
            'CustomizeDialogRearrangeCommands
            '
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
            Me.CancelButton = Me.cmdClose
            Me.ClientSize = New System.Drawing.Size(346, 398)
            Me.ControlBox = False
            Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.cmdModifySelection, Me.cmdReset, Me.lstTools, Me.label2, Me.lblCommands, Me.coMenubar, Me.opMenuBar, Me.lblChoose, Me.opToolbar, Me.coToolbar, Me.cmdAdd, Me.cmdDelete, Me.cmdMoveUp, Me.cmdMoveDown, Me.cmdClose})
            Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "CustomizeDialogRearrangeCommands"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "Rearrange Commands"
            AddHandler Me.Load, AddressOf Me.CustomizeDialogRearrangeCommands_Load
            Me.ResumeLayout(False)

        End Sub
#End Region

    End Class

End Namespace
