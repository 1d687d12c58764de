' Stand-in part of the control vendor's UIElementDrawParams (Infragistics.Win; the rest is
' stubs/Infragistics/UIElement.vb): drawing part of an image through attributes, and a back colour without an alpha
' mode. Written from the callers in Infragistics.
Imports System.Drawing.Imaging

Namespace Infragistics.Win

    Partial Public Structure UIElementDrawParams

        ''' <summary>Draws the part srcRect of image into destRect through attributes.</summary>
        Public Sub DrawImage(ByVal image As Image, ByVal destRect As Rectangle, ByVal srcRect As Rectangle, ByVal attributes As ImageAttributes)
            If image Is Nothing Then Return
            Me.Graphics.DrawImage(image, destRect, srcRect.X, srcRect.Y, srcRect.Width, srcRect.Height, GraphicsUnit.Pixel, attributes)
        End Sub

        Public Sub DrawBackColor(ByVal appearance As AppearanceData, ByVal rect As Rectangle, ByVal invalidRect As Rectangle, ByVal enabled As Boolean)
            Me.DrawBackColor(appearance, rect, invalidRect, enabled, AlphaBlendMode.Standard)
        End Sub

        ''' <summary>Draws the text in rect in the appearance's font and fore colour, on one line unless multiLine/wrap.</summary>
        Public Sub DrawString(ByVal rect As Rectangle, ByVal text As String, ByVal multiLine As Boolean, ByVal wrap As Boolean)
            If String.IsNullOrEmpty(text) OrElse Me.Graphics Is Nothing Then Return
            Dim flags As System.Windows.Forms.TextFormatFlags = System.Windows.Forms.TextFormatFlags.NoPrefix Or System.Windows.Forms.TextFormatFlags.VerticalCenter
            If wrap Then
                flags = flags Or System.Windows.Forms.TextFormatFlags.WordBreak
            ElseIf Not multiLine Then
                flags = flags Or System.Windows.Forms.TextFormatFlags.SingleLine Or System.Windows.Forms.TextFormatFlags.EndEllipsis
            End If
            Dim color As Color = If(Me.AppearanceData.ForeColor.IsEmpty, SystemColors.ControlText, Me.AppearanceData.ForeColor)
            System.Windows.Forms.TextRenderer.DrawText(Me.Graphics, text, Me.Font, rect, color, flags)
        End Sub

        ''' <summary>True when the element is drawn with the system theme (never: themes are not drawn in this code base).</summary>
        Public ReadOnly Property UsesThemes() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>Draws the image into rect (scaled to it when scaleImage) through attributes.</summary>
        Public Sub DrawImage(ByVal image As Image, ByVal rect As Rectangle, ByVal scaleImage As Boolean, ByVal attributes As ImageAttributes, ByVal preserveAspectRatio As Boolean)
            If image Is Nothing OrElse Me.Graphics Is Nothing Then Return
            Dim dest As Rectangle = rect
            If Not scaleImage Then
                dest = New Rectangle(rect.X + (rect.Width - image.Width) \ 2, rect.Y + (rect.Height - image.Height) \ 2, image.Width, image.Height)
            ElseIf preserveAspectRatio AndAlso image.Width > 0 AndAlso image.Height > 0 Then
                Dim scale As Double = Math.Min(rect.Width / image.Width, rect.Height / image.Height)
                Dim w As Integer = CInt(image.Width * scale)
                Dim h As Integer = CInt(image.Height * scale)
                dest = New Rectangle(rect.X + (rect.Width - w) \ 2, rect.Y + (rect.Height - h) \ 2, w, h)
            End If
            Me.DrawImage(image, dest, New Rectangle(Point.Empty, image.Size), attributes)
        End Sub

        ''' <summary>The font the element draws its text in: the control's font with the resolved appearance's font settings.</summary>
        Public ReadOnly Property Font() As Font
            Get
                Dim baseFont As Font = Nothing
                If Me.ControlElement IsNot Nothing AndAlso Me.ControlElement.Control IsNot Nothing Then baseFont = Me.ControlElement.Control.Font
                If baseFont Is Nothing Then baseFont = System.Windows.Forms.Control.DefaultFont
                Dim created As Font = Me.AppearanceData.CreateFont(baseFont)
                If created IsNot Nothing Then Return created
                Return baseFont
            End Get
        End Property
    End Structure

End Namespace
