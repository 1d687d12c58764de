' Lays out the row of day-of-week captions above a month, with one DayOfWeekHeaderUIElement per
' visible weekday. It starts at the control's first visible day and cycles with GetNextVisibleDay
' until it comes back to that day, so at least one header is always created. Headers from the
' previous layout are reused through ExtractExistingElement and Reset. When the metrics reserve a
' week-number column, the row starts after that column, and one-pixel adjustments keep the headers
' lined up with it.
#Region "Imports"

Imports System.Drawing

#End Region

Namespace Infragistics.Win.UltraWinSchedule.MonthViewMulti

	Public Class DayOfWeekHeaderAreaUIElement	   ' This contains the DayOfWeekHeaderUIElements.
		Inherits UIElement

		Private monthViewMulti As UltraMonthViewMultiBase = Nothing

		Public Sub New(ByVal parent As UIElement)
			MyBase.New(parent)

			Me.monthViewMulti = DirectCast(Me.ControlElement.UltraControl, UltraMonthViewMultiBase)
		End Sub

		Protected Overrides Sub PositionChildElements()
			Dim oldChildElements As UIElementsCollection = Me.ChildElements

			' Clearing the collection after caching it means the loop builds the list anew from
			' reused or new headers.
			Me.childElementsCollection = Nothing

			Dim weekDays As DaysOfWeekCollection = Me.monthViewMulti.CalendarInfo.DaysOfWeek
			Dim firstVisibleDay As DayOfWeek = monthViewMulti.GetFirstVisibleDay()

			If firstVisibleDay Is Nothing Then
				Return
			End If

			Dim currentVisibleDay As DayOfWeek = firstVisibleDay

			Dim infoRow As UltraMonthViewMultiBase.MetricInfo = monthViewMulti.MonthSizeInfo

			Dim daySize As Size = infoRow.DaySize
			Dim uiRect As Rectangle = Me.RectInsideBorders

			' use a local copy of the uiRect
			Dim newUIRect As Rectangle = uiRect
			' Headers take the full height of the area; only their width comes from the day size.
			daySize.Height = newUIRect.Height
			Dim drawAppearWeekNumberArea As Boolean = infoRow.ShowWeekNumberArea AndAlso monthViewMulti.WeekNumbersVisible
			Dim weekNumberAreaSize As Size
			If infoRow.ShowWeekNumberArea Then
				weekNumberAreaSize = infoRow.WeekNumberSize
				If drawAppearWeekNumberArea Then
					' When week numbers are drawn, the row starts one pixel early, so the first
					' header's left edge sits on the last pixel of the week-number column; a
					' 20-pixel column puts the first header 19 pixels in.
					newUIRect.X += weekNumberAreaSize.Width - 1
				Else
					newUIRect.X += weekNumberAreaSize.Width
				End If
			End If

			Dim counter As Integer = 0
			Do
				Dim e As DayOfWeekHeaderUIElement = CType(UIElement.ExtractExistingElement(oldChildElements, GetType(DayOfWeekHeaderUIElement), True), DayOfWeekHeaderUIElement)

				If e Is Nothing Then
					e = New DayOfWeekHeaderUIElement(Me, currentVisibleDay)
				Else
					e.Reset(currentVisibleDay)
				End If

				currentVisibleDay = Me.monthViewMulti.GetNextVisibleDay(currentVisibleDay.DayOfTheWeek)
				' The last header is recognised because the next day wraps back to the first. When
				' week numbers are shown, it is clipped to the area so the shifted row stays
				' inside the right edge.
				If currentVisibleDay Is firstVisibleDay AndAlso infoRow.ShowWeekNumberArea AndAlso Me.monthViewMulti.WeekNumbersVisible Then
					e.Rect = New Rectangle(newUIRect.Location, Rectangle.Intersect(newUIRect, uiRect).Size)
				ElseIf counter = 0 AndAlso drawAppearWeekNumberArea Then
					' The first header is one pixel wider to make up for starting one pixel early,
					' and X gets that extra pixel below. With day width 30 and a 20-pixel column,
					' the first header starts at 19 and spans 31, and the second starts at 50.
					e.Rect = New Rectangle(newUIRect.Location.X, newUIRect.Location.Y, daySize.Width + 1, daySize.Height)
				Else
					e.Rect = New Rectangle(newUIRect.Location, daySize)
				End If
				Me.ChildElements.Add(e)
				newUIRect.X += daySize.Width
				If counter = 0 Then
					If drawAppearWeekNumberArea Then
						newUIRect.X += 1
					End If
				End If
				counter += 1
			Loop While currentVisibleDay IsNot firstVisibleDay
		End Sub

		Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
			' dont draw anything here. the DayOfWeekHeaderUIElements will draw their own back color.
		End Sub
	End Class
End Namespace
