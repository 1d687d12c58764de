' Paints popup forms by placing all drawing between the view info's BeginPaint and EndPaint calls.
' It fills the client area first and then draws the border over it. The sizeable subclass adds the
' size grip when both the size bar and the grip are shown.
Imports DevExpress.Utils.Drawing

Namespace DevExpress.XtraEditors.Popup
	Public Class PopupBaseFormPainter
		Public Overridable Sub Draw(ByVal info As PopupFormGraphicsInfoArgs)
			info.ViewInfo.BeginPaint()
			Try
				DrawContent(info)
				DrawBorder(info)
			Finally
				' Sits in Finally, so EndPaint runs even if drawing throws.
				info.ViewInfo.EndPaint()
			End Try
		End Sub

		Protected Overridable Sub DrawBorder(ByVal info As PopupFormGraphicsInfoArgs)
			info.ViewInfo.BorderPainter.DrawObject(New BorderObjectInfoArgs(info.Cache, info.Bounds, info.ViewInfo.StyleBorder, Nothing, info.ViewInfo.State))
		End Sub

		Protected Overridable Sub DrawContent(ByVal info As PopupFormGraphicsInfoArgs)
			Dim vi As PopupBaseFormViewInfo = info.ViewInfo
			info.Cache.Paint.FillRectangle(info.Graphics, vi.PaintStyle.BackBrush, vi.ClientRect)
		End Sub
	End Class

	Public Class PopupBaseSizeableFormPainter
		Inherits PopupBaseFormPainter

		Protected Overrides Sub DrawContent(ByVal info As PopupFormGraphicsInfoArgs)
			MyBase.DrawContent(info)
			Dim svi As PopupBaseSizeableFormViewInfo = TryCast(info.ViewInfo, PopupBaseSizeableFormViewInfo)
			If Not svi.ShowSizeBar Then
				Return
			End If
			If svi.ShowSizeGrip Then
				' The grip info borrows the paint cache only for this draw and drops it right
				' after, so it holds no cache between paints.
				svi.GripObjectInfo.Cache = info.Cache
				svi.GripPainter.DrawObject(svi.GripObjectInfo)
				svi.GripObjectInfo.Cache = Nothing
			End If
		End Sub
	End Class
End Namespace
