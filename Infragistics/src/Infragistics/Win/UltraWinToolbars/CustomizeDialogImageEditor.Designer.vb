Namespace Infragistics.Win.UltraWinToolbars
    Partial Public Class CustomizeDialogImageEditor
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Disposing the editor will explicitly dispose of the editor font dialog.
        ''' </summary>
        ''' <param name="disposing">The dispose flag.</param>
        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso Not (Me.components Is Nothing) Then
                Me.components.Dispose()
            End If

            MyBase.Dispose(disposing)
        End Sub 'Dispose

        Private Form1_Fill_Panel As System.Windows.Forms.Panel
        Private imgEditor As Infragistics.Win.UltraImageEditor.UltraImageEditor
        Private tbmImageEditor As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
        Private picPreview As System.Windows.Forms.PictureBox
        Private colorPalette As Infragistics.Win.UltraImageEditor.ColorSelector
        Private sbMain As System.Windows.Forms.StatusBar
        Private sbPanelLocation As System.Windows.Forms.StatusBarPanel
        Private sbPanelRgb As System.Windows.Forms.StatusBarPanel
        Private sbPanelHLS As System.Windows.Forms.StatusBarPanel
        Private sbPanelImageSize As System.Windows.Forms.StatusBarPanel
        Private _CustomizeDialogImageEditor_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Private _CustomizeDialogImageEditor_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Private _CustomizeDialogImageEditor_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Private _CustomizeDialogImageEditor_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Private colorIndicator As Infragistics.Win.UltraImageEditor.SelectedColorIndicator
        Private components As System.ComponentModel.IContainer
        Private saveFileDlg As System.Windows.Forms.SaveFileDialog
        Private pnlPalette As System.Windows.Forms.Panel
        Private pnlColorIndicator As System.Windows.Forms.Panel
        Private spltVertical As System.Windows.Forms.Splitter
        Private openFileDlg As System.Windows.Forms.OpenFileDialog

        ''' <summary>
        ''' Required method for Designer support - do not modify
        ''' the contents of this method with the code editor.
        ''' </summary>
        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container
            Dim optionSet1 As Infragistics.Win.UltraWinToolbars.OptionSet = New Infragistics.Win.UltraWinToolbars.OptionSet("DrawingTool")
            Dim optionSet2 As Infragistics.Win.UltraWinToolbars.OptionSet = New Infragistics.Win.UltraWinToolbars.OptionSet("GradientStyles")
            Dim optionSet3 As Infragistics.Win.UltraWinToolbars.OptionSet = New Infragistics.Win.UltraWinToolbars.OptionSet("BrushSizes")
            Dim optionSet4 As Infragistics.Win.UltraWinToolbars.OptionSet = New Infragistics.Win.UltraWinToolbars.OptionSet("EraserSize")
            Dim optionSet5 As Infragistics.Win.UltraWinToolbars.OptionSet = New Infragistics.Win.UltraWinToolbars.OptionSet("Palette")
            Dim ultraToolbar1 As Infragistics.Win.UltraWinToolbars.UltraToolbar = New Infragistics.Win.UltraWinToolbars.UltraToolbar("DrawingTools")
            Dim stateButtonTool1 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("SelectRectangleTool", "DrawingTool")
            Dim stateButtonTool2 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("ColorSelectTool", "DrawingTool")
            Dim stateButtonTool3 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("EraseTool", "DrawingTool")
            Dim stateButtonTool4 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("FillTool", "DrawingTool")
            Dim stateButtonTool5 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DrawPointTool", "DrawingTool")
            Dim stateButtonTool6 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DrawBrushTool", "DrawingTool")
            Dim stateButtonTool7 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DrawLineTool", "DrawingTool")
            Dim popupMenuTool1 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool(RectangleMenuToolKey)
            Dim popupMenuTool2 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool(EllipseMenuToolKey)
            Dim stateButtonTool9 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DrawArcTool", "DrawingTool")
            Dim stateButtonTool10 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DrawTextTool", "DrawingTool")
            Dim stateButtonTool11 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DrawAirbrushTool", "DrawingTool")
            Dim stateButtonTool12 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("EraseColor", "DrawingTool")
            Dim ultraToolbar2 As Infragistics.Win.UltraWinToolbars.UltraToolbar = New Infragistics.Win.UltraWinToolbars.UltraToolbar("TextTools")
            Dim fontListTool1 As Infragistics.Win.UltraWinToolbars.FontListTool = New Infragistics.Win.UltraWinToolbars.FontListTool("FontName")
            Dim comboBoxTool1 As Infragistics.Win.UltraWinToolbars.ComboBoxTool = New Infragistics.Win.UltraWinToolbars.ComboBoxTool("Font Size")
            Dim stateButtonTool13 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("Bold", "")
            Dim stateButtonTool14 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("Italic", "")
            Dim stateButtonTool15 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("Underlined", "")
            Dim ultraToolbar3 As Infragistics.Win.UltraWinToolbars.UltraToolbar = New Infragistics.Win.UltraWinToolbars.UltraToolbar("Main Menu")
            Dim popupMenuTool11 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("File")
            Dim popupMenuTool12 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("Edit")
            Dim popupMenuTool13 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("View")
            Dim popupMenuTool14 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("Image")
            Dim popupMenuTool15 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("Tools")
            Dim stateButtonTool8 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DrawPointTool", "DrawingTool")
            Dim appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(CustomizeDialogImageEditor))
            Dim stateButtonTool16 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DrawLineTool", "DrawingTool")
            Dim appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool17 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DrawArcTool", "DrawingTool")
            Dim appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool18 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DrawBrushTool", "DrawingTool")
            Dim appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool19 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DrawRectangleOutlineTool", "DrawingTool")
            Dim appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool20 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DrawFilledRectangleWithOutlineTool", "DrawingTool")
            Dim appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool21 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DrawEllipseOutlineTool", "DrawingTool")
            Dim appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool22 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DrawFilledEllipseWithOutlineTool", "DrawingTool")
            Dim appearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool23 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("EraseTool", "DrawingTool")
            Dim appearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool24 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DrawAirbrushTool", "DrawingTool")
            Dim appearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool25 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DrawTextTool", "DrawingTool")
            Dim appearance11 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool26 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DrawFilledEllipseTool", "DrawingTool")
            Dim appearance12 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool27 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DrawFilledRectangleTool", "DrawingTool")
            Dim appearance13 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool28 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DrawRoundRectangleOutlineTool", "DrawingTool")
            Dim appearance14 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool29 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DrawFilledRoundRectangleWithOutlineTool", "DrawingTool")
            Dim appearance15 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool30 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DrawFilledRoundRectangleTool", "DrawingTool")
            Dim appearance16 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool31 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("SelectRectangleTool", "DrawingTool")
            Dim appearance17 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool32 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("SelectIrregularSectionTool", "DrawingTool")
            Dim appearance18 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool33 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("ColorSelectTool", "DrawingTool")
            Dim appearance19 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool34 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("FillTool", "DrawingTool")
            Dim appearance20 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool35 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("ChooseHotSpotTool", "DrawingTool")
            Dim appearance21 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim buttonTool1 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Cut")
            Dim appearance22 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim buttonTool2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Copy")
            Dim appearance23 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim buttonTool3 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Paste")
            Dim appearance24 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim buttonTool4 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("FlipVertical")
            Dim appearance25 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim buttonTool5 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("FlipHorizontal")
            Dim appearance26 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim buttonTool6 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("RotateRight")
            Dim appearance27 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim buttonTool7 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("RotateLeft")
            Dim appearance28 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool36 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("ShowGrid", "")
            Dim appearance29 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim buttonTool8 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Undo")
            Dim appearance30 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim buttonTool9 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Redo")
            Dim appearance31 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool37 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("GradientHorizontal", "GradientStyles")
            Dim appearance32 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool38 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("GradientVertical", "GradientStyles")
            Dim appearance33 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool39 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("GradientHorizontalBump", "GradientStyles")
            Dim appearance34 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool40 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("GradientVerticalBump", "GradientStyles")
            Dim appearance35 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool41 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("GradientForwardDiagonal", "GradientStyles")
            Dim appearance36 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool42 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("GradientBackwardDiagonal", "GradientStyles")
            Dim appearance37 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool43 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("GradientCircular", "GradientStyles")
            Dim appearance38 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool44 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("GradientElliptical", "GradientStyles")
            Dim appearance39 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool45 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("GradientRectangular", "GradientStyles")
            Dim appearance40 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool46 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("SmallSquareBrush", "BrushSizes")
            Dim appearance41 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool47 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("MediumSquareBrush", "BrushSizes")
            Dim appearance42 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool48 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("LargeSquareBrush", "BrushSizes")
            Dim appearance43 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool49 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("XLargeSquareBrush", "BrushSizes")
            Dim appearance44 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool50 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("Bold", "")
            Dim appearance45 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool51 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("Italic", "")
            Dim appearance46 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool52 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("Underlined", "")
            Dim appearance47 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim fontListTool2 As Infragistics.Win.UltraWinToolbars.FontListTool = New Infragistics.Win.UltraWinToolbars.FontListTool("FontName")
            Dim popupMenuTool3 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("GradientStyle")
            Dim stateButtonTool53 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("GradientHorizontal", "GradientStyles")
            Dim stateButtonTool54 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("GradientVertical", "GradientStyles")
            Dim stateButtonTool55 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("GradientHorizontalBump", "GradientStyles")
            Dim stateButtonTool56 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("GradientVerticalBump", "GradientStyles")
            Dim stateButtonTool57 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("GradientForwardDiagonal", "GradientStyles")
            Dim stateButtonTool58 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("GradientBackwardDiagonal", "GradientStyles")
            Dim stateButtonTool59 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("GradientRectangular", "GradientStyles")
            Dim stateButtonTool60 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("GradientCircular", "GradientStyles")
            Dim stateButtonTool61 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("GradientElliptical", "GradientStyles")
            Dim popupMenuTool4 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("BrushSize")
            Dim stateButtonTool62 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("SmallSquareBrush", "BrushSizes")
            Dim stateButtonTool63 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("MediumSquareBrush", "BrushSizes")
            Dim stateButtonTool64 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("LargeSquareBrush", "BrushSizes")
            Dim stateButtonTool65 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("XLargeSquareBrush", "BrushSizes")
            Dim stateButtonTool66 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("SmallCircleBrush", "BrushSizes")
            Dim stateButtonTool67 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("MediumCircleBrush", "BrushSizes")
            Dim stateButtonTool68 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("LargeCircleBrush", "BrushSizes")
            Dim stateButtonTool69 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("XLargeCircleBrush", "BrushSizes")
            Dim buttonTool10 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Move Up")
            Dim appearance48 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim buttonTool11 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Move Down")
            Dim appearance49 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim buttonTool12 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Move Left")
            Dim appearance50 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim buttonTool13 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Move Right")
            Dim appearance51 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim popupMenuTool5 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("Move Image")
            Dim buttonTool14 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Move Up")
            Dim buttonTool15 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Move Down")
            Dim buttonTool16 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Move Left")
            Dim buttonTool17 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Move Right")
            Dim buttonTool18 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ZoomIn")
            Dim appearance52 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim buttonTool19 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ZoomOut")
            Dim appearance53 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool71 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("ZoomFit", "")
            Dim appearance54 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim buttonTool20 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Invert Colors")
            Dim appearance55 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim popupColorPickerTool1 As Infragistics.Win.UltraWinToolbars.PopupColorPickerTool = New Infragistics.Win.UltraWinToolbars.PopupColorPickerTool("ForeColor")
            Dim appearance56 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim popupColorPickerTool2 As Infragistics.Win.UltraWinToolbars.PopupColorPickerTool = New Infragistics.Win.UltraWinToolbars.PopupColorPickerTool("BackColor")
            Dim appearance57 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim buttonTool21 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Capture Image")
            Dim appearance58 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool72 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("SmallCircleBrush", "BrushSizes")
            Dim appearance59 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool73 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("MediumCircleBrush", "BrushSizes")
            Dim appearance60 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool74 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("LargeCircleBrush", "BrushSizes")
            Dim appearance61 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool75 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("XLargeCircleBrush", "BrushSizes")
            Dim appearance62 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim comboBoxTool2 As Infragistics.Win.UltraWinToolbars.ComboBoxTool = New Infragistics.Win.UltraWinToolbars.ComboBoxTool("Font Size")
            Dim valueList1 As Infragistics.Win.ValueList = New Infragistics.Win.ValueList(0)
            Dim valueListItem1 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
            Dim valueListItem2 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
            Dim valueListItem3 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
            Dim valueListItem4 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
            Dim valueListItem5 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
            Dim valueListItem6 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
            Dim valueListItem7 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
            Dim valueListItem8 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
            Dim valueListItem9 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
            Dim stateButtonTool76 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("EraseColor", "DrawingTool")
            Dim appearance63 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool77 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("EraseBrushSizeSmall", "EraserSize")
            Dim appearance64 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool78 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("EraseBrushSizeMedium", "EraserSize")
            Dim appearance65 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool79 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("EraseBrushSizeLarge", "EraserSize")
            Dim appearance66 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim stateButtonTool80 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("EraseBrushSizeXLarge", "EraserSize")
            Dim appearance67 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim popupMenuTool16 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("EraserSize")
            Dim stateButtonTool81 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("EraseBrushSizeSmall", "EraserSize")
            Dim stateButtonTool82 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("EraseBrushSizeMedium", "EraserSize")
            Dim stateButtonTool83 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("EraseBrushSizeLarge", "EraserSize")
            Dim stateButtonTool84 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("EraseBrushSizeXLarge", "EraserSize")
            Dim popupMenuTool17 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("Edit")
            Dim buttonTool22 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Undo")
            Dim buttonTool23 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Redo")
            Dim buttonTool24 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Cut")
            Dim buttonTool25 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Copy")
            Dim buttonTool26 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Paste")
            Dim popupMenuTool18 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("View")
            Dim stateButtonTool85 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("ShowGrid", "")
            Dim buttonTool27 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ZoomIn")
            Dim buttonTool28 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ZoomOut")
            Dim stateButtonTool86 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("ZoomFit", "")
            Dim stateButtonTool87 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("StatusBar", "")
            Dim popupMenuTool19 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("Tools")
            Dim stateButtonTool88 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("SelectRectangleTool", "DrawingTool")
            Dim stateButtonTool89 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("ColorSelectTool", "DrawingTool")
            Dim popupMenuTool20 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("Eraser")
            Dim stateButtonTool90 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("FillTool", "DrawingTool")
            Dim stateButtonTool91 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DrawBrushTool", "DrawingTool")
            Dim popupMenuTool21 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("GradientStyle")
            Dim popupMenuTool22 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("BrushSize")
            Dim stateButtonTool92 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DrawAirbrushTool", "DrawingTool")
            Dim stateButtonTool93 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DrawLineTool", "DrawingTool")
            Dim stateButtonTool94 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DrawArcTool", "DrawingTool")
            Dim stateButtonTool95 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DrawTextTool", "DrawingTool")
            Dim stateButtonTool96 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DrawRectangleOutlineTool", "DrawingTool")
            Dim stateButtonTool97 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DrawFilledRectangleTool", "DrawingTool")
            Dim stateButtonTool98 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DrawFilledRectangleWithOutlineTool", "DrawingTool")
            Dim stateButtonTool99 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DrawEllipseOutlineTool", "DrawingTool")
            Dim stateButtonTool100 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DrawFilledEllipseTool", "DrawingTool")
            Dim stateButtonTool101 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DrawFilledEllipseWithOutlineTool", "DrawingTool")
            Dim stateButtonTool102 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("StatusBar", "")
            Dim popupMenuTool23 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("Image")
            Dim buttonTool29 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("FlipVertical")
            Dim buttonTool30 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("FlipHorizontal")
            Dim buttonTool31 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("RotateLeft")
            Dim buttonTool32 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("RotateRight")
            Dim popupMenuTool24 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("Move Image")
            Dim popupColorPickerTool3 As Infragistics.Win.UltraWinToolbars.PopupColorPickerTool = New Infragistics.Win.UltraWinToolbars.PopupColorPickerTool("ForeColor")
            Dim popupColorPickerTool4 As Infragistics.Win.UltraWinToolbars.PopupColorPickerTool = New Infragistics.Win.UltraWinToolbars.PopupColorPickerTool("BackColor")
            Dim popupMenuTool25 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("Palette")
            Dim buttonTool33 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Invert Colors")
            Dim buttonTool34 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Capture Image")
            Dim buttonTool35 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Clear Image")
            Dim buttonTool36 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Image Size")
            Dim popupMenuTool26 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("Palette")
            Dim stateButtonTool103 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("Standard", "Palette")
            Dim stateButtonTool104 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("16 Colors", "Palette")
            Dim stateButtonTool105 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("Web Safe Colors", "Palette")
            Dim stateButtonTool106 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("HSL Colors", "Palette")
            Dim stateButtonTool107 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("Gray Scale", "Palette")
            Dim stateButtonTool108 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("Standard", "Palette")
            Dim stateButtonTool109 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("Gray Scale", "Palette")
            Dim stateButtonTool110 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("Web Safe Colors", "Palette")
            Dim stateButtonTool111 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("HSL Colors", "Palette")
            Dim stateButtonTool112 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("16 Colors", "Palette")
            Dim popupMenuTool27 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("Eraser")
            Dim stateButtonTool113 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("EraseTool", "DrawingTool")
            Dim stateButtonTool114 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("EraseColor", "DrawingTool")
            Dim popupMenuTool28 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("EraserSize")
            Dim buttonTool37 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Clear Image")
            Dim popupMenuTool29 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("File")
            Dim buttonTool38 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("New")
            Dim buttonTool39 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Open")
            Dim buttonTool40 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Save Copy As")
            Dim buttonTool41 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Exit")
            Dim popupMenuTool30 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool(RectangleMenuToolKey)
            Dim stateButtonTool115 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DrawRectangleOutlineTool", "DrawingTool")
            Dim stateButtonTool116 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DrawFilledRectangleTool", "DrawingTool")
            Dim stateButtonTool117 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DrawFilledRectangleWithOutlineTool", "DrawingTool")
            Dim popupMenuTool31 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool(EllipseMenuToolKey)
            Dim stateButtonTool118 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DrawEllipseOutlineTool", "DrawingTool")
            Dim stateButtonTool119 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DrawFilledEllipseTool", "DrawingTool")
            Dim stateButtonTool120 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DrawFilledEllipseWithOutlineTool", "DrawingTool")
            Dim buttonTool42 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("New")
            Dim buttonTool43 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Open")
            Dim buttonTool44 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Exit")
            Dim buttonTool45 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Save Copy As")
            Dim buttonTool46 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Image Size")
            Me.colorIndicator = New Infragistics.Win.UltraImageEditor.SelectedColorIndicator
            Me.colorPalette = New Infragistics.Win.UltraImageEditor.ColorSelector
            Me.picPreview = New System.Windows.Forms.PictureBox
            Me.tbmImageEditor = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
            Me.Form1_Fill_Panel = New System.Windows.Forms.Panel
            Me.imgEditor = New Infragistics.Win.UltraImageEditor.UltraImageEditor
            Me.spltVertical = New System.Windows.Forms.Splitter
            Me.pnlPalette = New System.Windows.Forms.Panel
            Me.pnlColorIndicator = New System.Windows.Forms.Panel
            Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
            Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
            Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
            Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
            Me.sbMain = New System.Windows.Forms.StatusBar
            Me.sbPanelImageSize = New System.Windows.Forms.StatusBarPanel
            Me.sbPanelLocation = New System.Windows.Forms.StatusBarPanel
            Me.sbPanelRgb = New System.Windows.Forms.StatusBarPanel
            Me.sbPanelHLS = New System.Windows.Forms.StatusBarPanel
            Me.saveFileDlg = New System.Windows.Forms.SaveFileDialog
            Me.openFileDlg = New System.Windows.Forms.OpenFileDialog
            CType(Me.tbmImageEditor, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.Form1_Fill_Panel.SuspendLayout()
            Me.pnlPalette.SuspendLayout()
            Me.pnlColorIndicator.SuspendLayout()
            CType(Me.sbPanelImageSize, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.sbPanelLocation, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.sbPanelRgb, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.sbPanelHLS, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'colorIndicator
            '
            Me.colorIndicator.BackColor = System.Drawing.Color.Transparent
            Me.colorIndicator.Location = New System.Drawing.Point(28, 2)
            Me.colorIndicator.MaximumArrowExtent = 11
            Me.colorIndicator.Name = "colorIndicator"
            Me.colorIndicator.Size = New System.Drawing.Size(48, 48)
            Me.colorIndicator.TabIndex = 24
            AddHandler Me.colorIndicator.SelectedForeColorChanged, AddressOf Me.colorIndicator_SelectedForeColorChanged
            AddHandler Me.colorIndicator.SelectedBackColorChanged, AddressOf Me.colorIndicator_SelectedBackColorChanged
            AddHandler Me.colorIndicator.ColorsSwitched, AddressOf Me.colorIndicator_ColorsSwitched
            '
            'colorPalette
            '
            Me.colorPalette.AcceptsFocus = False
            Me.colorPalette.AutoSize = False
            Me.colorPalette.ColorBoxWidth = 11
            Me.colorPalette.Dock = System.Windows.Forms.DockStyle.Fill
            Me.colorPalette.IncludeKnownColors = False
            Me.colorPalette.Location = New System.Drawing.Point(0, 52)
            Me.colorPalette.Name = "colorPalette"
            Me.colorPalette.ShowToolTips = False
            Me.colorPalette.Size = New System.Drawing.Size(108, 299)
            Me.colorPalette.TabIndex = 1
            Me.colorPalette.TabStop = False
            AddHandler Me.colorPalette.ColorSelected, AddressOf Me.colorPalette_ColorSelected
            AddHandler Me.colorPalette.MouseMove, AddressOf Me.colorPalette_MouseMove
            AddHandler Me.colorPalette.MouseLeave, AddressOf Me.colorPalette_MouseLeave
            '
            'picPreview
            '
            Me.picPreview.Location = New System.Drawing.Point(-10000, -10000)
            Me.picPreview.Name = "picPreview"
            Me.picPreview.Size = New System.Drawing.Size(80, 80)
            Me.picPreview.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
            Me.picPreview.TabIndex = 2
            Me.picPreview.TabStop = False
            '
            'tbmImageEditor
            '
            Me.tbmImageEditor.DesignerFlags = 1
            Me.tbmImageEditor.DockWithinContainer = Me
            optionSet1.AllowAllUp = False
            optionSet3.AllowAllUp = False
            optionSet4.AllowAllUp = False
            optionSet5.AllowAllUp = False
            Me.tbmImageEditor.OptionSets.Add(CType(optionSet1, Object))
            Me.tbmImageEditor.OptionSets.Add(CType(optionSet2, Object))
            Me.tbmImageEditor.OptionSets.Add(CType(optionSet3, Object))
            Me.tbmImageEditor.OptionSets.Add(CType(optionSet4, Object))
            Me.tbmImageEditor.OptionSets.Add(CType(optionSet5, Object))
            Me.tbmImageEditor.ShowFontNamesInFont = False
            Me.tbmImageEditor.ShowFullMenusDelay = 500
            Me.tbmImageEditor.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2003
            ultraToolbar1.DockedColumn = 0
            ultraToolbar1.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
            ultraToolbar1.DockedRow = 0
            ultraToolbar1.FloatingSize = New System.Drawing.Size(410, 24)
            ultraToolbar1.Text = "Drawing Tools"
            stateButtonTool5.Checked = True
            stateButtonTool12.InstanceProps.IsFirstInGroup = True
            ultraToolbar1.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {stateButtonTool1, stateButtonTool2, stateButtonTool3, stateButtonTool4, stateButtonTool5, stateButtonTool6, stateButtonTool7, popupMenuTool1, popupMenuTool2, stateButtonTool9, stateButtonTool10, stateButtonTool11, stateButtonTool12})
            ultraToolbar2.DockedColumn = 0
            ultraToolbar2.DockedRow = 2
            ultraToolbar2.Text = "TextTools"
            comboBoxTool1.InstanceProps.Width = 112
            stateButtonTool13.InstanceProps.IsFirstInGroup = True
            ultraToolbar2.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {fontListTool1, comboBoxTool1, stateButtonTool13, stateButtonTool14, stateButtonTool15})
            ultraToolbar2.Visible = False
            ultraToolbar3.DockedColumn = 0
            ultraToolbar3.DockedRow = 0
            ultraToolbar3.IsMainMenuBar = True
            ultraToolbar3.Text = "Main Menu"
            ultraToolbar3.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {popupMenuTool11, popupMenuTool12, popupMenuTool13, popupMenuTool14, popupMenuTool15})
            Me.tbmImageEditor.Toolbars.AddRange(New Infragistics.Win.UltraWinToolbars.UltraToolbar() {ultraToolbar1, ultraToolbar2, ultraToolbar3})
            stateButtonTool8.Checked = True
            stateButtonTool8.OptionSetKey = "DrawingTool"
            appearance1.Image = CType(resources.GetObject("appearance1.Image"), System.Drawing.Bitmap)
            stateButtonTool8.SharedProps.AppearancesSmall.Appearance = appearance1
            stateButtonTool8.SharedProps.Caption = "Pencil"
            stateButtonTool8.SharedProps.Category = "Tools"
            stateButtonTool16.OptionSetKey = "DrawingTool"
            appearance2.Image = CType(resources.GetObject("appearance2.Image"), System.Drawing.Bitmap)
            stateButtonTool16.SharedProps.AppearancesSmall.Appearance = appearance2
            stateButtonTool16.SharedProps.Caption = "Line"
            stateButtonTool16.SharedProps.Category = "Tools"
            stateButtonTool17.OptionSetKey = "DrawingTool"
            appearance3.Image = CType(resources.GetObject("appearance3.Image"), System.Drawing.Bitmap)
            stateButtonTool17.SharedProps.AppearancesSmall.Appearance = appearance3
            stateButtonTool17.SharedProps.Caption = "Arc"
            stateButtonTool17.SharedProps.Category = "Tools"
            stateButtonTool18.OptionSetKey = "DrawingTool"
            appearance4.Image = CType(resources.GetObject("appearance4.Image"), System.Drawing.Bitmap)
            stateButtonTool18.SharedProps.AppearancesSmall.Appearance = appearance4
            stateButtonTool18.SharedProps.Caption = "Brush"
            stateButtonTool18.SharedProps.Category = "Tools"
            stateButtonTool19.OptionSetKey = "DrawingTool"
            appearance5.Image = CType(resources.GetObject("appearance5.Image"), System.Drawing.Bitmap)
            stateButtonTool19.SharedProps.AppearancesSmall.Appearance = appearance5
            stateButtonTool19.SharedProps.Caption = "Rectangle"
            stateButtonTool19.SharedProps.Category = "Tools"
            stateButtonTool20.OptionSetKey = "DrawingTool"
            appearance6.Image = CType(resources.GetObject("appearance6.Image"), System.Drawing.Bitmap)
            stateButtonTool20.SharedProps.AppearancesSmall.Appearance = appearance6
            stateButtonTool20.SharedProps.Caption = "Outlined Rectangle"
            stateButtonTool20.SharedProps.Category = "Tools"
            stateButtonTool21.OptionSetKey = "DrawingTool"
            appearance7.Image = CType(resources.GetObject("appearance7.Image"), System.Drawing.Bitmap)
            stateButtonTool21.SharedProps.AppearancesSmall.Appearance = appearance7
            stateButtonTool21.SharedProps.Caption = "Ellipse"
            stateButtonTool21.SharedProps.Category = "Tools"
            stateButtonTool22.OptionSetKey = "DrawingTool"
            appearance8.Image = CType(resources.GetObject("appearance8.Image"), System.Drawing.Bitmap)
            stateButtonTool22.SharedProps.AppearancesSmall.Appearance = appearance8
            stateButtonTool22.SharedProps.Caption = "Outlined Ellipse"
            stateButtonTool22.SharedProps.Category = "Tools"
            stateButtonTool23.OptionSetKey = "DrawingTool"
            appearance9.Image = CType(resources.GetObject("appearance9.Image"), System.Drawing.Bitmap)
            stateButtonTool23.SharedProps.AppearancesSmall.Appearance = appearance9
            stateButtonTool23.SharedProps.Caption = "Eraser"
            stateButtonTool23.SharedProps.Category = "Tools"
            stateButtonTool24.OptionSetKey = "DrawingTool"
            appearance10.Image = CType(resources.GetObject("appearance10.Image"), System.Drawing.Bitmap)
            stateButtonTool24.SharedProps.AppearancesSmall.Appearance = appearance10
            stateButtonTool24.SharedProps.Caption = "Airbrush"
            stateButtonTool24.SharedProps.Category = "Tools"
            stateButtonTool25.OptionSetKey = "DrawingTool"
            appearance11.Image = CType(resources.GetObject("appearance11.Image"), System.Drawing.Bitmap)
            stateButtonTool25.SharedProps.AppearancesSmall.Appearance = appearance11
            stateButtonTool25.SharedProps.Caption = "Text"
            stateButtonTool25.SharedProps.Category = "Tools"
            stateButtonTool26.OptionSetKey = "DrawingTool"
            appearance12.Image = CType(resources.GetObject("appearance12.Image"), System.Drawing.Bitmap)
            stateButtonTool26.SharedProps.AppearancesSmall.Appearance = appearance12
            stateButtonTool26.SharedProps.Caption = "Filled Ellipse"
            stateButtonTool26.SharedProps.Category = "Tools"
            stateButtonTool27.OptionSetKey = "DrawingTool"
            appearance13.Image = CType(resources.GetObject("appearance13.Image"), System.Drawing.Bitmap)
            stateButtonTool27.SharedProps.AppearancesSmall.Appearance = appearance13
            stateButtonTool27.SharedProps.Caption = "Filled Rectangle"
            stateButtonTool27.SharedProps.Category = "Tools"
            stateButtonTool28.OptionSetKey = "DrawingTool"
            appearance14.Image = CType(resources.GetObject("appearance14.Image"), System.Drawing.Bitmap)
            stateButtonTool28.SharedProps.AppearancesSmall.Appearance = appearance14
            stateButtonTool28.SharedProps.Caption = "Rounded Rectangle"
            stateButtonTool28.SharedProps.Category = "Tools"
            stateButtonTool28.SharedProps.ShowInCustomizer = False
            stateButtonTool29.OptionSetKey = "DrawingTool"
            appearance15.Image = CType(resources.GetObject("appearance15.Image"), System.Drawing.Bitmap)
            stateButtonTool29.SharedProps.AppearancesSmall.Appearance = appearance15
            stateButtonTool29.SharedProps.Caption = "Outlined Rounded Rectangle"
            stateButtonTool29.SharedProps.Category = "Tools"
            stateButtonTool29.SharedProps.ShowInCustomizer = False
            stateButtonTool30.OptionSetKey = "DrawingTool"
            appearance16.Image = CType(resources.GetObject("appearance16.Image"), System.Drawing.Bitmap)
            stateButtonTool30.SharedProps.AppearancesSmall.Appearance = appearance16
            stateButtonTool30.SharedProps.Caption = "Filled Rounded Rectangle"
            stateButtonTool30.SharedProps.Category = "Tools"
            stateButtonTool30.SharedProps.ShowInCustomizer = False
            stateButtonTool31.OptionSetKey = "DrawingTool"
            appearance17.Image = CType(resources.GetObject("appearance17.Image"), System.Drawing.Bitmap)
            stateButtonTool31.SharedProps.AppearancesSmall.Appearance = appearance17
            stateButtonTool31.SharedProps.Caption = "Rectangle Selection"
            stateButtonTool31.SharedProps.Category = "Tools"
            stateButtonTool32.OptionSetKey = "DrawingTool"
            appearance18.Image = CType(resources.GetObject("appearance18.Image"), System.Drawing.Bitmap)
            stateButtonTool32.SharedProps.AppearancesSmall.Appearance = appearance18
            stateButtonTool32.SharedProps.Caption = "Irregular Selection"
            stateButtonTool32.SharedProps.Category = "Tools"
            stateButtonTool32.SharedProps.ShowInCustomizer = False
            stateButtonTool33.OptionSetKey = "DrawingTool"
            appearance19.Image = CType(resources.GetObject("appearance19.Image"), System.Drawing.Bitmap)
            stateButtonTool33.SharedProps.AppearancesSmall.Appearance = appearance19
            stateButtonTool33.SharedProps.Caption = "Pick Color"
            stateButtonTool33.SharedProps.Category = "Tools"
            stateButtonTool34.OptionSetKey = "DrawingTool"
            appearance20.Image = CType(resources.GetObject("appearance20.Image"), System.Drawing.Bitmap)
            stateButtonTool34.SharedProps.AppearancesSmall.Appearance = appearance20
            stateButtonTool34.SharedProps.Caption = "Fill Area"
            stateButtonTool34.SharedProps.Category = "Tools"
            stateButtonTool35.OptionSetKey = "DrawingTool"
            appearance21.Image = CType(resources.GetObject("appearance21.Image"), System.Drawing.Bitmap)
            stateButtonTool35.SharedProps.AppearancesSmall.Appearance = appearance21
            stateButtonTool35.SharedProps.Caption = "Choose Hot Spot"
            stateButtonTool35.SharedProps.Category = "Tools"
            stateButtonTool35.SharedProps.ShowInCustomizer = False
            appearance22.Image = CType(resources.GetObject("appearance22.Image"), System.Drawing.Bitmap)
            buttonTool1.SharedProps.AppearancesSmall.Appearance = appearance22
            buttonTool1.SharedProps.Caption = "Cut"
            buttonTool1.SharedProps.Category = "Actions"
            buttonTool1.SharedProps.Shortcut = System.Windows.Forms.Shortcut.CtrlX
            appearance23.Image = CType(resources.GetObject("appearance23.Image"), System.Drawing.Bitmap)
            buttonTool2.SharedProps.AppearancesSmall.Appearance = appearance23
            buttonTool2.SharedProps.Caption = "Copy"
            buttonTool2.SharedProps.Category = "Actions"
            buttonTool2.SharedProps.Shortcut = System.Windows.Forms.Shortcut.CtrlC
            appearance24.Image = CType(resources.GetObject("appearance24.Image"), System.Drawing.Bitmap)
            buttonTool3.SharedProps.AppearancesSmall.Appearance = appearance24
            buttonTool3.SharedProps.Caption = "Paste"
            buttonTool3.SharedProps.Category = "Actions"
            buttonTool3.SharedProps.Shortcut = System.Windows.Forms.Shortcut.CtrlV
            appearance25.Image = CType(resources.GetObject("appearance25.Image"), System.Drawing.Bitmap)
            buttonTool4.SharedProps.AppearancesSmall.Appearance = appearance25
            buttonTool4.SharedProps.Caption = "Flip Vertical"
            buttonTool4.SharedProps.Category = "Actions"
            buttonTool4.SharedProps.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.DefaultForToolType
            appearance26.Image = CType(resources.GetObject("appearance26.Image"), System.Drawing.Bitmap)
            buttonTool5.SharedProps.AppearancesSmall.Appearance = appearance26
            buttonTool5.SharedProps.Caption = "Flip Horizontal"
            buttonTool5.SharedProps.Category = "Actions"
            appearance27.Image = CType(resources.GetObject("appearance27.Image"), System.Drawing.Bitmap)
            buttonTool6.SharedProps.AppearancesSmall.Appearance = appearance27
            buttonTool6.SharedProps.Caption = "Rotate Right"
            buttonTool6.SharedProps.Category = "Actions"
            buttonTool6.SharedProps.ToolTipText = "Rotate Right 90"
            appearance28.Image = CType(resources.GetObject("appearance28.Image"), System.Drawing.Bitmap)
            buttonTool7.SharedProps.AppearancesSmall.Appearance = appearance28
            buttonTool7.SharedProps.Caption = "Rotate Left"
            buttonTool7.SharedProps.Category = "Actions"
            buttonTool7.SharedProps.ToolTipText = "Rotate Left 90"
            stateButtonTool36.Checked = True
            appearance29.Image = CType(resources.GetObject("appearance29.Image"), System.Drawing.Bitmap)
            stateButtonTool36.SharedProps.AppearancesSmall.Appearance = appearance29
            stateButtonTool36.SharedProps.Caption = "Show Grid"
            stateButtonTool36.SharedProps.Category = "Actions"
            stateButtonTool36.SharedProps.Shortcut = System.Windows.Forms.Shortcut.CtrlG
            appearance30.Image = CType(resources.GetObject("appearance30.Image"), System.Drawing.Bitmap)
            buttonTool8.SharedProps.AppearancesSmall.Appearance = appearance30
            buttonTool8.SharedProps.Caption = "Undo"
            buttonTool8.SharedProps.Category = "Actions"
            buttonTool8.SharedProps.Enabled = False
            buttonTool8.SharedProps.Shortcut = System.Windows.Forms.Shortcut.CtrlZ
            appearance31.Image = CType(resources.GetObject("appearance31.Image"), System.Drawing.Bitmap)
            buttonTool9.SharedProps.AppearancesSmall.Appearance = appearance31
            buttonTool9.SharedProps.Caption = "Redo"
            buttonTool9.SharedProps.Category = "Actions"
            buttonTool9.SharedProps.Enabled = False
            buttonTool9.SharedProps.Shortcut = System.Windows.Forms.Shortcut.CtrlY
            stateButtonTool37.OptionSetKey = "GradientStyles"
            appearance32.Image = CType(resources.GetObject("appearance32.Image"), System.Drawing.Bitmap)
            stateButtonTool37.SharedProps.AppearancesSmall.Appearance = appearance32
            stateButtonTool37.SharedProps.Caption = "Horizontal"
            stateButtonTool37.SharedProps.Category = "Gradient Styles"
            stateButtonTool38.OptionSetKey = "GradientStyles"
            appearance33.Image = CType(resources.GetObject("appearance33.Image"), System.Drawing.Bitmap)
            stateButtonTool38.SharedProps.AppearancesSmall.Appearance = appearance33
            stateButtonTool38.SharedProps.Caption = "Vertical"
            stateButtonTool38.SharedProps.Category = "Gradient Styles"
            stateButtonTool39.OptionSetKey = "GradientStyles"
            appearance34.Image = CType(resources.GetObject("appearance34.Image"), System.Drawing.Bitmap)
            stateButtonTool39.SharedProps.AppearancesSmall.Appearance = appearance34
            stateButtonTool39.SharedProps.Caption = "HorizontalBump"
            stateButtonTool39.SharedProps.Category = "Gradient Styles"
            stateButtonTool40.OptionSetKey = "GradientStyles"
            appearance35.Image = CType(resources.GetObject("appearance35.Image"), System.Drawing.Bitmap)
            stateButtonTool40.SharedProps.AppearancesSmall.Appearance = appearance35
            stateButtonTool40.SharedProps.Caption = "VerticalBump"
            stateButtonTool40.SharedProps.Category = "Gradient Styles"
            stateButtonTool41.OptionSetKey = "GradientStyles"
            appearance36.Image = CType(resources.GetObject("appearance36.Image"), System.Drawing.Bitmap)
            stateButtonTool41.SharedProps.AppearancesSmall.Appearance = appearance36
            stateButtonTool41.SharedProps.Caption = "ForwardDiagonal"
            stateButtonTool41.SharedProps.Category = "Gradient Styles"
            stateButtonTool42.OptionSetKey = "GradientStyles"
            appearance37.Image = CType(resources.GetObject("appearance37.Image"), System.Drawing.Bitmap)
            stateButtonTool42.SharedProps.AppearancesSmall.Appearance = appearance37
            stateButtonTool42.SharedProps.Caption = "BackwardDiagonal"
            stateButtonTool42.SharedProps.Category = "Gradient Styles"
            stateButtonTool43.OptionSetKey = "GradientStyles"
            appearance38.Image = CType(resources.GetObject("appearance38.Image"), System.Drawing.Bitmap)
            stateButtonTool43.SharedProps.AppearancesSmall.Appearance = appearance38
            stateButtonTool43.SharedProps.Caption = "Circular"
            stateButtonTool43.SharedProps.Category = "Gradient Styles"
            stateButtonTool44.OptionSetKey = "GradientStyles"
            appearance39.Image = CType(resources.GetObject("appearance39.Image"), System.Drawing.Bitmap)
            stateButtonTool44.SharedProps.AppearancesSmall.Appearance = appearance39
            stateButtonTool44.SharedProps.Caption = "Elliptical"
            stateButtonTool44.SharedProps.Category = "Gradient Styles"
            stateButtonTool45.OptionSetKey = "GradientStyles"
            appearance40.Image = CType(resources.GetObject("appearance40.Image"), System.Drawing.Bitmap)
            stateButtonTool45.SharedProps.AppearancesSmall.Appearance = appearance40
            stateButtonTool45.SharedProps.Caption = "Rectangular"
            stateButtonTool45.SharedProps.Category = "Gradient Styles"
            stateButtonTool46.OptionSetKey = "BrushSizes"
            appearance41.Image = CType(resources.GetObject("appearance41.Image"), System.Drawing.Bitmap)
            stateButtonTool46.SharedProps.AppearancesSmall.Appearance = appearance41
            stateButtonTool46.SharedProps.Caption = "Small Square"
            stateButtonTool46.SharedProps.Category = "Brush Sizes"
            stateButtonTool46.Tag = 1
            stateButtonTool47.OptionSetKey = "BrushSizes"
            appearance42.Image = CType(resources.GetObject("appearance42.Image"), System.Drawing.Bitmap)
            stateButtonTool47.SharedProps.AppearancesSmall.Appearance = appearance42
            stateButtonTool47.SharedProps.Caption = "Medium Square"
            stateButtonTool47.SharedProps.Category = "Brush Sizes"
            stateButtonTool47.Tag = 3
            stateButtonTool47.Checked = True
            stateButtonTool48.OptionSetKey = "BrushSizes"
            appearance43.Image = CType(resources.GetObject("appearance43.Image"), System.Drawing.Bitmap)
            stateButtonTool48.SharedProps.AppearancesSmall.Appearance = appearance43
            stateButtonTool48.SharedProps.Caption = "Large Square"
            stateButtonTool48.SharedProps.Category = "Brush Sizes"
            stateButtonTool48.Tag = 5
            stateButtonTool49.OptionSetKey = "BrushSizes"
            appearance44.Image = CType(resources.GetObject("appearance44.Image"), System.Drawing.Bitmap)
            stateButtonTool49.SharedProps.AppearancesSmall.Appearance = appearance44
            stateButtonTool49.SharedProps.Caption = "Extra Large Square"
            stateButtonTool49.SharedProps.Category = "Brush Sizes"
            stateButtonTool49.Tag = 7
            appearance45.Image = CType(resources.GetObject("appearance45.Image"), System.Drawing.Bitmap)
            stateButtonTool50.SharedProps.AppearancesSmall.Appearance = appearance45
            stateButtonTool50.SharedProps.Caption = "Bold"
            stateButtonTool50.SharedProps.Category = "Text Tools"
            appearance46.Image = CType(resources.GetObject("appearance46.Image"), System.Drawing.Bitmap)
            stateButtonTool51.SharedProps.AppearancesSmall.Appearance = appearance46
            stateButtonTool51.SharedProps.Caption = "Italic"
            stateButtonTool51.SharedProps.Category = "Text Tools"
            appearance47.Image = CType(resources.GetObject("appearance47.Image"), System.Drawing.Bitmap)
            stateButtonTool52.SharedProps.AppearancesSmall.Appearance = appearance47
            stateButtonTool52.SharedProps.Caption = "Underlined"
            stateButtonTool52.SharedProps.Category = "Text Tools"
            fontListTool2.SharedProps.Caption = "Font:"
            fontListTool2.SharedProps.Category = "Text Tools"
            fontListTool2.SharedProps.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways
            popupMenuTool3.AllowTearaway = True
            popupMenuTool3.DropDownArrowStyle = Infragistics.Win.UltraWinToolbars.DropDownArrowStyle.SegmentedStateButton
            popupMenuTool3.SharedProps.Caption = "GradientStyle"
            popupMenuTool3.SharedProps.Category = "Gradient Styles"
            popupMenuTool3.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {stateButtonTool53, stateButtonTool54, stateButtonTool55, stateButtonTool56, stateButtonTool57, stateButtonTool58, stateButtonTool59, stateButtonTool60, stateButtonTool61})
            popupMenuTool4.AllowTearaway = True
            popupMenuTool4.SharedProps.Caption = "Brush Size"
            popupMenuTool4.SharedProps.Category = "Brush Sizes"
            popupMenuTool4.SharedProps.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageOnlyOnToolbars
            stateButtonTool63.Checked = True
            popupMenuTool4.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {stateButtonTool62, stateButtonTool63, stateButtonTool64, stateButtonTool65, stateButtonTool66, stateButtonTool67, stateButtonTool68, stateButtonTool69})
            appearance48.Image = CType(resources.GetObject("appearance48.Image"), System.Drawing.Bitmap)
            buttonTool10.SharedProps.AppearancesSmall.Appearance = appearance48
            buttonTool10.SharedProps.Caption = "Move Up"
            buttonTool10.SharedProps.Category = "Move Image"
            appearance49.Image = CType(resources.GetObject("appearance49.Image"), System.Drawing.Bitmap)
            buttonTool11.SharedProps.AppearancesSmall.Appearance = appearance49
            buttonTool11.SharedProps.Caption = "Move Down"
            buttonTool11.SharedProps.Category = "Move Image"
            appearance50.Image = CType(resources.GetObject("appearance50.Image"), System.Drawing.Bitmap)
            buttonTool12.SharedProps.AppearancesSmall.Appearance = appearance50
            buttonTool12.SharedProps.Caption = "Move Left"
            buttonTool12.SharedProps.Category = "Move Image"
            appearance51.Image = CType(resources.GetObject("appearance51.Image"), System.Drawing.Bitmap)
            buttonTool13.SharedProps.AppearancesSmall.Appearance = appearance51
            buttonTool13.SharedProps.Caption = "Move Right"
            buttonTool13.SharedProps.Category = "Move Image"
            popupMenuTool5.AllowTearaway = True
            popupMenuTool5.DropDownArrowStyle = Infragistics.Win.UltraWinToolbars.DropDownArrowStyle.Segmented
            popupMenuTool5.SharedProps.Caption = "Move Image"
            popupMenuTool5.SharedProps.Category = "Menus"
            popupMenuTool5.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {buttonTool14, buttonTool15, buttonTool16, buttonTool17})
            appearance52.Image = CType(resources.GetObject("appearance52.Image"), System.Drawing.Bitmap)
            buttonTool18.SharedProps.AppearancesSmall.Appearance = appearance52
            buttonTool18.SharedProps.Caption = "Zoom In"
            buttonTool18.SharedProps.Category = "Actions"
            buttonTool18.SharedProps.Enabled = False
            appearance53.Image = CType(resources.GetObject("appearance53.Image"), System.Drawing.Bitmap)
            buttonTool19.SharedProps.AppearancesSmall.Appearance = appearance53
            buttonTool19.SharedProps.Caption = "Zoom Out"
            buttonTool19.SharedProps.Category = "Actions"
            buttonTool19.SharedProps.Enabled = False
            appearance54.Image = CType(resources.GetObject("appearance54.Image"), System.Drawing.Bitmap)
            stateButtonTool71.SharedProps.AppearancesSmall.Appearance = appearance54
            stateButtonTool71.SharedProps.Caption = "Zoom Fit"
            stateButtonTool71.SharedProps.Category = "Actions"
            stateButtonTool71.SharedProps.Shortcut = System.Windows.Forms.Shortcut.Ctrl0
            appearance55.Image = CType(resources.GetObject("appearance55.Image"), System.Drawing.Bitmap)
            buttonTool20.SharedProps.AppearancesSmall.Appearance = appearance55
            buttonTool20.SharedProps.Caption = "Invert Colors"
            buttonTool20.SharedProps.Category = "Actions"
            popupColorPickerTool1.AllowTearaway = True
            popupColorPickerTool1.DropDownArrowStyle = Infragistics.Win.UltraWinToolbars.DropDownArrowStyle.Standard
            appearance56.Image = CType(resources.GetObject("appearance56.Image"), System.Drawing.Bitmap)
            popupColorPickerTool1.SharedProps.AppearancesSmall.Appearance = appearance56
            popupColorPickerTool1.SharedProps.Caption = "ForeColor"
            popupColorPickerTool1.SharedProps.Category = "Format"
            popupColorPickerTool1.ShowAutomaticColor = False
            popupColorPickerTool1.ShowTransparentColor = True
            popupColorPickerTool2.AllowTearaway = True
            popupColorPickerTool2.DropDownArrowStyle = Infragistics.Win.UltraWinToolbars.DropDownArrowStyle.Standard
            appearance57.Image = CType(resources.GetObject("appearance57.Image"), System.Drawing.Bitmap)
            popupColorPickerTool2.SharedProps.AppearancesSmall.Appearance = appearance57
            popupColorPickerTool2.SharedProps.Caption = "BackColor"
            popupColorPickerTool2.SharedProps.Category = "Format"
            popupColorPickerTool2.ShowAutomaticColor = False
            popupColorPickerTool2.ShowTransparentColor = True
            appearance58.Image = CType(resources.GetObject("appearance58.Image"), System.Drawing.Bitmap)
            buttonTool21.SharedProps.AppearancesSmall.Appearance = appearance58
            buttonTool21.SharedProps.Caption = "Capture Image"
            buttonTool21.SharedProps.Category = "Actions"
            stateButtonTool72.OptionSetKey = "BrushSizes"
            appearance59.Image = CType(resources.GetObject("appearance59.Image"), System.Drawing.Bitmap)
            stateButtonTool72.SharedProps.AppearancesSmall.Appearance = appearance59
            stateButtonTool72.SharedProps.Caption = "Small Circle"
            stateButtonTool72.SharedProps.Category = "Brush Sizes"
            stateButtonTool73.OptionSetKey = "BrushSizes"
            appearance60.Image = CType(resources.GetObject("appearance60.Image"), System.Drawing.Bitmap)
            stateButtonTool73.SharedProps.AppearancesSmall.Appearance = appearance60
            stateButtonTool73.SharedProps.Caption = "Medium Circle"
            stateButtonTool73.SharedProps.Category = "Brush Sizes"
            stateButtonTool74.OptionSetKey = "BrushSizes"
            appearance61.Image = CType(resources.GetObject("appearance61.Image"), System.Drawing.Bitmap)
            stateButtonTool74.SharedProps.AppearancesSmall.Appearance = appearance61
            stateButtonTool74.SharedProps.Caption = "Large Circle"
            stateButtonTool74.SharedProps.Category = "Brush Sizes"
            stateButtonTool75.OptionSetKey = "BrushSizes"
            appearance62.Image = CType(resources.GetObject("appearance62.Image"), System.Drawing.Bitmap)
            stateButtonTool75.SharedProps.AppearancesSmall.Appearance = appearance62
            stateButtonTool75.SharedProps.Caption = "Extra Large Circle"
            stateButtonTool75.SharedProps.Category = "Brush Sizes"
            comboBoxTool2.DropDownStyle = DropDownStyle.DropDown
            comboBoxTool2.SharedProps.Caption = "Font Size:"
            comboBoxTool2.SharedProps.Category = "Text Tools"
            comboBoxTool2.SharedProps.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways
            valueList1.DropDownListMinWidth = 0
            valueListItem1.DataValue = 6.0!
            valueListItem2.DataValue = 8.0!
            valueListItem3.DataValue = 9.0!
            valueListItem4.DataValue = 10.0!
            valueListItem5.DataValue = 10.5!
            valueListItem6.DataValue = 11.0!
            valueListItem7.DataValue = 12.0!
            valueListItem8.DataValue = 14.0!
            valueListItem9.DataValue = 16.0!
            valueList1.ValueListItems.Add(valueListItem1)
            valueList1.ValueListItems.Add(valueListItem2)
            valueList1.ValueListItems.Add(valueListItem3)
            valueList1.ValueListItems.Add(valueListItem4)
            valueList1.ValueListItems.Add(valueListItem5)
            valueList1.ValueListItems.Add(valueListItem6)
            valueList1.ValueListItems.Add(valueListItem7)
            valueList1.ValueListItems.Add(valueListItem8)
            valueList1.ValueListItems.Add(valueListItem9)
            comboBoxTool2.ValueList = valueList1
            comboBoxTool2.VerticalDisplayStyle = Infragistics.Win.UltraWinToolbars.VerticalDisplayStyle.Hide
            stateButtonTool76.OptionSetKey = "DrawingTool"
            appearance63.Image = CType(resources.GetObject("appearance63.Image"), System.Drawing.Bitmap)
            stateButtonTool76.SharedProps.AppearancesSmall.Appearance = appearance63
            stateButtonTool76.SharedProps.Caption = "Erase Color"
            stateButtonTool76.SharedProps.Category = "Tools"
            stateButtonTool77.Checked = True
            stateButtonTool77.OptionSetKey = "EraserSize"
            appearance64.Image = CType(resources.GetObject("appearance64.Image"), System.Drawing.Bitmap)
            stateButtonTool77.SharedProps.AppearancesSmall.Appearance = appearance64
            stateButtonTool77.SharedProps.Caption = "Small Eraser"
            stateButtonTool77.SharedProps.Category = "Eraser Brush Size"
            stateButtonTool78.OptionSetKey = "EraserSize"
            appearance65.Image = CType(resources.GetObject("appearance65.Image"), System.Drawing.Bitmap)
            stateButtonTool78.SharedProps.AppearancesSmall.Appearance = appearance65
            stateButtonTool78.SharedProps.Caption = "Medium Eraser"
            stateButtonTool78.SharedProps.Category = "Eraser Brush Size"
            stateButtonTool79.OptionSetKey = "EraserSize"
            appearance66.Image = CType(resources.GetObject("appearance66.Image"), System.Drawing.Bitmap)
            stateButtonTool79.SharedProps.AppearancesSmall.Appearance = appearance66
            stateButtonTool79.SharedProps.Caption = "Large Eraser"
            stateButtonTool79.SharedProps.Category = "Eraser Brush Size"
            stateButtonTool80.OptionSetKey = "EraserSize"
            appearance67.Image = CType(resources.GetObject("appearance67.Image"), System.Drawing.Bitmap)
            stateButtonTool80.SharedProps.AppearancesSmall.Appearance = appearance67
            stateButtonTool80.SharedProps.Caption = "Extra Large Eraser"
            stateButtonTool80.SharedProps.Category = "Eraser Brush Size"
            popupMenuTool16.SharedProps.Caption = "Eraser Size"
            popupMenuTool16.SharedProps.Category = "Eraser Brush Size"
            popupMenuTool16.SharedProps.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageOnlyOnToolbars
            stateButtonTool81.Checked = True
            popupMenuTool16.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {stateButtonTool81, stateButtonTool82, stateButtonTool83, stateButtonTool84})
            popupMenuTool17.SharedProps.Caption = "&Edit"
            popupMenuTool17.SharedProps.Category = "Menus"
            buttonTool24.InstanceProps.IsFirstInGroup = True
            popupMenuTool17.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {buttonTool22, buttonTool23, buttonTool24, buttonTool25, buttonTool26})
            popupMenuTool18.SharedProps.Caption = "&View"
            popupMenuTool18.SharedProps.Category = "Menus"
            stateButtonTool85.Checked = True
            buttonTool27.InstanceProps.IsFirstInGroup = True
            stateButtonTool87.Checked = True
            stateButtonTool87.InstanceProps.IsFirstInGroup = True
            stateButtonTool87.MenuDisplayStyle = Infragistics.Win.UltraWinToolbars.StateButtonMenuDisplayStyle.DisplayCheckmark
            popupMenuTool18.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {stateButtonTool85, buttonTool27, buttonTool28, stateButtonTool86, stateButtonTool87})
            popupMenuTool19.SharedProps.Caption = "&Tools"
            popupMenuTool19.SharedProps.Category = "Menus"
            popupMenuTool19.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {stateButtonTool88, stateButtonTool89, popupMenuTool20, stateButtonTool90, stateButtonTool91, popupMenuTool21, popupMenuTool22, stateButtonTool92, stateButtonTool93, stateButtonTool94, stateButtonTool95, stateButtonTool96, stateButtonTool97, stateButtonTool98, stateButtonTool99, stateButtonTool100, stateButtonTool101})
            stateButtonTool102.Checked = True
            stateButtonTool102.MenuDisplayStyle = Infragistics.Win.UltraWinToolbars.StateButtonMenuDisplayStyle.DisplayCheckmark
            stateButtonTool102.SharedProps.Caption = "StatusBar"
            stateButtonTool102.SharedProps.Category = "View"
            popupMenuTool23.SharedProps.Caption = "&Image"
            popupMenuTool23.SharedProps.Category = "Menus"
            popupMenuTool23.AllowTearaway = True
            popupColorPickerTool3.InstanceProps.IsFirstInGroup = True
            buttonTool34.InstanceProps.IsFirstInGroup = True
            popupMenuTool23.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {buttonTool29, buttonTool30, buttonTool31, buttonTool32, popupMenuTool24, popupColorPickerTool3, popupColorPickerTool4, popupMenuTool25, buttonTool33, buttonTool34, buttonTool35, buttonTool36})
            popupMenuTool26.SharedProps.Caption = "&Palette"
            popupMenuTool26.SharedProps.Category = "Menus"
            stateButtonTool103.Checked = True
            stateButtonTool103.MenuDisplayStyle = Infragistics.Win.UltraWinToolbars.StateButtonMenuDisplayStyle.DisplayCheckmark
            stateButtonTool104.MenuDisplayStyle = Infragistics.Win.UltraWinToolbars.StateButtonMenuDisplayStyle.DisplayCheckmark
            stateButtonTool105.MenuDisplayStyle = Infragistics.Win.UltraWinToolbars.StateButtonMenuDisplayStyle.DisplayCheckmark
            stateButtonTool106.MenuDisplayStyle = Infragistics.Win.UltraWinToolbars.StateButtonMenuDisplayStyle.DisplayCheckmark
            stateButtonTool107.MenuDisplayStyle = Infragistics.Win.UltraWinToolbars.StateButtonMenuDisplayStyle.DisplayCheckmark
            popupMenuTool26.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {stateButtonTool103, stateButtonTool104, stateButtonTool105, stateButtonTool106, stateButtonTool107})
            stateButtonTool108.Checked = True
            stateButtonTool108.MenuDisplayStyle = Infragistics.Win.UltraWinToolbars.StateButtonMenuDisplayStyle.DisplayCheckmark
            stateButtonTool108.OptionSetKey = "Palette"
            stateButtonTool108.SharedProps.Caption = "&Standard"
            stateButtonTool108.SharedProps.Category = "Palette"
            stateButtonTool109.MenuDisplayStyle = Infragistics.Win.UltraWinToolbars.StateButtonMenuDisplayStyle.DisplayCheckmark
            stateButtonTool109.OptionSetKey = "Palette"
            stateButtonTool109.SharedProps.Caption = "&Gray Scale"
            stateButtonTool109.SharedProps.Category = "Palette"
            stateButtonTool110.MenuDisplayStyle = Infragistics.Win.UltraWinToolbars.StateButtonMenuDisplayStyle.DisplayCheckmark
            stateButtonTool110.OptionSetKey = "Palette"
            stateButtonTool110.SharedProps.Caption = "&Web Safe Colors"
            stateButtonTool110.SharedProps.Category = "Palette"
            stateButtonTool111.MenuDisplayStyle = Infragistics.Win.UltraWinToolbars.StateButtonMenuDisplayStyle.DisplayCheckmark
            stateButtonTool111.OptionSetKey = "Palette"
            stateButtonTool111.SharedProps.Caption = "HSL Colors"
            stateButtonTool111.SharedProps.Category = "Palette"
            stateButtonTool112.MenuDisplayStyle = Infragistics.Win.UltraWinToolbars.StateButtonMenuDisplayStyle.DisplayCheckmark
            stateButtonTool112.OptionSetKey = "Palette"
            stateButtonTool112.SharedProps.Caption = "16 Colors"
            stateButtonTool112.SharedProps.Category = "Palette"
            popupMenuTool27.SharedProps.Caption = "&Eraser"
            popupMenuTool27.SharedProps.Category = "Menus"
            popupMenuTool27.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {stateButtonTool113, stateButtonTool114, popupMenuTool28})
            buttonTool37.SharedProps.Caption = "&Clear Image"
            buttonTool37.SharedProps.Category = "Actions"
            buttonTool37.SharedProps.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways
            popupMenuTool29.SharedProps.Caption = "&File"
            popupMenuTool29.SharedProps.Category = "Menus"
            buttonTool40.InstanceProps.IsFirstInGroup = True
            buttonTool41.InstanceProps.IsFirstInGroup = True
            popupMenuTool29.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {buttonTool38, buttonTool39, buttonTool40, buttonTool41})
            popupMenuTool30.DropDownArrowStyle = Infragistics.Win.UltraWinToolbars.DropDownArrowStyle.SegmentedStateButton
            popupMenuTool30.SharedProps.Caption = RectangleMenuToolKey
            popupMenuTool30.SharedProps.Category = "Tools"
            popupMenuTool30.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {stateButtonTool115, stateButtonTool116, stateButtonTool117})
            popupMenuTool31.DropDownArrowStyle = Infragistics.Win.UltraWinToolbars.DropDownArrowStyle.SegmentedStateButton
            popupMenuTool31.SharedProps.Caption = EllipseMenuToolKey
            popupMenuTool31.SharedProps.Category = "Tools"
            popupMenuTool31.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {stateButtonTool118, stateButtonTool119, stateButtonTool120})
            buttonTool42.SharedProps.Caption = "&New..."
            buttonTool42.SharedProps.Category = "File"
            buttonTool42.SharedProps.Shortcut = System.Windows.Forms.Shortcut.CtrlN
            buttonTool43.SharedProps.Caption = "&Open..."
            buttonTool43.SharedProps.Category = "File"
            buttonTool43.SharedProps.Shortcut = System.Windows.Forms.Shortcut.CtrlO
            buttonTool44.SharedProps.Caption = "E&xit"
            buttonTool44.SharedProps.Category = "File"
            buttonTool45.SharedProps.Caption = "&Save Copy As..."
            buttonTool45.SharedProps.Category = "File"
            buttonTool46.SharedProps.Caption = "&Image Size..."
            buttonTool46.SharedProps.Category = "Actions"
            buttonTool46.SharedProps.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways
            Me.tbmImageEditor.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {stateButtonTool8, stateButtonTool16, stateButtonTool17, stateButtonTool18, stateButtonTool19, stateButtonTool20, stateButtonTool21, stateButtonTool22, stateButtonTool23, stateButtonTool24, stateButtonTool25, stateButtonTool26, stateButtonTool27, stateButtonTool28, stateButtonTool29, stateButtonTool30, stateButtonTool31, stateButtonTool32, stateButtonTool33, stateButtonTool34, stateButtonTool35, buttonTool1, buttonTool2, buttonTool3, buttonTool4, buttonTool5, buttonTool6, buttonTool7, stateButtonTool36, buttonTool8, buttonTool9, stateButtonTool37, stateButtonTool38, stateButtonTool39, stateButtonTool40, stateButtonTool41, stateButtonTool42, stateButtonTool43, stateButtonTool44, stateButtonTool45, stateButtonTool46, stateButtonTool47, stateButtonTool48, stateButtonTool49, stateButtonTool50, stateButtonTool51, stateButtonTool52, fontListTool2, popupMenuTool3, popupMenuTool4, buttonTool10, buttonTool11, buttonTool12, buttonTool13, popupMenuTool5, buttonTool18, buttonTool19, stateButtonTool71, buttonTool20, popupColorPickerTool1, popupColorPickerTool2, buttonTool21, stateButtonTool72, stateButtonTool73, stateButtonTool74, stateButtonTool75, comboBoxTool2, stateButtonTool76, stateButtonTool77, stateButtonTool78, stateButtonTool79, stateButtonTool80, popupMenuTool16, popupMenuTool17, popupMenuTool18, popupMenuTool19, stateButtonTool102, popupMenuTool23, popupMenuTool26, stateButtonTool108, stateButtonTool109, stateButtonTool110, stateButtonTool111, stateButtonTool112, popupMenuTool27, buttonTool37, popupMenuTool29, popupMenuTool30, popupMenuTool31, buttonTool42, buttonTool43, buttonTool44, buttonTool45, buttonTool46})
            AddHandler Me.tbmImageEditor.ToolClick, AddressOf Me.tbmImageEditor_ToolClick
            AddHandler Me.tbmImageEditor.ToolKeyPress, AddressOf Me.tbmImageEditor_ToolKeyPress
            AddHandler Me.tbmImageEditor.ToolValueChanged, AddressOf Me.tbmImageEditor_ToolValueChanged
            '
            'Form1_Fill_Panel
            '
            Me.Form1_Fill_Panel.Controls.AddRange(New System.Windows.Forms.Control() {Me.imgEditor, Me.picPreview, Me.spltVertical, Me.pnlPalette})
            Me.Form1_Fill_Panel.Cursor = System.Windows.Forms.Cursors.Default
            Me.Form1_Fill_Panel.Dock = System.Windows.Forms.DockStyle.Fill
            Me.Form1_Fill_Panel.Location = New System.Drawing.Point(0, 25)
            Me.Form1_Fill_Panel.Name = "Form1_Fill_Panel"
            Me.Form1_Fill_Panel.Size = New System.Drawing.Size(443, 351)
            Me.Form1_Fill_Panel.TabIndex = 0
            '
            'imgEditor
            '
            Me.imgEditor.Dock = System.Windows.Forms.DockStyle.Fill
            Me.imgEditor.Location = New System.Drawing.Point(114, 0)
            Me.imgEditor.MagnificationLevel = 18.16667!
            Me.imgEditor.Name = "imgEditor"
            Me.imgEditor.Size = New System.Drawing.Size(329, 351)
            Me.imgEditor.TabIndex = 0
            AddHandler Me.imgEditor.MagnificationLevelChanged, AddressOf Me.imgEditor_MagnificationLevelChanged
            AddHandler Me.imgEditor.EditModeChanged, AddressOf Me.imgEditor_EditModeChanged
            AddHandler Me.imgEditor.DuringImageEdit, AddressOf Me.imgEditor_DuringImageEdit
            AddHandler Me.imgEditor.ColorSelectColorChanged, AddressOf Me.imgEditor_ColorSelectColorChanged
            AddHandler Me.imgEditor.DrawingFontChanged, AddressOf Me.imgEditor_DrawingFontChanged
            AddHandler Me.imgEditor.MouseVirtualPositionChanged, AddressOf Me.imgEditor_MouseVirtualPositionChanged
            AddHandler Me.imgEditor.AfterImageEdited, AddressOf Me.imgEditor_AfterImageEdited
            '
            'spltVertical
            '
            Me.spltVertical.Location = New System.Drawing.Point(108, 0)
            Me.spltVertical.Name = "spltVertical"
            Me.spltVertical.Size = New System.Drawing.Size(6, 351)
            Me.spltVertical.TabIndex = 27
            Me.spltVertical.TabStop = False
            AddHandler Me.spltVertical.SplitterMoving, AddressOf Me.spltVertical_SplitterMoving
            '
            'pnlPalette
            '
            Me.pnlPalette.Controls.AddRange(New System.Windows.Forms.Control() {Me.colorPalette, Me.pnlColorIndicator})
            Me.pnlPalette.Dock = System.Windows.Forms.DockStyle.Left
            Me.pnlPalette.Name = "pnlPalette"
            Me.pnlPalette.Size = New System.Drawing.Size(108, 351)
            Me.pnlPalette.TabIndex = 26
            '
            'pnlColorIndicator
            '
            Me.pnlColorIndicator.Controls.AddRange(New System.Windows.Forms.Control() {Me.colorIndicator})
            Me.pnlColorIndicator.Dock = System.Windows.Forms.DockStyle.Top
            Me.pnlColorIndicator.Name = "pnlColorIndicator"
            Me.pnlColorIndicator.Size = New System.Drawing.Size(108, 52)
            Me.pnlColorIndicator.TabIndex = 25
            AddHandler Me.pnlColorIndicator.Layout, AddressOf Me.pnlColorIndicator_Layout
            '
            '_CustomizeDialogImageEditor_Toolbars_Dock_Area_Left
            '
            Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
            Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(CType(CType(217, Byte), Integer), CType(CType(217, Byte), Integer), CType(CType(167, Byte), Integer))
            Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
            Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
            Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 25)
            Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Left.Name = "_CustomizeDialogImageEditor_Toolbars_Dock_Area_Left"
            Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 351)
            Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Left.ToolbarsManager = Me.tbmImageEditor
            '
            '_CustomizeDialogImageEditor_Toolbars_Dock_Area_Right
            '
            Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
            Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(CType(CType(217, Byte), Integer), CType(CType(217, Byte), Integer), CType(CType(167, Byte), Integer))
            Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
            Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
            Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(443, 25)
            Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Right.Name = "_CustomizeDialogImageEditor_Toolbars_Dock_Area_Right"
            Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(37, 351)
            Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Right.ToolbarsManager = Me.tbmImageEditor
            '
            '_CustomizeDialogImageEditor_Toolbars_Dock_Area_Top
            '
            Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
            Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Top.BackColor = System.Drawing.Color.FromArgb(CType(CType(217, Byte), Integer), CType(CType(217, Byte), Integer), CType(CType(167, Byte), Integer))
            Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
            Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
            Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Top.Name = "_CustomizeDialogImageEditor_Toolbars_Dock_Area_Top"
            Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(480, 25)
            Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Top.ToolbarsManager = Me.tbmImageEditor
            '
            '_CustomizeDialogImageEditor_Toolbars_Dock_Area_Bottom
            '
            Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
            Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(217, Byte), Integer), CType(CType(217, Byte), Integer), CType(CType(167, Byte), Integer))
            Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
            Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
            Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 376)
            Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Bottom.Name = "_CustomizeDialogImageEditor_Toolbars_Dock_Area_Bottom"
            Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(480, 0)
            Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.tbmImageEditor
            '
            'sbMain
            '
            Me.sbMain.Location = New System.Drawing.Point(0, 376)
            Me.sbMain.Name = "sbMain"
            Me.sbMain.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbPanelImageSize, Me.sbPanelLocation, Me.sbPanelRgb, Me.sbPanelHLS})
            Me.sbMain.ShowPanels = True
            Me.sbMain.Size = New System.Drawing.Size(480, 22)
            Me.sbMain.TabIndex = 5
            '
            'sbPanelImageSize
            '
            Me.sbPanelImageSize.Text = "W: {0} H: {1}"
            '
            'sbPanelLocation
            '
            Me.sbPanelLocation.Text = "X: {0} Y: {1}"
            '
            'sbPanelRgb
            '
            Me.sbPanelRgb.Text = "R: {0} G: {1} B:{2}"
            Me.sbPanelRgb.Width = 130
            '
            'sbPanelHLS
            '
            Me.sbPanelHLS.Text = "H: {0} L: {1} S:{2}"
            Me.sbPanelHLS.Width = 130
            '
            'saveFileDlg
            '
            Me.saveFileDlg.FileName = "doc1"
            '
            'CustomizeDialogImageEditor
            '
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
            Me.ClientSize = New System.Drawing.Size(480, 398)
            Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Form1_Fill_Panel, Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Left, Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Right, Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Top, Me._CustomizeDialogImageEditor_Toolbars_Dock_Area_Bottom, Me.sbMain})
            Me.MinimizeBox = False
            Me.Name = "CustomizeDialogImageEditor"
            Me.Text = "Image Editor"
            AddHandler Me.Load, AddressOf Me.Form1_Load
            CType(Me.tbmImageEditor, System.ComponentModel.ISupportInitialize).EndInit()
            Me.Form1_Fill_Panel.ResumeLayout(False)
            Me.pnlPalette.ResumeLayout(False)
            Me.pnlColorIndicator.ResumeLayout(False)
            CType(Me.sbPanelImageSize, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.sbPanelLocation, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.sbPanelRgb, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.sbPanelHLS, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)

        End Sub 'InitializeComponent

    End Class 'CustomizeDialogImageEditor
End Namespace
