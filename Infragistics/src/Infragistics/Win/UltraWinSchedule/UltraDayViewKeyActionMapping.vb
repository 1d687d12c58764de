' Supplies the day view's keyboard mapping types on top of the shared key action mapping base
' classes. UltraDayViewKeyActionMapping narrows the base mapping's action and state values to
' UltraDayViewAction and UltraDayViewState, and the states are stored as Long in the base.
' UltraDayViewKeyActionMappings builds its default key table in LoadDefaultMappings and its
' per-action state table in CreateActionStateMappingsCollection. Its typed indexer and enumerator
' call VerifyMappingsAreLoaded before handing out entries. One key appears in several entries that
' are told apart by the required and disallowed day view states and special keys.
Imports System.ComponentModel
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinSchedule

    ''' <summary>
    ''' UltraDayViewKeyActionMapping
    ''' </summary>
    <Serializable()> _
    Public Class UltraDayViewKeyActionMapping
        Inherits KeyActionMappingBase
        ''' <summary>
        ''' Initializes a new instance of the <see cref="UltraDayViewKeyActionMapping"/> class.
        ''' </summary>
        ''' <param name="keyCode">Key Code.</param>
        ''' <param name="actionCode">Action Code.</param>
        ''' <param name="stateDisallowed">State Disallowed.</param>
        ''' <param name="stateRequired">State Required.</param>
        ''' <param name="specialKeysDisallowed">Special keys that are currently pressed and are not allowed.</param>
        ''' <param name="specialKeysRequired">Special keys that are required to be pressed before the action or not an action can be performed.</param>
        Public Sub New(ByVal keyCode As Keys, ByVal actionCode As UltraDayViewAction, ByVal stateDisallowed As UltraDayViewState, ByVal stateRequired As UltraDayViewState, ByVal specialKeysDisallowed As SpecialKeys, ByVal specialKeysRequired As SpecialKeys)
            ' Arguments are forwarded unchanged; this path does not go through the ActionCode
            ' setter below, so its Enum.IsDefined check is not applied here.
            MyBase.New(keyCode, actionCode, stateDisallowed, stateRequired, specialKeysDisallowed, specialKeysRequired)
        End Sub

        ''' <summary>
        ''' Return or set the Action Code.
        ''' </summary>
        <RefreshProperties(RefreshProperties.All)> _
        Public Overloads Property ActionCode() As UltraDayViewAction
            Get
                ' Casts the action stored by the base back to the day view action enumeration.
                Return DirectCast(MyBase.ActionCode, UltraDayViewAction)
            End Get
            Set(ByVal value As UltraDayViewAction)
                ' Enum.IsDefined accepts only values declared in UltraDayViewAction, so an
                ' undeclared numeric value is rejected before it reaches the base; the message
                ' text comes from SR.GetString.
                If Not System.Enum.IsDefined(GetType(UltraDayViewAction), value) Then
                    Throw New ArgumentException(SR.GetString("LE_ArgumentException_84"))
                End If

                ' Reached only for declared values, so this setter never passes an undeclared
                ' action to the base.
                MyBase.ActionCode = value
            End Set
        End Property

        ''' <summary>
        ''' Return or set the key state that cannot be present for this mapping to be activated.
        ''' </summary>
        Public Property StateDisallowed() As Infragistics.Win.UltraWinSchedule.UltraDayViewState
            Get
                ' CType on an enumeration does no range check, so a combined flag value stored in
                ' the base comes back as the same combination.
                Return CType(MyBase.StateDisallowed, UltraDayViewState)
            End Get
            Set(ByVal value As UltraDayViewState)
                ' The base keeps states as Long, so the enumeration is widened on the way in and
                ' cast back on the way out; unlike ActionCode, no validation is applied.
                MyBase.StateDisallowed = CType(value, Long)
            End Set
        End Property

        ''' <summary>
        ''' Return or set the key state that must be present for this mapping to be activated.
        ''' </summary>
        Public Property StateRequired() As Infragistics.Win.UltraWinSchedule.UltraDayViewState
            Get
                Return CType(MyBase.StateRequired, UltraDayViewState)
            End Get
            Set(ByVal value As UltraDayViewState)
                ' Same Long round trip as StateDisallowed, again without validation.
                MyBase.StateRequired = CType(value, Long)
            End Set
        End Property

    End Class

    ''' <summary>
    ''' A collection of UltraDayViewKeyActionMapping objects.
    ''' </summary>
    <System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.InheritanceDemand, Name:="FullTrust"), System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.LinkDemand, Name:="FullTrust")> _
    Public Class UltraDayViewKeyActionMappings
        Inherits KeyActionMappingsBase

        ''' <summary>
        ''' Initializes a new instance of the <see cref="UltraDayViewKeyActionMappings"/> class.
        ''' </summary>
        Public Sub New()
            MyBase.New(75)
        End Sub

        ''' <summary>
        ''' Fills the collection with the default mappings.
        ''' </summary>
        Public Overrides Sub LoadDefaultMappings()
            ' Each entry reads: key, action, disallowed states, required states, disallowed
            ' special keys, required special keys. Right and Left each map to several actions that
            ' are split by state: AppointmentsSelected, TimeSlotSelected or VisibleDaySelected
            ' pick the appointment, time slot or visible day action. The no-modifier forms of
            ' these disallow Grouping. Under Grouping, Ctrl without Shift or Shift without Ctrl
            ' keeps the day-based actions; entries that disallow ShiftCtrl go to NextColumn,
            ' PreviousColumn or the same-slot column actions. With ActiveOwnerLocked set, only the
            ' column entries that require the lock and disallow no special keys remain.
            Dim defaultMappings() As UltraDayViewKeyActionMapping = {
                New UltraDayViewKeyActionMapping(Keys.Right, UltraDayViewAction.SameTimeSlotsNextDayForSelectedAppointments, UltraDayViewState.AppointmentInEdit Or UltraDayViewState.VisibleDaySelected Or UltraDayViewState.Grouping Or UltraDayViewState.ActiveOwnerLocked, _
                UltraDayViewState.AppointmentsSelected Or UltraDayViewState.NextDayIsInMinMaxRange, SpecialKeys.None, SpecialKeys.None), _
                New UltraDayViewKeyActionMapping(Keys.Left, UltraDayViewAction.SameTimeSlotsPreviousDayForSelectedAppointments, UltraDayViewState.AppointmentInEdit Or UltraDayViewState.VisibleDaySelected Or UltraDayViewState.Grouping Or UltraDayViewState.ActiveOwnerLocked, _
                UltraDayViewState.AppointmentsSelected Or UltraDayViewState.PreviousDayIsInMinMaxRange, SpecialKeys.None, SpecialKeys.None), _
                New UltraDayViewKeyActionMapping(Keys.Right, UltraDayViewAction.SameTimeSlotNextDay, UltraDayViewState.AppointmentInEdit Or UltraDayViewState.VisibleDaySelected Or UltraDayViewState.ActiveOwnerLocked, _
                UltraDayViewState.TimeSlotSelected Or UltraDayViewState.NextDayIsInMinMaxRange Or UltraDayViewState.Grouping, SpecialKeys.Shift, SpecialKeys.Ctrl), _
                New UltraDayViewKeyActionMapping(Keys.Right, UltraDayViewAction.SameTimeSlotNextDay, UltraDayViewState.AppointmentInEdit Or UltraDayViewState.VisibleDaySelected Or UltraDayViewState.ActiveOwnerLocked, _
                UltraDayViewState.TimeSlotSelected Or UltraDayViewState.NextDayIsInMinMaxRange Or UltraDayViewState.Grouping, SpecialKeys.Ctrl, SpecialKeys.Shift), _
                New UltraDayViewKeyActionMapping(Keys.Right, UltraDayViewAction.SameTimeSlotNextDay, UltraDayViewState.AppointmentInEdit Or UltraDayViewState.VisibleDaySelected Or UltraDayViewState.Grouping Or UltraDayViewState.ActiveOwnerLocked, _
                UltraDayViewState.TimeSlotSelected Or UltraDayViewState.NextDayIsInMinMaxRange, SpecialKeys.None, SpecialKeys.None), _
                New UltraDayViewKeyActionMapping(Keys.Left, UltraDayViewAction.SameTimeSlotPreviousDay, UltraDayViewState.AppointmentInEdit Or UltraDayViewState.VisibleDaySelected Or UltraDayViewState.ActiveOwnerLocked, _
                UltraDayViewState.TimeSlotSelected Or UltraDayViewState.PreviousDayIsInMinMaxRange Or UltraDayViewState.Grouping, SpecialKeys.Shift, SpecialKeys.Ctrl), _
                New UltraDayViewKeyActionMapping(Keys.Left, UltraDayViewAction.SameTimeSlotPreviousDay, UltraDayViewState.AppointmentInEdit Or UltraDayViewState.VisibleDaySelected Or UltraDayViewState.ActiveOwnerLocked, _
                UltraDayViewState.TimeSlotSelected Or UltraDayViewState.PreviousDayIsInMinMaxRange Or UltraDayViewState.Grouping, SpecialKeys.Ctrl, SpecialKeys.Shift), _
                New UltraDayViewKeyActionMapping(Keys.Left, UltraDayViewAction.SameTimeSlotPreviousDay, UltraDayViewState.AppointmentInEdit Or UltraDayViewState.VisibleDaySelected Or UltraDayViewState.Grouping Or UltraDayViewState.ActiveOwnerLocked, _
                UltraDayViewState.TimeSlotSelected Or UltraDayViewState.PreviousDayIsInMinMaxRange, SpecialKeys.None, SpecialKeys.None), _
                New UltraDayViewKeyActionMapping(Keys.Up, UltraDayViewAction.PreviousTimeSlot, UltraDayViewState.AppointmentInEdit, UltraDayViewState.TimeSlotSelected, SpecialKeys.None, SpecialKeys.None), _
                New UltraDayViewKeyActionMapping(Keys.Up, UltraDayViewAction.PreviousTimeSlotForFirstSelectedAppointment, UltraDayViewState.AppointmentInEdit, UltraDayViewState.AppointmentsSelected, SpecialKeys.None, SpecialKeys.None), _
                New UltraDayViewKeyActionMapping(Keys.Down, UltraDayViewAction.NextTimeSlot, UltraDayViewState.AppointmentInEdit, UltraDayViewState.TimeSlotSelected, SpecialKeys.None, SpecialKeys.None), _
                New UltraDayViewKeyActionMapping(Keys.Down, UltraDayViewAction.NextTimeSlotForLastSelectedAppointment, UltraDayViewState.AppointmentInEdit, UltraDayViewState.AppointmentsSelected, SpecialKeys.None, SpecialKeys.None), _
                New UltraDayViewKeyActionMapping(Keys.Home, UltraDayViewAction.FirstWorkingHourTimeSlot, UltraDayViewState.AppointmentInEdit, UltraDayViewState.None, SpecialKeys.None, SpecialKeys.None), _
                New UltraDayViewKeyActionMapping(Keys.End, UltraDayViewAction.LastWorkingHourTimeSlot, UltraDayViewState.AppointmentInEdit, UltraDayViewState.None, SpecialKeys.None, SpecialKeys.None), _
                New UltraDayViewKeyActionMapping(Keys.PageUp, UltraDayViewAction.PageUp, UltraDayViewState.None, UltraDayViewState.None, SpecialKeys.None, SpecialKeys.None), New UltraDayViewKeyActionMapping(Keys.PageDown, UltraDayViewAction.PageDown, UltraDayViewState.None, UltraDayViewState.None, SpecialKeys.None, SpecialKeys.None), _
                New UltraDayViewKeyActionMapping(Keys.Right, UltraDayViewAction.NextVisibleDay, UltraDayViewState.AppointmentInEdit Or UltraDayViewState.ActiveOwnerLocked, _
                UltraDayViewState.VisibleDaySelected Or UltraDayViewState.Grouping, SpecialKeys.Shift, SpecialKeys.Ctrl), _
                New UltraDayViewKeyActionMapping(Keys.Right, UltraDayViewAction.NextVisibleDay, UltraDayViewState.AppointmentInEdit Or UltraDayViewState.ActiveOwnerLocked, _
                UltraDayViewState.VisibleDaySelected Or UltraDayViewState.Grouping, SpecialKeys.Ctrl, SpecialKeys.Shift), _
                New UltraDayViewKeyActionMapping(Keys.Right, UltraDayViewAction.NextVisibleDay, UltraDayViewState.AppointmentInEdit Or UltraDayViewState.Grouping Or UltraDayViewState.ActiveOwnerLocked, _
                UltraDayViewState.VisibleDaySelected, SpecialKeys.None, SpecialKeys.None), _
                New UltraDayViewKeyActionMapping(Keys.Left, UltraDayViewAction.PreviousVisibleDay, UltraDayViewState.AppointmentInEdit Or UltraDayViewState.ActiveOwnerLocked, _
                UltraDayViewState.VisibleDaySelected Or UltraDayViewState.Grouping, SpecialKeys.Shift, SpecialKeys.Ctrl), _
                New UltraDayViewKeyActionMapping(Keys.Left, UltraDayViewAction.PreviousVisibleDay, UltraDayViewState.AppointmentInEdit Or UltraDayViewState.ActiveOwnerLocked, _
                UltraDayViewState.VisibleDaySelected Or UltraDayViewState.Grouping, SpecialKeys.Ctrl, SpecialKeys.Shift), _
                New UltraDayViewKeyActionMapping(Keys.Left, UltraDayViewAction.PreviousVisibleDay, UltraDayViewState.AppointmentInEdit Or UltraDayViewState.Grouping Or UltraDayViewState.ActiveOwnerLocked, _
                UltraDayViewState.VisibleDaySelected, SpecialKeys.None, SpecialKeys.None), _
                New UltraDayViewKeyActionMapping(Keys.Delete, UltraDayViewAction.DeleteSelectedAppointments, UltraDayViewState.AppointmentInEdit, UltraDayViewState.AppointmentsSelected, SpecialKeys.None, SpecialKeys.None), _
                New UltraDayViewKeyActionMapping(Keys.Enter, UltraDayViewAction.EndCurrentEditSaveChanges, UltraDayViewState.None, UltraDayViewState.AppointmentInEdit, SpecialKeys.All, SpecialKeys.None), _
                New UltraDayViewKeyActionMapping(Keys.Escape, UltraDayViewAction.EndCurrentEditDiscardChanges, UltraDayViewState.None, UltraDayViewState.AppointmentInEdit, SpecialKeys.All, SpecialKeys.None), _
                New UltraDayViewKeyActionMapping(Keys.F2, UltraDayViewAction.EnterEditMode, UltraDayViewState.AppointmentInEdit Or UltraDayViewState.DraggingAppointments Or UltraDayViewState.ResizingAppointment, _
                UltraDayViewState.AppointmentsSelected, SpecialKeys.All, SpecialKeys.None), _
                New UltraDayViewKeyActionMapping(Keys.Right, UltraDayViewAction.NextColumn, UltraDayViewState.AppointmentInEdit Or UltraDayViewState.ActiveOwnerLocked, _
                UltraDayViewState.VisibleDaySelected Or UltraDayViewState.Grouping, SpecialKeys.ShiftCtrl, SpecialKeys.None), _
                New UltraDayViewKeyActionMapping(Keys.Right, UltraDayViewAction.NextColumn, UltraDayViewState.AppointmentInEdit, _
                UltraDayViewState.VisibleDaySelected Or UltraDayViewState.Grouping Or UltraDayViewState.ActiveOwnerLocked, SpecialKeys.None, SpecialKeys.None), _
                New UltraDayViewKeyActionMapping(Keys.Left, UltraDayViewAction.PreviousColumn, UltraDayViewState.AppointmentInEdit Or UltraDayViewState.ActiveOwnerLocked, _
                UltraDayViewState.VisibleDaySelected Or UltraDayViewState.Grouping, SpecialKeys.ShiftCtrl, SpecialKeys.None), _
                New UltraDayViewKeyActionMapping(Keys.Left, UltraDayViewAction.PreviousColumn, UltraDayViewState.AppointmentInEdit, _
                UltraDayViewState.VisibleDaySelected Or UltraDayViewState.Grouping Or UltraDayViewState.ActiveOwnerLocked, SpecialKeys.None, SpecialKeys.None), _
                New UltraDayViewKeyActionMapping(Keys.Right, UltraDayViewAction.SameTimeSlotNextColumn, UltraDayViewState.AppointmentInEdit Or UltraDayViewState.VisibleDaySelected Or UltraDayViewState.ActiveOwnerLocked, _
                UltraDayViewState.TimeSlotSelected Or UltraDayViewState.NextDayIsInMinMaxRange Or UltraDayViewState.Grouping, SpecialKeys.ShiftCtrl, SpecialKeys.None), _
                New UltraDayViewKeyActionMapping(Keys.Right, UltraDayViewAction.SameTimeSlotNextColumn, UltraDayViewState.AppointmentInEdit Or UltraDayViewState.VisibleDaySelected, _
                UltraDayViewState.TimeSlotSelected Or UltraDayViewState.NextDayIsInMinMaxRange Or UltraDayViewState.Grouping Or UltraDayViewState.ActiveOwnerLocked, SpecialKeys.None, SpecialKeys.None), _
                New UltraDayViewKeyActionMapping(Keys.Left, UltraDayViewAction.SameTimeSlotPreviousColumn, UltraDayViewState.AppointmentInEdit Or UltraDayViewState.VisibleDaySelected Or UltraDayViewState.ActiveOwnerLocked, _
                UltraDayViewState.TimeSlotSelected Or UltraDayViewState.PreviousDayIsInMinMaxRange Or UltraDayViewState.Grouping, SpecialKeys.ShiftCtrl, SpecialKeys.None), _
                New UltraDayViewKeyActionMapping(Keys.Left, UltraDayViewAction.SameTimeSlotPreviousColumn, UltraDayViewState.AppointmentInEdit Or UltraDayViewState.VisibleDaySelected, _
                UltraDayViewState.TimeSlotSelected Or UltraDayViewState.PreviousDayIsInMinMaxRange Or UltraDayViewState.Grouping Or UltraDayViewState.ActiveOwnerLocked, SpecialKeys.None, SpecialKeys.None), _
                New UltraDayViewKeyActionMapping(Keys.Enter, UltraDayViewAction.CreateAppointmentAndEnterEditMode, UltraDayViewState.AppointmentInEdit Or UltraDayViewState.DraggingAppointments Or UltraDayViewState.ResizingAppointment, UltraDayViewState.TimeSlotSelected Or UltraDayViewState.AutoAppointmentCreate, SpecialKeys.All, SpecialKeys.None), _
                New UltraDayViewKeyActionMapping(Keys.Enter, UltraDayViewAction.CreateAppointmentAndEnterEditMode, UltraDayViewState.AppointmentInEdit Or UltraDayViewState.DraggingAppointments Or UltraDayViewState.ResizingAppointment, UltraDayViewState.VisibleDaySelected Or UltraDayViewState.AutoAppointmentCreate, SpecialKeys.All, SpecialKeys.None)
            }

            ' Worked case: with Grouping, TimeSlotSelected and NextDayIsInMinMaxRange set and
            ' ActiveOwnerLocked clear, the no-modifier SameTimeSlotNextDay entry fails because it
            ' disallows Grouping, while Ctrl alone satisfies the SameTimeSlotNextDay entry that
            ' requires Ctrl and disallows Shift. Once ActiveOwnerLocked is set, both modifier
            ' SameTimeSlotNextDay entries fail. The second SameTimeSlotNextColumn entry is then
            ' satisfied whatever modifiers are held.
            Dim mapping As UltraDayViewKeyActionMapping
            ' Enter's entries split on AppointmentInEdit: while editing it maps to
            ' EndCurrentEditSaveChanges. Otherwise, with AutoAppointmentCreate plus a selected
            ' time slot or visible day, and no drag or resize in progress, it maps to
            ' CreateAppointmentAndEnterEditMode. Escape, F2 and both Enter forms disallow
            ' SpecialKeys.All, while Delete disallows no special keys.
            For Each mapping In defaultMappings
                ' Entries are added in array order; Up and Down choose between the time slot
                ' actions and the first or last selected appointment actions by TimeSlotSelected
                ' versus AppointmentsSelected. Home and End have no required state, and PageUp and
                ' PageDown carry no state or special-key conditions at all.
                Me.Add(mapping)
            Next
        End Sub

        ''' <summary>
        ''' Gets or sets the item at the specified index
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Default Public Overloads Property Item(ByVal index As Integer) As UltraDayViewKeyActionMapping
            Get
                ' Each typed accessor calls VerifyMappingsAreLoaded before touching the list.
                Me.VerifyMappingsAreLoaded()

                ' GetItem returns an object that is cast back to the day view mapping type.
                Return CType(Me.GetItem(index), UltraDayViewKeyActionMapping)
            End Get
            Set(ByVal Value As UltraDayViewKeyActionMapping)
                Me.VerifyMappingsAreLoaded()

                ' Writes straight into the base List at index, replacing the entry stored there.
                MyBase.List(index) = Value
            End Set
        End Property

        ''' <summary>
        ''' Return an enumerator for this collection.
        ''' </summary>
        ''' <returns>Returns a <see cref="UltraDayViewKeyActionMappingEnumerator"/> object</returns>
        Public Overloads Function GetEnumerator() As UltraDayViewKeyActionMappingEnumerator
            ' Applies the same load check as the indexer, so For Each over this collection yields
            ' UltraDayViewKeyActionMapping values.
            Me.VerifyMappingsAreLoaded()

            Return New UltraDayViewKeyActionMappingEnumerator(Me)
        End Function

        ''' <summary>
        ''' Copies the contents to the specified destination.
        ''' </summary>
        ''' <param name="array">Target object</param>
        ''' <param name="index">Start from destination index.</param>
        Public Sub CopyTo(ByVal array() As UltraDayViewKeyActionMapping, ByVal index As Integer)
            ' Typed overload that forwards to the base CopyTo.
            MyBase.CopyTo(array, index)
        End Sub

        ''' <summary>
        ''' Builds the per-action state table: each ActionStateMapping pairs an action with a
        ''' disallowed state and a required state, both widened to Long. The pairs follow the key
        ''' table with its Grouping, ActiveOwnerLocked and special-key conditions left out, and some
        ''' are looser still. For example, SameTimeSlotNextDay requires only TimeSlotSelected here,
        ''' while its key entries also require NextDayIsInMinMaxRange.
        ''' </summary>
        Protected Overloads Overrides Function CreateActionStateMappingsCollection() As KeyActionMappingsBase.ActionStateMappingsCollection
            ' CreateAppointmentAndEnterEditMode appears twice, once requiring TimeSlotSelected and
            ' once VisibleDaySelected, matching its two Enter entries without
            ' AutoAppointmentCreate. PreviousTimeSlotForFirstSelectedAppointment and
            ' NextTimeSlotForLastSelectedAppointment also disallow VisibleDaySelected here, which
            ' their key entries do not.
            Return New KeyActionMappingsBase.ActionStateMappingsCollection( _
                New KeyActionMappingsBase.ActionStateMapping() { _
                    New KeyActionMappingsBase.ActionStateMapping(UltraDayViewAction.SameTimeSlotsNextDayForSelectedAppointments, CType(UltraDayViewState.AppointmentInEdit Or UltraDayViewState.VisibleDaySelected, Long), CType(UltraDayViewState.AppointmentsSelected Or UltraDayViewState.NextDayIsInMinMaxRange, Long)), _
        New KeyActionMappingsBase.ActionStateMapping(UltraDayViewAction.SameTimeSlotsPreviousDayForSelectedAppointments, CType(UltraDayViewState.AppointmentInEdit Or UltraDayViewState.VisibleDaySelected, Long), CType(UltraDayViewState.AppointmentsSelected Or UltraDayViewState.PreviousDayIsInMinMaxRange, Long)), _
        New KeyActionMappingsBase.ActionStateMapping(UltraDayViewAction.PreviousTimeSlotForFirstSelectedAppointment, CType(UltraDayViewState.AppointmentInEdit Or UltraDayViewState.VisibleDaySelected, Long), CType(UltraDayViewState.AppointmentsSelected, Long)), _
        New KeyActionMappingsBase.ActionStateMapping(UltraDayViewAction.NextTimeSlotForLastSelectedAppointment, CType(UltraDayViewState.AppointmentInEdit Or UltraDayViewState.VisibleDaySelected, Long), CType(UltraDayViewState.AppointmentsSelected, Long)), _
        New KeyActionMappingsBase.ActionStateMapping(UltraDayViewAction.SameTimeSlotNextDay, CType(UltraDayViewState.AppointmentInEdit Or UltraDayViewState.VisibleDaySelected, Long), CType(UltraDayViewState.TimeSlotSelected, Long)), _
        New KeyActionMappingsBase.ActionStateMapping(UltraDayViewAction.SameTimeSlotPreviousDay, CType(UltraDayViewState.AppointmentInEdit Or UltraDayViewState.VisibleDaySelected, Long), CType(UltraDayViewState.TimeSlotSelected, Long)), _
        New KeyActionMappingsBase.ActionStateMapping(UltraDayViewAction.PreviousTimeSlot, CType(UltraDayViewState.AppointmentInEdit, Long), CType(UltraDayViewState.TimeSlotSelected, Long)), _
        New KeyActionMappingsBase.ActionStateMapping(UltraDayViewAction.NextTimeSlot, CType(UltraDayViewState.AppointmentInEdit, Long), CType(UltraDayViewState.TimeSlotSelected, Long)), _
        New KeyActionMappingsBase.ActionStateMapping(UltraDayViewAction.FirstWorkingHourTimeSlot, CType(UltraDayViewState.AppointmentInEdit, Long), CType(UltraDayViewState.None, Long)), _
        New KeyActionMappingsBase.ActionStateMapping(UltraDayViewAction.LastWorkingHourTimeSlot, CType(UltraDayViewState.AppointmentInEdit, Long), CType(UltraDayViewState.None, Long)), _
        New KeyActionMappingsBase.ActionStateMapping(UltraDayViewAction.PageUp, CType(UltraDayViewState.None, Long), CType(UltraDayViewState.None, Long)), New KeyActionMappingsBase.ActionStateMapping(UltraDayViewAction.PageDown, CType(UltraDayViewState.None, Long), CType(UltraDayViewState.None, Long)), _
        New KeyActionMappingsBase.ActionStateMapping(UltraDayViewAction.NextVisibleDay, CType(UltraDayViewState.AppointmentInEdit, Long), CType(UltraDayViewState.VisibleDaySelected, Long)), _
        New KeyActionMappingsBase.ActionStateMapping(UltraDayViewAction.PreviousVisibleDay, CType(UltraDayViewState.AppointmentInEdit, Long), CType(UltraDayViewState.VisibleDaySelected, Long)), _
        New KeyActionMappingsBase.ActionStateMapping(UltraDayViewAction.DeleteSelectedAppointments, CType(UltraDayViewState.AppointmentInEdit, Long), CType(UltraDayViewState.AppointmentsSelected, Long)), _
        New KeyActionMappingsBase.ActionStateMapping(UltraDayViewAction.EndCurrentEditSaveChanges, CType(UltraDayViewState.None, Long), CType(UltraDayViewState.AppointmentInEdit, Long)), _
        New KeyActionMappingsBase.ActionStateMapping(UltraDayViewAction.EndCurrentEditDiscardChanges, CType(UltraDayViewState.None, Long), CType(UltraDayViewState.AppointmentInEdit, Long)), _
        New KeyActionMappingsBase.ActionStateMapping(UltraDayViewAction.EnterEditMode, CType(UltraDayViewState.AppointmentInEdit Or UltraDayViewState.DraggingAppointments Or UltraDayViewState.ResizingAppointment, Long), CType(UltraDayViewState.AppointmentsSelected, Long)), _
        New KeyActionMappingsBase.ActionStateMapping(UltraDayViewAction.SameTimeSlotNextColumn, CType(UltraDayViewState.AppointmentInEdit Or UltraDayViewState.VisibleDaySelected, Long), CType(UltraDayViewState.TimeSlotSelected, Long)), _
        New KeyActionMappingsBase.ActionStateMapping(UltraDayViewAction.SameTimeSlotPreviousColumn, CType(UltraDayViewState.AppointmentInEdit Or UltraDayViewState.VisibleDaySelected, Long), CType(UltraDayViewState.TimeSlotSelected, Long)), _
        New KeyActionMappingsBase.ActionStateMapping(UltraDayViewAction.NextColumn, CType(UltraDayViewState.AppointmentInEdit, Long), CType(UltraDayViewState.VisibleDaySelected, Long)), _
        New KeyActionMappingsBase.ActionStateMapping(UltraDayViewAction.PreviousColumn, CType(UltraDayViewState.AppointmentInEdit, Long), CType(UltraDayViewState.VisibleDaySelected, Long)), _
        New KeyActionMappingsBase.ActionStateMapping(UltraDayViewAction.CreateAppointmentAndEnterEditMode, CType(UltraDayViewState.AppointmentInEdit Or UltraDayViewState.DraggingAppointments Or UltraDayViewState.ResizingAppointment, Long), CType(UltraDayViewState.TimeSlotSelected, Long)), _
            New KeyActionMappingsBase.ActionStateMapping(UltraDayViewAction.CreateAppointmentAndEnterEditMode, CType(UltraDayViewState.AppointmentInEdit Or UltraDayViewState.DraggingAppointments Or UltraDayViewState.ResizingAppointment, Long), CType(UltraDayViewState.VisibleDaySelected, Long)) _
                             })
        End Function


        ''' <summary>
        ''' UltraDayViewKeyActionMappingEnumerator
        ''' </summary>
        <System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.InheritanceDemand, Name:="FullTrust"), System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.LinkDemand, Name:="FullTrust")> _
        Public Class UltraDayViewKeyActionMappingEnumerator
            Inherits DisposableObjectEnumeratorBase

            ''' <summary>
            ''' Initializes a new instance of the <see cref="UltraDayViewKeyActionMappingEnumerator"/> class.
            ''' </summary>
            ''' <param name="mappings">Target object</param>
            Public Sub New(ByVal mappings As UltraDayViewKeyActionMappings)
                ' GetEnumerator creates this enumerator after the load check; traversal itself is
                ' handled by DisposableObjectEnumeratorBase.
                MyBase.New(mappings)
            End Sub

            ''' <summary>
            ''' Gets the current key action mapping on which the enumerator is currently positioned.
            ''' </summary>
            Public Shadows ReadOnly Property Current() As UltraDayViewKeyActionMapping
                Get
                    ' Shadows the base Current and casts the current item to the day view mapping
                    ' type; the cast throws InvalidCastException if the item is of another type.
                    Return CType(MyBase.Current, UltraDayViewKeyActionMapping)
                End Get
            End Property
        End Class
    End Class
End Namespace
