' Supplies the view info for a memo-style blob editor, and the layout data and painting for a
' lookup popup. A column header's horizontal alignment is turned into a StringAlignment, and the
' painter reuses it for every cell in that column. Row info holds one visible row's per-column
' strings and bounds, while the hit test carries a point, a hit type and an index. The painter
' draws the base content, then the headers, then the grid background, rows and separator lines,
' taking all layout from a view info that must already be calculated. Cells are matched to headers
' by position, so each row's RecordStrings needs at least one entry per header.
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors.ViewInfo

	#Region "MemoExEdit"

	Public Class MemoExEditViewInfo
		Inherits BlobBaseEditViewInfo
		Public Sub New(ByVal item As RepositoryItem)
			MyBase.New(item)
		End Sub
		Public Overrides ReadOnly Property ImageIndex() As Integer
			Get
				' Empty or null display text picks image 1, and any other text picks image 0; for
				' example, "" with a two-image list gives 1.
				Dim res As Integer = If((String.IsNullOrEmpty(DisplayText)), 1, 0)
				' With exactly one image, index 0 is forced so that index 1 is never returned
				' against a one-item list.
				If Images IsNot Nothing AndAlso Images.Images.Count = 1 Then
					res = 0
				End If
				Return res
			End Get
		End Property

	End Class

	#End Region

End Namespace


