' Hosts an image editor control in a dialog and wires it to a toolbars manager, a color palette, a
' color indicator, a preview picture and a status bar. Tool clicks and typed tool values arrive in
' the toolbar handlers, which map tool keys to edit modes, gradient styles, brush and eraser
' sizes, palettes and file or size commands on the editor. Editor events flow the other way: they
' update undo and redo buttons, the preview, font and color tools and the status panels.
' SynchronizeColors keeps the two color pickers, the editor colors and the indicator in step,
' guarded by a reentrancy flag, and GetImageEditorFont writes the font into the tools with toolbar
' events switched off. OnClosed saves the toolbar layout and dialog bounds in shared fields, and
' the next instance's Load handler restores them through LoadPreviousState, so settings carry over
' between dialogs in the same process.
#Region "Imports"

Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices

Imports Infragistics.Shared
Imports Infragistics.Win.UltraImageEditor

#End Region ' Imports

#Region "Using directives"

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars

#End Region ' Using directives

Namespace Infragistics.Win.UltraWinToolbars
    ''' <summary>
    ''' A dialog that lets the user draw and edit a toolbar image.
    ''' </summary>
    Public Class CustomizeDialogImageEditor
        ''' <summary>
        ''' Key of the popup menu that groups the three rectangle tools; InitializeMenuImageFromKey
        ''' stores the key of the rectangle tool last shown on it in its SharedProps.Tag, which
        ''' ProcessShapeToolClick reads when the menu's own button is clicked.
        ''' </summary>
        Private Const RectangleMenuToolKey As String = "Rectangle Types"
        ''' <summary>
        ''' Key of the matching ellipse popup menu; its Tag works the same way as the rectangle
        ''' menu's.
        ''' </summary>
        Private Const EllipseMenuToolKey As String = "Ellipse Types"
        ''' <summary>
        ''' Combined with a tool key by BuildResourceName to find a localized caption, for example
        ''' key "Move Up" becomes resource name "CustomizeImg_Tool_Move_Up".
        ''' </summary>
        Private Const ToolCaptionPrefix As String = "CustomizeImg_Tool_"
        ''' <summary>
        ''' Combined the same way with each tool's category name to find its localized category
        ''' text.
        ''' </summary>
        Private Const ToolCategoryPrefix As String = "CustomizeImg_Category_"

#Region "Constructors / Destructor"

        ''' <summary>
        ''' The default constructor for the CustomizeDialogImageEditor dialog. This creates an UltraImageEditor
        ''' instance with no backing image.
        ''' </summary>
        Public Sub New()
            ' Must run first, because every following line uses designer-created members such as
            ' imgEditor, components and the file dialogs.
            Me.InitializeComponent()

            ' The blank starting image is transparent, and the following resets make it the
            ' baseline, so IsModified reports False and Undo has nothing to undo until the user
            ' draws.
            Me.imgEditor.ClearImage(Color.Transparent)
            Me.imgEditor.ResetModified()
            Me.imgEditor.ClearUndoStack()
            Me.StartPosition = FormStartPosition.CenterParent

            ' Created in code and added to components so it is disposed along with the form's
            ' other components. ShowColor lets the text color be picked with the font, and the
            ' ToolClick handler applies that color as the foreground color.
            Me.fontDlg = New FontDialog
            Me.fontDlg.AllowVectorFonts = False
            Me.fontDlg.AllowVerticalFonts = False
            Me.fontDlg.FontMustExist = True
            Me.fontDlg.ShowColor = True
            Me.components.Add(Me.fontDlg)

            ' Filter and title text come from resources, so the offered file types follow the
            ' localized string.
            Me.saveFileDlg.Filter = SR.GetString("ImageEditor_SaveFileFilter")
            Me.saveFileDlg.Title = SR.GetString("ImageEditor_SaveFileTitle")

            ' With AddExtension and DefaultExt set, a file name typed without an extension gets
            ' ".bmp" appended.
            Me.saveFileDlg.OverwritePrompt = True
            Me.saveFileDlg.AddExtension = True
            Me.saveFileDlg.DefaultExt = ".bmp"

            Me.openFileDlg.Filter = SR.GetString("ImageEditor_LoadFileFilter")
            Me.openFileDlg.Title = SR.GetString("ImageEditor_LoadFileTitle")

            ' The open dialog only accepts existing files and does not append any extension to the
            ' typed name.
            Me.openFileDlg.AddExtension = False
            Me.openFileDlg.CheckFileExists = True
            Me.openFileDlg.RestoreDirectory = False
        End Sub 'New

        ''' <summary>
        ''' The constructor for the CustomizeDialogImageEditor dialog. This creates an UltraImageEditor
        ''' whose image size is the given default image size. The editor's image is cleared.
        ''' </summary>
        ''' <param name="defaultImageSize">The default image size for the editor.</param>
        Public Sub New(defaultImageSize As Size)
            ' Chains to the default constructor so all dialog setup runs first, then resizes the
            ' blank image. False is the same flag the New command passes, while the Image Size
            ' command passes True.
            Me.New()
            Me.imgEditor.SetImageDimensions(defaultImageSize.Width, defaultImageSize.Height, False)
            ' Resetting again after the resize keeps the resize out of the modified flag and the
            ' undo history.
            Me.imgEditor.ResetModified()
            Me.imgEditor.ClearUndoStack()
        End Sub

        ''' <summary>
        ''' This constructor initializes the image editor and sets the current editd image to the
        ''' initial image.
        ''' </summary>
        ''' <param name="initialImage">The image to begin modifying.</param>
        Public Sub New(initialImage As Image)
            Me.New()
            ' A Nothing image leaves the blank transparent image created by the default
            ' constructor.
            If Not (initialImage Is Nothing) Then
                Me.imgEditor.SetImage(initialImage)
                Me.imgEditor.ResetModified()
                Me.imgEditor.ClearUndoStack()
            End If
        End Sub

#End Region ' Constructors / Destructor

