' Lays out one week row of a month in the multi-month view as a strip of day cells, one per
' visible day of the week. PositionChildElements starts at the week's first date and steps through
' the visible weekdays with the control's GetFirstVisibleDay and GetNextVisibleDay. For dates in
' an accepted month it builds a DayUIElement; for other dates it builds a DayPlaceHolderUIElement,
' but only when placeholders are on. Cells from the previous layout are reused through
' ExtractExistingElement and Reset. The VisibleMonth comes from element context, and the Week
' comes from the enclosing WeekUIElement.
#Region "Imports"

Imports System.Drawing

#End Region

Namespace Infragistics.Win.UltraWinSchedule.MonthViewMulti


	Public Class DayAreaUIElement
		Inherits UIElement


		''' <summary>
		''' Zero-based index of this row within the visible month. Row 0 is the only row that can
		''' hold leading days, and the index is checked against the bounds of VisibleMonth.Weeks
		''' before any layout.
		''' </summary>
		Private visibleWeekNumber As Integer = 0
		Private monthViewMulti As UltraMonthViewMultiBase = Nothing

		Public Sub New(ByVal parent As UIElement, ByVal visibleWeekNumber As Integer)
			MyBase.New(parent)

			Me.visibleWeekNumber = visibleWeekNumber

			Me.monthViewMulti = DirectCast(Me.ControlElement.UltraControl, UltraMonthViewMultiBase)

		End Sub

		''' <summary>
		''' Called when a parent reuses this element for another row, so the cached control
		''' reference is kept and only the row index changes.
		''' </summary>
		Friend Sub Reset(ByVal visibleWeekNumber As Integer)
			Me.visibleWeekNumber = visibleWeekNumber
		End Sub

		Private ReadOnly Property VisibleMonth() As VisibleMonth
			Get
				Return TryCast(Me.GetContext(GetType(VisibleMonth), True), VisibleMonth)
			End Get
		End Property

		Private ReadOnly Property Week() As Week
			Get
				' Only valid while this element sits somewhere under a WeekUIElement, because the
				' week is read from that ancestor.
				Return DirectCast(Me.GetAncestor(GetType(WeekUIElement)), WeekUIElement).Week
			End Get
		End Property


		Protected Overrides Sub PositionChildElements()
			' The old collection is kept so cells can be taken out of it and reused, and clearing
			' the field lets the Add calls below build the list anew.
			Dim oldChildElements As UIElementsCollection = Me.ChildElements

			'Null the child elements but cache the previous collection.
			'
			Me.childElementsCollection = Nothing

			Dim currentMonth As VisibleMonth = Me.VisibleMonth


			' if there is no week at this index then return.
			'
			If Me.visibleWeekNumber > currentMonth.Weeks.GetUpperBound(0) OrElse Me.visibleWeekNumber < currentMonth.Weeks.GetLowerBound(0) Then
				' Returning here leaves the area with no children, because the collection has
				' already been cleared.
				Return
			End If

			Dim monthViewMulti As UltraMonthViewMultiBase = DirectCast(Me.ControlElement.UltraControl, UltraMonthViewMultiBase)
			Dim calendarInfo As UltraCalendarInfo = monthViewMulti.CalendarInfo

			Dim uiRect As Rectangle = Me.RectInsideBorders

			' use the first day of the week to determine the days
			'
			Dim currentWeek As Week = Me.Week
			Dim dt As DateTime = currentWeek.FirstDate
			Dim daySize As Size = monthViewMulti.MonthSizeInfo.DaySize

			' there are special cases for leading/trailing days
			'
			Dim leadingDaysFromThisMonth As Integer = currentMonth.Month.MonthNumber
			' All three month numbers start as the displayed month, so by default only its dates
			' get day cells; the branch below widens one of them to admit the previous or the next
			' month.
			Dim thisMonth As Integer = leadingDaysFromThisMonth
			Dim trailingDaysFromThisMonth As Integer = leadingDaysFromThisMonth
			If Me.visibleWeekNumber = 0 AndAlso currentMonth.ShowsLeadingDays Then
				' In row 0 with leading days shown, the week's first date falls in the previous
				' month, so that month's dates are accepted too.
				leadingDaysFromThisMonth = dt.Month
			Else
				If currentMonth.ShowsTrailingDays Then
					trailingDaysFromThisMonth += 1
					' Wraps December to January: month 12 becomes 13, which is reset to 1.
					If trailingDaysFromThisMonth > 12 Then
						trailingDaysFromThisMonth = 1
					End If
				End If
			End If

			' Get the First Visible Day
			'
			Dim firstVisibleDay As DayOfWeek = monthViewMulti.GetFirstVisibleDay()
			Dim currentVisibleDay As DayOfWeek = firstVisibleDay

			' With no visible day of the week there are no columns to lay out.
			If firstVisibleDay Is Nothing Then
				Return
			End If

			Dim position As Integer = 0

			Do
				' Skips dates whose weekday is hidden so that dt lines up with the current visible
				' column; for example, if Sunday is hidden and the week starts on a Sunday, dt
				' moves on to Monday.
				While dt.DayOfWeek <> currentVisibleDay.DayOfTheWeek
					dt = dt.AddDays(1)
				End While

				' A date outside the accepted months gets a placeholder only when placeholders are
				' visible; otherwise the column stays empty, but position and X still advance
				' below.
				If (dt.Month = leadingDaysFromThisMonth OrElse dt.Month = trailingDaysFromThisMonth OrElse dt.Month = thisMonth) Then
					' create a new UIElement based on this day
					Dim dayElement As DayUIElement = DirectCast(UIElement.ExtractExistingElement(oldChildElements, GetType(DayUIElement), True), DayUIElement)
					If dayElement Is Nothing Then
						dayElement = New DayUIElement(Me, dt, Me.visibleWeekNumber)
					Else
						dayElement.Reset(dt, Me.visibleWeekNumber)
					End If
					' The 1st of the month in row 0 can start after the first column when nothing
					' fills the columns before it. In that case, under a partial-border layout,
					' the cell starts one pixel further left and is one pixel wider.
					If Me.visibleWeekNumber = 0 AndAlso dt.Day = 1 AndAlso Not monthViewMulti.PlaceHoldersVisible AndAlso Not currentMonth.ShowsLeadingDays AndAlso dt.DayOfWeek <> monthViewMulti.MonthSizeInfo.FirstVisibleDayOfWeek AndAlso monthViewMulti.MonthSizeInfo.IsPartialDayBorder Then
						dayElement.Rect = New Rectangle(uiRect.Location.X - 1, uiRect.Location.Y, daySize.Width + 1, uiRect.Height)
					Else
						dayElement.Rect = New Rectangle(uiRect.Location.X, uiRect.Location.Y, daySize.Width, uiRect.Height)
					End If
					Me.ChildElements.Add(dayElement)
				ElseIf monthViewMulti.PlaceHoldersVisible Then
					' create placeholders
					Dim placeHolderElement As DayPlaceHolderUIElement = DirectCast(UIElement.ExtractExistingElement(oldChildElements, GetType(DayPlaceHolderUIElement), True), DayPlaceHolderUIElement)
					If placeHolderElement Is Nothing Then
						placeHolderElement = New DayPlaceHolderUIElement(Me, position, Me.visibleWeekNumber)
					Else
						placeHolderElement.Reset(position, Me.visibleWeekNumber)
					End If
					placeHolderElement.Rect = New Rectangle(uiRect.Location.X, uiRect.Location.Y, daySize.Width, uiRect.Height)
					Me.ChildElements.Add(placeHolderElement)
				End If
				' Position counts columns, not created cells, so a placeholder's position always
				' equals its column index.
				position += 1
				uiRect.X += daySize.Width
				dt = dt.AddDays(1)
				currentVisibleDay = monthViewMulti.GetNextVisibleDay(currentVisibleDay.DayOfTheWeek)

				' Coming back round to the first visible day means every visible column has been
				' placed; the Loop While condition also stops the loop once dt passes the week's
				' last date.
				If currentVisibleDay Is firstVisibleDay Then
					Return
				End If

			Loop While dt <= currentWeek.LastDate
		End Sub


		Public Overrides ReadOnly Property SelectableItem() As Infragistics.Shared.ISelectableItem
			Get
				Dim selectedDay As Day = Nothing
				Dim currentMonth As VisibleMonth = Me.VisibleMonth

				' Row 0 maps to the earliest selectable day and later rows map to the latest one.
				' That is the week's first or last date when leading or trailing days are shown,
				' and otherwise the month's first or last day; for example, March without trailing
				' days selects March 31 for any row after the first.
				If Me.visibleWeekNumber = 0 Then
					If currentMonth.ShowsLeadingDays Then
						selectedDay = Me.monthViewMulti.CalendarInfo.GetDay(Me.Week.FirstDate, True)
					Else
						Dim dt As New DateTime(currentMonth.Month.Year.YearNumber, currentMonth.Month.MonthNumber, 1)

						selectedDay = Me.monthViewMulti.CalendarInfo.GetDay(dt, True)
					End If
				Else
					If currentMonth.ShowsTrailingDays Then
						selectedDay = Me.monthViewMulti.CalendarInfo.GetDay(Me.Week.LastDate, True)
					Else
						Dim dt As New DateTime(currentMonth.Month.Year.YearNumber, currentMonth.Month.MonthNumber, currentMonth.Month.DaysInMonth)

						selectedDay = Me.monthViewMulti.CalendarInfo.GetDay(dt, True)
					End If
				End If

				Dim ctrl As UltraScheduleControlBase = TryCast(Me.Control, UltraScheduleControlBase)
				' When alternate selected ranges are enabled, the day's alternate item is returned
				' instead of the day itself.
				If ctrl IsNot Nothing AndAlso ctrl.UseAlternateSelectedDateRanges Then
					Return selectedDay.AlternateSelectableItem
				Else
					Return selectedDay
				End If
			End Get
		End Property

		Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
			' dont draw anything here. the DayUIElements will draw their own back color.
		End Sub
	End Class
End Namespace
