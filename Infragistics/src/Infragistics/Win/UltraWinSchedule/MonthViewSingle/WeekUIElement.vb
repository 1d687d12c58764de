#Region "Imports"

Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Shared

#End Region

Namespace Infragistics.Win.UltraWinSchedule.MonthViewSingle
	''' <summary>
	''' The UIElement that represents a week in an UltraMonthViewSingle.
	''' </summary>
	''' <seealso cref="UltraMonthViewSingleUIElement"></seealso>
	Partial Public Class WeekUIElement
		Inherits UIElement

		Private m_firstVisibleDayInWeek As DateTime
		' The 1 - based position of this week in the UIElement hierarchy.
		'
		Private m_visiblePosition As Integer = -1
		Private m_week As Week = Nothing

		''' <summary>
		''' Initializes a <see cref="WeekUIElement"/>class
		''' </summary>
		''' <param name="parent"></param>
		''' <param name="visiblePosition"></param>
		''' <param name="firstVisibleDayInWeek"></param>
		Public Sub New(parent As UIElement, visiblePosition As Integer, _
			firstVisibleDayInWeek As DateTime)
			MyBase.New(parent)
			Me.m_visiblePosition = visiblePosition
			Me.m_firstVisibleDayInWeek = firstVisibleDayInWeek
			' Reading Week here requires Control to be an UltraMonthViewSingle when the element is
			' constructed.
			PrimaryContext = Me.Week
		End Sub

		''' <summary>
		''' Returns the vertical position of the <see cref="WeekUIElement"/> given its 1 - based position.
		''' </summary>
		Public ReadOnly Property VisiblePosition() As Integer
			Get
				Return Me.m_visiblePosition
			End Get
		End Property

		''' <summary>
		''' Returns the associated <see cref="Week"/>. (Read Only)
		''' </summary>
		Public ReadOnly Property Week() As Week
			Get
				' The week is looked up lazily once and cached until InitElement changes the first
				' visible day.
				If m_week Is Nothing Then
					m_week = CType(Me.Control, UltraMonthViewSingle).CalendarInfo.GetWeek(Me.m_firstVisibleDayInWeek)
				End If

				Return m_week
			End Get
		End Property

		Friend ReadOnly Property FirstVisibleDayInWeek() As DateTime
			Get
				Return Me.m_firstVisibleDayInWeek
			End Get
		End Property

		Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			Dim mvs As UltraMonthViewSingle = CType(Me.Control, UltraMonthViewSingle)
			' The appearance is resolved per week number and year.
			mvs.CalendarLook.ResolveWeekAppearance(Me.Week.WeekNumber, Me.Week.Year.YearNumber, appearance, requestedProps)
		End Sub

		Protected Overrides Sub PositionChildElements()
			Dim mvs As UltraMonthViewSingle = CType(Me.Control, UltraMonthViewSingle)
			Dim calendarInfo As UltraCalendarInfo = mvs.CalendarInfo
			Dim oldElements As UIElementsCollection = Me.ChildElements

			' oldElements keeps the previous children; the day, appointment and holiday elements
			' built below take reused instances from it through ExtractExistingElement.
			If Not childElementsCollection Is Nothing Then
				childElementsCollection = Nothing
			End If

			Me.AddDayUIElements(oldElements)

			' If the activity display style for the business object is none, we 
			' don't need to add and position any activity areas.
			'
			If mvs.ActivityDisplayStyle = ActivityDisplayStyleEnum.None Then
				Return
			End If

			' At this point only DayUIElements have been added, so every slot of the array is
			' filled, in left-to-right order.
			Dim visibleDayUIElements(ChildElements.Count - 1) As DayUIElement
			Dim firstDate As DateTime = Week.FirstDate
			Dim lastDate As DateTime = Week.LastDate

			Dim i As Integer
			Dim dayElement As DayUIElement
			For i = 0 To ChildElements.Count - 1
				dayElement = TryCast(ChildElements(i), DayUIElement)
				'
				' Only set firstdate and last date to visible days.
				If Not dayElement Is Nothing Then
					If i = 0 Then
						firstDate = UltraCalendarInfo.ForceEarliestTimeOfDay(dayElement.Date)
					ElseIf i = ChildElements.Count - 1 Then
						lastDate = UltraCalendarInfo.ForceLatestTimeOfDay(dayElement.Date)
					End If

					' Initialize the array of affected DayUIElements.
					'
					visibleDayUIElements(i) = dayElement
				End If
			Next i

			'  In print the dates may not match up..
			'
			If mvs.IsPrint Then
				mvs.AdjustActivityDateRange(firstDate, lastDate)
			End If
			' Get a collection of the Activities that are displayed in this WeekUIElement.
			'
			Dim fDate As DateTime = firstDate
			Dim lDate As DateTime = lastDate
			Dim unusedDate As DateTime = Nothing
			' Only the appointment query uses the logical-day extent (fDate, lDate); holidays and
			' notes use the visible calendar dates.
			calendarInfo.GetLogicalDayExtent(firstDate, fDate, unusedDate)
			unusedDate = Nothing
			calendarInfo.GetLogicalDayExtent(lastDate, unusedDate, lDate)

			Dim appointments As AppointmentsSubsetCollection = Nothing
			Dim holidays As HolidaysSubsetCollection = Nothing
			Dim notes As NotesSubsetCollection = Nothing

			Dim activityOwner As Owner = Me.Owner
			If activityOwner IsNot Nothing Then
				appointments = mvs.CalendarInfo.GetAppointmentsInRange(fDate, lDate, activityOwner)
				holidays = mvs.CalendarInfo.GetHolidaysInRange(firstDate, lastDate)
				notes = mvs.CalendarInfo.GetNotesInRange(firstDate, lastDate, activityOwner)
			Else
				appointments = mvs.CalendarInfo.GetAppointmentsInRange(fDate, lDate)
				holidays = mvs.CalendarInfo.GetHolidaysInRange(firstDate, lastDate)
				notes = mvs.CalendarInfo.GetNotesInRange(firstDate, lastDate)
			End If

			Dim visibleActivities As New ActivitiesArrayList(appointments.Count + holidays.Count + notes.Count, calendarInfo, firstDate, lastDate)
			Dim displayStyle As ActivityDisplayStyleEnum = mvs.ActivityDisplayStyle

			If (displayStyle And ActivityDisplayStyleEnum.Appointments) = ActivityDisplayStyleEnum.Appointments Then
				visibleActivities.AddAppointments(appointments)
			End If
			If (displayStyle And ActivityDisplayStyleEnum.Holidays) = ActivityDisplayStyleEnum.Holidays Then
				visibleActivities.AddHolidays(holidays)
			End If
			If (displayStyle And ActivityDisplayStyleEnum.Notes) = ActivityDisplayStyleEnum.Notes Then
				visibleActivities.AddNotes(notes)
			End If

			If visibleActivities.Count = 0 Then
				Return
			End If
			' The list serves as its own comparer.
			visibleActivities.Sort(visibleActivities)

			' Get the multi-day UIElementWidth
			'
			Dim dayUIElementWidth As Integer = If(ChildElements.Count > 0 AndAlso TypeOf ChildElements(0) Is DayUIElement, ChildElements(0).Rect.Width, 0)

			' This return also guarantees at least one day element, which visibleDayUIElements(0)
			' below relies on.
			If dayUIElementWidth = 0 Then
				Return
			End If

			Dim insideRect As Rectangle = Me.RectInsideBorders
			Dim currentY As Integer = visibleDayUIElements(0).MultiDayActivityArea.Top
			Dim maxMultiDayActivityHeight As Integer = 0

			' We will start looping through the visible dates and keep a list of the
			' activities that we have added elements for already. We will stop when
			' we have added every activity that is visible for the week be it a single
			' day or multiday activity. Also, while looping, we will also update the
			' MultiDayActivityArea for all the DayUIElements.
			'
			Dim numActivitiesToAdd As Integer = visibleActivities.Count
			Dim addedActivityCollection As New ArrayList(numActivitiesToAdd)
			Dim nextDate As DateTime = visibleDayUIElements(0).Date.Date
			Dim defaultPadding As Integer = mvs.GetDefaultPaddingConst()
			Dim interActivityPadding As Integer = mvs.GetInterActivityPaddingConst()
			Dim useCompressedWeekends As Boolean = (mvs.WeekendDisplayStyle = WeekendDisplayStyleEnum.Compressed)
			Dim showMoreActivityIndicator As Boolean = mvs.HideMoreActivityIndicator = False
			Dim activityAdded As Boolean = False

			' Each pass of this loop lays out one horizontal row of multi-day items at currentY,
			' scanning the cells from left to right. nextDate is the earliest date the next item
			' in this row may start on, so items in one row never overlap.
			While addedActivityCollection.Count < numActivitiesToAdd
				Dim activitiesAddedPreLoop As Integer = addedActivityCollection.Count

				' The gap uses the tallest activity seen so far, which is never reset, so every
				' later row is spaced at least that far apart.
				If activityAdded Then
					' Add a gap between rows of activities
					'
					currentY += maxMultiDayActivityHeight + interActivityPadding
				End If

				activityAdded = False

				For i = 0 To visibleDayUIElements.GetLength(0) - 1
					Dim temp As DayUIElement = visibleDayUIElements(i)

					If temp.Date.Date >= nextDate Then
						' Dates before nextDate are skipped; those cells are already covered by an
						' item placed earlier in this row.
						Dim activitiesForDate As ArrayList = visibleActivities.GetActivitiesForDate(nextDate, i > 0, False)

						If activitiesForDate Is Nothing Then
							' On the last cell with nothing left to place, wrap nextDate back to
							' the first cell and end this row.
							If i = visibleDayUIElements.GetUpperBound(0) Then
								' This is the last element in the current row. Get reset the
								' nextDate so that we look through the activities that start
								' on the first day of this current row after we start a new
								' row. Work must be continued even if there are no more activities
								' that begin on nextDate in this row.
								'
								nextDate = visibleDayUIElements(0).Date.Date
								Exit For
							End If
							nextDate = visibleDayUIElements(i + 1).Date.Date
						Else
							Dim hasNewActivityForThisDate As Boolean = False
							' We will need to loop through the activities for this date because
							' we don't wnat to add the same element twice for a multday activity.
							'
							Dim j As Integer = 0
							While j < activitiesForDate.Count
								If Not addedActivityCollection.Contains(activitiesForDate(j)) Then
									hasNewActivityForThisDate = True

									Dim appt As Appointment = TryCast(activitiesForDate(j), Appointment)
									Dim hol As Holiday = TryCast(activitiesForDate(j), Holiday)
									Dim noteActivity As Note = TryCast(activitiesForDate(j), Note)

									' The activity counts as added before the weekend, overflow
									' and single-day checks below, so one that is skipped or
									' overflows here is never retried in a later row. Compressed
									' weekend dates are handled by the weekend pass at the end
									' instead.
									addedActivityCollection.Add(activitiesForDate(j))

									' If the WeekendDisplayStyle property is set to Compressed, we need to 
									' check every start date for a Saturday or Sunday, and if it has one,
									' we have to insert the element and adjust every element accordingly.
									'
									Dim isWeekendForThisActivity As Boolean = nextDate.DayOfWeek = System.DayOfWeek.Saturday OrElse nextDate.DayOfWeek = System.DayOfWeek.Sunday
									If Not useCompressedWeekends OrElse Not isWeekendForThisActivity Then
										' Find out if the activity starts on this date
										'
										Dim isStartDate As Boolean = visibleActivities.IsStartDate(activitiesForDate(j), visibleDayUIElements(i).Date)
										' Find out how many days the activity spans, it may span past the element
										' that hold the activity area, but thats ok. It will never span to a
										' date that is not combinable.
										'
										Dim daysSpanned As Integer = visibleActivities.GetNumberOfVisibleDaysActivitySpans(activitiesForDate(j), nextDate)
										Dim activityHeight As Integer = visibleActivities.GetActivityHeight(mvs, activitiesForDate(j))
										maxMultiDayActivityHeight = Math.Max(maxMultiDayActivityHeight, activityHeight)

										' The test uses the tallest height met so far in any row,
										' not this activity's height. When it fails, no element is
										' drawn; each cell the activity would cover in this row
										' loses that height and gets a more indicator.
										If maxMultiDayActivityHeight + interActivityPadding > visibleDayUIElements(i).MultiDayActivityArea.Height Then
											Dim k As Integer = i
											' A span may run past the end of the row; cells beyond
											' the upper bound are ignored.
											While k < i + daysSpanned
												If k <= visibleDayUIElements.GetUpperBound(0) Then
													visibleDayUIElements(k).DecreaseMultiDayActivityAreaHeight(maxMultiDayActivityHeight + interActivityPadding)
													If showMoreActivityIndicator Then
														AddMoreActivityUIElement(visibleDayUIElements(k))
													End If

												End If
												k += 1
											End While
											' Continue to the next activity.
											'
											' If i == 4, and daysSpanned == 1, it doesnt matter if the state
											' of this Activity is showing with space, or with no space. We 
											' should continue to try to add activities that start on this
											' date because they do not span past this date. We will add this 
											' activity in the correct location of where ever its startdate is.
											'

										ElseIf Not visibleActivities.IsMultiDay(activitiesForDate(j)) Then
											'start of a single day activity, set nextdate
											If i = visibleDayUIElements.GetUpperBound(0) Then
												nextDate = visibleDayUIElements(0).Date.Date
											Else
												nextDate = visibleDayUIElements(i + 1).Date.Date
											End If
										Else

											' Example: nextDate Wednesday and daysSpanned 2 give
											' Thursday 00:00, which is combinable when Thursday is no
											' later than lastDate.
											Dim tempEndDate As DateTime = nextDate.AddDays(daysSpanned - 1)
											' If the end date of this daypart that we are about to show
											' is within the active range, it is combinable. If not,
											' we should replace it with the last active DayUIElement's
											' Rect. If that bothers you, we could just hide it when the
											' AddDayUIElements() method encounters an activity that goes
											' past the active range's enddate and set the MultiDayActivityArea
											' to empty, and show a message if they click it. When they change
											' their mind, scroll, and resolve their end date, the activity would
											' be visible again.
											' 
											'
											Dim isCombinableDayPart As Boolean = tempEndDate.Date <= lastDate AndAlso visibleActivities.IsEndDate(activitiesForDate(j), tempEndDate)
											Dim rectWidth As Integer = 0

											If isCombinableDayPart Then
												' Example: cell width 100, daysSpanned 3 and padding
												' 2 give 300 - 5 = 295.
												rectWidth = dayUIElementWidth * daysSpanned - (defaultPadding * 2 + 1)
											Else
												' A span leaving the row stretches from this cell to
												' the row's inner right edge.
												rectWidth = Me.RectInsideBorders.Right - visibleDayUIElements(i).RectInsideBorders.Left - (defaultPadding * 2 + 1)
											End If

											' This rectangle will represent the area where this multi-day activity
											' will display.
											Dim rectF As New Rectangle(visibleDayUIElements(i).RectInsideBorders.Left + defaultPadding, currentY, rectWidth, activityHeight)
											Dim showEndDate As Boolean = isCombinableDayPart
											Dim isNextActivityTooBig As Boolean = False

											If useCompressedWeekends Then
												' Loop through the elements and check every earlier element, starting from i,
												' that is the same day as the start of this multi-day activity.
												For z As Integer = visibleDayUIElements.Length - 1 To 0 Step -1
													Dim dayUIElementDate As DateTime = visibleDayUIElements(z).Date
													If dayUIElementDate.DayOfWeek = System.DayOfWeek.Saturday Then
														If rectF.Right > visibleDayUIElements(z).Rect.Left AndAlso z > 0 Then
															If visibleDayUIElements(z).MultiDayActivityArea.Height < rectF.Height + interActivityPadding Then
																' if the saturday wasn't able to have the entire height added, then
																' we will Not draw the entire activity and show the end date on the
																' friday. All we need to do here is truncate the rect so that there
																' is no activity area drawn past the friday edge.
																visibleDayUIElements(z).DecreaseMultiDayActivityAreaHeight(rectF.Height + interActivityPadding)
																rectF = New Rectangle(rectF.Left, rectF.Top, visibleDayUIElements(z - 1).Rect.Right - rectF.Left - defaultPadding, rectF.Height)
																If showMoreActivityIndicator Then
																	AddMoreActivityUIElement(visibleDayUIElements(z))
																End If
																showEndDate = False
																isNextActivityTooBig = True
															End If
														End If
													End If
												Next
											End If

											' A rect already truncated at Saturday is not adjusted
											' again.
											If Not isNextActivityTooBig AndAlso (Not appt Is Nothing OrElse Not hol Is Nothing) Then
												' The current rectF ends right before the MoreDayActivityArea ends on the day
												' this activity ends. We need to cut it off early so that it stops right after
												' the icon so that it doesnt overlap the scrollbar on the right,
												AdjustActivityRect(rectF, defaultPadding)
											End If

											' Only appointments and holidays get an element;
											' activityAdded tells the next pass to move currentY
											' down.
											If Not appt Is Nothing Then
												Dim m As MultiDayAppointmentUIElement = GetMultiDayAppointmentUIElement(oldElements, appt, isStartDate, showEndDate)
												m.startDate = nextDate
												m.daysSpanned = daysSpanned
												m.Rect = rectF
												Me.ChildElements.Add(m)
												activityAdded = True
											ElseIf Not hol Is Nothing Then
												Dim m As MultiDayHolidayUIElement = GetMultiDayHolidayUIElement(oldElements, hol, isStartDate, showEndDate)
												m.startDate = nextDate
												m.daysSpanned = daysSpanned
												m.Rect = rectF
												Me.ChildElements.Add(m)
												activityAdded = True
											End If
											'
											' The height we added must come out of the visibleDayUIElements
											'
											Dim j2 As Integer = i
											While j2 < i + daysSpanned
												If j2 <= visibleDayUIElements.GetUpperBound(0) Then
													If visibleDayUIElements(j2).Date.DayOfWeek <> System.DayOfWeek.Sunday Then
														visibleDayUIElements(j2).DecreaseMultiDayActivityAreaHeight(maxMultiDayActivityHeight + interActivityPadding)
													End If
												End If
												j2 += 1
											End While
											' Move nextDate past the span so the next item in this
											' row starts after this one.
											nextDate = nextDate.AddDays(daysSpanned).Date

											' If next date is past the end of the date range
											' then set it to active start date. There can be an activity
											' that begins the first visible day of the next week but has
											' hidden weekend, and it won't be visible (no ui element exists for it)
											' because the first day of the next row is a saturday which is hidden.

											If nextDate > visibleDayUIElements(visibleDayUIElements.GetUpperBound(0)).Date.Date Then
												nextDate = visibleDayUIElements(0).Date.Date
											End If

											' After placing an activity, stop reading this date's
											' list so the next activity for the same date lands in
											' a later row. The For loop still goes on from the
											' advanced nextDate, so later dates in this row can
											' still be filled.
											If activityAdded OrElse Not isCombinableDayPart Then
												Exit While
											End If
										End If
									End If
								End If

								j += 1
							End While

							' There are no new activities for this date to add, on to the next date.
							'
							If Not hasNewActivityForThisDate Then
								If i = visibleDayUIElements.GetUpperBound(0) Then
									nextDate = visibleDayUIElements(0).Date.Date
								Else
									nextDate = visibleDayUIElements(i + 1).Date.Date
								End If
							End If
						End If
					End If
				Next i

				' Each new row starts scanning again from the first visible day.
				nextDate = visibleDayUIElements(0).Date.Date

				' If no activity is added, then we need to break out so that we don't
				' have an infinite loop on activities where showmoreactivity is not on.
				If addedActivityCollection.Count = activitiesAddedPreLoop Then
					Exit While
				End If
			End While

			' Compress weekends, if we need to.
			'
			If useCompressedWeekends Then
				' Weekend pass: each Saturday and Sunday cell stacks its own items vertically,
				' starting again at the top of its own multi-day area.
				Dim d As Integer = 0
				While d < visibleDayUIElements.GetLength(0)
					Dim weekendDayElement As DayUIElement = visibleDayUIElements(d)
					currentY = weekendDayElement.MultiDayActivityArea.Top
					If weekendDayElement.Date.DayOfWeek <> System.DayOfWeek.Saturday AndAlso _
						weekendDayElement.Date.DayOfWeek <> System.DayOfWeek.Sunday Then
						d += 1
						Continue While ' To next iteration of the for loop.
					End If

					Dim isSaturday As Boolean = (weekendDayElement.Date.DayOfWeek = System.DayOfWeek.Saturday)
					Dim activitiesForDate As ArrayList = visibleActivities.GetActivitiesForDate(weekendDayElement.Date, isSaturday, weekendDayElement.Date.DayOfWeek = System.DayOfWeek.Sunday)
					If Not activitiesForDate Is Nothing Then
						' Get all activities that start on this date.
						'
						For j As Integer = 0 To activitiesForDate.Count - 1
							Dim appt As Appointment = TryCast(activitiesForDate(j), Appointment)
							Dim hol As Holiday = TryCast(activitiesForDate(j), Holiday)
							Dim noteActivity As Note = TryCast(activitiesForDate(j), Note)

							Dim activityHeight As Integer = visibleActivities.GetActivityHeight(mvs, activitiesForDate(j))
							' When the item does not fit, try the next single-day area; if that is
							' still too small, the day is full and both paths stop at this day,
							' with a more indicator only when it is enabled.
							If activityHeight + interActivityPadding > weekendDayElement.MultiDayActivityArea.Height Then
								Dim newMultiDayActivityAreaRectY As Rectangle = weekendDayElement.GetNextSingleDayActivityArea(activityHeight + interActivityPadding)
								If newMultiDayActivityAreaRectY.Height < activityHeight + interActivityPadding Then
									' Theres not enough room for this activity. No room for any more
									' activities in this row for Weekends.
									weekendDayElement.DecreaseMultiDayActivityAreaHeight(maxMultiDayActivityHeight + interActivityPadding)
									If Not showMoreActivityIndicator Then
										Exit For
									End If

									AddMoreActivityUIElement(weekendDayElement)

									' Go on to the next Day.
									'
									Exit For
								End If

								currentY = newMultiDayActivityAreaRectY.Top
							End If

							' Only multi-day items get an element in this pass.
							If visibleActivities.IsMultiDay(activitiesForDate(j)) Then
								' We know it fits on the current date, lets add it.
								' The date ranges used in GetMultiDayUIElement() call below are
								' used for rendering text and thus the dates should only incorporate
								' time of day and not seconds. Also the natural end date is the earlier
								' day. That is if the end date is 5/1/04 12:00AM then its 4/30/04 11:59PM
								' for all practical purposes. See comments in RowUIElement's
								' AddMultiDayUIElements() for a more detailed explanation.
								'
								firstDate = If(Not appt Is Nothing, appt.StartDateTime, hol.StartDate)
								lastDate = If(Not appt Is Nothing, appt.EndDateTime, hol.EndDate)
								firstDate = UltraCalendarInfo.RemoveSeconds(firstDate)
								lastDate = UltraCalendarInfo.RemoveSeconds(lastDate)

								Dim dateRangeHasStartDate As Boolean = visibleActivities.IsStartDate(activitiesForDate(j), weekendDayElement.Date)
								Dim dateRangeHasEndDate As Boolean = visibleActivities.IsEndDate(activitiesForDate(j), weekendDayElement.Date)

								insideRect = weekendDayElement.RectInsideBorders
								' Each weekend day draws its own one-day piece across the whole
								' cell width less padding, so daysSpanned is 1.
								Dim multiDayUIElementRect As New Rectangle(insideRect.Left + defaultPadding, currentY, insideRect.Width - defaultPadding * 2, activityHeight)
								' currentY moves down after every placed item, stacking the items
								' in the cell.
								currentY += activityHeight + interActivityPadding
								activityAdded = False

								If Not appt Is Nothing Then
									Dim m As MultiDayAppointmentUIElement = GetMultiDayAppointmentUIElement(oldElements, appt, dateRangeHasStartDate, dateRangeHasEndDate)
									m.startDate = weekendDayElement.Date
									m.daysSpanned = 1
									m.Rect = multiDayUIElementRect
									Me.ChildElements.Add(m)
									activityAdded = True
								ElseIf Not hol Is Nothing Then
									Dim m As MultiDayHolidayUIElement = GetMultiDayHolidayUIElement(oldElements, hol, dateRangeHasStartDate, dateRangeHasEndDate)
									m.startDate = weekendDayElement.Date
									m.daysSpanned = 1
									m.Rect = multiDayUIElementRect
									Me.ChildElements.Add(m)
									activityAdded = True
								End If
								If activityAdded Then
									weekendDayElement.DecreaseMultiDayActivityAreaHeight(activityHeight + interActivityPadding)
								End If
							End If
						Next j
					End If

					d += 1
				End While

			End If
		End Sub

		Private Sub AddDayUIElements(oldElements As UIElementsCollection)
			Dim mvs As UltraMonthViewSingle = CType(Me.Control, UltraMonthViewSingle)

			Dim visibleDayHeaderInWeek As Integer = mvs.GetNumberOfVisibleHeaders()

			If visibleDayHeaderInWeek < 1 Then
				Return
			End If

			Dim useCompressedWeekends As Boolean = mvs.InternalGetWeekendDisplayStyle() = WeekendDisplayStyleEnum.Compressed

			Dim nextDate As DateTime = Me.m_firstVisibleDayInWeek
			Dim headerHeight As Integer
			Dim rect As Rectangle = Me.RectInsideBorders
			Dim headerYLocation As Integer = rect.Top
			Dim headerXLocation As Integer = rect.Left
			Dim headerRect As Rectangle
			' totalVisibleHeadersInWeek keeps the full count, so nextDate still steps through the
			' hidden half.
			Dim totalVisibleHeadersInWeek As Integer = visibleDayHeaderInWeek
			Dim firstVisibleHeaderIndex As Integer = 0
			Dim lastVisibleHeaderIndex As Integer = visibleDayHeaderInWeek - 1

			' FirstHalf and SecondHalf split the headers by index. With 7 headers, FirstHalf shows
			' indexes 0 to 2 (3 cells) and SecondHalf shows 3 to 6 (4 cells).
			If visibleDayHeaderInWeek > 1 Then
				Select Case mvs.WeekDisplayMode
					Case WeekDisplayMode.AllVisibleDays
						' Draw all the header rects.
						' 
						Exit Select
					Case WeekDisplayMode.FirstHalf
						firstVisibleHeaderIndex = 0
						lastVisibleHeaderIndex = visibleDayHeaderInWeek \ 2 - 1
						visibleDayHeaderInWeek = lastVisibleHeaderIndex - firstVisibleHeaderIndex + 1
						Exit Select
					Case WeekDisplayMode.SecondHalf
						firstVisibleHeaderIndex = visibleDayHeaderInWeek \ 2
						lastVisibleHeaderIndex = visibleDayHeaderInWeek - 1
						visibleDayHeaderInWeek = lastVisibleHeaderIndex - firstVisibleHeaderIndex + 1
						Exit Select
				End Select
			End If

			' Example: width 703 over 7 cells gives 100 each with a remainder of 3, which the last
			' cell takes at the step below.
			Dim remainingWidth As Integer = rect.Width
			Dim headerWidth As Integer = remainingWidth \ visibleDayHeaderInWeek
			Dim extraWidth As Integer = remainingWidth - headerWidth * visibleDayHeaderInWeek
			Dim pixelsPerHeader As Integer = extraWidth \ visibleDayHeaderInWeek
			headerWidth += pixelsPerHeader

			For i As Integer = 0 To totalVisibleHeadersInWeek - 1
				Dim headerOkayToAdd As Boolean = i >= firstVisibleHeaderIndex AndAlso i <= lastVisibleHeaderIndex

				' This is the last visible DayUIElement that we add. Account for any extra
				' width that we havent added to each DayUIElement.
				'
				If i = lastVisibleHeaderIndex Then
					' The last shown cell takes whatever width remains, so the cells fill the row
					' exactly.
					headerWidth = remainingWidth

				End If

				' With compressed weekends one column and one index i holds Saturday in the top
				' half and Sunday in the bottom half, and nextDate advances once for each.
				If useCompressedWeekends AndAlso mvs.IsWeekendDay(nextDate) Then
					headerHeight = rect.Height \ 2

					If nextDate.DayOfWeek = System.DayOfWeek.Saturday Then
						' the saturday header rect is the same for single week view day header rect.
						'
						headerYLocation = rect.Top

						If headerOkayToAdd Then
							headerRect = New Rectangle(headerXLocation, headerYLocation, headerWidth, headerHeight)
							CreateDayUIElement(oldElements, headerRect, i, nextDate)
						End If

						' Get next visible day.
						'
						nextDate = mvs.GetNextVisibleDay(nextDate)
					End If
					If nextDate.DayOfWeek = System.DayOfWeek.Sunday Then
						headerYLocation = rect.Top + headerHeight
						' With an odd height, Sunday gets the extra pixel. Example: height 61
						' gives Saturday 30 and Sunday 31, starting at 30.
						If headerHeight * 2 < rect.Height Then
							headerHeight = rect.Height - headerHeight
						End If
						If headerOkayToAdd Then
							headerRect = New Rectangle(headerXLocation, headerYLocation, headerWidth, headerHeight)
							CreateDayUIElement(oldElements, headerRect, i, nextDate)
						End If

						' Get next visible day.
						'
						nextDate = mvs.GetNextVisibleDay(nextDate)
					End If
				Else
					headerHeight = rect.Height
					headerYLocation = rect.Top

					If headerOkayToAdd Then
						' First time thru has the rect from the Top of the entire rect and
						' the same width as single week view days.
						'
						headerRect = New Rectangle(headerXLocation, headerYLocation, headerWidth, headerHeight)
						CreateDayUIElement(oldElements, headerRect, i, nextDate)
					End If
					' Get next visible day.
					nextDate = mvs.GetNextVisibleDay(nextDate)
				End If

				' Account for First Half or Second Half only if what we just drew was
				' actually added to the ChildElements collection.
				' 
				If headerOkayToAdd Then
					headerXLocation += headerWidth ' day width
					remainingWidth -= headerWidth
				End If
			Next i
		End Sub

		Private Function GetLastDayUIElement() As DayUIElement
			For i As Integer = ChildElements.Count - 1 To 0 Step -1
				If TypeOf ChildElements(i) Is DayUIElement Then
					Return CType(ChildElements(i), DayUIElement)
				End If
			Next i
			Return Nothing
		End Function

		Private Function GetFirstDayUIElement() As DayUIElement
			For i As Integer = 0 To ChildElements.Count - 1
				If TypeOf ChildElements(i) Is DayUIElement Then
					Return CType(ChildElements(i), DayUIElement)
				End If
			Next i
			Return Nothing
		End Function

		Private Sub CreateDayUIElement(oldElements As UIElementsCollection, rect As Rectangle, visiblePosition As Integer, dayDate As DateTime)
			Dim dayElement As DayUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(DayUIElement), True), DayUIElement)

			If dayElement Is Nothing Then
				dayElement = New DayUIElement(Me, visiblePosition, dayDate)
			Else
				dayElement.InitDate(visiblePosition, dayDate)
			End If

			dayElement.Rect = rect
			ChildElements.Add(dayElement)
		End Sub

		Friend Sub InitElement(visiblePosition As Integer, firstVisibleDayInWeek As DateTime)
			' The cached Week is dropped only when the first day changes; the Week property then
			' looks it up again.
			If Not m_week Is Nothing AndAlso Me.m_firstVisibleDayInWeek <> firstVisibleDayInWeek Then
				m_week = Nothing
			End If

			Me.m_visiblePosition = visiblePosition
			Me.m_firstVisibleDayInWeek = firstVisibleDayInWeek
		End Sub

		Friend Sub AddMoreActivityUIElement(dayElement As DayUIElement)
			' At most one indicator per day; days are matched by date with the time removed.
			If Not HasMoreActivityUIElement(dayElement) Then
				Dim moreActivityUIElement As New MoreActivityIndicatorUIElement(Me, dayElement.Date)

				ChildElements.Add(moreActivityUIElement)
				dayElement.MoreActivityIndicatorVisible = True
			End If
		End Sub

		Private Sub RemoveMoreActivityUIElement(dayElement As DayUIElement)
			Dim mvs As UltraMonthViewSingle = CType(Me.Control, UltraMonthViewSingle)
			' Removes only the first matching indicator; returning right after RemoveAt keeps the
			' loop index valid.
			For i As Integer = 0 To ChildElements.Count - 1
				If TypeOf ChildElements(i) Is MoreActivityIndicatorUIElement Then
					Dim moreActivityUIElement As MoreActivityIndicatorUIElement = CType(ChildElements(i), MoreActivityIndicatorUIElement)

					If mvs.RemoveTime(dayElement.Date) = mvs.RemoveTime(moreActivityUIElement.Date) Then
						ChildElements.RemoveAt(i)
						dayElement.MoreActivityIndicatorVisible = False
						Return
					End If
				End If
			Next i
		End Sub

		Private Function HasMoreActivityUIElement(dayUI As DayUIElement) As Boolean
			Dim mvs As UltraMonthViewSingle = CType(Me.Control, UltraMonthViewSingle)

			For i As Integer = 0 To ChildElements.Count - 1
				If TypeOf ChildElements(i) Is MoreActivityIndicatorUIElement Then
					Dim moreActivityUIElement As MoreActivityIndicatorUIElement = CType(ChildElements(i), MoreActivityIndicatorUIElement)

					If mvs.RemoveTime(moreActivityUIElement.Date) = mvs.RemoveTime(dayUI.Date) Then
						Return True
					End If
				End If
			Next i
			Return False
		End Function

		Private Sub ShowMoreActivityIndicatorForDayUIElements(appt As Appointment)
			Dim mvs As UltraMonthViewSingle = CType(Me.Control, UltraMonthViewSingle)
			Dim start As DateTime = mvs.RemoveTime(appt.StartDateTime)
			Dim [end] As DateTime = mvs.RemoveTime(appt.EndDateTime)

			ShowMoreActivityIndicatorForDayUIElements(start, [end])
		End Sub

		Private Sub ShowMoreActivityIndicatorForDayUIElements(hol As Holiday)
			Dim mvs As UltraMonthViewSingle = CType(Me.Control, UltraMonthViewSingle)
			Dim start As DateTime = mvs.RemoveTime(hol.StartDate)
			Dim [end] As DateTime = mvs.RemoveTime(hol.EndDate)

			ShowMoreActivityIndicatorForDayUIElements(start, [end])
		End Sub

		Private Sub ShowMoreActivityIndicatorForDayUIElements(startDate As DateTime, endDate As DateTime)
			Dim mvs As UltraMonthViewSingle = CType(Me.Control, UltraMonthViewSingle)
			If mvs.HideMoreActivityIndicator Then
				Return
			End If

			For i As Integer = 0 To ChildElements.Count - 1
				If TypeOf ChildElements(i) Is DayUIElement Then
					Dim dayElement As DayUIElement = CType(ChildElements(i), DayUIElement)
					' The range is inclusive at both ends; the overloads above pass dates with the
					' time removed.
					If mvs.RemoveTime(dayElement.Date) >= startDate AndAlso mvs.RemoveTime(dayElement.Date) <= endDate Then
						dayElement.MoreActivityIndicatorVisible = True
						AddMoreActivityUIElement(dayElement)
					End If
				End If
			Next i
		End Sub


		''' <summary>
		''' The 9999-12-31 values mean nothing found. The scan stops at the first day cell that has
		''' a multi-day holiday or appointment, and on a tie the holiday wins because the comparison
		''' is strict.
		''' </summary>
		Private Function GetEarliestVisibleMultidayActivityInThisWeek() As Object
			Dim multiDay As New DateTime(9999, 12, 31)
			Dim holidayDate As New DateTime(9999, 12, 31)

			Dim multiDayActivity As Object = Nothing
			Dim holidayActivity As Object = Nothing

			Dim mvs As UltraMonthViewSingle = CType(Me.Control, UltraMonthViewSingle)

			For Each ui As UIElement In ChildElements
				If TypeOf ui Is DayUIElement Then
					Dim dayElement As DayUIElement = CType(ui, DayUIElement)
					If mvs.CalendarInfo.DoesDateRangeHaveVisibleActivity(dayElement.Date) Then
						For Each visibleHoliday As Holiday In mvs.CalendarInfo.Holidays
							' Only holidays of two or more days count as multi-day here.
							If visibleHoliday.NumberOfDays >= 2 AndAlso mvs.RemoveTime(dayElement.Date) >= mvs.RemoveTime(visibleHoliday.StartDate) AndAlso mvs.RemoveTime(dayElement.Date) <= mvs.RemoveTime(visibleHoliday.EndDate) Then
								holidayDate = dayElement.Date
								holidayActivity = visibleHoliday
								Exit For
							End If
						Next visibleHoliday
						Dim appointments As AppointmentsSubsetCollection = Me.Week.Appointments

						For i As Integer = 0 To appointments.Count - 1
							Dim visibleAppt As Appointment = appointments(i)

							If visibleAppt.IsMultiDay AndAlso mvs.RemoveTime(dayElement.Date) >= mvs.RemoveTime(visibleAppt.StartDateTime) AndAlso mvs.RemoveTime(dayElement.Date) <= mvs.RemoveTime(visibleAppt.EndDateTime) Then
								multiDay = dayElement.Date
								multiDayActivity = visibleAppt
								Exit For
							End If
						Next i
						If Not multiDayActivity Is Nothing OrElse Not holidayActivity Is Nothing Then
							Exit For
						End If
					End If
				End If
			Next ui

			If Not multiDayActivity Is Nothing OrElse Not holidayActivity Is Nothing Then
				If multiDay < holidayDate Then
					Return multiDayActivity
				Else
					Return holidayActivity
				End If
			End If
			Return Nothing
		End Function

		Friend Function CanMergeAdjacentBorders() As Boolean
			Dim mvs As UltraMonthViewSingle = CType(Me.Control, UltraMonthViewSingle)
			Dim resolvedBorderStyle As UIElementBorderStyle = mvs.GetResolvedBorderStyleDay()
			' True only for Dashed, Dotted and Solid borders.
			If resolvedBorderStyle = UIElementBorderStyle.Dashed OrElse resolvedBorderStyle = UIElementBorderStyle.Dotted OrElse resolvedBorderStyle = UIElementBorderStyle.Solid Then
				Return True
			End If
			Return False
		End Function


		''' <summary>
		''' Retrieves an existing multiday uielement if possible or creates a new one if necessary.
		''' </summary>
		''' <param name="oldElements">List of UIElements</param>
		''' <param name="appt"> appointment object for the multiday uielement</param>
		''' <param name="hasStartDate"> true if first day of the multiday uielement is contained in this weekelement</param>
		''' <param name="hasEndDate"> true if last day of the multiday uielement is contained in this weekelement</param>
		''' <returns>MultiDayAppointmentUIElement object</returns>
		Private Function GetMultiDayAppointmentUIElement(oldElements As UIElementsCollection, appt As Appointment, hasStartDate As Boolean, hasEndDate As Boolean) As MultiDayAppointmentUIElement
			' An existing element is reused only when it was built for the same appointment.
			Dim result As MultiDayAppointmentUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(MultiDayAppointmentUIElement), True, appt), MultiDayAppointmentUIElement)
			If Not result Is Nothing Then
				result.Initialize(appt, hasStartDate, hasEndDate)
				Return result
			End If
			Return New MultiDayAppointmentUIElement(Me, appt, hasStartDate, hasEndDate)
		End Function

		''' <summary>
		''' Retrieves an existing multiday uielement if possible or creates a new one if necessary.
		''' </summary>
		''' <param name="oldElements">List of UIElements</param>
		''' <param name="hol"> holiday object for the multiday uielement</param>
		''' <param name="hasStartDate"> true if first day of the multiday uielement is contained in this weekelement</param>
		''' <param name="hasEndDate"> true if last day of the multiday uielement is contained in this weekelement</param>
		''' <returns>MultiDayHolidayUIElement object</returns>
		Private Function GetMultiDayHolidayUIElement(oldElements As UIElementsCollection, hol As Holiday, hasStartDate As Boolean, hasEndDate As Boolean) As MultiDayHolidayUIElement
			' An existing element is reused only when it was built for the same holiday.
			Dim result As MultiDayHolidayUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(MultiDayHolidayUIElement), True, hol), MultiDayHolidayUIElement)
			If Not result Is Nothing Then
				result.Initialize(hol, hasStartDate, hasEndDate)
				Return result
			End If
			Return New MultiDayHolidayUIElement(Me, hol, hasStartDate, hasEndDate)
		End Function


#Region "IAccessibilitySupport Interface Implementation"

		Friend ReadOnly Property Owner() As Owner
			Get
				' Nothing when the week is not inside an OwnerUIElement; activities are then
				' fetched without an owner filter.
				Dim ownerElement As OwnerUIElement = TryCast(Me.GetAncestor(GetType(OwnerUIElement)), OwnerUIElement)
				Return If(ownerElement Is Nothing, Nothing, ownerElement.Owner)
			End Get
		End Property

		Public Overrides ReadOnly Property IsAccessibleElement() As Boolean
			Get
				Return True
			End Get
		End Property

		Private m_accessibleObject As AccessibleObject = Nothing

		''' <summary>
		''' IAccessibilitySupport property returning the AccessibilityObject.
		''' </summary>
		Public Overrides ReadOnly Property AccessibilityInstance() As AccessibleObject
			Get
				' Created once and cached for the life of this element.
				If m_accessibleObject Is Nothing Then
					Dim mvi As UltraMonthViewSingle = TryCast(Me.Control, UltraMonthViewSingle)
					If mvi IsNot Nothing Then
						m_accessibleObject = mvi.CreateAccessibilityInstance(Me)
					Else
						m_accessibleObject = New WeekAccessibleObject(Me).AccessibleObject
					End If
				End If
				Return m_accessibleObject
			End Get
		End Property

		Private Function GetWeekNumberUIElement() As WeekNumberUIElement
			' Search under the owner element first, else under the whole control element.
			Dim ancestor As UIElement = Me.GetAncestor(GetType(OwnerUIElement))

			If ancestor Is Nothing Then
				ancestor = Me.GetAncestor(GetType(UltraMonthViewSingleUIElement))
			End If

			If ancestor Is Nothing Then
				Return Nothing
			End If

			' Matches on the cached m_week, which is Nothing after InitElement changed the date
			' until Week is read again.
			Return TryCast(ancestor.GetDescendant(GetType(WeekNumberUIElement), m_week), WeekNumberUIElement)
		End Function

