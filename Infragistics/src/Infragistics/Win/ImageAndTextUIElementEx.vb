Imports System.Drawing.Drawing2D

Namespace Infragistics.Win
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Provides additional functionality to the ImageAndTextUIElement
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Class ImageAndTextUIElementEx
        Inherits ImageAndTextUIElement
        Implements IUIElementImageAndTextProvider
        Implements IUIElementProvider

        ' Provide a way to place the text on a left or 
        ' right.
        ' Implement the IUIElementProvider GetCursor method
        ' to set cursor to null.
        ' Implement the IUIElementImageAndTextProvider interface
        ' instead of putting it on the control.
        '
        ''' <summary>
        ''' Returns or sets the object used to specify element placement
        ''' for the <see cref="ImageAndTextUIElementEx"/> element
        ''' </summary>
        ''' <seealso cref="TextPlacement"/>
        Private _textPlacement As TextPlacement
        ''' <summary>
        ''' Returns or sets the size of the image after scaling.
        ''' </summary>
        Private scaledSize As Size
        ''' <summary>
        ''' Returns or sets the image to be displayed by the <see cref="ImageAndTextUIElementEx"/>
        ''' </summary>
        Private _image As Image
        ''' <summary>
        ''' Returns or sets the padding to use when drawing the image for the <see cref="ImageAndTextUIElementEx"/>
        ''' </summary>
        Private _imagePadding As Size
        ''' <summary>
        ''' Returns or sets the <see cref="Infragistics.Win.ScaleImage"/> option used to determine when and how the image is scaled
        ''' </summary>
        Private _scaleImage As ScaleImage
        ''' <summary>
        ''' Returns or sets the text to display within the <see cref="ImageAndTextUIElementEx"/>
        ''' </summary>
        Private _text As String
        ''' <summary>
        ''' Returns or sets the HotKeyPrefix to use when rendering text
        ''' </summary>
        Private hotkey As System.Drawing.Text.HotkeyPrefix
        ''' <summary>
        ''' Returns or sets a boolean determining whether text should wrap when rendered with a word-wrap function
        ''' </summary>
        Private _wrapText As Boolean
        ''' <summary>
        ''' Returns or sets vertical text drawing option
        ''' </summary>
        Private _vertical As Boolean
        ''' <summary>
        ''' Returns or sets a multiline text drawing option
        ''' </summary>
        Private _multiLine As Boolean
        ''' <summary>
        ''' Returns or sets the padding to use when drawing the text for the <see cref="ImageAndTextUIElementEx"/>
        ''' </summary>
        Private _textPadding As Size
        ''' <summary>
        ''' Returns or sets a boolean value determining whether an image will be drawn with a shadow
        ''' </summary>
        Private _shadowImage As Boolean
        ''' <summary>
        ''' Contains the padding
        ''' </summary>
        Private _padding As Size

        ''' <summary>
        ''' Contains the value to indicate whether 3D shadow space is reserved
        ''' around a drop shadow image to ensure that any control casting the 
        ''' drop shadow is rendered over top of its underlying surface
        ''' </summary>
        Private _reserveShadowSpace As Boolean


        Private _useTextPlacement As Boolean

        Private _rotateText As Boolean


        Private _imageHAlign As HAlign
        Private _imageVAlign As VAlign
        Private _textHAlign As HAlign
        Private _textVAlign As VAlign

        Private _angle As Integer


        Private graphicsContainer As GraphicsContainer

        ''' <summary>
        ''' Returns or sets a value that determines whether the text is rotated (<b>True</b>) or the entire element is rotated including its image (<b>False</b>).
        ''' </summary>
        ''' <remarks>
        ''' This property is ignored if the <see cref="Vertical"/> property returns <b>True</b>.
        ''' </remarks>
        ''' <seealso cref="Vertical"/>
        ''' <seealso cref="Angle"/>
        ''' <seealso cref="ImageAndTextUIElementEx.UseTextPlacement"/>
        ''' <seealso cref="ImageAndTextUIElementEx.TextPlacement"/>
        Public Property RotateText() As Boolean
            Get
                Return Me._rotateText
            End Get
            Set(ByVal Value As Boolean)
                If Me._rotateText = Value Then
                    Return
                End If

                Me._rotateText = Value

                ' This is skipped while the element is drawing, so a change made from drawing code
                ' does not request another paint.
                If Not Me.IsDrawing Then
                    Me.Invalidate()
                End If
            End Set
        End Property

        Public Property UseTextPlacement() As Boolean
            Get
                Return Me._useTextPlacement
            End Get
            Set(ByVal Value As Boolean)
                If Me._useTextPlacement = Value Then
                    Return
                End If

                Me._useTextPlacement = Value

                If Not Me.IsDrawing Then
                    Me.DirtyChildElements()
                End If
            End Set
        End Property


        ''' <summary>
        ''' Returns or sets the padding to use when drawing the text and image for the <see cref="ImageAndTextUIElementEx"/>
        ''' </summary>
        Public Property Padding() As Size
            Get
                Return Me._padding
            End Get
            Set(ByVal Value As Size)
                If Me._padding = Value Then
                    Return
                End If

                Me._padding = Value

                ' Unlike most setters here, this one marks the child elements dirty even during
                ' drawing, passing Not IsDrawing instead of skipping the call. TextPlacement does
                ' the same.
                Me.DirtyChildElements(Not Me.IsDrawing)
            End Set
        End Property

        ''' <summary>
        ''' Specifies whether 3D shadow space is reserved
        ''' around a drop shadow image to ensure that any control casting the 
        ''' drop shadow is rendered over top of its underlying surface
        ''' </summary>
        Public Property ReserveShadowSpace() As Boolean
            Get
                Return Me._reserveShadowSpace
            End Get

            Set(ByVal Value As Boolean)
                If Me._reserveShadowSpace = Value Then
                    Return
                End If

                Me._reserveShadowSpace = Value

                If Not Me.IsDrawing Then
                    Me.Invalidate()
                End If
            End Set
        End Property


        ''' <summary>
        ''' Returns or sets a boolean value determining whether an image will be drawn with a shadow
        ''' </summary>
        Public Property ShadowImage() As Boolean
            Get
                Return Me._shadowImage
            End Get
            Set(ByVal Value As Boolean)
                If Me._shadowImage = Value Then
                    Return
                End If

                Me._shadowImage = Value

                If Not Me.IsDrawing Then
                    Me.DirtyChildElements(True)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns or sets the object used to specify element placement
        ''' for the <see cref="ImageAndTextUIElementEx"/> element
        ''' </summary>
        ''' <seealso cref="TextPlacement"/>
        Public Property TextPlacement() As TextPlacement
            Get
                Return Me._textPlacement
            End Get
            Set(ByVal Value As TextPlacement)
                If Me._textPlacement = Value Then
                    Return
                End If

                Me._textPlacement = Value

                Me.DirtyChildElements(Not Me.IsDrawing)
            End Set
        End Property

        ''' <summary>
        ''' Returns or sets the size of the image after scaling.
        ''' </summary>
        Public Property ScaledImageSize() As Size
            Get
                Return Me.scaledSize
            End Get
            Set(ByVal Value As Size)
                If Me.scaledSize = Value Then
                    Return
                End If

                Me.scaledSize = Value

                If Not Me.IsDrawing Then
                    Me.Invalidate()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns or sets the image to be displayed by the <see cref="ImageAndTextUIElementEx"/>
        ''' </summary>
        Public Property Image() As Image
            Get
                Return Me._image
            End Get
            Set(ByVal Value As Image)
                ' Images are compared by reference. Assigning a different Image with the same
                ' pixels counts as a change, while altering the current image in place does not.
                If Me._image Is Value Then
                    Return
                End If

                Me._image = Value

                If Not Me.IsDrawing Then
                    Me.DirtyChildElements()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns or sets the padding to use when drawing the image for the <see cref="ImageAndTextUIElementEx"/>
        ''' </summary>
        Public Property ImagePadding() As Size
            Get
                Return Me._imagePadding
            End Get
            Set(ByVal Value As Size)
                If Me._imagePadding = Value Then
                    Return
                End If

                Me._imagePadding = Value

                If Not Me.IsDrawing Then
                    Me.Invalidate()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns or sets the <see cref="Infragistics.Win.ScaleImage"/> option used to determine when and how the image is scaled
        ''' </summary>
        Public Property ScaleImage() As ScaleImage
            Get
                Return Me._scaleImage
            End Get
            Set(ByVal Value As ScaleImage)
                If Me._scaleImage = Value Then
                    Return
                End If

                Me._scaleImage = Value

                If Not Me.IsDrawing Then
                    Me.Invalidate()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns or sets the text to display within the <see cref="ImageAndTextUIElementEx"/>
        ''' </summary>
        Public Property Text() As String
            Get
                Return Me._text
            End Get
            Set(ByVal Value As String)
                ' The shared String.Equals accepts Nothing. Nothing and an empty string count as
                ' different, so switching between them invalidates the element.
                If String.Equals(Me._text, Value) Then
                    Return
                End If

                Me._text = Value

                ' Text, the paddings, scaling, hotkey prefix, MultiLine, Vertical and WrapText
                ' only invalidate. Image, UseTextPlacement, the alignments, Angle, ShadowImage,
                ' Padding and TextPlacement mark the child elements dirty instead.
                If Not Me.IsDrawing Then
                    Me.Invalidate()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns or sets the padding to use when drawing the text for the <see cref="ImageAndTextUIElementEx"/>
        ''' </summary>
        Public Property TextPadding() As Size
            Get
                Return Me._textPadding
            End Get
            Set(ByVal Value As Size)
                If Me._textPadding = Value Then
                    Return
                End If

                Me._textPadding = Value

                If Not Me.IsDrawing Then
                    Me.Invalidate()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns or sets the HotKeyPrefix to use when rendering text
        ''' </summary>
        Public Property HotkeyPrefix() As System.Drawing.Text.HotkeyPrefix
            Get
                Return Me.hotkey
            End Get
            Set(ByVal Value As System.Drawing.Text.HotkeyPrefix)
                If Me.hotkey = Value Then
                    Return
                End If

                Me.hotkey = Value

                If Not Me.IsDrawing Then
                    Me.Invalidate()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns or sets a multiline text drawing option
        ''' </summary>
        Public Property MultiLine() As Boolean
            Get
                Return Me._multiLine
            End Get
            Set(ByVal Value As Boolean)
                If Me._multiLine = Value Then
                    Return
                End If

                Me._multiLine = Value

                If Not Me.IsDrawing Then
                    Me.Invalidate()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns or sets vertical text drawing option
        ''' </summary>
        Public Property Vertical() As Boolean
            Get
                Return Me._vertical
            End Get
            Set(ByVal Value As Boolean)
                If Me._vertical = Value Then
                    Return
                End If

                Me._vertical = Value

                If Not Me.IsDrawing Then
                    Me.Invalidate()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns or sets a boolean determining whether text should wrap when rendered with a word-wrap function
        ''' </summary>
        Public Property WrapText() As Boolean
            Get
                Return Me._wrapText
            End Get
            Set(ByVal Value As Boolean)
                If Me._wrapText = Value Then
                    Return
                End If

                Me._wrapText = Value

                If Not Me.IsDrawing Then
                    Me.Invalidate()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns or sets the horizontal alignment of the image part of the element
        ''' </summary>
        Public Property ImageHAlign() As HAlign
            Get
                Return Me._imageHAlign
            End Get
            Set(ByVal value As HAlign)
                If value = Me._imageHAlign Then
                    Return
                End If

                Me._imageHAlign = value

                If Not Me.IsDrawing Then
                    Me.DirtyChildElements(True)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns or sets the vertical alignment of the image part of the element
        ''' </summary>
        Public Property ImageVAlign() As VAlign
            Get
                Return Me._imageVAlign
            End Get
            Set(ByVal value As VAlign)
                If value = Me._imageVAlign Then
                    Return
                End If

                Me._imageVAlign = value

                If Not Me.IsDrawing Then
                    Me.DirtyChildElements(True)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns or sets the horizontal alignment of the text part of the element
        ''' </summary>
        Public Property TextHAlign() As HAlign
            Get
                Return Me._textHAlign
            End Get
            Set(ByVal value As HAlign)
                If value = Me._textHAlign Then
                    Return
                End If

                Me._textHAlign = value

                If Not Me.IsDrawing Then
                    Me.DirtyChildElements(True)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns or sets the vertical alignment of the text part of the element
        ''' </summary>
        Public Property TextVAlign() As VAlign
            Get
                Return Me._textVAlign
            End Get
            Set(ByVal value As VAlign)
                If value = Me._textVAlign Then
                    Return
                End If

                Me._textVAlign = value

                If Not Me.IsDrawing Then
                    Me.DirtyChildElements(True)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns or sets the angle at which the text is drawn.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The property is ignored if the <see cref="Vertical"/>
        ''' property is set to true. If the <see cref="RotateText"/> property is
        ''' set to <b>False</b>, the entire element  - image and text, including
        ''' any aspect of the border, shadow or background is rotated.</p>
        ''' </remarks>
        Public Property Angle() As Integer
            Get
                Return Me._angle
            End Get
            Set(ByVal value As Integer)
                If value = Me._angle Then
                    Return
                End If

                ' The stored angle is always in the range 0 to 359. For example, 450 becomes 90,
                ' and 360 becomes 0, which turns rotation off. The equality test above uses the
                ' raw value, so setting 450 while 90 is stored still passes it and dirties the
                ' children again.
                Me._angle = ((value Mod 360) + 360) Mod 360

                If Not Me.IsDrawing Then
                    Me.DirtyChildElements(True)
                End If
            End Set
        End Property

        Private Function IUIElementProvider_GetBorderSides(ByVal element As UIElement) As System.Windows.Forms.Border3DSide Implements IUIElementProvider.GetBorderSides
            ' Every side, including Middle, is reported here, but the border style returned below
            ' is None.
            Return System.Windows.Forms.Border3DSide.Left Or System.Windows.Forms.Border3DSide.Right Or System.Windows.Forms.Border3DSide.Top Or System.Windows.Forms.Border3DSide.Bottom Or System.Windows.Forms.Border3DSide.Middle
        End Function

        Private Function IUIElementProvider_GetBorderStyle(ByVal element As UIElement) As UIElementBorderStyle Implements IUIElementProvider.GetBorderStyle
            Return UIElementBorderStyle.None
        End Function

        Private Function IUIElementProvider_GetCursor(ByVal element As UIElement) As System.Windows.Forms.Cursor Implements IUIElementProvider.GetCursor
            Return Nothing
        End Function

        Private Sub IUIElementProvider_InitElementAppearance(ByVal element As UIElement, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags) Implements IUIElementProvider.InitElementAppearance
            ' Each alignment is filled only when the appearance has not already set it and the
            ' caller requested it. This means explicit appearance settings take precedence over
            ' the alignment properties of this element. Clearing the requested flag marks the
            ' value as resolved, so later resolution does not replace it.
            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.ImageHAlign) AndAlso _
                (requestedProps And AppearancePropFlags.ImageHAlign) <> 0 Then
                appearance.ImageHAlign = Me.ImageHAlign
                requestedProps = requestedProps And Not AppearancePropFlags.ImageHAlign
            End If

            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.ImageVAlign) AndAlso _
                (requestedProps And AppearancePropFlags.ImageVAlign) <> 0 Then
                appearance.ImageVAlign = Me.ImageVAlign
                requestedProps = requestedProps And Not AppearancePropFlags.ImageVAlign
            End If

            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) AndAlso _
                (requestedProps And AppearancePropFlags.TextHAlign) <> 0 Then
                appearance.TextHAlign = Me.TextHAlign
                requestedProps = requestedProps And Not AppearancePropFlags.TextHAlign
            End If

            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) AndAlso _
                (requestedProps And AppearancePropFlags.TextVAlign) <> 0 Then
                appearance.TextVAlign = Me.TextVAlign
                requestedProps = requestedProps And Not AppearancePropFlags.TextVAlign
            End If
        End Sub

