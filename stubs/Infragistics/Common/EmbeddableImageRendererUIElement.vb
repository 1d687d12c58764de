' Stand-in for the control vendor's EmbeddableImageRendererUIElement (Infragistics.Win), not in the code base.
' The element of an EmbeddableImageRenderer: draws the image of the owner's value, scaled as the renderer says.
' Written from the callers in Infragistics.
Namespace Infragistics.Win

    Public Class EmbeddableImageRendererUIElement
        Inherits EmbeddableUIElementBase

        Public Sub New(ByVal parentElement As UIElement, ByVal owner As EmbeddableEditorOwnerBase, ByVal editor As EmbeddableEditorBase, ByVal ownerContext As Object)
            MyBase.New(parentElement, owner, editor, ownerContext)
        End Sub

        ''' <summary>Where the image is drawn inside rect (centred; scaled down or up as the renderer says).</summary>
        Public Function GetImageRect(ByVal image As Image, ByVal rect As Rectangle) As Rectangle
            Dim renderer As EmbeddableImageRenderer = DirectCast(Me.Editor, EmbeddableImageRenderer)
            Dim size As Size = image.Size
            Dim scale As Boolean = renderer.ScaleImage = ScaleImage.Always OrElse _
                (renderer.ScaleImage = ScaleImage.OnlyWhenNeeded AndAlso (size.Width > rect.Width OrElse size.Height > rect.Height))
            If scale AndAlso size.Width > 0 AndAlso size.Height > 0 Then
                If renderer.MaintainAspectRatio Then
                    Dim ratio As Double = Math.Min(rect.Width / CDbl(size.Width), rect.Height / CDbl(size.Height))
                    size = New Size(CInt(size.Width * ratio), CInt(size.Height * ratio))
                Else
                    size = rect.Size
                End If
            End If
            Return New Rectangle(rect.X + (rect.Width - size.Width) \ 2, rect.Y + (rect.Height - size.Height) \ 2, size.Width, size.Height)
        End Function

        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            Dim renderer As EmbeddableImageRenderer = DirectCast(Me.Editor, EmbeddableImageRenderer)
            Dim image As Image = renderer.GetImage(Me.Owner.GetValue(Me.OwnerContext), Me.Owner, Me.OwnerContext)
            If image Is Nothing Then Return
            Dim rect As Rectangle = Me.RectInsideBorders
            If renderer.DrawBorderShadow Then rect = New Rectangle(rect.X, rect.Y, rect.Width - renderer.BorderShadowDepth, rect.Height - renderer.BorderShadowDepth)
            Dim imageRect As Rectangle = Me.GetImageRect(image, rect)
            If renderer.DrawBorderShadow Then
                Using brush As New SolidBrush(renderer.BorderShadowColor)
                    Dim shadow As Rectangle = imageRect
                    shadow.Offset(renderer.BorderShadowDepth, renderer.BorderShadowDepth)
                    drawParams.Graphics.FillRectangle(brush, shadow)
                End Using
            End If
            drawParams.Graphics.DrawImage(image, imageRect)
        End Sub
    End Class

End Namespace
