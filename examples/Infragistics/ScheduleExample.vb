' Example of the control suite's schedule family (Infragistics): an UltraCalendarInfo with owners, appointments (one of them
' recurring), a holiday and a note, shown by the month, multi-month, week and day views and the calendar combo.
' Run: xvfb-run -a mono bin/Debug/net48/Infragistics.Example.exe Schedule [--close]
Imports Infragistics.Win.UltraWinSchedule

Namespace InfragisticsExample

    Public Module ScheduleExample

        ''' <summary>The calendar the example's views share: two owners and a week of activities from today.</summary>
        Public Function BuildCalendarInfo() As UltraCalendarInfo
            Dim info As New UltraCalendarInfo()
            Dim today As DateTime = DateTime.Today
            Dim anna As Owner = info.Owners.Add("anna", "Anna")
            Dim ben As Owner = info.Owners.Add("ben", "Ben")

            Dim meeting As Appointment = info.Appointments.Add(today.AddHours(9), today.AddHours(10), "Team meeting")
            meeting.Location = "Room 1"
            meeting.Owner = anna

            Dim lunch As Appointment = info.Appointments.Add(today.AddDays(1).AddHours(12), today.AddDays(1).AddHours(13), "Lunch")
            lunch.Owner = ben

            Dim trip As Appointment = info.Appointments.Add(today.AddDays(2), today.AddDays(4), "Trip")
            trip.AllDayEvent = True

            ' A stand-up every weekday for two weeks.
            Dim standUp As Appointment = info.Appointments.Add(today.AddHours(8.5), today.AddHours(8.75), "Stand-up")
            Dim recurrence As New AppointmentRecurrence()
            recurrence.PatternFrequency = RecurrencePatternFrequency.Weekly
            recurrence.PatternDaysOfWeek = RecurrencePatternDaysOfWeek.AllWeekdays
            recurrence.RangeLimit = RecurrenceRangeLimit.LimitByNumberOfOccurrences
            recurrence.RangeMaxOccurrences = 10
            standUp.Recurrence = recurrence

            info.Holidays.Add(today.AddDays(5), "Founders' day")
            info.Notes.Add(today, "Bring the slides")
            info.ActiveDay = info.GetDay(today, True)
            Return info
        End Function

        Public Function BuildForm() As Form
            Dim form As New Form()
            form.Text = "Infragistics schedule family"
            form.ClientSize = New Size(980, 640)

            Dim info As UltraCalendarInfo = BuildCalendarInfo()

            Dim combo As New UltraCalendarCombo()
            combo.CalendarInfo = info
            combo.Location = New Point(10, 10)
            combo.Size = New Size(180, 22)
            form.Controls.Add(combo)

            Dim multi As New UltraMonthViewMulti()
            multi.CalendarInfo = info
            multi.MonthDimensions = New Size(1, 2)
            multi.Location = New Point(10, 40)
            multi.Size = New Size(200, 360)
            form.Controls.Add(multi)

            Dim month As New UltraMonthViewSingle()
            month.CalendarInfo = info
            month.Location = New Point(220, 10)
            month.Size = New Size(370, 300)
            form.Controls.Add(month)

            Dim week As New UltraWeekView()
            week.CalendarInfo = info
            week.Location = New Point(600, 10)
            week.Size = New Size(370, 300)
            form.Controls.Add(week)

            Dim day As New UltraDayView()
            day.CalendarInfo = info
            day.Location = New Point(220, 320)
            day.Size = New Size(750, 310)
            form.Controls.Add(day)

            ' The day view follows the day picked in the multi-month view.
            AddHandler info.AfterActiveDayChanged, Sub(s, e) form.Text = "Infragistics schedule family - " & info.ActiveDay.Date.ToString("D")
            Return form
        End Function

    End Module

End Namespace
