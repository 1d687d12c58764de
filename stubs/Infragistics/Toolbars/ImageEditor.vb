' Stand-in for the control vendor's image editor controls (Infragistics.Win.UltraImageEditor), which are not in the
' code base: the toolbars' image editing dialog (CustomizeDialogImageEditor) puts an image editor, a color palette and
' a selected color indicator on its form. Written from that dialog. The image editor is a plain editor of a bitmap:
' it shows the image magnified, sets pixels with the foreground color where it is clicked, and does the whole-image
' commands (flip, rotate, invert, clipboard, undo) on the bitmap.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraImageEditor

    Public Enum ImageEditMode
        DrawPoint
        DrawLine
        DrawRectangleOutline
        DrawFilledRectangle
        DrawFilledRectangleWithOutline
        DrawEllipseOutline
        DrawFilledEllipse
        DrawFilledEllipseWithOutline
        DrawArc
        DrawBrush
        DrawAirbrush
        DrawText
        Fill
        [Erase]
        EraseColor
        ColorSelect
        SelectRectangle
    End Enum

    Public Enum ImageEditColorType
        ForeColor
        BackColor
    End Enum

    Public Enum BrushType
        Circle
        Square
    End Enum

    Public Class ImageEventArgs
        Inherits EventArgs
        Private ReadOnly _image As Image
        Public Sub New(ByVal image As Image)
            Me._image = image
        End Sub
        Public ReadOnly Property Image() As Image
            Get
                Return Me._image
            End Get
        End Property
    End Class

    Public Class AfterImageEditedEventArgs
        Inherits ImageEventArgs
        Public Sub New(ByVal image As Image)
            MyBase.New(image)
        End Sub
    End Class

    Public Class DuringImageEditEventArgs
        Inherits ImageEventArgs
        Public Sub New(ByVal image As Image)
            MyBase.New(image)
        End Sub
    End Class

    Public Class ColorSelectedEventArgs
        Inherits EventArgs
        Private ReadOnly _color As Color
        Private ReadOnly _type As ImageEditColorType
        Public Sub New(ByVal color As Color, ByVal type As ImageEditColorType)
            Me._color = color
            Me._type = type
        End Sub
        Public ReadOnly Property Color() As Color
            Get
                Return Me._color
            End Get
        End Property
        Public ReadOnly Property Type() As ImageEditColorType
            Get
                Return Me._type
            End Get
        End Property
    End Class

    Public Class DrawingFontChangedEventArgs
        Inherits EventArgs
        Private ReadOnly _font As Font
        Public Sub New(ByVal font As Font)
            Me._font = font
        End Sub
        Public ReadOnly Property Font() As Font
            Get
                Return Me._font
            End Get
        End Property
    End Class

    Public Class MouseVirtualPositionChangedEventArgs
        Inherits EventArgs
        Private ReadOnly _x As Integer
        Private ReadOnly _y As Integer
        Private ReadOnly _isInBitmap As Boolean
        Public Sub New(ByVal x As Integer, ByVal y As Integer, ByVal isInBitmap As Boolean)
            Me._x = x
            Me._y = y
            Me._isInBitmap = isInBitmap
        End Sub
        Public ReadOnly Property X() As Integer
            Get
                Return Me._x
            End Get
        End Property
        Public ReadOnly Property Y() As Integer
            Get
                Return Me._y
            End Get
        End Property
        Public ReadOnly Property IsInBitmap() As Boolean
            Get
                Return Me._isInBitmap
            End Get
        End Property
    End Class

    Public Delegate Sub ColorSelectedEventHandler(ByVal sender As Object, ByVal e As ColorSelectedEventArgs)

    ''' <summary>Edits a bitmap shown magnified.</summary>
    <ToolboxItem(False)> _
    Public Class UltraImageEditor
        Inherits Control

        Private _bitmap As New Bitmap(16, 16)
        Private ReadOnly _undo As New Stack(Of Bitmap)()
        Private ReadOnly _redo As New Stack(Of Bitmap)()
        Private _editMode As ImageEditMode = ImageEditMode.DrawPoint
        Private _magnification As Single = 8
        Private _font As Font = Control.DefaultFont
        Private _modified As Boolean

        Public Property BrushType As BrushType = BrushType.Circle
        Public Property BrushSize As Integer = 1
        Public Property EraseSize As Integer = 1
        Public Property DrawingForeColor As Color = Color.Black
        Public Property DrawingBackColor As Color = Color.White
        Public Property DrawPixelGrid As Boolean = True
        Public Property DrawingGradientStyle As GradientStyle = GradientStyle.None
        Public Property AutoFitMagnifiedView As Boolean
        Public Property TransparentHatchColor As Color = Color.Green
        Public Property SelectionRectangle As Rectangle

        Public Event EditModeChanged As EventHandler
        Public Event MagnificationLevelChanged As EventHandler
        Public Event DrawingFontChanged As EventHandler(Of DrawingFontChangedEventArgs)
        Public Event ColorSelectColorChanged As EventHandler(Of ColorSelectedEventArgs)
        Public Event DuringImageEdit As EventHandler(Of DuringImageEditEventArgs)
        Public Event AfterImageEdited As EventHandler(Of AfterImageEditedEventArgs)
        Public Event MouseVirtualPositionChanged As EventHandler(Of MouseVirtualPositionChangedEventArgs)

        Public Sub New()
            Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
        End Sub

        Public Property EditMode() As ImageEditMode
            Get
                Return Me._editMode
            End Get
            Set(ByVal value As ImageEditMode)
                Me._editMode = value
                RaiseEvent EditModeChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property MagnificationLevel() As Single
            Get
                Return Me._magnification
            End Get
            Set(ByVal value As Single)
                Me._magnification = Math.Max(1, value)
                RaiseEvent MagnificationLevelChanged(Me, EventArgs.Empty)
                Me.Invalidate()
            End Set
        End Property

        Public Property DrawingFont() As Font
            Get
                Return Me._font
            End Get
            Set(ByVal value As Font)
                Me._font = value
                RaiseEvent DrawingFontChanged(Me, New DrawingFontChangedEventArgs(value))
            End Set
        End Property

        Public ReadOnly Property ImageSize() As Size
            Get
                Return Me._bitmap.Size
            End Get
        End Property

        Public ReadOnly Property Modified() As Boolean
            Get
                Return Me._modified
            End Get
        End Property

        Public ReadOnly Property CanUndo() As Boolean
            Get
                Return Me._undo.Count > 0
            End Get
        End Property

        Public ReadOnly Property CanRedo() As Boolean
            Get
                Return Me._redo.Count > 0
            End Get
        End Property

        Public Sub ResetModified()
            Me._modified = False
        End Sub

        Public Sub ClearUndoStack()
            Me._undo.Clear()
            Me._redo.Clear()
        End Sub

        ''' <summary>A copy of the image.</summary>
        Public Function GetImage() As Image
            Return New Bitmap(Me._bitmap)
        End Function

        Public Function GetPixel(ByVal x As Integer, ByVal y As Integer) As Color
            If x < 0 OrElse y < 0 OrElse x >= Me._bitmap.Width OrElse y >= Me._bitmap.Height Then Return Color.Empty
            Return Me._bitmap.GetPixel(x, y)
        End Function

        Public Sub SetImage(ByVal image As Image)
            Me.Edit(Sub(b) Me._bitmap = New Bitmap(image))
        End Sub

        Public Sub ClearImage(ByVal color As Color)
            Me.Edit(Sub(b)
                        Using g As Graphics = Graphics.FromImage(b)
                            g.Clear(color)
                        End Using
                    End Sub)
        End Sub

        ''' <summary>Resizes the image (stretching it when stretch, else keeping its pixels at the top left).</summary>
        Public Sub SetImageDimensions(ByVal width As Integer, ByVal height As Integer, ByVal stretch As Boolean)
            Me.Edit(Sub(b)
                        Dim sized As New Bitmap(Math.Max(1, width), Math.Max(1, height))
                        Using g As Graphics = Graphics.FromImage(sized)
                            If stretch Then
                                g.DrawImage(b, New Rectangle(0, 0, sized.Width, sized.Height))
                            Else
                                g.DrawImageUnscaled(b, 0, 0)
                            End If
                        End Using
                        Me._bitmap = sized
                    End Sub)
        End Sub

        ''' <summary>Moves the pixels by dx, dy (wrapping round when wrap).</summary>
        Public Sub OffsetImage(ByVal dx As Integer, ByVal dy As Integer, ByVal wrap As Boolean)
            Me.Edit(Sub(b)
                        Dim moved As New Bitmap(b.Width, b.Height)
                        Using g As Graphics = Graphics.FromImage(moved)
                            g.DrawImageUnscaled(b, dx, dy)
                            If wrap Then
                                g.DrawImageUnscaled(b, dx - Math.Sign(dx) * b.Width, dy - Math.Sign(dy) * b.Height)
                            End If
                        End Using
                        Me._bitmap = moved
                    End Sub)
        End Sub

        Public Sub FlipHorizontally()
            Me.Edit(Sub(b) b.RotateFlip(RotateFlipType.RotateNoneFlipX))
        End Sub

        Public Sub FlipVertically()
            Me.Edit(Sub(b) b.RotateFlip(RotateFlipType.RotateNoneFlipY))
        End Sub

        Public Sub RotateLeft()
            Me.Edit(Sub(b) b.RotateFlip(RotateFlipType.Rotate270FlipNone))
        End Sub

        Public Sub RotateRight()
            Me.Edit(Sub(b) b.RotateFlip(RotateFlipType.Rotate90FlipNone))
        End Sub

        Public Sub InvertColors()
            Me.Edit(Sub(b)
                        For y As Integer = 0 To b.Height - 1
                            For x As Integer = 0 To b.Width - 1
                                Dim c As Color = b.GetPixel(x, y)
                                b.SetPixel(x, y, Color.FromArgb(c.A, 255 - c.R, 255 - c.G, 255 - c.B))
                            Next
                        Next
                    End Sub)
        End Sub

        Public Sub CopyToClipboard()
            Clipboard.SetImage(Me._bitmap)
        End Sub

        Public Sub CutToClipboard()
            Me.CopyToClipboard()
            Me.ClearImage(Color.Transparent)
        End Sub

        Public Sub PasteFromClipboard()
            If Clipboard.ContainsImage() Then Me.SetImage(Clipboard.GetImage())
        End Sub

        Public Sub Undo()
            If Me._undo.Count = 0 Then Return
            Me._redo.Push(Me._bitmap)
            Me._bitmap = Me._undo.Pop()
            Me.AfterEdit()
        End Sub

        Public Sub Redo()
            If Me._redo.Count = 0 Then Return
            Me._undo.Push(Me._bitmap)
            Me._bitmap = Me._redo.Pop()
            Me.AfterEdit()
        End Sub

        ''' <summary>Keeps the image for undo, changes it, then raises AfterImageEdited.</summary>
        Private Sub Edit(ByVal change As Action(Of Bitmap))
            Me._undo.Push(New Bitmap(Me._bitmap))
            Me._redo.Clear()
            change(Me._bitmap)
            Me.AfterEdit()
        End Sub

        Private Sub AfterEdit()
            Me._modified = True
            Me.Invalidate()
            RaiseEvent AfterImageEdited(Me, New AfterImageEditedEventArgs(Me._bitmap))
        End Sub

        Private Function PixelAt(ByVal location As Point) As Point
            Return New Point(CInt(Math.Floor(location.X / Me._magnification)), CInt(Math.Floor(location.Y / Me._magnification)))
        End Function

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            Dim p As Point = Me.PixelAt(e.Location)
            Dim inside As Boolean = p.X >= 0 AndAlso p.Y >= 0 AndAlso p.X < Me._bitmap.Width AndAlso p.Y < Me._bitmap.Height
            RaiseEvent MouseVirtualPositionChanged(Me, New MouseVirtualPositionChangedEventArgs(p.X, p.Y, inside))
        End Sub

        ''' <summary>A click sets the pixel (draw modes), clears it (erase), or picks its color (color select).</summary>
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            Dim p As Point = Me.PixelAt(e.Location)
            If p.X < 0 OrElse p.Y < 0 OrElse p.X >= Me._bitmap.Width OrElse p.Y >= Me._bitmap.Height Then Return
            Dim useBack As Boolean = e.Button = MouseButtons.Right
            Select Case Me._editMode
                Case ImageEditMode.ColorSelect
                    Dim type As ImageEditColorType = If(useBack, ImageEditColorType.BackColor, ImageEditColorType.ForeColor)
                    Dim c As Color = Me._bitmap.GetPixel(p.X, p.Y)
                    If useBack Then Me.DrawingBackColor = c Else Me.DrawingForeColor = c
                    RaiseEvent ColorSelectColorChanged(Me, New ColorSelectedEventArgs(c, type))
                Case ImageEditMode.Erase, ImageEditMode.EraseColor
                    Me.Edit(Sub(b) b.SetPixel(p.X, p.Y, Color.Transparent))
                Case ImageEditMode.SelectRectangle
                    Me.SelectionRectangle = New Rectangle(p, New Size(1, 1))
                Case Else
                    Dim c As Color = If(useBack, Me.DrawingBackColor, Me.DrawingForeColor)
                    Me.Edit(Sub(b) b.SetPixel(p.X, p.Y, c))
                    RaiseEvent DuringImageEdit(Me, New DuringImageEditEventArgs(Me._bitmap))
            End Select
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
            e.Graphics.PixelOffsetMode = Drawing2D.PixelOffsetMode.Half
            Dim size As New Size(CInt(Me._bitmap.Width * Me._magnification), CInt(Me._bitmap.Height * Me._magnification))
            e.Graphics.DrawImage(Me._bitmap, New Rectangle(Point.Empty, size))
            If Me.DrawPixelGrid AndAlso Me._magnification >= 4 Then
                For x As Integer = 0 To Me._bitmap.Width
                    e.Graphics.DrawLine(SystemPens.ControlDark, CInt(x * Me._magnification), 0, CInt(x * Me._magnification), size.Height)
                Next
                For y As Integer = 0 To Me._bitmap.Height
                    e.Graphics.DrawLine(SystemPens.ControlDark, 0, CInt(y * Me._magnification), size.Width, CInt(y * Me._magnification))
                Next
            End If
        End Sub
    End Class

    ''' <summary>A grid of color boxes; clicking one raises ColorSelected (left: foreground, right: background).</summary>
    <ToolboxItem(False)> _
    Public Class ColorSelector
        Inherits Control

        Private _colors As New CustomColorCollection()

        Public Property AcceptsFocus As Boolean
        Public Property ColorBoxWidth As Integer = 11
        Public Property IncludeKnownColors As Boolean
        Public Property ShowToolTips As Boolean

        Public Event ColorSelected As ColorSelectedEventHandler

        Public Property ColorPalette() As CustomColorCollection
            Get
                Return Me._colors
            End Get
            Set(ByVal value As CustomColorCollection)
                Me._colors = If(value, New CustomColorCollection())
                Me.Invalidate()
            End Set
        End Property

        Private ReadOnly Property Columns() As Integer
            Get
                Return Math.Max(1, Me.ClientSize.Width \ (Me.ColorBoxWidth + 1))
            End Get
        End Property

        ''' <summary>The color of the box at the client point (Color.Empty: none).</summary>
        Public Function GetColorFromPoint(ByVal x As Integer, ByVal y As Integer) As Color
            Dim box As Integer = Me.ColorBoxWidth + 1
            Dim index As Integer = (y \ box) * Me.Columns + (x \ box)
            If x < 0 OrElse y < 0 OrElse x \ box >= Me.Columns OrElse index >= Me._colors.Count Then Return Color.Empty
            Return Me._colors(index)
        End Function

        Public Overrides Function GetPreferredSize(ByVal proposedSize As Size) As Size
            Dim box As Integer = Me.ColorBoxWidth + 1
            Dim columns As Integer = Math.Max(1, proposedSize.Width \ box)
            Return New Size(columns * box, CInt(Math.Ceiling(Me._colors.Count / columns)) * box)
        End Function

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            Dim c As Color = Me.GetColorFromPoint(e.X, e.Y)
            If c.IsEmpty Then Return
            RaiseEvent ColorSelected(Me, New ColorSelectedEventArgs(c, If(e.Button = MouseButtons.Right, ImageEditColorType.BackColor, ImageEditColorType.ForeColor)))
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim box As Integer = Me.ColorBoxWidth + 1
            For i As Integer = 0 To Me._colors.Count - 1
                Dim rect As New Rectangle((i Mod Me.Columns) * box, (i \ Me.Columns) * box, Me.ColorBoxWidth, Me.ColorBoxWidth)
                Using brush As New SolidBrush(Me._colors(i))
                    e.Graphics.FillRectangle(brush, rect)
                End Using
                e.Graphics.DrawRectangle(SystemPens.ControlDark, rect)
            Next
        End Sub
    End Class

    ''' <summary>Shows the selected foreground and background colors; clicking it swaps them.</summary>
    <ToolboxItem(False)> _
    Public Class SelectedColorIndicator
        Inherits Control

        Private _fore As Color = Color.Black
        Private _back As Color = Color.White

        Public Sub New()
            ' The dialog puts the indicator on its status bar with a transparent background.
            Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        End Sub

        Public Property MaximumArrowExtent As Integer

        Public Event SelectedForeColorChanged As EventHandler
        Public Event SelectedBackColorChanged As EventHandler
        Public Event ColorsSwitched As EventHandler

        Public Property SelectedForeColor() As Color
            Get
                Return Me._fore
            End Get
            Set(ByVal value As Color)
                Me._fore = value
                Me.Invalidate()
                RaiseEvent SelectedForeColorChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property SelectedBackColor() As Color
            Get
                Return Me._back
            End Get
            Set(ByVal value As Color)
                Me._back = value
                Me.Invalidate()
                RaiseEvent SelectedBackColorChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            MyBase.OnClick(e)
            Dim fore As Color = Me._fore
            Me._fore = Me._back
            Me._back = fore
            Me.Invalidate()
            RaiseEvent ColorsSwitched(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim size As Integer = Math.Min(Me.ClientSize.Width, Me.ClientSize.Height) * 2 \ 3
            Using brush As New SolidBrush(Me._back)
                e.Graphics.FillRectangle(brush, Me.ClientSize.Width - size, Me.ClientSize.Height - size, size - 1, size - 1)
            End Using
            Using brush As New SolidBrush(Me._fore)
                e.Graphics.FillRectangle(brush, 0, 0, size, size)
            End Using
        End Sub
    End Class

End Namespace

Namespace Infragistics.Win.UltraImageEditor

    ''' <summary>The colors of a color palette.</summary>
    Public Class CustomColorCollection
        Inherits System.Collections.ObjectModel.Collection(Of Color)
    End Class

    ''' <summary>Asks for the width and height of the image (no larger than MaximumDimensions when that is set).</summary>
    Public Class frmImageDimensions
        Inherits Form

        Private ReadOnly _width As New NumericUpDown()
        Private ReadOnly _height As New NumericUpDown()
        Private _maximum As Size

        Public Sub New(ByVal dimensions As Size)
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Me.ShowInTaskbar = False
            For Each box As NumericUpDown In New NumericUpDown() {Me._width, Me._height}
                box.Minimum = 1
                box.Maximum = 1024
                box.Dock = DockStyle.Top
                Me.Controls.Add(box)
            Next
            Me._width.Value = Math.Max(1, dimensions.Width)
            Me._height.Value = Math.Max(1, dimensions.Height)
            Dim ok As New Button()
            ok.Text = "OK"
            ok.DialogResult = DialogResult.OK
            ok.Dock = DockStyle.Bottom
            Me.AcceptButton = ok
            Me.Controls.Add(ok)
        End Sub

        Public Property MaximumDimensions() As Size
            Get
                Return Me._maximum
            End Get
            Set(ByVal value As Size)
                Me._maximum = value
                If value.Width > 0 Then Me._width.Maximum = value.Width
                If value.Height > 0 Then Me._height.Maximum = value.Height
            End Set
        End Property

        Public ReadOnly Property Dimensions() As Size
            Get
                Return New Size(CInt(Me._width.Value), CInt(Me._height.Value))
            End Get
        End Property
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinToolbars

    ''' <summary>Takes an image of the screen under a frame the user places (the frame's size is the image's).</summary>
    Friend Class ImageCaptureDialog
        Inherits Form

        Private _image As Image

        Friend Sub New(ByVal imageSize As Size)
            Me.FormBorderStyle = FormBorderStyle.SizableToolWindow
            Me.ShowInTaskbar = False
            Me.TopMost = True
            Me.Opacity = 0.5
            Me.ClientSize = imageSize
            Dim capture As New Button()
            capture.Text = "Capture"
            capture.Dock = DockStyle.Bottom
            AddHandler capture.Click, AddressOf Me.OnCapture
            Me.Controls.Add(capture)
        End Sub

        Private Sub OnCapture(ByVal sender As Object, ByVal e As EventArgs)
            Dim area As Rectangle = Me.RectangleToScreen(Me.ClientRectangle)
            Dim bitmap As New Bitmap(Math.Max(1, area.Width), Math.Max(1, area.Height))
            Me.Hide()
            Using g As Graphics = Graphics.FromImage(bitmap)
                g.CopyFromScreen(area.Location, Point.Empty, area.Size)
            End Using
            Me._image = bitmap
            Me.DialogResult = DialogResult.OK
        End Sub

        Friend ReadOnly Property Image() As Image
            Get
                Return Me._image
            End Get
        End Property
    End Class

End Namespace
