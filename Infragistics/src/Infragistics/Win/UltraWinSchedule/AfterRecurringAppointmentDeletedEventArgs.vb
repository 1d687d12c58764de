Namespace Infragistics.Win.UltraWinSchedule
	''' <summary>
	''' Event arguments object for the AfterRecurringAppointmentDeleted event.
	''' </summary>
	Public Class AfterRecurringAppointmentDeletedEventArgs

		Inherits AppointmentEventArgs


		''' <summary>
		''' Initializes a new instance of the <see cref="AfterRecurringAppointmentDeletedEventArgs" /> class.
		''' </summary>
		''' <param name="appointment">The <see cref="Appointment"/> being associated with the event.</param>
		''' <param name="isVariance">Boolean value to indicate if the event is a Variance.</param>
		''' <param name="isRecurringAppointmentRoot">Boolean value to indicate if the event is the RecurringAppointmentRoot.</param>
		Public Sub New(ByVal appointment As Appointment, ByVal isVariance As Boolean, ByVal isRecurringAppointmentRoot As Boolean)
			' Both flags are stored as the caller passes them. Nothing checks them against the
			' appointment's RecurringAppointmentRoot or Recurrence.
			MyBase.New(appointment)
			Me._isVariance = isVariance
			Me._isRecurringAppointmentRoot = isRecurringAppointmentRoot
		End Sub

		''' <summary>
		''' Boolean value indicating whether the event is a Variance.
		''' </summary>
		Public ReadOnly Property IsVariance() As Boolean
			Get
				Return Me._isVariance
			End Get
		End Property

		''' <summary>
		''' Boolean value indicating whether the event is the RecurringAppointmentRoot.
		''' </summary>
		Public ReadOnly Property IsRecurringAppointmentRoot() As Boolean
			Get
				Return Me._isRecurringAppointmentRoot
			End Get
		End Property

		Private _isVariance As Boolean = False
		Private _isRecurringAppointmentRoot As Boolean = False
	End Class
End Namespace
