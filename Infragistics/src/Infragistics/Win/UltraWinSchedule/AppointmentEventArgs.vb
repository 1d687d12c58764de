Namespace Infragistics.Win.UltraWinSchedule
	''' <summary>
	''' Event arguments object for events associated with an <see cref="Appointment"/>.
	''' </summary>
	Public Class AppointmentEventArgs
		Inherits EventArgs

		''' <summary>
		''' Initializes a new instance of the <see cref="AppointmentEventArgs"/> class.
		''' </summary>
		''' <param name="appointment">The <see cref="Appointment"/> associated with the event.</param>
		Public Sub New(ByVal appointment As Appointment)
			' The appointment is stored as given, including Nothing. This class does not check it.
			Me._appointment = appointment
		End Sub

		''' <summary>
		''' Gets the <see cref="Appointment"/> associated with the event.
		''' </summary>
		Public ReadOnly Property Appointment() As Appointment
			Get
				Return Me._appointment
			End Get
		End Property

		Private _appointment As Appointment = Nothing
	End Class
End Namespace
