#Region " Imports "

Imports System
Imports System.ComponentModel
Imports System.Collections
Imports System.Globalization
Imports System.Resources
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports System.Drawing.Design
Imports System.Diagnostics
Imports System.Runtime.InteropServices
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports Infragistics.Win.UltraWinSchedule.DayView
Imports Infragistics.Win

#End Region

Namespace Infragistics.Win.UltraWinSchedule

		#Region "UltraDayView Class"

	Partial Public Class UltraDayView
		Inherits UltraScheduleControlBase
		Implements IUltraLicensedComponent
		Implements ISelectionManager
		Implements ISilentTextBoxOwner
		Implements IEmbeddableEditorOwner


#Region "Private Variables"
		' Area scrolling

		' SelectedTimeSlotRange member variables

		' This variables is used to cache the grouping style
		' used for the current ui element structure
		' computed from the resolved calendar grouping style.
		'
#End Region

#Region "Private Methods"

		Private Function PerformActionSameTimeSlotPreviousColumn(ByVal shift As Boolean, ByVal control As Boolean) As Boolean

			' :NOTE:
			' This method performs an action as though the 'Shift' 'Control''LeftArrow' key was pressed.
			'

			Dim sourceDate As DateTime = SelectedTimeSlotRange.SelectionDateEnd
			Dim sourceOwner As Owner = Me.ActiveOwner
			Dim sourceColumn As Integer = Me.GetLogicalColumnIndex(sourceDate, sourceOwner)
			Dim targetDate As DateTime
			Dim newActiveOwner As Owner
			Dim dayOffset As Integer
			Dim delta As TimeSpan
			Dim changeArgs As BeforeTimeSlotSelectionChangedEventArgs
			Dim newSelectedTimeSlotRange As SelectedTimeSlotRange
			Dim lastAppointmentDate As DateTime


			' Column 0 has nothing to its left, so the days are scrolled back one step first. The
			' UI is not updated there; the repaint happens at the end of this method.
			If sourceColumn < 1 Then

				targetDate = Me.VisibleDays.FirstVisibleDay.Date

				Me.ScrollVisibleDays(False, False, False)

				' If the date did not change, we are at the
				' far left of the view....return false.
				'
				If targetDate = Me.VisibleDays.FirstVisibleDay.Date Then
					Return False
				Else

					' Well...the calendar was scrolled back
					'
					Select Case Me._groupingStyle

						Case DayViewGroupingStyle.NoGrouping
							' Each value is the column that the decrement below steps back from,
							' now that the days have scrolled back. With no grouping, 1 becomes 0,
							' the new first visible day. With OwnerWithinDate and 3 owners, 3
							' becomes 2, the last owner column of the first date.
							sourceColumn = 1

						Case DayViewGroupingStyle.OwnerWithinDate
							sourceColumn = Me.LogicalOwnerCount

						Case DayViewGroupingStyle.DateWithinOwner
							sourceColumn = Me.VisibleDays.Count

					End Select

				End If

			End If

			sourceColumn -= 1
			newActiveOwner = Me.GetOwnerAtLogicalColumn(sourceColumn)
			targetDate = Me.GetDateAtLogicalColumn(sourceColumn)
			' This is zero when the step stays on the same date and only the owner changes. In
			' that case the range is unchanged and no selection event fires.
			dayOffset = targetDate.Subtract(sourceDate).Days

			If Me._groupingStyle <> DayViewGroupingStyle.NoGrouping AndAlso _
				newActiveOwner IsNot sourceOwner Then
				' The owner only changes with grouping; without grouping, every column shows the
				' same owner.
				Me.ActiveOwner = newActiveOwner
			End If

			Me.EnsureColumnInView(targetDate, Me.ActiveOwner, False)
			' This runs after the column is in view. It may collapse the range to its first slot
			' when one of its days is not visible.
			Me.VerifyAllDaysInSelectedTimeSlotRangeVisible()

			lastAppointmentDate = Me._selectedTimeSlotRange.EndDateTime

			' The clone is what gets changed, so the event sees the old and proposed ranges side
			' by side, and the current range stays as it is if cancelled.
			newSelectedTimeSlotRange = Me._selectedTimeSlotRange.Clone

			' Adjust for days.
			'
			newSelectedTimeSlotRange.OffsetStartAndEndDates(dayOffset)

			' Now fire the 'BeforeTimeSlotSelectionChanged' event, and verify that
			' the change is allowed.
			'
			If (newSelectedTimeSlotRange.StartDateTime <> _selectedTimeSlotRange.StartDateTime OrElse _
				newSelectedTimeSlotRange.EndDateTime <> _selectedTimeSlotRange.EndDateTime) Then


				changeArgs = New BeforeTimeSlotSelectionChangedEventArgs(Me._selectedTimeSlotRange, newSelectedTimeSlotRange)
				Me.FireEvent(Infragistics.Win.UltraWinSchedule.DayViewEventIds.BeforeTimeSlotSelectionChanged, changeArgs)

				If Not changeArgs.Cancel Then

					delta = newSelectedTimeSlotRange.StartDateTime.Date - Me._selectedTimeSlotRange.StartDateTime.Date

					If delta.Days <> 0 Then

						' The pivot and the selection date move by the same whole days as the
						' range. For example, one column left across a date gives -1.
						If Me.timeSlotPivot IsNot Nothing Then
							Me.timeSlotPivot.OffsetTimeSlot(delta.Days)
						End If

						newSelectedTimeSlotRange.SetSelectionDate(sourceDate.AddDays(delta.Days))
					End If

					Me._selectedTimeSlotRange = newSelectedTimeSlotRange

					Me.FireEvent(Infragistics.Win.UltraWinSchedule.DayViewEventIds.AfterTimeSlotSelectionChanged, New EventArgs())
				Else
					' Returning here skips the repaint; the owner and scroll changes made above
					' stay in place.
					Return False
				End If

			End If

			Me.ControlUIElement.DirtyChildElements(True)

			' Update paints at once; it is skipped while initializing or inside an update batch.
			If Not Me.IsInitializing AndAlso Not Me.IsUpdating Then
				Me.Update()
			End If

			Return True

		End Function

		''' <summary>
		''' This keeps copies of the dragged appointments in step with the Ctrl key. Pressing it
		''' leaves a copy of each unlocked selected appointment at its pre-drag place, and releasing
		''' it removes the copies. Nothing happens when there is no drag data.
		''' </summary>
		Private Sub ProcessAppointmentDragControlKey(ByVal down As Boolean)

			' Verify that the duplicated appointment state matches the state
			' of the control key.
			'
			If Me._appointmentDragData IsNot Nothing Then

				If down Then

					' If we already have duplicated appointments, get outta here.
					'
					If Me._appointmentDragData.DuplicatedAppointments.Count > 0 Then
						Return
					End If

					' Create the duplicated appointments and add them
					' to the appointments collection.
					'
					Dim appt As Appointment
					Dim newAppt As Appointment = Nothing

					For Each appt In Me.CalendarInfo.SelectedAppointments
						If Not appt.LockedResolved Then
							newAppt = TryCast(DisposableObject.CloneSerializableObject(appt, New Serialization.Binder()), Appointment)
							newAppt.InitCalendarInfo(Me.CalendarInfo)

							' Now restore the duplicated appointment's
							' original start and end dates.
							'
							Dim info As AppointmentInfo
							' The values recorded when the drag began are written onto the copy,
							' so it sits where the original was. Without a matching record, the
							' copy keeps the values it was cloned with.
							For Each o As Object In Me._appointmentDragData.HoldAppointmentInfo
								info = CType(o, AppointmentInfo)

								If info.Appt.IsSameAppointment(appt) Then
									newAppt.StartDateTime = info.OriginalStartDateTime
									newAppt.EndDateTime = info.OriginalEndDateTime
									newAppt.AllDayEvent = info.OriginalAllDayEvent
									newAppt.Owner = info.OriginalOwner
									Exit For
								End If
							Next

							' Each copy goes into both lists, so the release branch removes
							' exactly these from Appointments.
							Me._appointmentDragData.DuplicatedAppointments.Add(newAppt)
							Me.CalendarInfo.Appointments.Add(newAppt)
						End If
					Next
				Else

					' If duplicated appointment collection is empty
					' do nothing.
					'
					If Me._appointmentDragData.DuplicatedAppointments.Count < 1 Then
						Return
					End If

					' Remove the duplicated appointments from
					' the appointments collection.
					'
					Dim oAppt As Object
					For Each oAppt In Me._appointmentDragData.DuplicatedAppointments
						Me.CalendarInfo.Appointments.Remove(CType(oAppt, Appointment))
					Next

					' Clearing the list lets the next Ctrl press create fresh copies.
					Me._appointmentDragData.DuplicatedAppointments.Clear()
				End If

			End If
		End Sub


		' Added an overload that isn't public.
		'
		''' <summary>ReloadVisibleDays</summary>
		''' <remarks>
		''' <p class="body">This overload populates the VisibleDays collection with the selectable days
		''' of the <b>SelectedDateRanges</b>, up to <b><see cref="MaximumVisibleDaysResolved" /></b> days
		''' when that value is greater than 0. If no day is found, the active day is used.</p>
		''' </remarks>
		Private Overloads Sub ReloadVisibleDays(ByVal verifySelectedTimeSlotRange As Boolean, ByVal updateUI As Boolean)

			' Create an array list and add all enabled days
			' to it.
			'
			Dim daysArray As New ArrayList
			Dim maxDays As Integer

			' If there are items, reload all the dates up to
			' the maximum visible days. Otherwise
			' return a collection with the active day.
			'
			If Me.SelectedDateRanges.Count > 0 Then

				maxDays = Me.MaximumVisibleDaysResolved
				Dim range As DateRange
				Dim d As DateTime

				For Each range In Me.SelectedDateRanges

					' EndDate is inclusive. Days that are not selectable are skipped and do not
					' count towards the limit.
					d = range.StartDate

					' Loop through each DateRange
					'
					Do While d <= range.EndDate

						' If the current date is enabled for selection
						' add it to the list.
						'
						If Me.CalendarInfo.IsDateSelectable(d) Then
							daysArray.Add(d)
						End If

						' If we are limiting visible days, get out of
						' the loop when we have reached the number of
						' visible days.
						'
						If maxDays > 0 AndAlso daysArray.Count >= maxDays Then
							Exit Do
						End If

						d = d.AddDays(1.0F)
					Loop

					If maxDays > 0 AndAlso daysArray.Count >= maxDays Then
						Exit For
					End If

				Next

			End If

			' When no range gives a selectable day, the active day is loaded instead. This way
			' FirstVisibleDay and LastVisibleDay always have a day.
			If daysArray.Count = 0 Then
				daysArray.Add(Me.CalendarInfo.ActiveDay.Date)
			End If

			' Create and populate an array of dates.
			'
			Dim dates As DateTime() = CType(daysArray.ToArray(GetType(DateTime)), DateTime())

			' Call the overload...
			Me.ReloadVisibleDays(verifySelectedTimeSlotRange, updateUI, dates)
		End Sub

		' Overload which allows for array of dates to be passed in
		' for visibe days.
		''' <summary>ReloadVisibleDays</summary>
		''' <remarks>
		''' <p class="body">The overload of this method will populate the VisibleDays collection based on the values passed in</p>
		''' </remarks>
		Private Overloads Sub ReloadVisibleDays(ByVal verifySelectedTimeSlotRange As Boolean, ByVal updateUI As Boolean, ByVal dates() As DateTime)

			' Cancel any edit in process.
			'
			Me.InPlaceApptEditManager.EndCurrentEdit(False)

			' Clear the VisibleDays collection
			'
			Me.VisibleDays.Clear()

			' Add each date to the VisibleDays collection.
			'
			Dim vd As Infragistics.Win.UltraWinSchedule.VisibleDay
			Dim d As DateTime
			For Each d In dates
				vd = Me.VisibleDays.Add(d)

				' The event fires once per day, right after that day is added.
				Me.FireEvent(DayViewEventIds.InitializeVisibleDay, New VisibleDayEventArgs(vd))
			Next

			' Copy the current value of the selected visible days.
			'
			Dim selectedDaysLastArray() As Object = Me.SelectedVisibleDays.All

			' Clear the selected visible days collection
			'
			SelectedVisibleDays.Clear()

			' Search for the previously selected days in the new visible days.
			'
			Dim index As Integer
			' Only previously selected days whose date is still visible are selected again; the
			' rest are dropped.
			For index = 0 To selectedDaysLastArray.Length - 1

				' If the previously selected day exists in the new
				' collection of visible days, add it to the 'SelectedVisibleDays' collection
				'
				If Me.VisibleDays.Exists(CType(selectedDaysLastArray(index), VisibleDay).Date) Then
					Me.SelectedVisibleDays.Add(CType(selectedDaysLastArray(index), VisibleDay))
				End If
			Next

			If verifySelectedTimeSlotRange Then
				Me.VerifySelectedTimeSlotRange()
			End If

			' Both are marked dirty even when updateUI is False, so the next layout recomputes
			' them.
			Me.AllDayEventManager.Dirty = True
			Me.TimeSlotDescriptorAreaMetrics.HeightDirty = True

			' With updateUI False, invalidating is left to the caller.
			If updateUI Then
				Me.ControlUIElement.DirtyChildElements(False)
				Me.ControlUIElement.Invalidate(True)
			End If
		End Sub

		''' <summary>
		''' This requires _appointmentDragData from the current drag. Copies are removed first. Then
		''' each unlocked selected appointment gets back the start, end, all-day flag and owner
		''' recorded when the drag began; locked ones are left as they are.
		''' </summary>
		Private Sub RestoreAppointmentsToPreDragPositions()

			' Remove any duplicated appointments.
			'
			Me.ProcessAppointmentDragControlKey(False)

			' Restore each selected appointment to its
			' original starting, ending, and owner values.
			'
			Dim selectedItems() As Object = Me.CalendarInfo.SelectedAppointments.All
			Dim appt As Appointment = Nothing
			Dim selectedObject As Object
			Dim info As AppointmentInfo

			For Each selectedObject In selectedItems
				appt = TryCast(selectedObject, Appointment)

				If Not appt.LockedResolved Then
					info = Me._appointmentDragData.GetAppointmentInfo(appt)

					appt.StartDateTime = info.OriginalStartDateTime
					appt.EndDateTime = info.OriginalEndDateTime
					appt.AllDayEvent = info.OriginalAllDayEvent
					appt.Owner = info.OriginalOwner
				End If
			Next

		End Sub


		'<summary>VerifySelectedTimeSlotRange</summary>
		Private Sub VerifySelectedTimeSlotRange()
			' Method:	VerifySelectedTimeSlotRange
			' Purpose:	It verifies if the selected time slot
			'			range is within the visible days range.
			'     
			Dim isTimeSlotActiveDayVisible As Boolean = False
			' The range counts as visible if any visible day falls between its start and end
			' dates, inclusive.
			Dim visibleDay As VisibleDay
			For Each visibleDay In Me.VisibleDays
				If visibleDay.Date >= Me.SelectedTimeSlotRange.StartDateTime.Date Then
					If visibleDay.Date <= Me.SelectedTimeSlotRange.EndDateTime.Date Then
						isTimeSlotActiveDayVisible = True
						Exit For
					End If
				End If
			Next

			If Not isTimeSlotActiveDayVisible Then
				' The whole range shifts by whole days to begin on the first visible day, keeping
				' its times and length. For example, a range starting 3 days before the first
				' visible day moves 3 days forward.
				Dim span As TimeSpan = (Me.VisibleDays.FirstVisibleDay.Date - Me.SelectedTimeSlotRange.StartDateTime.Date)
				Me.SelectedTimeSlotRange.OffsetStartAndEndDates(span.TotalDays)
			End If

		End Sub 'VerifySelectedTimeSlotRange

		Private Sub SetDefaultSelectedTimeSlotRange()
		
			' Cache the first visible day and its associated
			' DayOfWeek. Create a starting date that
			' begins at WorkDayStarTime for the first visible day.
			'
			Dim firstVisibleDay As DateTime = VisibleDays.FirstVisibleDay.Date
			Dim dayOfWeek As DayOfWeek = Me.CalendarInfo.DaysOfWeek(firstVisibleDay.DayOfWeek)
			Dim timeStartEnd As New DateTime(firstVisibleDay.Year, firstVisibleDay.Month, firstVisibleDay.Day, dayOfWeek.WorkDayStartTime.Hour, dayOfWeek.WorkDayStartTime.Minute, 0)

			' The end is one minute short of the next slot, which matches the inclusive slot ends
			' used elsewhere. For example, with a 30-minute interval and an 8:00 work day start,
			' the range is 8:00 to 8:29. Only the hour and minute of WorkDayStartTime are kept;
			' the date part is the first visible day.
			Me._selectedTimeSlotRange = New SelectedTimeSlotRange(Me, timeStartEnd, timeStartEnd.AddMinutes(CInt(Me.TimeSlotInterval) - 1))

		End Sub

		Private Function TimeSlotFromDateAndIndex(ByVal targetDate As Date, ByVal targetTimeSlotIndex As Integer) As DayView.TimeSlotUIElement
			Return Me.TimeSlotFromDateAndIndex(targetDate, targetTimeSlotIndex, Me.ActiveOwner)
		End Function

		' Added owner parameter 
		Private Function TimeSlotFromDateAndIndex(ByVal targetDate As Date, ByVal targetTimeSlotIndex As Integer, ByVal owner As Owner) As DayView.TimeSlotUIElement

			Dim timeSlotContainer As DayView.DayAreaUIElement = Nothing

			' The grouping styles changes the UIElement heirarchy for
			' the time slot. Therefore, use the group style to find
			' find the group which holds the desired time slot. If the
			' grouping style is 'NoGrouping', simply get the DayAreaUIElement
			' root.
			'
			If Me._groupingStyle <> DayViewGroupingStyle.NoGrouping Then
				' Grouped layouts nest days inside group elements. Nothing is returned while no
				' MainUIElement exists.
				Dim mainUIElem As DayView.MainUIElement = TryCast(Me.ControlUIElement.GetDescendant(GetType(DayView.MainUIElement)), DayView.MainUIElement)

				If mainUIElem Is Nothing Then
					Return Nothing
				End If

				Dim groupElem As DayView.GroupUIElement
				For Each e As UIElement In mainUIElem.ChildElements
					groupElem = TryCast(e, DayView.GroupUIElement)

					If Not groupElem Is Nothing Then

						' With DateWithinOwner each group is one owner, so the owner picks the
						' group. Otherwise each group is one date, matched against targetDate as
						' passed, time part included, unlike the day match below.
						If _groupingStyle = DayViewGroupingStyle.DateWithinOwner Then
							' Added owner to filter properly
							If Not groupElem.FirstColumnOwner Is owner Then
								Continue For
							End If
							timeSlotContainer = TryCast(groupElem.GetDescendant(GetType(DayView.DayAreaUIElement)), DayView.DayAreaUIElement)
							Exit For
						Else
							If groupElem.FirstColumnDate = targetDate Then
								timeSlotContainer = TryCast(groupElem.GetDescendant(GetType(DayView.DayAreaUIElement)), DayView.DayAreaUIElement)
								Exit For
							End If
						End If
					End If
				Next
			End If

			' Use the 'DayAreaUIElement' as the root if no group
			' container was found.
			'
			If timeSlotContainer Is Nothing Then
				' This root is used with NoGrouping, and when no group matched.
				timeSlotContainer = TryCast(Me.ControlUIElement.GetDescendant(GetType(DayView.DayAreaUIElement)), DayView.DayAreaUIElement)
			End If

			Dim dayElem As Infragistics.Win.UltraWinSchedule.DayView.DayUIElement = Nothing
			Dim cIdx As Integer
			Dim rIdx As Integer

			For cIdx = 0 To timeSlotContainer.ChildElements.Count - 1

				dayElem = TryCast(timeSlotContainer.ChildElements(cIdx), DayView.DayUIElement)

				' The owner is checked only for OwnerWithinDate, where one group holds a day
				' element per owner.
				If Not dayElem Is Nothing AndAlso (Me._groupingStyle <> DayViewGroupingStyle.OwnerWithinDate OrElse _
					dayElem.Owner Is owner) Then
					If dayElem.Date = targetDate.Date Then

						Dim timeSlotElem As DayView.TimeSlotUIElement = Nothing
						For rIdx = 0 To dayElem.ChildElements.Count - 1
							timeSlotElem = TryCast(dayElem.ChildElements(rIdx), DayView.TimeSlotUIElement)

							If Not timeSlotElem Is Nothing AndAlso timeSlotElem.TimeSlotIndex = targetTimeSlotIndex Then
								Return timeSlotElem
							End If
						Next
					End If
				End If
			Next

			Return Nothing
		End Function

		' Added this method to ensure that all days between the selected time slot first
		' and last time slot have atleast one visible instance.
		'
		Private Sub VerifyAllDaysInSelectedTimeSlotRangeVisible()

			' This walks from the selection date through the range's end date. At the first day
			' missing from VisibleDays, the range collapses to its first slot but keeps its
			' selection date.
			Dim curDate As DateTime = Me.SelectedTimeSlotRange.SelectionDateStart
			Dim lastDate As DateTime

			' Loop through all days between the selection start
			' and the last time slot date to verify existence in VisibleDays.
			Do While curDate <= Me.SelectedTimeSlotRange.EndDateTime.Date

				' If the next date does not exist, remove entire time slot
				' range and keep only its first time slot.
				'
				If Not Me.VisibleDays.Exists(curDate) Then
					' Added 12/2/05 BF 8013
					' Remember the current active date so that
					' we can restore it after resetting the selected time slot.
					'
					lastDate = Me._selectedTimeSlotRange.SelectionDateStart

					Me._selectedTimeSlotRange = New SelectedTimeSlotRange(Me, Me._selectedTimeSlotRange.StartDateTime, Me._selectedTimeSlotRange.StartDateTime.AddMinutes(CInt(Me.TimeSlotInterval) - 1))

					' Restore 'lastDate'
					Me._selectedTimeSlotRange.SetSelectionDate(lastDate)
					Return
				End If

				curDate = curDate.AddDays(1.0F)

			Loop

		End Sub

		''' <summary> Scrolls visible days forward and backward.</summary>
		''' <param name="forward"> Flag if scrolling forward.</param>
		Private Sub ScrollVisibleDays(ByVal forward As Boolean, ByVal verifySelectedTimeSlotRange As Boolean, ByVal updateUI As Boolean)

			' Flag used to determine if the VisibleDays collection should be
			' completely repopulated.
			'
			Dim repopulateVisibleDaysCollection As Boolean = False

			' This flag lets handlers of SelectedDateRanges changes tell that the change came from
			' scrolling. Finally resets it even when a Return or an exception leaves the Try.
			Me.selectedDaysChangeTriggeredInternally = True

			Try

				' Determine what position to use based on the grouping styles.
				'
				Select Case Me._groupingStyle

					' With no grouping or with DateWithinOwner, days scroll by column; with
					' OwnerWithinDate each date is a group, so the group position is used. The
					' days are repopulated only at the end of the scroll range; inside it, the
					' position just moves by one.
					Case DayViewGroupingStyle.NoGrouping, DayViewGroupingStyle.DateWithinOwner

						' If column-, or date-, scrolling then use the column scroll position
						Select Case forward
							Case True
								repopulateVisibleDaysCollection = Me.ColumnScrollPosition >= Me.LargestColumnScrollPosition

							Case False
								repopulateVisibleDaysCollection = Me.ColumnScrollPosition = 0

						End Select

					Case DayViewGroupingStyle.OwnerWithinDate

						' If group scrolling then use the group scroll position
						Select Case forward
							Case True
								repopulateVisibleDaysCollection = Me.GroupScrollPosition >= Me.LargestGroupScrollPosition

							Case False
								repopulateVisibleDaysCollection = Me.GroupScrollPosition = 0

						End Select

				End Select

				Dim adjustDate As DateTime
				Dim adjustToDate As DateTime

				If forward Then

					If repopulateVisibleDaysCollection Then
						adjustDate = Me.VisibleDays.LastVisibleDay.Date.Date

						' Get the nearest enabled date after the last
						' visible day.
						adjustToDate = Me.GetNearestEnabledDate(adjustDate, True).Date

						' GetNearestEnabledDate hands back its input when no enabled date lies
						' beyond it, so an equal date means the edge is reached. Returning here
						' skips both the reload and Update, and Finally still clears the flag.
						If adjustToDate <> adjustDate Then
							Me.SelectedDateRanges.ExchangeDates(adjustToDate, Me.VisibleDays.FirstVisibleDay.Date)
						Else
							Return
						End If

					Else
						If Me._groupingStyle = DayViewGroupingStyle.OwnerWithinDate Then
							Me.GroupScrollPosition += 1
						Else
							Me.ColumnScrollPosition += 1
						End If
					End If

				Else

					If repopulateVisibleDaysCollection Then
						adjustDate = Me.VisibleDays.FirstVisibleDay.Date.Date
						adjustToDate = Me.GetNearestEnabledDate(adjustDate, False).Date

						If adjustToDate <> adjustDate Then
							Me.SelectedDateRanges.ExchangeDates(adjustToDate, Me.VisibleDays.LastVisibleDay.Date)
						Else
							Return
						End If

					Else
						If Me._groupingStyle = DayViewGroupingStyle.OwnerWithinDate Then
							Me.GroupScrollPosition -= 1
						Else
							Me.ColumnScrollPosition -= 1
						End If
					End If
				End If

			Finally
				Me.selectedDaysChangeTriggeredInternally = False

			End Try

			' Reload the visible days if needed, otherwise refresh the UI.
			If repopulateVisibleDaysCollection Then
				Me.ReloadVisibleDays(verifySelectedTimeSlotRange, updateUI)
			Else

				If updateUI Then
					' Cancel any edit in process.
					'
					Me.InPlaceApptEditManager.EndCurrentEdit(False)

					Me.ControlUIElement.DirtyChildElements(False)
					Me.ControlUIElement.Invalidate(True)
				End If
			End If

			If updateUI AndAlso Not Me.IsInitializing AndAlso Not Me.IsUpdating Then
				Me.Update()
			End If
		End Sub

		Private Function GetNearestEnabledDate(ByVal [date] As DateTime, ByVal directionForward As Boolean) As DateTime

			' nearestDate starts as the input, so if the lookup sets nothing, the input comes
			' back. Callers read that as meaning there is no further selectable date.
			Dim nearestDate As DateTime = [date]
			Dim rtnType As ClosestDayToReturn = If(directionForward, ClosestDayToReturn.ClosestDayInFuture, ClosestDayToReturn.ClosestDayInPast)

			Me.CalendarInfo.GetClosestSelectableDate([date], rtnType, nearestDate)

			Return nearestDate
		End Function

		''' <summary>ResizeAppointment</summary>
		Private Sub ResizeAppointment(ByVal selectableTimeSlot As SelectableTimeSlot)

			If Not Me.AppointmentResizeData.Resizing Then
				Return
			End If

			' Get the new number of time slots the appointment will span.
			Dim totalTimeSlotsSpanned As Integer = selectableTimeSlot.OverallPosition - Me.AppointmentResizeData.PivotTimeSlotOverallPosition

			Dim newAppointmentEndTime As DateTime
			Dim newAppointmentStartTime As DateTime

			' If adding new time slots,
			If totalTimeSlotsSpanned <> Me.AppointmentResizeData.LastTotalTimeSlotsSpanned Then

				' set appointment end time accordingly                
				If Me.AppointmentResizeData.ResizingFromBottom Then
					' Slot end times are inclusive, one minute before the next slot starts, so one
					' minute is added to get the appointment's end. For example, with a 30-minute
					' interval, the 9:00 slot ends at 9:29 and the appointment ends at 9:30.
					newAppointmentEndTime = selectableTimeSlot.EndDateTime.AddMinutes(1.0F)

					' if new time is same as old time, then exit.

					If newAppointmentEndTime = Me.AppointmentResizeData.Appointment.EndDateTime Then
						Return
					End If

					' The before-event pairs the original start with the proposed end; if the
					' event is cancelled, the appointment keeps its current end.
					Dim beforeEventArgs As New BeforeAppointmentResizedEventArgs(Me.AppointmentResizeData.Appointment, Me.AppointmentResizeData.OriginalAppointmentStartTime, newAppointmentEndTime)
					Me.FireEvent(DayViewEventIds.BeforeAppointmentResized, beforeEventArgs)

					If Not beforeEventArgs.Cancel Then
						Me.AppointmentResizeData.Appointment.EndDateTime = newAppointmentEndTime

						' Fire sizing event with new behavior
						'
						Me.FireEvent(DayViewEventIds.AfterAppointmentResized, New AppointmentEventArgs(Me.AppointmentResizeData.Appointment))

					End If

				Else
					' TimeSlotInterval's numeric value is used as minutes. For example, a span of
					' -2 with a 15-minute interval moves the start 30 minutes earlier.
					newAppointmentStartTime = Me.AppointmentResizeData.OriginalAppointmentStartTime.AddMinutes(totalTimeSlotsSpanned * CInt(Me.TimeSlotInterval))

					' the end time may have the day portion changed depending if a new date was set.
					' Therefore, reset the end time if greater than or equal to the start time
					If newAppointmentStartTime >= Me.AppointmentResizeData.OriginalAppointmentEndTime Then
						newAppointmentStartTime = Me.AppointmentResizeData.OriginalAppointmentEndTime
					End If

					' if new time is same as old time, then exit.
					If newAppointmentStartTime = Me.AppointmentResizeData.Appointment.StartDateTime Then
						Return
					End If

					' Here the proposed start is paired with the original end.
					Dim beforeEventArgs As New BeforeAppointmentResizedEventArgs(Me.AppointmentResizeData.Appointment, newAppointmentStartTime, Me.AppointmentResizeData.OriginalAppointmentEndTime)
					Me.FireEvent(DayViewEventIds.BeforeAppointmentResized, beforeEventArgs)

					If Not beforeEventArgs.Cancel Then
						Me.AppointmentResizeData.Appointment.StartDateTime = newAppointmentStartTime

						' Fire sizing event with new behavior
						'
						Me.FireEvent(DayViewEventIds.AfterAppointmentResized, New AppointmentEventArgs(Me.AppointmentResizeData.Appointment))
					End If
				End If

				' The span is recorded even when the before-event was cancelled, so the same slot
				' is not offered again until the mouse reaches another one.
				Me.AppointmentResizeData.LastTotalTimeSlotsSpanned = totalTimeSlotsSpanned
			End If
		End Sub

		''' <summary>GetAppointmentUIElementFromPoint</summary>
		Private Function GetAppointmentUIElementFromPoint(ByVal point As System.Drawing.Point) As UIElement
			Dim uiElem As UIElement = Me.ControlUIElement.ElementFromPoint(point)

			If Not uiElem Is Nothing Then

				Dim element As UIElement = uiElem
				Do While (Not element Is Nothing)

					' This walks up from the innermost element hit. All-day event elements count
					' only when they stand for an appointment.
					If TypeOf element Is DayView.AppointmentUIElement Then
						Return element
					End If

					If TypeOf element Is DayView.AllDayEventUIElement AndAlso _
						CType(element, DayView.AllDayEventUIElement).IsAppointment Then

						Return element
					End If

					element = element.Parent
				Loop

			End If

			Return Nothing
		End Function
		''' <summary>GetTimeSlotUIElementFromPoint</summary>
		Private Function GetTimeSlotUIElementFromPoint(ByVal point As System.Drawing.Point) As DayView.TimeSlotUIElement
			Dim uiElem As UIElement = Me.ControlUIElement.ElementFromPoint(point)

			If Not uiElem Is Nothing Then

				Dim element As UIElement = uiElem
				Do While (Not element Is Nothing)

					If TypeOf element Is DayView.TimeSlotUIElement Then
						Return CType(element, DayView.TimeSlotUIElement)
					End If

					element = element.Parent
				Loop

			End If

			Return Nothing
		End Function
		Private Sub VerifyColumnGroupScrollPositions()

			' Both positions are clamped so the last page stays full. For example, 10 logical
			' columns with 4 in view allow column positions up to 6. This only lowers positions,
			' never raises them.
			Dim visColumnCount As Integer = Me.InViewColumnCount
			Dim logicalColumnCount As Integer = Me.LogicalColumnCount
			Dim logicalGroupCount As Integer = Me.LogicalGroupCount

			' When columns scroll across groups, or there is only one group, the group position is
			' held at 0.
			If (Me.ColumnScrollingResolved = DayViewColumnScrolling.ColumnsAcrossGroups) OrElse logicalGroupCount = 1 Then
				Me._groupScrollPosition = 0
				Me._columnScrollPosition = Math.Min(Me._columnScrollPosition, logicalColumnCount - visColumnCount)
			Else

				Dim visGroupCount As Integer = Me.InViewGroupCount
				' Integer division gives columns per group. For example, 21 logical columns in 3
				' groups is 7 per group; with 7 visible per group, the column position becomes 0.
				Dim visColumnsPerVisGroup As Integer = visColumnCount \ visGroupCount
				Dim logicalColumnsPerGroup As Integer = logicalColumnCount \ logicalGroupCount

				Me._groupScrollPosition = Math.Min(Me._groupScrollPosition, logicalGroupCount - visGroupCount)
				Me._columnScrollPosition = Math.Min(Me._columnScrollPosition, logicalColumnsPerGroup - visColumnsPerVisGroup)
			End If

		End Sub

		''' <summary> Store appearance of the TimeSlotDescriptor  ranges.</summary>
		Friend Overloads Sub ResolveTimeSlotDescriptorAppearance(ByRef appearanceData As AppearanceData, ByRef requestedProps As AppearancePropFlags)

			' If a time slot descriptor appearance has been set
			If Me.HasTimeSlotDescriptorAppearance Then
				' Merge data with range appearance			
				Me.timeSlotDescriptorAppearanceHolder.Appearance.MergeData(appearanceData, requestedProps)
			End If

			' The border colour default is set, and its flag cleared, before the control
			' Appearance is merged. So the control-level Appearance never supplies the descriptor
			' border colour.
			If (requestedProps And AppearancePropFlags.BorderColor) = AppearancePropFlags.BorderColor AndAlso Not appearanceData.HasPropertyBeenSet(AppearancePropFlags.BorderColor) Then
				appearanceData.BorderColor = SystemColors.ControlDark
				requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
			End If

			' Do not resolve ImageBackground prop since this property should stay null
			' (by default)
			If (requestedProps And AppearancePropFlags.ImageBackground) <> 0 Then
				' Clearing the flag keeps the control Appearance merge below from supplying a
				' background image.
				requestedProps = requestedProps And Not AppearancePropFlags.ImageBackground
			End If

			' If DayView has appearance set...merge data w/ DayView appearance
			If Me.HasAppearance Then
				Me.appearanceHolder.Appearance.MergeData(appearanceData, requestedProps)
			End If

			' If neither BackColorAlpha nor BackColor has been set,
			' default the alpha to transparent.
			If (requestedProps And AppearancePropFlags.BackColorAlpha) <> 0 AndAlso _
				Not appearanceData.HasPropertyBeenSet(AppearancePropFlags.BackColorAlpha) AndAlso _
				(requestedProps And AppearancePropFlags.BackColor) <> 0 AndAlso _
				Not appearanceData.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then

				' This check runs before the BackColor default below, so it sees only back colours
				' that came from appearances.
				appearanceData.BackColorAlpha = Alpha.Transparent
			End If

			' test to see if BackColor not set. Set to control color.
			If ((requestedProps And AppearancePropFlags.BackColor) <> 0 AndAlso Not appearanceData.HasPropertyBeenSet(AppearancePropFlags.BackColor)) Then

				' If reading the control's BackColor throws, the system control colour is used
				' instead.
				Try
					appearanceData.BackColor = Me.BackColor
				Catch
					appearanceData.BackColor = SystemColors.Control
				End Try

				requestedProps = requestedProps And Not AppearancePropFlags.BackColor
			End If

			' test to see if ForeColor not set. Set to control text color.
			If ((requestedProps And AppearancePropFlags.ForeColor) <> 0 AndAlso Not appearanceData.HasPropertyBeenSet(AppearancePropFlags.ForeColor)) Then

				Try
					appearanceData.ForeColor = Me.ForeColor
				Catch
					appearanceData.ForeColor = SystemColors.ControlText
				End Try

				requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
			End If

			' fix for BR07015
			If ((requestedProps And AppearancePropFlags.FontName) <> 0 AndAlso Not appearanceData.HasPropertyBeenSet(AppearancePropFlags.FontName)) Then

				' Unset font settings take the descriptor's large-font constants.
				appearanceData.FontData.Name = DayView.TimeSlotDescriptorUIElement.LARGE_FONT_NAME
				requestedProps = requestedProps And Not AppearancePropFlags.FontName
			End If

			If ((requestedProps And AppearancePropFlags.FontSize) <> 0 AndAlso Not appearanceData.HasPropertyBeenSet(AppearancePropFlags.FontSize)) Then

				appearanceData.FontData.SizeInPoints = DayView.TimeSlotDescriptorUIElement.LARGE_FONT_SIZE
				requestedProps = requestedProps And Not AppearancePropFlags.FontSize
			End If

			If ((requestedProps And AppearancePropFlags.FontBold) <> 0 AndAlso Not appearanceData.HasPropertyBeenSet(AppearancePropFlags.FontBold)) Then

				appearanceData.FontData.Bold = DayView.TimeSlotDescriptorUIElement.LARGE_FONT_BOLD
				requestedProps = requestedProps And Not AppearancePropFlags.FontBold
			End If

			If ((requestedProps And AppearancePropFlags.FontItalic) <> 0 AndAlso Not appearanceData.HasPropertyBeenSet(AppearancePropFlags.FontItalic)) Then

				appearanceData.FontData.Italic = DayView.TimeSlotDescriptorUIElement.LARGE_FONT_ITALIC
				requestedProps = requestedProps And Not AppearancePropFlags.FontItalic
			End If
			If ((requestedProps And AppearancePropFlags.FontStrikeout) <> 0 AndAlso Not appearanceData.HasPropertyBeenSet(AppearancePropFlags.FontStrikeout)) Then

				appearanceData.FontData.Strikeout = DayView.TimeSlotDescriptorUIElement.LARGE_FONT_STRIKEOUT
				requestedProps = requestedProps And Not AppearancePropFlags.FontStrikeout
			End If
			If ((requestedProps And AppearancePropFlags.FontUnderline) <> 0 AndAlso Not appearanceData.HasPropertyBeenSet(AppearancePropFlags.FontUnderline)) Then
				appearanceData.FontData.Underline = DayView.TimeSlotDescriptorUIElement.LARGE_FONT_UNDERLINE
				requestedProps = requestedProps And Not AppearancePropFlags.FontUnderline
			End If
		End Sub

		''' <summary>ResolveAppointmentAppearance</summary>
		Friend Sub ResolveAppointmentAppearance(ByVal appointment As Appointment, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			' Appearances are merged from the most specific to the least, and each merge fills
			' only properties not yet set. The order is: the edit appearance while in edit mode,
			' the selected appearance unless HideSelection, the appointment's own appearance, then
			' the CalendarLook appointment appearance.
			If Me.EditorInfoProvider.IsActivityInEditMode(appointment) AndAlso Me.HasEditAppearance Then
				Me.EditAppearance.MergeData(appearance, requestedProps)
			End If

			If Not Me.HideSelection AndAlso appointment.IsSelected AndAlso _
				Me.CalendarLook.HasSelectedAppointmentAppearance Then

				Me.CalendarLook.SelectedAppointmentAppearance.MergeData(appearance, requestedProps)
			End If

			If appointment.HasAppearance Then
				appointment.Appearance.MergeData(appearance, requestedProps)
			End If

			If Me.CalendarLook.HasAppointmentAppearance Then
				Me.CalendarLook.AppointmentAppearance.MergeData(appearance, requestedProps)
			End If

			' These defaults run before the control Appearance merge below. That merge therefore
			' never sets back colour, border colour, alignment or background image for
			' appointments, only properties still requested.
			If (requestedProps And AppearancePropFlags.BackColor) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
				appearance.BackColor = SystemColors.Window
				requestedProps = requestedProps And Not AppearancePropFlags.BackColor
			End If

			If (requestedProps And AppearancePropFlags.BorderColor) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor) Then
				appearance.BorderColor = SystemColors.WindowText
				requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
			End If

			If (requestedProps And AppearancePropFlags.TextHAlign) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) Then
				appearance.TextHAlign = HAlign.Left
				requestedProps = requestedProps And Not AppearancePropFlags.TextHAlign
			End If

			If (requestedProps And AppearancePropFlags.TextVAlign) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) Then
				appearance.TextVAlign = VAlign.Top
				requestedProps = requestedProps And Not AppearancePropFlags.TextVAlign
			End If

			' BR03644
			' Make sure that ImageBackground does not differ based upon selected state
			'            
			If (requestedProps And AppearancePropFlags.ImageBackground) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.ImageBackground) Then
				' Resolving it here, and clearing the flag, stops the control Appearance merge
				' below from supplying a background image.
				appearance.ImageBackground = Nothing
				requestedProps = requestedProps And Not AppearancePropFlags.ImageBackground
			End If

			If Me.HasAppearance Then
				Me.Appearance.MergeData(appearance, requestedProps)
			End If


			' test to see if FontName not set. Set appearance font.
			If ((requestedProps And AppearancePropFlags.FontName) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.FontName)) Then
				appearance.FontData.Name = DayView.AppointmentUIElement.FONT_NAME
				requestedProps = requestedProps And Not AppearancePropFlags.FontName
			End If

			' test to see if FontSize not set. Set to the default appointment font size.
			If ((requestedProps And AppearancePropFlags.FontSize) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.FontSize)) Then
				appearance.FontData.SizeInPoints = DayView.AppointmentUIElement.FONT_SIZE
				requestedProps = requestedProps And Not AppearancePropFlags.FontSize
			End If

			' test to see if ForeColor is not set. Set to WindowText.
			If (requestedProps And AppearancePropFlags.ForeColor) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
				appearance.ForeColor = SystemColors.WindowText
				requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
			End If

		End Sub

		Friend Sub ResolveAllDayEventAppearance(ByVal allDayEvent As Object, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			ResolveAllDayEventAppearance(allDayEvent, appearance, requestedProps, True)
		End Sub

#End Region

	End Class

#End Region

End Namespace
