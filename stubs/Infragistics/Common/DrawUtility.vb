' Stand-in part of the control vendor's DrawUtility (Infragistics.Win; the rest is stubs/Infragistics/Drawing.vb):
' border and button styles in flat mode, vertical text alignment, an image drawn through attributes and an
' appearance's background image. Written from the callers in Infragistics.
Namespace Infragistics.Win

    Partial Public NotInheritable Class DrawUtility

        ''' <summary>The border style to draw: in flat mode raised and inset borders become solid.</summary>
        ''' <summary>The grey of the same brightness as color (its alpha kept).</summary>
        Public Shared Function ConvertToGrayScale(ByVal color As Color) As Color
            If color.IsEmpty Then Return color
            Dim level As Integer = CInt(Math.Round(color.R * 0.299 + color.G * 0.587 + color.B * 0.114))
            Return Color.FromArgb(color.A, level, level, level)
        End Function

        ''' <summary>A greyed copy of image on backColor, as a disabled item draws it.</summary>
        Public Shared Function CreateDisabledImage(ByVal image As Image, ByVal backColor As Color) As Image
            Return CreateDisabledImage(image, backColor, Nothing)
        End Function

        Public Shared Function AdjustBorderStyle(ByVal borderStyle As UIElementBorderStyle, ByVal isFlatMode As Boolean) As UIElementBorderStyle
            If Not isFlatMode Then Return borderStyle
            Select Case borderStyle
                Case UIElementBorderStyle.Inset, UIElementBorderStyle.InsetSoft, UIElementBorderStyle.Raised, UIElementBorderStyle.RaisedSoft, UIElementBorderStyle.Etched
                    Return UIElementBorderStyle.Solid
            End Select
            Return borderStyle
        End Function

        Public Shared Function AdjustBorderStyle(ByVal borderStyle As UIElementBorderStyle, ByVal element As UIElement) As UIElementBorderStyle
            Return AdjustBorderStyle(borderStyle, IsFlat(element))
        End Function

        ''' <summary>The button style to draw: in flat mode 3D buttons become flat.</summary>
        Public Shared Function AdjustedButtonStyle(ByVal buttonStyle As UIElementButtonStyle, ByVal element As UIElement) As UIElementButtonStyle
            If Not IsFlat(element) Then Return buttonStyle
            Select Case buttonStyle
                Case UIElementButtonStyle.Button3D, UIElementButtonStyle.Button3DOld, UIElementButtonStyle.Button
                    Return UIElementButtonStyle.Flat
            End Select
            Return buttonStyle
        End Function

        Private Shared Function IsFlat(ByVal element As UIElement) As Boolean
            Dim control As ControlUIElementBase = Nothing
            While element IsNot Nothing
                control = TryCast(element, ControlUIElementBase)
                If control IsNot Nothing Then Exit While
                element = element.Parent
            End While
            Return control IsNot Nothing AndAlso control.UltraControl IsNot Nothing AndAlso control.UltraControl.IsFlatMode
        End Function

        ''' <summary>Swaps the alignments for text drawn rotated (reverse: back again).</summary>
        Public Shared Sub VerticalTranslateAlignment(ByRef hAlign As HAlign, ByRef vAlign As VAlign, ByVal reverse As Boolean)
            Dim h As HAlign = hAlign
            Dim v As VAlign = vAlign
            If reverse Then
                hAlign = If(v = VAlign.Top, HAlign.Left, If(v = VAlign.Bottom, HAlign.Right, If(v = VAlign.Middle, HAlign.Center, HAlign.Default)))
                vAlign = If(h = HAlign.Left, VAlign.Bottom, If(h = HAlign.Right, VAlign.Top, If(h = HAlign.Center, VAlign.Middle, VAlign.Default)))
            Else
                hAlign = If(v = VAlign.Top, HAlign.Right, If(v = VAlign.Bottom, HAlign.Left, If(v = VAlign.Middle, HAlign.Center, HAlign.Default)))
                vAlign = If(h = HAlign.Left, VAlign.Top, If(h = HAlign.Right, VAlign.Bottom, If(h = HAlign.Center, VAlign.Middle, VAlign.Default)))
            End If
        End Sub

        ''' <summary>A copy of image drawn through attributes (colour remapping, fading).</summary>
        Public Shared Function CopyImage(ByVal image As Image, ByVal attributes As System.Drawing.Imaging.ImageAttributes) As Image
            If image Is Nothing Then Return Nothing
            Dim copy As New Bitmap(image.Width, image.Height)
            Using g As Graphics = Graphics.FromImage(copy)
                g.DrawImage(image, New Rectangle(0, 0, image.Width, image.Height), 0, 0, image.Width, image.Height, GraphicsUnit.Pixel, attributes)
            End Using
            Return copy
        End Function

        ''' <summary>Draws the appearance's background image stretched over rect.</summary>
        Public Shared Sub DrawImageBackground(ByVal graphics As Graphics, ByVal appearance As AppearanceData, ByVal alphaBlendMode As AlphaBlendMode, ByVal rect As Rectangle, ByVal control As Control, ByVal elementRect As Rectangle, ByVal imageRegion As Object)
            Dim image As Image = appearance.ImageBackground
            If image Is Nothing OrElse rect.Width <= 0 OrElse rect.Height <= 0 Then Return
            graphics.DrawImage(image, rect)
        End Sub


        ''' <summary>The size of text in font, wrapped at width.</summary>
        Public Shared Function MeasureString(ByVal graphics As Graphics, ByVal text As String, ByVal font As Font, ByVal width As Integer) As SizeF
            Return graphics.MeasureString(text, font, width)
        End Function

        ''' <summary>The widths of a border style on the given sides.</summary>
        Public Shared Function CalculateBorderWidths(ByVal borderStyle As UIElementBorderStyle, ByVal sides As Border3DSide) As UIElementBorderWidths
            Dim width As Integer
            Select Case borderStyle
                Case UIElementBorderStyle.None, UIElementBorderStyle.Default
                    width = 0
                Case UIElementBorderStyle.Inset, UIElementBorderStyle.Raised, UIElementBorderStyle.Etched
                    width = 2
                Case Else
                    width = 1
            End Select
            Dim widths As New UIElementBorderWidths()
            If (sides And Border3DSide.Left) <> 0 Then widths.Left = width
            If (sides And Border3DSide.Top) <> 0 Then widths.Top = width
            If (sides And Border3DSide.Right) <> 0 Then widths.Right = width
            If (sides And Border3DSide.Bottom) <> 0 Then widths.Bottom = width
            Return widths
        End Function

        ''' <summary>The part srcRect of image stretched to size.</summary>
        Public Shared Function CreateScaledImage(ByVal image As Image, ByVal size As Size, ByVal srcRect As Rectangle) As Image
            Dim scaled As New Bitmap(Math.Max(1, size.Width), Math.Max(1, size.Height))
            Using g As Graphics = Graphics.FromImage(scaled)
                g.DrawImage(image, New Rectangle(Point.Empty, scaled.Size), srcRect, GraphicsUnit.Pixel)
            End Using
            Return scaled
        End Function
    End Class

End Namespace
