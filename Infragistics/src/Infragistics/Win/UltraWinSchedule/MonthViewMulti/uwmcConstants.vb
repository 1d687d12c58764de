' Supplies the default keyboard behaviour for the multi-month calendar. It does this through a
' typed collection of key-to-action mappings and a parallel table that records which control
' states each action needs. LoadDefaultMappings fills the collection with rows pairing a key and
' modifier combination with a MonthViewMultiAction. The Item property and GetEnumerator both call
' VerifyMappingsAreLoaded before reading the list, so callers using them see those default rows.
' The nested enumerator casts each element to KeyActionMapping, so For Each over the collection
' yields typed items.
#Region " Imports and Constants "

Option Strict On
Option Explicit On
Option Infer Off


Imports System
Imports System.ComponentModel

Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinSchedule.MonthViewMulti

' We need to disable the std infragistics comments since we have embedded the
' crefs to the infragistics assemblies within these comments.
'
#Disable Warning IG003	' Invalid cref value

#End Region ' Imports and Constants

Namespace Infragistics.Win.UltraWinSchedule.MonthViewMulti

#Region "KeyActionMappings Class"

	''' <summary>
	''' A collection class for <b>KeyActionMapping</b> instances.
	''' </summary>
	''' <seealso cref="KeyActionMapping">KeyActionMapping structure</seealso>
	''' <remarks>
	''' <p class="body">For more information on key mappings, please see <see cref="UltraMonthViewMulti.KeyActionMappings"/> property of <see cref="UltraMonthViewMulti"/> control.</p>
	''' </remarks>
	Public Class KeyActionMappings
		Inherits KeyActionMappingsBase

        ''' <summary>
        ''' Initializes a new instance of the <see cref="KeyActionMappings"/> class.
        ''' </summary>
        Public Sub New()
            ' The value handed to the base constructor is the number of values defined in
            ' MonthViewMultiAction, read through reflection at run time. Adding or removing an
            ' action in that enum therefore changes this count without any edit here.
            MyBase.New(System.Enum.GetValues(GetType(MonthViewMultiAction)).Length)
        End Sub

        ''' <summary>
        ''' Loads the default key action mappings.  This method should overridden
        ''' by derived classes in order to initialize default key mappings
        ''' when the <see cref="KeyActionMappings"/> property is first accessed.
        ''' </summary>
        Public Overrides Sub LoadDefaultMappings()
            ' Add the default key mappings.
			Dim mappings() As KeyActionMapping = New KeyActionMapping() { _
				New KeyActionMapping(System.Windows.Forms.Keys.Left, MonthViewMultiAction.PreviousDay, MonthViewMultiState.None, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths, SpecialKeys.AltCtrl, SpecialKeys.None), _
				New KeyActionMapping(System.Windows.Forms.Keys.Right, MonthViewMultiAction.NextDay, MonthViewMultiState.None, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths, SpecialKeys.AltCtrl, SpecialKeys.None), _
				New KeyActionMapping(System.Windows.Forms.Keys.Left, MonthViewMultiAction.PreviousDayKeepSelection, MonthViewMultiState.None, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths, SpecialKeys.Alt, SpecialKeys.Ctrl), _
				New KeyActionMapping(System.Windows.Forms.Keys.Right, MonthViewMultiAction.NextDayKeepSelection, MonthViewMultiState.None, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths, SpecialKeys.Alt, SpecialKeys.Ctrl), _
				New KeyActionMapping(System.Windows.Forms.Keys.Up, MonthViewMultiAction.SameDayInPreviousWeek, MonthViewMultiState.None, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths, SpecialKeys.AltCtrl, SpecialKeys.None), _
				New KeyActionMapping(System.Windows.Forms.Keys.Down, MonthViewMultiAction.SameDayInNextWeek, MonthViewMultiState.None, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths, SpecialKeys.AltCtrl, SpecialKeys.None), _
				New KeyActionMapping(System.Windows.Forms.Keys.Up, MonthViewMultiAction.SameDayInPreviousWeekKeepSelection, MonthViewMultiState.None, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths, SpecialKeys.Alt, SpecialKeys.Ctrl), _
				New KeyActionMapping(System.Windows.Forms.Keys.Down, MonthViewMultiAction.SameDayInNextWeekKeepSelection, MonthViewMultiState.None, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths, SpecialKeys.Alt, SpecialKeys.Ctrl), _
				New KeyActionMapping(System.Windows.Forms.Keys.Up, MonthViewMultiAction.ScrollPrevious, MonthViewMultiState.None, MonthViewMultiState.VisibleMonths, SpecialKeys.Shift, SpecialKeys.Alt), _
				New KeyActionMapping(System.Windows.Forms.Keys.Down, MonthViewMultiAction.ScrollNext, MonthViewMultiState.None, MonthViewMultiState.VisibleMonths, SpecialKeys.Shift, SpecialKeys.Alt), _
				New KeyActionMapping(System.Windows.Forms.Keys.Home, MonthViewMultiAction.FirstVisibleDayOfWeek, MonthViewMultiState.None, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths, SpecialKeys.AltCtrl, SpecialKeys.None), _
				New KeyActionMapping(System.Windows.Forms.Keys.End, MonthViewMultiAction.LastVisibleDayOfWeek, MonthViewMultiState.None, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths, SpecialKeys.AltCtrl, SpecialKeys.None), _
				New KeyActionMapping(System.Windows.Forms.Keys.Home, MonthViewMultiAction.FirstVisibleDayOfWeekKeepSelection, MonthViewMultiState.None, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths, SpecialKeys.Alt, SpecialKeys.Ctrl), _
				New KeyActionMapping(System.Windows.Forms.Keys.End, MonthViewMultiAction.LastVisibleDayOfWeekKeepSelection, MonthViewMultiState.None, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths, SpecialKeys.Alt, SpecialKeys.Ctrl), _
				New KeyActionMapping(System.Windows.Forms.Keys.Home, MonthViewMultiAction.FirstDayOfMonth, MonthViewMultiState.None, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths, SpecialKeys.Ctrl, SpecialKeys.Alt), _
				New KeyActionMapping(System.Windows.Forms.Keys.End, MonthViewMultiAction.LastDayOfMonth, MonthViewMultiState.None, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths, SpecialKeys.Ctrl, SpecialKeys.Alt), _
				New KeyActionMapping(System.Windows.Forms.Keys.Home, MonthViewMultiAction.FirstDayOfMonthKeepSelection, MonthViewMultiState.None, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths, SpecialKeys.None, SpecialKeys.AltCtrl), _
				New KeyActionMapping(System.Windows.Forms.Keys.End, MonthViewMultiAction.LastDayOfMonthKeepSelection, MonthViewMultiState.None, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths, SpecialKeys.None, SpecialKeys.AltCtrl), _
				New KeyActionMapping(System.Windows.Forms.Keys.PageUp, MonthViewMultiAction.SameDayInPreviousMonth, MonthViewMultiState.None, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths, SpecialKeys.AltCtrl, SpecialKeys.None), _
				New KeyActionMapping(System.Windows.Forms.Keys.PageDown, MonthViewMultiAction.SameDayInNextMonth, MonthViewMultiState.None, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths, SpecialKeys.AltCtrl, SpecialKeys.None), _
				New KeyActionMapping(System.Windows.Forms.Keys.PageUp, MonthViewMultiAction.SameDayInPreviousMonthKeepSelection, MonthViewMultiState.None, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths, SpecialKeys.Alt, SpecialKeys.Ctrl), _
				New KeyActionMapping(System.Windows.Forms.Keys.PageDown, MonthViewMultiAction.SameDayInNextMonthKeepSelection, MonthViewMultiState.None, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths, SpecialKeys.Alt, SpecialKeys.Ctrl), _
				New KeyActionMapping(System.Windows.Forms.Keys.PageUp, MonthViewMultiAction.FirstVisibleDay, MonthViewMultiState.None, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths, SpecialKeys.Ctrl, SpecialKeys.Alt), _
				New KeyActionMapping(System.Windows.Forms.Keys.PageDown, MonthViewMultiAction.LastVisibleDay, MonthViewMultiState.None, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths, SpecialKeys.Ctrl, SpecialKeys.Alt), _
				New KeyActionMapping(System.Windows.Forms.Keys.PageUp, MonthViewMultiAction.FirstVisibleDayKeepSelection, MonthViewMultiState.None, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths, SpecialKeys.None, SpecialKeys.AltCtrl), _
				New KeyActionMapping(System.Windows.Forms.Keys.PageDown, MonthViewMultiAction.LastVisibleDayKeepSelection, MonthViewMultiState.None, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths, SpecialKeys.None, SpecialKeys.AltCtrl), _
				New KeyActionMapping(System.Windows.Forms.Keys.Tab, MonthViewMultiAction.PreviousControl, MonthViewMultiState.None, MonthViewMultiState.None, SpecialKeys.AltCtrl, SpecialKeys.Shift), _
				New KeyActionMapping(System.Windows.Forms.Keys.Tab, MonthViewMultiAction.NextControl, MonthViewMultiState.None, MonthViewMultiState.None, SpecialKeys.All, SpecialKeys.None), _
				New KeyActionMapping(System.Windows.Forms.Keys.Space, MonthViewMultiAction.ToggleDaySelection, MonthViewMultiState.None, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths, SpecialKeys.Alt, SpecialKeys.Ctrl), _
				New KeyActionMapping(System.Windows.Forms.Keys.Escape, MonthViewMultiAction.CloseMonthPopup, MonthViewMultiState.None, MonthViewMultiState.MonthPopupDisplayed, SpecialKeys.All, SpecialKeys.None) _
				}

			' Iterate through each of the default mappings.
            For Each mapping As KeyActionMapping In mappings
                ' Rows are added in the order the array lists them, so one key can hold several
                ' entries. They are told apart by the action's required state and by the last two
                ' SpecialKeys arguments. The fifth argument holds the modifiers listed as excluded
                ' and the sixth those listed as required. For Home the pairs are (AltCtrl, None),
                ' (Alt, Ctrl), (Ctrl, Alt) and (None, AltCtrl). So plain Home, Ctrl+Home, Alt+Home
                ' and Ctrl+Alt+Home select FirstVisibleDayOfWeek, its KeepSelection form,
                ' FirstDayOfMonth and its KeepSelection form. Up and Down also have a
                ' Shift-excluded, Alt-required row for ScrollPrevious and ScrollNext, which needs
                ' only VisibleMonths.
                Me.Add(mapping)
            Next
        End Sub

        ''' <summary>
        ''' Returns or sets a particular <b>KeyActionMapping</b> based on its position within the collection.
        ''' </summary>
        ''' <param name="index">The index of the <b>KeyActionMapping</b> to return or set.</param>
        ''' <value>The <b>KeyActionMapping</b> to set at the specified location.</value>
        ''' <returns>The <b>KeyActionMapping</b> at the specified location.</returns>
        Default Public Overloads Property Item(ByVal index As Integer) As KeyActionMapping
            Get
                ' Verify that the key mappings have been loaded.
                Me.VerifyMappingsAreLoaded()

                ' Return the requested item.
                Return CType(MyBase.GetItem(index), KeyActionMapping)
            End Get
            Set(ByVal Value As KeyActionMapping)
                ' Verify that the key mappings have been loaded.
                Me.VerifyMappingsAreLoaded()

                ' Set indexer to new value.
                MyBase.List.Item(index) = Value
            End Set
        End Property

        ''' <summary>
        ''' Retrieves an enumerator which can be used to iterate through this collection.
        ''' </summary>
        ''' <returns>An enumerator instance which can be used to iterate through this collection.</returns>
        Public Overloads Function GetEnumerator() As KeyActionMappingEnumerator
            ' Verify that the key mappings have been loaded.
            Me.VerifyMappingsAreLoaded()

            ' The enumerator is given this collection itself rather than a copy of its items.
            ' Because the load check runs first, enumeration starts over the list as it stands
            ' after that check.
            Return New KeyActionMappingEnumerator(Me)
        End Function

        ''' <summary>
        ''' Copies the elements of the <see cref="KeyActionMappingsBase"/> to an <see cref="System.Array"/>-compatible one-dimensional Array, starting at the specified index of the target array.
        ''' </summary>
        ''' <param name="array">The one-dimensional <b>Array</b> that is the destination of the elements copied from this collection of strings. The <b>Array</b> must have zero-based indexing.</param>
        ''' <param name="index">The zero-based index in array at which copying begins.</param>
        Public Overloads Sub CopyTo(ByVal array As KeyActionMapping(), ByVal index As Integer)
            ' This overload narrows the destination to a KeyActionMapping array and forwards the
            ' copy unchanged to the base CopyTo with the same starting index. Unlike Item and
            ' GetEnumerator, it makes no load check of its own before copying.
            MyBase.CopyTo(array, index)
        End Sub

		''' <summary>
		''' Builds the per-action state table the base class asks for through this override. It has
		''' one entry for each action in the default key table, in the same order: thirty entries
		''' for thirty key rows. The third argument of each entry repeats the required state given
		''' to that action's key rows. Navigation actions need ActiveDay and VisibleMonths, and the
		''' two scroll actions need only VisibleMonths.
		''' </summary>
		Protected Overrides Function CreateActionStateMappingsCollection() As KeyActionMappingsBase.ActionStateMappingsCollection
			' A new array and a new collection are built on every call, so nothing is shared
			' between calls. PreviousControl and NextControl get 0 for both state values, matching
			' key rows that require no state. CloseMonthPopup depends only on MonthPopupDisplayed,
			' as its Escape row does. Every entry passes 0 as its second argument.
			Return New ActionStateMappingsCollection( New ActionStateMapping() { _
				New ActionStateMapping(MonthViewMultiAction.PreviousDay, 0, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths), _
				New ActionStateMapping(MonthViewMultiAction.NextDay, 0, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths), _
				New ActionStateMapping(MonthViewMultiAction.PreviousDayKeepSelection, 0, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths), _
				New ActionStateMapping(MonthViewMultiAction.NextDayKeepSelection, 0, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths), _
				New ActionStateMapping(MonthViewMultiAction.SameDayInPreviousWeek, 0, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths), _
				New ActionStateMapping(MonthViewMultiAction.SameDayInNextWeek, 0, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths), _
				New ActionStateMapping(MonthViewMultiAction.SameDayInPreviousWeekKeepSelection, 0, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths), _
				New ActionStateMapping(MonthViewMultiAction.SameDayInNextWeekKeepSelection, 0, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths), _
				New ActionStateMapping(MonthViewMultiAction.ScrollPrevious, 0, MonthViewMultiState.VisibleMonths), _
				New ActionStateMapping(MonthViewMultiAction.ScrollNext, 0, MonthViewMultiState.VisibleMonths), _
				New ActionStateMapping(MonthViewMultiAction.FirstVisibleDayOfWeek, 0, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths), _
				New ActionStateMapping(MonthViewMultiAction.LastVisibleDayOfWeek, 0, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths), _
				New ActionStateMapping(MonthViewMultiAction.FirstVisibleDayOfWeekKeepSelection, 0, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths), _
				New ActionStateMapping(MonthViewMultiAction.LastVisibleDayOfWeekKeepSelection, 0, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths), _
				New ActionStateMapping(MonthViewMultiAction.FirstDayOfMonth, 0, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths), _
				New ActionStateMapping(MonthViewMultiAction.LastDayOfMonth, 0, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths), _
				New ActionStateMapping(MonthViewMultiAction.FirstDayOfMonthKeepSelection, 0, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths), _
				New ActionStateMapping(MonthViewMultiAction.LastDayOfMonthKeepSelection, 0, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths), _
				New ActionStateMapping(MonthViewMultiAction.SameDayInPreviousMonth, 0, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths), _
				New ActionStateMapping(MonthViewMultiAction.SameDayInNextMonth, 0, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths), _
				New ActionStateMapping(MonthViewMultiAction.SameDayInPreviousMonthKeepSelection, 0, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths), _
				New ActionStateMapping(MonthViewMultiAction.SameDayInNextMonthKeepSelection, 0, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths), _
				New ActionStateMapping(MonthViewMultiAction.FirstVisibleDay, 0, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths), _
				New ActionStateMapping(MonthViewMultiAction.LastVisibleDay, 0, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths), _
				New ActionStateMapping(MonthViewMultiAction.FirstVisibleDayKeepSelection, 0, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths), _
				New ActionStateMapping(MonthViewMultiAction.LastVisibleDayKeepSelection, 0, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths), _
				New ActionStateMapping(MonthViewMultiAction.PreviousControl, 0, 0), _
				New ActionStateMapping(MonthViewMultiAction.NextControl, 0, 0), _
				New ActionStateMapping(MonthViewMultiAction.ToggleDaySelection, 0, MonthViewMultiState.ActiveDay Or MonthViewMultiState.VisibleMonths), _
				New ActionStateMapping(MonthViewMultiAction.CloseMonthPopup, 0, MonthViewMultiState.MonthPopupDisplayed) _
			} )
		End Function	' CreateActionStateMappingsCollection

#Region "KeyActionMappingEnumerator Class"

		''' <summary>
		''' Type-safe enumerator used to iterate through the KeyActionMappings collection.
		''' </summary>
		Public Class KeyActionMappingEnumerator
			Inherits DisposableObjectEnumeratorBase

			''' <summary>
			''' Takes the KeyActionMappings instance to walk. GetEnumerator passes the owning
			''' collection here after ensuring the defaults are loaded.
			''' </summary>
			Public Sub New(ByVal mappings As KeyActionMappings)
				' All iteration state lives in DisposableObjectEnumeratorBase. This class adds
				' only the typed Current property.
				MyBase.New(mappings)
			End Sub

			''' <summary>
			''' Declared Overloads so that code holding a KeyActionMappingEnumerator sees a
			''' KeyActionMapping-typed Current instead of the base Object-typed one. For Each over
			''' the collection then gives typed items with no cast at the call site.
			''' </summary>
			Public Overloads ReadOnly Property Current() As KeyActionMapping
				Get
					' Casting Me to IEnumerator reaches the untyped Current implemented by the
					' base enumerator. That value is then converted with CType. If the element is
					' not a KeyActionMapping, CType raises InvalidCastException.
					Return CType(CType(Me, System.Collections.IEnumerator).Current, KeyActionMapping)
				End Get
			End Property
		End Class

#End Region ' KeyActionMappingEnumerator Class

	End Class

#End Region ' KeyActionMappings Class

End Namespace ' Infragistics.Win.UltraWinSchedule.MonthViewMulti
