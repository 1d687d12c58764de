' Prints tree list cells and works out the row and panel heights used for printing. A cell brick
' converts its document-unit rectangle to pixels, then draws the cell through the editor painter
' in pb and fills the margin around the value area. While drawing, it swaps the global
' XPaint.Graphics for a shared print paint object, raises the printer's isPrinting flag and
' publishes the cell as the tree list's PrintingCell, and undoes all three afterwards. The
' print-info object fills its height fields either from an existing view info or by measuring text
' in each named style.
#If Not ASP_COMMON Then
Imports DevExpress.Utils
Imports System
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Drawing.Drawing2D
Imports DevExpress.Utils.Paint
Imports System.Drawing.Printing
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraEditors.Drawing


Namespace DevExpress.XtraTreeList.Printing
	Friend Class CellBrick
		Inherits TL_TextBrick
		Implements IBrick
		''' <summary>
		''' pb starts as Nothing, so the caller must assign an editor painter before the brick is
		''' drawn.
		''' </summary>
		Friend Sub New(ByVal cell As ViewInfo.CellInfo, ByVal flags As PrintOptionsFlags, ByVal printer As TreeListPrinter, ByVal lp As Pen)
			MyBase.New(cell.Style, flags, String.Empty, lp)
			Me.cell = cell
			Me.printer = printer
			pb = Nothing
		End Sub

		Private Overloads Sub IBrick_Draw(ByVal g As Graphics, ByVal rf As RectangleF) Implements IBrick.Draw
			If g Is Nothing Then
				Return
			End If
			' br is the cell area that the editor paints; r is the area passed to DrawBorder.
			Dim br As Rectangle = Convert(rf)
			Dim r As Rectangle = SimpleConvert(rf)
			DrawText(g, br)
			DrawBorder(g, r)
		End Sub

		Protected Overrides Sub DrawText(ByVal g As Graphics, ByVal r As Rectangle)
			If cell.EditorViewInfo Is Nothing Then Return
			Dim oldPaint As XPaint = XPaint.Graphics
			' Painting goes through the shared print painter only during this call; the Finally
			' block restores the previous painter even if drawing throws.
			XPaint.Graphics = xp
			printer.isPrinting = True
			Dim gcache As New DevExpress.Utils.Drawing.GraphicsCache(g)
			Try
				TreeList.PrintingCell = cell
				' The layout is calculated inside r shrunk by CellTextIndent + 1 on each side, so
				' a 100-pixel-wide cell is laid out in 100 - 2*(CellTextIndent + 1) pixels.
				cell.CalcViewInfo(g, New Point(-1, -1), Rectangle.Inflate(r, - ViewInfo.CellInfo.CellTextIndent - 1, - ViewInfo.CellInfo.CellTextIndent - 1))
				cell.EditorViewInfo.Style = cell.Style
				' The parent style is linked only for this draw and is detached again two lines
				' below.
				If cell.ParentStyle IsNot Nothing Then cell.EditorViewInfo.Style.RealParent = cell.ParentStyle
				pb.Draw(New ControlGraphicsInfoArgs(cell.EditorViewInfo, gcache, r))
				xp.DrawRectangle(g, cell.EditorViewInfo.Style.BackPen, r)
				cell.EditorViewInfo.Style.RealParent = Nothing
				FillCellIndent(g, r, xp)
			Finally
				printer.isPrinting = False
				XPaint.Graphics = oldPaint
				TreeList.PrintingCell = Nothing
				gcache.Dispose()
			End Try
		End Sub

		''' <summary>
		''' Fills the four strips between br and the cell's value rectangle with the cell back
		''' brush, covering the indent that the editor does not paint.
		''' </summary>
		Protected Sub FillCellIndent(ByVal g As Graphics, ByVal br As Rectangle, ByVal pnt As XPaint)
			Dim valueRect As Rectangle = cell.CellValueRect
			Dim r As Rectangle
			'Top
			r = New Rectangle(br.Left, br.Top, br.Width, valueRect.Top - br.Top)
			pnt.FillRectangle(g, cell.Style.BackBrush, r)
			'Bottom
			r = New Rectangle(br.Left, valueRect.Bottom - 1, br.Width, br.Bottom - valueRect.Bottom + 1)
			pnt.FillRectangle(g, cell.Style.BackBrush, r)

			'Left
			r = New Rectangle(br.Left, valueRect.Top, valueRect.Left - br.Left, valueRect.Height)
			pnt.FillRectangle(g, cell.Style.BackBrush, r)
			'Right
			r = New Rectangle(valueRect.Right - 1, valueRect.Top, br.Right - valueRect.Right + 1, valueRect.Height)
			pnt.FillRectangle(g, cell.Style.BackBrush, r)
		End Sub

		''' <summary>
		''' Converts document units (1/300 inch) to pixels; ToInt32 rounds to the nearest integer,
		''' sending halves to the even neighbour.
		''' </summary>
		Public Shared Function Convert(ByVal doc As Single) As Integer
			Return System.Convert.ToInt32(GraphicsUnitConverter.Convert(doc, GraphicsUnit.Document, GraphicsUnit.Pixel))
		End Function

		Public Shared Function Convert(ByVal r As RectangleF) As Rectangle
			Return New Rectangle(CellBrick.Convert(r.X), CellBrick.Convert(r.Y), CellBrick.Convert(r.Width), CellBrick.Convert(r.Height))
		End Function

		Private ReadOnly Property TreeList() As TreeList
			Get
				Return cell.ColumnInfo.Column.TreeList
			End Get
		End Property
		Private cell As ViewInfo.CellInfo
		Private printer As TreeListPrinter
		Friend pb As BaseEditPainter
		Private Shared xp As XPaint = New XPrintPaint()
	End Class
	Friend Class TreeListPrintInfo
		Public ColumnPanelHeight As Integer = 0
		Public RowHeight As Integer = 0
		Public PreviewHeight As Integer = 0
		Public RowFooterHeight As Integer = 0
		Public FooterHeight As Integer = 0
		Public NeedsRecalc As Boolean = True
		Friend Sub New(ByVal ownerTreeList As TreeList)
			Me.ownerTreeList = ownerTreeList
		End Sub
		Friend Sub InitFrom(ByVal vi As ViewInfo.TreeListViewInfo)
			ColumnPanelHeight = vi.GetMinColumnPanelHeight()
			RowHeight = vi.RC.minRowHeight
			' With AutoRowHeight set, the minimum heights are kept; otherwise the on-screen row
			' and header heights replace them.
			If Not ownerTreeList.IsSetOption(PrintOptionsFlags.AutoRowHeight) Then
				RowHeight = vi.RowHeight
				ColumnPanelHeight = vi.ColumnPanelHeight
			End If
			PreviewHeight = vi.RC.previewRowHeight
			RowFooterHeight = vi.GetFooterPanelHeight(vi.RC.groupFooterCellHeight)
			FooterHeight = vi.GetFooterPanelHeight(vi.SummaryFooterInfo.CellHeight)
		End Sub
		Friend Sub InitFrom(ByVal vs As ViewStyleHashtable)
			Dim grDev As Graphics = ownerTreeList.CreateGraphics()
			Dim s As ViewStyle = vs("HeaderPanel")
			' Each height is one measured text line plus fixed padding; a style missing from the
			' table measures as 0, so only the padding remains.
			ColumnPanelHeight = GetMinHeight(grDev, s) + 6
			s = vs("Row")
			RowHeight = GetMinHeight(grDev, s) + 4 + ViewInfo.CellInfo.CellTextIndent
			If Not ownerTreeList.IsSetOption(PrintOptionsFlags.AutoRowHeight) Then
				RowHeight = System.Math.Max(RowHeight, ownerTreeList.ViewInfo.RowHeight)
				ColumnPanelHeight = System.Math.Max(ColumnPanelHeight, ownerTreeList.ViewInfo.ColumnPanelHeight)
			End If
			s = vs("Preview")
			' With 3 preview lines and a text height of 13, the preview height is 3 * 13 + 4 = 43.
			PreviewHeight = ownerTreeList.PreviewLineCount * GetMinHeight(grDev, s) + 4

			s = vs("GroupFooter")
			RowFooterHeight = GetMinHeight(grDev, s) + 6
			s = vs("FooterPanel")
			FooterHeight = GetMinHeight(grDev, s) + 8
			grDev.Dispose()
		End Sub
		Private Function GetMinHeight(ByVal g As Graphics, ByVal s As ViewStyle) As Integer
			If s Is Nothing Then Return 0
			' "Wg" includes both a tall capital and a descender, so the height covers a full text
			' line.
			Dim r As Integer = System.Convert.ToInt32(s.CalcTextSize(g, "Wg", 0).Height)
			Return r
		End Function
		Private ownerTreeList As TreeList
	End Class
End Namespace
#End If
