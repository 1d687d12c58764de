' Paints text editors in layers. TextEditPainter draws the base content and then the text, or only
' the background strips when content drawing is off. ButtonEditPainter draws its buttons on top of
' that, and BlobBaseEditPainter then adds a centered glyph. Each DrawContent override calls the
' base first, so each later layer is painted over the earlier ones. All state comes from the view
' info in ControlGraphicsInfoArgs, cast to the type each class expects.
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.Utils
Imports DevExpress.Utils.Paint
Imports DevExpress.XtraEditors.Drawing
Imports DevExpress.Utils.Drawing

Namespace DevExpress.XtraEditors.Drawing
	Public Class TextEditPainter
		Inherits BaseEditPainter

		''' <summary>
		''' Fills only the bands of the content rectangle above and below the mask box and leaves
		''' the mask box unpainted. For example, ContentRect Y=0 with height 20 and MaskBoxRect Y=3
		''' with height 14 give a top band from 0 to 3 and a bottom band from 17 to 20.
		''' </summary>
		Protected Overridable Sub DrawTextBoxArea(ByVal info As ControlGraphicsInfoArgs)
			Dim vi As TextEditViewInfo = TryCast(info.ViewInfo, TextEditViewInfo)
			' When filling is off or the mask box covers the whole content, there is no band to
			' paint.
			If (Not vi.FillBackground) OrElse (vi.MaskBoxRect = vi.ContentRect) Then
				Return
			End If
			Dim delta As Rectangle = vi.ContentRect
			delta.Height = vi.MaskBoxRect.Y - vi.ContentRect.Y
			' A zero or negative height means the mask box reaches the content edge, so that band
			' is skipped.
			If delta.Height > 0 Then
				info.Paint.FillRectangle(info.Graphics, vi.PaintStyle.BackBrush, delta)
			End If
			delta.Y = vi.MaskBoxRect.Bottom
			delta.Height = vi.ContentRect.Bottom - vi.MaskBoxRect.Bottom
			If delta.Height > 0 Then
				info.Paint.FillRectangle(info.Graphics, vi.PaintStyle.BackBrush, delta)
			End If
		End Sub
		''' <summary>
		''' When content drawing is not allowed, only the background bands are painted, and both the
		''' base content and the text are skipped.
		''' </summary>
		Protected Overrides Sub DrawContent(ByVal info As ControlGraphicsInfoArgs)
			Dim vi As TextEditViewInfo = TryCast(info.ViewInfo, TextEditViewInfo)
			If Not vi.AllowDrawContent Then
				DrawTextBoxArea(info)
				Return
			End If
			MyBase.DrawContent(info)
			DrawText(info)
		End Sub

		Protected Overridable Sub DrawText(ByVal info As ControlGraphicsInfoArgs)
			Dim vi As TextEditViewInfo = TryCast(info.ViewInfo, TextEditViewInfo)
			If Not vi.AllowDrawText Then
				Return
			End If
			If vi.MaskBoxRect.IsEmpty Then
				Return
			End If
			Dim rect As Rectangle = vi.MaskBoxRect
			Dim matched As Boolean = False
			' The match is case-insensitive because both strings are lowercased. It counts when
			' the display text equals the matched string or starts with it.
			If vi.IsSupportIncrementalSearch AndAlso vi.MatchedString.Length > 0 Then
				Dim txt As String = vi.DisplayText.ToLower()
				Dim ms As String = vi.MatchedString.ToLower()
				If txt = ms OrElse BaseEdit.StringStartsWidth(txt, ms) Then
					matched = True
					DrawMachtedString(info, rect, vi.DisplayText, vi.MatchedString, vi.PaintStyle, vi.IsInvertIncrementalSearchString)
				End If
			End If
			If (Not matched) Then
				' When field bindings are shown and a binding text exists, the display text is not
				' drawn.
				If BaseEditViewInfo.ShowFieldBindings AndAlso vi.GetDataBindingText() <> "" Then
					Return
				End If
				DrawString(info, rect, vi.DisplayText, vi.PaintStyle)
			End If
		End Sub

		Protected Overridable Sub DrawString(ByVal info As ControlGraphicsInfoArgs, ByVal bounds As Rectangle, ByVal text As String, ByVal style As ViewStyle)
			style.DrawString(info.Cache, text, bounds, style.ForeBrush)
		End Sub
		''' <summary>
		''' Temporarily sets the shared StringFormat to the style's default horizontal alignment.
		''' The Finally block restores the old alignment even if drawing throws, so the format is
		''' left as it was found.
		''' </summary>
		Protected Overridable Sub DrawMachtedString(ByVal info As ControlGraphicsInfoArgs, ByVal bounds As Rectangle, ByVal text As String, ByVal matchedText As String, ByVal style As ViewStyle, ByVal invert As Boolean)
			Dim sf As StringFormat = style.StrFormat
			Dim alignment As StringAlignment = sf.Alignment
			Try
				sf.Alignment = style.HorzAlignmentToStringAlignment(style.DefaultHorzAlignment)
				DrawMachtedString(info, bounds, text, matchedText, style.Font, style, sf, invert)
			Finally
				sf.Alignment = alignment
			End Try
		End Sub

		Protected Overridable Sub DrawMachtedString(ByVal info As ControlGraphicsInfoArgs, ByVal bounds As Rectangle, ByVal text As String, ByVal matchedText As String, ByVal font As Font, ByVal style As ViewStyle, ByVal strFormat As StringFormat, ByVal invert As Boolean)
			' Shifts the drawing bounds two pixels to the left before the colored string is drawn.
			bounds.Offset(-2, 0)
			Dim p As New MultiColorDrawStringParams()
			p.Font = font
			p.Text = text
			p.Bounds = bounds
			p.BackBrush = style.BackBrush
			p.Format = strFormat
			' Clamps the match to the text length so the second range length cannot go negative.
			' For example, text "ab" and match "abc" give ranges (0,2) and (2,0).
			If matchedText.Length > text.Length Then
				matchedText = text
			End If
			' Normally the matched prefix uses the system highlight colors and the tail uses the
			' style colors. Invert swaps these, so the unmatched tail is highlighted instead.
			If invert Then
				p.Ranges = New CharacterRangeWithFormat() {New CharacterRangeWithFormat(0, matchedText.Length, style.ForeBrush, style.BackBrush), New CharacterRangeWithFormat(matchedText.Length, text.Length - matchedText.Length, System.Drawing.SystemBrushes.HighlightText, System.Drawing.SystemBrushes.Highlight)}
			Else
				p.Ranges = New CharacterRangeWithFormat() {New CharacterRangeWithFormat(0, matchedText.Length, System.Drawing.SystemBrushes.HighlightText, System.Drawing.SystemBrushes.Highlight), New CharacterRangeWithFormat(matchedText.Length, text.Length - matchedText.Length, style.ForeBrush, style.BackBrush)}
			End If
			XPaint.Graphics.MultiColorDrawString(info.Cache.Graphics, p)
		End Sub
	End Class
	Public Class ButtonEditPainter
		Inherits TextEditPainter

		''' <summary>
		''' Buttons are drawn in two passes over both sides. Normal and disabled buttons go first,
		''' and buttons in any other state come second, so those are painted on top.
		''' </summary>
		Protected Overrides Sub DrawContent(ByVal info As ControlGraphicsInfoArgs)
			MyBase.DrawContent(info)
			Dim vi As ButtonEditViewInfo = TryCast(info.ViewInfo, ButtonEditViewInfo)
			DrawButtons(info, vi.RightButtons, True)
			DrawButtons(info, vi.LeftButtons, True)
			DrawButtons(info, vi.RightButtons, False)
			DrawButtons(info, vi.LeftButtons, False)
		End Sub
		Protected Overridable Sub DrawButtons(ByVal info As ControlGraphicsInfoArgs, ByVal collection As EditorButtonObjectCollection, ByVal drawNormalDisabled As Boolean)
			Dim vi As ButtonEditViewInfo = TryCast(info.ViewInfo, ButtonEditViewInfo)
			For Each buttonInfo As EditorButtonObjectInfoArgs In collection
				Dim isNormalOrDisabled As Boolean = buttonInfo.State = ObjectState.Normal OrElse buttonInfo.State = ObjectState.Disabled
				If isNormalOrDisabled = drawNormalDisabled Then
					' The shared cache is lent to each button only while it draws, then cleared so
					' the button args do not keep it.
					buttonInfo.Cache = info.Cache
					vi.GetButtonPainter(buttonInfo).DrawObject(buttonInfo)
					buttonInfo.Cache = Nothing
				End If
			Next buttonInfo
		End Sub
	End Class
	Public Class BlobBaseEditPainter
		Inherits ButtonEditPainter
		Protected Overrides Sub DrawContent(ByVal info As ControlGraphicsInfoArgs)
			MyBase.DrawContent(info)
			DrawGlyph(info)
		End Sub

		''' <summary>
		''' Skipped when the icon is hidden, the image size is empty, or the text editor is hidden.
		''' </summary>
		Protected Overridable Sub DrawGlyph(ByVal info As ControlGraphicsInfoArgs)
			Dim vi As BlobBaseEditViewInfo = TryCast(info.ViewInfo, BlobBaseEditViewInfo)
			If (Not vi.Item.ShowIcon) OrElse vi.ImageSize.IsEmpty OrElse vi.Item.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor Then
				Return
			End If
			Dim r As Rectangle = vi.ContentRect
			r.Y = vi.ContentRect.Y
			r.Size = vi.ImageSize
			' Integer centering: content 40 wide and image 16 wide give an offset of (40-16)\2 =
			' 12.
			r.X += (vi.ContentRect.Width - vi.ImageSize.Width) \ 2
			r.Y += (vi.ContentRect.Height - vi.ImageSize.Height) \ 2
			' Otherwise, if filling is on, the area returned by UpdateRectangle is filled with the
			' back brush.
			If vi.IsExistImage AndAlso CheckRectangle(vi.ContentRect, r) Then
				info.Cache.Paint.DrawImage(info, vi.Images, vi.ImageIndex, r, vi.State <> ObjectState.Disabled)
			Else
				If vi.FillBackground Then
					info.Cache.Paint.FillRectangle(info.Graphics, vi.PaintStyle.BackBrush, UpdateRectangle(vi.ContentRect, r))
				End If
			End If
		End Sub
	End Class
End Namespace
