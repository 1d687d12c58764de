Namespace Infragistics.Win.UltraWinSchedule

	''' <summary>
	''' Event arguments object for the DisplayAppointmentRecurrenceDialog event.
	''' </summary>
	Public Class DisplayAppointmentRecurrenceDialogEventArgs
		Inherits CancelableAppointmentEventArgs

		''' <summary>
		''' Initializes a new instance of the <see cref="DisplayAppointmentRecurrenceDialogEventArgs"/> class.
		''' </summary>
		''' <param name="appointment">The <see cref="Appointment"/> associated with the event.</param>
		Public Sub New(ByVal appointment As Appointment)
			' With this overload AllowNoEndDate keeps its default of True.
			MyBase.New(appointment)
		End Sub

		''' <summary>
		''' Initializes a new instance of the <see cref="DisplayAppointmentRecurrenceDialogEventArgs"/> class.
		''' </summary>
		''' <param name="appointment">The <see cref="Appointment"/> associated with the event.</param>
		''' <param name="allowNoEndDate">Determines whether the user will see the "No End Date" option.</param>
		Public Sub New(ByVal appointment As Appointment, ByVal allowNoEndDate As Boolean)
			MyBase.New(appointment)
			Me._allowNoEndDate = allowNoEndDate
		End Sub

		''' <summary>
		''' If true, when the <see cref="AppointmentRecurrenceDialog"/> is brought up, the radio button marked as "No End Date" will be available.
		''' </summary>
		Public Property AllowNoEndDate() As Boolean
			Get
				Return Me._allowNoEndDate
			End Get
			Set(ByVal value As Boolean)
				Me._allowNoEndDate = value
			End Set
		End Property

		''' <summary>
		''' Gets a value indicating whether the <see cref="Appointment"/> specified will cause the <see cref="AppointmentRecurrenceDialog"/> to open in edit mode. 
		''' </summary>
		''' <remarks>
		''' <note type="note">If this value is false, the recurrence dialog will open in 'new' mode.</note>
		''' </remarks>
		Public ReadOnly Property IsExistingRecurrence() As Boolean
			Get
				' True when the appointment carries its own Recurrence or points to a recurring
				' root. Otherwise the dialog opens in new mode. The appointment must not be
				' Nothing, because neither constructor checks it.
				Return Not Me.Appointment.Recurrence Is Nothing OrElse Not Me.Appointment.RecurringAppointmentRoot Is Nothing
			End Get
		End Property

		''' <summary>
		''' True by default, so the "No End Date" option is offered unless a caller turns it off.
		''' </summary>
		Private _allowNoEndDate As Boolean = True

	End Class
End Namespace