Namespace DevExpress.XtraEditors.Popup


	#Region "LookUpColumnHeader Info"

	Public Class LookUpColumnHeaderObjectInfoArgs
		Inherits DevExpress.Utils.Drawing.HeaderObjectInfoArgs

		Public Sub New(ByVal column As LookUpColumnInfo)
			Me.column_Renamed = column
			' Alignment is computed once here, so later changes to the column's alignment are not
			' picked up by this header.
			CalcHeaderAlignment()
		End Sub

		Private column_Renamed As LookUpColumnInfo
		Public ReadOnly Property Column() As LookUpColumnInfo
			Get
				Return column_Renamed
			End Get
		End Property
		Private alignment_Renamed As StringAlignment
		Public ReadOnly Property Alignment() As StringAlignment
			Get
				Return alignment_Renamed
			End Get
		End Property


		Private Sub CalcHeaderAlignment()
			If Column Is Nothing Then
				alignment_Renamed = StringAlignment.Near
				Return
			End If
			Select Case Column.Alignment
				Case DevExpress.Utils.HorzAlignment.Near
					alignment_Renamed = StringAlignment.Near
					Exit Select
				Case DevExpress.Utils.HorzAlignment.Center
					alignment_Renamed = StringAlignment.Center
					Exit Select
				Case DevExpress.Utils.HorzAlignment.Far
					alignment_Renamed = StringAlignment.Far
					Exit Select
				' Default alignment follows the data: a column with Numeric format type is drawn
				' Far, and any other type is drawn Near.
				Case DevExpress.Utils.HorzAlignment.Default
					alignment_Renamed = If(Column.FormatType = DevExpress.Utils.FormatType.Numeric, StringAlignment.Far, StringAlignment.Near)
					Exit Select
			End Select
		End Sub
	End Class

	#End Region

	#Region "LookupRow Info"

	Public Class LookUpRowInfo

		Private recordStrings_Renamed As New System.Collections.Specialized.StringCollection()
		Private rowIndex_Renamed As Integer
		Private bounds_Renamed As Rectangle
		Public Sub New()
			Me.New(-1)
		End Sub
		''' <summary>
		''' The parameterless constructor passes -1, leaving the row without a row index until one
		''' is set.
		''' </summary>
		Public Sub New(ByVal rowIndex As Integer)
			Me.rowIndex_Renamed = rowIndex
			Me.bounds_Renamed = Rectangle.Empty
		End Sub
		Public Property RowIndex() As Integer
			Get
				Return rowIndex_Renamed
			End Get
			Set(ByVal value As Integer)
				rowIndex_Renamed = value
			End Set
		End Property
		Public ReadOnly Property RecordStrings() As System.Collections.Specialized.StringCollection
			Get
				Return recordStrings_Renamed
			End Get
		End Property
		Public Property Bounds() As Rectangle
			Get
				Return bounds_Renamed
			End Get
			Set(ByVal value As Rectangle)
				bounds_Renamed = value
			End Set
		End Property
	End Class

	#End Region

	#Region "LookupHitInfo"

	Public Class LookUpPopupHitTest
		Public Sub New()
			' Defaults to a point far outside any popup area at (-10000, -10000), with Index -1,
			' so an unset hit test matches no row.
			Me.New(New System.Drawing.Point(-10000, -10000))
		End Sub
		Public Sub New(ByVal pt As System.Drawing.Point)
			Me.pt_Renamed = pt
			Me.index_Renamed = -1
		End Sub
		Private type_Renamed As LookUpPopupHitType = LookUpPopupHitType.Unknown
		Public Property HitType() As LookUpPopupHitType
			Get
				Return type_Renamed
			End Get
			Set(ByVal value As LookUpPopupHitType)
				type_Renamed = value
			End Set
		End Property
		Private pt_Renamed As System.Drawing.Point
		Public ReadOnly Property Point() As System.Drawing.Point
			Get
				Return pt_Renamed
			End Get
		End Property
		Private index_Renamed As Integer
		Public Property Index() As Integer
			Get
				Return index_Renamed
			End Get
			Set(ByVal value As Integer)
				index_Renamed = value
			End Set
		End Property
	End Class

	#End Region

	Public Class PopupLookUpFormPainter
		Inherits PopupBaseSizeableFormPainter
		Protected Overrides Sub DrawContent(ByVal info As PopupFormGraphicsInfoArgs)
			MyBase.DrawContent(info)
			DrawHeaderPanel(info)
			DrawGrid(info)
		End Sub
		Protected Overridable Sub DrawHeaderPanel(ByVal info As PopupFormGraphicsInfoArgs)
			Dim vi As PopupLookUpEditFormViewInfo = TryCast(info.ViewInfo, PopupLookUpEditFormViewInfo)
			' Nothing is drawn when the header area is empty or has no height.
			If vi.HeaderRect.IsEmpty OrElse vi.HeaderHeight < 1 Then
				Return
			End If
			For i As Integer = 0 To vi.Headers.Count - 1
				Dim args As DevExpress.Utils.Drawing.ObjectInfoArgs = CType(vi.Headers(i), DevExpress.Utils.Drawing.ObjectInfoArgs)
				' The cache is attached only while each header is drawn and is cleared afterward,
				' so the header args do not keep a reference to it after painting.
				args.Cache = info.Cache
				vi.HeaderPainter.DrawObject(args)
				args.Cache = Nothing
			Next i
		End Sub
		Protected Overridable Sub DrawGrid(ByVal info As PopupFormGraphicsInfoArgs)
			Dim vi As PopupLookUpEditFormViewInfo = TryCast(info.ViewInfo, PopupLookUpEditFormViewInfo)
			If vi.GridRect.IsEmpty Then
				Return
			End If
			' The background is filled first so that the rows and separator lines paint over it.
			info.Graphics.FillRectangle(vi.GridStyle.BackBrush, vi.GridRect)
			DrawRows(info.Graphics, vi)
			DrawGridLines(info.Graphics, vi)
		End Sub
		Protected Overridable Sub DrawRows(ByVal g As Graphics, ByVal vi As PopupLookUpEditFormViewInfo)
			For i As Integer = 0 To vi.Rows.Count - 1
				DrawRow(g, CType(vi.Rows(i), LookUpRowInfo), vi)
			Next i
		End Sub
		Protected Overridable Sub DrawRow(ByVal g As Graphics, ByVal row As LookUpRowInfo, ByVal vi As PopupLookUpEditFormViewInfo)
			Dim brush As Brush = vi.GridStyle.ForeBrush
			' The selected row gets a highlight background, and its text brush switches to the
			' highlight text colour.
			If row.RowIndex = vi.SelectedIndex Then
				g.FillRectangle(SystemBrushes.Highlight, row.Bounds)
				brush = SystemBrushes.HighlightText
			End If
			For i As Integer = 0 To vi.Headers.Count - 1
				Dim headerInfo As LookUpColumnHeaderObjectInfoArgs = CType(vi.Headers(i), LookUpColumnHeaderObjectInfoArgs)
				Dim bounds As Rectangle = headerInfo.Bounds
				' The cell's horizontal extent comes from the header, inset 2 pixels on each side,
				' and its vertical extent comes from the row; for example, a header at Left 10
				' with Width 80 gives a text rectangle at x 12 with width 76.
				Dim textRect As New Rectangle(bounds.Left + 2, row.Bounds.Top, bounds.Width - 4, row.Bounds.Height)
				' CellFormat is shared by all cells and is changed for each one, so every cell
				' must set its own alignment before drawing.
				vi.CellFormat.Alignment = headerInfo.Alignment
				Dim text As String = row.RecordStrings(i)
				' Search-match colouring applies only to the selected row's auto-search column,
				' and only while search text is being typed.
				If row.RowIndex = vi.SelectedIndex AndAlso i = vi.AutoSearchHeaderIndex AndAlso vi.SearchText.Length > 0 Then
					DrawSelectedCell(g, text, textRect, vi)
				Else
					DevExpress.Utils.Paint.XPaint.Graphics.DrawString(g, text, vi.GridStyle.Font, brush, textRect, vi.CellFormat)
				End If
			Next i
		End Sub
		Private Sub DrawSelectedCell(ByVal g As Graphics, ByVal s As String, ByVal rect As Rectangle, ByVal vi As PopupLookUpEditFormViewInfo)
			Dim p As New DevExpress.Utils.Paint.MultiColorDrawStringParams() With {.Text = s, .Bounds = rect, .BackBrush = SystemBrushes.Highlight}

			' The shared CellFormat is cloned so that turning off trimming and wrapping does not
			' affect other cells; the clone is disposed after drawing.
			p.Format = CType(vi.CellFormat.Clone(), StringFormat)
			p.Format.Trimming = StringTrimming.None
			p.Format.FormatFlags = StringFormatFlags.NoClip Or StringFormatFlags.NoWrap

			p.Font = vi.GridStyle.Font
			' Two ranges split the text: the first SearchText.Length characters use window text on
			' the info colour, and the rest use the highlight colours. For example, "Berlin" with
			' search "Be" gives the ranges (0, 2) and (2, 4).
			p.Ranges = New DevExpress.Utils.Paint.CharacterRangeWithFormat() {New DevExpress.Utils.Paint.CharacterRangeWithFormat(0, vi.SearchText.Length, SystemBrushes.WindowText, SystemBrushes.Info), New DevExpress.Utils.Paint.CharacterRangeWithFormat(vi.SearchText.Length, s.Length - vi.SearchText.Length, SystemBrushes.HighlightText, SystemBrushes.Highlight)}
			DevExpress.Utils.Paint.XPaint.Graphics.MultiColorDrawString(g, p)
			p.Format.Dispose()
		End Sub
		Private Sub DrawGridLines(ByVal g As Graphics, ByVal vi As PopupLookUpEditFormViewInfo)
			If Not vi.Form.Properties.ShowLines Then
				Return
			End If
			For i As Integer = 0 To vi.Headers.Count - 1
				Dim headerInfo As LookUpColumnHeaderObjectInfoArgs = CType(vi.Headers(i), LookUpColumnHeaderObjectInfoArgs)
				' The last column gets no separator, so the lines fall only between columns, each
				' 1 pixel wide at a header's right edge minus one.
				If i = vi.Headers.Count - 1 Then
					Exit For
				End If
				g.FillRectangle(SystemBrushes.ActiveBorder, New Rectangle(headerInfo.Bounds.Right - 1, vi.GridRect.Top, 1, vi.GridRect.Height))
			Next i
			' When the size bar is not at the top, a 1-pixel line along its top edge separates it
			' from the grid.
			If Not vi.IsTopSizeBar Then
				g.FillRectangle(SystemBrushes.ActiveBorder, New Rectangle(vi.SizeBarRect.Left, vi.SizeBarRect.Top, vi.SizeBarRect.Width, 1))
			End If
		End Sub
	End Class

End Namespace
