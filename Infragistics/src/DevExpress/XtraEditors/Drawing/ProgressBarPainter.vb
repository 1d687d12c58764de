' Paints a progress bar editor from its ProgressBarViewInfo: first the bar through
' ProgressPainter, then the optional title text, then the border. When the border painter is a
' WindowsXPProgressBarBorderPainter, the base ordering is told the border is not drawn last. The
' border is then drawn through ProgressInfo, temporarily widened to the full control bounds. Other
' border painters use the base implementation. ProgressInfo.Cache is set only for the length of
' each DrawObject call.
Imports System
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing

Namespace DevExpress.XtraEditors.Drawing
    Public Class ProgressBarPainter
        Inherits BaseEditPainter

        Protected Overrides Function IsDrawBorderLast(ByVal info As ControlGraphicsInfoArgs) As Boolean
            Dim ei As ViewInfo.ProgressBarViewInfo = TryCast(info.ViewInfo, ViewInfo.ProgressBarViewInfo)
            ' Only the XP progress border painter returns False; every other border painter
            ' returns True.
            If TypeOf ei.BorderPainter Is WindowsXPProgressBarBorderPainter Then
                Return False
            End If
            Return True
        End Function

        Protected Overrides Sub DrawContent(ByVal info As ControlGraphicsInfoArgs)
            Dim pInfo As ViewInfo.ProgressBarViewInfo = TryCast(info.ViewInfo, ViewInfo.ProgressBarViewInfo)
            pInfo.ProgressInfo.Cache = info.Cache
            pInfo.ProgressPainter.DrawObject(pInfo.ProgressInfo)
            pInfo.ProgressInfo.Cache = Nothing
            ' The title is drawn only when ShowTitle is on and there is text, using the view
            ' info's font, brush, content rectangle and string format.
            If pInfo.Item.ShowTitle AndAlso pInfo.DisplayText.Length > 0 Then
                info.Paint.DrawString(info.Graphics, pInfo.DisplayText, pInfo.PaintStyle.Font, pInfo.PaintStyle.ForeBrush, pInfo.ContentRect, pInfo.StrFormat)
            End If
        End Sub

        Protected Overrides Sub DrawBorder(ByVal info As ControlGraphicsInfoArgs)
            Dim pInfo As ViewInfo.ProgressBarViewInfo = TryCast(info.ViewInfo, ViewInfo.ProgressBarViewInfo)
            ' ProgressInfo is shared with content drawing, so its bar bounds are saved here. They
            ' are restored in Finally even if the border painter throws.
            Dim oldBounds As Rectangle = pInfo.ProgressInfo.Bounds
            If TypeOf pInfo.BorderPainter Is WindowsXPProgressBarBorderPainter Then
                pInfo.ProgressInfo.Cache = info.Cache
                pInfo.ProgressInfo.Bounds = info.Bounds
                Try
                    pInfo.BorderPainter.DrawObject(pInfo.ProgressInfo)
                Finally
                    pInfo.ProgressInfo.Cache = Nothing
                    pInfo.ProgressInfo.Bounds = oldBounds
                End Try
            Else
                MyBase.DrawBorder(info)
            End If
        End Sub

        Public Sub New()
        End Sub
    End Class

End Namespace