#Region "IUIElementImageAndTextProvider Members"

        Private Function IUIElementImageAndTextProvider_ReserveShadowSpace(ByVal element As ImageAndTextUIElement) As Boolean Implements IUIElementImageAndTextProvider.ReserveShadowSpace
            Return Me._reserveShadowSpace
        End Function

        Private Function IUIElementImageAndTextProvider_ShadowImage(ByVal element As ImageAndTextUIElement) As Boolean Implements IUIElementImageAndTextProvider.ShadowImage
            Return Me.ShadowImage
        End Function

        Private Function IUIElementImageAndTextProvider_GetScaledImageSize(ByVal element As ImageAndTextUIElement) As System.Drawing.Size Implements IUIElementImageAndTextProvider.GetScaledImageSize
            Return Me.ScaledImageSize
        End Function

        Private Function IUIElementImageAndTextProvider_GetTextPlacement(ByVal element As ImageAndTextUIElement) As TextPlacement Implements IUIElementImageAndTextProvider.GetTextPlacement
            Return Me.TextPlacement
        End Function

        Private Function IUIElementImageAndTextProvider_ScaleImage(ByVal element As ImageAndTextUIElement) As ScaleImage Implements IUIElementImageAndTextProvider.ScaleImage
            Return Me.ScaleImage
        End Function

        Private Function IUIElementImageAndTextProvider_GetImage(ByVal element As ImageAndTextUIElement) As System.Drawing.Image Implements IUIElementImageAndTextProvider.GetImage
            Return Me.Image
        End Function

        Private Function IUIElementImageAndTextProvider_GetText(ByVal element As ImageAndTextUIElement) As String Implements IUIElementImageAndTextProvider.GetText
            Return Me.Text
        End Function

        Private Function IUIElementImageAndTextProvider_IsMultiLine(ByVal element As ImageAndTextUIElement) As Boolean Implements IUIElementImageAndTextProvider.IsMultiLine
            Return Me.MultiLine
        End Function

        Private Function IUIElementImageAndTextProvider_GetTextPadding(ByVal element As ImageAndTextUIElement) As System.Drawing.Size Implements IUIElementImageAndTextProvider.GetTextPadding
            Return Me.TextPadding
        End Function

        Private Function IUIElementImageAndTextProvider_GetImagePadding(ByVal element As ImageAndTextUIElement) As System.Drawing.Size Implements IUIElementImageAndTextProvider.GetImagePadding
            Return Me.ImagePadding
        End Function

        Private Sub IUIElementImageAndTextProvider_AdjustTextDisplayRect(ByVal element As ImageAndTextUIElement, ByRef displayRect As System.Drawing.Rectangle) Implements IUIElementImageAndTextProvider.AdjustTextDisplayRect
            Dim buttonElem As ButtonUIElementBase = TryCast(Me.parentElement, ButtonUIElementBase)

            If Not Nothing Is buttonElem Then
                ' The offset comes from the parent button's state, style and type. Without a
                ' button parent the rect is left as it is. The image rect below is shifted by the
                ' matching image offset, so text and image move together.
                Dim offset As Size = DrawCache.GetButtonTextOffset(buttonElem.ButtonState, buttonElem.ButtonStyle, buttonElem.ButtonType)
                displayRect.Offset(offset.Width, offset.Height)
            End If
        End Sub

        Private Sub IUIElementImageAndTextProvider_AdjustImageDisplayRect(ByVal element As ImageAndTextUIElement, ByRef displayRect As System.Drawing.Rectangle) Implements IUIElementImageAndTextProvider.AdjustImageDisplayRect
            Dim buttonElem As ButtonUIElementBase = TryCast(Me.parentElement, ButtonUIElementBase)

            If Not Nothing Is buttonElem Then
                Dim offset As Size = DrawCache.GetButtonImageOffset(buttonElem.ButtonState, buttonElem.ButtonStyle, buttonElem.ButtonType)
                displayRect.Offset(offset.Width, offset.Height)
            End If
        End Sub

        Private Function IUIElementImageAndTextProvider_IsVertical(ByVal element As ImageAndTextUIElement) As Boolean Implements IUIElementImageAndTextProvider.IsVertical
            Return Me.Vertical
        End Function

        Private Function IUIElementImageAndTextProvider_HotkeyPrefix(ByVal element As ImageAndTextUIElement) As System.Drawing.Text.HotkeyPrefix Implements IUIElementImageAndTextProvider.HotkeyPrefix
            Return Me.HotkeyPrefix
        End Function

        Private Function IUIElementImageAndTextProvider_WrapText(ByVal element As ImageAndTextUIElement) As Boolean Implements IUIElementImageAndTextProvider.WrapText
            Return Me.WrapText
        End Function

        Private Function IUIElementImageAndTextProvider_GetPadding(ByVal element As ImageAndTextUIElement) As System.Drawing.Size Implements IUIElementImageAndTextProvider.GetPadding
            Return Me.Padding
        End Function

        Private Function IUIElementImageAndTextProvider_UseTextPlacement(ByVal element As ImageAndTextUIElement) As Boolean Implements IUIElementImageAndTextProvider.UseTextPlacement
            Return Me._useTextPlacement
        End Function

        Private Function IUIElementImageAndTextProvider_RotateText(ByVal element As ImageAndTextUIElement) As Boolean Implements IUIElementImageAndTextProvider.RotateText
            Return Me._rotateText
        End Function

