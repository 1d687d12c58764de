' The picture editor's missing layout step (Infragistics' PictureEditViewInfo.vb calls CalcImageRect and holds the dX/dY
' helpers it uses): where the picture stands in the content area for the editor's size mode and alignment.
Imports DevExpress.XtraEditors.Controls

Namespace DevExpress.XtraEditors.ViewInfo

    Partial Public Class PictureEditViewInfo

        ''' <summary>Places the picture in bounds: clipped at its own size, stretched, or zoomed/squeezed to
        ''' fit with its proportions, then aligned by Item.PictureAlignment.</summary>
        Protected Overridable Sub CalcImageRect(ByVal bounds As Rectangle)
            fPictureRect = bounds
            fPictureStartX = bounds.X
            fPictureStartY = bounds.Y
            If Image Is Nothing OrElse bounds.Width <= 0 OrElse bounds.Height <= 0 Then Return
            Dim w As Single = Image.Width
            Dim h As Single = Image.Height
            Dim alignment As ContentAlignment = Item.PictureAlignment
            Select Case Item.SizeMode
                Case PictureSizeMode.Stretch
                    Return
                Case PictureSizeMode.Clip
                    fPictureStartX = bounds.X + CInt(AlignX(w, 1.0F, alignment))
                    fPictureStartY = bounds.Y + CInt(AlignY(h, 1.0F, alignment))
                Case PictureSizeMode.StretchHorizontal
                    fPictureStartY = bounds.Y + CInt(AlignY(h, 1.0F, alignment))
                Case PictureSizeMode.StretchVertical
                    fPictureStartX = bounds.X + CInt(AlignX(w, 1.0F, alignment))
                Case Else
                    ' Zoom always fits; Squeeze only shrinks a picture larger than the bounds.
                    Dim c As Single = Math.Min(bounds.Width / w, bounds.Height / h)
                    If Item.SizeMode = PictureSizeMode.Squeeze Then c = Math.Min(c, 1.0F)
                    Dim x As Integer = bounds.X + CInt(AlignX(w, c, alignment))
                    Dim y As Integer = bounds.Y + CInt(AlignY(h, c, alignment))
                    fPictureRect = New Rectangle(x, y, CInt(w * c), CInt(h * c))
                    fPictureStartX = x
                    fPictureStartY = y
            End Select
        End Sub

        Private Function AlignX(ByVal w As Single, ByVal c As Single, ByVal alignment As ContentAlignment) As Single
            Select Case alignment
                Case ContentAlignment.TopLeft, ContentAlignment.MiddleLeft, ContentAlignment.BottomLeft
                    Return 0
                Case ContentAlignment.TopRight, ContentAlignment.MiddleRight, ContentAlignment.BottomRight
                    Return dX(w, c, 1)
                Case Else
                    Return dX(w, c, 2)
            End Select
        End Function

        Private Function AlignY(ByVal h As Single, ByVal c As Single, ByVal alignment As ContentAlignment) As Single
            Select Case alignment
                Case ContentAlignment.TopLeft, ContentAlignment.TopCenter, ContentAlignment.TopRight
                    Return 0
                Case ContentAlignment.BottomLeft, ContentAlignment.BottomCenter, ContentAlignment.BottomRight
                    Return dY(h, c, 1)
                Case Else
                    Return dY(h, c, 2)
            End Select
        End Function
    End Class

End Namespace
