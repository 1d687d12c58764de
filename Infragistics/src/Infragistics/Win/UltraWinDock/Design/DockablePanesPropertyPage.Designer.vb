Imports System
Imports System.Drawing
Imports Infragistics.Shared

Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinDock.Design

	Public Partial Class DockablePanesPropertyPage
		Inherits Infragistics.Shared.UltraPropertyPageBase

        Private propertyGridMain As UltraPropPagePropertyGrid
        Private imageListImages As System.Windows.Forms.ImageList
        Private splitterVertical As System.Windows.Forms.Splitter
        Private panelMain As System.Windows.Forms.Panel
        Private splitterHorizontal As System.Windows.Forms.Splitter
        Private panelDocked As System.Windows.Forms.Panel
        Private panelUndocked As System.Windows.Forms.Panel
        Private labelUndocked As System.Windows.Forms.Label
        Private treeViewUndocked As System.Windows.Forms.TreeView
        Private labelDocked As System.Windows.Forms.Label
        Private treeViewDockedPanes As System.Windows.Forms.TreeView
        Private panelFloating As System.Windows.Forms.Panel
        Private treeViewFloatingPanes As System.Windows.Forms.TreeView
        Private labelFloating As System.Windows.Forms.Label
		Private toolTipPropPage As System.Windows.Forms.ToolTip
        Private splitter1 As System.Windows.Forms.Splitter

        Private components As System.ComponentModel.IContainer

        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
            Me.splitterVertical = New System.Windows.Forms.Splitter()
            Me.propertyGridMain = New UltraPropPagePropertyGrid()
            Me.imageListImages = New System.Windows.Forms.ImageList(Me.components)
            Me.panelMain = New System.Windows.Forms.Panel()
            Me.splitter1 = New System.Windows.Forms.Splitter()
            Me.panelFloating = New System.Windows.Forms.Panel()
            Me.treeViewFloatingPanes = New System.Windows.Forms.TreeView()
            Me.labelFloating = New System.Windows.Forms.Label()
            Me.panelDocked = New System.Windows.Forms.Panel()
            Me.treeViewDockedPanes = New System.Windows.Forms.TreeView()
            Me.labelDocked = New System.Windows.Forms.Label()
            Me.splitterHorizontal = New System.Windows.Forms.Splitter()
            Me.panelUndocked = New System.Windows.Forms.Panel()
            Me.treeViewUndocked = New System.Windows.Forms.TreeView()
            Me.labelUndocked = New System.Windows.Forms.Label()
            Me.toolTipPropPage = New System.Windows.Forms.ToolTip(Me.components)
            Me.panelMain.SuspendLayout()
            Me.panelFloating.SuspendLayout()
            Me.panelDocked.SuspendLayout()
            Me.panelUndocked.SuspendLayout()
            Me.SuspendLayout()
            '
            'splitterVertical
            '
            Me.splitterVertical.Location = New System.Drawing.Point(296, 0)
            Me.splitterVertical.Name = "splitterVertical"
            Me.splitterVertical.Size = New System.Drawing.Size(6, 296)
            Me.splitterVertical.TabIndex = 1
            Me.splitterVertical.TabStop = False
            '
            'propertyGridMain
            '
            Me.propertyGridMain.CommandsVisibleIfAvailable = True
            Me.propertyGridMain.Dock = System.Windows.Forms.DockStyle.Fill
            Me.propertyGridMain.LargeButtons = False
            Me.propertyGridMain.LineColor = System.Drawing.SystemColors.ScrollBar
            Me.propertyGridMain.Location = New System.Drawing.Point(302, 0)
            Me.propertyGridMain.Name = "propertyGridMain"
            Me.propertyGridMain.Size = New System.Drawing.Size(154, 296)
            Me.propertyGridMain.TabIndex = 2
            Me.propertyGridMain.Text = "propertyGrid1"
            Me.propertyGridMain.ViewBackColor = System.Drawing.SystemColors.Window
            Me.propertyGridMain.ViewForeColor = System.Drawing.SystemColors.WindowText
            '
            'imageListImages
            '
            Me.imageListImages.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
            Me.imageListImages.ImageSize = New System.Drawing.Size(16, 16)
            Me.imageListImages.TransparentColor = System.Drawing.Color.Transparent
            '
            'panelMain
            '
            Me.panelMain.Controls.AddRange(New System.Windows.Forms.Control() {Me.panelDocked, Me.splitter1, Me.panelFloating, Me.splitterHorizontal, Me.panelUndocked})
            Me.panelMain.Dock = System.Windows.Forms.DockStyle.Left
            Me.panelMain.Name = "panelMain"
            Me.panelMain.Size = New System.Drawing.Size(296, 296)
            Me.panelMain.TabIndex = 3
            '
            'splitter1
            '
            Me.splitter1.Dock = System.Windows.Forms.DockStyle.Bottom
            Me.splitter1.Location = New System.Drawing.Point(0, 132)
            Me.splitter1.Name = "splitter1"
            Me.splitter1.Size = New System.Drawing.Size(296, 6)
            Me.splitter1.TabIndex = 7
            Me.splitter1.TabStop = False
            '
            'panelFloating
            '
            Me.panelFloating.Controls.AddRange(New System.Windows.Forms.Control() {Me.treeViewFloatingPanes, Me.labelFloating})
            Me.panelFloating.Dock = System.Windows.Forms.DockStyle.Bottom
            Me.panelFloating.Location = New System.Drawing.Point(0, 138)
            Me.panelFloating.Name = "panelFloating"
            Me.panelFloating.Size = New System.Drawing.Size(296, 120)
            Me.panelFloating.TabIndex = 6
            '
            'treeViewFloatingPanes
            '
            Me.treeViewFloatingPanes.Dock = System.Windows.Forms.DockStyle.Fill
            Me.treeViewFloatingPanes.ImageList = Me.imageListImages
            Me.treeViewFloatingPanes.Location = New System.Drawing.Point(0, 16)
            Me.treeViewFloatingPanes.Name = "treeViewFloatingPanes"
            Me.treeViewFloatingPanes.Size = New System.Drawing.Size(296, 104)
            Me.treeViewFloatingPanes.TabIndex = 14
            AddHandler Me.treeViewFloatingPanes.AfterSelect, AddressOf Me.OnSelectTreeNode
            AddHandler Me.treeViewFloatingPanes.ItemDrag, AddressOf Me.OnDragTreeNode
            '
            'labelFloating
            '
            Me.labelFloating.BackColor = System.Drawing.SystemColors.ControlDarkDark
            Me.labelFloating.Dock = System.Windows.Forms.DockStyle.Top
            Me.labelFloating.ForeColor = System.Drawing.SystemColors.ControlLightLight
            Me.labelFloating.Name = "labelFloating"
            Me.labelFloating.Size = New System.Drawing.Size(296, 16)
            Me.labelFloating.TabIndex = 13
            Me.labelFloating.Text = "Floating Panes:"
            Me.toolTipPropPage.SetToolTip(Me.labelFloating, "Displays the floating dock area panes.")
            '
            'panelDocked
            '
            Me.panelDocked.Controls.AddRange(New System.Windows.Forms.Control() {Me.treeViewDockedPanes, Me.labelDocked})
            Me.panelDocked.Dock = System.Windows.Forms.DockStyle.Fill
            Me.panelDocked.Name = "panelDocked"
            Me.panelDocked.Size = New System.Drawing.Size(296, 132)
            Me.panelDocked.TabIndex = 4
            '
            'treeViewDockedPanes
            '
            Me.treeViewDockedPanes.Dock = System.Windows.Forms.DockStyle.Fill
            Me.treeViewDockedPanes.ImageList = Me.imageListImages
            Me.treeViewDockedPanes.Location = New System.Drawing.Point(0, 16)
            Me.treeViewDockedPanes.Name = "treeViewDockedPanes"
            Me.treeViewDockedPanes.Size = New System.Drawing.Size(296, 116)
            Me.treeViewDockedPanes.TabIndex = 14
            AddHandler Me.treeViewDockedPanes.AfterSelect, AddressOf Me.OnSelectTreeNode
            AddHandler Me.treeViewDockedPanes.ItemDrag, AddressOf Me.OnDragTreeNode
            '
            'labelDocked
            '
            Me.labelDocked.BackColor = System.Drawing.SystemColors.ControlDarkDark
            Me.labelDocked.Dock = System.Windows.Forms.DockStyle.Top
            Me.labelDocked.ForeColor = System.Drawing.SystemColors.ControlLightLight
            Me.labelDocked.Name = "labelDocked"
            Me.labelDocked.Size = New System.Drawing.Size(296, 16)
            Me.labelDocked.TabIndex = 13
            Me.labelDocked.Text = "Docked Panes:"
            Me.toolTipPropPage.SetToolTip(Me.labelDocked, "Displays the docked DockAreaPanes.")
            '
            'splitterHorizontal
            '
            Me.splitterHorizontal.Dock = System.Windows.Forms.DockStyle.Bottom
            Me.splitterHorizontal.Location = New System.Drawing.Point(0, 258)
            Me.splitterHorizontal.Name = "splitterHorizontal"
            Me.splitterHorizontal.Size = New System.Drawing.Size(296, 6)
            Me.splitterHorizontal.TabIndex = 3
            Me.splitterHorizontal.TabStop = False
            Me.splitterHorizontal.Visible = False
            '
            'panelUndocked
            '
            Me.panelUndocked.Controls.AddRange(New System.Windows.Forms.Control() {Me.treeViewUndocked, Me.labelUndocked})
            Me.panelUndocked.Dock = System.Windows.Forms.DockStyle.Bottom
            Me.panelUndocked.Location = New System.Drawing.Point(0, 264)
            Me.panelUndocked.Name = "panelUndocked"
            Me.panelUndocked.Size = New System.Drawing.Size(296, 32)
            Me.panelUndocked.TabIndex = 5
            Me.panelUndocked.Visible = False
            '
            'treeViewUndocked
            '
            Me.treeViewUndocked.Dock = System.Windows.Forms.DockStyle.Fill
            Me.treeViewUndocked.ImageList = Me.imageListImages
            Me.treeViewUndocked.Location = New System.Drawing.Point(0, 16)
            Me.treeViewUndocked.Name = "treeViewUndocked"
            Me.treeViewUndocked.Size = New System.Drawing.Size(296, 16)
            Me.treeViewUndocked.TabIndex = 2
            AddHandler Me.treeViewUndocked.AfterSelect, AddressOf Me.OnSelectTreeNode
            AddHandler Me.treeViewUndocked.ItemDrag, AddressOf Me.OnDragTreeNode
            '
            'labelUndocked
            '
            Me.labelUndocked.BackColor = System.Drawing.SystemColors.ControlDarkDark
            Me.labelUndocked.Dock = System.Windows.Forms.DockStyle.Top
            Me.labelUndocked.ForeColor = System.Drawing.SystemColors.ControlLightLight
            Me.labelUndocked.Name = "labelUndocked"
            Me.labelUndocked.Size = New System.Drawing.Size(296, 16)
            Me.labelUndocked.TabIndex = 13
            Me.labelUndocked.Text = "Undocked Controls"
            Me.toolTipPropPage.SetToolTip(Me.labelUndocked, "Displays the controls which are not currently associated with a dockable control p" & _
                    "ane.")
            '
            'DockablePanesPropertyPage
            '
            Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.propertyGridMain, Me.splitterVertical, Me.panelMain})
            Me.Name = "DockablePanesPropertyPage"
            Me.Size = New System.Drawing.Size(456, 296)
            Me.panelMain.ResumeLayout(False)
            Me.panelFloating.ResumeLayout(False)
            Me.panelDocked.ResumeLayout(False)
            Me.panelUndocked.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub


        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If (disposing) Then

                If (Not (Me.components) Is Nothing) Then
                    Me.components.Dispose()
                End If

                Me.imageListImages.Dispose()

            End If

            MyBase.Dispose(disposing)
        End Sub


    End Class

End Namespace
