' Draws the base content, then each radio item with the group's shared RadioPainter. Each item
' view info is lent the paint cache and the group's paint style, and a focus rectangle is drawn
' around the focused item.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D

Imports DevExpress.Utils
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.Utils.Drawing

Namespace DevExpress.XtraEditors.Drawing
    Public Class RadioGroupPainter
        Inherits BaseEditPainter
        Protected Overrides Sub DrawContent(ByVal info As ControlGraphicsInfoArgs)
            MyBase.DrawContent(info)
            DrawRadioGroupItems(info)
        End Sub
        Protected Overridable Sub DrawRadioGroupItems(ByVal info As ControlGraphicsInfoArgs)
            Dim vi As RadioGroupViewInfo = TryCast(info.ViewInfo, RadioGroupViewInfo)
            For Each gvi As RadioGroupItemViewInfo In vi.ItemsInfo
                gvi.Cache = info.Cache
                Try
                    gvi.Style = vi.PaintStyle
                    vi.RadioPainter.DrawObject(gvi)
                    If gvi.Focused Then
                        ControlPaint.DrawFocusRectangle(info.Graphics, vi.GetFocusRect(gvi))
                    End If
                Finally
                    ' The cache is cleared in Finally, so no item keeps it after drawing, even a
                    ' failed draw.
                    gvi.Cache = Nothing
                End Try
            Next gvi
        End Sub
        Public Sub New()
        End Sub

    End Class
End Namespace
