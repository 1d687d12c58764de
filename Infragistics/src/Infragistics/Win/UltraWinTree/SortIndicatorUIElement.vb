' Paints a small sort glyph for a tree column header as two outlines, one in the dark control
' color and one in the light highlight color, picked by the direction held in _sortType. The
' header element either creates this element or re-initializes a reused one with the column's
' SortType, then sets its Rect. DrawForeground shifts a fixed point set to that Rect.
Imports Infragistics.Shared
Imports Infragistics.Win.Layout

Namespace Infragistics.Win.UltraWinTree

	''' <summary>
	''' Draws the sort indicator inside a column header.
	''' </summary>
	Public Class SortIndicatorUIElement
		Inherits UIElement


		''' <summary>
		''' Only Ascending or Descending is ever stored, because Initialize folds every other value
		''' into Descending.
		''' </summary>
		Private _sortType As SortType = SortType.Ascending

		Public Sub New(ByVal parent As UltraTreeNodeColumnHeaderUIElement, ByVal sortType As SortType)
			MyBase.New(parent)

			Me.Initialize(sortType)
		End Sub

		''' <summary>
		''' Called by the constructor and again when the header reuses an existing element, so the
		''' stored direction follows the latest SortType. Any value other than Ascending, such as
		''' None, is drawn with the descending point sets.
		''' </summary>
		Public Sub Initialize(ByVal sortType As SortType)
			Me._sortType = If(sortType = SortType.Ascending, SortType.Ascending, SortType.Descending)
		End Sub

#Region "Not Used"

		''' <summary>
		''' Left empty so that no border, back color or image background is painted; only the two
		''' outlines from DrawForeground appear over the header.
		''' </summary>
		Protected Overrides Sub DrawBorders(ByRef drawParams As UIElementDrawParams)
		End Sub

		Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
		End Sub

		Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
		End Sub

#End Region

		Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
			Dim elementRect As Rectangle = Me.rectValue
			Dim headerElem As UltraTreeNodeColumnHeaderUIElement = TryCast(Me.Parent, UltraTreeNodeColumnHeaderUIElement)

			Dim column As UltraTreeNodeColumn = headerElem.Column
			Dim sortIndicatorPadding As Size = If(column IsNot Nothing, column.Metrics.HeaderMetrics.SortIndicatorPadding, Size.Empty)

			' The offset uses SortIndicatorPadding, not the indicator size. For a 12 by 11 rect at
			' (100, 5) with padding 2 by 2, left = 100 + 10 \ 2 = 105 and top = 5 + 9 \ 2 = 9. A
			' column of Nothing gives Size.Empty, so the full width and height are halved.
			Dim top As Integer = elementRect.Top + (elementRect.Height - sortIndicatorPadding.Height) \ 2
			Dim left As Integer = elementRect.Left + (elementRect.Width - sortIndicatorPadding.Width) \ 2

			Dim ascPoints As Point() = Nothing
			Dim descPoints As Point() = Nothing

			' Coordinates are relative, spanning 0 to 7 across and 0 to 6 down, and the loops
			' below shift them by left and top. Each call builds fresh arrays, so shifting them in
			' place never alters later draws.
			Dim ascendingLeft As Point() = New Point() {New Point(0, 5), New Point(1, 5), New Point(1, 3), New Point(2, 3), New Point(2, 1), New Point(3, 1), New Point(3, 0), New Point(3, 1)}
			Dim ascendingRight As Point() = New Point() {New Point(7, 0), New Point(0, 0), New Point(0, 1), New Point(1, 1), New Point(1, 3), New Point(2, 3), New Point(2, 5), New Point(3, 5), New Point(3, 6), New Point(3, 5)}
			Dim descendingLeft As Point() = New Point() {New Point(0, 6), New Point(7, 6), New Point(7, 5), New Point(6, 5), New Point(6, 3), New Point(5, 3), New Point(5, 1), New Point(4, 1), New Point(4, 0), New Point(4, 1)}
			Dim descendingRight As Point() = New Point() {New Point(4, 6), New Point(4, 5), New Point(5, 5), New Point(5, 3), New Point(6, 3), New Point(6, 1), New Point(7, 1), New Point(6, 1)}

			If Me._sortType = SortType.Ascending Then
				ascPoints = ascendingLeft 'Triangle points.
				descPoints = descendingLeft 'Triangle points.
			Else
				ascPoints = ascendingRight 'Triangle points.
				descPoints = descendingRight 'Triangle points.
			End If

			For i As Integer = 0 To ascPoints.Length - 1
				ascPoints(i).X += left
				ascPoints(i).Y += top
			Next i

			For i As Integer = 0 To descPoints.Length - 1
				descPoints(i).X += left
				descPoints(i).Y += top
			Next i

			' The dark outline is drawn first and the light one second, so the light color wins
			' wherever the two outlines share pixels.
			Dim pen As Pen = drawParams.GetPen(DrawCache.PenType.Solid, SystemColors.ControlDark)
			drawParams.Graphics.DrawPolygon(pen, ascPoints)

			pen = drawParams.GetPen(DrawCache.PenType.Solid, SystemColors.ControlLightLight)
			drawParams.Graphics.DrawPolygon(pen, descPoints)
		End Sub

	End Class

End Namespace
