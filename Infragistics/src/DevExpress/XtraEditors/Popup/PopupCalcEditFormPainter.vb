Namespace DevExpress.XtraEditors.Popup
	Public Class PopupCalcEditFormPainter
		Inherits PopupBaseSizeableFormPainter

		Protected Overrides Sub DrawContent(ByVal info As PopupFormGraphicsInfoArgs)
			MyBase.DrawContent(info)
			Dim svi As PopupCalcEditFormViewInfo = TryCast(info.ViewInfo, PopupCalcEditFormViewInfo)
			If Not svi.ShowSizeBar Then
				Return
			End If
			' A one-pixel line inset by CalcBtnIndent on both sides. It sits on the size bar's
			' bottom row when the bar is on top, else on its top row. For example,
			' ContentRect.Left 0, width 200 and indent 4 give x 4 and width 192.
			Dim separatorRect As New Rectangle(svi.ContentRect.Left + svi.CalcBtnIndent, If(svi.IsTopSizeBar, svi.SizeBarRect.Bottom - 1, svi.SizeBarRect.Top), svi.ContentRect.Width - 2 * svi.CalcBtnIndent, 1)
			info.Cache.Graphics.FillRectangle(System.Drawing.SystemBrushes.ControlDark, separatorRect)
		End Sub
	End Class
End Namespace
