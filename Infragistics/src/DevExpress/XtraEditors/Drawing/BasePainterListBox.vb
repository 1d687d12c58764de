' Paints a list box: it fills the content area with the style's back brush, then draws each row
' that the list box view info has laid out, clipped to the content rectangle. Each row first goes
' to a custom-draw hook, and the default painting runs only if the handler leaves the event
' unhandled. Selected rows get a highlight bar, plus a focus rectangle when the row carries the
' Focus state. In design mode with no visible rows, the control's site name is drawn instead of
' items.
Imports System
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.Utils.Paint

Namespace DevExpress.XtraEditors.Drawing

Public Class BasePainterListBox
    Inherits BaseControlPainter

    ''' <summary>
    ''' Pixels trimmed from each side of a row's text rectangle before the text is drawn.
    ''' </summary>
    Protected Const fHorzTextIndent As Integer = 2

    Protected Overrides Sub DrawContent(ByVal info As ControlGraphicsInfoArgs)
        ' The background is filled first so any area below the last row still shows the back
        ' color.
        info.Graphics.FillRectangle(info.ViewInfo.Style.BackBrush, info.ViewInfo.ContentRect)
        DrawVisibleItems(info)
    End Sub

    Protected Overridable Sub DrawVisibleItems(ByVal info As ControlGraphicsInfoArgs)
        ' The current clip is saved here and restored in the Finally block, so painting outside
        ' this method is not limited to the content rectangle.
        Dim ClipRegion As Region = info.Graphics.Clip
        Dim VI As ViewInfo.BaseListBoxViewInfo = TryCast(info.ViewInfo, ViewInfo.BaseListBoxViewInfo)
        Dim ContentRegion As Region = New Region(info.ViewInfo.ContentRect)
        Try
        ' Clipping to the content rectangle keeps a partly visible last row from drawing over the
        ' border or scroll bars.
        info.Graphics.Clip = ContentRegion
        ' An empty list at design time shows the site name, or nothing when the control is not
        ' sited.
        If VI.IsDesignMode AndAlso VI.VisibleItems.Count = 0 Then
            VI.Style.DrawString(info.Graphics, VI.ControlName, VI.ContentRect, VI.Style.Font, VI.ItemForeBrush, VI.ItemStrFormat)
        Else
            Dim i As Integer
            For i = 0 To VI.VisibleItems.Count - 1
                DrawItem(info, CType(VI.VisibleItems(i), ViewInfo.BaseListBoxViewInfo.ItemInfo))
            Next i
        End If
        Finally
            info.Graphics.Clip = ClipRegion
            ContentRegion.Dispose()
            ClipRegion.Dispose()
        End Try
    End Sub

    Protected Sub DrawItem(ByVal info As ControlGraphicsInfoArgs, ByVal itemInfo As ViewInfo.BaseListBoxViewInfo.ItemInfo)
        Dim e As ListBoxDrawItemEventArgs = CreateDrawItemEventArgs(info, itemInfo)
        ' Raises the owner's DrawItem event; a handler that sets Handled takes over painting of
        ' this row completely.
        CType(info.ViewInfo, ViewInfo.BaseListBoxViewInfo).CustomDrawItem(e)
        If Not e.Handled Then DrawItemCore(info, itemInfo, e)
    End Sub

    Protected Overridable Sub DrawItemCore(ByVal info As ControlGraphicsInfoArgs, ByVal itemInfo As ViewInfo.BaseListBoxViewInfo.ItemInfo, ByVal e As ListBoxDrawItemEventArgs)
        ' Inflating by a negative width narrows the rectangle on both sides, e.g. X=0 and
        ' Width=100 become X=2 and Width=96; the height is unchanged.
        Dim RText As Rectangle = Rectangle.Inflate(itemInfo.TextRect, -fHorzTextIndent, 0)
        Dim VI As ViewInfo.BaseListBoxViewInfo = TryCast(info.ViewInfo, ViewInfo.BaseListBoxViewInfo)
        ' The whole row is filled with the event's style, so a handler that changed the style
        ' without setting Handled still affects the row's background.
        e.Style.FillRectangle(info.Cache, itemInfo.Bounds)
        If (itemInfo.State And DrawItemState.Selected) <> 0 Then
            DrawItemBar(info, itemInfo)
            ' Selected text uses the system highlight text color while enabled; when disabled it
            ' falls back to the view info's item brush, which UpdateFromOwner sets to GrayText.
            XPaint.Graphics.DrawString(info.Graphics, itemInfo.Text, e.Style.Font, If(VI.Enabled, SystemBrushes.HighlightText, VI.ItemForeBrush), RText, VI.ItemStrFormat)
        Else
            e.Style.DrawString(info.Graphics, itemInfo.Text, RText, e.Style.Font, If(VI.Enabled, e.Style.ForeBrush, VI.ItemForeBrush), VI.ItemStrFormat)
        End If
    End Sub

    Protected Overridable Sub DrawItemBar(ByVal info As ControlGraphicsInfoArgs, ByVal itemInfo As ViewInfo.BaseListBoxViewInfo.ItemInfo)
        ' The bar covers TextRect rather than Bounds, and the focus rectangle is requested only
        ' when the row's state includes Focus.
        DrawBar(info, itemInfo.TextRect, (itemInfo.State And DrawItemState.Focus) <> 0)
    End Sub

    Protected Overridable Sub DrawBar(ByVal info As ControlGraphicsInfoArgs, ByVal barBounds As Rectangle, ByVal focused As Boolean)
        info.Graphics.FillRectangle(SystemBrushes.Highlight, barBounds)
        If focused Then
            ' The focus rectangle uses the inverted highlight color, so it stays visible against
            ' the bar.
            XPaint.Graphics.DrawFocusRectangle(info.Graphics, barBounds, SystemColors.Highlight, ViewInfo.BaseListBoxViewInfo.GetContrastColor(SystemColors.Highlight))
        End If
    End Sub

    Protected Overridable Function CreateDrawItemEventArgs(ByVal info As ControlGraphicsInfoArgs, ByVal itemInfo As ViewInfo.BaseListBoxViewInfo.ItemInfo) As ListBoxDrawItemEventArgs
        ' The event gets the view info's style and the row's bounds, data, index and state, which
        ' is what a DrawItem handler sees and can change.
        Return New ListBoxDrawItemEventArgs(info.Graphics, info.ViewInfo.Style, itemInfo.Bounds, itemInfo.Item, itemInfo.Index, itemInfo.State)
    End Function
End Class

End Namespace
