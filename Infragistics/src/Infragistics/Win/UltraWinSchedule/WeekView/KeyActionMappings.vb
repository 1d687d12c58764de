' Defines the default keyboard bindings for the week view and the state rules for each action.
' LoadDefaultMappings fills the list with KeyActionMapping rows, each tying a key and modifier
' masks to an UltraWeekViewAction under two UltraWeekViewState masks.
' CreateActionStateMappingsCollection gives one ActionStateMapping per action, with its own pair
' of Long state masks. The indexer and GetEnumerator call VerifyMappingsAreLoaded before reaching
' the list, and KeyActionMappingEnumerator gives a typed Current for walking it.
Namespace Infragistics.Win.UltraWinSchedule.WeekView

	Public Class KeyActionMappings
		Inherits KeyActionMappingsBase

		Public Sub New()

			MyBase.New(75)

		End Sub

		''' <summary>
		''' Both accessors run VerifyMappingsAreLoaded first. The setter then replaces the entry at
		''' index in the base List rather than adding one.
		''' </summary>
		Default Public Overloads Property Item(ByVal index As Integer) As KeyActionMapping
			Get
				Me.VerifyMappingsAreLoaded()

				Return MyBase.GetItem(index)
			End Get

			Set(ByVal value As KeyActionMapping)
				Me.VerifyMappingsAreLoaded()

				MyBase.List(index) = value
			End Set
		End Property

		''' <summary>
		''' Runs VerifyMappingsAreLoaded before building the enumerator over this collection, so a
		''' For Each sees the same list the indexer does.
		''' </summary>
		Public Overloads Function GetEnumerator() As KeyActionMappingEnumerator

			Me.VerifyMappingsAreLoaded()

			Return New KeyActionMappingEnumerator(Me)
		End Function

		''' <summary>
		''' Copies into a typed KeyActionMapping array by passing straight to the base CopyTo,
		''' starting at index in the target.
		''' </summary>
		Public Overloads Sub CopyTo(ByVal array() As KeyActionMapping, ByVal index As Integer)

			MyBase.CopyTo(array, index)

		End Sub 'CopyTo


		Public Overrides Sub LoadDefaultMappings()

			' Columns by position are: key, action, a first state mask, a second state mask, then
			' two SpecialKeys masks. Up and Down add NextDayIsInMinMaxRange or
			' PreviousDayIsInMinMaxRange to the second mask, Home adds DayFirst to the first, and
			' F2 adds ActivityIsLocked to the first. The two Tab rows differ only in where Shift
			' sits: inside AltShift in the fifth column for NextActivityByTab, and alone in the
			' sixth for PreviousActivityByTab. The three Enter rows are told apart by their state
			' masks, and only ExitEditModeAndSaveChanges has ActivityInEditMode in the second mask
			' rather than the first.
			Dim mappings() As KeyActionMapping = New KeyActionMapping() _
			{
				New KeyActionMapping(Keys.Down,		UltraWeekViewAction.NextDay,						UltraWeekViewState.ActivityInEditMode,										UltraWeekViewState.Day Or UltraWeekViewState.NextDayIsInMinMaxRange,		SpecialKeys.Alt,		SpecialKeys.None),
				New KeyActionMapping(Keys.Up,		UltraWeekViewAction.PreviousDay,					UltraWeekViewState.ActivityInEditMode,										UltraWeekViewState.Day Or UltraWeekViewState.PreviousDayIsInMinMaxRange,	SpecialKeys.Alt,		SpecialKeys.None),
				New KeyActionMapping(Keys.Right,	UltraWeekViewAction.DayToTheRight,					UltraWeekViewState.ActivityInEditMode,										UltraWeekViewState.Day,														SpecialKeys.Alt,		SpecialKeys.None),
				New KeyActionMapping(Keys.Left,		UltraWeekViewAction.DayToTheLeft,					UltraWeekViewState.ActivityInEditMode,										UltraWeekViewState.Day,														SpecialKeys.Alt,		SpecialKeys.None),
				New KeyActionMapping(Keys.Home,		UltraWeekViewAction.FirstDayInWeek,					UltraWeekViewState.DayFirst Or UltraWeekViewState.ActivityInEditMode,		UltraWeekViewState.Day,														SpecialKeys.Alt,		SpecialKeys.None),
				New KeyActionMapping(Keys.End,		UltraWeekViewAction.LastDayInWeek,					UltraWeekViewState.ActivityInEditMode,										UltraWeekViewState.Day,														SpecialKeys.Alt,		SpecialKeys.None),
				New KeyActionMapping(Keys.PageUp,	UltraWeekViewAction.ScrollUpByLargeChange,			UltraWeekViewState.ActivityInEditMode,										UltraWeekViewState.Day,														SpecialKeys.Alt,		SpecialKeys.None),
				New KeyActionMapping(Keys.PageDown,	UltraWeekViewAction.ScrollDownByLargeChange,		UltraWeekViewState.ActivityInEditMode,										UltraWeekViewState.Day,														SpecialKeys.Alt,		SpecialKeys.None),
				New KeyActionMapping(Keys.Tab,		UltraWeekViewAction.NextActivityByTab,				0,																			UltraWeekViewState.Day,														SpecialKeys.AltShift,	SpecialKeys.None),
				New KeyActionMapping(Keys.Tab,		UltraWeekViewAction.PreviousActivityByTab,			0,																			UltraWeekViewState.Day,														SpecialKeys.Alt,		SpecialKeys.Shift),
				New KeyActionMapping(Keys.Space,	UltraWeekViewAction.ToggleDaySelection,				UltraWeekViewState.ActivityInEditMode,										UltraWeekViewState.Day,														SpecialKeys.AltShift,	SpecialKeys.Ctrl),
				New KeyActionMapping(Keys.F2,		UltraWeekViewAction.EnterEditMode,					UltraWeekViewState.ActivityInEditMode Or UltraWeekViewState.ActivityIsLocked,	UltraWeekViewState.Day,													SpecialKeys.All,		SpecialKeys.None),
				New KeyActionMapping(Keys.Escape,	UltraWeekViewAction.ExitEditModeAndCancelChanges,	0,																			UltraWeekViewState.ActivityInEditMode,										SpecialKeys.All,		SpecialKeys.None),
				New KeyActionMapping(Keys.Enter,	UltraWeekViewAction.DisplayAppointmentDialog,		UltraWeekViewState.ActivityInEditMode Or UltraWeekViewState.PivotItemIsDay,	UltraWeekViewState.PivotItemIsActivity Or UltraWeekViewState.SelectedAppointments Or UltraWeekViewState.AutoAppointmentDialogEnabled,	SpecialKeys.All,		SpecialKeys.None),
				New KeyActionMapping(Keys.Enter,	UltraWeekViewAction.ExitEditModeAndSaveChanges,		UltraWeekViewState.NoteInEditMode,											UltraWeekViewState.ActivityInEditMode,										SpecialKeys.All,		SpecialKeys.None),
				New KeyActionMapping(Keys.Enter,	UltraWeekViewAction.AddNewAppointment,				UltraWeekViewState.ActivityInEditMode,										UltraWeekViewState.Day Or UltraWeekViewState.NoSelectedActivities,			SpecialKeys.All,		SpecialKeys.None),
				New KeyActionMapping(Keys.Delete,	UltraWeekViewAction.RemoveSelectedActivities,		UltraWeekViewState.ActivityInEditMode Or UltraWeekViewState.PivotItemIsDay,	UltraWeekViewState.PivotItemIsActivity,										SpecialKeys.All,		SpecialKeys.None)
			}

			' Adds the rows in array order, so the three Enter rows and the two Tab rows keep the
			' order written above.
			Dim mapping As KeyActionMapping
			For Each mapping In mappings

				Me.Add(mapping)
			Next mapping


		End Sub 'LoadDefaultMappings

		''' <summary>
		''' Gives exactly one entry for each of the 17 actions used in the key table, with the same
		''' masks converted by CLng to Long. There are two differences from the key rows: NextDay
		''' and PreviousDay carry only Day in the second mask, without the range flags, and
		''' ExitEditModeAndSaveChanges has 0L where its Enter row has NoteInEditMode.
		''' </summary>
		Protected Overrides Function CreateActionStateMappingsCollection() As ActionStateMappingsCollection

			Dim mappings() As KeyActionMappingsBase.ActionStateMapping = New KeyActionMappingsBase.ActionStateMapping() _
			{
				New ActionStateMapping(UltraWeekViewAction.NextDay,						CLng(UltraWeekViewState.ActivityInEditMode),											CLng(UltraWeekViewState.Day)),
				New ActionStateMapping(UltraWeekViewAction.PreviousDay,					CLng(UltraWeekViewState.ActivityInEditMode),											CLng(UltraWeekViewState.Day)),
				New ActionStateMapping(UltraWeekViewAction.DayToTheRight,				CLng(UltraWeekViewState.ActivityInEditMode),											CLng(UltraWeekViewState.Day)),
				New ActionStateMapping(UltraWeekViewAction.DayToTheLeft,				CLng(UltraWeekViewState.ActivityInEditMode),											CLng(UltraWeekViewState.Day)),
				New ActionStateMapping(UltraWeekViewAction.FirstDayInWeek,				CLng(UltraWeekViewState.ActivityInEditMode Or UltraWeekViewState.DayFirst),			CLng(UltraWeekViewState.Day)),
				New ActionStateMapping(UltraWeekViewAction.LastDayInWeek,				CLng(UltraWeekViewState.ActivityInEditMode),											CLng(UltraWeekViewState.Day)),
				New ActionStateMapping(UltraWeekViewAction.ScrollUpByLargeChange,		CLng(UltraWeekViewState.ActivityInEditMode),											CLng(UltraWeekViewState.Day)),
				New ActionStateMapping(UltraWeekViewAction.ScrollDownByLargeChange,		CLng(UltraWeekViewState.ActivityInEditMode),											CLng(UltraWeekViewState.Day)),
				New ActionStateMapping(UltraWeekViewAction.NextActivityByTab,			0L,																						CLng(UltraWeekViewState.Day)),
				New ActionStateMapping(UltraWeekViewAction.PreviousActivityByTab,		0L,																						CLng(UltraWeekViewState.Day)),
				New ActionStateMapping(UltraWeekViewAction.ToggleDaySelection,			CLng(UltraWeekViewState.ActivityInEditMode),											CLng(UltraWeekViewState.Day)),
				New ActionStateMapping(UltraWeekViewAction.EnterEditMode,				CLng(UltraWeekViewState.ActivityInEditMode Or UltraWeekViewState.ActivityIsLocked),	CLng(UltraWeekViewState.Day)),
				New ActionStateMapping(UltraWeekViewAction.ExitEditModeAndCancelChanges,	0L,																					CLng(UltraWeekViewState.ActivityInEditMode)),
				New ActionStateMapping(UltraWeekViewAction.DisplayAppointmentDialog,	CLng(UltraWeekViewState.ActivityInEditMode Or UltraWeekViewState.PivotItemIsDay),		CLng(UltraWeekViewState.PivotItemIsActivity Or UltraWeekViewState.SelectedAppointments Or UltraWeekViewState.AutoAppointmentDialogEnabled)),
				New ActionStateMapping(UltraWeekViewAction.ExitEditModeAndSaveChanges,	0L,																						CLng(UltraWeekViewState.ActivityInEditMode)),
				New ActionStateMapping(UltraWeekViewAction.AddNewAppointment,			CLng(UltraWeekViewState.ActivityInEditMode),											CLng(UltraWeekViewState.Day Or UltraWeekViewState.NoSelectedActivities)),
				New ActionStateMapping(UltraWeekViewAction.RemoveSelectedActivities,	CLng(UltraWeekViewState.ActivityInEditMode Or UltraWeekViewState.PivotItemIsDay),		CLng(UltraWeekViewState.PivotItemIsActivity))
			}

			' Wraps the array as the collection the base class obtains through this override.
			Return New ActionStateMappingsCollection(mappings)
		End Function 'CreateActionStateMappingsCollection


		''' <summary>
		''' Typed enumerator over a KeyActionMappings; the base enumerator does the walking and this
		''' class only narrows Current.
		''' </summary>
		Public Class KeyActionMappingEnumerator
			Inherits Infragistics.Shared.DisposableObjectEnumeratorBase

			Public Sub New(ByVal mappings As KeyActionMappings)
				MyBase.New(mappings)
			End Sub

			Public ReadOnly Property Current() As KeyActionMapping
				Get
					' Reads the untyped IEnumerator.Current and converts it to KeyActionMapping on
					' return.
					Return CType(Me, IEnumerator).Current
				End Get
			End Property
		End Class 'KeyActionMappingEnumerator

	End Class

End Namespace
