' Defines the calendar combo's default keyboard behaviour as a table of key-to-action mappings.
' Each mapping is gated by required and disallowed CalendarComboState flags and by required and
' disallowed modifier keys. KeyActionMapping wraps the base mapping with typed action and state
' properties. KeyActionMappings fills the collection in LoadDefaultMappings and builds a parallel
' action-state table in CreateActionStateMappingsCollection that must stay in step with it.
' IsActionAllowed answers the same question for an action on its own, through a fixed Select Case
' over the state bits.
Imports Infragistics.Shared
Imports System.Runtime.InteropServices

Namespace Infragistics.Win.UltraWinSchedule.CalendarCombo

	''' <summary>
	''' Represents a class used to map a key to a <see cref="CalendarComboAction"></see>
	''' </summary>
	Public Class KeyActionMapping
		Inherits KeyActionMappingBase

		''' <summary>
		''' Takes the disallowed state before the required state, and the disallowed modifiers
		''' before the required ones. IsAllowed below uses the opposite order (required, then
		''' disallowed), so check argument positions when copying flag sets between the two.
		''' </summary>
		Public Sub New( _
		   ByVal keyCode As System.Windows.Forms.Keys, _
		   ByVal actionCode As CalendarComboAction, _
		   ByVal stateDisallowed As CalendarComboState, _
		   ByVal stateRequired As CalendarComboState, _
		   ByVal specialKeysDisallowed As SpecialKeys, _
		   ByVal specialKeysRequired As SpecialKeys)
			' Passes all six values through unchanged; the typed properties below read them back
			' through the base and convert them to the combo's enums.
			MyBase.New(keyCode, actionCode, stateDisallowed, stateRequired, specialKeysDisallowed, specialKeysRequired)
		End Sub

		''' <summary>
		''' Shadows the base ActionCode so callers get a CalendarComboAction without casting. Getter
		''' and setter both go through MyBase.ActionCode, so the typed and base views read and write
		''' the same value.
		''' </summary>
		Public Shadows Property ActionCode() As CalendarComboAction
			Get
				Return CType(MyBase.ActionCode, CalendarComboAction)
			End Get
			Set(ByVal value As CalendarComboAction)
				MyBase.ActionCode = value
			End Set
		End Property

        ''' <summary>
        ''' StateDisallowed and StateRequired are likewise typed as CalendarComboState. Each is a
        ''' bit set, so several flags are combined with Or, as in the defaults below.
        ''' </summary>
        Public Shadows Property StateDisallowed() As CalendarComboState
            Get
                Return CType(MyBase.StateDisallowed, CalendarComboState)
            End Get
            Set(ByVal value As CalendarComboState)
                MyBase.StateDisallowed = value
            End Set
        End Property

        Public Shadows Property StateRequired() As CalendarComboState
            Get
                Return CType(MyBase.StateRequired, CalendarComboState)
            End Get
            Set(ByVal value As CalendarComboState)
                MyBase.StateRequired = value
            End Set
        End Property

	End Class

	''' <summary>
	''' KeyActionMappingsBase derived class used to describe the mapping between keys and actions.
	''' </summary>
	Public Class KeyActionMappings
		Inherits KeyActionMappingsBase

		''' <summary>
		''' Creates a new KeyActionMappings collection
		''' </summary>
		Public Sub New()
			' Passes the number of members defined in CalendarComboAction to the base constructor.
			' Enum.GetValues counts them at run time, so the figure follows the enum when actions
			' are added or removed, and members that share a value are each counted.
			MyBase.New(System.Enum.GetValues(GetType(CalendarComboAction)).Length)
		End Sub

		''' <summary>
		''' Loads the default key to action mapping collection
		''' </summary>
		Public Overrides Sub LoadDefaultMappings()
			' Most navigation keys come in pairs split by modifiers: the plain entry disallows
			' every modifier, and its partner disallows Alt and Ctrl and requires Shift. So Left
			' gives PreviousDayKeepSelection and Shift+Left gives PreviousDay. Ctrl+Home and
			' Ctrl+End (Alt and Shift disallowed) reach the month's first or last day, but not
			' while ActiveDayIsFirstVisibleDayInMonth or ActiveDayIsLastVisibleDayInMonth is set.
			' Alt+PageUp/PageDown give the KeepSelection first or last visible day, and Alt+Shift
			' gives the plain ones. All of these require ActiveDay, VisibleMonths and DroppedDown
			' and disallow MonthPopupDisplayed.
			Dim mappings() As KeyActionMapping = _
							 New KeyActionMapping() {New KeyActionMapping(Keys.Left, CalendarComboAction.PreviousDayKeepSelection, _
														 CalendarComboState.MonthPopupDisplayed, _
														 CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, _
														 SpecialKeys.All, _
														 SpecialKeys.None),
													 New KeyActionMapping(Keys.Left, CalendarComboAction.PreviousDay, _
														  CalendarComboState.MonthPopupDisplayed, _
														  CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, _
														  SpecialKeys.AltCtrl, _
														  SpecialKeys.Shift),
													 New KeyActionMapping(Keys.Right, CalendarComboAction.NextDayKeepSelection, _
														  CalendarComboState.MonthPopupDisplayed, _
														  CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, _
														  SpecialKeys.All, SpecialKeys.None),
													 New KeyActionMapping(Keys.Right, CalendarComboAction.NextDay, _
														  CalendarComboState.MonthPopupDisplayed, _
														  CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, _
														  SpecialKeys.AltCtrl, _
														  SpecialKeys.Shift),
													 New KeyActionMapping(Keys.Up, CalendarComboAction.SameDayInPreviousWeekKeepSelection, _
														  CalendarComboState.MonthPopupDisplayed, _
														  CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, _
														  SpecialKeys.All, _
														  SpecialKeys.None),
													 New KeyActionMapping(Keys.Up, CalendarComboAction.SameDayInPreviousWeek, _
														  CalendarComboState.MonthPopupDisplayed, _
														  CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, _
														  SpecialKeys.AltCtrl, _
														  SpecialKeys.Shift),
													 New KeyActionMapping(Keys.Down, CalendarComboAction.SameDayInNextWeekKeepSelection, _
														  CalendarComboState.MonthPopupDisplayed, _
														  CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, _
														  SpecialKeys.All, _
														  SpecialKeys.None),
													 New KeyActionMapping(Keys.Down, CalendarComboAction.SameDayInNextWeek, _
														  CalendarComboState.MonthPopupDisplayed, _
														  CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, _
														  SpecialKeys.AltCtrl, _
														  SpecialKeys.Shift),
													 New KeyActionMapping(Keys.Home, CalendarComboAction.FirstVisibleDayOfWeekKeepSelection, _
														  CalendarComboState.MonthPopupDisplayed, _
														  CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, _
														  SpecialKeys.All, _
														  SpecialKeys.None),
													 New KeyActionMapping(Keys.Home, CalendarComboAction.FirstVisibleDayOfWeek, _
														  CalendarComboState.MonthPopupDisplayed, _
														  CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, _
														  SpecialKeys.AltCtrl, _
														  SpecialKeys.Shift),
													 New KeyActionMapping(Keys.End, CalendarComboAction.LastVisibleDayOfWeekKeepSelection, _
														  CalendarComboState.MonthPopupDisplayed, _
														  CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, _
														  SpecialKeys.All, _
														  SpecialKeys.None),
													 New KeyActionMapping(Keys.End, CalendarComboAction.LastVisibleDayOfWeek, _
														  CalendarComboState.MonthPopupDisplayed, _
														  CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, _
														  SpecialKeys.AltCtrl, _
														  SpecialKeys.Shift),
													 New KeyActionMapping(Keys.Home, CalendarComboAction.FirstDayOfMonthKeepSelection, _
														  CalendarComboState.MonthPopupDisplayed Or CalendarComboState.ActiveDayIsFirstVisibleDayInMonth, _
														  CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, _
														  SpecialKeys.AltShift, _
														  SpecialKeys.Ctrl),
													 New KeyActionMapping(Keys.End, CalendarComboAction.LastDayOfMonthKeepSelection, _
														  CalendarComboState.MonthPopupDisplayed Or CalendarComboState.ActiveDayIsLastVisibleDayInMonth, _
														  CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, _
														  SpecialKeys.AltShift, _
														  SpecialKeys.Ctrl),
													 New KeyActionMapping(Keys.PageUp, CalendarComboAction.SameDayInPreviousMonthKeepSelection, _
														  CalendarComboState.MonthPopupDisplayed, _
														  CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, _
														  SpecialKeys.All, _
														  SpecialKeys.None),
													 New KeyActionMapping(Keys.PageUp, CalendarComboAction.SameDayInPreviousMonth, _
														  CalendarComboState.MonthPopupDisplayed, _
														  CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, _
														  SpecialKeys.AltCtrl, _
														  SpecialKeys.Shift),
													 New KeyActionMapping(Keys.PageDown, CalendarComboAction.SameDayInNextMonthKeepSelection, _
														  CalendarComboState.MonthPopupDisplayed, _
														  CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, _
														  SpecialKeys.All, _
														  SpecialKeys.None),
													 New KeyActionMapping(Keys.PageDown, CalendarComboAction.SameDayInNextMonth, _
														  CalendarComboState.MonthPopupDisplayed, _
														  CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, _
														  SpecialKeys.AltCtrl, _
														  SpecialKeys.Shift),
													 New KeyActionMapping(Keys.PageUp, CalendarComboAction.FirstVisibleDayKeepSelection, _
														  CalendarComboState.MonthPopupDisplayed, _
														  CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, _
														  SpecialKeys.ShiftCtrl, _
														  SpecialKeys.Alt),
													 New KeyActionMapping(Keys.PageUp, CalendarComboAction.FirstVisibleDay, _
														  CalendarComboState.MonthPopupDisplayed, _
														  CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, _
														  SpecialKeys.Ctrl, _
														  SpecialKeys.AltShift),
													 New KeyActionMapping(Keys.PageDown, CalendarComboAction.LastVisibleDayKeepSelection, _
														  CalendarComboState.MonthPopupDisplayed, _
														  CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, _
														  SpecialKeys.ShiftCtrl, _
														  SpecialKeys.Alt),
													 New KeyActionMapping(Keys.PageDown, CalendarComboAction.LastVisibleDay, _
														  CalendarComboState.MonthPopupDisplayed, _
														  CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, _
														  SpecialKeys.Ctrl, _
														  SpecialKeys.AltShift),
													 New KeyActionMapping(Keys.Tab, CalendarComboAction.CloseUp, _
														  CalendarComboState.MonthPopupDisplayed, _
														  CalendarComboState.DroppedDown, _
														  SpecialKeys.AltCtrl, _
														  SpecialKeys.None),
													 New KeyActionMapping(Keys.Tab, CalendarComboAction.PreviousControl, _
														  CalendarComboState.MonthPopupDisplayed Or CalendarComboState.DroppedDown, _
														  CalendarComboState.None, _
														  SpecialKeys.AltCtrl, _
														  SpecialKeys.Shift),
													 New KeyActionMapping(Keys.Tab, CalendarComboAction.NextControl, _
														  CalendarComboState.MonthPopupDisplayed Or CalendarComboState.DroppedDown, _
														  CalendarComboState.None, _
														  SpecialKeys.All, _
														  SpecialKeys.None),
													 New KeyActionMapping(Keys.Space, CalendarComboAction.ToggleDaySelection, _
														  CalendarComboState.MonthPopupDisplayed, _
														  CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, _
														  SpecialKeys.Alt, _
														  SpecialKeys.Ctrl),
													 New KeyActionMapping(Keys.Escape, CalendarComboAction.CloseMonthPopup, _
														  CalendarComboState.None, _
														  CalendarComboState.MonthPopupDisplayed, _
														  SpecialKeys.All, _
														  SpecialKeys.None),
													 New KeyActionMapping(Keys.Escape, CalendarComboAction.CancelCloseUp, _
														  CalendarComboState.MonthPopupDisplayed, _
														  CalendarComboState.DroppedDown, _
														  SpecialKeys.All, _
														  SpecialKeys.None),
													 New KeyActionMapping(Keys.Up, CalendarComboAction.SpinUp, _
														  CalendarComboState.DroppedDown, _
														  CalendarComboState.None, _
														  SpecialKeys.All, _
														  SpecialKeys.None),
													 New KeyActionMapping(Keys.Down, CalendarComboAction.SpinDown, _
														  CalendarComboState.DroppedDown, _
														  CalendarComboState.None, _
														  SpecialKeys.All, _
														  SpecialKeys.None),
													 New KeyActionMapping(Keys.Down, CalendarComboAction.ToggleDropDown, _
														  CalendarComboState.None, _
														  CalendarComboState.None, _
														  SpecialKeys.ShiftCtrl, _
														  SpecialKeys.Alt),
													 New KeyActionMapping(Keys.Up, CalendarComboAction.ToggleDropDown, _
														  CalendarComboState.None, _
														  CalendarComboState.None, _
														  SpecialKeys.ShiftCtrl, _
														  SpecialKeys.Alt),
													 New KeyActionMapping(Keys.Enter, CalendarComboAction.ToggleDaySelection, _
														  CalendarComboState.MonthPopupDisplayed Or CalendarComboState.AutoCloseUp, _
														  CalendarComboState.DroppedDown, _
														  SpecialKeys.All, _
														  SpecialKeys.None),
													 New KeyActionMapping(Keys.Enter, CalendarComboAction.ToggleDaySelection, _
														  CalendarComboState.MonthPopupDisplayed, _
														  CalendarComboState.DroppedDown Or CalendarComboState.AutoCloseUp, _
														  SpecialKeys.All, _
														  SpecialKeys.None),
													 New KeyActionMapping(Keys.Enter, CalendarComboAction.UpdateValue, _
														  CalendarComboState.DroppedDown, _
														  CalendarComboState.None, _
														  SpecialKeys.All, _
														  SpecialKeys.None),
													 New KeyActionMapping(Keys.F4, CalendarComboAction.ToggleDropDown, _
														  CalendarComboState.None, _
														  CalendarComboState.None, _
														  SpecialKeys.All, _
														  SpecialKeys.None)}

			' Entries are added in array order. Where one key has several entries, the state flags
			' keep them apart. Escape closes the month popup when it is shown, and otherwise, with
			' the drop-down open, cancels it. Plain Up and Down spin while closed and move by week
			' while open. Enter toggles day selection while open, with the two entries between
			' them covering AutoCloseUp set and clear, and updates the value while closed. Tab
			' closes an open drop-down with or without Shift; otherwise it moves to the next
			' control, or with Shift to the previous one.
			For Each m As KeyActionMapping In mappings
				' Alt+Up, Alt+Down and unmodified F4 require and disallow no state, so they toggle
				' the drop-down whether it is open or not. Ctrl+Space, with Shift allowed and Alt
				' not, toggles the active day's selection only while the drop-down shows its
				' active day and months.
				Add(m)
			Next m
		End Sub  ' LoadDefaultMappings

		''' <summary>
		''' Returns an enumerator that iterates through the collection
		''' </summary>
		''' <returns>An enumerator</returns>
		Public Overloads Function GetEnumerator() As KeyActionMappingEnumerator
			' Calls VerifyMappingsAreLoaded before creating the enumerator, as Item and
			' IsActionAllowed also do.
			VerifyMappingsAreLoaded()

			' Wraps this collection in the typed enumerator, whose Current returns
			' KeyActionMapping.
			Return New KeyActionMappingEnumerator(Me)
		End Function 'GetEnumerator()

		''' <summary>
		''' Checks if the action with the actionCode is allowed given the specified state.
		''' </summary>
		''' <param name="actionCode">an enum value specifying the action to be executed</param>
		''' <param name="currentState">a enum value specifying the current state of the calendar combo</param>
		Public Function IsActionAllowed(ByVal actionCode As CalendarComboAction, ByVal currentState As CalendarComboState) As Boolean
			' Decides from the action and the state alone, through the fixed rules below. It does
			' not read the mapping list or the action-state table, so editing the defaults does
			' not change its answers.
			VerifyMappingsAreLoaded()

			Select Case actionCode
				' We need to allow CancelCloseUp to be performed if the drop down is displayed
				Case CalendarComboAction.CancelCloseUp
					' Requires DroppedDown and disallows MonthPopupDisplayed, the same states as
					' its Escape mapping. Example: the state DroppedDown Or MonthPopupDisplayed
					' gives False, because the popup bit is in the disallowed set.
					Return Me.IsAllowed(currentState, CalendarComboState.DroppedDown, CalendarComboState.MonthPopupDisplayed)

				' All day, week, month and scroll navigation actions share one rule here.
				Case CalendarComboAction.FirstVisibleDayOfWeek, _
					CalendarComboAction.LastVisibleDayOfWeek, _
					CalendarComboAction.FirstVisibleDayOfWeekKeepSelection, _
					CalendarComboAction.LastVisibleDayOfWeekKeepSelection, _
					CalendarComboAction.SameDayInPreviousWeek, _
					CalendarComboAction.SameDayInNextWeek, _
					CalendarComboAction.SameDayInPreviousWeekKeepSelection, _
					CalendarComboAction.SameDayInNextWeekKeepSelection, _
					CalendarComboAction.FirstDayOfMonth, _
					CalendarComboAction.LastDayOfMonth, _
					CalendarComboAction.FirstDayOfMonthKeepSelection, _
					CalendarComboAction.LastDayOfMonthKeepSelection, _
					CalendarComboAction.PreviousDay, _
					CalendarComboAction.NextDay, _
					CalendarComboAction.PreviousDayKeepSelection, _
					CalendarComboAction.NextDayKeepSelection, _
					CalendarComboAction.ScrollPrevious, _
					CalendarComboAction.ScrollNext, _
					CalendarComboAction.FirstVisibleDay, _
					CalendarComboAction.LastVisibleDay, _
					CalendarComboAction.FirstVisibleDayKeepSelection, _
					CalendarComboAction.LastVisibleDayKeepSelection, _
					CalendarComboAction.SameDayInPreviousMonth, _
					CalendarComboAction.SameDayInNextMonth, _
					CalendarComboAction.SameDayInPreviousMonthKeepSelection, _
					CalendarComboAction.SameDayInNextMonthKeepSelection

					' Needs all three of ActiveDay, VisibleMonths and DroppedDown, and no month
					' popup. Example: ActiveDay Or DroppedDown fails the first test in IsAllowed
					' because VisibleMonths is missing. The ActiveDayIsFirstVisibleDayInMonth and
					' ActiveDayIsLastVisibleDayInMonth flags, which the Ctrl+Home and Ctrl+End
					' mappings disallow, are not checked for the month actions.
					Return Me.IsAllowed(currentState, CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, CalendarComboState.MonthPopupDisplayed)

				Case CalendarComboAction.CloseMonthPopup
					' The month popup must be shown. Passing None as the disallowed set makes the
					' second test in IsAllowed always pass, since masking with zero leaves
					' nothing.
					Return Me.IsAllowed(currentState, CalendarComboState.MonthPopupDisplayed, CalendarComboState.None)

				Case CalendarComboAction.ToggleDaySelection
                    ' ToggleDaySelection should only be executed on the drop-down, not when it is closed

                    ' This first check allows the active day to be selected when no month popup is displayed.
                    If Me.IsAllowed(currentState, CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, CalendarComboState.MonthPopupDisplayed) Then
                        ' Returns early when the full navigation state is present, the state the
                        ' Ctrl+Space mapping requires.
                        Return True
                    End If

                    ' Any state that passes the first check also passes this one. So the result is
                    ' True whenever the drop-down is open without the month popup, whether or not
                    ' ActiveDay and VisibleMonths are set.
                    Return Me.IsAllowed(currentState, CalendarComboState.DroppedDown, CalendarComboState.MonthPopupDisplayed)

                Case CalendarComboAction.CloseUp
                    ' CloseUp uses the same rule as CancelCloseUp: drop-down open, no month popup.
                    Return Me.IsAllowed(currentState, CalendarComboState.DroppedDown, CalendarComboState.MonthPopupDisplayed)

                Case CalendarComboAction.DropDown, CalendarComboAction.PreviousControl, CalendarComboAction.NextControl
                    ' Tests only the DroppedDown bit, so these actions are allowed whenever the
                    ' drop-down is closed. The month popup flag is ignored here, although the Tab
                    ' mappings also disallow it.
                    Return ((currentState And CalendarComboState.DroppedDown) = 0)

                Case CalendarComboAction.ToggleDropDown, CalendarComboAction.SpinUp, CalendarComboAction.SpinDown, CalendarComboAction.UpdateValue
                    ' Allowed in every state. For SpinUp, SpinDown and UpdateValue, the
                    ' closed-only restriction exists only in their key mappings, which disallow
                    ' DroppedDown.
                    Return True

                ' Any action not listed above, including a value outside the enum, is reported as
                ' not allowed.
                Case Else
                    ' Should never get here
                    Return False
            End Select

        End Function 'IsActionAllowed

		''' <summary>
		''' True when currentState holds every bit of requiredState and none of disallowedState.
		''' Example: required ActiveDay Or DroppedDown, disallowed MonthPopupDisplayed, current
		''' ActiveDay Or DroppedDown Or VisibleMonths. The mask keeps both required bits and meets
		''' no disallowed bit, so the result is True. A required set of None is always met, and a
		''' disallowed set of None never blocks.
		''' </summary>
		Private Function IsAllowed(ByVal currentState As CalendarComboState, ByVal requiredState As CalendarComboState, ByVal disallowedState As CalendarComboState) As Boolean
			' Masking by requiredState keeps only the required bits that are present; anything
			' short of the whole set means a flag is missing.
			If ((requiredState And currentState) <> requiredState) Then
				Return False
			End If
			' Any overlap with the disallowed bits blocks the action, even when every required bit
			' is present.
			If ((disallowedState And currentState) <> 0) Then
				Return False
			End If
			Return True
		End Function

		''' <summary>
		''' Copies the elements of the specific collection to an array of type KeyActionMapping, starting at the specified index of the target array.
		''' </summary>
		''' <param name="array">The array of KeyActionMappings to which to copy</param>
		''' <param name="index">The index in the array at which copying begins.</param>
		Public Shadows Sub CopyTo(ByVal array() As KeyActionMapping, ByVal index As Integer)
			' Narrows the parameter type to KeyActionMapping() and leaves the copy itself to the
			' base class.
			MyBase.CopyTo(array, index)
		End Sub

		''' <summary>
		''' Create the ActionStateMapping array used as a cache to determine if an Accessor's
		''' action is allowed in the calendar combo's current state.
		''' </summary>
		''' <returns>The cache of state maps</returns>
		Protected Overrides Function CreateActionStateMappingsCollection() As KeyActionMappingsBase.ActionStateMappingsCollection
			' Holds one entry per default key mapping, in the same order and with the same state
			' sets, each cast to Long. The first Long is the mapping's disallowed states and the
			' second its required states. Because the two lists are written out separately, a
			' state change to any default mapping in LoadDefaultMappings has to be repeated here.
			' Actions bound to several keys, such as ToggleDropDown and ToggleDaySelection with
			' three entries each, appear once per mapping.
			Return New KeyActionMappingsBase.ActionStateMappingsCollection(New KeyActionMappingsBase.ActionStateMapping() { _
				New KeyActionMappingsBase.ActionStateMapping(CalendarComboAction.PreviousDayKeepSelection, CType(CalendarComboState.MonthPopupDisplayed, Long), CType(CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, Long)), _
				New KeyActionMappingsBase.ActionStateMapping(CalendarComboAction.PreviousDay, CType(CalendarComboState.MonthPopupDisplayed, Long), CType(CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, Long)), _
				New KeyActionMappingsBase.ActionStateMapping(CalendarComboAction.NextDayKeepSelection, CType(CalendarComboState.MonthPopupDisplayed, Long), CType(CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, Long)), _
				New KeyActionMappingsBase.ActionStateMapping(CalendarComboAction.NextDay, CType(CalendarComboState.MonthPopupDisplayed, Long), CType(CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, Long)), _
				New KeyActionMappingsBase.ActionStateMapping(CalendarComboAction.SameDayInPreviousWeekKeepSelection, CType(CalendarComboState.MonthPopupDisplayed, Long), CType(CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, Long)), _
				New KeyActionMappingsBase.ActionStateMapping(CalendarComboAction.SameDayInPreviousWeek, CType(CalendarComboState.MonthPopupDisplayed, Long), CType(CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, Long)), _
				New KeyActionMappingsBase.ActionStateMapping(CalendarComboAction.SameDayInNextWeekKeepSelection, CType(CalendarComboState.MonthPopupDisplayed, Long), CType(CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, Long)), _
				New KeyActionMappingsBase.ActionStateMapping(CalendarComboAction.SameDayInNextWeek, CType(CalendarComboState.MonthPopupDisplayed, Long), CType(CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, Long)), _
				New KeyActionMappingsBase.ActionStateMapping(CalendarComboAction.FirstVisibleDayOfWeekKeepSelection, CType(CalendarComboState.MonthPopupDisplayed, Long), CType(CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, Long)), _
				New KeyActionMappingsBase.ActionStateMapping(CalendarComboAction.FirstVisibleDayOfWeek, CType(CalendarComboState.MonthPopupDisplayed, Long), CType(CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, Long)), _
				New KeyActionMappingsBase.ActionStateMapping(CalendarComboAction.LastVisibleDayOfWeekKeepSelection, CType(CalendarComboState.MonthPopupDisplayed, Long), CType(CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, Long)), _
				New KeyActionMappingsBase.ActionStateMapping(CalendarComboAction.LastVisibleDayOfWeek, CType(CalendarComboState.MonthPopupDisplayed, Long), CType(CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, Long)), _
				New KeyActionMappingsBase.ActionStateMapping(CalendarComboAction.FirstDayOfMonthKeepSelection, CType(CalendarComboState.MonthPopupDisplayed Or CalendarComboState.ActiveDayIsFirstVisibleDayInMonth, Long), CType(CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, Long)), _
				New KeyActionMappingsBase.ActionStateMapping(CalendarComboAction.LastDayOfMonthKeepSelection, CType(CalendarComboState.MonthPopupDisplayed Or CalendarComboState.ActiveDayIsLastVisibleDayInMonth, Long), CType(CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, Long)), _
				New KeyActionMappingsBase.ActionStateMapping(CalendarComboAction.SameDayInPreviousMonthKeepSelection, CType(CalendarComboState.MonthPopupDisplayed, Long), CType(CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, Long)), _
				New KeyActionMappingsBase.ActionStateMapping(CalendarComboAction.SameDayInPreviousMonth, CType(CalendarComboState.MonthPopupDisplayed, Long), CType(CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, Long)), _
				New KeyActionMappingsBase.ActionStateMapping(CalendarComboAction.SameDayInNextMonthKeepSelection, CType(CalendarComboState.MonthPopupDisplayed, Long), CType(CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, Long)), _
				New KeyActionMappingsBase.ActionStateMapping(CalendarComboAction.SameDayInNextMonth, CType(CalendarComboState.MonthPopupDisplayed, Long), CType(CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, Long)), _
				New KeyActionMappingsBase.ActionStateMapping(CalendarComboAction.FirstVisibleDayKeepSelection, CType(CalendarComboState.MonthPopupDisplayed, Long), CType(CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, Long)), _
				New KeyActionMappingsBase.ActionStateMapping(CalendarComboAction.FirstVisibleDay, CType(CalendarComboState.MonthPopupDisplayed, Long), CType(CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, Long)), _
				New KeyActionMappingsBase.ActionStateMapping(CalendarComboAction.LastVisibleDayKeepSelection, CType(CalendarComboState.MonthPopupDisplayed, Long), CType(CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, Long)), _
				New KeyActionMappingsBase.ActionStateMapping(CalendarComboAction.LastVisibleDay, CType(CalendarComboState.MonthPopupDisplayed, Long), CType(CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, Long)), _
				New KeyActionMappingsBase.ActionStateMapping(CalendarComboAction.CloseUp, CType(CalendarComboState.MonthPopupDisplayed, Long), CType(CalendarComboState.DroppedDown, Long)), _
				New KeyActionMappingsBase.ActionStateMapping(CalendarComboAction.PreviousControl, CType(CalendarComboState.MonthPopupDisplayed Or CalendarComboState.DroppedDown, Long), CType(CalendarComboState.None, Long)), _
				New KeyActionMappingsBase.ActionStateMapping(CalendarComboAction.NextControl, CType(CalendarComboState.MonthPopupDisplayed Or CalendarComboState.DroppedDown, Long), CType(CalendarComboState.None, Long)), _
				New KeyActionMappingsBase.ActionStateMapping(CalendarComboAction.ToggleDaySelection, CType(CalendarComboState.MonthPopupDisplayed, Long), CType(CalendarComboState.ActiveDay Or CalendarComboState.VisibleMonths Or CalendarComboState.DroppedDown, Long)), _
				New KeyActionMappingsBase.ActionStateMapping(CalendarComboAction.CloseMonthPopup, CType(CalendarComboState.None, Long), CType(CalendarComboState.MonthPopupDisplayed, Long)), _
				New KeyActionMappingsBase.ActionStateMapping(CalendarComboAction.CancelCloseUp, CType(CalendarComboState.MonthPopupDisplayed, Long), CType(CalendarComboState.DroppedDown, Long)), _
				New KeyActionMappingsBase.ActionStateMapping(CalendarComboAction.SpinUp, CType(CalendarComboState.DroppedDown, Long), CType(CalendarComboState.None, Long)), _
				New KeyActionMappingsBase.ActionStateMapping(CalendarComboAction.SpinDown, CType(CalendarComboState.DroppedDown, Long), CType(CalendarComboState.None, Long)), _
				New KeyActionMappingsBase.ActionStateMapping(CalendarComboAction.ToggleDropDown, CType(CalendarComboState.None, Long), CType(CalendarComboState.None, Long)), _
				New KeyActionMappingsBase.ActionStateMapping(CalendarComboAction.ToggleDropDown, CType(CalendarComboState.None, Long), CType(CalendarComboState.None, Long)), _
				New KeyActionMappingsBase.ActionStateMapping(CalendarComboAction.ToggleDaySelection, CType(CalendarComboState.MonthPopupDisplayed Or CalendarComboState.AutoCloseUp, Long), CType(CalendarComboState.DroppedDown, Long)), _
				New KeyActionMappingsBase.ActionStateMapping(CalendarComboAction.ToggleDaySelection, CType(CalendarComboState.MonthPopupDisplayed, Long), CType(CalendarComboState.DroppedDown Or CalendarComboState.AutoCloseUp, Long)), _
				New KeyActionMappingsBase.ActionStateMapping(CalendarComboAction.UpdateValue, CType(CalendarComboState.DroppedDown, Long), CType(CalendarComboState.None, Long)), _
				New KeyActionMappingsBase.ActionStateMapping(CalendarComboAction.ToggleDropDown, CType(CalendarComboState.None, Long), CType(CalendarComboState.None, Long))})

		End Function

		''' <summary>
		''' Indexer used to retrieve or set a KeyActionMapping
		''' </summary>
		''' <param name="index">The index of the KeyActionMapping to retrieve or set</param>
		Public Default Shadows Property Item(ByVal index As Integer) As KeyActionMapping
			Get
				' Both accessors call VerifyMappingsAreLoaded before touching the list, like
				' GetEnumerator.
				VerifyMappingsAreLoaded()

				' CType throws InvalidCastException if the stored item is not a KeyActionMapping.
				Return CType(MyBase.GetItem(index), KeyActionMapping)
			End Get
			Set(ByVal value As KeyActionMapping)
				VerifyMappingsAreLoaded()

				' Writes straight to the base list, so the value replaces the entry at that index
				' rather than being appended.
				MyBase.List(index) = value
			End Set
		End Property

		''' <summary>
		''' Enumerator used to enumerate the collection
		''' </summary>
		Public Class KeyActionMappingEnumerator
			Inherits Infragistics.Shared.DisposableObjectEnumeratorBase

			''' <summary>
			''' Creates a new KeyActionMappingEnumerator
			''' </summary>
			''' <param name="mappings">The KeyActionMapping collection to enumerate</param>
			Public Sub New(ByVal mappings As KeyActionMappings)
				' Passes the collection to DisposableObjectEnumeratorBase; this class adds only
				' the typed Current.
				MyBase.New(mappings)
			End Sub 'New

            ''' <summary>
            ''' Gets the current value in the enumeration.
            ''' </summary>
            Public Shadows ReadOnly Property Current() As KeyActionMapping
                Get
                    ' Converts the base Current to KeyActionMapping; as with Item, an entry of
                    ' another type makes the cast throw.
                    Return CType(MyBase.Current, KeyActionMapping)
                End Get
            End Property ' Current

        End Class 'KeyActionMappingEnumerator
	End Class 'KeyActionMappings
End Namespace 'Infragistics.Win.UltraWinSchedule.CalendarCombo
