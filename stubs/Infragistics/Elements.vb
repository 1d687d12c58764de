' Stand-in for the control vendor's element base classes (Infragistics.Win: ButtonUIElementBase,
' ButtonWithTextUIElementBase, TextUIElementBase, TextUIElement, ImageAndTextUIElement, AdjustableUIElement,
' CheckIndicatorUIElement and the editor element shells), which are not in the code base. Written from the
' callers in Infragistics: buttons track the mouse and click, text elements draw their text, images draw plainly.
Imports System.ComponentModel
Imports System.Drawing.Text

Namespace Infragistics.Win

    ''' <summary>A clickable element: tracks mouse over/down, clicks on mouse up inside, keeps a check state when toggling.</summary>
    Partial Public MustInherit Class ButtonUIElementBase
        Inherits UIElement

        Private _buttonType As UIElementButtonType
        Private _mouseOver As Boolean
        Private _mouseDown As Boolean
        Protected buttonStateValue As UIElementButtonState
        Protected leftButtonDown As Boolean
        Private _appearance As AppearanceBase
        Private _imageRegion As ImageRegion
        Private _isDefault As Boolean
        Private _reserveDefault As Boolean
        Private _hotTracking As Boolean
        Private _checkState As CheckState = CheckState.Unchecked
        Private _threeState As Boolean

        Public Event ElementClick As UIElementEventHandler

        Protected Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

        Protected Sub New(ByVal parent As UIElement, ByVal buttonType As UIElementButtonType)
            MyBase.New(parent)
            Me._buttonType = buttonType
        End Sub

        Public Property ButtonType() As UIElementButtonType
            Get
                Return Me._buttonType
            End Get
            Set(ByVal value As UIElementButtonType)
                Me._buttonType = value
            End Set
        End Property

        Public Overridable Property ButtonState() As UIElementButtonState
            Get
                Dim s As UIElementButtonState = Me.buttonStateValue
                If Me._mouseOver Then s = s Or UIElementButtonState.MouseOver
                If Me._mouseDown Then s = s Or UIElementButtonState.MouseDown
                If Me._checkState = CheckState.Checked Then s = s Or UIElementButtonState.StateButtonDown
                If Me._checkState = CheckState.Indeterminate Then s = s Or UIElementButtonState.Indeterminate
                Return s
            End Get
            Set(ByVal value As UIElementButtonState)
                Me.buttonStateValue = value And (UIElementButtonState.Pressed Or UIElementButtonState.MouseDown Or UIElementButtonState.MouseOver)
                Me._mouseDown = (value And UIElementButtonState.MouseDown) <> 0
                Me._mouseOver = (value And UIElementButtonState.MouseOver) <> 0
                Me.InvalidateBtnStateArea()
            End Set
        End Property

        Public ReadOnly Property IsMouseDown() As Boolean
            Get
                Return Me._mouseDown
            End Get
        End Property

        Public ReadOnly Property IsMouseDownAndOver() As Boolean
            Get
                Return Me._mouseDown AndAlso Me._mouseOver
            End Get
        End Property

        Public ReadOnly Property IsStateButtonDown() As Boolean
            Get
                Return Me._checkState = CheckState.Checked
            End Get
        End Property

        Public ReadOnly Property HasCapture() As Boolean
            Get
                Dim ce As ControlUIElementBase = Me.ControlElement
                Return ce IsNot Nothing AndAlso ce.ElementWithMouseCapture Is Me
            End Get
        End Property

        Public Property IsDefaultButton() As Boolean
            Get
                Return Me._isDefault
            End Get
            Set(ByVal value As Boolean)
                Me._isDefault = value
            End Set
        End Property

        Public Property ReserveDefaultButtonArea() As Boolean
            Get
                Return Me._reserveDefault
            End Get
            Set(ByVal value As Boolean)
                Me._reserveDefault = value
            End Set
        End Property

        Public Property HotTracking() As Boolean
            Get
                Return Me._hotTracking
            End Get
            Set(ByVal value As Boolean)
                Me._hotTracking = value
            End Set
        End Property

        Public Property ImageRegion() As ImageRegion
            Get
                Return Me._imageRegion
            End Get
            Set(ByVal value As ImageRegion)
                Me._imageRegion = value
            End Set
        End Property

        Public Overrides ReadOnly Property Region() As Region
            Get
                If Me._imageRegion Is Nothing Then Return Nothing
                Return Me._imageRegion.Region
            End Get
        End Property

        ''' <summary>An appearance of the element's own, merged before the inherited one.</summary>
        Public Property Appearance() As AppearanceBase
            Get
                Return Me._appearance
            End Get
            Set(ByVal value As AppearanceBase)
                Me._appearance = value
            End Set
        End Property

        Protected Sub ResetButtonState()
            Me.buttonStateValue = UIElementButtonState.Normal
            Me.SetState(Me._mouseOver, False)
            Me.leftButtonDown = False
        End Sub

        Protected Sub ResetCaptureFlags()
            Me.leftButtonDown = False
            Me.SetState(Me._mouseOver, False)
        End Sub

        Protected Sub VerifyMouseOverButton()
            Dim c As Control = Me.Control
            If c Is Nothing OrElse Not c.IsHandleCreated Then Return
            Me.SetState(Me.Rect.Contains(c.PointToClient(Control.MousePosition)), Me._mouseDown)
        End Sub

        Protected Sub FireClickEvent()
            RaiseEvent ElementClick(Me, New UIElementEventArgs(Me))
        End Sub

        Public Overridable ReadOnly Property ButtonStyle() As UIElementButtonStyle
            Get
                Return UIElementButtonStyle.Button
            End Get
        End Property

        Public Overridable ReadOnly Property ButtonStyleResolved() As UIElementButtonStyle
            Get
                Dim s As UIElementButtonStyle = Me.ButtonStyle
                If s = UIElementButtonStyle.Default Then Return UIElementButtonStyle.Button
                Return s
            End Get
        End Property

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Return UIElementBorderStyle.None
            End Get
        End Property

        Protected Overridable ReadOnly Property DefaultBackColor() As Color
            Get
                Return SystemColors.Control
            End Get
        End Property

        Protected Overridable ReadOnly Property DefaultForeColor() As Color
            Get
                Return SystemColors.ControlText
            End Get
        End Property

        ''' <summary>Own settings first (through the parent chain), then the button's default colours.</summary>
        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If Me._appearance IsNot Nothing Then Me._appearance.MergeData(appearance, requestedProps)
            Me.InitializeDefaultAppearance(appearance, requestedProps)
            MyBase.InitAppearance(appearance, requestedProps)
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 Then
                appearance.BackColor = Me.DefaultBackColor
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If
            If (requestedProps And AppearancePropFlags.ForeColor) <> 0 Then
                appearance.ForeColor = Me.DefaultForeColor
                requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
            End If
        End Sub

        Public ReadOnly Property RectInsideButtonBorders() As Rectangle
            Get
                Return Rectangle.Inflate(Me.Rect, -2, -2)
            End Get
        End Property

        Public Overridable Property CheckState() As CheckState
            Get
                Return Me._checkState
            End Get
            Set(ByVal value As CheckState)
                If value <> Me._checkState Then
                    Me._checkState = value
                    Me.OnCheckStateChange()
                    Me.Invalidate()
                End If
            End Set
        End Property

        Public Overridable Property ThreeState() As Boolean
            Get
                Return Me._threeState
            End Get
            Set(ByVal value As Boolean)
                Me._threeState = value
            End Set
        End Property

        Public ReadOnly Property IsButtonPressed() As Boolean
            Get
                Return Me._mouseDown AndAlso Me._mouseOver
            End Get
        End Property

        Protected Overridable ReadOnly Property CanClickButton() As Boolean
            Get
                Return Me.Enabled
            End Get
        End Property

        Protected Overridable ReadOnly Property IsButtonStyleMouseActive() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overridable Sub OnButtonStateChange()
        End Sub

        Protected Overridable Sub OnCheckStateChange()
        End Sub

        Protected Overridable Sub InvalidateBtnStateArea()
            Me.Invalidate()
        End Sub

        Protected Overridable Sub ButtonKeyDown(ByVal e As KeyEventArgs)
        End Sub

        Protected Overridable Sub ButtonKeyUp(ByVal e As KeyEventArgs)
        End Sub

        ''' <summary>A click: toggles the check state of a toggle button, raises ElementClick, then OnClick.</summary>
        Protected Overridable Function ButtonClick() As Boolean
            If Not Me.CanClickButton Then Return False
            If Me._buttonType = UIElementButtonType.Toggle Then
                If Me._checkState = CheckState.Unchecked Then
                    Me.CheckState = CheckState.Checked
                ElseIf Me._checkState = CheckState.Checked AndAlso Me._threeState Then
                    Me.CheckState = CheckState.Indeterminate
                Else
                    Me.CheckState = CheckState.Unchecked
                End If
            End If
            Me.OnClick()
            Return True
        End Function

        Public Function PerformClick() As Boolean
            Return Me.ButtonClick()
        End Function

        ''' <summary>Raises ElementClick (derived elements that override OnClick call FireClickEvent themselves).</summary>
        Protected Overrides Sub OnClick()
            Me.FireClickEvent()
        End Sub

        Private Sub SetState(ByVal over As Boolean, ByVal down As Boolean)
            If over = Me._mouseOver AndAlso down = Me._mouseDown Then Return
            Me._mouseOver = over
            Me._mouseDown = down
            Me.OnButtonStateChange()
            Me.InvalidateBtnStateArea()
        End Sub

        Protected Overrides Function OnMouseDown(ByVal e As MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            If e.Button <> MouseButtons.Left OrElse Not Me.Enabled Then Return False
            Me.leftButtonDown = True
            Me.SetState(True, True)
            captureMouseForElement = Me
            Return True
        End Function

        Protected Overrides Function OnMouseUp(ByVal e As MouseEventArgs) As Boolean
            Dim wasDown As Boolean = Me._mouseDown
            Dim inside As Boolean = Me.Rect.Contains(e.X, e.Y)
            Me.SetState(inside, False)
            If wasDown AndAlso inside AndAlso e.Button = MouseButtons.Left Then
                Me.ButtonClick()
                Me.leftButtonDown = False
                Return True
            End If
            Me.leftButtonDown = False
            Return wasDown
        End Function

        Protected Overrides Sub OnMouseEnter()
            Me.SetState(True, Me._mouseDown)
        End Sub

        Protected Overrides Sub OnMouseLeave()
            Me.SetState(False, Me._mouseDown)
        End Sub

        Protected Overrides Sub OnCaptureAborted()
            Me.SetState(Me._mouseOver, False)
        End Sub

        Protected Overrides Sub DrawBorders(ByRef drawParams As UIElementDrawParams)
            drawParams.DrawButtonBorders(Me.ButtonStyleResolved, Me.ButtonState, Me.Rect)
        End Sub
    End Class

    ''' <summary>A button element that carries text.</summary>
    Public MustInherit Class ButtonWithTextUIElementBase
        Inherits ButtonUIElementBase

        Private _text As String = String.Empty
        Protected textElement As TextUIElement

        Protected Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

        Public Overridable Property Text() As String
            Get
                Return Me._text
            End Get
            Set(ByVal value As String)
                Me._text = If(value, String.Empty)
                Me.DirtyChildElements()
            End Set
        End Property

        Public Overridable ReadOnly Property TextRect() As Rectangle
            Get
                Return Me.RectInsideButtonBorders
            End Get
        End Property

        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            If Me.textElement Is Nothing Then DrawUtility.DrawText(drawParams, Me.Text, Me.TextRect, False, False, False, System.Drawing.Text.HotkeyPrefix.Show, Me.Enabled)
        End Sub
    End Class

    ''' <summary>An element that draws a string with its resolved appearance.</summary>
    Partial Public MustInherit Class TextUIElementBase
        Inherits UIElement

        Private _multiLine As Boolean
        Private _wrapText As Boolean = True
        Private _vertical As Boolean
        Private _padding As Size
        Private _hotkeyPrefix As HotkeyPrefix = HotkeyPrefix.None

        Protected Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

        Public MustOverride Property Text() As String

        Public Overridable Property MultiLine() As Boolean
            Get
                Return Me._multiLine
            End Get
            Set(ByVal value As Boolean)
                Me._multiLine = value
            End Set
        End Property

        Public Overridable Property WrapText() As Boolean
            Get
                Return Me._wrapText
            End Get
            Set(ByVal value As Boolean)
                Me._wrapText = value
            End Set
        End Property

        Public Overridable Property Vertical() As Boolean
            Get
                Return Me._vertical
            End Get
            Set(ByVal value As Boolean)
                Me._vertical = value
            End Set
        End Property

        Public Overridable Property Padding() As Size
            Get
                Return Me._padding
            End Get
            Set(ByVal value As Size)
                Me._padding = value
            End Set
        End Property

        Public Overridable Property HotkeyPrefix() As HotkeyPrefix
            Get
                Return Me._hotkeyPrefix
            End Get
            Set(ByVal value As HotkeyPrefix)
                Me._hotkeyPrefix = value
            End Set
        End Property

        Public Overridable ReadOnly Property TextRect() As Rectangle
            Get
                Dim r As Rectangle = Rectangle.Inflate(Me.RectInsideBorders, -Me.Padding.Width, -Me.Padding.Height)
                Me.AdjustTextDisplayRect(r)
                Return r
            End Get
        End Property

        Protected Overridable Sub AdjustTextDisplayRect(ByRef displayRect As Rectangle)
        End Sub

        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            DrawUtility.DrawText(drawParams, Me.Text, Me.TextRect, Me.MultiLine, Me.WrapText, Me.Vertical, Me.HotkeyPrefix, Me.Enabled)
        End Sub
    End Class

    ''' <summary>A text element holding its own text.</summary>
    Partial Public Class TextUIElement
        Inherits TextUIElementBase

        Private _text As String
        Public FocusableMouseButtons As MouseButtons

        Public ReadOnly Property TextArea() As Rectangle
            Get
                Return Me.TextRect
            End Get
        End Property

        Public Sub New(ByVal parent As UIElement, ByVal text As String)
            MyBase.New(parent)
            Me._text = text
        End Sub

        Public Overrides Property Text() As String
            Get
                Return If(Me._text, String.Empty)
            End Get
            Set(ByVal value As String)
                If value <> Me._text Then
                    Me._text = value
                    Me.Invalidate()
                End If
            End Set
        End Property
    End Class

    ''' <summary>An element that lays out and draws an image and a text, as its provider says.</summary>
    Partial Public Class ImageAndTextUIElement
        Inherits UIElement

        Private _provider As IUIElementImageAndTextProvider
        Private _drawsBackColor As Boolean = True
        Private _drawsImageBackground As Boolean = True
        Private _imageElement As ImageUIElement
        Private _textElement As TextUIElement

        Public Sub New(ByVal provider As IUIElementImageAndTextProvider, ByVal parent As UIElement)
            MyBase.New(parent)
            Me._provider = provider
        End Sub

        ''' <summary>For elements that are their own provider.</summary>
        Protected Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

        Public Sub InitProvider(ByVal provider As IUIElementImageAndTextProvider)
            Me._provider = provider
        End Sub

        Protected Overridable ReadOnly Property Provider() As IUIElementImageAndTextProvider
            Get
                If Me._provider Is Nothing Then Return TryCast(Me, IUIElementImageAndTextProvider)
                Return Me._provider
            End Get
        End Property

        Public Property DrawsBackColor() As Boolean
            Get
                Return Me._drawsBackColor
            End Get
            Set(ByVal value As Boolean)
                Me._drawsBackColor = value
            End Set
        End Property

        Public Shadows Property DrawsImageBackground() As Boolean
            Get
                Return Me._drawsImageBackground
            End Get
            Set(ByVal value As Boolean)
                Me._drawsImageBackground = value
            End Set
        End Property

        Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
            If Me._drawsBackColor Then MyBase.DrawBackColor(drawParams)
        End Sub

        ''' <summary>The image part: an image element placed where the image is drawn.</summary>
        Public ReadOnly Property ImageElement() As ImageUIElement
            Get
                If Me._imageElement Is Nothing Then Me._imageElement = New ImageUIElement(Me, Nothing)
                Dim imageRect, textRect As Rectangle
                Me.GetImageAndTextRects(imageRect, textRect)
                Me._imageElement.Rect = imageRect
                Return Me._imageElement
            End Get
        End Property

        ''' <summary>The text part: a text element placed where the text is drawn.</summary>
        Public ReadOnly Property TextElement() As TextUIElement
            Get
                Dim p As IUIElementImageAndTextProvider = Me.Provider
                If Me._textElement Is Nothing Then Me._textElement = New TextUIElement(Me, Nothing)
                Me._textElement.Text = If(p Is Nothing, String.Empty, p.GetText(Me))
                Dim imageRect, textRect As Rectangle
                Me.GetImageAndTextRects(imageRect, textRect)
                Me._textElement.Rect = textRect
                Return Me._textElement
            End Get
        End Property

        ''' <summary>The size a text needs in the control's font and the appearance's font.</summary>
        Public Shared Function CalculateTextSize(ByVal text As String, ByVal formatFlags As StringFormatFlags, ByVal vertical As Boolean, ByVal control As Control, ByVal appData As AppearanceData) As Size
            Return CalculateTextSize(text, formatFlags, vertical, control, appData, Nothing)
        End Function

        Public Delegate Function MeasureStringCallback(ByVal graphics As Graphics, ByVal font As Font, ByVal format As StringFormat, ByVal text As String) As Size

        Public Shared Function CalculateTextSize(ByVal text As String, ByVal formatFlags As StringFormatFlags, ByVal vertical As Boolean, ByVal control As Control, ByVal appData As AppearanceData, ByVal measure As MeasureStringCallback) As Size
            If String.IsNullOrEmpty(text) Then Return Size.Empty
            Dim baseFont As Font = If(control Is Nothing, Control.DefaultFont, control.Font)
            Dim font As Font = appData.CreateFont(baseFont)
            Using bmp As New Bitmap(1, 1)
                Using g As Graphics = Graphics.FromImage(bmp)
                    Using sf As New StringFormat(formatFlags)
                        If vertical Then sf.FormatFlags = sf.FormatFlags Or StringFormatFlags.DirectionVertical
                        Dim sz As SizeF = If(measure Is Nothing, g.MeasureString(text, If(font, baseFont), PointF.Empty, sf), CType(measure(g, If(font, baseFont), sf, text), SizeF))
                        If font IsNot Nothing Then font.Dispose()
                        Return Size.Ceiling(sz)
                    End Using
                End Using
            End Using
        End Function

        ''' <summary>The size of image and text side by side (or stacked), with paddings and border.</summary>
        Public Shared Function CalculateImageAndTextSize(ByVal imageSize As Size, ByVal textSize As Size, ByVal imagePadding As Size, ByVal textPadding As Size, ByVal padding As Size, ByVal vertical As Boolean, ByVal borderStyle As UIElementBorderStyle, ByVal sides As Border3DSide, ByVal alignment As ContentAlignment) As Size
            Dim iw As Integer = If(imageSize.IsEmpty, 0, imageSize.Width + imagePadding.Width * 2)
            Dim ih As Integer = If(imageSize.IsEmpty, 0, imageSize.Height + imagePadding.Height * 2)
            Dim tw As Integer = If(textSize.IsEmpty, 0, textSize.Width + textPadding.Width * 2)
            Dim th As Integer = If(textSize.IsEmpty, 0, textSize.Height + textPadding.Height * 2)
            Dim b As UIElementBorderWidths = DrawUtility.CalculateBorderWidths(borderStyle, sides, Nothing)
            Dim w, h As Integer
            If vertical Then
                w = Math.Max(iw, tw) : h = ih + th
            Else
                w = iw + tw : h = Math.Max(ih, th)
            End If
            Return New Size(w + padding.Width * 2 + b.Left + b.Right, h + padding.Height * 2 + b.Top + b.Bottom)
        End Function

        ''' <summary>Splits the inner rectangle between image and text according to the text placement.</summary>
        Protected Sub GetImageAndTextRects(ByRef imageRect As Rectangle, ByRef textRect As Rectangle)
            Dim p As IUIElementImageAndTextProvider = Me.Provider
            Dim inner As Rectangle = Me.RectInsideBorders
            If p Is Nothing Then
                imageRect = Rectangle.Empty
                textRect = inner
                Return
            End If
            Dim pad As Size = p.GetPadding(Me)
            inner.Inflate(-pad.Width, -pad.Height)
            Dim img As Image = p.GetImage(Me)
            Dim imgSize As Size = If(img Is Nothing, Size.Empty, p.GetScaledImageSize(Me))
            If img IsNot Nothing AndAlso imgSize.IsEmpty Then imgSize = img.Size
            Dim imgPad As Size = If(img Is Nothing, Size.Empty, p.GetImagePadding(Me))
            Dim text As String = p.GetText(Me)
            Dim placement As TextPlacement = If(p.UseTextPlacement(Me), p.GetTextPlacement(Me), TextPlacement.RightOfImage)
            Dim iw As Integer = If(img Is Nothing, 0, imgSize.Width + imgPad.Width * 2)
            Dim ih As Integer = If(img Is Nothing, 0, imgSize.Height + imgPad.Height * 2)
            If String.IsNullOrEmpty(text) Then
                imageRect = New Rectangle(inner.X + (inner.Width - imgSize.Width) \ 2, inner.Y + (inner.Height - imgSize.Height) \ 2, imgSize.Width, imgSize.Height)
                textRect = Rectangle.Empty
            Else
                Select Case placement
                    Case TextPlacement.LeftOfImage
                        imageRect = New Rectangle(inner.Right - iw + imgPad.Width, inner.Y + (inner.Height - imgSize.Height) \ 2, imgSize.Width, imgSize.Height)
                        textRect = New Rectangle(inner.X, inner.Y, inner.Width - iw, inner.Height)
                    Case TextPlacement.AboveImage
                        imageRect = New Rectangle(inner.X + (inner.Width - imgSize.Width) \ 2, inner.Bottom - ih + imgPad.Height, imgSize.Width, imgSize.Height)
                        textRect = New Rectangle(inner.X, inner.Y, inner.Width, inner.Height - ih)
                    Case TextPlacement.BelowImage
                        imageRect = New Rectangle(inner.X + (inner.Width - imgSize.Width) \ 2, inner.Y + imgPad.Height, imgSize.Width, imgSize.Height)
                        textRect = New Rectangle(inner.X, inner.Y + ih, inner.Width, inner.Height - ih)
                    Case Else
                        imageRect = New Rectangle(inner.X + imgPad.Width, inner.Y + (inner.Height - imgSize.Height) \ 2, imgSize.Width, imgSize.Height)
                        textRect = New Rectangle(inner.X + iw, inner.Y, inner.Width - iw, inner.Height)
                End Select
                Dim tp As Size = p.GetTextPadding(Me)
                textRect.Inflate(-tp.Width, -tp.Height)
            End If
            p.AdjustImageDisplayRect(Me, imageRect)
            p.AdjustTextDisplayRect(Me, textRect)
        End Sub

        Protected Overrides Sub DrawImage(ByRef drawParams As UIElementDrawParams)
            Dim p As IUIElementImageAndTextProvider = Me.Provider
            If p Is Nothing Then Return
            Dim img As Image = p.GetImage(Me)
            If img Is Nothing Then Return
            Dim imageRect, textRect As Rectangle
            Me.GetImageAndTextRects(imageRect, textRect)
            If Me.Enabled Then
                drawParams.Graphics.DrawImage(img, imageRect)
            Else
                ControlPaint.DrawImageDisabled(drawParams.Graphics, img, imageRect.X, imageRect.Y, drawParams.AppearanceData.BackColor)
            End If
        End Sub

        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            Dim p As IUIElementImageAndTextProvider = Me.Provider
            If p Is Nothing Then Return
            Dim imageRect, textRect As Rectangle
            Me.GetImageAndTextRects(imageRect, textRect)
            DrawUtility.DrawText(drawParams, p.GetText(Me), textRect, p.IsMultiLine(Me), p.WrapText(Me), p.IsVertical(Me), p.HotkeyPrefix(Me), Me.Enabled)
        End Sub
    End Class

    ''' <summary>The range an adjustable element may be dragged within.</summary>
    Public Structure UIElementAdjustmentRangeParams
        Public maxDeltaLeft As Integer
        Public maxDeltaRight As Integer
        Public maxDeltaUp As Integer
        Public maxDeltaDown As Integer
        Public upDownAdjustmentBar As Rectangle
        Public leftRightAdjustmentBar As Rectangle
    End Structure

    ''' <summary>An element the user drags to resize (splitters): mouse down starts, moves are clamped, mouse up applies.</summary>
    Partial Public MustInherit Class AdjustableUIElement
        Inherits UIElement

        Private ReadOnly _leftRight As Boolean
        Private ReadOnly _upDown As Boolean
        Private _dragStart As Point
        Private _dragging As Boolean
        Private _range As UIElementAdjustmentRangeParams

        Protected Sub New(ByVal parent As UIElement, ByVal supportsLeftRightAdjustments As Boolean, ByVal supportsUpDownAdjustments As Boolean)
            MyBase.New(parent)
            Me._leftRight = supportsLeftRightAdjustments
            Me._upDown = supportsUpDownAdjustments
        End Sub

        Public ReadOnly Property SupportsLeftRightAdjustments() As Boolean
            Get
                Return Me._leftRight
            End Get
        End Property

        Public ReadOnly Property SupportsUpDownAdjustments() As Boolean
            Get
                Return Me._upDown
            End Get
        End Property

        Protected Overridable Sub OnElementAdjusted(ByVal delta As Point)
        End Sub

        Public Overridable Function SupportsLeftRightAdjustmentsFromPoint(ByVal point As Point) As Boolean
            Return Me._leftRight
        End Function

        Public Overridable Function SupportsUpDownAdjustmentsFromPoint(ByVal point As Point) As Boolean
            Return Me._upDown
        End Function

        ''' <summary>The resize border: within three pixels of the right border (left-right sizing) or the bottom border (up-down sizing).</summary>
        Public Overrides Function PointInAdjustableArea(ByVal point As Point) As Boolean
            If Not Me.Rect.Contains(point) Then Return False
            Return (Me.SupportsLeftRightAdjustmentsFromPoint(point) AndAlso point.X >= Me.Rect.Right - 3) OrElse _
                (Me.SupportsUpDownAdjustmentsFromPoint(point) AndAlso point.Y >= Me.Rect.Bottom - 3)
        End Function

        Public Overridable Function GetAdjustableCursor(ByVal point As Point) As Cursor
            If Me.SupportsLeftRightAdjustmentsFromPoint(point) Then Return Cursors.VSplit
            If Me.SupportsUpDownAdjustmentsFromPoint(point) Then Return Cursors.HSplit
            Return Nothing
        End Function

        Public Overrides ReadOnly Property Cursor() As Cursor
            Get
                Return Me.GetAdjustableCursor(Me.Rect.Location)
            End Get
        End Property

        Public Overridable Sub GetAdjustmentRange(ByVal point As Point, <System.Runtime.InteropServices.Out()> ByRef range As UIElementAdjustmentRangeParams)
            range = New UIElementAdjustmentRangeParams()
        End Sub

        Public Overridable Sub ApplyAdjustment(ByVal delta As Point)
        End Sub

        Protected Overrides Function OnMouseDown(ByVal e As MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            ' A press outside the adjustable area is left to the element's parents.
            If e.Button <> MouseButtons.Left OrElse Not adjustableArea Then Return False
            Me._dragStart = New Point(e.X, e.Y)
            Me.GetAdjustmentRange(Me._dragStart, Me._range)
            Me._dragging = True
            captureMouseForElement = Me
            Me.OnMouseDragBegin(e.X, e.Y)
            Return True
        End Function

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            If Me._dragging Then Me.OnMouseDragMove(e.X, e.Y)
        End Sub

        Protected Overrides Function OnMouseUp(ByVal e As MouseEventArgs) As Boolean
            If Not Me._dragging Then Return False
            Me._dragging = False
            Dim dx As Integer = If(Me._leftRight, Math.Max(Me._range.maxDeltaLeft, Math.Min(Me._range.maxDeltaRight, e.X - Me._dragStart.X)), 0)
            Dim dy As Integer = If(Me._upDown, Math.Max(Me._range.maxDeltaUp, Math.Min(Me._range.maxDeltaDown, e.Y - Me._dragStart.Y)), 0)
            Me.OnMouseDragEnd(False)
            If dx <> 0 OrElse dy <> 0 Then Me.ApplyAdjustment(New Point(dx, dy))
            Return True
        End Function

        Protected Overrides Sub OnCaptureAborted()
            If Me._dragging Then
                Me._dragging = False
                Me.OnMouseDragEnd(True)
            End If
        End Sub
    End Class

    ''' <summary>The check box glyph of a check box element; takes its state from its source.</summary>
    Public Class CheckIndicatorUIElement
        Inherits UIElement

        Private ReadOnly _source As IButtonDrawStateSource
        Private _threeState As Boolean

        Public Sub New(ByVal parent As UIElement, ByVal source As IButtonDrawStateSource)
            MyBase.New(parent)
            Me._source = source
        End Sub

        Public Property ThreeState() As Boolean
            Get
                Return Me._threeState
            End Get
            Set(ByVal value As Boolean)
                Me._threeState = value
            End Set
        End Property

        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            Dim state As ButtonState = ButtonState.Normal
            If Me._source IsNot Nothing Then
                If Me._source.CheckState = CheckState.Checked Then state = state Or ButtonState.Checked
                If Me._source.CheckState = CheckState.Indeterminate Then state = state Or ButtonState.Checked Or ButtonState.Inactive
            End If
            If Not Me.Enabled Then state = state Or ButtonState.Inactive
            If Me.Rect.Width > 0 AndAlso Me.Rect.Height > 0 Then ControlPaint.DrawCheckBox(drawParams.Graphics, Me.Rect, state)
        End Sub
    End Class

End Namespace
