' Stand-in for UltraWinSchedule's AppointmentDialog, whose form is not in the code base: the window
' UltraCalendarInfo.DisplayAppointmentDialog opens to edit an appointment (subject, location, start, end, all day,
' description). Written from the callers in UltraCalendarInfo.Members.vb: New(calendarInfo, appointment, isExisting), the
' time format of its time lists, and Show.
Namespace Infragistics.Win.UltraWinSchedule

    Public Class AppointmentDialog
        Inherits Form

        ''' <summary>The format of the times the dialog lists (and UltraCalendarInfo fills its time lists with).</summary>
        Friend Const TimeFormatString As String = "t"

        Private ReadOnly _calendarInfo As UltraCalendarInfo
        Private ReadOnly _appointment As Appointment
        Private ReadOnly _isExisting As Boolean

        Private ReadOnly _subject As New TextBox()
        Private ReadOnly _location As New TextBox()
        Private ReadOnly _startDate As New DateTimePicker()
        Private ReadOnly _startTime As New ComboBox()
        Private ReadOnly _endDate As New DateTimePicker()
        Private ReadOnly _endTime As New ComboBox()
        Private ReadOnly _allDay As New CheckBox()
        Private ReadOnly _description As New TextBox()
        Private ReadOnly _save As New Button()
        Private ReadOnly _delete As New Button()
        Private ReadOnly _cancel As New Button()

        ''' <summary>A dialog for appointment; isExisting when it is already in the calendar's appointments.</summary>
        Friend Sub New(ByVal calendarInfo As UltraCalendarInfo, ByVal appointment As Appointment, ByVal isExisting As Boolean)
            If appointment Is Nothing Then Throw New ArgumentNullException("appointment")
            Me._calendarInfo = calendarInfo
            Me._appointment = appointment
            Me._isExisting = isExisting
            Me.BuildLayout()
            Me.LoadValues()
        End Sub

        ''' <summary>The appointment the dialog edits.</summary>
        Public ReadOnly Property Appointment() As Appointment
            Get
                Return Me._appointment
            End Get
        End Property

        Private Sub BuildLayout()
            Me.Text = "Untitled - Appointment"
            Me.ClientSize = New Size(440, 300)
            Me.FormBorderStyle = FormBorderStyle.Sizable
            Me.StartPosition = FormStartPosition.CenterParent
            Me.ShowInTaskbar = False
            Me.MinimizeBox = False

            Dim times As New ArrayList()
            UltraCalendarInfo.PopulateListWithAppointmentTimes(Me._calendarInfo, times)
            For Each t As Object In times
                Me._startTime.Items.Add(t)
                Me._endTime.Items.Add(t)
            Next
            Me._startDate.Format = DateTimePickerFormat.Short
            Me._endDate.Format = DateTimePickerFormat.Short

            Dim y As Integer = 10
            Me.AddRow("Subject:", Me._subject, y, 320) : y += 28
            Me.AddRow("Location:", Me._location, y, 320) : y += 28
            Me.AddRow("Start:", Me._startDate, y, 110) : Me.Place(Me._startTime, 220, y, 90)
            Me.Place(Me._allDay, 320, y, 100) : Me._allDay.Text = "All day event" : y += 28
            Me.AddRow("End:", Me._endDate, y, 110) : Me.Place(Me._endTime, 220, y, 90) : y += 32
            Me._description.Multiline = True
            Me._description.ScrollBars = ScrollBars.Vertical
            Me.Place(Me._description, 10, y, 420) : Me._description.Height = 300 - y - 44
            Me._description.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom

            Me._save.Text = "Save && Close"
            Me._delete.Text = "Delete"
            Me._cancel.Text = "Cancel"
            Me.Place(Me._save, 190, 266, 90)
            Me.Place(Me._delete, 285, 266, 70)
            Me.Place(Me._cancel, 360, 266, 70)
            For Each b As Button In New Button() {Me._save, Me._delete, Me._cancel}
                b.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
            Next
            Me._delete.Enabled = Me._isExisting
            Me.AcceptButton = Me._save
            Me.CancelButton = Me._cancel

            AddHandler Me._save.Click, AddressOf Me.OnSaveClick
            AddHandler Me._delete.Click, AddressOf Me.OnDeleteClick
            AddHandler Me._cancel.Click, AddressOf Me.OnCancelClick
            AddHandler Me._allDay.CheckedChanged, AddressOf Me.OnAllDayChanged
        End Sub

        Private Sub AddRow(ByVal caption As String, ByVal editor As Control, ByVal y As Integer, ByVal width As Integer)
            Dim label As New Label()
            label.Text = caption
            label.AutoSize = True
            Me.Place(label, 10, y + 3, 80)
            Me.Place(editor, 100, y, width)
        End Sub

        Private Sub Place(ByVal c As Control, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer)
            c.Location = New Point(x, y)
            c.Width = width
            Me.Controls.Add(c)
        End Sub

        Private Sub LoadValues()
            Me._subject.Text = Me._appointment.Subject
            Me._location.Text = Me._appointment.Location
            Me._description.Text = Me._appointment.Description
            Me._allDay.Checked = Me._appointment.AllDayEvent
            Me._startDate.Value = Me.ClampToPicker(Me._appointment.StartDateTime.Date)
            Me._startTime.Text = Me._appointment.StartDateTime.ToString(TimeFormatString)
            Dim endValue As DateTime = Me._appointment.EndDateTime
            ' An all day event ends at the start of the day after its last day; the dialog shows the last day.
            If Me._appointment.AllDayEvent AndAlso endValue.TimeOfDay = TimeSpan.Zero AndAlso endValue > Me._appointment.StartDateTime Then endValue = endValue.AddDays(-1)
            Me._endDate.Value = Me.ClampToPicker(endValue.Date)
            Me._endTime.Text = Me._appointment.EndDateTime.ToString(TimeFormatString)
            Me.OnAllDayChanged(Me, EventArgs.Empty)
            If Not String.IsNullOrEmpty(Me._appointment.Subject) Then Me.Text = Me._appointment.Subject & " - Appointment"
        End Sub

        Private Function ClampToPicker(ByVal value As DateTime) As DateTime
            If value < DateTimePicker.MinimumDateTime Then Return DateTimePicker.MinimumDateTime
            If value > DateTimePicker.MaximumDateTime Then Return DateTimePicker.MaximumDateTime
            Return value
        End Function

        Private Sub OnAllDayChanged(ByVal sender As Object, ByVal e As EventArgs)
            Me._startTime.Enabled = Not Me._allDay.Checked
            Me._endTime.Enabled = Not Me._allDay.Checked
        End Sub

        Private Shared Function ParseTime(ByVal text As String, ByVal fallback As TimeSpan) As TimeSpan
            Dim value As DateTime
            If DateTime.TryParse(text, value) Then Return value.TimeOfDay
            Return fallback
        End Function

        ''' <summary>Writes the dialog's values into the appointment (adding it to the calendar when it is new).</summary>
        Friend Function ApplyValues() As Boolean
            Dim start As DateTime
            Dim [end] As DateTime
            If Me._allDay.Checked Then
                start = Me._startDate.Value.Date
                [end] = Me._endDate.Value.Date.AddDays(1)
            Else
                start = Me._startDate.Value.Date.Add(ParseTime(Me._startTime.Text, Me._appointment.StartDateTime.TimeOfDay))
                [end] = Me._endDate.Value.Date.Add(ParseTime(Me._endTime.Text, Me._appointment.EndDateTime.TimeOfDay))
            End If
            If [end] < start Then
                MessageBox.Show(Me, "The end time you entered occurs before the start time.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
            Me._appointment.Subject = Me._subject.Text
            Me._appointment.Location = Me._location.Text
            Me._appointment.Description = Me._description.Text
            Me._appointment.AllDayEvent = Me._allDay.Checked
            Me._appointment.StartDateTime = start
            Me._appointment.EndDateTime = [end]
            If Me._calendarInfo IsNot Nothing AndAlso Not Me._calendarInfo.Appointments.Contains(Me._appointment) AndAlso Not Me._appointment.IsOccurrence Then
                Me._calendarInfo.Appointments.Add(Me._appointment)
            End If
            Return True
        End Function

        Private Sub OnSaveClick(ByVal sender As Object, ByVal e As EventArgs)
            If Me.ApplyValues() Then
                Me.DialogResult = DialogResult.OK
                Me.Close()
            End If
        End Sub

        Private Sub OnDeleteClick(ByVal sender As Object, ByVal e As EventArgs)
            If Me._calendarInfo IsNot Nothing AndAlso Me._calendarInfo.Appointments.Contains(Me._appointment) Then
                Me._calendarInfo.Appointments.Remove(Me._appointment)
            End If
            Me.DialogResult = DialogResult.Abort
            Me.Close()
        End Sub

        Private Sub OnCancelClick(ByVal sender As Object, ByVal e As EventArgs)
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        End Sub

        Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
            If Me._appointment.apptDialog Is Me Then Me._appointment.apptDialog = Nothing
            MyBase.OnFormClosed(e)
        End Sub

    End Class

End Namespace
