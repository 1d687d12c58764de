' Paints a tab control in the Windows XP style by handing the page client area and each tab header
' to painters held by the control's view info. Before the client area is painted, the Graphics
' clip is copied onto the native device context, so native drawing stays inside it. Headers get
' their drawing arguments from the header view info, then their image and text are drawn on top.
Imports System
Imports System.Drawing
Imports DevExpress.Utils.Drawing
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D

Namespace DevExpress.XtraTab.Drawing
	Public Class WindowsXPTabPainter
		Inherits BaseTabPainter

		Public Sub New(ByVal tabControl As DevExpress.XtraTab.IXtraTab)
			MyBase.New(tabControl)
		End Sub

		''' <summary>
		''' Does nothing when the page bounds need no redraw; otherwise syncs the native clip region
		''' and draws the client area in the Normal state.
		''' </summary>
		Protected Overrides Sub DrawPageClient(ByVal e As TabDrawArgs)
			If Not IsNeedDrawRect(e, e.ViewInfo.PageBounds) Then Return

			UpdateClipRegion(e.Graphics)
			Dim vi As DevExpress.XtraTab.ViewInfo.WindowsXPTabControlViewInfo = TryCast(e.ViewInfo, DevExpress.XtraTab.ViewInfo.WindowsXPTabControlViewInfo)
			vi.TabPageClientPainter.DrawObject(New DevExpress.Utils.Drawing.ObjectInfoArgs(e.Cache, e.ViewInfo.PageBounds, DevExpress.Utils.Drawing.ObjectState.Normal))
		End Sub

		''' <summary>
		''' Draws the client background for the given style in coordinates relative to the page
		''' client area: the page rectangle is moved to the origin, then shifted by the
		''' page-to-client offset. Example: page at (10,30) and client at (12,32) give a rectangle
		''' at (-2,-2).
		''' </summary>
		Public Overrides Sub DrawPageClient(ByVal e As TabDrawArgs, ByVal style As DevExpress.Utils.ViewStyle)
			Dim vi As DevExpress.XtraTab.ViewInfo.WindowsXPTabControlViewInfo = TryCast(e.ViewInfo, DevExpress.XtraTab.ViewInfo.WindowsXPTabControlViewInfo)
			Dim pr As Rectangle = e.ViewInfo.PageBounds
			pr.Offset(-pr.X, -pr.Y)
			pr.Offset(vi.PageBounds.X - vi.PageClientBounds.X, vi.PageBounds.Y - vi.PageClientBounds.Y)
			vi.TabPageClientPainter.DrawObject(New DevExpress.Utils.Drawing.ObjectInfoArgs(e.Cache, pr, DevExpress.Utils.Drawing.ObjectState.Normal))
		End Sub

		<System.Runtime.InteropServices.DllImport("GDI32.dll", EntryPoint:="SelectClipRgn")> _
		Friend Shared Function SelectClipRgn(ByVal hdc As IntPtr, ByVal hrgn As IntPtr) As Integer
		End Function

		''' <summary>
		''' Header page info and the cache are combined into one argument object for the page
		''' painter; image and text are drawn afterwards so they sit above the header background.
		''' </summary>
		Protected Overrides Sub DrawHeaderPage(ByVal e As TabDrawArgs, ByVal pInfo As DevExpress.XtraTab.ViewInfo.BaseTabPageViewInfo)
			Dim vi As DevExpress.XtraTab.ViewInfo.WindowsXPTabHeaderViewInfo = TryCast(e.ViewInfo.HeaderInfo, DevExpress.XtraTab.ViewInfo.WindowsXPTabHeaderViewInfo)
			Dim tcVi As DevExpress.XtraTab.ViewInfo.WindowsXPTabControlViewInfo = TryCast(e.ViewInfo, DevExpress.XtraTab.ViewInfo.WindowsXPTabControlViewInfo)
            Dim oInfo As XPTabPageObjectInfoArgs = vi.UpdatePageInfo(pInfo)
            oInfo.Cache = e.Cache
			tcVi.TabPagePainter.DrawObject(oInfo)
			DrawHeaderPageImageText(e, pInfo)
		End Sub

		''' <summary>
		''' A missing clip passes a zero region handle, which clears native clipping. The device
		''' context is released before the region handle is freed and the Region disposed.
		''' </summary>
		Protected Overrides Sub UpdateClipRegion(ByVal g As Graphics)
			Dim clip As Region = g.Clip
			Dim hrgn As IntPtr = If(clip Is Nothing, IntPtr.Zero, clip.GetHrgn(g))
			Dim hdc As IntPtr = g.GetHdc()
			SelectClipRgn(hdc, hrgn)
			g.ReleaseHdc(hdc)
			If clip IsNot Nothing Then
				If hrgn <> IntPtr.Zero Then clip.ReleaseHrgn(hrgn)
				clip.Dispose()
			End If
		End Sub
	End Class
End Namespace
