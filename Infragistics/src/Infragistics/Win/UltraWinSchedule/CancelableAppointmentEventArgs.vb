' Pairs an Appointment with the Cancel flag inherited from CancelEventArgs, so event handlers can
' cancel the pending action.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinSchedule
	Public Class CancelableAppointmentEventArgs
		Inherits CancelEventArgs

		Public Sub New(ByVal appointment As Appointment)
			Me._appointment = appointment
		End Sub 'New

		Public ReadOnly Property Appointment() As Appointment
			Get
				Return Me._appointment
			End Get
		End Property

		''' <summary>
		''' Set only in the constructor, and a Nothing appointment is stored as given.
		''' </summary>
		Private _appointment As Appointment = Nothing
	End Class
End Namespace