#Region "Event-handling"

        ''' <summary>
        ''' Runs when the form loads. It first tries to restore the previous dialog's toolbar state,
        ''' because that result decides below whether the popup menus get their default images. It
        ''' then pushes the editor's font, colors, sizes and zoom state into the tools.
        ''' </summary>
        Private Sub Form1_Load(sender As Object, e As System.EventArgs)

            ' True only when an earlier instance saved its toolbar state in OnClosed during this
            ' process.
            Dim restored As Boolean = Me.LoadPreviousState()
            ' Moves these controls far outside the visible area; the indicator is later placed
            ' again by pnlColorIndicator_Layout.
            Me.colorIndicator.Location = New Point(-10000, -10000)
            Me.colorPalette.Location = New Point(-10000, -10000)
            Me.picPreview.Location = New Point(-10000, -10000)

            ' Synchronize font properties gotten from image editor to tools
            Me.GetImageEditorFont(imgEditor.DrawingFont)

            ' Synchronize colors gotten from image editor to colorIndicator
            Me.SynchronizeColors(Me.imgEditor.DrawingBackColor, ImageEditColorType.BackColor)
            ' Routing through SynchronizeColors makes the toolbar color pickers and the indicator
            ' take on the editor's starting colors.
            Me.SynchronizeColors(Me.imgEditor.DrawingForeColor, ImageEditColorType.ForeColor)

            ' Synchronize GradientStyle menu to current GradientStyle, and vice versa
            Dim gradientStyleToolkit As OptionSet = Me.tbmImageEditor.OptionSets("GradientStyles")
            ' When no gradient style is selected, the drop-down shows the horizontal gradient
            ' image, and its Tag then holds that key for ProcessGradientToolClick.
            InitializeMenuImageFromKey(TryCast(Me.tbmImageEditor.Tools("GradientStyle"), PopupMenuTool), _
                If(gradientStyleToolkit.SelectedTool Is Nothing, Me.tbmImageEditor.Tools("GradientHorizontal"), gradientStyleToolkit.SelectedTool))

            ' A restored toolbar already carries the menus' Tag values and images from the saved
            ' binary, so the default move and shape images are only applied to a fresh toolbar.
            If Not restored Then
                ' Synchronize Move Image menu to current Move Image, and vice versa
                InitializeMenuImageFromKey(TryCast(Me.tbmImageEditor.Tools("Move Image"), PopupMenuTool), Me.tbmImageEditor.Tools("Move Up"))

                ' Synchronize Rectangle Types menu to current Rectangle Types, and vice versa
                InitializeMenuImageFromKey(TryCast(Me.tbmImageEditor.Tools(RectangleMenuToolKey), PopupMenuTool), Me.tbmImageEditor.Tools("DrawRectangleOutlineTool"))

                ' Synchronize Ellipse Types menu to current Ellipse Types, and vice versa
                InitializeMenuImageFromKey(TryCast(Me.tbmImageEditor.Tools(EllipseMenuToolKey), PopupMenuTool), Me.tbmImageEditor.Tools("DrawEllipseOutlineTool"))
            End If

            ' Sync the Brush size and eraser size
            Me.ProcessBrushSizeToolClick(tbmImageEditor.OptionSets("BrushSizes").SelectedTool)
            ' SelectedTool may be Nothing when the option set has no selection; both Process
            ' methods return early in that case and leave the editor's sizes unchanged.
            Me.ProcessEraserSizeToolClick(tbmImageEditor.OptionSets("EraserSize").SelectedTool)

            ' Sync the Zoom Fit
            DirectCast(Me.tbmImageEditor.Tools("ZoomFit"), StateButtonTool).Checked = Me.imgEditor.AutoFitMagnifiedView

            ' Sync the  Redo/undo buttons 
            Me.tbmImageEditor.Tools("Redo").SharedProps.Enabled = Me.imgEditor.CanRedo
            ' Sets the initial enabled state. After this, imgEditor_AfterImageEdited and
            ' ClearUndoStack keep both buttons current.
            Me.tbmImageEditor.Tools("Undo").SharedProps.Enabled = Me.imgEditor.CanUndo

            ' Initialize the strings in the dialog from the resources.
            Me.InitializeDialogStrings()

        End Sub 'Form1_Load

        ''' <summary>
        ''' Event handler for tooklClick event from tbmImageEditor object.
        ''' </summary>
        Private Sub tbmImageEditor_ToolClick(sender As Object, e As ToolClickEventArgs)
            ' Process tool clicks
            Select Case e.Tool.Key
                ' These keys map directly to an edit mode through GetImageEditMode. The rectangle
                ' and ellipse tools are handled further down, because they must also update their
                ' drop-down menus.
                Case "DrawPointTool", "DrawLineTool", "DrawArcTool", "DrawBrushTool", "EraseTool", "DrawAirbrushTool", "DrawTextTool", "SelectRectangleTool", "ColorSelectTool", "FillTool", "EraseColor"
                    Dim newEditMode As ImageEditMode = Me.GetImageEditMode(e.Tool.Key)

                    ' EditMode is assigned only when it actually changes.
                    If newEditMode <> Me.imgEditor.EditMode Then
                        Me.imgEditor.EditMode = newEditMode
                    End If

                    ' Called even when the mode is unchanged, so the clicked tool is checked again
                    ' and the text toolbar's visibility is refreshed.
                    Me.OnEditModeChanged()

                Case "Cut"
                    Me.imgEditor.CutToClipboard()

                Case "Copy"
                    Me.imgEditor.CopyToClipboard()

                Case "Paste"
                    Me.imgEditor.PasteFromClipboard()

                Case "FlipVertical"
                    Me.imgEditor.FlipVertically()

                Case "FlipHorizontal"
                    Me.imgEditor.FlipHorizontally()

                Case "RotateRight"
                    Me.imgEditor.RotateRight()

                Case "RotateLeft"
                    Me.imgEditor.RotateLeft()

                ' Each gradient button is handled by its own checked state inside
                ' ProcessGradientToolClick.
                Case "GradientHorizontal", "GradientVertical", "GradientHorizontalBump", "GradientVerticalBump", "GradientForwardDiagonal", "GradientBackwardDiagonal", "GradientCircular", "GradientElliptical", "GradientRectangular"
                    Me.ProcessGradientToolClick(e.Tool)

                ' The drop-down's own button goes to the same method, which tells the two cases
                ' apart by the key.
                Case "GradientStyle"
                    Me.ProcessGradientToolClick(e.Tool)

                ' Sets both brush size and shape; the mapping is in ProcessBrushSizeToolClick.
                Case "SmallSquareBrush", "MediumSquareBrush", "LargeSquareBrush", "XLargeSquareBrush", "SmallCircleBrush", "MediumCircleBrush", "LargeCircleBrush", "XLargeCircleBrush"
                    Me.ProcessBrushSizeToolClick(e.Tool)

                ' Every style toggle rebuilds the whole font from all three toggles, the name and
                ' the size.
                Case "Bold"
                    Me.SetImageEditorFont()

                Case "Italic"
                    Me.SetImageEditorFont()

                Case "Underlined"
                    Me.SetImageEditorFont()

                ' The font dialog opens only when the tool reports IsVertical; in the other case,
                ' typed values arrive through tbmImageEditor_ToolValueChanged instead.
                Case "FontName", "Font Size"
                    If e.Tool.IsVertical Then

                        Me.fontDlg.Font = Me.imgEditor.DrawingFont
                        Me.fontDlg.Color = Me.imgEditor.DrawingForeColor

                        If DialogResult.OK = Me.fontDlg.ShowDialog(Me) Then

                            ' The chosen font goes to the editor first, and GetImageEditorFont
                            ' then writes it into the tools with toolbar events off, so those
                            ' writes do not trigger SetImageEditorFont again.
                            Me.imgEditor.DrawingFont = Me.fontDlg.Font
                            Me.GetImageEditorFont(Me.fontDlg.Font)

                            ' Synchronize ForeColor here.
                            Me.SynchronizeColors(Me.fontDlg.Color, Infragistics.Win.UltraImageEditor.ImageEditColorType.ForeColor)
                        End If
                    End If

                ' Both menu keys and all six shape variants are handled by ProcessShapeToolClick,
                ' which decides by key.
                Case RectangleMenuToolKey, EllipseMenuToolKey, _
                    "DrawRectangleOutlineTool", "DrawFilledRectangleWithOutlineTool", "DrawFilledRectangleTool", _
                    "DrawEllipseOutlineTool", "DrawFilledEllipseWithOutlineTool", "DrawFilledEllipseTool"
                    Me.ProcessShapeToolClick(e.Tool)

                Case "Move Image", "Move Up", "Move Down", "Move Left", "Move Right"
                    ' The Move Image category of images needs its image updated ProcessMoveToolClick is called
                    ' for the Move up, down, left and right buttons.
                    Me.ProcessMoveToolClick(e.Tool)

                Case "ZoomOut"
                    ' Math.Max keeps magnification at 1 or above. For example, level 2 drops to 1,
                    ' and ZoomOut is then disabled because 1 is not greater than 1.
                    Me.imgEditor.MagnificationLevel = Math.Max(1, Me.imgEditor.MagnificationLevel - 1)
                    e.Tool.ToolbarsManager.Tools("ZoomOut").SharedProps.Enabled = Me.imgEditor.MagnificationLevel > 1

                Case "ZoomIn"
                    ' There is no upper limit here, and zooming in always enables ZoomOut again.
                    Me.imgEditor.MagnificationLevel = Me.imgEditor.MagnificationLevel + 1
                    e.Tool.ToolbarsManager.Tools("ZoomOut").SharedProps.Enabled = True

                Case "ZoomFit"
                    ' The checked state read here becomes the auto-fit setting; while auto-fit is
                    ' on, both manual zoom buttons are disabled.
                    Dim autoFit As Boolean = DirectCast(e.Tool, StateButtonTool).Checked
                    Me.imgEditor.AutoFitMagnifiedView = autoFit
                    e.Tool.ToolbarsManager.Tools("ZoomIn").SharedProps.Enabled = Not autoFit
                    e.Tool.ToolbarsManager.Tools("ZoomOut").SharedProps.Enabled = Not autoFit

                Case "EraseBrushSizeSmall", "EraseBrushSizeMedium", "EraseBrushSizeLarge", "EraseBrushSizeXLarge"
                    Me.ProcessEraserSizeToolClick(e.Tool)

                Case "ShowGrid"
                    ' imgEditor_MagnificationLevelChanged still turns the grid off whenever
                    ' magnification is below 4.
                    Me.imgEditor.DrawPixelGrid = DirectCast(e.Tool, StateButtonTool).Checked

                Case "Undo"
                    Me.imgEditor.Undo()

                Case "Redo"
                    Me.imgEditor.Redo()

                Case "Invert Colors"
                    Me.imgEditor.InvertColors()

                Case "Capture Image"
                    ' The capture dialog is sized to the current image and disposed by Using. Its
                    ' image is applied only on OK, and unlike New and Open the undo history is
                    ' kept.
                    Using cameraDlg As New ImageCaptureDialog(Me.imgEditor.ImageSize)
                        Dim dlgResult As DialogResult = cameraDlg.ShowDialog(Me)

                        If DialogResult.OK = dlgResult Then
                            Me.imgEditor.SetImage(cameraDlg.Image)
                        End If
                    End Using

                Case "StatusBar"
                    Me.sbMain.Visible = DirectCast(e.Tool, StateButtonTool).Checked

                Case "Clear Image"
                    ' Clears to transparent but keeps the size and the undo history, since
                    ' ClearUndoStack is not called here.
                    Me.imgEditor.ClearImage(Color.Transparent)

                Case "New"
                    ' Starts from the current image size. The maximum is passed only when
                    ' MaximumImageSize was set, because Size.Empty means no limit.
                    Using newImageDlg As New Infragistics.Win.UltraImageEditor.frmImageDimensions(Me.imgEditor.ImageSize)
                        If Not Me.maxImageSize.IsEmpty Then
                            newImageDlg.MaximumDimensions = Me.maxImageSize
                        End If
                        newImageDlg.StartPosition = FormStartPosition.CenterParent
                        If DialogResult.OK = newImageDlg.ShowDialog(Me) Then
                            ' Clears first and then resizes, and ClearUndoStack makes the new
                            ' blank image the unmodified baseline that cannot be undone.
                            Me.imgEditor.ClearImage(Color.Transparent)
                            Me.imgEditor.SetImageDimensions(newImageDlg.Dimensions.Width, newImageDlg.Dimensions.Height, False)
                            Me.ClearUndoStack()
                        End If
                    End Using

                Case "Open"
                    If DialogResult.OK = Me.openFileDlg.ShowDialog(Me) Then
                        Try
                            Dim fileName As String = Me.openFileDlg.FileName
                            ' Loads with embedded color management turned off.
                            Dim srcImage As Image = Image.FromFile(fileName, False)
                            Dim resizedImage As Image

                            ' Stretch the image to match the editor's dimensions.
                            If srcImage.Size = Me.imgEditor.ImageSize Then
                                resizedImage = srcImage
                            Else
                                ' Scales the whole source rectangle to exactly the editor's size,
                                ' so a 32x32 file loaded into a 16x16 editor is shrunk to 16x16
                                ' and a 10x20 file is stretched to the square.
                                resizedImage = DrawUtility.CreateScaledImage(srcImage, Me.imgEditor.ImageSize, New Rectangle(Point.Empty, srcImage.Size))
                            End If

                            Me.imgEditor.SetImage(resizedImage)
                            ' The identity check disposes the scaled copy only when it is a
                            ' separate object, so the source is never disposed twice when the
                            ' sizes already matched.
                            If resizedImage IsNot srcImage Then
                                resizedImage.Dispose()
                            End If
                            srcImage.Dispose()
                            ' The loaded file becomes the new unmodified baseline, with an empty
                            ' undo history.
                            Me.ClearUndoStack()

                        Catch
                            ' Any exception while loading, scaling or setting the image shows a
                            ' warning captioned with the dialog title, and the dialog stays open.
                            System.Windows.Forms.MessageBox.Show(Me, SR.GetString("ImageEditor_LoadImageError"), Me.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
                        End Try
                    End If

                Case "Exit"
                    ' Closing runs OnClosed, which saves the toolbar state for the next instance.
                    Me.Close()

                Case "Save Copy As"
                    If DialogResult.OK = Me.saveFileDlg.ShowDialog(Me) Then
                        Try
                            ' The image returned by GetImage is disposed by Using once it has been
                            ' written to the chosen file name.
                            Using imgCopy As Image = Me.imgEditor.GetImage()
                                imgCopy.Save(Me.saveFileDlg.FileName)
                            End Using
                        Catch
                            ' The resource string is formatted with the file name so the warning
                            ' names the file that failed.
                            System.Windows.Forms.MessageBox.Show(Me, SR.GetString("ImageEditor_SaveImageError", Me.saveFileDlg.FileName), Me.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
                        End Try
                    End If

                Case "Image Size"
                    ' Same flow as the New command, but the dialog is disposed in Finally, True is
                    ' passed to SetImageDimensions, and the undo history is kept.
                    Dim args As New Infragistics.Win.UltraImageEditor.frmImageDimensions(Me.imgEditor.ImageSize)

                    Try
                        If Not Me.maxImageSize.IsEmpty Then
                            args.MaximumDimensions = Me.maxImageSize
                        End If
                        args.StartPosition = FormStartPosition.CenterParent
                        Dim result As DialogResult = args.ShowDialog(Me)

                        If DialogResult.OK = result Then
                            Me.imgEditor.SetImageDimensions(args.Dimensions.Width, args.Dimensions.Height, True)
                        End If
                    Finally
                        args.Dispose()
                    End Try

                Case "Standard", "Gray Scale", "Web Safe Colors", "HSL Colors", "16 Colors"
                    ' These are the same keys that LoadPreviousState reads from the Palette option
                    ' set, so a restored selection takes the same path.
                    Me.SelectPalette(e.Tool.Key)

            End Select
        End Sub 'tbmImageEditor_ToolClick

        ''' <summary>
        ''' Event handler for toolValueChanged event from tbmImageEditor object.
        ''' </summary>
        Private Sub tbmImageEditor_ToolValueChanged(sender As Object, e As ToolEventArgs)
            ' A typed font name or size rebuilds the font the same way a style toggle does.
            Select Case e.Tool.Key
                Case "FontName", "Font Size"
                    Me.SetImageEditorFont()

                Case "ForeColor"
                    ' SynchronizeColors writes the color back into this same picker; its
                    ' inSynchronizeColors flag stops the change events that follow from
                    ' re-entering.
                    Dim popupColor As PopupColorPickerTool = TryCast(e.Tool, PopupColorPickerTool)
                    Me.SynchronizeColors(popupColor.SelectedColor, ImageEditColorType.ForeColor)

                Case "BackColor"
                    Dim popupBackColor As PopupColorPickerTool = TryCast(e.Tool, PopupColorPickerTool)
                    Me.SynchronizeColors(popupBackColor.SelectedColor, ImageEditColorType.BackColor)

            End Select
        End Sub 'tbmImageEditor_ToolValueChanged

        ''' <summary>
        ''' Event handler for ToolKeyPress event in ultraToolbarsManager object.
        ''' </summary>
        Private Sub tbmImageEditor_ToolKeyPress(sender As Object, e As ToolKeyPressEventArgs)
            ' Only letters are rejected. Digits, separators and other characters still get
            ' through, and GetFontSize falls back to the current size for text it cannot parse.
            If e.Tool.Key = "Font Size" AndAlso _
                Char.IsLetter(e.KeyChar) Then
                e.Handled = True
            End If
        End Sub 'tbmImageEditor_ToolKeyPress

        ''' <summary>
        ''' Event handler for the AfterImageEdited event on the image editor.
        ''' </summary>
        Private Sub imgEditor_AfterImageEdited(sender As Object, e As AfterImageEditedEventArgs)
            ' Toggle the redo button
            Me.tbmImageEditor.Tools("Redo").SharedProps.Enabled = Me.imgEditor.CanRedo

            ' Toggle the undo button
            Me.tbmImageEditor.Tools("Undo").SharedProps.Enabled = Me.imgEditor.CanUndo

            ' Update the preview image
            Me.UpdatePreviewImage(e.Image)
        End Sub 'imgEditor_AfterImageEdited

        ''' <summary>
        ''' Event handler for the ColorSelectColorChanged event from the image editor.
        ''' </summary>
        Private Sub imgEditor_ColorSelectColorChanged(sender As Object, e As ColorSelectedEventArgs)
            ' Raised when a color is picked from the image in color-select mode; e.Type says
            ' whether it is the fore or back color.
            Me.SynchronizeColors(e.Color, e.Type)
        End Sub 'imgEditor_ColorSelectColorChanged

        ''' <summary>
        ''' Event handler for DrawingFontChanged event from image editor
        ''' </summary>
        Private Sub imgEditor_DrawingFontChanged(sender As Object, e As Infragistics.Win.UltraImageEditor.DrawingFontChangedEventArgs)
            ' Keeps the font tools in step when the editor's font changes from inside the editor.
            Me.GetImageEditorFont(e.Font)
        End Sub 'imgEditor_DrawingFontChanged

        ''' <summary>
        ''' Event handler for the DuringImageEdit event on the image editor
        ''' </summary>
        Private Sub imgEditor_DuringImageEdit(sender As Object, e As DuringImageEditEventArgs)
            ' Refreshes the preview continuously while an edit is in progress, not only once it is
            ' finished.
            Me.UpdatePreviewImage(e.Image)
        End Sub 'imgEditor_DuringImageEdit

        ''' <summary>
        ''' Event handler for the MagnificiationLevelChanged event on the image editor.
        ''' </summary>
        Private Sub imgEditor_MagnificationLevelChanged(sender As Object, e As EventArgs)
            ' Below magnification 4, the pixel grid and transparency hatching are both off. From 4
            ' up, the grid follows the ShowGrid toggle and transparent pixels are hatched green.
            ' For example, at level 3 no grid shows even with ShowGrid checked.
            If Me.imgEditor.MagnificationLevel < 4 Then
                Me.imgEditor.DrawPixelGrid = False
                Me.imgEditor.TransparentHatchColor = Color.Transparent
            Else
                Me.imgEditor.DrawPixelGrid = DirectCast(Me.tbmImageEditor.Tools("ShowGrid"), StateButtonTool).Checked
                Me.imgEditor.TransparentHatchColor = Color.Green
            End If
        End Sub 'imgEditor_MagnificationLevelChanged

        ''' <summary>
        ''' Event handler for the MouseVirtualPositionChanged event on the image editor
        ''' </summary>
        Private Sub imgEditor_MouseVirtualPositionChanged(sender As Object, e As MouseVirtualPositionChangedEventArgs)
            ' Outside the bitmap, both status panels are cleared; InvalidPoint is the sentinel
            ' UpdateMousePositionInfo checks for no position.
            If Not e.IsInBitmap Then
                Me.UpdateColorInfo([Color].Empty)
                Me.UpdateMousePositionInfo(InvalidPoint)
            Else
                ' Inside the bitmap, the status bar shows the color of the pixel under the cursor
                ' and its coordinates.
                Me.UpdateColorInfo(Me.imgEditor.GetPixel(e.X, e.Y))
                Me.UpdateMousePositionInfo(New Point(e.X, e.Y))
            End If
        End Sub 'imgEditor_MouseVirtualPositionChanged

        ''' <summary>
        ''' Event handler for the EditModeChanged event on the image editor.
        ''' </summary>
        Private Sub imgEditor_EditModeChanged(sender As Object, e As EventArgs)
            Me.OnEditModeChanged()
        End Sub 'imgEditor_EditModeChanged

        ''' <summary>
        ''' Event handler for the ColorSelected event on the color selection control.
        ''' </summary>
        Private Sub colorPalette_ColorSelected(sender As Object, e As Infragistics.Win.UltraImageEditor.ColorSelectedEventArgs)
            ' A click on a palette swatch applies the color to whichever slot e.Type names.
            Me.SynchronizeColors(e.Color, e.Type)
        End Sub 'colorPalette_ColorSelected

        ''' <summary>
        ''' Event handler for the MouseLeave event on the color selection control.
        ''' </summary>
        Private Sub colorPalette_MouseLeave(sender As Object, e As EventArgs)
            ' An empty color clears the RGB and HLS panels once the mouse leaves the palette.
            Me.UpdateColorInfo([Color].Empty)
        End Sub 'colorPalette_MouseLeave

        ''' <summary>
        ''' Event handler handler for the MouseMove event on the color selection control.
        ''' </summary>
        Private Sub colorPalette_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs)
            ' Shows the palette color under the mouse in the status bar without selecting it.
            Dim colorUnderMouse As [Color] = Me.colorPalette.GetColorFromPoint(e.X, e.Y)
            Me.UpdateColorInfo(colorUnderMouse)
        End Sub 'colorPalette_MouseMove

        ''' <summary>
        ''' Event handler for the ColorsSwitched event on the selected color indicator
        ''' </summary>
        Private Sub colorIndicator_ColorsSwitched(sender As Object, e As EventArgs)
            ' After a swap, the indicator already holds both exchanged colors, so both are read
            ' back and pushed to the pickers and the editor.
            Me.SynchronizeColors(Me.colorIndicator.SelectedBackColor, ImageEditColorType.BackColor)
            Me.SynchronizeColors(Me.colorIndicator.SelectedForeColor, ImageEditColorType.ForeColor)
        End Sub 'colorIndicator_ColorsSwitched

        ''' <summary>
        ''' Event handler for the SelectedForeColorChanged event on the selected color indicator.
        ''' </summary>
        Private Sub colorIndicator_SelectedForeColorChanged(sender As Object, e As EventArgs)
            Me.SynchronizeColors(Me.colorIndicator.SelectedForeColor, ImageEditColorType.ForeColor)
        End Sub 'colorIndicator_SelectedForeColorChanged

        ''' <summary>
        ''' Event handler for the SelectedBackColorChanged event on the selected color indicator.
        ''' </summary>
        Private Sub colorIndicator_SelectedBackColorChanged(sender As Object, e As EventArgs)
            Me.SynchronizeColors(Me.colorIndicator.SelectedBackColor, ImageEditColorType.BackColor)
        End Sub 'colorIndicator_SelectedBackColorChanged

        ''' <summary>
        ''' Center the selected color indicator in the top part of the palette panel.
        ''' </summary>
        Private Sub pnlColorIndicator_Layout(sender As Object, e As LayoutEventArgs)
            ' AdjustHAlign and AdjustVAlign change indicatorBounds to be centered within the
            ' panel's display rectangle, and the result is then applied back to the control.
            Dim paneDisplayRectangle As Rectangle = Me.pnlColorIndicator.DisplayRectangle
            Dim indicatorBounds As Rectangle = Me.colorIndicator.Bounds

            DrawUtility.AdjustHAlign(Infragistics.Win.HAlign.Center, indicatorBounds, paneDisplayRectangle)
            DrawUtility.AdjustVAlign(Infragistics.Win.VAlign.Middle, indicatorBounds, paneDisplayRectangle)

            Me.colorIndicator.Bounds = indicatorBounds
        End Sub 'pnlColorIndicator_Layout

        Private Sub spltVertical_SplitterMoving(sender As Object, e As System.Windows.Forms.SplitterEventArgs)
            ' Snaps the splitter to the width the palette prefers for the proposed split, so the
            ' palette is never left showing a partial column.
            Dim preferredSize As Size = Me.colorPalette.GetPreferredSize(New Size(e.SplitX, Me.colorPalette.Height))
            e.SplitX = preferredSize.Width
        End Sub 'spltVertical_SplitterMoving

        ''' <summary>
        ''' Return true if and only if a font whose family's name is exactly equal to
        ''' <paramref>fontFamily</paramref> exists.
        ''' </summary>
        ''' <param name="fontFamily">The name of the potential font family.</param>
        ''' <returns>True if a font family whose name exactly identical to <paramref>fontFamily</paramref>
        ''' exists. False otherwise.</returns>
        ''' <remarks>The comparison opearation uses <see cref="Object.Equals"/> to compare the family and <paramref>fontFamily</paramref>
        ''' to avoid running into problems with literal String comparison.</remarks>
        Private Shared Function DoesFontFamilyExist(fontFamily As String) As Boolean
            ' Scans every installed family and compares names with exact, case-sensitive string
            ' equality.
            For Each sysFamily As System.Drawing.FontFamily In System.Drawing.FontFamily.Families
                If System.[Object].Equals(sysFamily.Name, fontFamily) Then
                    Return True
                End If
            Next sysFamily

            Return False
        End Function 'DoesFontFamilyExist

#End Region ' Event-handling

#Region "Private Methods"

        ''' <summary>
        ''' Builds a font from the FontName value, the Bold, Italic and Underlined toggles and the
        ''' Font Size text, and makes it the editor's drawing font. It returns without change if the
        ''' family is not installed or cannot be constructed. It falls back to the nearest available
        ''' style, and clears or sets the toggles so they match the style actually used.
        ''' </summary>
        Private Sub SetImageEditorFont()
            Dim fontName As String = CStr(DirectCast(Me.tbmImageEditor.Tools("FontName"), FontListTool).Value)
            ' An unknown family name, such as one that is only partly typed, leaves the current
            ' font untouched.
            If Not CustomizeDialogImageEditor.DoesFontFamilyExist(fontName) Then
                Return
            End If

            Dim fontFamily As FontFamily
            ' The constructor may still throw for a listed family; that case is ignored the same
            ' way as an unknown name.
            Try
                fontFamily = New FontFamily(fontName)
            Catch
                Return
            End Try


            ' Collects the requested style bits from the three toggles, starting from Regular.
            Dim desiredFontStyle As FontStyle = FontStyle.Regular
            desiredFontStyle = desiredFontStyle Or (If(DirectCast(Me.tbmImageEditor.Tools("Bold"), StateButtonTool).Checked, FontStyle.Bold, CType(0, FontStyle)))
            desiredFontStyle = desiredFontStyle Or (If(DirectCast(Me.tbmImageEditor.Tools("Italic"), StateButtonTool).Checked, FontStyle.Italic, CType(0, FontStyle)))
            desiredFontStyle = desiredFontStyle Or (If(DirectCast(Me.tbmImageEditor.Tools("Underlined"), StateButtonTool).Checked, FontStyle.Underline, CType(0, FontStyle)))

            ' Kept so the code can tell later whether the fallback changed the style, which
            ' decides whether the toggles must be rewritten.
            Dim previousFontStyle As FontStyle = desiredFontStyle

            ' Fallback sequence: regularBoldItalic keeps only the Bold and Italic bits, and
            ' unFound keeps the rest, such as Underline, which is added back at the end. It first
            ' tries without Italic, then without Bold, then Italic alone, and finally the first of
            ' Bold or Italic the family offers, or Regular if it offers neither.
            If Not fontFamily.IsStyleAvailable(desiredFontStyle) Then
                ' Get the regular, bold, italic
                ' Set the regular attribute
                Dim regularBoldItalic As FontStyle = desiredFontStyle And (FontStyle.Bold Or FontStyle.Italic)

                Dim unFound As FontStyle = desiredFontStyle And Not regularBoldItalic

                ' First attempt drops Italic; for example, a request for Bold plus Italic tries
                ' Bold alone.
                If (CInt(regularBoldItalic) And CInt(FontStyle.Italic)) <> 0 Then
                    ' Remove the italic attribute
                    regularBoldItalic = CType(CInt(regularBoldItalic) Xor CInt(FontStyle.Italic), FontStyle)
                End If

                ' Second attempt puts Italic back and drops Bold, so a request for Bold plus
                ' Italic now tries Italic alone.
                If Not fontFamily.IsStyleAvailable(regularBoldItalic) Then
                    If (CInt(desiredFontStyle) And CInt(FontStyle.Italic)) <> 0 Then
                        ' Restore the italic attribute
                        regularBoldItalic = CType(CInt(regularBoldItalic) Or CInt(FontStyle.Italic), FontStyle)
                    End If

                    If (CInt(regularBoldItalic) And CInt(FontStyle.Bold)) <> 0 Then
                        ' Remove the bold attribute
                        regularBoldItalic = CType(CInt(regularBoldItalic) Xor CInt(FontStyle.Bold), FontStyle)
                    End If

                    If Not fontFamily.IsStyleAvailable(regularBoldItalic) Then

                        ' Third attempt uses Italic alone whenever Bold or Italic was requested;
                        ' otherwise it keeps Regular.
                        If (CInt(desiredFontStyle) And (CInt(FontStyle.Bold) Or CInt(FontStyle.Italic))) <> 0 Then
                            ' Attempt to use the italic style
                            regularBoldItalic = FontStyle.Italic
                        End If

                        ' Example: a family offering only Bold, with Italic and Underline
                        ' requested, fails on Regular, Italic and Italic again, then settles on
                        ' Bold, giving Bold plus Underline.
                        If Not fontFamily.IsStyleAvailable(regularBoldItalic) Then

                            ' All else failed so go with the first available option
                            regularBoldItalic = FontStyle.Regular
                            If fontFamily.IsStyleAvailable(FontStyle.Bold) Then
                                regularBoldItalic = FontStyle.Bold

                            ElseIf fontFamily.IsStyleAvailable(FontStyle.Italic) Then
                                regularBoldItalic = FontStyle.Italic
                            End If
                        End If
                    End If
                End If

                ' Adds back the bits that were not part of the fallback, such as Underline.
                desiredFontStyle = regularBoldItalic Or unFound
            End If

            ' The family is only needed for the style checks; the new font below is created from
            ' the name.
            fontFamily.Dispose()

            ' The toggles are rewritten only when the fallback changed the style, so their checks
            ' match the font actually applied.
            If desiredFontStyle <> previousFontStyle Then
                DirectCast(Me.tbmImageEditor.Tools("Bold"), StateButtonTool).Checked = (CInt(desiredFontStyle) And CInt(FontStyle.Bold)) <> 0
                DirectCast(Me.tbmImageEditor.Tools("Italic"), StateButtonTool).Checked = (CInt(desiredFontStyle) And CInt(FontStyle.Italic)) <> 0
                DirectCast(Me.tbmImageEditor.Tools("Underlined"), StateButtonTool).Checked = (CInt(desiredFontStyle) And CInt(FontStyle.Underline)) <> 0
            End If

            ' The new font goes to the editor, and GetImageEditorFont then writes its name, size
            ' in points and style back into the tools.
            Me.imgEditor.DrawingFont = New Font(fontName, Me.GetFontSize(), desiredFontStyle)
            Me.GetImageEditorFont(Me.imgEditor.DrawingFont)

        End Sub

        ''' <summary>
        ''' Synchonize the font in UI with font in image editor
        ''' </summary>
        Private Sub GetImageEditorFont(font As Font)

            ' The caller's event setting is saved and restored in Finally, so nested calls keep
            ' it. Turning events off stops ToolValueChanged from calling SetImageEditorFont while
            ' the tools are being written.
            Dim oldEventsEnabled As Boolean = Me.tbmImageEditor.EventManager.AllEventsEnabled

            Me.tbmImageEditor.EventManager.AllEventsEnabled = False

            Try
                ' A Nothing font leaves all tools unchanged. The size is written using the current
                ' culture, and GetFontSize parses with the current culture too, so the value reads
                ' back the same way.
                If font IsNot Nothing Then

                    ' Synchonize FontName
                    DirectCast(Me.tbmImageEditor.Tools("FontName"), FontListTool).Value = font.Name

                    ' Sychonize Font Size.
                    DirectCast(Me.tbmImageEditor.Tools("Font Size"), ComboBoxTool).Value = font.SizeInPoints.ToString()

                    ' Synchonize font style
                    DirectCast(Me.tbmImageEditor.Tools("Bold"), StateButtonTool).Checked = (font.Style And FontStyle.Bold) <> 0
                    ' Each toggle reflects one bit of the font's style, so a Bold Underline font
                    ' checks Bold and Underlined and clears Italic.
                    DirectCast(Me.tbmImageEditor.Tools("Italic"), StateButtonTool).Checked = (font.Style And FontStyle.Italic) <> 0
                    DirectCast(Me.tbmImageEditor.Tools("Underlined"), StateButtonTool).Checked = (font.Style And FontStyle.Underline) <> 0

                End If

            Finally
                Me.tbmImageEditor.EventManager.AllEventsEnabled = oldEventsEnabled

            End Try

        End Sub

        ''' <summary>
        ''' Get the font size from Font Size tool
        ''' </summary>
        ''' <returns>The entered font size, or the size of the current drawing font if the entry is not valid.</returns>
        Private Function GetFontSize() As Single
            ' Parses with NumberStyles.Float under the current culture. For example, "12.5" gives
            ' 12.5, while "0", "-3" or "abc" all return the current drawing font's Size.
            Dim fontSizeTool As ComboBoxTool = TryCast(Me.tbmImageEditor.Tools("Font Size"), ComboBoxTool)
            Dim fontSizeValue As Double
            If Not Double.TryParse(fontSizeTool.Text, NumberStyles.Float, Nothing, fontSizeValue) OrElse fontSizeValue <= 0 Then
                ' An unparsable or non-positive entry keeps the size of the current drawing font.
                Return Me.imgEditor.DrawingFont.Size
            End If
            ' The parsed value is narrowed from Double to Single for the Font constructor.
            Return CType(fontSizeValue, Single)
        End Function 'GetFontSize

        ''' <summary>
        ''' Replace the preview image with the new version
        ''' </summary>
        ''' <param name="image"></param>
        Private Sub UpdatePreviewImage(image As Image)
            ' The picture box takes each new preview image, and the previous one is disposed after
            ' being replaced. Images passed in by DuringImageEdit and AfterImageEdited are
            ' therefore disposed on the next update.
            Dim oldImage As Image = Me.picPreview.Image
            Me.picPreview.Image = image

            If oldImage IsNot Nothing Then
                oldImage.Dispose()
            End If
        End Sub 'UpdatePreviewImage

        ''' <summary>
        ''' Initializes the backing store for the color palette to the gray scale palette.
        ''' </summary>
        Private Sub UseGrayScalePalette()
            ' Grays whose three components are equal: 0, 2, 4 up to 254, which makes 128 entries.
            ' 255 is never reached with a step of 2.
            Dim customColors As New CustomColorCollection()

            For component As Integer = 0 To 255 Step 2
                customColors.Add([Color].FromArgb(component, component, component))
            Next component

            Me.colorPalette.ColorPalette = customColors
        End Sub 'UseGrayScalePalette

        ''' <summary>
        ''' Initializes the backing store for the color palette to the web safe palette.
        ''' </summary>
        Private Sub UseWebSafePalette()
            Dim customColors As New CustomColorCollection()
            ' Walks from white down to black, lowering each channel by 0x33 at a time, so each
            ' channel takes six values from FF to 00 and the result is 216 colors. When blue
            ' reaches 0, green drops one step and blue resets to FF; when green and blue are both
            ' 0, red drops one step and both reset. For example, 0xFFFF00 becomes 0xFFCCFF, and
            ' 0xFF0000 becomes 0xCCFFFF.
            Dim rgb As Integer = &HFFFFFF

            Do
                ' Color.FromArgb on a bare RGB integer would have alpha 0, so the color is wrapped
                ' to force alpha 255.
                customColors.Add([Color].FromArgb(255, [Color].FromArgb(rgb)))

                If rgb = 0 Then
                    Exit Do
                ElseIf (rgb And &HFF) = 0 Then
                    If (rgb And &HFF00) > 0 Then
                        rgb -= &H33 * &H100
                        rgb += &HFF
                    Else
                        rgb -= &H33 * &H10000
                        rgb += &HFFFF
                    End If
                Else
                    rgb -= &H33
                End If
            Loop While rgb >= 0

            Me.colorPalette.ColorPalette = customColors
        End Sub 'UseWebSafePalette

        ''' <summary>
        ''' Initializes the backing store for the color palette to the HSL palette.
        ''' </summary>
        Private Sub UseHSLPalette()
            Dim customColors As New CustomColorCollection()

            ' Hues run from 0 to 330 in steps of 30. For each hue, luminescence goes from 0 to 1,
            ' and inside that, saturation from 0 to 1, both in steps of 0.1.
            For hue As Single = 0 To 359 Step 30
                For luminescence As Single = 0 To 1.0F Step 0.1F
                    For saturation As Single = 0 To 1.0F Step 0.1F
                        customColors.Add(XPItemColor.ColorFromHLS(hue, saturation, luminescence))
                    Next saturation
                Next luminescence
            Next hue

            Me.colorPalette.ColorPalette = customColors
        End Sub 'UseHSLPalette

        ''' <summary>
        ''' Initializes the backing store for the color palette to 16 colors.
        ''' </summary>
        Private Sub UseBasicPalette()
            ' A fixed list of named colors, added in the order shown.
            Dim customColors As New CustomColorCollection()

            customColors.Add([Color].White)
            customColors.Add([Color].Yellow)
            customColors.Add([Color].Lime)
            customColors.Add([Color].Silver)
            customColors.Add([Color].Olive)
            customColors.Add([Color].Green)
            customColors.Add([Color].Teal)
            customColors.Add([Color].Blue)
            customColors.Add([Color].Magenta)
            customColors.Add([Color].Red)
            customColors.Add([Color].Gray)
            customColors.Add([Color].Navy)
            customColors.Add([Color].Purple)
            customColors.Add([Color].Maroon)
            customColors.Add([Color].Black)

            Me.colorPalette.ColorPalette = customColors
        End Sub 'UseBasicPalette

        ''' <summary>
        ''' Resets the backing store for the color palette to the standard color palette.
        ''' </summary>
        Private Sub UseDefaultPalette()
            ' Nothing makes the palette control use its own standard colors again.
            Me.colorPalette.ColorPalette = Nothing
        End Sub 'UseDefaultPalette

        ''' <summary>
        ''' An empty color clears both panels. Otherwise the RGB bytes and the hue, saturation and
        ''' brightness are formatted with the localized format strings; GetHue is in degrees and the
        ''' other two are from 0 to 1.
        ''' </summary>
        Private Sub UpdateColorInfo(color As [Color])
            If color.IsEmpty Then
                Me.sbPanelRgb.Text = String.Empty
                Me.sbPanelHLS.Text = String.Empty
            Else
                Me.sbPanelRgb.Text = String.Format(Me.RgbFormatString, color.R, color.G, color.B)
                Me.sbPanelHLS.Text = String.Format(Me.HslFormatString, color.GetHue(), color.GetSaturation(), color.GetBrightness())
            End If
        End Sub 'UpdateColorInfo

        Private Sub UpdateMousePositionInfo(imagePt As Point)
            ' InvalidPoint means the mouse is outside the bitmap, so the position panel is
            ' cleared.
            If imagePt = CustomizeDialogImageEditor.InvalidPoint Then
                Me.sbPanelLocation.Text = String.Empty
            Else
                Me.sbPanelLocation.Text = String.Format(Me.MousePosFormatString, imagePt.X, imagePt.Y)
            End If

            ' The selection size is shown whenever a selection exists, whether or not the mouse is
            ' over the image.
            Dim selRect As Rectangle = Me.imgEditor.SelectionRectangle

            If selRect.IsEmpty Then
                Me.sbPanelImageSize.Text = System.String.Empty
            Else
                Me.sbPanelImageSize.Text = String.Format(Me.SizeFormatString, selRect.Width, selRect.Height)
            End If
        End Sub 'UpdateMousePositionInfo

        ''' <summary>
        ''' Reverse of GetImageEditMode. Any mode not listed gives an empty string, which
        ''' OnEditModeChanged treats as no tool to check.
        ''' </summary>
        Private Function GetImageEditModeToolKey(editMode As ImageEditMode) As String

            Select Case editMode

                Case ImageEditMode.DrawPoint
                    Return "DrawPointTool"

                Case ImageEditMode.DrawLine
                    Return "DrawLineTool"

                Case ImageEditMode.DrawArc
                    Return "DrawArcTool"

                Case ImageEditMode.DrawBrush
                    Return "DrawBrushTool"

                Case ImageEditMode.DrawRectangleOutline
                    Return "DrawRectangleOutlineTool"

                Case ImageEditMode.DrawFilledRectangleWithOutline
                    Return "DrawFilledRectangleWithOutlineTool"

                Case ImageEditMode.DrawEllipseOutline
                    Return "DrawEllipseOutlineTool"

                Case ImageEditMode.DrawFilledEllipseWithOutline
                    Return "DrawFilledEllipseWithOutlineTool"

                Case ImageEditMode.Erase
                    Return "EraseTool"

                Case ImageEditMode.DrawAirbrush
                    Return "DrawAirbrushTool"

                Case ImageEditMode.DrawText
                    Return "DrawTextTool"

                Case ImageEditMode.DrawFilledEllipse
                    Return "DrawFilledEllipseTool"

                Case ImageEditMode.DrawFilledRectangle
                    Return "DrawFilledRectangleTool"

                Case ImageEditMode.SelectRectangle
                    Return "SelectRectangleTool"

                Case ImageEditMode.ColorSelect
                    Return "ColorSelectTool"

                Case ImageEditMode.Fill
                    Return "FillTool"

                Case ImageEditMode.EraseColor
                    Return "EraseColor"

                Case Else
                    Return String.Empty

            End Select

        End Function

        ''' <summary>
        ''' Return the <see cref="Infragistics.Win.UltraImageEditor.ImageEditMode"/> corresponding to
        ''' the specified toolbar key.
        ''' </summary>
        ''' <param name="editModeKey">The toolbar key to translate.</param>
        Private Function GetImageEditMode(editModeKey As String) As Infragistics.Win.UltraImageEditor.ImageEditMode
            ' Any unknown key falls back to DrawPoint. LoadPreviousState uses this mapping to turn
            ' the restored DrawingTool selection into an edit mode.
            Select Case editModeKey
                Case "DrawPointTool"
                    Return Infragistics.Win.UltraImageEditor.ImageEditMode.DrawPoint

                Case "DrawLineTool"
                    Return Infragistics.Win.UltraImageEditor.ImageEditMode.DrawLine

                Case "DrawArcTool"
                    Return Infragistics.Win.UltraImageEditor.ImageEditMode.DrawArc

                Case "DrawBrushTool"
                    Return Infragistics.Win.UltraImageEditor.ImageEditMode.DrawBrush

                Case "DrawRectangleOutlineTool"
                    Return Infragistics.Win.UltraImageEditor.ImageEditMode.DrawRectangleOutline

                Case "DrawFilledRectangleWithOutlineTool"
                    Return Infragistics.Win.UltraImageEditor.ImageEditMode.DrawFilledRectangleWithOutline

                Case "DrawEllipseOutlineTool"
                    Return Infragistics.Win.UltraImageEditor.ImageEditMode.DrawEllipseOutline

                Case "DrawFilledEllipseWithOutlineTool"
                    Return Infragistics.Win.UltraImageEditor.ImageEditMode.DrawFilledEllipseWithOutline

                Case "EraseTool"
                    Return Infragistics.Win.UltraImageEditor.ImageEditMode.Erase

                Case "DrawAirbrushTool"
                    Return Infragistics.Win.UltraImageEditor.ImageEditMode.DrawAirbrush

                Case "DrawTextTool"
                    Return Infragistics.Win.UltraImageEditor.ImageEditMode.DrawText

                Case "DrawFilledEllipseTool"
                    Return Infragistics.Win.UltraImageEditor.ImageEditMode.DrawFilledEllipse

                Case "DrawFilledRectangleTool"
                    Return Infragistics.Win.UltraImageEditor.ImageEditMode.DrawFilledRectangle

                Case "SelectRectangleTool"
                    Return Infragistics.Win.UltraImageEditor.ImageEditMode.SelectRectangle

                Case "ColorSelectTool"
                    Return Infragistics.Win.UltraImageEditor.ImageEditMode.ColorSelect

                Case "FillTool"
                    Return Infragistics.Win.UltraImageEditor.ImageEditMode.Fill

                Case "EraseColor"
                    Return Infragistics.Win.UltraImageEditor.ImageEditMode.EraseColor

                Case Else
                    Return Infragistics.Win.UltraImageEditor.ImageEditMode.DrawPoint
            End Select
        End Function 'GetImageEditMode

        ''' <summary>
        ''' Synchronize the tool that updates the color of the image editor and it's UI
        ''' representation.
        ''' </summary>
        Private Sub SynchronizeColors(color As [Color], colorType As Infragistics.Win.UltraImageEditor.ImageEditColorType)
            ' Reentrancy guard: setting a picker's SelectedColor or the indicator's colors raises
            ' change events whose handlers call back here, and those nested calls return at once.
            ' Finally clears the flag even if a setter throws.
            If Me.inSynchronizeColors Then
                Return
            Else
                Me.inSynchronizeColors = True

                Try
                    ' Any color type other than BackColor is treated as the foreground color.
                    If colorType = ImageEditColorType.BackColor Then
                        DirectCast(Me.tbmImageEditor.Tools("BackColor"), PopupColorPickerTool).SelectedColor = color
                        Me.imgEditor.DrawingBackColor = color
                        Me.colorIndicator.SelectedBackColor = color
                    Else
                        DirectCast(Me.tbmImageEditor.Tools("ForeColor"), PopupColorPickerTool).SelectedColor = color
                        Me.imgEditor.DrawingForeColor = color
                        Me.colorIndicator.SelectedForeColor = color
                    End If
                Finally
                    Me.inSynchronizeColors = False
                End Try
            End If
        End Sub

#Region "Toolbar Manipulations"

        ''' <summary>
        ''' Process a toolclick on one of the gradient style tools.
        ''' </summary>
        ''' <param name="tool">The tool that was clicked.</param>
        Private Sub ProcessGradientToolClick(tool As ToolBase)

            ' For the drop-down's own button, the Tag holds the key of the gradient button it
            ' currently shows, and that button's checked state is set to match the menu's.
            If (tool.Key = "GradientStyle") Then

                Dim menuTool As PopupMenuTool = TryCast(tool, PopupMenuTool)

                ' A Tag that is not a string, meaning the menu was never initialized, leaves
                ' everything unchanged.
                If (TypeOf menuTool.SharedProps.Tag Is String) Then
                    Dim selectedTool As StateButtonTool = TryCast(tool.ToolbarsManager.Tools(CStr(menuTool.SharedProps.Tag)), StateButtonTool)
                    selectedTool.Checked = menuTool.Checked
                End If
            Else
                ' Any of the other tools
                Dim buttonTool As StateButtonTool = TryCast(tool, StateButtonTool)

                Dim styleMenuTool As PopupMenuTool = TryCast(tool.ToolbarsManager.Tools("GradientStyle"), PopupMenuTool)

                ' A checked button selects its gradient style, while an unchecked one sets
                ' GradientStyle.None, turning gradients off.
                If buttonTool.Checked Then
                    Me.imgEditor.DrawingGradientStyle = Me.GetGradientStyle(tool.Key)
                Else
                    Me.imgEditor.DrawingGradientStyle = GradientStyle.None
                End If

                ' Synchronize the drop-down button's image and check state to the drop down menu.
                Me.InitializeMenuImageFromKey(styleMenuTool, buttonTool)
                ' The drop-down takes the button's checked state, so it shows checked exactly
                ' while a gradient is active.
                styleMenuTool.Checked = buttonTool.Checked
            End If
        End Sub

        ''' <summary>
        ''' Synchronize the image of a popup menu's current item with the tool in the menu's tools collection.
        ''' </summary>
        ''' <param name="menuToInitialize">The popup menu's image must be initialized.</param>
        ''' <param name="toolWithImage">The current tool from which to get the image.</param>
        Private Sub InitializeMenuImageFromKey(menuToInitialize As PopupMenuTool, toolWithImage As ToolBase)
            ' The Tag caches the key of the tool whose image is shown, so the image is resolved
            ' only when a different tool is selected.
            If Not Object.Equals(toolWithImage.Key, menuToInitialize.SharedProps.Tag) Then
                menuToInitialize.SharedProps.Tag = toolWithImage.Key

                Dim displayData As New AppearanceData()
                Dim attrData As AppearancePropFlags = AppearancePropFlags.Image
                ' Only the Image flag is requested, so displayData receives just the resolved
                ' image, which becomes the menu's small image.
                toolWithImage.ResolveAppearance(False, displayData, attrData, False, False)
                menuToInitialize.SharedProps.AppearancesSmall.Appearance.Image = displayData.Image
            End If

            ' The checked state is copied only to segmented state-button menus and only from state
            ' buttons; other menus, such as the move menu, keep their own state.
            If menuToInitialize.DropDownArrowStyle = DropDownArrowStyle.SegmentedStateButton AndAlso _
                    TypeOf toolWithImage Is StateButtonTool Then

                menuToInitialize.Checked = DirectCast(toolWithImage, StateButtonTool).Checked
            End If
        End Sub

        ''' <summary>
        ''' Get the <see cref="Infragistics.Win.GradientStyle"/> corresponding to <paramref>gradientToolKey</paramref>
        ''' </summary>
        ''' <param name="gradientToolKey">The gradient style tool key.</param>
        ''' <returns>The gradient style corresponding to the specified tool key.</returns>
        Private Function GetGradientStyle(gradientToolKey As String) As GradientStyle
            ' Any unknown key gives None; this includes the empty string LoadPreviousState passes
            ' when no gradient is selected.
            Select Case gradientToolKey
                Case "GradientHorizontal"
                    Return GradientStyle.Horizontal

                Case "GradientVertical"
                    Return GradientStyle.Vertical

                Case "GradientHorizontalBump"
                    Return GradientStyle.HorizontalBump

                Case "GradientVerticalBump"
                    Return GradientStyle.VerticalBump

                Case "GradientForwardDiagonal"
                    Return GradientStyle.ForwardDiagonal

                Case "GradientBackwardDiagonal"
                    Return GradientStyle.BackwardDiagonal

                Case "GradientCircular"
                    Return GradientStyle.Circular

                Case "GradientElliptical"
                    Return GradientStyle.Elliptical

                Case "GradientRectangular"
                    Return GradientStyle.Rectangular

                Case Else
                    Return GradientStyle.None
            End Select
        End Function

        ''' <summary>
        ''' Process the move tool clicks.
        ''' </summary>
        ''' <param name="tool">The tool that was clicked.</param>
        Private Sub ProcessMoveToolClick(tool As ToolBase)
            ' The drop-down's own button repeats the last direction stored in its Tag by calling
            ' this method once more with that tool. It then returns, so the menu is never set to
            ' show its own image.
            Select Case tool.Key
                Case "Move Image"
                    ' Drop down arrow was clicked, redirect to menu's current item
                    Dim menuKey As String = TryCast(tool.SharedProps.Tag, String)
                    If menuKey IsNot Nothing Then
                        Me.ProcessMoveToolClick(tool.ToolbarsManager.Tools(menuKey))
                    End If
                    Return

                Case "Move Up"
                    ' Each move shifts the image by one pixel; negative y moves it up and negative
                    ' x moves it left.
                    Me.imgEditor.OffsetImage(0, -1, False)

                Case "Move Down"
                    Me.imgEditor.OffsetImage(0, 1, False)

                Case "Move Left"
                    Me.imgEditor.OffsetImage(-1, 0, False)

                Case "Move Right"
                    Me.imgEditor.OffsetImage(1, 0, False)
            End Select

            ' The menu now shows the direction just used, so the next click on Move Image repeats
            ' it.
            Me.InitializeMenuImageFromKey(TryCast(tool.ToolbarsManager.Tools("Move Image"), PopupMenuTool), tool)
        End Sub

        ''' <summary>
        ''' Process tool click on rectangle and ellipse tools.
        ''' </summary>
        ''' <param name="tool"></param>
        Private Sub ProcessShapeToolClick(tool As ToolBase)
            Dim newEditMode As ImageEditMode

            Select Case tool.Key
                ' The menu's own button copies its checked state to the shape tool stored in its
                ' Tag; without a Tag nothing happens.
                Case RectangleMenuToolKey, EllipseMenuToolKey
                    Dim menuKey As String = TryCast(tool.SharedProps.Tag, String)
                    If menuKey Is Nothing Then
                        Return
                    End If

                    ' Set the state button to it's appropriate checked state based on
                    ' the popup menu tool's state.
                    DirectCast(tool.ToolbarsManager.Tools(menuKey), StateButtonTool).Checked = DirectCast(tool, PopupMenuTool).Checked

                ' A rectangle variant sets the edit mode and becomes the tool the rectangle menu
                ' shows.
                Case "DrawRectangleOutlineTool", "DrawFilledRectangleWithOutlineTool", "DrawFilledRectangleTool"
                    newEditMode = Me.GetImageEditMode(tool.Key)

                    If newEditMode <> Me.imgEditor.EditMode Then
                        Me.imgEditor.EditMode = newEditMode
                    End If

                    Me.InitializeMenuImageFromKey(TryCast(tool.ToolbarsManager.Tools(RectangleMenuToolKey), PopupMenuTool), tool)
                    Me.OnEditModeChanged()


                ' Ellipse variants follow the same steps as the rectangle variants, against the
                ' ellipse menu.
                Case "DrawEllipseOutlineTool", "DrawFilledEllipseWithOutlineTool", "DrawFilledEllipseTool"
                    newEditMode = Me.GetImageEditMode(tool.Key)

                    If newEditMode <> Me.imgEditor.EditMode Then
                        Me.imgEditor.EditMode = newEditMode
                    End If

                    Me.InitializeMenuImageFromKey(TryCast(tool.ToolbarsManager.Tools(EllipseMenuToolKey), PopupMenuTool), tool)
                    Me.OnEditModeChanged()
            End Select
        End Sub

        ''' <summary>
        ''' Respond to an edit mode change
        ''' </summary>
        Private Sub OnEditModeChanged()
            ' Finds the toolbar button for the editor's current mode; a mode with no button stops
            ' here.
            Dim currentToolKey As String = Me.GetImageEditModeToolKey(Me.imgEditor.EditMode)

            If currentToolKey = String.Empty Then
                Return
            End If
            Dim currentTool As StateButtonTool = TryCast(Me.tbmImageEditor.Tools(currentToolKey), StateButtonTool)
            ' Makes sure the current mode's button is checked, for example after a click that
            ' would have unchecked it.
            If Not currentTool.Checked Then
                currentTool.Checked = True
            End If

            ' At most one of the two shape menus ends up checked: the ellipse menu for ellipse
            ' modes, the rectangle menu for rectangle modes, and neither for any other mode.
            Select Case Me.imgEditor.EditMode
                ' Set Ellipse menu as checked
                Case ImageEditMode.DrawEllipseOutline, ImageEditMode.DrawFilledEllipse, _
                    ImageEditMode.DrawFilledEllipseWithOutline
                    DirectCast(currentTool.ToolbarsManager.Tools(EllipseMenuToolKey), PopupMenuTool).Checked = True
                    DirectCast(currentTool.ToolbarsManager.Tools(RectangleMenuToolKey), PopupMenuTool).Checked = False


                Case ImageEditMode.DrawFilledRectangle, _
                      ImageEditMode.DrawFilledRectangleWithOutline, _
                      ImageEditMode.DrawRectangleOutline
                    DirectCast(currentTool.ToolbarsManager.Tools(EllipseMenuToolKey), PopupMenuTool).Checked = False
                    DirectCast(currentTool.ToolbarsManager.Tools(RectangleMenuToolKey), PopupMenuTool).Checked = True

                Case Else
                    DirectCast(currentTool.ToolbarsManager.Tools(EllipseMenuToolKey), PopupMenuTool).Checked = False
                    DirectCast(currentTool.ToolbarsManager.Tools(RectangleMenuToolKey), PopupMenuTool).Checked = False
            End Select

            ' Show or hide text toolbar
            Me.tbmImageEditor.Toolbars("TextTools").Visible = (Me.imgEditor.EditMode = ImageEditMode.DrawText)
        End Sub

        ''' <summary>
        ''' Initialize the captions, tooltips, toolbar names, categories and title of this dialog
        ''' from the string resources.
        ''' </summary>
        Private Sub InitializeDialogStrings()
            ' Each tool's caption is replaced by the resource named from its key, for example
            ' "Move Up" becomes "CustomizeImg_Tool_Move_Up".
            Dim resourceName As String
            For Each baseTool As ToolBase In Me.tbmImageEditor.Tools
                resourceName = BuildResourceName(CustomizeDialogImageEditor.ToolCaptionPrefix, baseTool.Key)
                baseTool.SharedProps.Caption = SR.GetString(resourceName)
            Next

            ' Only the two rotate tools get tooltips set here.
            Me.tbmImageEditor.Tools("RotateRight").SharedProps.ToolTipText = SR.GetString("CustomizeImg_ToolTip_RotateRight")
            Me.tbmImageEditor.Tools("RotateLeft").SharedProps.ToolTipText = SR.GetString("CustomizeImg_ToolTip_RotateLeft")

            Me.tbmImageEditor.Toolbars("DrawingTools").Text = SR.GetString("CustomizeImg_ToolBar_Drawing_Tools")
            Me.tbmImageEditor.Toolbars("TextTools").Text = SR.GetString("CustomizeImg_ToolBar_TextTools")
            Me.tbmImageEditor.Toolbars("Main Menu").Text = SR.GetString("CustomizeImg_ToolBar_Main_Menu")

            Dim categoryResourceName As String

            For Each tool As ToolBase In Me.tbmImageEditor.Tools
                ' Each category name is mapped to its resource name the same way and replaced with
                ' the localized text.
                categoryResourceName = CustomizeDialogImageEditor.BuildResourceName(CustomizeDialogImageEditor.ToolCategoryPrefix, tool.SharedProps.Category)
                tool.SharedProps.Category = SR.GetString(categoryResourceName)
            Next

            Me.Text = SR.GetString("CustomizeImg_Title")
        End Sub 'InitializeDialogStrings

        ''' <summary>
        ''' Build the resource name for the toolkey specified in <paramref>suffix</paramref>.
        ''' </summary>
        ''' <remarks>Spaces in the toolkey are replaced with underscores.</remarks>
        ''' <param name="prefix">The prefix of the resource name.</param>
        ''' <param name="suffix">The suffix of the resource name.</param>
        ''' <returns>The resource name for <paramref>suffix</paramref>.</returns>
        Private Shared Function BuildResourceName(prefix As String, suffix As String) As String
            ' Spaces become underscores, so "Gray Scale" becomes "Gray_Scale".
            Dim resourceSubKey As String = suffix.Replace(" "c, "_"c)

            ' A Nothing or empty prefix returns just the converted key.
            If prefix Is Nothing OrElse prefix.Length = 0 Then
                Return resourceSubKey
            End If

            Return String.Format("{0}{1}", prefix, resourceSubKey)
        End Function 'BuildResourceName

        ''' <summary>
        ''' Brush sizes are 1, 3, 5 and 7 for both square and circle brushes. A Nothing tool or an
        ''' unknown key leaves the brush unchanged.
        ''' </summary>
        Private Sub ProcessBrushSizeToolClick(tool As ToolBase)
            If tool Is Nothing Then
                Return
            End If

            Select Case tool.Key
                Case "SmallSquareBrush"
                    Me.imgEditor.BrushSize = 1
                    Me.imgEditor.BrushType = Infragistics.Win.UltraImageEditor.BrushType.Square

                Case "MediumSquareBrush"
                    Me.imgEditor.BrushSize = 3
                    Me.imgEditor.BrushType = Infragistics.Win.UltraImageEditor.BrushType.Square

                Case "LargeSquareBrush"
                    Me.imgEditor.BrushSize = 5
                    Me.imgEditor.BrushType = Infragistics.Win.UltraImageEditor.BrushType.Square

                Case "XLargeSquareBrush"
                    Me.imgEditor.BrushSize = 7
                    Me.imgEditor.BrushType = Infragistics.Win.UltraImageEditor.BrushType.Square

                Case "SmallCircleBrush"
                    Me.imgEditor.BrushSize = 1
                    Me.imgEditor.BrushType = Infragistics.Win.UltraImageEditor.BrushType.Circle

                Case "MediumCircleBrush"
                    Me.imgEditor.BrushSize = 3
                    Me.imgEditor.BrushType = Infragistics.Win.UltraImageEditor.BrushType.Circle

                Case "LargeCircleBrush"
                    Me.imgEditor.BrushSize = 5
                    Me.imgEditor.BrushType = Infragistics.Win.UltraImageEditor.BrushType.Circle

                Case "XLargeCircleBrush"
                    Me.imgEditor.BrushSize = 7
                    Me.imgEditor.BrushType = Infragistics.Win.UltraImageEditor.BrushType.Circle
            End Select
        End Sub 'ProcessBrushSizeToolClick

        ''' <summary>
        ''' Eraser sizes use the same 1, 3, 5 and 7 steps; a Nothing tool or an unknown key leaves
        ''' the size unchanged.
        ''' </summary>
        Private Sub ProcessEraserSizeToolClick(tool As ToolBase)
            If tool Is Nothing Then
                Return
            End If

            Select Case tool.Key
                Case "EraseBrushSizeSmall"
                    Me.imgEditor.EraseSize = 1

                Case "EraseBrushSizeMedium"
                    Me.imgEditor.EraseSize = 3

                Case "EraseBrushSizeLarge"
                    Me.imgEditor.EraseSize = 5

                Case "EraseBrushSizeXLarge"
                    Me.imgEditor.EraseSize = 7
            End Select
        End Sub

        ''' <summary>
        ''' Load the last serialized toolbar state
        ''' </summary>
        Private Function LoadPreviousState() As Boolean

            ' The stream is rewound because SaveAsBinary in OnClosed leaves its position at the
            ' end.
            If CustomizeDialogImageEditor.previousState IsNot Nothing Then
                CustomizeDialogImageEditor.previousState.Position = 0
                Me.tbmImageEditor.LoadFromBinary(CustomizeDialogImageEditor.previousState)

                ' After the toolbar layout is loaded, each editor setting is derived again from
                ' the restored tools, so the editor matches what the toolbar shows.
                Me.SetImageEditorFont()
                Me.imgEditor.AutoFitMagnifiedView = DirectCast(Me.tbmImageEditor.Tools("ZoomFit"), StateButtonTool).Checked

                Me.imgEditor.DrawingBackColor = DirectCast(Me.tbmImageEditor.Tools("BackColor"), PopupColorPickerTool).SelectedColor
                Me.imgEditor.DrawingForeColor = DirectCast(Me.tbmImageEditor.Tools("ForeColor"), PopupColorPickerTool).SelectedColor


                Me.imgEditor.DrawPixelGrid = DirectCast(Me.tbmImageEditor.Tools("ShowGrid"), StateButtonTool).Checked
                ' Turns the restored DrawingTool selection into an edit mode through
                ' GetImageEditMode.
                Me.imgEditor.EditMode = Me.GetImageEditMode(Me.tbmImageEditor.OptionSets("DrawingTool").SelectedTool.Key)
                Me.sbMain.Visible = DirectCast(Me.tbmImageEditor.Tools("StatusBar"), StateButtonTool).Checked
                ' With no gradient selected, an empty key is passed and GetGradientStyle returns
                ' None.
                Me.imgEditor.DrawingGradientStyle = Me.GetGradientStyle(If(Me.tbmImageEditor.OptionSets("GradientStyles").SelectedTool Is Nothing, String.Empty, Me.tbmImageEditor.OptionSets("GradientStyles").SelectedTool.Key))
                ' Reapplies the palette chosen in the restored Palette option set.
                Me.SelectPalette(Me.tbmImageEditor.OptionSets("Palette").SelectedTool.Key)

                ' Restore the form size and location only if the location had previously been stored.
                If CustomizeDialogImageEditor.dialogX <> -1 Then
                    Dim dialogLocation As Point = New Point(CustomizeDialogImageEditor.dialogX, CustomizeDialogImageEditor.dialogY)
                    ' The saved location is used only if it lies within the screen that
                    ' Screen.FromPoint picks for it; otherwise the dialog goes to 0,0. The client
                    ' size is restored in both cases.
                    Dim desktopArea As Screen = Screen.FromPoint(dialogLocation)
                    If desktopArea.Bounds.Contains(dialogLocation) Then
                        Me.Location = dialogLocation
                    Else
                        Me.Location = New Point(0, 0)
                    End If
                    Me.ClientSize = New Size(CustomizeDialogImageEditor.dialogWidth, CustomizeDialogImageEditor.dialogHeight)
                End If


                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Store the toolbar state and the dialog bounds for the next time the dialog is shown.
        ''' </summary>
        Protected Overrides Sub OnClosed(e As EventArgs)
            ' The previous stream is closed before being replaced. There is one shared stream, so
            ' the state of the last dialog to close is what the next one restores.
            If CustomizeDialogImageEditor.previousState IsNot Nothing Then
                CustomizeDialogImageEditor.previousState.Close()
            End If

            CustomizeDialogImageEditor.previousState = New MemoryStream()
            Me.tbmImageEditor.SaveAsBinary(CustomizeDialogImageEditor.previousState, True)

            ' Saves location and client size so LoadPreviousState can put the next dialog in the
            ' same place and size.
            CustomizeDialogImageEditor.dialogX = Me.Location.X
            CustomizeDialogImageEditor.dialogY = Me.Location.Y
            CustomizeDialogImageEditor.dialogWidth = Me.ClientSize.Width
            CustomizeDialogImageEditor.dialogHeight = Me.ClientSize.Height

            MyBase.OnClosed(e)
        End Sub

        ''' <summary>
        ''' Keys not listed leave the current palette unchanged.
        ''' </summary>
        Private Sub SelectPalette(toolKey As String)

            Select Case toolKey
                Case "Standard"
                    Me.UseDefaultPalette()

                Case "Gray Scale"
                    Me.UseGrayScalePalette()

                Case "Web Safe Colors"
                    Me.UseWebSafePalette()

                Case "HSL Colors"
                    Me.UseHSLPalette()

                Case "16 Colors"
                    Me.UseBasicPalette()
            End Select
        End Sub 'SelectPalette

        ''' <summary>
        ''' Makes the current image the unmodified baseline with empty history, then refreshes both
        ''' buttons directly, since nothing here raises an edit event.
        ''' </summary>
        Private Sub ClearUndoStack()
            Me.imgEditor.ResetModified()
            Me.imgEditor.ClearUndoStack()

            ' Toggle the redo button
            Me.tbmImageEditor.Tools("Redo").SharedProps.Enabled = Me.imgEditor.CanRedo

            ' Toggle the undo button
            Me.tbmImageEditor.Tools("Undo").SharedProps.Enabled = Me.imgEditor.CanUndo
        End Sub 'ClearUndoStack

#End Region ' Toolbar Manipulations

#End Region ' Private Methods

#Region "Properties"

        ''' <summary>
        ''' Each read calls GetImage again; the Save Copy As command disposes the image it gets this
        ''' way after saving.
        ''' </summary>
        Public ReadOnly Property Image() As Image
            Get
                Return Me.imgEditor.GetImage()
            End Get
        End Property

        ''' <summary>
        ''' Returns whether or not the user has modified the image in this dialog.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property IsModified() As Boolean
            Get
                ' Reset by the constructors and by ClearUndoStack, so loading a file or starting a
                ' new image counts as unmodified.
                Return Me.imgEditor.Modified
            End Get
        End Property

        ''' <summary>
        ''' Each status bar format string is read from resources on every use; the RGB format gets
        ''' the three byte components.
        ''' </summary>
        Private ReadOnly Property RgbFormatString() As String
            Get
                Return SR.GetString("CustomizeImg_RgbFormat")
            End Get
        End Property

        Private ReadOnly Property HslFormatString() As String
            Get
                Return SR.GetString("CustomizeImg_HslFormat")
            End Get
        End Property

        ''' <summary>
        ''' Formatted with the pixel's x and y; the size format gets the selection's width and
        ''' height.
        ''' </summary>
        Private ReadOnly Property MousePosFormatString() As String
            Get
                Return SR.GetString("CustomizeImg_PositionFormat")
            End Get
        End Property

        Private ReadOnly Property SizeFormatString() As String
            Get
                Return SR.GetString("CustomizeImg_SizeFormat")
            End Get
        End Property

        ''' <summary>
        ''' Specifies the ToolbarStyle that will be used for the customization dialog.
        ''' </summary>
        Public Property ToolbarStyle() As ToolbarStyle
            Get
                ' Passes straight through to the toolbars manager's Style.
                Return Me.tbmImageEditor.Style
            End Get
            Set
                Me.tbmImageEditor.Style = value
            End Set
        End Property

        ''' <summary>
        ''' Returns/sets the maximum image size that may be chosen in the image size dialog.
        ''' </summary>
        Public Property MaximumImageSize() As Size
            Get
                ' Size.Empty, the default, means no maximum is passed to the New and Image Size
                ' dialogs.
                Return Me.maxImageSize
            End Get
            Set
                Me.maxImageSize = value
            End Set
        End Property

#End Region ' Properties

#Region "Fields"

        ''' <summary>
        ''' Created in the constructor and added to components, which owns it.
        ''' </summary>
        Private fontDlg As System.Windows.Forms.FontDialog

        Private maxImageSize As Size = Size.Empty
        ''' <summary>
        ''' Set only while SynchronizeColors runs, to stop color change events from re-entering it.
        ''' </summary>
        Private inSynchronizeColors As Boolean = False

        ''' <summary>
        ''' Shared by all instances: holds the toolbar layout saved by the last dialog that closed,
        ''' and is Nothing until a dialog first closes.
        ''' </summary>
        Private Shared previousState As MemoryStream
        ''' <summary>
        ''' Shared location and client size of the last closed dialog; each is 0 until OnClosed
        ''' first runs.
        ''' </summary>
        Private Shared dialogX, dialogY, dialogWidth, dialogHeight As Integer

        ''' <summary>
        ''' Sentinel for no mouse position, with both coordinates at Integer.MaxValue.
        ''' </summary>
        Private Shared ReadOnly InvalidPoint As Point = New Point(Integer.MaxValue, Integer.MaxValue)
#End Region ' Fields


    End Class 'CustomizeDialogImageEditor
End Namespace
