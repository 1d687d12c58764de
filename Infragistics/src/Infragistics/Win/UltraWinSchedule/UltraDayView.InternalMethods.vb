#Region "Imports"

Imports System.Globalization
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports System.Drawing.Printing
Imports Infragistics.Shared
Imports Infragistics.Win

#End Region

Namespace Infragistics.Win.UltraWinSchedule
Partial Public Class UltraDayView
	Inherits UltraScheduleControlBase
	Implements Infragistics.Shared.IUltraLicensedComponent, ISelectionManager, ISilentTextBoxOwner, IEmbeddableEditorOwner


#Region "Member Variables"

	' Backing field for the cached TimeSlots property.
	Private timeSlotsField As TimeSlotsCollection

	Private firstVisibleTimeSlotIndexField As Integer
	Private timeSlotIntervalField As TimeSlotInterval

	' A reference for tracking appointments being dragged.
	'

	' Used to track the selected time slot for the control
	'

	' Used to display the tooltips for AllDayEvents
	'
	Private toolTipField As Infragistics.Win.ToolTip

	' Timer which keeps the current time marker position, style and color updated.
	'

	' A second time slot collection for an additional time zone.

#End Region ' Member Variables

#Region "Methods"

#Region "(internal) GetStartingTimeSlotIndexForAppointmentOnDate"

	''' <summary>
	''' Gets the index of the first time slot that the appointment spans on a specific date.
	''' </summary>
	''' <param name="appointment">The appointment to be tested.</param>
	''' <param name="date">The logical date being tested.</param>
	''' <returns>The index of the <see cref="TimeSlot"/> on the date passed in that the <see cref="Appointment.StartDateTime"/> coincides with.</returns>
	Friend Function GetStartingTimeSlotIndexForAppointmentOnDate(ByVal appointment As Appointment, ByVal [date] As DateTime) As Integer
		Dim indexOfStart As Integer = 0
		Dim indexOfEnd As Integer = 0

		Me.GetTimeSlotIndexForAppointmentOnDate(appointment, [date], indexOfStart, indexOfEnd)
		Return indexOfStart
	End Function

#End Region ' GetStartingTimeSlotIndexForAppointmentOnDate

#Region "(internal) GetEndingTimeSlotIndexForAppointmentOnDate"

	Friend Function GetEndingTimeSlotIndexForAppointmentOnDate(ByVal appointment As Appointment, ByVal [date] As DateTime) As Integer
		Dim indexOfStart As Integer = 0
		Dim indexOfEnd As Integer = 0

		Me.GetTimeSlotIndexForAppointmentOnDate(appointment, [date], indexOfStart, indexOfEnd)
		Return indexOfEnd
	End Function

	Private Sub GetTimeSlotIndexForAppointmentOnDate(ByVal appointment As Appointment, ByVal [date] As DateTime, ByRef indexOfStart As Integer, ByRef indexOfEnd As Integer)

		' Get calendar information to work with.
		'
		Dim calInfo As UltraCalendarInfo = Me.CalendarInfo
		Dim slotCollection As TimeSlotsCollection = Me.TimeSlots

		' Setup appointment times to compare with.
		'
		Dim localDate As DateTime = [date].Date
		calInfo.ApplyLogicalDayOffset(localDate)

		' Seconds are dropped so both times compare on whole minutes. The one-minute subtraction
		' in the start test depends on this.
		Dim apptStartTime As DateTime = UltraCalendarInfo.RemoveSeconds(appointment.StartDateTime)
		Dim apptEndTime As DateTime = UltraCalendarInfo.RemoveSeconds(appointment.EndDateTime)

		' Setup default return values in case the logic does not return a result at the end
		' the method.
		'
		indexOfStart = 0
		' These defaults apply when the appointment starts before the day or ends after it. Such
		' an appointment is clipped to the first and last slot of the day.
		indexOfEnd = slotCollection.Count - 1

		' Setup helper variables.
		'
		Dim foundStart As Boolean = False
		Dim foundEnd As Boolean = False
		Dim isZeroDurationAppt As Boolean = (apptEndTime.Subtract(apptStartTime) = TimeSpan.Zero)

		' Enumerate the timeslots getting the index of the one with the matching start time.
		'
		For i As Integer = 0 To slotCollection.Count - 1
			Dim currentTimeSlot As TimeSlot = slotCollection(i)

			Dim currentTimeSlotStartTime As DateTime = localDate.Add(currentTimeSlot.OffsetFromDayStart)
			Dim currentTimeSlotEndTime As DateTime = currentTimeSlotStartTime.Add(currentTimeSlot.TimeSpanned)

			' If the start of the current timeslot matches the start of a zero duration appointment
			' set both indexes to return and set the found flags to indicate we found them.
			'
			If currentTimeSlotStartTime = apptStartTime AndAlso isZeroDurationAppt Then
				indexOfStart = i
				indexOfEnd = i

				foundStart = True
				foundEnd = True
			End If

			' A slot holds the start only if the start falls before the slot's final minute.
			' Seconds are already stripped, so with a 9:00–9:30 slot a 9:30 start fails here (9:29
			' < 9:30) and lands in the next slot.
			If Not foundStart AndAlso currentTimeSlotStartTime <= apptStartTime AndAlso currentTimeSlotEndTime.Subtract(New TimeSpan(0, 1, 0)) >= apptStartTime Then
				indexOfStart = i
				foundStart = True

				' A zero duration appointment also ends in the timeslot it starts in.
				'
				If isZeroDurationAppt Then
					indexOfEnd = i
					foundEnd = True
				End If
			End If

			' If the end of the current timeslot matches the end of the appointment matches
			' set the index to return and set the found end flag to indicate we found it.
			'
			If Not foundEnd AndAlso currentTimeSlotStartTime <= apptEndTime AndAlso currentTimeSlotEndTime >= apptEndTime Then
				indexOfEnd = i
				foundEnd = True
			End If

			' No need to keep enumerating if we already found both indexes.
			'
			If foundStart AndAlso foundEnd Then Exit For
		Next i
	End Sub

#End Region ' GetEndingTimeSlotIndexForAppointmentOnDate