#Region "WeekAccessibleObject Class"

		''' <summary>
		''' The AccessibleObject for UltraMonthView.WeekUIElement.
		''' </summary>
		Public Class WeekAccessibleObject
			Inherits UIElementAccessibleObject
			Private weekElement As WeekUIElement

			Public Sub New(weekUIElement As WeekUIElement)
				MyBase.New(weekUIElement, AccessibleRole.Grouping)

				If weekUIElement Is Nothing Then
					Throw New ArgumentNullException("weekUIElement")
				End If

				Me.weekElement = weekUIElement
			End Sub

			Public Overrides ReadOnly Property Bounds() As Rectangle
				Get
					' Without a window handle there are no screen coordinates, so Bounds is empty
					' and State reports Offscreen.
					Dim ctl As System.Windows.Forms.Control = weekElement.Control

					If ctl Is Nothing OrElse Not ctl.IsHandleCreated Then
						Return Rectangle.Empty
					End If
					Dim r As Rectangle = ctl.RectangleToScreen(weekElement.ClipRect)
					Dim weekNumberR As Rectangle = Rectangle.Empty

					Dim weekNumberElement As WeekNumberUIElement = weekElement.GetWeekNumberUIElement()

					If weekNumberElement IsNot Nothing Then
						weekNumberR = ctl.RectangleToScreen(weekNumberElement.ClipRect)

						' The bounds include the week number cell, so the row covers its label.
						r = Rectangle.Union(r, weekNumberR)
					End If

					Return r
				End Get
			End Property

			Public Overrides ReadOnly Property DefaultAction() As String
				Get
					Return SR.GetString("DefaultAction_Select")
				End Get
			End Property

			Public Overrides Sub DoDefaultAction()
				' The default action selects a week that is not already selected.
				If (Me.State And AccessibleStates.Selected) = AccessibleStates.Selected Then
					Return
				End If

				Dim sel As ISelectionManager = TryCast(weekElement.Control, ISelectionManager)
				sel.SelectItem(weekElement.SelectableItem, False)
			End Sub

			Public Overrides Function GetChildCount() As Integer
				Dim mvs As UltraMonthViewSingle = TryCast(weekElement.Control, UltraMonthViewSingle)
				If mvs Is Nothing Then
					Return 0
				End If

				' One child per visible day of the week; 0 when the control is not a month view.
				Return mvs.GetVisibleDayOfWeekCount()
			End Function

			Public Overrides Function GetFocused() As AccessibleObject
				Dim mvs As UltraMonthViewSingle = TryCast(weekElement.Control, UltraMonthViewSingle)
				If mvs Is Nothing Then
					Return Nothing
				End If

				Dim activeDay As Day = mvs.CalendarInfo.ActiveDay
				Dim dayElement As DayUIElement = TryCast(weekElement.GetDescendant(GetType(DayUIElement), activeDay), DayUIElement)

				If dayElement IsNot Nothing Then
					Return dayElement.AccessibilityInstance.GetFocused()
				End If

				Return Nothing
			End Function

			Public Overrides Function GetSelected() As AccessibleObject
				Dim mvs As UltraMonthViewSingle = TryCast(weekElement.Control, UltraMonthViewSingle)
				If mvs Is Nothing Then
					Return Nothing
				End If

				Dim activeDay As Day = mvs.CalendarInfo.ActiveDay
				Dim dayElement As DayUIElement = TryCast(weekElement.GetDescendant(GetType(DayUIElement), activeDay), DayUIElement)

				If dayElement IsNot Nothing Then
					Return dayElement.AccessibilityInstance.GetSelected()
				End If

				Return Nothing
			End Function

			Public Overrides Function HitTest(x As Integer, y As Integer) As AccessibleObject
				' Hit test the week row first, then its week number cell, then fall back to the
				' base.
				Dim hitObject As AccessibleObject = weekElement.HitTest(x, y)
				If hitObject IsNot Nothing Then
					Return hitObject
				End If

				Dim weekNumberElement As WeekNumberUIElement = weekElement.GetWeekNumberUIElement()

				If weekNumberElement IsNot Nothing Then
					hitObject = weekNumberElement.HitTest(x, y)
				End If

				If hitObject IsNot Nothing Then
					Return hitObject
				End If

				Return MyBase.HitTest(x, y)
			End Function

			Public Overrides Property Name() As String
				Get
					Dim nm As String = MyBase.Name
					If nm IsNot Nothing AndAlso nm.Length > 0 Then
						Return nm
					End If

					' Falls back to the week number only when no name was set.
					Return "Week " & weekElement.Week.WeekNumber.ToString()
				End Get
				Set(value As String)
					MyBase.Name = value
				End Set
			End Property

			Public Overrides Function Navigate(navdir As AccessibleNavigation) As AccessibleObject
				' Navigation moves only between WeekUIElements.
				Return weekElement.Navigate(navdir, New Type() {GetType(WeekUIElement)})
			End Function

			Public Overrides ReadOnly Property Parent() As AccessibleObject
				Get
					If weekElement.parentElement Is Nothing Then
						Return Nothing
					End If

					Return weekElement.parentElement.AccessibilityInstance
				End Get
			End Property

			Public Overrides Sub [Select](flags As AccessibleSelection)
				Dim selectionManager As ISelectionManager = TryCast(weekElement.Control, ISelectionManager)
				If selectionManager Is Nothing Then
					Return
				End If

				' The masks are the AccessibleSelection values: &H10 RemoveSelection, &H2
				' TakeSelection, &H8 AddSelection, &H4 ExtendSelection. Removal runs before any
				' selection.
				Dim bRemoveSelect As Boolean = &H10 = (&H10 And CInt(flags))
				If bRemoveSelect Then
					selectionManager.UnselectItem(weekElement.SelectableItem, False)
				End If

				Dim bTakeSelect As Boolean = &H2 = (&H2 And CInt(flags))
				If bTakeSelect Then
					selectionManager.SelectItem(weekElement.SelectableItem, False)
				End If

				Dim bAddSelect As Boolean = &H8 = (&H8 And CInt(flags))
				Dim bAddToSelect As Boolean = &H4 = (&H4 And CInt(flags))
				If bAddSelect OrElse bAddToSelect Then
					Dim mvi As UltraMonthViewSingle = TryCast(weekElement.Control, UltraMonthViewSingle)
					If mvi Is Nothing Then
						Return
					End If

					mvi.SelectItem(weekElement.SelectableItem, bAddToSelect, bAddSelect)
				End If
			End Sub

			Public Overrides ReadOnly Property State() As AccessibleStates
				Get
					Dim states As AccessibleStates = AccessibleStates.None
					Dim mvsb As UltraMonthViewSingleBase = TryCast(weekElement.Control, UltraMonthViewSingleBase)
					If mvsb Is Nothing Then
						Return states
					End If

					' Unavailable and Invisible exclude the selection states.
					If Not mvsb.Enabled Then
						states = states Or AccessibleStates.Unavailable
					ElseIf Not mvsb.Visible Then
						states = states Or AccessibleStates.Invisible
					Else
						If weekElement.SelectableItem.IsSelectable Then
							states = states Or AccessibleStates.Selectable
						End If

						If weekElement.SelectableItem.IsSelected Then
							states = states Or AccessibleStates.Selected
						End If
					End If
					If Me.Bounds.IsEmpty Then
						states = states Or AccessibleStates.Offscreen
					End If

					Return states
				End Get
			End Property
		End Class

#End Region ' WeekAccessibleObject Class

#End Region ' IAccessibilitySupport Interface Implementation

	End Class
End Namespace
