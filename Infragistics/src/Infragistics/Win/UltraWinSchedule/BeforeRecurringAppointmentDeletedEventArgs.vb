Namespace Infragistics.Win.UltraWinSchedule
	''' <summary>
	''' Event arguments object for the BeforeRecurringAppointmentDeleted event
	''' </summary>
	Public Class BeforeRecurringAppointmentDeletedEventArgs
		Inherits CancelableAppointmentEventArgs

		''' <summary>Initializes a new instance of the <see cref="BeforeRecurringAppointmentDeletedEventArgs"/> class.</summary>
		''' <param name="appointment">The <see cref="Appointment"/>.</param>
		''' <param name="recurrenceEditType">The <see cref="RecurrenceEditType"/></param>
		Public Sub New(ByVal appointment As Appointment, ByVal recurrenceEditType As RecurrenceEditType)
			MyBase.New(appointment)

			' Only an appointment that belongs to a recurring series is accepted. Recurrence below
			' relies on this because it reads RecurringAppointmentRoot without a null check. The
			' check runs after the base constructor has already stored the appointment.
			If appointment Is Nothing OrElse appointment.RecurringAppointmentRoot Is Nothing Then
				Throw New Exception(SR.GetString("RecurrenceEditTypeDialog_Exception_InvalidAppointment"))
			End If

			Me._recurrenceEditType = recurrenceEditType
		End Sub

		''' <summary>
		''' Gets and sets the <b>RecurrenceEditType</b>.  This is the edit action that will be applied to the appointment.
		''' The setting defaults to UserSelect.
		''' </summary>
		''' <value>The <see cref="RecurrenceEditType" /> value of the event.</value>
		Public Property RecurrenceEditType() As RecurrenceEditType
			Get
				Return _recurrenceEditType
			End Get
			Set(ByVal value As RecurrenceEditType)
				_recurrenceEditType = value
			End Set
		End Property

		''' <summary>
		''' Gets a reference to the recurrence of the RecurringAppointmentRoot.
		''' </summary>
		Public ReadOnly Property Recurrence() As AppointmentRecurrence
			Get
				' This is the series' recurrence, read through the root. The appointment's own
				' Recurrence is not used.
				Return Me.Appointment.RecurringAppointmentRoot.Recurrence
			End Get
		End Property

		''' <summary>
		''' UserSelect is the default. A handler may replace it to choose the edit action applied to
		''' the deletion.
		''' </summary>
		Private _recurrenceEditType As RecurrenceEditType = Infragistics.Win.UltraWinSchedule.RecurrenceEditType.UserSelect
	End Class
End Namespace
