' Handles the day view's keyboard navigation: moving the time-slot selection by slot, by day and
' by column, jumping to working hours, paging, moving the selected visible days, and deleting the
' selected appointments. The actions share the control's selection state:
' selectedTimeSlotRangeValue, the timeSlotPivot and appointmentPivot anchors, the visibleDayPivot
' and firstVisibleDaySelected/lastVisibleDaySelected trio, and the selectingTimeSlots flag. Most
' actions either find the target UI element and pass its selectable item to a new
' SelectionStrategyContiguous, or build a new SelectedTimeSlotRange and wrap the swap in the
' BeforeTimeSlotSelectionChanged and AfterTimeSlotSelectionChanged events. Most then dirty the UI
' elements and call Update when the control is neither initializing nor updating. A False result
' means the key changed nothing: the selection was at a boundary, a handler cancelled, or there
' was nothing to act on.
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinSchedule.DayView

Namespace Infragistics.Win.UltraWinSchedule

    ''' <summary>
    ''' A control for displaying a single, or group of time slots.
    ''' </summary>
    Partial Public Class UltraDayView
        Inherits UltraScheduleControlBase

        ''' <summary>
        ''' Backing store for the selected time-slot range. The day and column actions below replace
        ''' it with a new or cloned range and never offset it in place, so the old instance can
        ''' still be passed as the "old" value in BeforeTimeSlotSelectionChangedEventArgs.
        ''' </summary>
        Private selectedTimeSlotRangeValue As SelectedTimeSlotRange

        ''' <summary>
        ''' Moves the time-slot selection one slot down from the end the user last moved. With
        ''' shift, the contiguous strategy extends the selection from the pivot. It returns False
        ''' only when no appointment is selected and the end is already on the last slot. If no
        ''' target element is found, nothing is selected but the result is still True.
        ''' </summary>
        Private Function PerformActionNextTimeSlot(ByVal shift As Boolean, ByVal control As Boolean) As Boolean
            Me.VerifyAllDaysInSelectedTimeSlotRangeVisible()
            ' This is the moving end of the selection. With shift held, the pivot stays fixed and
            ' only this end advances.
            Dim endTimeSlotIndex As Integer = Me.SelectedTimeSlotRange.EndDateTimeSlotIndexAsSelectedByUser
            ' Set for the whole action. Both the early exit below and the normal end clear it, so
            ' every return after this line leaves it False.
            Me.selectingTimeSlots = True
            ' When appointments are selected, the boundary check is skipped because the position
            ' comes from the pivot appointment further down, not from the slot index.
            If Me.CalendarInfo.SelectedAppointments.Count = 0 Then
                ' If no appointments are selected and we have not reached the last time slot, ensure the
                ' next time slot exists before selecting it.
                If endTimeSlotIndex < Me.TotalTimeSlots - 1 Then
                    Me.EnsureTimeSlotVisible(endTimeSlotIndex + 1, False)
                Else
                    ' If we are at the last time slot, ensure it's visible so the user can see that
                    ' they are at the last slot in a day.
                    Me.EnsureTimeSlotVisible(endTimeSlotIndex, False)
                    Me.selectingTimeSlots = False
                    ' The flag is cleared before this early return, because the normal reset at
                    ' the end of the method is never reached.
                    Return False
                End If
            End If

            If Not shift Then
                ' Without shift, the old anchor is dropped so this move does not extend an earlier
                ' shift-selection.
                Me.timeSlotPivot = Nothing
            End If
            ' Uses the range's own selection date when it has one. Otherwise it uses the date part
            ' of the user-moved end, so the lookup stays on the day the user is navigating.
            Dim dateToFind As Date = If(Me.SelectedTimeSlotRange.HasSelectionDate, Me.SelectedTimeSlotRange.SelectionDateEnd, Me.SelectedTimeSlotRange.EndDateTimeAsSelectedByUser.Date)
            ' Get the next visible time slot
            Dim nextTimeSlot As TimeSlotUIElement = Me.TimeSlotFromDateAndIndex(dateToFind, endTimeSlotIndex + 1)
            ' If we didn't find a time slot (such as when an appointment is selected), then find the time slot
            ' based on the date and index of the appointment.
            If nextTimeSlot Is Nothing AndAlso Me.CalendarInfo.SelectedAppointments.Count > 0 Then
                ' The slot index is derived from the pivot appointment's end, measured against the
                ' first visible slot's end time on the appointment's own date. Example: interval
                ' 30, first visible index 16 ending 8:30, appointment ending 10:00. The difference
                ' is 90 minutes, 90 \ 30 = 3, so the index is 16 + 3 + 1 = 20.
                Dim appt As Appointment = Me.appointmentPivot
                ' The interval enum's value is used as a number of minutes here, as in the
                ' AddMinutes calls elsewhere in this file.
                Dim interval As Integer = CInt(Me.TimeSlotInterval)
                Dim otherDate As Date = New DateTime(appt.EndDateTime.Year, appt.EndDateTime.Month, appt.EndDateTime.Day, Me.FirstVisibleTimeSlot.EndTime.Hour, Me.FirstVisibleTimeSlot.EndTime.Minute, 0)
                Dim diff As TimeSpan = appt.EndDateTime.Subtract(otherDate)
                ' Fix drops partial minutes toward zero. The integer division below also truncates
                ' toward zero, so an appointment ending 90 minutes before the reference time gives
                ' an offset of -3 slots.
                Dim minutesOffset As Integer = CInt(Fix(diff.TotalMinutes))
                Dim nextTimeSlotIndex As Integer = Me.FirstVisibleTimeSlotIndex + (minutesOffset \ interval) + 1

                ' When the pivot appointment has no duration and lies more than one slot past
                ' the first visible time slot, move the index up by one more slot.
                If (appt.StartDateTime = appt.EndDateTime) AndAlso (nextTimeSlotIndex - Me.FirstVisibleTimeSlotIndex) > 1 Then
                    ' In the 10:00 example above, a zero-length appointment at 10:00 yields index
                    ' 21 instead of 20.
                    nextTimeSlotIndex += 1
                End If

                ' The element is looked up on the appointment's end date, which can differ from
                ' the selected range's date.
                nextTimeSlot = Me.TimeSlotFromDateAndIndex(appt.EndDateTime, nextTimeSlotIndex)
                Me.EnsureTimeSlotVisible(nextTimeSlotIndex, False)
            End If

            If Not nextTimeSlot Is Nothing Then
                ' The element's selectable item is cast to a time slot. A null item means there is
                ' nothing to select, and the method still returns True.
                Dim selectableItem As SelectableTimeSlot = CType(nextTimeSlot.SelectableItem, SelectableTimeSlot)
                If Not selectableItem Is Nothing Then
                    ' A new contiguous strategy is created per keystroke. The shift and control
                    ' flags decide whether it extends or replaces the selection.
                    Dim strategy As ISelectionStrategy = New SelectionStrategyContiguous(Me)
                    strategy.ProcessKeyBoardItem(selectableItem, shift, control)
                End If
            End If

            Me.selectingTimeSlots = False

            Return True
        End Function

        ''' <summary>
        ''' Mirrors PerformActionNextTimeSlot toward earlier slots. It returns False only when no
        ''' appointment is selected and the end is on slot 0. With appointments selected, the target
        ''' slot is derived from the pivot appointment's start instead of its end.
        ''' </summary>
        Private Function PerformActionPreviousTimeSlot(ByVal shift As Boolean, _
                ByVal control As Boolean) As Boolean
            Me.VerifyAllDaysInSelectedTimeSlotRangeVisible()
            Dim endTimeSlotIndex As Integer = Me.SelectedTimeSlotRange.EndDateTimeSlotIndexAsSelectedByUser
            Me.selectingTimeSlots = True
            If Me.CalendarInfo.SelectedAppointments.Count = 0 Then

                ' If no appointments are selected and we are not on the first time slot, ensure the
                ' previous time slot exists before selecting it.
                If endTimeSlotIndex > 0 Then
                    Me.EnsureTimeSlotVisible(endTimeSlotIndex - 1, False)
                Else
                    ' If we are at the first time slot, then ensure it's visible so that the user can
                    ' tell that they are at the beginning of the day.
                    Me.EnsureTimeSlotVisible(endTimeSlotIndex, False)
                    Me.selectingTimeSlots = False
                    Return False
                End If
            End If

            If Not shift Then
                ' As in the next-slot action, a plain move must not reuse the shift anchor.
                Me.timeSlotPivot = Nothing
            End If
            Dim dateToFind As Date = If(Me.SelectedTimeSlotRange.HasSelectionDate, Me.SelectedTimeSlotRange.SelectionDateEnd, Me.SelectedTimeSlotRange.EndDateTimeAsSelectedByUser.Date)
            ' Get the previous visible time slot
            Dim prevTimeSlot As TimeSlotUIElement = Me.TimeSlotFromDateAndIndex(dateToFind, endTimeSlotIndex - 1)
            ' Get the previous time slot based on the start date and time of the appointment if there
            ' are appointments selected, not time slots.
            If prevTimeSlot Is Nothing AndAlso Me.CalendarInfo.SelectedAppointments.Count > 0 Then
                Dim appt As Appointment = Me.appointmentPivot
                Dim interval As Integer = CInt(Me.TimeSlotInterval)
                ' The reference time is the first visible slot's end on the appointment's start
                ' date, so the minute offset counts from there.
                Dim otherDate As Date = New DateTime(appt.StartDateTime.Year, appt.StartDateTime.Month, appt.StartDateTime.Day, Me.FirstVisibleTimeSlot.EndTime.Hour, Me.FirstVisibleTimeSlot.EndTime.Minute, 0)
                Dim diff As TimeSpan = appt.StartDateTime.Subtract(otherDate)
                Dim minutesOffset As Integer = CInt(Fix(diff.TotalMinutes))

                ' No +1 here, unlike the next-slot case. Example: interval 30, first visible index
                ' 16 ending 8:30, appointment starting 10:00. The offset is 90, giving 16 + 3 =
                ' 19, three slots past the first visible one.
                Dim prevTimeSlotIndex As Integer = Me.FirstVisibleTimeSlotIndex + (minutesOffset \ interval)

                ' The lookup happens before the call that brings the index into view, so the
                ' element may not be found yet. In that case nothing is selected this time.
                prevTimeSlot = Me.TimeSlotFromDateAndIndex(appt.StartDateTime, prevTimeSlotIndex)
                Me.EnsureTimeSlotVisible(prevTimeSlotIndex, False)
            End If

            If Not prevTimeSlot Is Nothing Then
                Dim selectableItem As SelectableTimeSlot = CType(prevTimeSlot.SelectableItem, SelectableTimeSlot)
                If Not selectableItem Is Nothing Then
                    Dim strategy As ISelectionStrategy = New SelectionStrategyContiguous(Me)
                    strategy.ProcessKeyBoardItem(selectableItem, shift, control)
                End If
            End If

            Me.selectingTimeSlots = False

            Return True
        End Function

        ''' <summary>
        ''' Select the same time of the next date.
        ''' </summary>
        Private Function PerformActionSameTimeSlotNextDay(ByVal shift As Boolean, ByVal control As Boolean) As Boolean
            ' The shift branch below has two cases. The non-shift branch moves the whole range by
            ' whole days, skipping unselectable ones.
            Me.VerifyAllDaysInSelectedTimeSlotRangeVisible()
            If shift Then
                ' This case applies when the selection already spans every visible day from the
                ' first to the last. It is collapsed to a single slot on the following day instead
                ' of being extended further.
                If Me.SelectedTimeSlotRange.StartDateTime.Date = Me.VisibleDays.FirstVisibleDay.Date AndAlso _
                        Me.SelectedTimeSlotRange.EndDateTime.Date = Me.VisibleDays.LastVisibleDay.Date Then

                    ' A one-slot range starting at the current start. With interval 30 and a 9:00
                    ' start, it covers 9:00 to 9:29 before being moved one day.
                    Dim newRange As SelectedTimeSlotRange = New SelectedTimeSlotRange(Me, Me.SelectedTimeSlotRange.StartDateTime, _
                            Me.SelectedTimeSlotRange.StartDateTime.AddMinutes(CInt(Me.TimeSlotInterval) - 1))
                    newRange.OffsetStartAndEndDates(1)
                    Dim newDate As Date = newRange.SelectionDateEnd
                    ' The target day must not pass the calendar's maximum date.
                    If newDate > Me.CalendarInfo.MaxDate.Date Then
                        Return False
                    End If
                    ' A day of the week that is hidden or disabled cannot receive the selection,
                    ' so the key does nothing.
                    Dim dow As DayOfWeek = Me.CalendarInfo.DaysOfWeek(newDate.DayOfWeek)
                    If Not dow.Visible OrElse Not dow.Enabled Then
                        Return False
                    End If
                    ' Handlers receive both the current and the proposed range and can cancel.
                    ' Nothing is changed before this point, so a cancel leaves the state
                    ' untouched.
                    Dim e As BeforeTimeSlotSelectionChangedEventArgs = New BeforeTimeSlotSelectionChangedEventArgs(Me.selectedTimeSlotRangeValue, newRange)
                    Me.FireEvent(DayViewEventIds.BeforeTimeSlotSelectionChanged, e)
                    If Not e.Cancel Then
                        Me.selectedTimeSlotRangeValue = newRange
                        ' The visible days scroll forward so the new day can appear. The pivot
                        ' moves by the same one day so a later shift-extension stays aligned.
                        Me.ScrollVisibleDays(True, False, False)
                        If Not Me.timeSlotPivot Is Nothing Then
                            Me.timeSlotPivot.OffsetTimeSlot(1)
                        End If
                        ' The column is only brought into view when the new date is actually among
                        ' the visible days after scrolling.
                        If Me.VisibleDays.IndexOf(newDate) >= 0 Then
                            Me.EnsureColumnInView(newDate, Me.ActiveOwner, False)
                        End If
                        Me.FireEvent(DayViewEventIds.AfterTimeSlotSelectionChanged, New EventArgs)
                    Else
                        Return False
                    End If
                Else
                    ' In the shift case, when the moving end sits on the last visible day, the
                    ' view must scroll before the next day's slot element can exist.
                    If Me.SelectedTimeSlotRange.EndDateTimeAsSelectedByUser.Date = Me.VisibleDays.LastVisibleDay.Date Then
                        ' The last visible day is already at or beyond the calendar's maximum
                        ' date, so there is no later day to scroll to.
                        If Me.VisibleDays.LastVisibleDay.Date >= Me.CalendarInfo.MaxDate Then
                            Return False
                        End If
                        Dim closestDate As Date = Me.VisibleDays.LastVisibleDay.Date
                        ' Returns False when the search for the closest selectable date on or
                        ' after the last visible day gives a different day.
                        Me.CalendarInfo.GetClosestSelectableDate(closestDate, ClosestDayToReturn.OnOrAfter, closestDate)
                        If closestDate.Date <> Me.VisibleDays.LastVisibleDay.Date Then
                            Return False
                        End If
                        Me.ScrollVisibleDays(True, False, False)
                        ' After scrolling, the day area is invalidated and the main element is
                        ' forced to rebuild its children, so the element lookup below sees the new
                        ' day.
                        Me.InvalidateDayArea(True)
                        Me.ControlUIElement.GetDescendant(GetType(MainUIElement)).VerifyChildElements(True)
                    End If
                    ' Same slot index on the next day, so the time of day is kept while the date
                    ' advances.
                    Dim nextTimeSlot As TimeSlotUIElement = Me.TimeSlotFromDateAndIndex(Me.SelectedTimeSlotRange.EndDateTimeAsSelectedByUser.AddDays(1).Date, Me.SelectedTimeSlotRange.EndDateTimeSlotIndexAsSelectedByUser)
                    If Not nextTimeSlot Is Nothing Then
                        Dim selectableItem As SelectableTimeSlot = CType(nextTimeSlot.SelectableItem, SelectableTimeSlot)
                        If Not selectableItem Is Nothing Then
                            Dim strategy As ISelectionStrategy = New SelectionStrategyContiguous(Me)
                            strategy.ProcessKeyBoardItem(selectableItem, shift, control)
                        End If
                    End If
                End If
            Else
                Dim startDate As Date
                ' The range is cloned so the current one stays unchanged for the event arguments
                ' and if a handler cancels.
                Dim newDateRange As SelectedTimeSlotRange = Me.selectedTimeSlotRangeValue.Clone
                newDateRange.OffsetStartAndEndDates(1)

                startDate = newDateRange.SelectionDateEnd

                ' Counts the total days moved, so the pivot can be shifted by the same amount.
                Dim offset As Integer = 1
                ' Skips unselectable days. Example: a Friday range moves to Saturday. If Saturday
                ' and Sunday are not selectable and the closest selectable day after is Monday, it
                ' moves 2 more days and offset becomes 3, the full distance from Friday.
                If Not Me.CalendarInfo.IsDateSelectable(newDateRange.StartDateTime.Date) Then
                    Dim closestStartDate As Date = startDate
                    Me.CalendarInfo.GetClosestSelectableDate(closestStartDate, ClosestDayToReturn.After, closestStartDate)
                    offset = CInt(Fix(closestStartDate.Subtract(startDate).TotalDays))
                    newDateRange.OffsetStartAndEndDates(offset)
                    offset += 1
                End If

                ' The maximum-date check uses the date reached by the one-day step, before any
                ' skip over unselectable days.
                If startDate > Me.CalendarInfo.MaxDate.Date Then
                    Return False
                End If

                Dim e As BeforeTimeSlotSelectionChangedEventArgs = New BeforeTimeSlotSelectionChangedEventArgs(Me.selectedTimeSlotRangeValue, newDateRange)
                Me.FireEvent(DayViewEventIds.BeforeTimeSlotSelectionChanged, e)
                If Not e.Cancel Then
                    ' The view scrolls forward when the old range ended on the last visible day,
                    ' or when the new date is not currently visible.
                    If Me.SelectedTimeSlotRange.EndDateTime.Date = Me.VisibleDays.LastVisibleDay.Date Then
                        Me.ScrollVisibleDays(True, False, False)

                    ElseIf Not Me.VisibleDays.Exists(startDate) Then
                        Me.ScrollVisibleDays(True, False, False)
                    End If

                    Me.selectedTimeSlotRangeValue = newDateRange

                    If Not Me.timeSlotPivot Is Nothing Then
                        ' The pivot moves by the same total number of days as the range, including
                        ' any skipped unselectable days.
                        Me.timeSlotPivot.OffsetTimeSlot(offset)
                    End If

                    If Me.VisibleDays.IndexOf(startDate) >= 0 Then
                        Me.EnsureColumnInView(startDate, Me.ActiveOwner, False)
                    End If

                    Me.FireEvent(DayViewEventIds.AfterTimeSlotSelectionChanged, New EventArgs)
                Else
                    Return False
                End If
            End If

            ' Reached by both branches after a change. Child elements are dirtied so the new
            ' selection is laid out, and the control repaints now unless it is initializing or in
            ' an update batch.
            Me.ControlUIElement.DirtyChildElements()
            If Not Me.IsInitializing AndAlso Not Me.IsUpdating Then
                Me.Update()
            End If

            Return True
        End Function

        ''' <summary>
        ''' Select the same time of the previous date.
        ''' </summary>
        Private Function PerformActionSameTimeSlotPreviousDay(ByVal shift As Boolean, _
                ByVal control As Boolean) As Boolean
            ' Mirrors the next-day action toward earlier dates, bounded by the calendar's minimum
            ' date.
            Me.VerifyAllDaysInSelectedTimeSlotRangeVisible()
            Dim strategy As ISelectionStrategy
            If shift Then

                ' This case applies to a selection made backwards across every visible day: its
                ' user start is on the last visible day and its user end on the first.
                If Me.SelectedTimeSlotRange.StartDateTimeAsSelectedByUser.Date = Me.VisibleDays.LastVisibleDay.Date AndAlso _
                        Me.SelectedTimeSlotRange.EndDateTimeAsSelectedByUser.Date = Me.VisibleDays.FirstVisibleDay.Date Then

                    ' Collapses to a single slot at the user-moved end, then moves it back one
                    ' day. With interval 30 and an 11:00 end, it covers 11:00 to 11:29 on the
                    ' previous day.
                    Dim newRange As SelectedTimeSlotRange = New SelectedTimeSlotRange(Me, Me.SelectedTimeSlotRange.EndDateTimeAsSelectedByUser, _
                            Me.SelectedTimeSlotRange.EndDateTimeAsSelectedByUser.AddMinutes(CInt(Me.TimeSlotInterval) - 1))
                    newRange.OffsetStartAndEndDates(-1)
                    Dim newDate As Date = newRange.SelectionDateStart
                    If newDate < Me.CalendarInfo.MinDate.Date Then
                        Return False
                    End If
                    Dim dow As DayOfWeek = Me.CalendarInfo.DaysOfWeek(newDate.DayOfWeek)
                    If Not dow.Visible OrElse Not dow.Enabled Then
                        Return False
                    End If
                    Dim e As BeforeTimeSlotSelectionChangedEventArgs = New BeforeTimeSlotSelectionChangedEventArgs(Me.selectedTimeSlotRangeValue, newRange)
                    Me.FireEvent(DayViewEventIds.BeforeTimeSlotSelectionChanged, e)
                    If Not e.Cancel Then
                        ' It scrolls before storing and rebuilding, so the element lookup below
                        ' runs against the shifted days.
                        Me.ScrollVisibleDays(False, False, False)
                        Me.selectedTimeSlotRangeValue = newRange
                        Me.InvalidateDayArea(True)
                        Me.ControlUIElement.GetDescendant(GetType(MainUIElement)).VerifyChildElements(True)
                        ' Unlike the next-day shift case, the pivot is not offset. It is reset to
                        ' the selectable item of the new range's start slot, found only if that
                        ' element exists.
                        Dim pivotTimeSlot As TimeSlotUIElement = Me.TimeSlotFromDateAndIndex(Me.SelectedTimeSlotRange.StartDateTimeAsSelectedByUser.Date, Me.SelectedTimeSlotRange.StartDateTimeSlotIndexAsSelectedByUser)
                        If Not pivotTimeSlot Is Nothing Then
                            Me.timeSlotPivot = CType(pivotTimeSlot.SelectableItem, SelectableTimeSlot)
                        End If
                        If Me.VisibleDays.IndexOf(newDate) >= 0 Then
                            Me.EnsureColumnInView(newDate, Me.ActiveOwner, False)
                        End If
                        Me.FireEvent(DayViewEventIds.AfterTimeSlotSelectionChanged, New EventArgs)
                    Else
                        Return False
                    End If
                Else
                    If Me.SelectedTimeSlotRange.EndDateTimeAsSelectedByUser.Date = Me.VisibleDays.FirstVisibleDay.Date Then
                        ' The first visible day is already at or before the minimum date, so there
                        ' is nothing earlier to scroll to.
                        If Me.VisibleDays.FirstVisibleDay.Date <= Me.CalendarInfo.MinDate Then
                            Return False
                        End If
                        Dim closestDate As Date = Me.VisibleDays.FirstVisibleDay.Date
                        ' As in the next-day action, it returns False when the on-or-after search
                        ' from the first visible day gives a different day.
                        Me.CalendarInfo.GetClosestSelectableDate(closestDate, ClosestDayToReturn.OnOrAfter, closestDate)
                        If closestDate.Date <> Me.VisibleDays.FirstVisibleDay.Date Then
                            Return False
                        End If
                        Me.ScrollVisibleDays(False, False, False)
                        Me.InvalidateDayArea(True)
                        Me.ControlUIElement.GetDescendant(GetType(MainUIElement)).VerifyChildElements(True)
                    End If
                    ' Same slot index on the day before the moving end.
                    Dim nextTimeSlot As TimeSlotUIElement = Me.TimeSlotFromDateAndIndex(Me.SelectedTimeSlotRange.EndDateTimeAsSelectedByUser.AddDays(-1).Date, Me.SelectedTimeSlotRange.EndDateTimeSlotIndexAsSelectedByUser)
                    If Not nextTimeSlot Is Nothing Then
                        Dim selectableItem As SelectableTimeSlot = CType(nextTimeSlot.SelectableItem, SelectableTimeSlot)
                        If Not selectableItem Is Nothing Then
                            strategy = New SelectionStrategyContiguous(Me)
                            strategy.ProcessKeyBoardItem(selectableItem, shift, control)
                        End If
                    End If
                End If
            Else
                Dim startDate As Date
                Dim newDateRange As SelectedTimeSlotRange = Me.selectedTimeSlotRangeValue.Clone
                ' Works on a copy, moved back one day, so the current range stays valid for the
                ' event and for a cancel.
                newDateRange.OffsetStartAndEndDates(-1)

                startDate = newDateRange.SelectionDateStart
                Dim offset As Integer = -1

                ' Example: from Monday the step lands on Sunday. If Sunday and Saturday are
                ' unselectable and Friday is the closest selectable day before, offset becomes -2
                ' for the extra shift. After the -1 adjustment it is -3, the full distance moved.
                If Not Me.CalendarInfo.IsDateSelectable(startDate) Then
                    Dim closestStartDate As Date = startDate
                    Me.CalendarInfo.GetClosestSelectableDate(closestStartDate, ClosestDayToReturn.Before, closestStartDate)
                    offset = CInt(Fix(closestStartDate.Subtract(startDate).TotalDays))
                    newDateRange.OffsetStartAndEndDates(offset)
                    offset -= 1
                End If

                ' The minimum-date check uses the date from the one-day step, not the date after
                ' skipping.
                If startDate < Me.CalendarInfo.MinDate.Date Then
                    Return False
                End If

                Dim e As BeforeTimeSlotSelectionChangedEventArgs = New BeforeTimeSlotSelectionChangedEventArgs(Me.selectedTimeSlotRangeValue, newDateRange)
                Me.FireEvent(DayViewEventIds.BeforeTimeSlotSelectionChanged, e)
                If Not e.Cancel Then
                    ' It scrolls back when the old range started on the first visible day, or when
                    ' the new date is not visible.
                    If Me.SelectedTimeSlotRange.StartDateTime.Date = Me.VisibleDays.FirstVisibleDay.Date Then
                        Me.ScrollVisibleDays(False, False, False)

                    ElseIf Not Me.VisibleDays.Exists(startDate) Then
                        Me.ScrollVisibleDays(False, False, False)
                    End If
                    Me.selectedTimeSlotRangeValue = newDateRange
                    If Not Me.timeSlotPivot Is Nothing Then
                        Me.timeSlotPivot.OffsetTimeSlot(offset)
                    End If
                    If Me.VisibleDays.IndexOf(startDate) >= 0 Then
                        Me.EnsureColumnInView(startDate, Me.ActiveOwner, False)
                    End If
                    Me.FireEvent(DayViewEventIds.AfterTimeSlotSelectionChanged, New EventArgs)
                Else
                    Return False
                End If
            End If

            ' Finishes with a non-recursive dirty plus a full invalidate, then repaints unless
            ' initializing or updating.
            Me.ControlUIElement.DirtyChildElements(False)
            Me.ControlUIElement.Invalidate(True)
            If Not Me.IsInitializing AndAlso Not Me.IsUpdating Then
                Me.Update()
            End If
            Return True
        End Function


        ''' <summary>
        ''' Select the first or last working hour of the current day.
        ''' </summary>
        Private Function PerformActionWorkingHourTimeSlot(ByVal firstWorkingHour As Boolean, ByVal shift As Boolean, _
            ByVal control As Boolean) As Boolean

            ' Builds a one-slot range at the work-day start or end of the selected start date's
            ' day of the week. Example: a Tuesday work-day end of 17:00 with interval 30 gives
            ' 17:00 to 17:29. The selection is replaced directly, with no Before or After events.
            ' The shift, control and pivot values are not used, and the result is always True.
            Dim newDateTimeRange As DateTime
            Dim currentDateTimeRange As Date = Me.SelectedTimeSlotRange.StartDateTime
            Dim dow As DayOfWeek = Me.CalendarInfo.DaysOfWeek(currentDateTimeRange.DayOfWeek)


            If firstWorkingHour Then
                ' set the date to the start time of the working day.
                newDateTimeRange = New DateTime(currentDateTimeRange.Year, _
                    currentDateTimeRange.Month, currentDateTimeRange.Day, _
                    dow.WorkDayStartTime.Hour, dow.WorkDayStartTime.Minute, 0)

            Else
                ' set the date to the end time of the working day.
                newDateTimeRange = New DateTime(currentDateTimeRange.Year, _
                    currentDateTimeRange.Month, currentDateTimeRange.Day, _
                    dow.WorkDayEndTime.Hour, dow.WorkDayEndTime.Minute, 0)

            End If

            Me.selectedTimeSlotRangeValue = New SelectedTimeSlotRange(Me, newDateTimeRange, _
                    newDateTimeRange.AddMinutes(CInt(Me.TimeSlotInterval) - 1))

            ' Reads the start index back from the new range so the view can be scrolled to it.
            Dim newSlotIndex As Integer = Me.SelectedTimeSlotRange.StartDateTimeSlotIndex

            ' A False result means EnsureTimeSlotVisible did not invalidate anything, so the day
            ' area and main element are invalidated here to show the new range.
            If False = Me.EnsureTimeSlotVisible(newSlotIndex, False) Then

                Me.InvalidateDayArea(True)

                'EnsureTimeSlotVisible will invalidate the main element
                '   if the time-slot is visible.
                '
                Me.ControlUIElement.GetDescendant(GetType(MainUIElement)).Invalidate(True)
            End If

            Return True
        End Function

        ''' <summary>
        ''' Scroll up one page of time slots.
        ''' </summary>
        Private Function PerformActionPageUp(ByVal shift As Boolean, ByVal control As Boolean) As Boolean
            ' Scrolls back by exactly the number of slots currently visible. The selection is not
            ' moved, shift and control are ignored, and the result is always True.
            Me.ScrollBy(-1 * Me.TotalVisibleTimeSlots)
            Return True
        End Function

        ''' <summary>
        ''' Scroll down one page of time slots.
        ''' </summary>
        Private Function PerformActionPageDown(ByVal shift As Boolean, ByVal control As Boolean) As Boolean
            ' Scrolls forward by the number of visible slots, leaving the selection unchanged.
            Me.ScrollBy(Me.TotalVisibleTimeSlots)
            Return True
        End Function

        ''' <summary>
        ''' Select the next visible day. If the next visible day isn't fully visible then scroll down
        ''' one day.
        ''' </summary>
        Private Function PerformActionNextVisibleDay(ByVal shift As Boolean, ByVal control As Boolean) As Boolean
            ' Works on the day selection through SelectedVisibleDays, visibleDayPivot,
            ' firstVisibleDaySelected and lastVisibleDaySelected. These must stay consistent with
            ' VisibleDays because they are resolved to indexes here.
            Dim strategy As ISelectionStrategy
            If shift Then
                ' This case applies when every visible day is selected and the anchor is the first
                ' visible day. The view scrolls forward and the selection restarts as just the new
                ' first visible day.
                If Me.SelectedVisibleDays.Count = Me.VisibleDays.Count AndAlso _
                    Me.firstVisibleDaySelected.Date = Me.VisibleDays.FirstVisibleDay.Date Then

                    Me.ScrollVisibleDays(True, False, False)
                    Me.SelectedVisibleDays.Clear()
                    Me.SelectedVisibleDays.Add(Me.VisibleDays.FirstVisibleDay)
                    Me.visibleDayPivot = Me.VisibleDays.FirstVisibleDay
                    Me.firstVisibleDaySelected = Me.VisibleDays.FirstVisibleDay
                    Me.lastVisibleDaySelected = Me.VisibleDays.FirstVisibleDay
                Else
                    Dim pivotIndex As Integer, firstIndex As Integer, lastIndex As Integer
                    ' When the moving end is on the last visible day, the indexes are recorded,
                    ' the view scrolls, and each marker is taken one index lower. Example: with 5
                    ' visible days, pivot at 2 and last at 4 become 1 and 3, so the same dates
                    ' stay selected after a one-day scroll.
                    If Me.lastVisibleDaySelected.Date = Me.VisibleDays.LastVisibleDay.Date Then
                        pivotIndex = Me.VisibleDays.GetIndexOf(Me.visibleDayPivot)
                        firstIndex = Me.VisibleDays.GetIndexOf(Me.firstVisibleDaySelected)
                        lastIndex = Me.VisibleDays.GetIndexOf(Me.lastVisibleDaySelected)
                        Me.ScrollVisibleDays(True, False, False)
                        Me.visibleDayPivot = Me.VisibleDays(pivotIndex - 1)
                        Me.firstVisibleDaySelected = Me.VisibleDays(firstIndex - 1)
                        Me.lastVisibleDaySelected = Me.VisibleDays(lastIndex - 1)
                        Me.InvalidateAllDayEventArea(True, True)
                    End If
                    ' Extends one day past the last selected day. In the example above this is
                    ' index 4, the day just scrolled in.
                    Dim newDay As VisibleDay = Me.VisibleDays(Me.VisibleDays.GetIndexOf(Me.lastVisibleDaySelected) + 1)
                    strategy = New SelectionStrategyContiguous(Me)
                    strategy.ProcessKeyBoardItem(newDay, shift, control)
                End If
            Else
                ' A plain move off the last visible day scrolls forward and selects only the new
                ' last day. It sets the selection directly instead of going through the strategy.
                If Me.lastVisibleDaySelected.Date = Me.VisibleDays.LastVisibleDay.Date Then
                    Me.ScrollVisibleDays(True, False, False)
                    Me.SelectedVisibleDays.Clear()
                    Me.SelectedVisibleDays.Add(Me.VisibleDays.LastVisibleDay)
                    Me.visibleDayPivot = Me.VisibleDays.LastVisibleDay
                    Me.firstVisibleDaySelected = Me.VisibleDays.LastVisibleDay
                    Me.lastVisibleDaySelected = Me.VisibleDays.LastVisibleDay
                Else
                    ' Otherwise the day after the last selected one is selected through the
                    ' strategy, which replaces the selection because shift is False.
                    Dim newDay As VisibleDay = Me.VisibleDays(Me.VisibleDays.GetIndexOf(Me.lastVisibleDaySelected) + 1)
                    strategy = New SelectionStrategyContiguous(Me)
                    strategy.ProcessKeyBoardItem(newDay, shift, control)
                End If
            End If
            Me.ControlUIElement.DirtyChildElements()
            If Not Me.IsInitializing AndAlso Not Me.IsUpdating Then
                Me.Update()
            End If
            Return True
        End Function

        ''' <summary>
        ''' Select the previous visible day. If the previous visible day isn't fully visible then
        ''' scroll up one day.
        ''' </summary>
        Private Function PerformActionPreviousVisibleDay(ByVal shift As Boolean, ByVal control As Boolean) As Boolean
            Dim strategy As ISelectionStrategy
            If shift Then
                ' This case applies when every visible day is selected and the anchor is the last
                ' visible day. The view scrolls back and the selection restarts at the first
                ' visible day.
                If Me.SelectedVisibleDays.Count = Me.VisibleDays.Count AndAlso _
                    Me.firstVisibleDaySelected.Date = Me.VisibleDays.LastVisibleDay.Date Then

                    Me.ScrollVisibleDays(False, False, False)
                    Me.SelectedVisibleDays.Clear()
                    Me.SelectedVisibleDays.Add(Me.VisibleDays.FirstVisibleDay)
                    Me.visibleDayPivot = Me.VisibleDays.FirstVisibleDay
                    Me.firstVisibleDaySelected = Me.VisibleDays.FirstVisibleDay
                    Me.lastVisibleDaySelected = Me.VisibleDays.FirstVisibleDay
                Else
                    Dim pivotIndex As Integer, firstIndex As Integer, lastIndex As Integer
                    ' Mirror of the forward case. After scrolling back one day, each recorded
                    ' index is taken one higher so the markers keep pointing at the same dates.
                    If Me.lastVisibleDaySelected.Date = Me.VisibleDays.FirstVisibleDay.Date Then
                        pivotIndex = Me.VisibleDays.GetIndexOf(Me.visibleDayPivot)
                        firstIndex = Me.VisibleDays.GetIndexOf(Me.firstVisibleDaySelected)
                        lastIndex = Me.VisibleDays.GetIndexOf(Me.lastVisibleDaySelected)
                        Me.ScrollVisibleDays(False, False, False)
                        Me.visibleDayPivot = Me.VisibleDays(pivotIndex + 1)
                        Me.firstVisibleDaySelected = Me.VisibleDays(firstIndex + 1)
                        Me.lastVisibleDaySelected = Me.VisibleDays(lastIndex + 1)
                        Me.InvalidateAllDayEventArea(True, True)
                    End If
                    ' Moves the moving end one day earlier than the last selected day.
                    Dim newDay As VisibleDay = Me.VisibleDays(Me.VisibleDays.GetIndexOf(Me.lastVisibleDaySelected) - 1)
                    strategy = New SelectionStrategyContiguous(Me)
                    strategy.ProcessKeyBoardItem(newDay, shift, control)
                End If
            Else
                ' A plain move off the first visible day scrolls back and selects only the new
                ' first day.
                If Me.lastVisibleDaySelected.Date = Me.VisibleDays.FirstVisibleDay.Date Then
                    Me.ScrollVisibleDays(False, False, False)
                    Me.SelectedVisibleDays.Clear()
                    Me.SelectedVisibleDays.Add(Me.VisibleDays.FirstVisibleDay)
                    Me.visibleDayPivot = Me.VisibleDays.FirstVisibleDay
                    Me.firstVisibleDaySelected = Me.VisibleDays.FirstVisibleDay
                    Me.lastVisibleDaySelected = Me.VisibleDays.FirstVisibleDay
                Else
                    Dim newDay As VisibleDay = Me.VisibleDays(Me.VisibleDays.GetIndexOf(Me.lastVisibleDaySelected) - 1)
                    strategy = New SelectionStrategyContiguous(Me)
                    strategy.ProcessKeyBoardItem(newDay, shift, control)
                End If
            End If

            Me.ControlUIElement.DirtyChildElements()
            If Not Me.IsInitializing AndAlso Not Me.IsUpdating Then
                Me.Update()
            End If
            Return True
        End Function

        ''' <summary>
        ''' Delete the selected appointments. If no appointments are selected then don't do anything.
        ''' </summary>
        Private Function PerformActionDeleteSelectedAppointments(ByVal shift As Boolean, _
                                                ByVal control As Boolean) As Boolean
            ' With nothing selected the action does nothing and returns False.
            If Me.CalendarInfo.SelectedAppointments.Count < 1 Then
                Return False
            End If
            ' The selection is copied to an array first, because the loop below removes
            ' appointments and that could change the selected collection while it is being walked.
            Dim selAppointments(Me.CalendarInfo.SelectedAppointments.Count - 1) As Appointment
            Me.CalendarInfo.SelectedAppointments.CopyTo(selAppointments, 0)

            'determine how many unlocked appointments we have
            '
            Dim unlockedCount As Integer = 0
            Dim i As Integer
            For i = 0 To selAppointments.GetLength(0) - 1
                ' Locked appointments are counted out here and skipped again in the delete loop.
                ' The prompt reports only the unlocked count.
                If Not selAppointments(i).LockedResolved Then
                    unlockedCount += 1
                End If
            Next

            'if ALL the appointments are locked...
            '
            If unlockedCount = 0 Then
                Return False
            End If

            ' The event receives every selected appointment, including locked ones.
            Dim e As BeforeAppointmentsDeletedEventArgs = New BeforeAppointmentsDeletedEventArgs(selAppointments, True)

            ' A prompt is shown by default unless every selected appointment has a recurring root.
            ' Example: with three selected and one plain appointment, the prompt is shown.
            ' Handlers may change DisplayPromptMsg or cancel.
            Dim areAllOccurrences As Boolean = True
            For index As Integer = 0 To selAppointments.GetLength(0) - 1
                If selAppointments(index).RecurringAppointmentRoot Is Nothing Then
                    areAllOccurrences = False
                    Exit For
                End If
            Next

            e.DisplayPromptMsg = Not areAllOccurrences

            Me.FireEvent(DayViewEventIds.BeforeAppointmentsDeleted, e)

            If Not e.Cancel Then
                If e.DisplayPromptMsg Then
                    'set our prompt for the dialog.  Use overload that takes arguments to get the machine-appropriate number
                    '   grouping, etc.
                    '
                    Dim dialogPrompt As String = SR.GetString("DeleteSelectedDay", unlockedCount.ToString())
                    Dim dialogCaption As String = SR.GetString("LDR_UltraDayView_DeleteAppointmentsCaption")
                    NativeWindowMethods.Beep()
                    ' No is the default button. Any answer other than Yes aborts with nothing
                    ' deleted.
                    Dim response As DialogResult = MessageBox.Show(dialogPrompt, dialogCaption, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                    If response <> DialogResult.Yes Then
                        Return False
                    End If
                End If
                For Each appt As Appointment In selAppointments
                    If Not appt.LockedResolved Then
                        ' Occurrences whose root has a recurrence go through
                        ' DeleteRecurringAppointment. All other appointments are removed directly
                        ' from the Appointments collection.
                        If Not appt.RecurringAppointmentRoot Is Nothing AndAlso Not appt.RecurringAppointmentRoot.Recurrence Is Nothing Then
                            Me.CalendarInfo.DeleteRecurringAppointment(appt)
                        Else
                            Me.CalendarInfo.Appointments.Remove(appt)
                        End If
                    End If
                Next
                Me.FireEvent(DayViewEventIds.AfterAppointmentsDeleted, New EventArgs)
                Me.ControlUIElement.DirtyChildElements()
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Logical columns combine visible days and owners according to the grouping style. The
        ''' current column comes from the last selected day and the active owner. At the last column
        ''' the view scrolls forward, and the index is repositioned so that adding one lands on the
        ''' column for the newly shown date. The action returns False only when scrolling exposes no
        ''' new day.
        ''' </summary>
        Private Function PerformActionNextColumn(ByVal shift As Boolean, ByVal control As Boolean) As Boolean
            Dim dateToScrollFrom As DateTime
            Dim currentActiveOwner As Owner = Me.ActiveOwner
            Dim currentColumnIndex As Integer = Me.GetLogicalColumnIndex(Me.lastVisibleDaySelected.Date, currentActiveOwner)
            If currentColumnIndex = (Me.LogicalColumnCount - 1) Then
                ' Primed to scroll up one column
                dateToScrollFrom = Me.VisibleDays.FirstVisibleDay.Date
                ' If the first visible day is unchanged afterwards, the scroll did not happen.
                Me.ScrollVisibleDays(True, False, False)

                ' the first visible day didn't change therefore must be showing all available
                If (dateToScrollFrom = Me.VisibleDays.FirstVisibleDay.Date) Then
                    Return False
                End If

                Select Case Me._groupingStyle
                    Case DayViewGroupingStyle.NoGrouping
                        ' Next day of next logical owner
                        currentColumnIndex = Me.LogicalColumnCount - 2
                    Case DayViewGroupingStyle.OwnerWithinDate
                        ' Next owner of current date
                        currentColumnIndex = Me.LogicalColumnCount - (1 + Me.LogicalOwnerCount)
                    Case DayViewGroupingStyle.DateWithinOwner
                        ' Next date of current owner
                        currentColumnIndex = Me.LogicalColumnCount - (1 + Me.VisibleDays.Count)
                End Select
            End If
            currentColumnIndex += 1
            Dim newOwner As Owner = Me.GetOwnerAtLogicalColumn(currentColumnIndex)
            Dim newDate As Date = Me.GetDateAtLogicalColumn(currentColumnIndex)
            ' With grouping, moving into a column of another owner makes that owner active.
            ' Without grouping, the owner is left unchanged.
            If Me._groupingStyle <> DayViewGroupingStyle.NoGrouping AndAlso newOwner IsNot currentActiveOwner Then
                Me.ActiveOwner = newOwner
            End If
            Me.EnsureColumnInView(newDate, Me.ActiveOwner, False)
            ' A day that is already selected is kept as is. Otherwise it becomes the only selected
            ' day, because shift and control are always passed as False regardless of the keys
            ' held.
            If Not Me.SelectedVisibleDays.Exists(newDate) Then
                Dim newDay As VisibleDay = Me.VisibleDays(newDate)
                Dim strategy As ISelectionStrategy = New SelectionStrategyContiguous(Me)
                strategy.ProcessKeyBoardItem(newDay, False, False)
            End If
            Me.ControlUIElement.DirtyChildElements()
            If Not Me.IsInitializing AndAlso Not Me.IsUpdating Then
                Me.Update()
            End If
            Return True
        End Function

        ''' <summary>
        ''' Mirror of PerformActionNextColumn: at column 0 the view scrolls back, and the index is
        ''' set so that subtracting one lands on the column for the newly shown date.
        ''' </summary>
        Private Function PerformActionPreviousColumn(ByVal shift As Boolean, ByVal control As Boolean) As Boolean
            Dim dateToScrollFrom As DateTime
            Dim currentActiveOwner As Owner = Me.ActiveOwner
            Dim currentColumnIndex As Integer = Me.GetLogicalColumnIndex(Me.lastVisibleDaySelected.Date, currentActiveOwner)
            If currentColumnIndex = 0 Then
                ' Primed to scroll to the previous column
                dateToScrollFrom = Me.VisibleDays.FirstVisibleDay.Date
                Me.ScrollVisibleDays(False, False, False)

                ' the first visible day didn't change therefore must be showing all available
                If (dateToScrollFrom = Me.VisibleDays.FirstVisibleDay.Date) Then
                    Return False
                End If

                Select Case Me._groupingStyle
                    Case DayViewGroupingStyle.NoGrouping
                        ' Previous day of prev logical owner
                        currentColumnIndex = 1
                    Case DayViewGroupingStyle.OwnerWithinDate
                        ' Previous owner of current date
                        currentColumnIndex = Me.LogicalOwnerCount
                    Case DayViewGroupingStyle.DateWithinOwner
                        ' Previous date of current owner
                        currentColumnIndex = Me.VisibleDays.Count
                End Select
            End If
            currentColumnIndex -= 1
            Dim newOwner As Owner = Me.GetOwnerAtLogicalColumn(currentColumnIndex)
            Dim newDate As Date = Me.GetDateAtLogicalColumn(currentColumnIndex)
            ' As in the forward case, only grouped layouts switch the active owner when the column
            ' belongs to another owner.
            If Me._groupingStyle <> DayViewGroupingStyle.NoGrouping AndAlso newOwner IsNot currentActiveOwner Then
                Me.ActiveOwner = newOwner
            End If
            Me.EnsureColumnInView(newDate, Me.ActiveOwner, False)
            If Not Me.SelectedVisibleDays.Exists(newDate) Then
                Dim newDay As VisibleDay = Me.VisibleDays(newDate)
                Dim strategy As ISelectionStrategy = New SelectionStrategyContiguous(Me)
                strategy.ProcessKeyBoardItem(newDay, False, False)
            End If
            Me.ControlUIElement.DirtyChildElements()
            If Not Me.IsInitializing AndAlso Not Me.IsUpdating Then
                Me.Update()
            End If
            Return True
        End Function

        Private Function PerformActionSameTimeSlotNextColumn(ByVal shift As Boolean, ByVal control As Boolean) As Boolean
            ' The column is found from the selection's end date rather than the last selected
            ' visible day, so the time-slot range moves with it.
            Dim dateToFind As DateTime = Me.SelectedTimeSlotRange.SelectionDateEnd
            Dim currentActiveOwner As Owner = Me.ActiveOwner
            Dim currentColumnIndex As Integer = Me.GetLogicalColumnIndex(dateToFind, currentActiveOwner)
            ' Uses >= so an index at or past the last column triggers the forward scroll.
            If currentColumnIndex >= (Me.LogicalColumnCount - 1) Then
                ' Primed to scroll up one column
                Dim firstVisibleDayDate As Date = Me.VisibleDays.FirstVisibleDay.Date
                Me.ScrollVisibleDays(True, False, False)

                ' the first visible day didn't change therefore must be showing all available
                If (firstVisibleDayDate = Me.VisibleDays.FirstVisibleDay.Date) Then
                    Return False
                End If

                Select Case Me._groupingStyle
                    Case DayViewGroupingStyle.NoGrouping
                        ' Next day of next logical owner
                        currentColumnIndex = Me.LogicalColumnCount - 2
                    Case DayViewGroupingStyle.OwnerWithinDate
                        ' Next owner of current date
                        currentColumnIndex = Me.LogicalColumnCount - (1 + Me.LogicalOwnerCount)
                    Case DayViewGroupingStyle.DateWithinOwner
                        ' Next date of current owner
                        currentColumnIndex = Me.LogicalColumnCount - (1 + Me.VisibleDays.Count)
                End Select
            End If
            currentColumnIndex += 1
            Dim newOwner As Owner = Me.GetOwnerAtLogicalColumn(currentColumnIndex)
            Dim newDate As Date = Me.GetDateAtLogicalColumn(currentColumnIndex)
            ' Whole-day distance to the new column's date. Example: end on Tuesday and new column
            ' Wednesday gives 1. Moving to another owner on the same date gives 0, so only the
            ' active owner changes.
            Dim days As Integer = newDate.Subtract(dateToFind).Days

            If Me._groupingStyle <> DayViewGroupingStyle.NoGrouping AndAlso newOwner IsNot currentActiveOwner Then
                Me.ActiveOwner = newOwner
            End If

            Me.EnsureColumnInView(newDate, Me.ActiveOwner, False)
            ' Runs after the column is brought into view and before the range is cloned and
            ' offset.
            Me.VerifyAllDaysInSelectedTimeSlotRangeVisible()

            Dim newDateRange As SelectedTimeSlotRange = Me.selectedTimeSlotRangeValue.Clone
            newDateRange.OffsetStartAndEndDates(days)
            ' The events fire only when the offset actually moved the range. A zero-day move still
            ' returns True without firing them.
            If newDateRange.StartDateTime <> Me.selectedTimeSlotRangeValue.StartDateTime OrElse newDateRange.EndDateTime <> Me.selectedTimeSlotRangeValue.EndDateTime Then
                Dim e As BeforeTimeSlotSelectionChangedEventArgs = New BeforeTimeSlotSelectionChangedEventArgs(Me.selectedTimeSlotRangeValue, newDateRange)
                Me.FireEvent(DayViewEventIds.BeforeTimeSlotSelectionChanged, e)
                If Not e.Cancel Then
                    ' The pivot offset is computed from the old range before it is replaced, so it
                    ' matches the days the range moved.
                    Dim delta As TimeSpan = newDateRange.StartDateTime.Date - Me.selectedTimeSlotRangeValue.StartDateTime.Date
                    If delta.Days <> 0 AndAlso Me.timeSlotPivot IsNot Nothing Then
                        Me.timeSlotPivot.OffsetTimeSlot(delta.Days)
                    End If
                    Me.selectedTimeSlotRangeValue = newDateRange

                    Me.FireEvent(DayViewEventIds.AfterTimeSlotSelectionChanged, New EventArgs)
                Else
                    Return False
                End If
            End If
            ' Repaints after any change, including an owner switch with an unchanged range, unless
            ' initializing or updating.
            Me.ControlUIElement.DirtyChildElements()
            If Not Me.IsInitializing AndAlso Not Me.IsUpdating Then
                Me.Update()
            End If
            Return True
        End Function

    End Class
End Namespace
