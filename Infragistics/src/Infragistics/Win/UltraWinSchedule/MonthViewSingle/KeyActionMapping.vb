' Maps keys to month-view actions. It holds a typed key-to-action mapping and a collection that
' fills itself with a default table of seventeen mappings. Each mapping carries a key, the state
' bits it must not have and must have, and the modifier keys it must not have and must have.
' KeyActionMapping narrows the base class's Integer-typed properties to the month-view action and
' state enums. KeyActionMappings adds a typed indexer, enumerator and CopyTo, and both the indexer
' and GetEnumerator call VerifyMappingsAreLoaded first. CreateActionStateMappingsCollection builds
' a second table with one row per action, and it has to be kept in step with LoadDefaultMappings
' by hand.
Namespace Infragistics.Win.UltraWinSchedule.MonthViewSingle

    Public Class KeyActionMapping
		Inherits KeyActionMappingBase

		''' <summary>
		''' Passes all six values unchanged to the base constructor, so the action and state enums
		''' reach the base as their numeric values.
		''' </summary>
		Public Sub New(ByVal keyCode As System.Windows.Forms.Keys, ByVal actionCode As UltraMonthViewSingleAction, ByVal stateDisallowed As UltraMonthViewSingleState, ByVal stateRequired As UltraMonthViewSingleState, ByVal specialKeysDisallowed As SpecialKeys, ByVal specialKeysRequired As SpecialKeys)
            MyBase.New(keyCode, actionCode, stateDisallowed, stateRequired, specialKeysDisallowed, specialKeysRequired)
        End Sub

        ''' <summary>
        ''' Shadows the base ActionCode with the month-view action type. The getter casts the stored
        ''' value back. The setter throws an ArgumentException for any value that Enum.IsDefined
        ''' does not recognise as a named member.
        ''' </summary>
        Public Shadows Property ActionCode() As UltraMonthViewSingleAction
            Get
                Return CType(MyBase.ActionCode, UltraMonthViewSingleAction)
            End Get
            Set(ByVal Value As UltraMonthViewSingleAction)
                If Not System.Enum.IsDefined(GetType(UltraMonthViewSingleAction), Value) Then
                    Throw New ArgumentException(SR.GetString("LE_ArgumentException_98"))
                End If
                MyBase.ActionCode = Value
            End Set
        End Property

        ''' <summary>
        ''' Unlike ActionCode, this setter does no validation: any combination of state bits is
        ''' converted to Integer and stored, and the getter casts it back to the flags type.
        ''' </summary>
        Public Shadows Property StateDisallowed() As UltraMonthViewSingleState
            Get
                Return CType(MyBase.StateDisallowed, UltraMonthViewSingleState)
            End Get
            Set(ByVal Value As UltraMonthViewSingleState)
                MyBase.StateDisallowed = CType(Value, Integer)
            End Set
        End Property

        ''' <summary>
        ''' Same pattern as StateDisallowed: the value is stored as Integer with no check, and the
        ''' getter casts it back.
        ''' </summary>
        Public Shadows Property StateRequired() As UltraMonthViewSingleState
            Get
                Return CType(MyBase.StateRequired, UltraMonthViewSingleState)
            End Get
            Set(ByVal Value As UltraMonthViewSingleState)
                MyBase.StateRequired = CType(Value, Integer)
            End Set
        End Property

	End Class

    Public Class KeyActionMappings
		Inherits KeyActionMappingsBase

		Public Sub New()
            MyBase.New(75)
        End Sub

		''' <summary>
		''' Modifiers and state tell apart the entries that share a key. Tab with Alt and Shift both
		''' disallowed gives NextActivityByTab, while Tab with Shift required and Alt disallowed
		''' gives PreviousActivityByTab. Enter appears three times. It shows the appointment dialog
		''' when an activity is the pivot, appointments are selected and the auto dialog is enabled,
		''' outside edit mode. It saves and exits when an activity is in edit mode but a note is
		''' not. It adds a new appointment on a day with no selected activities, outside edit mode.
		''' Home disallows DayFirstInWeek, so it is not mapped when the active day already starts
		''' the week.
		''' </summary>
		Public Overrides Sub LoadDefaultMappings()
            ' If you change this list, you must also change
            ' CreateActionStateMappingsCollection.

            Dim keyMappings As KeyActionMapping() = New KeyActionMapping() { _
                New KeyActionMapping(Keys.Right, UltraMonthViewSingleAction.NextDay, UltraMonthViewSingleState.ActivityInEditMode, UltraMonthViewSingleState.Day Or UltraMonthViewSingleState.NextDayIsInMinMaxRange, SpecialKeys.Alt, CType(0, SpecialKeys)), _
                New KeyActionMapping(Keys.Left, UltraMonthViewSingleAction.PreviousDay, UltraMonthViewSingleState.ActivityInEditMode, UltraMonthViewSingleState.Day Or UltraMonthViewSingleState.PreviousDayIsInMinMaxRange, SpecialKeys.Alt, CType(0, SpecialKeys)), _
                New KeyActionMapping(Keys.Up, UltraMonthViewSingleAction.SameDayOfWeekInPreviousWeek, UltraMonthViewSingleState.ActivityInEditMode, UltraMonthViewSingleState.Day, SpecialKeys.Alt, CType(0, SpecialKeys)), _
                New KeyActionMapping(Keys.Down, UltraMonthViewSingleAction.SameDayOfWeekInNextWeek, UltraMonthViewSingleState.ActivityInEditMode, UltraMonthViewSingleState.Day, SpecialKeys.Alt, CType(0, SpecialKeys)), _
                New KeyActionMapping(Keys.Home, UltraMonthViewSingleAction.FirstDayInWeek, UltraMonthViewSingleState.ActivityInEditMode Or UltraMonthViewSingleState.DayFirstInWeek, UltraMonthViewSingleState.Day, SpecialKeys.Alt, CType(0, SpecialKeys)), _
                New KeyActionMapping(Keys.End, UltraMonthViewSingleAction.LastDayInWeek, UltraMonthViewSingleState.ActivityInEditMode, UltraMonthViewSingleState.Day, SpecialKeys.Alt, CType(0, SpecialKeys)), _
                New KeyActionMapping(Keys.PageUp, UltraMonthViewSingleAction.ScrollUpByLargeChange, UltraMonthViewSingleState.ActivityInEditMode, UltraMonthViewSingleState.Day, SpecialKeys.Alt, CType(0, SpecialKeys)), _
                New KeyActionMapping(Keys.PageDown, UltraMonthViewSingleAction.ScrollDownByLargeChange, UltraMonthViewSingleState.ActivityInEditMode, UltraMonthViewSingleState.Day, SpecialKeys.Alt, CType(0, SpecialKeys)), _
                New KeyActionMapping(Keys.Tab, UltraMonthViewSingleAction.NextActivityByTab, CType(0, UltraMonthViewSingleState), UltraMonthViewSingleState.Day, SpecialKeys.AltShift, CType(0, SpecialKeys)), _
                New KeyActionMapping(Keys.Tab, UltraMonthViewSingleAction.PreviousActivityByTab, CType(0, UltraMonthViewSingleState), UltraMonthViewSingleState.Day, SpecialKeys.Alt, SpecialKeys.Shift), _
                New KeyActionMapping(Keys.Space, UltraMonthViewSingleAction.ToggleDaySelection, UltraMonthViewSingleState.ActivityInEditMode, UltraMonthViewSingleState.Day, SpecialKeys.AltShift, SpecialKeys.Ctrl), _
                New KeyActionMapping(Keys.F2, UltraMonthViewSingleAction.EnterEditMode, UltraMonthViewSingleState.ActivityInEditMode Or UltraMonthViewSingleState.ActivityIsLocked, UltraMonthViewSingleState.Day, SpecialKeys.All, CType(0, SpecialKeys)), _
                New KeyActionMapping(Keys.Escape, UltraMonthViewSingleAction.ExitEditModeAndCancelChanges, CType(0, UltraMonthViewSingleState), UltraMonthViewSingleState.ActivityInEditMode, SpecialKeys.All, CType(0, SpecialKeys)), _
                New KeyActionMapping(Keys.Enter, UltraMonthViewSingleAction.DisplayAppointmentDialog, UltraMonthViewSingleState.ActivityInEditMode Or UltraMonthViewSingleState.PivotItemIsDay, UltraMonthViewSingleState.PivotItemIsActivity Or UltraMonthViewSingleState.SelectedAppointments Or UltraMonthViewSingleState.AutoAppointmentDialogEnabled, SpecialKeys.All, CType(0, SpecialKeys)), _
                New KeyActionMapping(Keys.Enter, UltraMonthViewSingleAction.ExitEditModeAndSaveChanges, UltraMonthViewSingleState.NoteInEditMode, UltraMonthViewSingleState.ActivityInEditMode, SpecialKeys.All, CType(0, SpecialKeys)), _
                New KeyActionMapping(Keys.Enter, UltraMonthViewSingleAction.AddNewAppointment, UltraMonthViewSingleState.ActivityInEditMode, UltraMonthViewSingleState.Day Or UltraMonthViewSingleState.NoSelectedActivities, SpecialKeys.All, CType(0, SpecialKeys)), _
                New KeyActionMapping(Keys.Delete, UltraMonthViewSingleAction.RemoveSelectedActivities, UltraMonthViewSingleState.ActivityInEditMode Or UltraMonthViewSingleState.PivotItemIsDay, UltraMonthViewSingleState.PivotItemIsActivity, SpecialKeys.All, CType(0, SpecialKeys)) _
            }

            ' Each entry is added through the collection's Add in the same order as the array.
            Dim mapping As KeyActionMapping
            For Each mapping In keyMappings
                Me.Add(mapping)
            Next
        End Sub

        ''' <summary>
        ''' Shadows the base enumerator with one whose Current is typed. VerifyMappingsAreLoaded
        ''' runs before the enumerator is built over this collection.
        ''' </summary>
        Public Shadows Function GetEnumerator() As KeyActionMappingEnumerator
            VerifyMappingsAreLoaded()
            Return New KeyActionMappingEnumerator(Me)
        End Function

        ''' <summary>
        ''' Relies on array covariance: the typed array is passed as Object() to the base CopyTo
        ''' overload. Unlike the indexer, this path does not call VerifyMappingsAreLoaded itself.
        ''' </summary>
        Public Overloads Sub CopyTo(ByVal array As KeyActionMapping(), ByVal index As Integer)
            Me.CopyTo(CType(array, Object()), index)
        End Sub

        ''' <summary>
        ''' Wraps the base disposable enumerator. It only adds a Current that casts the untyped
        ''' IEnumerator.Current to KeyActionMapping.
        ''' </summary>
        Public Shadows Class KeyActionMappingEnumerator
            Inherits Infragistics.Shared.DisposableObjectEnumeratorBase

            Public Sub New(ByVal mappings As KeyActionMappings)
                MyBase.New(mappings)
            End Sub

            Public Shadows ReadOnly Property Current() As KeyActionMapping
                Get
                    Return CType(CType(Me, IEnumerator).Current, KeyActionMapping)
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Both the getter and the setter call VerifyMappingsAreLoaded before touching the list.
        ''' The getter reads through GetItem, and the setter writes straight into the base List at
        ''' the same index.
        ''' </summary>
        Public Shadows Default Property Item(ByVal index As Integer) As KeyActionMapping
            Get
                VerifyMappingsAreLoaded()
                Return CType(MyBase.GetItem(index), KeyActionMapping)
            End Get
            Set(ByVal Value As KeyActionMapping)
                VerifyMappingsAreLoaded()
                MyBase.List(index) = Value
            End Set
        End Property

        ' If you change the table created by this function,
        ' you will need to change LoadDefaultMappings as well.
        '
        Protected Overrides Function CreateActionStateMappingsCollection() As ActionStateMappingsCollection
            ' The upper bound of 16 gives 17 rows, one per action in LoadDefaultMappings. Each row
            ' is action, disallowed state, required state. Some rows are looser than the key
            ' table: NextDay and PreviousDay here require only Day, without the next-day or
            ' previous-day min/max range bit that the arrow keys also require.
            ' ExitEditModeAndSaveChanges here disallows None, where the Enter entry disallows
            ' NoteInEditMode.
            Dim rowMappings(16) As ActionStateMapping
            rowMappings(0) = New ActionStateMapping(UltraMonthViewSingleAction.NextDay, _
                        UltraMonthViewSingleState.ActivityInEditMode, UltraMonthViewSingleState.Day)
            rowMappings(1) = New ActionStateMapping(UltraMonthViewSingleAction.PreviousDay, _
                        UltraMonthViewSingleState.ActivityInEditMode, UltraMonthViewSingleState.Day)
            rowMappings(2) = New ActionStateMapping(UltraMonthViewSingleAction.SameDayOfWeekInPreviousWeek, _
                        UltraMonthViewSingleState.ActivityInEditMode, UltraMonthViewSingleState.Day)
            rowMappings(3) = New ActionStateMapping(UltraMonthViewSingleAction.SameDayOfWeekInNextWeek, _
                        UltraMonthViewSingleState.ActivityInEditMode, UltraMonthViewSingleState.Day)
            rowMappings(4) = New ActionStateMapping(UltraMonthViewSingleAction.FirstDayInWeek, _
                        UltraMonthViewSingleState.DayFirstInWeek Or UltraMonthViewSingleState.ActivityInEditMode, UltraMonthViewSingleState.Day)
            rowMappings(5) = New ActionStateMapping(UltraMonthViewSingleAction.LastDayInWeek, _
                        UltraMonthViewSingleState.ActivityInEditMode, UltraMonthViewSingleState.Day)
            rowMappings(6) = New ActionStateMapping(UltraMonthViewSingleAction.ScrollUpByLargeChange, _
                        UltraMonthViewSingleState.ActivityInEditMode, UltraMonthViewSingleState.Day)
            rowMappings(7) = New ActionStateMapping(UltraMonthViewSingleAction.ScrollDownByLargeChange, _
                        UltraMonthViewSingleState.ActivityInEditMode, UltraMonthViewSingleState.Day)
            rowMappings(8) = New ActionStateMapping(UltraMonthViewSingleAction.NextActivityByTab, _
                        UltraMonthViewSingleState.None, UltraMonthViewSingleState.Day)
            rowMappings(9) = New ActionStateMapping(UltraMonthViewSingleAction.PreviousActivityByTab, _
                        UltraMonthViewSingleState.None, UltraMonthViewSingleState.Day)
            rowMappings(10) = New ActionStateMapping(UltraMonthViewSingleAction.ToggleDaySelection, _
                        UltraMonthViewSingleState.ActivityInEditMode, UltraMonthViewSingleState.Day)

            rowMappings(11) = New ActionStateMapping(UltraMonthViewSingleAction.EnterEditMode, _
                        UltraMonthViewSingleState.ActivityInEditMode Or UltraMonthViewSingleState.ActivityIsLocked, UltraMonthViewSingleState.Day)

            rowMappings(12) = New ActionStateMapping(UltraMonthViewSingleAction.ExitEditModeAndCancelChanges, _
                        UltraMonthViewSingleState.None, UltraMonthViewSingleState.ActivityInEditMode)

            rowMappings(13) = New ActionStateMapping(UltraMonthViewSingleAction.DisplayAppointmentDialog, _
                        UltraMonthViewSingleState.PivotItemIsDay Or UltraMonthViewSingleState.ActivityInEditMode, _
                        UltraMonthViewSingleState.SelectedAppointments Or UltraMonthViewSingleState.AutoAppointmentDialogEnabled Or UltraMonthViewSingleState.PivotItemIsActivity)

            rowMappings(14) = New ActionStateMapping(UltraMonthViewSingleAction.ExitEditModeAndSaveChanges, _
                        UltraMonthViewSingleState.None, UltraMonthViewSingleState.ActivityInEditMode)

            rowMappings(15) = New ActionStateMapping(UltraMonthViewSingleAction.AddNewAppointment, _
                        UltraMonthViewSingleState.ActivityInEditMode, UltraMonthViewSingleState.Day Or UltraMonthViewSingleState.NoSelectedActivities)

            rowMappings(16) = New ActionStateMapping(UltraMonthViewSingleAction.RemoveSelectedActivities, _
                        UltraMonthViewSingleState.ActivityInEditMode Or UltraMonthViewSingleState.PivotItemIsDay, UltraMonthViewSingleState.PivotItemIsActivity)

            ' The finished 17-element array is handed to the ActionStateMappingsCollection
            ' constructor.
            Return New ActionStateMappingsCollection(rowMappings)
        End Function
    End Class
End Namespace