#Region "(internal) GetStartingDateTimeForAppointmentOnDay"

	''' <summary>
	''' Returns the <see cref="DateTime"/> indicating the time (logical day adjusted) the appointment starts on a particular day.
	''' </summary>
	''' <param name="appointment">The <see cref="Appointment"/> being tested.</param>
	''' <param name="date">The logical date being tested.</param>
	''' <returns>The observed day earliest time of the <see cref="Appointment.StartDateTime"/>  if the appointment does not start on the day in question. If the appointment does start on the day in question then the <see cref="Appointment.StartDateTime"/> of the appointment in returned.</returns>
	Friend Function GetStartingDateTimeForAppointmentOnDay(ByVal appointment As Appointment, ByVal [date] As DateTime) As DateTime
		' The logical date is compared with the Date part, so it must carry no time of day or it
		' never matches.
		If appointment.StartDateTime.Date <> [date] Then
			Return UltraCalendarInfo.ForceEarliestTimeOfDay([date])
		Else
			Return appointment.StartDateTime
		End If
	End Function

#End Region ' GetStartingDateTimeForAppointmentOnDay

#Region "(internal) GetEndingDateTimeForAppointmentOnDay"

	''' <summary>
	''' Returns the <see cref="DateTime"/> indicating the time (logical day adjusted) the appointment ends on a particular day.
	''' </summary>
	''' <param name="appointment">The <see cref="Appointment"/> being tested.</param>
	''' <param name="date">The logical date being tested.</param>
	''' <returns>The observed day latest time of the <see cref="Appointment.EndDateTime"/>  if the appointment does not end on the day in question. If the appointment does end on the day in question then the <see cref="Appointment.EndDateTime"/> of the appointment in returned.</returns>
	Friend Function GetEndingDateTimeForAppointmentOnDay(ByVal appointment As Appointment, ByVal [date] As DateTime) As DateTime
		If appointment.EndDateTime.Date <> [date] Then
			Return UltraCalendarInfo.ForceLatestTimeOfDay([date])
		Else
			Return appointment.EndDateTime
		End If
	End Function

#End Region '(internal) GetEndingDateTimeForAppointmentOnDay

#Region "Non-Private Methods"

#Region "(internal) ScrollAppointmentIntoView"

	Friend Function ScrollAppointmentIntoView(ByVal appointment As Appointment, ByVal [date] As System.DateTime) As Boolean
		' Appointments shown in the all-day event area never scroll the time slots.
		If Me.DisplayAppointmentInAllDayEventArea(appointment) Then Return False

		Dim startingIndex As Integer = Me.GetStartingTimeSlotIndexForAppointmentOnDate(appointment, [date])

		If startingIndex < Me.firstVisibleTimeSlotIndexField OrElse startingIndex > Me.LastVisibleTimeSlotIndex Then
			' The new first index is capped so the view does not scroll past the final page. True
			' means a scroll was requested.
			Me.FirstVisibleTimeSlotIndex = System.Math.Min(Me.LargestAllowableFirstVisibleTimeSlotIndex, startingIndex)

			Return True
		Else
			Return False
		End If

	End Function

#End Region  'ScrollAppointmentIntoView

#Region "ScrollBy"

	''' <summary>
	''' Scrolls the number of time slots specified. The number of time slots can either be less than zero or greater than zero.
	''' </summary>
	''' <param name="numberOfTimeSlots">The number of time slots to scroll.</param>
	Friend Sub ScrollBy(ByVal numberOfTimeSlots As Integer)
		' The value read back after the assignment is compared, so scrollbar metrics are reset
		' only when the index really moved.
		Dim oldFirstVisibleTimeSlotIndex As Integer = Me.FirstVisibleTimeSlotIndex

		' The index is adjusted relative to the current index.
		Me.FirstVisibleTimeSlotIndex += numberOfTimeSlots

		If Me.FirstVisibleTimeSlotIndex <> oldFirstVisibleTimeSlotIndex Then
			Me.ResetTimeSlotScrollbarMetrics()
		End If
	End Sub

#End Region 'ScrollBy

#Region "IsAppointmentInView"

	Friend Overloads Function IsAppointmentInView(ByVal appointment As Appointment, ByVal [date] As DateTime) As Boolean
		' Appointments shown in the all-day event area always count as in view.
		If Me.DisplayAppointmentInAllDayEventArea(appointment) Then
			Return True
		Else
			Dim apptStartTimeSlotIndex As Integer = Me.GetStartingTimeSlotIndexForAppointmentOnDate(appointment, [date])

			Return apptStartTimeSlotIndex >= Me.firstVisibleTimeSlotIndexField AndAlso apptStartTimeSlotIndex <= Me.LastVisibleTimeSlotIndex
		End If
	End Function

#End Region ' IsAppointmentInView

#Region "(internal) HideAppointmentToolTip"

	Friend Sub HideAppointmentToolTip()
		' If a tooltip has already been created, hide and dispose the tooltip.
		'
		If Not Me.toolTipField Is Nothing Then
			Me.toolTipField.Hide()
			Me.toolTipField.Dispose()
			' After this the field is Nothing. DisplayAppointmentToolTip reaches the tooltip
			' through the ToolTip property.
			Me.toolTipField = Nothing
		End If
	End Sub

#End Region ' (internal) HideAppointmentToolTip

#Region "(internal) DisplayAppointmentToolTip"

	' Responsible for displaying the AlldayEvent tooltip if there currently is not
	' a drag operation in progress.
	'
	Friend Sub DisplayAppointmentToolTip(ByVal appointment As Appointment, ByVal displayRect As Rectangle)
		' Don't show the tooltip while appointments are being dragged.
		'
		If Not Me._appointmentDragData Is Nothing Then
			Return
		End If

		' No tooltip is shown while an in-place edit is pending or in progress.
		If Me.InPlaceApptEditManager.EditIsPending OrElse Me.InPlaceApptEditManager.EditInProgress Then
			Return
		End If

		Dim toolTipText As String = Nothing

		toolTipText = GetAppointmentToolTipText(appointment)

		' Handlers can cancel the tooltip or replace its text.
		Dim args As New BeforeAppointmentToolTipDisplayedEventArgs(appointment, toolTipText)
		Me.FireEvent(DayViewEventIds.BeforeAppointmentToolTipDisplayed, args)
		If args.Cancel Then
			Return
		End If

		toolTipText = args.ToolTipText

		Me.ToolTip.ToolTipText = toolTipText

		Me.ToolTip.BackColor = System.Drawing.SystemColors.Info
		Me.ToolTip.ForeColor = System.Drawing.SystemColors.InfoText

		Me.ToolTip.InitialDelay = 750
		Me.ToolTip.AutoPopDelay = 0
		Me.ToolTip.BorderStyle = ToolTipBorderStyle.Raised

		' Any exception from FindForm or the owner assignment is swallowed, and the tooltip is
		' still shown.
		Try
			Me.ToolTip.Owner = Me.FindForm()
		Catch

		End Try

		Dim appointmentTooltipFont As New Font(DayView.AppointmentUIElement.FONT_NAME, CSng(DayView.AppointmentUIElement.FONT_SIZE))
		Me.ToolTip.Font = appointmentTooltipFont
		appointmentTooltipFont.Dispose()

		' displayRect arrives in client coordinates. Only its location is moved to screen
		' coordinates and the size is kept. The structure is a copy, so the caller's rectangle is
		' unchanged.
		Dim upperLeft As Point = Me.PointToScreen(New Point(displayRect.X, displayRect.Y))
		displayRect.X = upperLeft.X
		displayRect.Y = upperLeft.Y

		Me.ToolTip.Show(displayRect)
	End Sub

