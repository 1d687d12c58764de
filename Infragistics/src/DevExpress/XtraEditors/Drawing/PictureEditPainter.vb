' Paints a picture editor. The base content is drawn first, then either the image or, when there
' is no image, the localized "empty data" text. The size mode picks how the image maps onto
' PictureRect. Clip and the two one-axis stretch modes turn an image start point outside
' PictureRect into a cropped source rectangle, and every other mode scales the whole image into
' PictureRect.
Imports DevExpress.XtraEditors.Repository
Imports System.Windows.Forms
Imports System.Drawing

Namespace DevExpress.XtraEditors.Drawing
Public Class PictureEditPainter
    Inherits BaseEditPainter
    Protected Overrides Sub DrawContent(ByVal info As ControlGraphicsInfoArgs)
        MyBase.DrawContent(info)
        DrawImage(info)
    End Sub

    ''' <summary>
    ''' In Clip mode, a start point right of or below r shifts the destination, and one left of or
    ''' above r crops the source. With r.X = 10 and PictureStartX = 4, left = -6, so drawing starts
    ''' at x = 10 from source x = 6. With PictureStartX = 25, drawing starts at x = 25 from source x
    ''' = 0.
    ''' </summary>
    Protected Overridable Sub DrawImage(ByVal info As ControlGraphicsInfoArgs)
        Dim vi As ViewInfo.PictureEditViewInfo = TryCast(info.ViewInfo, ViewInfo.PictureEditViewInfo)
        If vi.Image Is Nothing Then
            vi.Style.DrawString(info.Graphics, XtraEditors.Controls.Localizer.Active.GetLocalizedString(XtraEditors.Controls.StringId.DataEmpty), vi.PictureRect)
            Return
        End If
        Dim left As Integer, top As Integer
        Dim r As Rectangle = vi.PictureRect
        Dim isEnabled As Boolean = vi.State <> Utils.Drawing.ObjectState.Disabled
        Select Case vi.Item.SizeMode
            Case Controls.PictureSizeMode.Clip
                left = vi.PictureStartX - r.X
                top = vi.PictureStartY - r.Y
                info.Cache.Paint.DrawImage(info.Graphics, vi.Image, r.X + (If(left > 0, left, 0)), r.Y + (If(top > 0, top, 0)), New Rectangle(-(If(left < 0, left, 0)), -(If(top < 0, top, 0)), r.Width, r.Height), isEnabled)
            ' The full image width is squeezed into r.Width, while the vertical axis is clipped
            ' exactly as in Clip mode.
            Case Controls.PictureSizeMode.StretchHorizontal
                top = vi.PictureStartY - r.Y
                info.Cache.Paint.DrawImage(info.Graphics, vi.Image, New Rectangle(r.X, r.Y + (If(top > 0, top, 0)), r.Width, r.Height), New Rectangle(0, -(If(top < 0, top, 0)), vi.Image.Width, r.Height), isEnabled)
            ' Mirrors StretchHorizontal: the full image height is scaled, and the horizontal axis
            ' is clipped.
            Case Controls.PictureSizeMode.StretchVertical
                left = vi.PictureStartX - r.X
                info.Cache.Paint.DrawImage(info.Graphics, vi.Image, New Rectangle(r.X + (If(left > 0, left, 0)), r.Y, r.Width, r.Height), New Rectangle(-(If(left < 0, left, 0)), 0, r.Width, vi.Image.Height), isEnabled)
            Case Else
                info.Cache.Paint.DrawImage(info.Graphics, vi.Image, vi.PictureRect, New Rectangle(Point.Empty, vi.Image.Size), isEnabled)
        End Select
    End Sub

    ''' <summary>
    ''' Draws the standard focus rectangle inset by one pixel when DrawFocusRect is set. Otherwise
    ''' it outlines the area with the back brush, unless content with a filled background is drawn.
    ''' </summary>
    Protected Overrides Sub DrawFocusRect(ByVal info As ControlGraphicsInfoArgs)
        Dim vi As ViewInfo.BaseEditViewInfo = TryCast(info.ViewInfo, ViewInfo.BaseEditViewInfo)
        If Not vi.AllowDrawFocusRect OrElse vi.FocusRect.IsEmpty Then Return
        Dim brush As Brush = vi.PaintStyle.BackBrush
        Dim r As Rectangle = vi.FocusRect
        If vi.DrawFocusRect Then
            r.Inflate(-1, -1)
            ControlPaint.DrawFocusRectangle(info.Graphics, r)
        Else
            If vi.AllowDrawContent AndAlso vi.FillBackground Then Return
            DrawRectangle(info, brush, r, 1)
        End If
    End Sub
End Class
End Namespace