#End Region

#Region "Element Drawing and Positioning"

#Region "ClipChildren Override"
        ''' <summary>
        ''' Indicates whether the UIElement should clip child elements. 
        ''' The default implementation returns the parent control's ClipChildElements 
        ''' property
        ''' </summary>
        Protected Overrides ReadOnly Property ClipChildren() As Boolean
            Get
                ' Children are always clipped, whatever the control's ClipChildElements setting
                ' is.
                Return True
            End Get
        End Property
#End Region

#Region "ClipRectChildren Override"

        ' If we are rotating the image and text, then we need to 
        ' clip on the parent.
        '
        ''' <summary>
        ''' Returns the rectangle to clip child elements against.
        ''' </summary>
        Protected Overrides ReadOnly Property ClipRectChildren() As Rectangle
            Get
                ' This falls back to the base clip when the whole element is not being rotated, or
                ' when there is no parent to clip against.
                If Me.DrawUsingAngle AndAlso Nothing IsNot Me.Parent Then
                    Dim workRect As Rectangle = Me.Parent.RectInsideBorders

                    ' we need to rotate the clip rect and intersect it with the
                    ' parent
                    Dim rotated As Rectangle = Me.RectInsideBorders
                    ' Integer division rounds the center down, so a 101-pixel-wide rect has its
                    ' center at Left + 50.
                    Dim center As New Point(rotated.Left + rotated.Width \ 2, rotated.Top + rotated.Height \ 2)

                    ' create a rotation matrix
                    Dim rotationMatrix As New Matrix()
                    rotationMatrix.RotateAt(CSng(Me._angle), center)

                    ' get the points corresponding to the original rect
                    Dim points() As Point = {rotated.Location, New Point(rotated.Right, rotated.Bottom), _
                                                New Point(rotated.Left, rotated.Bottom), New Point(rotated.Right, rotated.Top)}

                    rotationMatrix.TransformPoints(points)
                    rotationMatrix.Dispose()

                    Dim left As Integer = Math.Min(Math.Min(Math.Min(points(0).X, points(1).X), points(2).X), points(3).X)
                    Dim top As Integer = Math.Min(Math.Min(Math.Min(points(0).Y, points(1).Y), points(2).Y), points(3).Y)

                    Dim right As Integer = Math.Max(Math.Max(Math.Max(points(0).X, points(1).X), points(2).X), points(3).X)
                    Dim bottom As Integer = Math.Max(Math.Max(Math.Max(points(0).Y, points(1).Y), points(2).Y), points(3).Y)

                    ' The rotated box can reach past the parent, so it is cut down to the parent's
                    ' inner rect. The result is empty when the two do not overlap.
                    Return Rectangle.Intersect(Rectangle.FromLTRB(left, top, right, bottom), workRect)
                End If

                Return MyBase.ClipRectChildren
            End Get
        End Property

        ' The invalid rect would be relative to the unrotated element
        ' rect so it should occur inside the unrotated rect.
        '
        ''' <summary>
        ''' Returns the region of the element (relative to the element rect) that is invalid for the specified child element.
        ''' </summary>
        ''' <param name="element">Child being drawn</param>
        ''' <param name="invalidRect">Rectangle in which the child must be drawn</param>
        ''' <returns>The section of the parent that maps to the specified rect</returns>
        Protected Overrides Function IntersectChildElementInvalidRect(ByVal element As Infragistics.Win.UIElement, ByVal invalidRect As System.Drawing.Rectangle) As System.Drawing.Rectangle
            ' default will just return the specified rectangle
            If Not Me.DrawUsingAngle Then
                Return MyBase.IntersectChildElementInvalidRect(element, invalidRect)
            End If

            ' The result is empty when the invalid rect lies wholly outside the inner rect.
            Return Rectangle.Intersect(invalidRect, Me.RectInsideBorders)
        End Function

        ''' <summary>
        ''' The whole element, including its image, border and background, is rotated only when the
        ''' angle is nonzero and both RotateText and Vertical are False. The clip rect and the child
        ''' invalid rect both depend on this test.
        ''' </summary>
        Private ReadOnly Property DrawUsingAngle() As Boolean
            Get
                Return Me._angle <> 0 AndAlso Not Me.RotateText AndAlso Not Me.Vertical
            End Get
        End Property
#End Region

#Region "BeforeDrawChild Override"

        ' Use the angle since the element rect already includes
        ' the rotation applied to it.
        '
        ''' <summary>
        ''' Provides an opportunity to modify the graphics before children are drawn.
        ''' </summary>
        ''' <param name="drawParams">Structure containing drawing information for the element.</param>
        ''' <param name="phase">The drawing phase corresponding to the drawParams - it will be either FirstPass or BeforeChildren. </param>
        Protected Overrides Sub BeforeDrawChild(ByRef drawParams As Infragistics.Win.UIElementDrawParams, ByVal phase As Infragistics.Win.DrawPhase)
            ' The rotation here uses the same test as the clip rect, so the graphics are rotated
            ' only when the whole element is. WantsDrawNotifications tests the angle alone.
            If Me.DrawUsingAngle Then

                ' The container saves the current graphics state, and AfterDrawChild ends it,
                ' which restores the transform in effect before the rotation. The field holds a
                ' container only between those two calls.
                Me.graphicsContainer = drawParams.Graphics.BeginContainer()

                ' We can't just rotate the rect matrix since the distance from the corners
                ' doesn't change, just the angle from the origin. We need to use the center
                ' point of the rect.
                '
                Dim baseRect As Rectangle = Me.Rect
                Dim points() As Point = {New Point(baseRect.Left + baseRect.Width \ 2, baseRect.Top + baseRect.Height \ 2)}

                Dim currTransform As Matrix = drawParams.Graphics.Transform
                ' Prepend applies the rotation in the element's own coordinates, before any
                ' transform already on the graphics. As a result the element turns about its own
                ' center rather than about a shifted point.
                currTransform.RotateAt(CSng(Me._angle), points(0), MatrixOrder.Prepend)

                drawParams.Graphics.Transform = currTransform
                ' The Transform getter returns a copy, and the setter copies again, so the local
                ' matrix can be disposed once it has been assigned.
                currTransform.Dispose()
            End If
        End Sub

        ''' <summary>
        ''' Provides an opportunity to modify the graphics after children are drawn.
        ''' </summary>
        ''' <param name="drawParams">Structure containing drawing information for the element.</param>
        ''' <param name="phase">The drawing phase corresponding to the drawParams - it will be either AfterChildren or LastPass. </param>
        Protected Overrides Sub AfterDrawChild(ByRef drawParams As Infragistics.Win.UIElementDrawParams, ByVal phase As Infragistics.Win.DrawPhase)
            If Not Nothing Is Me.graphicsContainer Then
                drawParams.Graphics.EndContainer(Me.graphicsContainer)
                ' Clearing the field makes a later call with no pending container do nothing, so
                ' one container is never ended twice.
                Me.graphicsContainer = Nothing
            End If
        End Sub


#End Region

#Region "WantsDrawNotifications Override"
        ''' <summary>
        ''' Indicates whether the UIElement needs draw notifications.
        ''' </summary>
        Protected Overrides ReadOnly Property WantsDrawNotifications() As Boolean
            Get

                ' BeforeDrawChild and AfterDrawChild are called only while this returns True. When
                ' the angle is zero and the parent is a button, both hooks still run but leave the
                ' graphics unchanged.
                Return Me._angle <> 0 OrElse TypeOf Me.parentElement Is ButtonUIElementBase
            End Get
        End Property
#End Region

#End Region

    End Class

End Namespace