#End Region ' DisplayAppointmentToolTip 

#Region "(internal) IsStateActive"

	' Returns true if the requested state is active, otherwise false.  States are stored
	' as bitwise flag, so more than one state could be active simultaneously.
	'
	Friend Function IsStateActive(ByVal state As UltraDayViewState) As Boolean
		' Every bit of state must be set. For combined flags this is true only when all of them
		' are active. A state of zero always returns true.
		Return (Me.CurrentState And state) = state
	End Function

#End Region ' IsStateActive

#Region "(internal) TimeSlotNearestPoint"

	Friend Function TimeSlotNearestPoint(ByVal point As Point, ByVal restrictPointToTimeSlotArea As Boolean) As DayView.TimeSlotUIElement
		Dim element As DayView.DayAreaUIElement = Nothing

		If restrictPointToTimeSlotArea Then
			element = Me.DayAreaNearestPoint(point)

			If element Is Nothing Then
				Return Nothing
			End If

			' With the restriction on, the point must lie inside the client area (minus the
			' scrollbar width) and inside the day area's vertical span.
			Dim timeSlotAreaRect As Rectangle = Me.ControlUIElement.RectInsideBorders
			timeSlotAreaRect.Width -= Me.ScrollBarWidth
			timeSlotAreaRect.Y = element.RectInsideBorders.Y
			timeSlotAreaRect.Height = element.RectInsideBorders.Height

			If Not timeSlotAreaRect.Contains(point) Then
				Return Nothing
			End If
		End If

		Dim dayElement As DayView.DayUIElement = Me.DayNearestPoint(point)

		If dayElement Is Nothing Then
			Return Nothing
		End If

		' Starts at -1 so the first time slot element found gets visible index 0.
		Dim visibleTimeSlotIndex As Integer = -1
		Dim i As Integer
		For i = 0 To dayElement.ChildElements.Count - 1
			' This is an exact type comparison. Elements of a type derived from TimeSlotUIElement
			' are not counted as visible slots.
			If dayElement.ChildElements(i).GetType() Is GetType(DayView.TimeSlotUIElement) Then

				visibleTimeSlotIndex += 1

				' A point above the first visible timeslot or below the last visible timeslot
				' resolves to that timeslot; otherwise the point must be within the timeslot.
				If visibleTimeSlotIndex <> 0 OrElse point.Y >= dayElement.ChildElements(i).Rect.Top Then
					If visibleTimeSlotIndex <> Me.TotalVisibleTimeSlots - 1 OrElse point.Y <= dayElement.ChildElements(i).Rect.Bottom Then
						' Top and Bottom are both inclusive here. A point on a shared edge matches
						' the earlier slot, because that slot is tested first.
						If point.Y < dayElement.ChildElements(i).Rect.Top Then
							Continue For
						End If
						If point.Y > dayElement.ChildElements(i).Rect.Bottom Then
							Continue For
						End If
					End If
				End If

				Return DirectCast(dayElement.ChildElements(i), DayView.TimeSlotUIElement)
			End If
		Next i

		Return Nothing
	End Function

#End Region ' (internal) TimeSlotNearestPoint

#Region "(internal) DoAppointmentDoubleClick"

	Private Sub DoAppointmentDoubleClick(ByVal appointment As Appointment)
		' Stop the editor delay timer when the user doubleclicks on an appointment
		'
		If Not Me.InPlaceApptEditManager Is Nothing AndAlso Not Me.InPlaceApptEditManager.EditorDelayTimer Is Nothing Then
			' The delay timer is disabled first so it cannot fire after the double click has been
			' handled.
			Me.InPlaceApptEditManager.EditorDelayTimer.Enabled = False
		End If

		If Me.AutoAppointmentDialog Then
			' The current edit ends before the appointment dialog is shown.
			Me.InPlaceApptEditManager.EndCurrentEdit(True)

			Me.CalendarInfo.DisplayAppointmentDialog(appointment)
		End If
	End Sub

#End Region ' DoAppointmentDoubleClick

#Region "StartCurrentTimeIndicatorTimer"

	Friend Sub StartCurrentTimeIndicatorTimer()

		If Me.currentTimeIndicatorTimer Is Nothing Then
			Me.currentTimeIndicatorTimer = Utilities.CreateTimer()
			' The short first interval makes the marker refresh almost at once. The tick handler
			' recognises this exact value as the first tick.
			Me.currentTimeIndicatorTimer.Interval = 50
			Me.currentTimeIndicatorTimer.Enabled = True
			AddHandler Me.currentTimeIndicatorTimer.Tick, AddressOf Me.OnCurrentTimeIndicatorTimerTick
		End If

	End Sub

#End Region  ' StartCurrentTimeIndicatorTimer

#Region "StopCurrentTimeIndicatorTimer"

	Friend Sub StopCurrentTimeIndicatorTimer()

		If Not Me.currentTimeIndicatorTimer Is Nothing Then
			Me.currentTimeIndicatorTimer.Enabled = False
			RemoveHandler Me.currentTimeIndicatorTimer.Tick, AddressOf Me.OnCurrentTimeIndicatorTimerTick
			Me.currentTimeIndicatorTimer.Dispose()
			Me.currentTimeIndicatorTimer = Nothing
		End If

	End Sub

#End Region  ' StopCurrentTimeIndicatorTimer

