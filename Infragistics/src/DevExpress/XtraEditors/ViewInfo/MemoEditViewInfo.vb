' Computes the layout and measured height of the memo editor and draws its background and text.
' CalcContentRect derives two rectangles from the content area: MemoBounds, which is empty when
' the border painter draws no border, and the text rectangle, inset by one pixel when a border is
' present. The painter fills MemoBounds when it exists and draws the display text, wrapped and
' trimmed with an ellipsis, into the text rectangle. CalcHeight measures either the full text or a
' fixed number of lines at a given width.
#Region "Using"
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraEditors.Drawing
#End Region

Namespace DevExpress.XtraEditors.ViewInfo

	#Region "MemoEditViewInfo"
	Public Class MemoEditViewInfo
		Inherits TextEditViewInfo
		Implements IHeightAdaptable

		Public Sub New(ByVal item As RepositoryItem)
			MyBase.New(item)
		End Sub

		Private memoBoundsCore As Rectangle
		Public ReadOnly Property MemoBounds() As Rectangle
			Get
				Return memoBoundsCore
			End Get
		End Property

		Public Overrides ReadOnly Property DefaultAllowDrawFocusRect() As Boolean
			Get
				Return False
			End Get
		End Property
		Public ReadOnly Property Item() As RepositoryItemMemoEdit
			Get
				Return TryCast(MyBase.Item, RepositoryItemMemoEdit)
			End Get
		End Property
		Public Overrides ReadOnly Property IsSupportIncrementalSearch() As Boolean
			Get
				Return False
			End Get
		End Property
		Public Overrides Sub Reset()
			' Cleared before the base reset so a stale rectangle is not used before the next
			' CalcContentRect.
			memoBoundsCore = Rectangle.Empty
			MyBase.Reset()
		End Sub
		Protected Overrides Sub CalcContentRect(ByVal bounds As Rectangle)
			MyBase.CalcContentRect(bounds)
			memoBoundsCore = ContentRect
			Me.fMaskBoxRect = memoBoundsCore
			' With no border, MemoBounds stays empty, which makes the painter fall back to the
			' base background drawing.
			If TypeOf BorderPainter Is EmptyBorderPainter Then
				memoBoundsCore = Rectangle.Empty
			Else
				Me.fMaskBoxRect.Inflate(-1, -1)
			End If
		End Sub

		''' <summary>
		''' Uses a dummy 100-pixel-high rectangle to learn how much of the height the border takes.
		''' For example, with the client rect bottom at 97, LinesCount 3 and a line height of 13: h
		''' = 14*3 = 42, and the result is 42 + 100 - 97 + 1 = 46.
		''' </summary>
		Private Function IHeightAdaptable_CalcHeight(ByVal cache As GraphicsCache, ByVal width As Integer) As Integer Implements IHeightAdaptable.CalcHeight
			Dim bv As New DevExpress.Utils.Drawing.BorderObjectInfoArgs(cache)
			bv.Bounds = New Rectangle(0, 0, width, 100)
			Dim r As Rectangle = BorderPainter.GetObjectClientRectangle(bv)
			If Not(TypeOf BorderPainter Is EmptyBorderPainter) Then
				r.Inflate(-1, -1)
			End If
			Dim text As String = ""
			' With a fixed line count, an empty string is measured, so the per-line height does
			' not depend on the current content.
			If Item.LinesCount = 0 Then
				text = Me.DisplayText
			End If
			Dim h As Integer = CalcTextSizeCore(cache.Graphics, text, r.Width).Height + 1
			If Item.LinesCount <> 0 Then
				h *= Item.LinesCount
			End If
			Return h + 100 - r.Bottom + 1
		End Function
		''' <summary>
		''' Tooltips are sized to the inset text rectangle, the same area the painter draws text
		''' into.
		''' </summary>
		Protected Overrides Function GetTextToolTipWidth() As Integer
			Return Me.MaskBoxRect.Width
		End Function
	End Class
	#End Region
End Namespace

Namespace DevExpress.XtraEditors.Drawing
	#Region "MemoEditPainter"
	Public Class MemoEditPainter
		Inherits TextEditPainter

		''' <summary>
		''' One format shared by all painters: text is anchored top-left, trimmed with an ellipsis
		''' when it overflows, and an ampersand is drawn literally instead of as an access-key
		''' marker.
		''' </summary>
		Shared memoStringFormat As StringFormat
		Shared Sub New()
			memoStringFormat = New StringFormat()
			memoStringFormat.Trimming = StringTrimming.EllipsisCharacter
			memoStringFormat.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.None
			memoStringFormat.Alignment = StringAlignment.Near
			memoStringFormat.LineAlignment = StringAlignment.Near
		End Sub

		Protected Overrides Sub DrawTextBoxArea(ByVal info As ControlGraphicsInfoArgs)
			Dim mev As MemoEditViewInfo = TryCast(info.ViewInfo, MemoEditViewInfo)
			If Not mev.FillBackground OrElse mev.MemoBounds.IsEmpty Then
				MyBase.DrawTextBoxArea(info)
				Return
			End If
			' Only the memo's own bounds are filled, with the back brush and a one-pixel argument.
			DrawRectangle(info, mev.PaintStyle.BackBrush, mev.MemoBounds, 1)
		End Sub

		Protected Overrides Sub DrawText(ByVal info As ControlGraphicsInfoArgs)
			Dim mev As TextEditViewInfo = TryCast(info.ViewInfo, TextEditViewInfo)
			If Not mev.AllowDrawText Then
				Return
			End If
			' Skipped when field-binding display is on and the editor has binding text to show.
			If BaseEditViewInfo.ShowFieldBindings AndAlso mev.GetDataBindingText() <> "" Then
				Return
			End If
			Dim bounds As Rectangle = mev.MaskBoxRect
			info.Cache.Paint.DrawString(info.Graphics, mev.DisplayText, mev.PaintStyle.Font, mev.PaintStyle.ForeBrush, bounds, MemoEditPainter.memoStringFormat)
		End Sub
	End Class
	#End Region
End Namespace
