' Event data holding one week view action, set once in the constructor and exposed read-only
' through Action.
Namespace Infragistics.Win.UltraWinSchedule

	Public Class AfterWeekViewPerformActionEventArgs
		Inherits System.EventArgs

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