#Region "OnCurrentTimeIndicatorTimerTick"

	Private Sub OnCurrentTimeIndicatorTimerTick(ByVal sender As Object, ByVal e As System.EventArgs)

		' Ticks can still arrive after StopCurrentTimeIndicatorTimer released the field, so a
		' Nothing field ends the tick here.
		If Me.IsDisposed OrElse Me.Disposing OrElse Me.currentTimeIndicatorTimer Is Nothing Then
			Return
		End If

		If Me.UIElement Is Nothing Then
			Return
		End If

		If Me.HideTimeSlotDescriptorArea Then
			Return
		End If

		Dim tdaContainerElement As DayView.TimeSlotDescriptorAreaContainerUIElement = TryCast(Me.UIElement.GetDescendant(GetType(DayView.TimeSlotDescriptorAreaContainerUIElement)), DayView.TimeSlotDescriptorAreaContainerUIElement)

		If tdaContainerElement Is Nothing Then
			Return
		End If

		Dim containerChildElements As Infragistics.Win.UIElementsCollection = tdaContainerElement.ChildElements
		Dim tdaElement As DayView.TimeSlotDescriptorAreaUIElement = Nothing

		For Each element As UIElement In containerChildElements
			tdaElement = TryCast(element, DayView.TimeSlotDescriptorAreaUIElement)

			' Only the first descriptor area flagged as main is redrawn.
			If Not tdaElement Is Nothing AndAlso tdaElement.IsMainTimeSlotDescriptorAreaElement Then
				tdaElement.DirtyChildElements(True)
				Exit For
			End If
		Next element

		' The interval of 50 marks the first tick. That tick resets the interval to the seconds
		' left in the minute, e.g. at 12:00:45 to (60 − 45) × 1000 = 15000 ms. Later ticks then
		' fall on minute boundaries. The 50 must match the value set in
		' StartCurrentTimeIndicatorTimer.
		If Me.currentTimeIndicatorTimer.Interval = 50 Then
			Me.currentTimeIndicatorTimer.Interval = (60 - DateTime.Now.Second) * 1000 ' convert to milliseconds
		Else
			' This runs after the alignment tick. From then on the marker refreshes once a minute.
			' At second 0 the alignment interval is already 60000 and is left alone.
			If Me.currentTimeIndicatorTimer.Interval <> 60000 Then
				Me.currentTimeIndicatorTimer.Interval = 60000
			End If
		End If

	End Sub

#End Region  ' OnCurrentTimeIndicatorTimerTick

#Region "(internal) VerifyCurrentTimeIndicatorVisibility"

	Friend Sub VerifyCurrentTimeIndicatorVisibility()

		' The timer runs only while the descriptor area is shown and the current time indicator
		' resolves to visible.
		If (Me.HideTimeSlotDescriptorArea OrElse Me.CurrentTimeIndicatorVisibleResolved = False) Then
			Me.StopCurrentTimeIndicatorTimer()
			Return
		End If

		Me.StartCurrentTimeIndicatorTimer()

	End Sub

#End Region ' (internal) VerifyCurrentTimeIndicatorVisibility


#Region "(internal) InitializeVisibleDays"

	Friend Sub InitializeVisibleDays(ByVal dates() As DateTime)
		Me.ReloadVisibleDays(False, True, dates)
	End Sub

#End Region  ' InitializeVisibleDays

#Region "(internal) GetTimeSlotIndexFromTime"

	Friend Function GetTimeSlotIndexFromTime(ByVal time As DateTime) As Integer
		' Use logic for a non-offset logicalDayDuration first.
		If Me.CalendarInfo.IsLogicalDayDifferent Then
			Dim hours As Integer = time.Hour
			Dim minutes As Integer = time.Minute

			Dim slot As TimeSlot

			Dim i As Integer

			' A linear search when the logical day differs. It returns -1 when no slot contains
			' the hour and minute.
			For i = 0 To Me.TimeSlots.Count - 1
				slot = Me.TimeSlots(i)
				If slot.ContainsTime(hours, minutes) Then
					Return i
				End If
			Next i
		Else
			Dim interval As Integer = CInt(Me.timeSlotIntervalField)

			Dim timeMinutes As Integer = CInt(Fix(time.TimeOfDay.TotalMinutes))

			' The interval is taken as minutes with integer division. Example: 14:45 with a
			' 30-minute interval gives 885 \ 30 = 29.
			Return timeMinutes \ interval
		End If

		' Default to an invalid index
		'
		Return -1
	End Function

#End Region 'GetTimeSlotIndexFromTime

