Namespace Infragistics.Win.UltraWinSchedule

	''' <summary>
	''' A type-safe enumerator class for within the <see cref="VariancesCollection"/>.
	''' </summary>
	''' <seealso cref="VariancesCollection.GetEnumerator"/>
	Public Class VariancesEnumerator
		Inherits Infragistics.Shared.DisposableObjectEnumeratorBase

		''' <summary>
		''' Initializes a new instance of the <see cref="VariancesEnumerator"/> class.
		''' </summary>
		''' <param name="variances">The <see cref="VariancesCollection"/> to be enumerated.</param>
		Friend Sub New(ByVal variances As VariancesCollection)
			MyBase.New(variances)
		End Sub

		''' <summary>
		''' returns the current <see cref="Appointment"/>.
		''' </summary>
		Public Shadows ReadOnly Property Current() As Appointment
			Get
				' A typed view of the base Current. The cast assumes every item is an Appointment,
				' and every add path and the deserialization constructor only insert Appointments.
				Return CType(CType(Me, IEnumerator).Current, Appointment)
			End Get
		End Property
	End Class
End Namespace
