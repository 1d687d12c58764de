' Painter for a hyperlink editor. It draws the button-edit content and then an optional picture,
' fills the background strip between the text box and the content edge, and draws the text
' underlined in the view info's fore brush.
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports System.Drawing
Imports DevExpress.XtraEditors.Drawing

Namespace DevExpress.XtraEditors.Drawing
    Public Class HyperLinkEditPainter
        Inherits ButtonEditPainter

        Protected Overrides Sub DrawContent(ByVal info As ControlGraphicsInfoArgs)
            MyBase.DrawContent(info)
            DrawPicture(info)
        End Sub

        Protected Overridable Sub DrawPicture(ByVal info As ControlGraphicsInfoArgs)
            Dim vi As HyperLinkEditViewInfo = TryCast(info.ViewInfo, HyperLinkEditViewInfo)
            ' An empty picture rectangle means no picture was laid out, so nothing is drawn.
            If vi.PictureRect.IsEmpty Then Exit Sub
            ' The source rectangle starts at the image origin and has the picture rectangle's
            ' size, so the image's top-left region is mapped into the picture rectangle; the
            ' Enabled flag is passed so a disabled editor can draw it differently.
            info.Cache.Paint.DrawImage(info.Graphics, vi.Item.Picture, vi.PictureRect, New Rectangle(Point.Empty, vi.PictureRect.Size), vi.Enabled)
        End Sub

        Protected Overrides Sub DrawTextBoxArea(ByVal info As ControlGraphicsInfoArgs)
            MyBase.DrawTextBoxArea(info)
            Dim vi As HyperLinkEditViewInfo = TryCast(info.ViewInfo, HyperLinkEditViewInfo)
            ' Painting happens only when the background is filled, a picture exists, and the text
            ' box is non-empty and narrower than the content; otherwise no uncovered strip is
            ' left.
            If Not vi.FillBackground OrElse vi.MaskBoxRect = vi.ContentRect OrElse vi.MaskBoxRect.IsEmpty OrElse vi.PictureRect.IsEmpty Then Exit Sub
            Dim dx As New Rectangle(vi.ContentRect.Left, vi.MaskBoxRect.Top, 0, vi.MaskBoxRect.Height)
            ' For example, with content spanning 0 to 100 and the text box at 20 to 100, the strip
            ' is x 0, width 20; with the text box at 0 to 80, the strip is x 80, width 20.
            If vi.MaskBoxRect.Left > vi.ContentRect.Left Then
                dx.Width = vi.MaskBoxRect.Left - vi.ContentRect.Left
            Else
                If vi.MaskBoxRect.Right < vi.ContentRect.Right Then
                    dx.Width = vi.ContentRect.Right - vi.MaskBoxRect.Right
                    dx.X = vi.MaskBoxRect.Right
                End If
            End If
            ' If the text box touches both content edges, the width stays 0 and nothing is filled.
            If dx.Width > 0 Then info.Paint.FillRectangle(info.Graphics, vi.PaintStyle.BackBrush, dx)
        End Sub

        Protected Overrides Sub DrawString(ByVal info As ControlGraphicsInfoArgs, ByVal bounds As Rectangle, ByVal text As String, ByVal style As ViewStyle)
            Dim vi As HyperLinkEditViewInfo = TryCast(info.ViewInfo, HyperLinkEditViewInfo)
            ' The base drawing is replaced: the font comes from the cache with Underline applied,
            ' and the view info's ForeBrush is used instead of the style's own colour.
            style.DrawString(info.Graphics, text, bounds, info.Cache.GetFont(style.Font, FontStyle.Underline), vi.ForeBrush)
        End Sub
    End Class
End Namespace