#Region "(internal) InvalidateDayArea"

	''' <summary>
	''' Repaints the dayAreas (including the individual components) of the control.
	''' </summary>
	''' <param name="update">True if the control should force an immediate repaint, otherwise false.</param>
	Friend Overloads Sub InvalidateDayArea(ByVal update As Boolean)
		Me.InvalidateDayArea(update, False)
	End Sub

	''' <summary>
	''' Repaints the dayAreas (including the individual components) of the control.
	''' </summary>
	''' <param name="update">True if the control should force an immediate repaint, otherwise false.</param>
	''' <param name="dirtyElements">Specifies whether or not child elements should be dirtied or not.</param>
	Friend Overloads Sub InvalidateDayArea(ByVal update As Boolean, ByVal dirtyElements As Boolean)
		' Nothing is invalidated during initialization or a batch update. Update is skipped too,
		' even when requested.
		If Me.IsInitializing OrElse Me.IsUpdating Then
			Return
		End If

		Dim mainElement As DayView.MainUIElement = TryCast(Me.ControlUIElement.GetDescendant(GetType(DayView.MainUIElement)), DayView.MainUIElement)
		If mainElement Is Nothing Then
			Return
		End If

		Dim eleColl As UIElementsCollection = mainElement.ChildElements, eleCollCount As Integer = eleColl.Count
		For j As Integer = 0 To eleCollCount - 1
			Dim ele As UIElement = eleColl(j)
			If TypeOf ele Is DayView.GroupUIElement Then
				Dim dayAreaElement As DayView.DayAreaUIElement = TryCast(ele.GetDescendant(GetType(DayView.DayAreaUIElement)), DayView.DayAreaUIElement)
				If dayAreaElement IsNot Nothing Then
					If dirtyElements Then
						dayAreaElement.DirtyChildElements(False)
					End If
					dayAreaElement.Invalidate(False)
				End If
			ElseIf TypeOf ele Is DayView.DayAreaUIElement Then
				If dirtyElements Then
					ele.DirtyChildElements(False)
				End If
				ele.Invalidate(False)

				Exit For
			End If
		Next

		If update Then
			Me.Update()
		End If
	End Sub

	''' <summary>
	''' Repaints the headingAreas (including the individual components) of the control.
	''' </summary>
	''' <param name="update">True if the control should force an immediate repaint, otherwise false.</param>
	Friend Overloads Sub InvalidateHeadingArea(ByVal update As Boolean)
		Me.InvalidateHeadingArea(update, False)
	End Sub

	''' <summary>
	''' Repaints the headingAreas (including the individual components) of the control.
	''' </summary>
	''' <param name="update">True if the control should force an immediate repaint, otherwise false.</param>
	''' <param name="dirtyElements">Specifies whether or not child elements should be dirtied or not.</param>
	Friend Overloads Sub InvalidateHeadingArea(ByVal update As Boolean, ByVal dirtyElements As Boolean)
		If Me.IsInitializing OrElse Me.IsUpdating Then
			Return
		End If

		Dim mainElement As DayView.MainUIElement = TryCast(Me.ControlUIElement.GetDescendant(GetType(DayView.MainUIElement)), DayView.MainUIElement)
		If mainElement Is Nothing Then
			Return
		End If

		Dim eleColl As UIElementsCollection = mainElement.ChildElements, eleCollCount As Integer = eleColl.Count
		For j As Integer = 0 To eleCollCount - 1
			Dim ele As UIElement = eleColl(j)
			If TypeOf ele Is DayView.GroupUIElement Then
				Dim headingAreaElement As DayView.HeadingAreaUIElement = TryCast(ele.GetDescendant(GetType(DayView.HeadingAreaUIElement)), DayView.HeadingAreaUIElement)
				If headingAreaElement IsNot Nothing Then
					If dirtyElements Then
						headingAreaElement.DirtyChildElements(False)
					End If
					headingAreaElement.Invalidate(False)
				End If
			ElseIf TypeOf ele Is DayView.HeadingAreaUIElement Then
				If dirtyElements Then
					ele.DirtyChildElements(False)
				End If
				ele.Invalidate(False)

				Exit For
			End If
		Next

		If update Then
			Me.Update()
		End If
	End Sub

	''' <summary>
	''' Repaints the allDayEventAreas (including the individual components) of the control.
	''' </summary>
	''' <param name="update">True if the control should force an immediate repaint, otherwise false.</param>
	Friend Overloads Sub InvalidateAllDayEventArea(ByVal update As Boolean)
		Me.InvalidateAllDayEventArea(update, False)
	End Sub

	''' <summary>
	''' Repaints the allDayEventAreas (including the individual components) of the control.
	''' </summary>
	''' <param name="update">True if the control should force an immediate repaint, otherwise false.</param>
	''' <param name="dirtyElements">Specifies whether or not child elements should be dirtied or not.</param>
	Friend Overloads Sub InvalidateAllDayEventArea(ByVal update As Boolean, ByVal dirtyElements As Boolean)
		If Me.IsInitializing OrElse Me.IsUpdating Then
			Return
		End If

		Dim mainElement As DayView.MainUIElement = TryCast(Me.ControlUIElement.GetDescendant(GetType(DayView.MainUIElement)), DayView.MainUIElement)
		If mainElement Is Nothing Then
			Return
		End If

		Dim eleColl As UIElementsCollection = mainElement.ChildElements, eleCollCount As Integer = eleColl.Count
		For j As Integer = 0 To eleCollCount - 1
			Dim ele As UIElement = eleColl(j)
			If TypeOf ele Is DayView.GroupUIElement Then
				Dim allDayEventAreaElement As DayView.AllDayEventAreaUIElement = TryCast(ele.GetDescendant(GetType(DayView.AllDayEventAreaUIElement)), DayView.AllDayEventAreaUIElement)
				If allDayEventAreaElement IsNot Nothing Then
					If dirtyElements Then
						allDayEventAreaElement.DirtyChildElements(False)
					End If
					allDayEventAreaElement.Invalidate(False)
				End If
			ElseIf TypeOf ele Is DayView.HeadingAreaUIElement Then
				Dim allDayEventAreaElement As DayView.AllDayEventAreaUIElement = TryCast(ele.GetDescendant(GetType(DayView.AllDayEventAreaUIElement)), DayView.AllDayEventAreaUIElement)
				If allDayEventAreaElement Is Nothing Then
					Exit For
				End If

				If dirtyElements Then
					allDayEventAreaElement.DirtyChildElements(False)
				End If
				allDayEventAreaElement.Invalidate(False)

				Exit For
			End If
		Next

		If update Then
			Me.Update()
		End If
	End Sub

#End Region

#Region "(internal) GetTotalTimeSlots"

	Friend Function GetTotalTimeSlots() As Integer
		Dim minutesInFirstSlot As Integer = 0
		Dim minutesInLastSlot As Integer = 0

		Return Me.GetTotalTimeSlots(minutesInFirstSlot, minutesInLastSlot)
	End Function

#End Region ' GetTotalTimeSlots

#Region "(internal) GetTotalTimeSlots(out int, out int)"

	Friend Function GetTotalTimeSlots(ByRef minutesInFirstSlot As Integer, ByRef minutesInLastSlot As Integer) As Integer
		Dim ci As UltraCalendarInfo = Me.CalendarInfo
		' The interval's integer value is used as minutes and as a divisor, so it must not be
		' zero.
		Dim interval As Integer = CInt(Me.TimeSlotInterval)
		Dim logicalDayDuration As Integer = CInt(Fix(ci.LogicalDayDuration.TotalMinutes))
		Dim currentTime As Date = Date.Today
		ci.ApplyLogicalDayOffset(currentTime)
		Dim minutes As Integer = currentTime.Minute

		' Example: a 30-minute interval, a 1440-minute logical day and a minute part of 15. The
		' first slot then gets 30 − 15 = 15 minutes. The 48 full slots leave 0 minutes, and adding
		' back 30 − 15 gives 15, so there are 49 slots and the last has 15 minutes. With a minute
		' part of 0 this gives 48 slots of 30 minutes.
		minutesInFirstSlot = interval - System.Math.Abs(minutes Mod interval)

		Dim slots As Integer = logicalDayDuration \ interval
		Dim minutesRemaining As Integer = logicalDayDuration - (slots * interval)

		' Adjust mod the last slot by how much we adjusted the intitial mod
		'
		minutesRemaining += interval - minutesInFirstSlot

		If minutesRemaining >= interval Then
			minutesRemaining -= interval
			slots += 1
		End If

		Dim totalTimeSlots As Integer = slots
		totalTimeSlots += If(minutesRemaining > 0, 1, 0)
		minutesInLastSlot = If(minutesRemaining > 0, minutesRemaining, interval)

		Return totalTimeSlots
	End Function

#End Region ' GetTotalTimeSlots(out int, out int)

#Region "DirtyTimeSlots"

	' The recreateTimeSlotsCollection parameter specifies whether the cached time slots
	' collection is released so that it gets recreated, for example when the FormatInfo changes.
	' 
	Private Sub DirtyTimeSlots(ByVal recreateTimeSlotsCollection As Boolean)
		If Me._timeSlots IsNot Nothing Then
			If recreateTimeSlotsCollection Then
				' The handler is removed before the collection is released, so the old collection
				' no longer calls into this control.
				RemoveHandler Me._timeSlots.SubObjectPropChanged, SubObjectPropChangeHandler
				Me._timeSlots = Nothing

				' The additional time zone collection is dropped together with the main one so
				' both are rebuilt from the same settings.
				Me._timeSlotsAdditionalTimeZone = Nothing
			End If
		End If

		' When the time slots change, the scrollbar should dirtied.
		Me.ResetTimeSlotScrollbarMetrics()

		Me.TimeSlotDescriptorAreaMetrics.WidthDirty = True
		Me.TimeSlotDescriptorAreaMetrics.HeightDirty = True
		Me.dayHeaderHeightDirty = True
		Me.timeSlotHeightDirty = True
	End Sub

#End Region ' DirtyTimeSlots

#End Region ' Non-Private Methods

#Region "Private Methods"

#Region "(internal) ClearSelections"

	Friend Sub ClearSelections(ByVal repaint As Boolean, ByVal clearTimeSlotSelections As Boolean, ByVal clearVisibleDaySelections As Boolean, ByVal clearAppointmentSelections As Boolean, ByVal clearHolidaySelections As Boolean)
		' The repaint flag is also passed as the update flag.
		Me.ClearSelections(repaint, clearTimeSlotSelections, clearVisibleDaySelections, clearAppointmentSelections, clearHolidaySelections, repaint)
	End Sub


	Friend Sub ClearSelections(ByVal repaint As Boolean, ByVal clearTimeSlotSelections As Boolean, ByVal clearVisibleDaySelections As Boolean, ByVal clearAppointmentSelections As Boolean, ByVal clearHolidaySelections As Boolean, ByVal update As Boolean)
		Dim wasInvalidateRequested As Boolean = False

		' Remove any selected VisibleDays.
		'
		If clearVisibleDaySelections AndAlso Me.SelectedVisibleDays.Count > 0 Then
			Me.SelectedVisibleDays.Clear()

			' Validate only the headingAreas.
			'
			If repaint Then
				Me.InvalidateHeadingArea(False)
				wasInvalidateRequested = True
			End If
		End If

		' Remove any selected appointments.
		'
		If clearAppointmentSelections Then
			' The in-place edit ends whenever appointment clearing is requested, even if no
			' appointment is selected.
			Me.InPlaceApptEditManager.EndCurrentEdit(True)

			If Me.CalendarInfo.SelectedAppointments.Count > 0 Then
				Me.CalendarInfo.SelectedAppointments.Clear()

				If repaint Then
					Me.InvalidateDayArea(False)
					wasInvalidateRequested = True
				End If
			End If
		End If

		' Remove any selected time slot ranges.
		'
		If clearTimeSlotSelections Then
			If Not Me._selectedTimeSlotRange Is Nothing Then
				Me._selectedTimeSlotRange = Nothing

				If repaint Then
					Me.InvalidateDayArea(False)
					wasInvalidateRequested = True
				End If

			End If
		End If


		' Remove any selected holidays.
		'
		If clearHolidaySelections AndAlso Me.CalendarInfo.SelectedHolidays.Count > 0 Then
			Me.CalendarInfo.SelectedHolidays.Clear()

			' Assume because there are selected holidays that the days are
			' being repainted also.
			'
			If repaint Then
				Me.InvalidateDayArea(False)
				wasInvalidateRequested = True
			End If
		End If

		' Update runs only if some area was invalidated, and never during a batch update.
		If wasInvalidateRequested AndAlso Not Me.IsUpdating Then
			If update Then
				Me.Update()
			End If
		End If
	End Sub

#End Region  ' ClearSelections

#Region "(internal) DayNearestPoint"

	Private Function DayNearestPoint(ByVal point As Point) As DayView.DayUIElement
		Dim dayAreaElement As DayView.DayAreaUIElement = Me.DayAreaNearestPoint(point)

		If Not dayAreaElement Is Nothing Then
			Dim tempDayElement As DayView.DayUIElement = Nothing
			Dim lastDayElement As DayView.DayUIElement = Nothing
			Dim i As Integer

			For i = 0 To dayAreaElement.ChildElements.Count - 1
				tempDayElement = TryCast(dayAreaElement.ChildElements(i), DayView.DayUIElement)

				If Not tempDayElement Is Nothing Then
					lastDayElement = tempDayElement

					' The edge rules test the child index, so they apply only when the first or
					' last child is a day element. A point that matches no day falls through to
					' the last day element found.
					If i = 0 Then
						If point.X < tempDayElement.Rect.Left Then
							Return tempDayElement
						End If
					End If

					' A point to the right of the last day resolves to the last day.
					'
					If i = dayAreaElement.ChildElements.Count - 1 Then
						If point.X >= tempDayElement.Rect.Right Then
							Return tempDayElement
						End If
					End If

					If tempDayElement.IsXCoordinateInElement(point.X) Then
						Return tempDayElement
					End If
				End If
			Next i

			If Not lastDayElement Is Nothing Then
				Return lastDayElement
			End If
		End If

		Return Nothing
	End Function

#End Region ' DayNearestPoint

#Region "(internal) DayAreaNearestPoint"

	Private Function DayAreaNearestPoint(ByVal point As Point) As DayView.DayAreaUIElement
		Dim mainElement As DayView.MainUIElement = TryCast(Me.ControlUIElement.GetDescendant(GetType(DayView.MainUIElement)), DayView.MainUIElement)

		If mainElement Is Nothing Then
			Return Nothing
		End If

		Dim returnElement As DayView.DayAreaUIElement = Nothing
		Dim element As UIElement
		Dim uiElements As UIElementsCollection = mainElement.ChildElements
		Dim count As Integer = uiElements.Count
		Dim i As Integer

		For i = 0 To count - 1
			element = uiElements(i)

			If TypeOf element Is DayView.GroupUIElement Then
				returnElement = TryCast(element.GetDescendant(GetType(DayView.DayAreaUIElement)), DayView.DayAreaUIElement)

				' If the point is to the right of this group, continue with the next group.
				'
				If element.Rect.Right < point.X Then
					Continue For
				End If

				Exit For
			ElseIf TypeOf element Is DayView.DayAreaUIElement Then
				returnElement = TryCast(element, DayView.DayAreaUIElement)
				Exit For
			End If
		Next i

		Return returnElement
	End Function

#End Region ' DayAreaNearestPoint

#Region "DirtyCachedHeights"

	Private Sub DirtyCachedHeights()

		' The in-place edit ends before any cached height is marked dirty.
		Me.InPlaceApptEditManager.EndCurrentEdit(True)

		Me.dayHeaderHeightDirty = True

		' Setting this to 0 is part of the reset done here.
		Me.ownerHeaderHeightVersion = 0
		Me.timeSlotHeightDirty = True

		Me.AllDayEventManager.Dirty = True

		Me.TimeSlotDescriptorAreaMetrics.HeightDirty = True
		Me.TimeSlotDescriptorAreaMetrics.WidthDirty = True

		' Setup the scroll related values for the timeslots.
		'
		Me.ResetTimeSlotScrollbarMetrics()

		' Setup the scroll related values for the day
		'
		Me.ResetColumnGroupScrollbarMetrics()

		If Not Me.ControlUIElement Is Nothing Then
			Me.ControlUIElement.DirtyChildElements(True)
		End If
	End Sub

#End Region ' DirtyCachedHeights

#Region "DirtyColumnGroupScrollbar"

	Private Sub DirtyColumnGroupScrollbar()

		Me.ResetColumnGroupScrollbarMetrics()

		' The scrollbar metrics are reset even during initialization or a batch update. Only
		' dirtying the elements waits.
		If Not Me.IsInitializing AndAlso Not Me.IsUpdating Then
			Me.ControlUIElement.DirtyChildElements()
		End If

	End Sub

#End Region ' DirtyColumnGroupScrollbar

#Region "DragAppointments"

	Private Sub DragAppointments(ByVal msginfo As MouseMessageInfo)

		' We have to hide the appointment tooltip because of the cursor change
		' during the drag.  If not the appointmenttooltip will get in the way
		' of the drag.
		'
		Me.HideAppointmentToolTip()

		Dim mouseIsOverAllDayEventArea As Boolean = False

		' Check to see if the mouse is over the allday event area
		'
		Dim element As UIElement = Me.ControlUIElement.ElementFromPoint(New Point(msginfo.X, msginfo.Y))
		If element IsNot Nothing AndAlso element.GetAncestor(GetType(DayView.AllDayEventAreaUIElement)) IsNot Nothing Then
			mouseIsOverAllDayEventArea = True
		End If

		If mouseIsOverAllDayEventArea Then
			Me.DragAppointmentsIntoAllDayEventArea(msginfo)
		Else
			Me.DragAppointmentsToTimeSlot(msginfo)
		End If

	End Sub

	Private Sub DragAppointmentsIntoAllDayEventArea(ByVal msginfo As MouseMessageInfo)

		' Get the day from the point.
		'
		Dim dayElement As DayView.DayUIElement = Me.DayNearestPoint(New Point(msginfo.X, msginfo.Y))

		If dayElement Is Nothing Then
			Return
		End If

		' Don't allow dragging into a locked owner.
		' 
		If Me._groupingStyle <> DayViewGroupingStyle.None AndAlso _
			Not dayElement.Owner Is Nothing AndAlso dayElement.Owner.Locked Then
			Return
		End If

		' Set the flag to false so subsequent drags don't get blocked.
		'
		Me._appointmentDragData.ReceivedInitialTimeSlotDrag = False

		' Holds the actual appointment from the selected appointments.
		'
		Dim appt As Appointment = Nothing

		' Holds the appointments.
		'
		Dim appointments() As Object
		Dim args As CancelableAppointmentsEventArgs = Nothing
		Dim args2 As EventArgs = Nothing

		' If the appointments are still over the same date, only their owner may change.
		'
		If Me._appointmentDragData.LastAllDayEventAreaDragDate.Date = dayElement.Date Then
			If Me._groupingStyle <> DayViewGroupingStyle.None Then
				args = New CancelableAppointmentsEventArgs(Me.CalendarInfo.SelectedAppointments.SelectedAppointmentsArray)
				Me.FireEvent(DayViewEventIds.BeforeAppointmentsMoved, args)
				' The handler can cancel the move or end the drag state, and either stops it here.
				If args.Cancel OrElse Not Me.IsStateActive(UltraDayViewState.DraggingAppointments) Then
					Return
				End If

				appointments = Me.CalendarInfo.SelectedAppointments.All

				' Only move the appointments if the owner in which they are dragged into is
				' different from the owner they belong to.
				'
				For Each obj As Object In appointments
					' Every entry in All is used as an Appointment without a check for Nothing.
					appt = TryCast(obj, Appointment)

					' Don't allow moving the appointments in or out of the locked owners.
					'
					If Not appt.LockedResolved Then
						If Not (appt.Owner Is dayElement.Owner) Then
							appt.Owner = dayElement.Owner
						End If
					End If
				Next obj

				args2 = New AfterAppointmentsMovedEventArgs(Me.CalendarInfo.SelectedAppointments.SelectedAppointmentsArray)
				Me.FireEvent(DayViewEventIds.AfterAppointmentsMoved, args2)
			End If

			Return
		Else
			args = New CancelableAppointmentsEventArgs(Me.CalendarInfo.SelectedAppointments.SelectedAppointmentsArray)
			Me.FireEvent(DayViewEventIds.BeforeAppointmentsMoved, args)
			If args.Cancel OrElse Not Me.IsStateActive(UltraDayViewState.DraggingAppointments) Then
				Return
			End If

			appointments = Me.CalendarInfo.SelectedAppointments.All
			Dim movementInfo As AppointmentInfo

			Dim dropDate As DateTime = dayElement.Date

			' When the appointments are dragged back onto the date, owner and range they
			' came from, they get their original values back.
			'
			Dim restoreOriginal As Boolean = (dropDate = Me._appointmentDragData.OriginStartDateTime AndAlso dayElement.Owner Is Me._appointmentDragData.OriginOwner AndAlso UltraCalendarInfo.ForceLatestTimeOfDay(dropDate) = Me._appointmentDragData.OriginEndDateTime)

			Dim displayInAllDayEventArea As Boolean
			Dim dayOffset As TimeSpan
			Dim newStartDate As DateTime
			Dim startOffset As TimeSpan
			Dim newStart As DateTime
			Dim originDayOffset As TimeSpan
			Dim duration As TimeSpan

			For Each obj As Object In appointments
				appt = TryCast(obj, Appointment)

				' Locked appointments are not moved.
				'
				If appt.LockedResolved Then
					Continue For
				End If

				movementInfo = Me._appointmentDragData.GetAppointmentInfo(appt)

				If restoreOriginal Then
					appt.StartDateTime = movementInfo.OriginalStartDateTime
					appt.EndDateTime = movementInfo.OriginalEndDateTime
					appt.AllDayEvent = movementInfo.OriginalAllDayEvent
					appt.Owner = movementInfo.OriginalOwner

					movementInfo.DatesAdjusted = True
				Else
					' If we are switching between owners, then set the owner accordingly.
					'
					If Me._groupingStyle <> DayViewGroupingStyle.None Then
						appt.Owner = dayElement.Owner
					End If

					displayInAllDayEventArea = Me.DisplayAppointmentInAllDayEventArea(appt)

					If displayInAllDayEventArea Then
						' Move the appointment by whole days, keeping its distance in days
						' from the appointment the drag started with.
						'
						dayOffset = Me._appointmentDragData.OriginStartDateTime.Date.Subtract(movementInfo.OriginalStartDateTime.Date)
						newStartDate = dropDate.Subtract(dayOffset)
						' The shift is measured from the current start date, not the original one.
						' Repeated drag messages over the same day therefore give a zero offset
						' instead of adding up.
						startOffset = newStartDate.Subtract(appt.StartDateTime.Date)
						appt.OffsetStartTime(startOffset)
					Else
						If movementInfo.OriginalDisplayInAllDayEventArea Then
							appt.AllDayEvent = movementInfo.OriginalAllDayEvent
							newStart = dropDate.Subtract(movementInfo.OriginalOffsetFromPrimaryAppointment)
							newStart = newStart.Add(movementInfo.OriginalStartDateTime.TimeOfDay)
						Else
							' Make the appointment an allDayEvent so it is moved to the allday
							' event area.
							'
							appt.AllDayEvent = True
							' Here newStart has no time of day. It is the drop date minus whole
							' days, so the new all-day event starts at midnight.
							originDayOffset = Me._appointmentDragData.OriginStartDateTime.Date.Subtract(movementInfo.OriginalStartDateTime.Date)
							newStart = dropDate.Subtract(originDayOffset)
						End If

						appt.StartDateTime = newStart
						' The duration comes from the values recorded when the drag began. An
						' appointment dragged across several days keeps its original length.
						duration = movementInfo.OriginalEndDateTime - movementInfo.OriginalStartDateTime
						appt.EndDateTime = appt.StartDateTime.Add(duration)

						' Only needed when the logical day differs from the calendar day.
						If Me.CalendarInfo.IsLogicalDayDifferent Then
							appt.MoveIntoToLogicalDay()
						End If

						movementInfo.DatesAdjusted = True
					End If
				End If
			Next obj

			' Now dirty the ControlUIElement and Invalidate.
			'
			Me.ControlUIElement.DirtyChildElements(False)
			Me.ControlUIElement.Invalidate(True)

			' Fire the after event.
			'
			args2 = New AfterAppointmentsMovedEventArgs(Me.CalendarInfo.SelectedAppointments.SelectedAppointmentsArray)
			Me.FireEvent(DayViewEventIds.AfterAppointmentsMoved, args2)
		End If

		' If the drag was canceled in the AfterAppointmentsMoved event handler,
		' there is no need to go forward.
		'
		If Not Me.IsStateActive(UltraDayViewState.DraggingAppointments) Then
			Return
		End If

		' Store the date into the reference.
		'
		Me._appointmentDragData.LastAllDayEventAreaDragDate = dayElement.Date

		' Setup helper reference.
		'
		Dim lastDragDayElement As DayView.DayUIElement = TryCast(Me._appointmentDragData.LastTimeSlot.GetAncestor(GetType(DayView.DayUIElement)), DayView.DayUIElement)

		If lastDragDayElement.Date <> dayElement.Date Then
			Dim timeSlotElement As DayView.TimeSlotUIElement = Nothing

			' We need to grab the corresponding TimeSlotUIElement from the selected day
			' and save that in the reference so that the drag can proceed.
			' The time slots are re-generated each time the control is repainted, so a
			' reference to time slot from the previous date range will not necessarily
			' refer to the same element.
			'
			For i As Integer = 0 To dayElement.ChildElements.Count - 1
				timeSlotElement = TryCast(dayElement.ChildElements(i), DayView.TimeSlotUIElement)

				' Use the timeslotIndex of the last timeslot so that the appointment is
				' placed at the time the mouse is currently over.
				'
				If Not timeSlotElement Is Nothing AndAlso timeSlotElement.TimeSlotIndex = Me._appointmentDragData.LastTimeSlot.TimeSlotIndex Then
					Me._appointmentDragData.LastTimeSlot = timeSlotElement
					Exit For
				End If
			Next i
		End If

	End Sub


#End Region 'DragAppointments

#Region "EnsurePrimaryAppointmentIsFirst"

	''' <summary>
	''' Ensures that the first element in the passed in object array is the same instance as the primary appointment but only
	''' if it is contained with the array.
	''' </summary>
	''' <param name="selectedAppts">The reference to the array of selected appointments.</param>
	''' <param name="primaryAppointment">The appointment that should be the first element in the array for easier processing.</param>
	Private Sub EnsurePrimaryAppointmentIsFirst(ByRef selectedAppts() As Object, ByVal primaryAppointment As Appointment)
		' See if the first element is the primary.
		'
		If DirectCast(selectedAppts(0), Appointment).IsSameAppointment(primaryAppointment) Then
			Return
		End If

		' Enumerate the array replacing the current element with element zero and place the primary appointment at element 0.
		'
		Dim tempAppt As Appointment = TryCast(selectedAppts(0), Appointment)

		For i As Integer = 1 To selectedAppts.Length - 1

			' If the primary appointment matches the array value then replace the array value
			' with element zero and then replace element zero with the primary appointment.
			'
			If DirectCast(selectedAppts(i), Appointment).IsSameAppointment(primaryAppointment) Then
				selectedAppts(i) = tempAppt
				' Element 0 gets the primaryAppointment argument itself, not the array element
				' that IsSameAppointment matched.
				selectedAppts(0) = primaryAppointment
			End If
		Next i
	End Sub

#End Region ' EnsurePrimaryAppointmentIsFirst

#End Region 'Private Methods

#Region "GetOwnerIndex"

	Private Function GetOwnerIndex(ByVal owner As Owner) As Integer
		' Without grouping every owner maps to index 0.
		If DayViewGroupingStyle.None = Me._groupingStyle Then
			Return 0
		End If

		If owner Is Nothing Then
			' Nothing is looked up as the unassigned owner.
			owner = Me.CalendarInfo.Owners.UnassignedOwner
		End If

		Return CalendarInfo.VisibleOwners.IndexOf(CType(owner, Infragistics.Shared.IKeyedSubObject))
	End Function

#End Region ' GetOwnerIndex

#End Region  ' Methods

End Class 'UltraDayView
End Namespace
