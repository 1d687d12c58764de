' Implements a popup form that the user resizes by dragging a grip, a blob popup form configured
' from its owner editor's properties, and a view-info object that lays out a popup's rectangles.
' Sizing is a mouse-driven cycle: a single left click on the grip starts it, each move recomputes
' a candidate rectangle drawn as an inverted frame on screen, and mouse-up copies that rectangle
' to the form's bounds. Hiding the popup mid-drag cancels the cycle. The view info gets the client
' rectangle by removing the border drawn by a painter chosen from the form's border style, and
' uses the same painter to turn a content size back into an outer size.
Imports System.Drawing.Drawing2D
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.Utils.Drawing.Helpers
Imports DevExpress.Utils.Controls

Namespace DevExpress.XtraEditors.Popup
	Public Class PopupBaseSizeableForm
		Inherits PopupBaseForm
		Public Sub New(ByVal ownerEdit As PopupBaseEdit)
			MyBase.New(ownerEdit)
			fSizingBounds = Rectangle.Empty
			fSizing = False
			fAllowSizing = True
		End Sub
		Private fAllowSizing As Boolean
		''' <summary>
		''' Gets or sets a value indicating whether the form can be resized by an user.
		''' </summary>
		Public Overridable Property AllowSizing() As Boolean
			Get
				Return fAllowSizing
			End Get
			Set(ByVal Value As Boolean)
				If AllowSizing = Value Then Return
				fAllowSizing = Value
			End Set
		End Property
		Public Overrides ReadOnly Property ResultValue() As Object
			Get
				Return Nothing
			End Get
		End Property
		Public Overrides Function CalcFormSize() As Size
			' Passes a 200 by 200 size to the base overload.
			Return CalcFormSize(New Size(200, 200))
		End Function
		Protected Overrides Function CreatePainter() As PopupBaseFormPainter
			Return New PopupBaseSizeableFormPainter()
		End Function
		Protected Overrides Function CreateViewInfo() As PopupBaseFormViewInfo
			Return New PopupBaseSizeableFormViewInfo(Me)
		End Function
		''' <summary>
		''' Typed view of the base view info; it yields Nothing if a subclass's CreateViewInfo
		''' returns some other type.
		''' </summary>
		Protected ReadOnly Property ViewInfo() As PopupBaseSizeableFormViewInfo
			Get
				Return TryCast(MyBase.ViewInfo, PopupBaseSizeableFormViewInfo)
			End Get
		End Property
		Public Overrides Sub HidePopupForm()
			' Cancelling first erases the on-screen frame and leaves Bounds unchanged before the
			' popup closes.
			If Sizing Then
				CancelSizing()
			End If
			MyBase.HidePopupForm()
		End Sub
		Public Overrides Sub ShowPopupForm()
			Dim p As Point = OwnerEdit.PointToScreen(Point.Empty)
			' The sizing bar goes on top when the popup opens above the editor. For example, with
			' the editor at screen Y 500 and the popup at Y 300, 500 > 300 selects the top bar.
			ViewInfo.IsTopSizeBar = p.Y > Location.Y
			MyBase.ShowPopupForm()
		End Sub
		Private fSizing As Boolean
		Protected Overridable ReadOnly Property Sizing() As Boolean
			Get
				Return fSizing
			End Get
		End Property
		''' <summary>
		''' During a drag, every move resizes the form whatever the buttons. Otherwise, hovering
		''' over the grip with no button pressed only shows the sizing cursor, and the cursor is
		''' reset on any other move.
		''' </summary>
		Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
			Dim ee As DXMouseEventArgs = DXMouseEventArgs.GetMouseArgs(e)
			Dim setSizing As Boolean = False
			If Not ee.Handled Then
				If Sizing Then
					DoSizing(New Point(e.X, e.Y))
					setSizing = True
					ee.Handled = True
				ElseIf e.Button = Windows.Forms.MouseButtons.None Then
					If ViewInfo.IsGripPoint(New Point(e.X, e.Y)) Then
						setSizing = True
						ee.Handled = True
					End If
				End If
				UpdateCursor(setSizing)
			End If
			MyBase.OnMouseMove(ee)
		End Sub
		Protected Overridable Sub UpdateCursor(ByVal setSizing As Boolean)
			If setSizing Then
				' The cursor shape follows the grip's corner, so diagonal directions match the
				' edges being moved.
				System.Windows.Forms.Cursor.Current = ViewInfo.GripPainter.CalcGripCursor(ViewInfo.GripObjectInfo.GripPosition)
			Else
				System.Windows.Forms.Cursor.Current = [Cursor]
			End If
		End Sub
		Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
			Dim ee As DXMouseEventArgs = DXMouseEventArgs.GetMouseArgs(e)
			If Not ee.Handled AndAlso ee.Button = Windows.Forms.MouseButtons.Left Then
				' Only a single click on the grip starts sizing, so double clicks reach the base
				' handler.
				If e.Clicks = 1 Then
					If ViewInfo.IsGripPoint(New Point(e.X, e.Y)) Then
						ee.Handled = True
						StartSizing()
					End If
				End If
			End If
			MyBase.OnMouseDown(ee)
		End Sub
		Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
			Dim ee As DXMouseEventArgs = DXMouseEventArgs.GetMouseArgs(e)
			' Releasing any button ends an active drag.
			If Sizing Then
				ee.Handled = True
				EndSizing()
			End If
			MyBase.OnMouseUp(ee)
		End Sub

		''' <summary>
		''' Lower bound that DoSizing applies to both dimensions.
		''' </summary>
		Protected Overridable ReadOnly Property MinFormSize() As Size
			Get
				Return New Size(100, 100)
			End Get
		End Property

		Protected Overridable Sub StartSizing()
			fSizing = True
			' Snapshot of the current bounds, which the first frame and the edge arithmetic start
			' from.
			SizingBounds = Bounds
			ShowSizingRect()
			UpdateCursor(True)
		End Sub
		Protected Overridable Sub EndSizing()
			If Not Sizing Then Return
			' CancelSizing clears the flag and erases the frame but leaves SizingBounds as it is,
			' so the last dragged rectangle becomes the new Bounds.
			CancelSizing()
			Bounds = SizingBounds
		End Sub
		Protected Overridable Sub CancelSizing()
			If Not Sizing Then Return
			fSizing = False
			HideSizingRect()
			UpdateCursor(False)
		End Sub
		Protected Overridable Sub DoSizing(ByVal p As Point)
			' SizingBounds comes from the form's Bounds, so the client point is converted to
			' screen coordinates before comparing.
			p = PointToScreen(p)
			Dim MinSize As Size = MinFormSize
			Dim NewSize As Size = Size.Empty
			Dim position As SizeGripPosition = ViewInfo.GripObjectInfo.GripPosition
			' Bottom grips move the bottom edge. Top grips move the top edge against a fixed
			' bottom; for example, Top 100, Bottom 400 and a pointer at Y 150 give a height of
			' 250.
			If position = SizeGripPosition.LeftBottom OrElse position = SizeGripPosition.RightBottom Then
				NewSize.Height = p.Y - SizingBounds.Top
			Else
				NewSize.Height = SizingBounds.Bottom - p.Y
			End If
			' Left grips move the left edge against a fixed right edge, and right grips measure
			' from the left edge.
			If position = SizeGripPosition.LeftBottom OrElse position = SizeGripPosition.LeftTop Then
				NewSize.Width = fSizingBounds.Right - p.X
			Else
				NewSize.Width = p.X - SizingBounds.X
			End If
			' Clamping comes after the edge arithmetic, so dragging past the opposite edge gives a
			' negative size that becomes the minimum size, anchored at the fixed edge.
			NewSize.Width = Math.Max(NewSize.Width, MinSize.Width)
			NewSize.Height = Math.Max(NewSize.Height, MinSize.Height)
			Dim r As Rectangle = SizingBounds
			r.Size = NewSize
			If position = SizeGripPosition.LeftTop OrElse position = SizeGripPosition.RightTop Then
				' Re-anchors to the fixed bottom edge; in the example, 400 - 250 puts Y at 150.
				r.Y = SizingBounds.Bottom - r.Height
			End If
			If position = SizeGripPosition.LeftBottom OrElse position = SizeGripPosition.LeftTop Then
				r.X = SizingBounds.Right - r.Width
			End If
			' The frame is inverted only when the rectangle changes, and it is hidden with the old
			' rectangle before replacing it, because a reversible frame is erased only by
			' redrawing the same rectangle.
			If SizingBounds <> r Then
				HideSizingRect()
				SizingBounds = r
				ShowSizingRect()
			End If
		End Sub
		Protected Overridable Sub ShowSizingRect()
			DrawSizingRect(True)
		End Sub
		Protected Overridable Sub HideSizingRect()
			DrawSizingRect(False)
		End Sub
		Private frameVisible As Boolean = False
		''' <summary>
		''' DrawReversibleFrame inverts screen pixels, so a second draw erases the first. The
		''' frameVisible check keeps repeated show or hide calls from toggling the frame out of
		''' step.
		''' </summary>
		Protected Overridable Sub DrawSizingRect(ByVal show As Boolean)
			If show = frameVisible Then Return
			ControlPaint.DrawReversibleFrame(SizingBounds, SystemColors.Control, Windows.Forms.FrameStyle.Thick)
			frameVisible = show
		End Sub
		Private fSizingBounds As Rectangle
		Protected Overridable Property SizingBounds() As Rectangle
			Get
				Return fSizingBounds
			End Get
			Set(ByVal Value As Rectangle)
				fSizingBounds = Value
			End Set
		End Property
	End Class

	Public Class BlobBasePopupForm
		Inherits CustomBlobPopupForm
		''' <summary>
		''' Nesting counter: each BeginControlUpdate must be paired with an EndControlUpdate.
		''' </summary>
		Private lockControlUpdate As Integer = 0
		Public Sub New(ByVal ownerEdit As BlobBaseEdit)
			MyBase.New(ownerEdit)
			' Whether the user may resize the popup comes from the owner editor's PopupSizeable
			' setting.
			AllowSizing = Me.OwnerEdit.Properties.PopupSizeable
		End Sub
		Public Overridable Sub BeginControlUpdate()
			lockControlUpdate += 1
		End Sub
		Public Overridable Sub EndControlUpdate()
			lockControlUpdate -= 1
		End Sub
		Protected Overrides ReadOnly Property DefaultBlobFormSize() As Size
			Get
				Return OwnerEdit.Properties.PopupStartSize
			End Get
		End Property
		Protected Overridable ReadOnly Property IsControlUpdateLocked() As Boolean
			Get
				' True while any BeginControlUpdate call has no matching EndControlUpdate.
				Return lockControlUpdate <> 0
			End Get
		End Property
		Protected Overrides Sub SetupButtons()
			fShowOkButton = True
			fCloseButtonStyle = BlobCloseButtonStyle.Caption
		End Sub
		Public Shadows ReadOnly Property OwnerEdit() As BlobBaseEdit
			Get
				Return TryCast(MyBase.OwnerEdit, BlobBaseEdit)
			End Get
		End Property
		Public Overrides Sub ShowPopupForm()
			' The OK button starts disabled each time the popup is shown.
			OkButton.Enabled = False
			MyBase.ShowPopupForm()
		End Sub
	End Class
	Public Class PopupBaseFormViewInfo
		Protected fPaintStyle As ViewStyle
		Private fGInfo As GraphicsInfo
		Private fIsReady As Boolean
		Public Sub New(ByVal form As PopupBaseForm)
			Me.fForm = form
			fGInfo = New GraphicsInfo()
			UpdatePainters()
		End Sub
		Public Overridable ReadOnly Property PaintStyle() As ViewStyle
			Get
				Return fPaintStyle
			End Get
		End Property
		Public Overridable ReadOnly Property StyleBorder() As ViewStyle
			Get
				Return Me.Form.Properties.StyleBorder
			End Get
		End Property
		Private fForm As PopupBaseForm
		Public Overridable ReadOnly Property Form() As PopupBaseForm
			Get
				Return fForm
			End Get
		End Property
		Public Overridable ReadOnly Property IsReady() As Boolean
			Get
				Return fIsReady
			End Get
		End Property
		Protected Overridable ReadOnly Property GInfo() As GraphicsInfo
			Get
				Return fGInfo
			End Get
		End Property
		Protected fBorderPainter As BorderPainter
		Protected Overridable Sub UpdatePainters()
			' Styles without a case, and Flat, both get the flat border painter.
			Select Case Me.Form.Properties.PopupBorderStyle
				Case DevExpress.XtraEditors.Controls.PopupBorderStyles.NoBorder
					fBorderPainter = New EmptyBorderPainter()
					Exit Select
				Case DevExpress.XtraEditors.Controls.PopupBorderStyles.Flat
					fBorderPainter = New HotFlatBorderPainter()
					Exit Select
				Case DevExpress.XtraEditors.Controls.PopupBorderStyles.Style3D
					fBorderPainter = New Border3DRaisedPainter()
					Exit Select
				Case DevExpress.XtraEditors.Controls.PopupBorderStyles.Simple
					fBorderPainter = New SimpleBorderPainter()
					Exit Select
				Case Else
					fBorderPainter = New HotFlatBorderPainter()
					Exit Select
			End Select
		End Sub
		Protected Overridable Sub Clear()
			fIsReady = False
			fContentRect = Rectangle.Empty
			fClientRect = fContentRect
			fBounds = fClientRect
		End Sub
		''' <summary>
		''' Order matters: state is cleared, the style is refreshed, and the painter is reselected
		''' before the rectangles are measured with the given graphics. IsReady becomes True only if
		''' CalcRects returns without throwing.
		''' </summary>
		Public Overridable Sub CalcViewInfo(ByVal g As Graphics, ByVal bounds As Rectangle)
			Clear()
			UpdateFromForm()
			UpdatePainters()
			GInfo.AddGraphics(g)
			Try
				fBounds = bounds
				CalcRects()
			Finally
				GInfo.ReleaseGraphics()
			End Try
			fIsReady = True
		End Sub
		Protected fBounds As Rectangle
		Public Overridable ReadOnly Property Bounds() As Rectangle
			Get
				Return fBounds
			End Get
		End Property
		Protected fContentRect As Rectangle
		Public Overridable ReadOnly Property ContentRect() As Rectangle
			Get
				Return fContentRect
			End Get
		End Property
		Protected fClientRect As Rectangle
		Public Overridable ReadOnly Property ClientRect() As Rectangle
			Get
				Return fClientRect
			End Get
		End Property

		Protected Overridable Sub UpdateFromForm()
			fPaintStyle = Me.Form.Properties.Style
		End Sub

		Protected Overridable Sub CalcRects()
			CalcClientRect(Bounds)
			CalcContentRect(ClientRect)
		End Sub
		Protected Overridable Sub CalcClientRect(ByVal bounds As Rectangle)
			Dim cache As New GraphicsCache(GInfo.Graphics)
			' The client rectangle is the bounds minus the border the current painter draws.
			fClientRect = BorderPainter.GetObjectClientRectangle(New BorderObjectInfoArgs(cache, bounds, Nothing))
			cache.Dispose()
		End Sub
		Protected Overridable Sub CalcContentRect(ByVal bounds As Rectangle)
			' Content fills the whole client area here; overrides can shrink it.
			fContentRect = bounds
		End Sub

		''' <summary>
		''' Inverse of CalcClientRect: grows a content size by the border's thickness, giving the
		''' outer size the popup needs.
		''' </summary>
		Public Overridable Function CalcSizeByContentSize(ByVal contentSize As Size) As Size
			Dim resSize As Size = contentSize
			GInfo.AddGraphics(Nothing)
			Try
				Dim cache As New GraphicsCache(GInfo.Graphics)
				resSize = BorderPainter.CalcBoundsByClientRectangle(New BorderObjectInfoArgs(cache, New Rectangle(Point.Empty, contentSize), Nothing)).Size
				cache.Dispose()
			Finally
				GInfo.ReleaseGraphics()
			End Try
			Return resSize
		End Function
		Public Overridable ReadOnly Property BorderPainter() As BorderPainter
			Get
				Return fBorderPainter
			End Get
		End Property
		Public Overridable Sub BeginPaint()
		End Sub
		Public Overridable Sub EndPaint()
		End Sub
		Public Overridable ReadOnly Property State() As ObjectState
			Get
				' Always reports Selected, whatever the form's state.
				Return ObjectState.Selected
			End Get
		End Property
	End Class

End Namespace
