' Stand-in for further classes of the control vendor's schedule family that are not in the code base: the day
' view's group and day elements, the single month view's activity list and drag info, the reminder dialog.
' Written from their callers in UltraWinSchedule; only the members they use.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinSchedule.MonthViewSingle

    ''' <summary>Where an activity drag in a single month view or week view started and where it is now.</summary>
    Friend Class ActivityDragInfo

        Private ReadOnly _control As UltraMonthViewSingleBase
        Friend StartDragDate As DateTime
        Friend LastDragDate As DateTime
        Friend StartDateTime As DateTime
        Friend EndDateTime As DateTime

        Friend Sub New(ByVal control As UltraMonthViewSingleBase)
            Me._control = control
        End Sub

    End Class

    ''' <summary>The visible appointments, holidays and notes of a range of days, with the rules by which the
    ''' single month and week views lay them out (multi-day activities first, then by start).</summary>
    Public Class ActivitiesArrayList
        Inherits ArrayList
        Implements IComparer

        Private ReadOnly _calendarInfo As UltraCalendarInfo
        Private ReadOnly _firstDate As DateTime
        Private ReadOnly _lastDate As DateTime

        Friend Sub New(ByVal capacity As Integer, ByVal calendarInfo As UltraCalendarInfo, ByVal firstDate As DateTime, ByVal lastDate As DateTime)
            MyBase.New(Math.Max(0, capacity))
            Me._calendarInfo = calendarInfo
            Me._firstDate = firstDate.Date
            Me._lastDate = lastDate.Date
        End Sub

        Private Shared Function ActivityStart(ByVal activity As Object) As DateTime
            If TypeOf activity Is Appointment Then Return CType(activity, Appointment).StartDateTime
            If TypeOf activity Is Holiday Then Return CType(activity, Holiday).StartDate
            Return CType(activity, Note).Date
        End Function

        ''' <summary>The last moment of the activity (an appointment ending at midnight ends the day before).</summary>
        Private Shared Function ActivityEnd(ByVal activity As Object) As DateTime
            If TypeOf activity Is Appointment Then
                Dim appt As Appointment = CType(activity, Appointment)
                If appt.EndDateTime > appt.StartDateTime AndAlso appt.EndDateTime.TimeOfDay = TimeSpan.Zero Then Return appt.EndDateTime.AddTicks(-1)
                Return appt.EndDateTime
            End If
            If TypeOf activity Is Holiday Then Return CType(activity, Holiday).EndDate
            Return CType(activity, Note).Date
        End Function

        Friend Sub AddAppointments(ByVal appointments As AppointmentsSubsetCollection)
            For Each appt As Appointment In appointments
                If appt.VisibleResolved Then Me.Add(appt)
            Next
        End Sub

        Friend Sub AddHolidays(ByVal holidays As HolidaysSubsetCollection)
            For Each h As Holiday In holidays
                Me.Add(h)
            Next
        End Sub

        Friend Sub AddNotes(ByVal notes As NotesSubsetCollection)
            For Each n As Note In notes
                If n.VisibleResolved Then Me.Add(n)
            Next
        End Sub

        ''' <summary>An activity spans several days (holidays and all day appointments count as multi-day).</summary>
        Friend Function IsMultiDay(ByVal activity As Object) As Boolean
            If TypeOf activity Is Holiday Then Return True
            If TypeOf activity Is Note Then Return False
            Dim appt As Appointment = CType(activity, Appointment)
            Return appt.AllDayEvent OrElse ActivityEnd(activity).Date > appt.StartDateTime.Date
        End Function

        Friend Function IsStartDate(ByVal activity As Object, ByVal [date] As DateTime) As Boolean
            Return ActivityStart(activity).Date = [date].Date
        End Function

        Friend Function IsEndDate(ByVal activity As Object, ByVal [date] As DateTime) As Boolean
            Return ActivityEnd(activity).Date = [date].Date
        End Function

        ''' <summary>The activities on the date: those starting on it, and (when asked, as at the first day of a row
        ''' or on a Sunday after a Saturday) those that began before and go on through it. Nothing when none.</summary>
        Friend Function GetActivitiesForDate(ByVal [date] As DateTime, ByVal startingOnDateOnly As Boolean, ByVal includeContinuing As Boolean) As ArrayList
            Dim d As DateTime = [date].Date
            Dim result As ArrayList = Nothing
            For Each activity As Object In Me
                Dim s As DateTime = ActivityStart(activity).Date
                Dim e As DateTime = ActivityEnd(activity).Date
                If d < s OrElse d > e Then Continue For
                If s <> d AndAlso startingOnDateOnly AndAlso Not includeContinuing Then Continue For
                If result Is Nothing Then result = New ArrayList()
                result.Add(activity)
            Next
            Return result
        End Function

        ''' <summary>How many of the visible days, from the date on, the activity covers.</summary>
        Friend Function GetNumberOfVisibleDaysActivitySpans(ByVal activity As Object, ByVal [date] As DateTime) As Integer
            Dim last As DateTime = ActivityEnd(activity).Date
            If last > Me._lastDate Then last = Me._lastDate
            Return Math.Max(1, CInt(last.Subtract([date].Date).TotalDays) + 1)
        End Function

        ''' <summary>The height of an activity's element: a line of the control's font plus padding.</summary>
        Friend Function GetActivityHeight(ByVal control As UltraMonthViewSingleBase, ByVal activity As Object) As Integer
            Return control.Font.Height + 2 * control.GetDefaultPaddingConst()
        End Function

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim mx As Boolean = Me.IsMultiDay(x)
            Dim my As Boolean = Me.IsMultiDay(y)
            If mx <> my Then Return If(mx, -1, 1)
            Dim r As Integer = ActivityStart(x).CompareTo(ActivityStart(y))
            If r <> 0 Then Return r
            Return ActivityEnd(y).CompareTo(ActivityEnd(x))
        End Function

    End Class

End Namespace

Namespace Infragistics.Win.UltraWinSchedule

    ''' <summary>The reminder window: the appointments whose reminders are due, to dismiss or snooze.</summary>
    Public Class ReminderDialog
        Inherits Form

        Private ReadOnly _calendarInfo As UltraCalendarInfo
        Private ReadOnly _label As Label
        Private ReadOnly _list As ListView
        Private ReadOnly _dismiss As New Button()

        Friend Sub New(ByVal calendarInfo As UltraCalendarInfo)
            Me.New(calendarInfo, New Label(), New ListView())
        End Sub

        Friend Sub New(ByVal calendarInfo As UltraCalendarInfo, ByVal label As Label, ByVal list As ListView)
            Me._calendarInfo = calendarInfo
            Me._label = label
            Me._list = list
            Me.Text = "Reminders"
            Me.ClientSize = New Size(360, 220)
            Me.ShowInTaskbar = False
            Me._label.Dock = DockStyle.Top
            Me._list.Dock = DockStyle.Fill
            Me._list.View = View.Details
            Me._list.FullRowSelect = True
            Me._list.Columns.Add("Subject", 200)
            Me._list.Columns.Add("Due", 140)
            Me._dismiss.Text = "Dismiss"
            Me._dismiss.Dock = DockStyle.Bottom
            AddHandler Me._dismiss.Click, AddressOf Me.OnDismiss
            Me.Controls.Add(Me._list)
            Me.Controls.Add(Me._label)
            Me.Controls.Add(Me._dismiss)
        End Sub

        ''' <summary>Lists the appointment (once) among the due reminders.</summary>
        Friend Sub AddAppointmentReminder(ByVal appointment As Appointment)
            For Each item As ListViewItem In Me._list.Items
                If item.Tag Is appointment Then Return
            Next
            Dim newItem As New ListViewItem(appointment.Subject)
            newItem.SubItems.Add(appointment.StartDateTime.ToString("g"))
            newItem.Tag = appointment
            Me._list.Items.Add(newItem)
            Me._label.Text = String.Format("{0} reminder(s)", Me._list.Items.Count)
        End Sub

        ''' <summary>Turns off the reminders of the selected appointments (all of them when none is selected).</summary>
        Private Sub OnDismiss(ByVal sender As Object, ByVal e As EventArgs)
            Dim items As New ArrayList()
            If Me._list.SelectedItems.Count > 0 Then items.AddRange(Me._list.SelectedItems) Else items.AddRange(Me._list.Items)
            For Each item As ListViewItem In items
                CType(item.Tag, Appointment).Reminder.Enabled = False
                Me._list.Items.Remove(item)
            Next
            If Me._list.Items.Count = 0 Then Me.Hide()
        End Sub

    End Class

End Namespace
