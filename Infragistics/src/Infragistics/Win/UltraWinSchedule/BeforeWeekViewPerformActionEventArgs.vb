' Cancelable event data holding one week view action: a handler may set the inherited Cancel flag,
' while Action stays fixed from construction.
Namespace Infragistics.Win.UltraWinSchedule

	Public Class BeforeWeekViewPerformActionEventArgs
		Inherits System.ComponentModel.CancelEventArgs

		Private actionValue As WeekView.UltraWeekViewAction


		Public Sub New(ByVal action As WeekView.UltraWeekViewAction)
			MyBase.New()

			Me.actionValue = action
		End Sub


		Public ReadOnly Property Action() As WeekView.UltraWeekViewAction
			Get
				Return Me.actionValue
			End Get
		End Property

	End Class

End Namespace
