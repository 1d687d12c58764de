Namespace Infragistics.Win.UltraWinSchedule.MonthViewMulti

	''' <summary>
	''' Maps a keystroke to a specific MonthViewMultiAction.
	''' </summary>
	''' <seealso cref="MonthViewMultiAction"/>
	Public Class KeyActionMapping

		Inherits KeyActionMappingBase

		''' <summary>
		''' Initializes a new KeyActionMapping instance.
		''' </summary>
		''' <param name="keyCode">The key code to map to the specified action.</param>
		''' <param name="actionCode">The action to perform.</param>
		''' <param name="stateDisallowed">The state in which this mapping does NOT apply. Specify 'None' if you don't want to impose any restrictions.</param>
		''' <param name="stateRequired">The state in which this mapping applies to. Specify 'None' if you don't want to impose any restrictions.</param>
		''' <param name="specialKeysDisallowed">The special keys that must not be pressed in combination with the specified keycode.  Specify 'None' if you don't want to impose any restrictions.</param>
		''' <param name="specialKeysRequired">The special keys that must be pressed in combination with the specified keycode.  Specify 'None' if you don't want to impose any restrictions.</param>
		''' <seealso cref="System.Windows.Forms.Keys"/>
		''' <seealso cref="SpecialKeys"/>
		Public Sub New(ByVal keyCode As System.Windows.Forms.Keys, ByVal actionCode As MonthViewMultiAction, ByVal stateDisallowed As MonthViewMultiState, ByVal stateRequired As MonthViewMultiState, ByVal specialKeysDisallowed As SpecialKeys, ByVal specialKeysRequired As SpecialKeys)
			' All arguments are forwarded unchanged and in the same order to the base mapping.
			MyBase.New(keyCode, actionCode, stateDisallowed, stateRequired, specialKeysDisallowed, specialKeysRequired)
		End Sub

		''' <summary>
		''' This shadows the base property with a MonthViewMultiAction-typed view. The base stores
		''' the value, and CType does not check that it is a defined member.
		''' </summary>
		Public Overloads Property ActionCode() As MonthViewMultiAction
			Get
				Return CType(MyBase.ActionCode, MonthViewMultiAction)
			End Get
			Set(ByVal Value As MonthViewMultiAction)
				MyBase.ActionCode = Value
			End Set
		End Property 'ActionCode

		''' <summary>
		''' Typed view of the base value. Reading it through the base returns the same value,
		''' untyped.
		''' </summary>
		Public Overloads Property StateDisallowed() As MonthViewMultiState
			Get
				Return CType(MyBase.StateDisallowed, MonthViewMultiState)
			End Get
			Set(ByVal Value As MonthViewMultiState)
				MyBase.StateDisallowed = Value
			End Set
		End Property 'StateDisallowed

		''' <summary>
		''' Typed view of the base value. As with StateDisallowed, the cast does not validate the
		''' value.
		''' </summary>
		Public Overloads Property StateRequired() As MonthViewMultiState
			Get
				Return CType(MyBase.StateRequired, MonthViewMultiState)
			End Get
			Set(ByVal Value As MonthViewMultiState)
				MyBase.StateRequired = Value
			End Set
		End Property 'StateRequired
	End Class

End Namespace
