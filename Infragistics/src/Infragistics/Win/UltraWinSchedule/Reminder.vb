' Holds an appointment's reminder settings: how long before the start it shows, in which units,
' whether it is on, its dialog text and its snooze state. When the reminder is attached to an
' appointment, the display interval, its units and the enabled flag are read from and written to
' the appointment's bound data. For an occurrence of a recurring series, those values come from
' its variance or from the series root, and writing one first turns the occurrence into a
' variance. Reset restores defaults while variance creation is suspended, the ISerializable
' members store only non-default values, and ReminderDate combines the settings into the moment
' the reminder is due. A nested converter lets designer code recreate an instance through its
' parameterless constructor.
Imports System
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports System.Drawing
Imports System.Security.Permissions
Imports System.Reflection

Imports System.Globalization
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports System.Runtime.Remoting.Messaging

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinSchedule

Namespace Infragistics.Win.UltraWinSchedule

#Region "Reminder Class"

    <Serializable(), TypeConverter(GetType(Reminder.ReminderTypeConverter))> _
    Partial Public Class Reminder
        Inherits Infragistics.Shared.SubObjectBase
		Implements ISerializable

        ''' <summary>
        ''' Defaults used by the Reset methods and the ShouldSerialize checks; a field equal to its
        ''' default is left out of serialization.
        ''' </summary>
        Friend Const dialogTextDefault As String = ""
        Friend Const displayIntervalDefault As Integer = 15
	    Friend Const displayIntervalUnitsDefault As DisplayIntervalUnits = DisplayIntervalUnits.Minutes
	    Friend Const enabledDefault As Boolean = False
		Private Const snoozeIntervalUnitsDefault As SnoozeIntervalUnits = SnoozeIntervalUnits.Minutes
		Private Const snoozeIntervalDefault As Integer = 5
		Private Const snoozedDefault As Boolean = False
		''' <summary>
		''' Lowest value the display and snooze interval setters accept: zero is allowed and
		''' negatives throw.
		''' </summary>
		Private Const intervalMinValue As Integer = 0
		Private _snoozeIntervalUnits As SnoozeIntervalUnits
		Private _snoozeInterval As Integer
		Private _snoozed As Boolean

        ''' <summary>
        ''' Null for a standalone reminder; while it is null, every bound-data, variance and root
        ''' lookup below is skipped.
        ''' </summary>
        Private owningAppointment As Appointment = Nothing
        Private _dialogText As String = Reminder.dialogTextDefault
		Private _displayInterval As Integer = Reminder.displayIntervalDefault
	    Private _displayIntervalUnits As DisplayIntervalUnits = Reminder.displayIntervalUnitsDefault
	    Private _enabled As Boolean = Reminder.enabledDefault
		''' <summary>
		''' DateTime.MaxValue marks that no snooze start has been recorded;
		''' ShouldSerializeSnoozeTime and ResetSnoozeTime use the same sentinel.
		''' </summary>
		Private _snoozeTime As DateTime = DateTime.MaxValue


		#Region "Constructor/destructor/initialization"

        ''' <summary>
        ''' Does not call Reset, so the snooze interval and units keep their zero defaults rather
        ''' than the snooze constants, and no owner is attached until InitAppointment.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' The owner is attached first so that Reset(False) can inspect its bindings and suspend
        ''' variance creation on it.
        ''' </summary>
        Friend Sub New(ByVal owningAppointment As Appointment)
            Me.owningAppointment = owningAppointment
            Me.Reset(False)

        End Sub

        ''' <summary>
        ''' Restores each setting through its public Reset method, so each change raises its usual
        ''' notification. With resetDataBoundFields False, an appointment backed by a list object
        ''' keeps any of the three settings whose descriptor slot is filled; with True, everything
        ''' is reset.
        ''' </summary>
        Public Sub Reset(ByVal resetDataBoundFields As Boolean)
            Try
                ' SuspendVariance Creation
                If Me.owningAppointment IsNot Nothing Then
                    ' The setters below can call MakeVarianceHelper on an occurrence, so they run
                    ' while variance creation is suspended; the Finally block resumes it even if a
                    ' reset throws.
                    Me.owningAppointment.SuspendVarianceCreation()
                End If

                ' Reset
                Me.ResetDialogText()

				' AS 8/8/05 NAS 5.2 Scheduling Enhancements
				Dim displayIntervalDataBound As Boolean = True
				Dim displayIntervalUnitsDataBound As Boolean = True
				Dim enabledDataBound As Boolean = True

				If resetDataBoundFields = False Then
					Dim app As Appointment = Me.owningAppointment

					' Descriptors are only examined for a live appointment that has a CalendarInfo
					' and a binding-list object; otherwise every flag stays True and all three
					' settings are reset.
					If app IsNot Nothing AndAlso app.Disposed = False AndAlso app.CalendarInfo Is Nothing = False AndAlso app.BindingListObject IsNot Nothing Then
						Dim props() As PropertyDescriptor = app.CalendarInfo.DataBindingsForAppointments.PropertyDescriptors

						' Each flag starts True and is cleared when the descriptor in the slot
						' checked here is present, which skips the matching reset below.
						If props(6) IsNot Nothing Then
							displayIntervalDataBound = False
						End If

						If props(7) IsNot Nothing Then
							displayIntervalUnitsDataBound = False
						End If

						If props(5) IsNot Nothing Then
							enabledDataBound = False
						End If

					End If
				End If

				' Skipping matters because the Reset methods go through the property setters,
				' which push the default into the data source through BoundPropertySet.
				If displayIntervalDataBound Then
					Me.ResetDisplayInterval()
				End If

				If displayIntervalUnitsDataBound Then
					Me.ResetDisplayIntervalUnits()
				End If

				If enabledDataBound Then
					Me.ResetEnabled()
				End If

                ' The snooze state is always reset, whatever the binding flags say.
                Me.ResetSnoozed()
                Me.ResetSnoozeInterval()
                Me.ResetSnoozeIntervalUnits()
                Me.ResetSnoozeTime()
            Finally
                ' ResumeVariance Creation
                If Me.owningAppointment IsNot Nothing Then
                    Me.owningAppointment.ResumeVarianceCreation()
                End If
            End Try
        End Sub


		#End Region ' Constructor/destructor/initialization
		''' <summary>
		''' True when the dialog text, display interval, units, enabled flag or tag differs from its
		''' default; the snooze fields are not part of this check, though GetObjectData writes them.
		''' </summary>
		Public Function ShouldSerialize() As Boolean

			Return Me.ShouldSerializeDialogText _
			 OrElse Me.ShouldSerializeDisplayInterval _
			 OrElse Me.ShouldSerializeDisplayIntervalUnits _
			 OrElse Me.ShouldSerializeEnabled _
			 OrElse Me.ShouldSerializeTag

		End Function

		#Region "Serialization Related"

        ''' <summary>
        ''' Starts from the defaults with no owner, then overwrites each field whose entry name is
        ''' recognized. Unrecognized entries are ignored, and a missing entry leaves the default in
        ''' place.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			' Cleanup constructor defaults
            Me.owningAppointment = Nothing
            Me._dialogText = Reminder.dialogTextDefault
            Me._displayInterval = Reminder.displayIntervalDefault
            Me._displayIntervalUnits = Reminder.displayIntervalUnitsDefault
			Me._enabled = Reminder.enabledDefault
			Me._snoozeTime = DateTime.MaxValue

            ' With no owner, Reset(True) only sets fields and raises notifications. It also brings
            ' the snooze fields to their constants, which the field initializers do not do.
            Me.Reset(True)

			' Now loop over members and deserialize each
			'
			Dim entry As SerializationEntry

			For Each entry In info

				Select Case entry.Name
					Case "DialogText"
						Me._dialogText = CStr(Utils.DeserializeProperty(entry, GetType(String), Me._dialogText))
					Case "DisplayInterval"
                        Me._displayInterval = CType(Utils.DeserializeProperty(entry, GetType(Integer), Me._displayInterval), Integer)
					Case "DisplayIntervalUnits"
                        Me._displayIntervalUnits = CType(Utils.DeserializeProperty(entry, GetType(DisplayIntervalUnits), Me._displayIntervalUnits), DisplayIntervalUnits)
					Case "Enabled"
                        Me._enabled = CType(Utils.DeserializeProperty(entry, GetType(Boolean), Me._enabled), Boolean)
					Case "SnoozeInterval"
						Me._snoozeInterval = CType(Utils.DeserializeProperty(entry, GetType(Integer), Me._snoozeInterval), Integer)
					Case "SnoozeIntervalUnits"
						Me._snoozeIntervalUnits = CType(Utils.DeserializeProperty(entry, GetType(SnoozeIntervalUnits), Me._snoozeIntervalUnits), SnoozeIntervalUnits)
					Case "SnoozeTime"
						Me._snoozeTime = CType(Utils.DeserializeProperty(entry, GetType(DateTime), Me._snoozeTime), DateTime)
					Case "Snoozed"
						Me._snoozed = CType(Utils.DeserializeProperty(entry, GetType(Boolean), Me._snoozed), Boolean)
					Case TagSerializationName
                        Me.DeserializeTag(entry)
				End Select
			Next
		End Sub

		''' <summary>
		''' Writes only the fields that differ from their defaults, under the same entry names the
		''' deserialization constructor matches. The raw fields are written, not the bound or
		''' root-resolved property values.
		''' </summary>
		<SecurityPermission(SecurityAction.Demand)> _
		Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData

			If (Me.ShouldSerializeDialogText) Then
				Utils.SerializeProperty(info, "DialogText", Me._dialogText)
			End If
			If (Me.ShouldSerializeDisplayInterval) Then
				Utils.SerializeProperty(info, "DisplayInterval", Me._displayInterval)
			End If
			If (Me.ShouldSerializeDisplayIntervalUnits) Then
				Utils.SerializeProperty(info, "DisplayIntervalUnits", Me._displayIntervalUnits)
			End If
			If (Me.ShouldSerializeEnabled) Then
				Utils.SerializeProperty(info, "Enabled", Me._enabled)
			End If
			If (Me.ShouldSerializeSnoozeInterval) Then
				Utils.SerializeProperty(info, "SnoozeInterval", Me._snoozeInterval)
			End If
			If (Me.ShouldSerializeSnoozeIntervalUnits) Then
				Utils.SerializeProperty(info, "SnoozeIntervalUnits", Me._snoozeIntervalUnits)
			End If
			If (Me.ShouldSerializeSnoozeTime) Then
				Utils.SerializeProperty(info, "SnoozeTime", Me._snoozeTime)
			End If
			If (Me.ShouldSerializeSnoozed) Then
				Utils.SerializeProperty(info, "Snoozed", Me._snoozed)
			End If

			' The tag goes through SerializeTag regardless of the checks above.
			Me.SerializeTag(info)
		End Sub
		#End Region ' Serialization Related

        ''' <summary>
        ''' Re-points the reminder at an appointment without resetting anything, so values loaded by
        ''' deserialization are kept.
        ''' </summary>
        Friend Sub InitAppointment(ByVal appointment As Appointment)
            Me.owningAppointment = appointment
        End Sub

		#Region "Properties"


        ''' <summary>
        ''' Returns Appointment object owning this object.
        ''' </summary>
        <EditorBrowsableAttribute(EditorBrowsableState.Advanced), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property Owner() As Appointment
            Get
                Return Me.owningAppointment
            End Get
        End Property

        ''' <summary>
        ''' Text shown in the reminder dialog, when it appears.
        ''' </summary>
        ''' <value>Text shown in the reminder dialog, when it appears.</value>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property DialogText() As String
            Get
                Return Me._dialogText
            End Get
            Set(ByVal value As String)
                ' Change and notification happen only when the text differs; DialogText is never
                ' routed to the bound data or to a variance.
                If value <> Me._dialogText Then

                    Me._dialogText = value

					Me.NotifyPropChange( _
						PropertyIds.DialogText)
				End If
			End Set
		End Property

		Protected Function ShouldSerializeDialogText() As Boolean
			Return Me._dialogText <> Reminder.dialogTextDefault
		End Function

		<EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
		Public Sub ResetDialogText()
            Me.DialogText = Reminder.dialogTextDefault
        End Sub

        ''' <summary>
        ''' Interval preceding an event used for the reminder.
        ''' </summary>
        ''' <value>Interval preceding an event used for the reminder.</value>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property DisplayInterval() As Integer
            Get

                ' if the owning appointment is null we need to get the prop value 
                If Me.owningAppointment Is Nothing Then
                    Return Me._displayInterval
                End If

                ' Check first to see if the prop is bound, and if so, get the value from the
                ' CalendarInfo's DataProvider
                Dim value As Object
                If Me.owningAppointment IsNot Nothing Then
                    ' When the bound value is flagged dirty, it is read from the data source. On
                    ' success the flag is cleared and the value is cached in the field, so later
                    ' reads skip the fetch until the flag is set again; a failed read leaves the
                    ' cached field in use.
                    If Me.owningAppointment.IsBoundPropertyValueDirty(AppointmentPropIds.Reminder_DisplayInterval) Then
                        If Me.owningAppointment.BoundPropertyGet(AppointmentsDataBindingPropertyId.ReminderIntervalMember, GetType(Integer), value, True) Then

                            ' Clear the dirty bit on the property
                            Me.owningAppointment.UndirtyBoundPropertyValue(AppointmentPropIds.Reminder_DisplayInterval)

                            Me._displayInterval = CInt(value)

                        End If
                    End If
                End If

				' For a non-recurring or disposed appointment, the cached field is the answer. For
				' an occurrence, a variance with this property dirty wins: its own reminder is
				' asked when it is a separate object, and this field is used when it is this
				' appointment; otherwise the root's value is inherited. Example: an occurrence
				' with no variance change under a root set to 30 returns 30, even while its own
				' field still holds 15.
				Dim appt As Appointment = Me.owningAppointment

				' SSP 8/3/07 BR25063 - Added support for getting reminder from recurring appointment.
				' Added whole If ... Else block. If we are dealing with an occurrence (variance), then
				' first check if there's a variance 
				'
				If Nothing Is appt.RecurringAppointmentRoot _
					OrElse appt.Disposed Then
					Return Me._displayInterval
				End If
				Dim variance As Appointment = appt.Variance
				If Nothing IsNot variance AndAlso variance.IsPropertyValueDirty(AppointmentPropIds.Reminder_DisplayInterval) Then
					If variance IsNot appt Then
						Return variance.Reminder.DisplayInterval
					End If

					Return Me._displayInterval
				End If

				' Since the variance isn't available, use the value from the root.
				'
				Debug.Assert(Not appt.IsRecurringAppointmentRoot)
				Return appt.RecurringAppointmentRoot.Reminder.DisplayInterval

            End Get
            Set(ByVal value As Integer)

                ' The comparison uses the resolved getter value, so setting a value an occurrence
                ' already inherits from the root does nothing and creates no variance.
                If value = Me.DisplayInterval Then
                    Return
                End If

                Dim modifyTimeProperty As Boolean
                ' Example: -1 throws ArgumentOutOfRangeException; 0 is accepted.
                If value < Reminder.intervalMinValue Then
                    Throw New ArgumentOutOfRangeException(SR.GetString("LER_Exception_367", Reminder.intervalMinValue))
                End If

				' A standalone reminder only stores the value and notifies.
				If Me.owningAppointment Is Nothing Then
					Me._displayInterval = value
					Me.NotifyPropChange(PropertyIds.DisplayInterval)
					Return
				End If


                ' JJD 12/19/01
                ' Make a recurring appointment a variance if needed
                '
                modifyTimeProperty = True
                Dim appt As Appointment = Me.owningAppointment

                ' A series root or a plain appointment writes its own field and pushes the value
                ' to the bound data.
                If appt.IsRecurringAppointmentRoot OrElse appt.RecurringAppointmentRoot Is Nothing Then

                    Me._displayInterval = value
                    appt.BoundPropertySet( _
                        AppointmentsDataBindingPropertyId.ReminderIntervalMember, _
                        value, _
                        AppointmentPropIds.Reminder_DisplayInterval)
                Else

                    ' Any other owner is an occurrence, which is turned into a variance before the
                    ' write.
                    appt.MakeVarianceHelper()

                    ' SSP 8/3/07 BR25063 - Added support for getting reminder from recurring appointment.
                    ' Added if block and moved the existing code into else block.
                    '
                    ' --------------------------------------------------------------------------------------
                    Dim variance As Appointment = appt.Variance
                    ' When the variance is a separate appointment, the write is forwarded to its
                    ' reminder and the local notification is suppressed, leaving any notice to
                    ' that reminder's own setter so the change is not reported twice.
                    If Nothing IsNot variance AndAlso variance IsNot appt Then
                        variance.Reminder.DisplayInterval = value
                        modifyTimeProperty = False
                    Else
                        Me._displayInterval = value
                        appt.BoundPropertySet( _
                            AppointmentsDataBindingPropertyId.ReminderIntervalMember, value, _
                            AppointmentPropIds.Reminder_DisplayInterval)
                    End If
                    ' --------------------------------------------------------------------------------------

                    ' SSP 5/5/06
                    '
                    appt.DirtyPropertyValue( AppointmentPropIds.Reminder_DisplayInterval )

                End If

                ' SSP 8/3/07 BR25063 - Added support for getting reminder from recurring appointment.
                ' Added code below to avoid duplicate property notifications.
                '
                If modifyTimeProperty Then
                    Me.NotifyPropChange(PropertyIds.DisplayInterval)
                End If

            End Set
        End Property

        ''' <summary>
        ''' Compares the cached field, not the resolved value, so an inherited root value does not
        ''' count as a change.
        ''' </summary>
        Protected Function ShouldSerializeDisplayInterval() As Boolean
            Return Me._displayInterval <> Reminder.displayIntervalDefault
        End Function

		<EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
		Public Sub ResetDisplayInterval()
            ' Goes through the setter, so all of the setter's binding and variance handling
            ' applies.
            Me.DisplayInterval = Reminder.displayIntervalDefault
        End Sub

        ''' <summary>
        ''' Units used when specifying the DisplayInterval.
        ''' </summary>
        ''' <value>Units used when specifying the DisplayInterval.</value>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property DisplayIntervalUnits() As DisplayIntervalUnits
            Get

                ' if the owning appointment is null we need to get the prop value 
                If Me.owningAppointment Is Nothing Then
                    Return Me._displayIntervalUnits
                End If

                ' Check first to see if the prop is bound, and if so, get the value from the
                ' CalendarInfo's DataProvider
                Dim value As Object
                If Me.owningAppointment IsNot Nothing Then
                    If Me.owningAppointment.IsBoundPropertyValueDirty(AppointmentPropIds.Reminder_DisplayIntervalUnits) Then
                        ' Same lookup as DisplayInterval, except that the bound value is read as
                        ' an Integer and cast to the enumeration.
                        If Me.owningAppointment.BoundPropertyGet(AppointmentsDataBindingPropertyId.ReminderUnitsMember, GetType(Integer), value, True) Then

                            ' Clear the dirty bit on the property
                            Me.owningAppointment.UndirtyBoundPropertyValue(AppointmentPropIds.Reminder_DisplayIntervalUnits)

                            Me._displayIntervalUnits = CType(CInt(value), DisplayIntervalUnits)

                        End If
                    End If
                End If

				' Falls back through the variance and the root exactly as DisplayInterval does.
				Dim appt As Appointment = Me.owningAppointment

				' SSP 8/3/07 BR25063 - Added support for getting reminder from recurring appointment.
				' Added whole If ... Else block. If we are dealing with an occurrence (variance), then
				' first check if there's a variance 
				'
				If Nothing Is appt.RecurringAppointmentRoot _
					OrElse appt.Disposed Then
					Return Me._displayIntervalUnits
				End If
				Dim variance As Appointment = appt.Variance
				If Nothing IsNot variance AndAlso variance.IsPropertyValueDirty(AppointmentPropIds.Reminder_DisplayIntervalUnits) Then
					If variance IsNot appt Then
						Return variance.Reminder.DisplayIntervalUnits
					End If

					Return Me._displayIntervalUnits
				End If

				' Since the variance isn't available, use the value from the root.
				'
				Debug.Assert(Not appt.IsRecurringAppointmentRoot)
				Return appt.RecurringAppointmentRoot.Reminder.DisplayIntervalUnits

            End Get

            Set(ByVal value As DisplayIntervalUnits)

                ' Compared against the resolved value, as in DisplayInterval; unlike it, this
                ' setter has no range check.
                If value = Me.DisplayIntervalUnits Then
                    Return
                End If

                Dim modifyTimeProperty As Boolean


				If Me.owningAppointment Is Nothing Then
					Me._displayIntervalUnits = value
					Me.NotifyPropChange(PropertyIds.DisplayIntervalUnits)
					Return
				End If

                ' JJD 12/19/01
                ' Make a recurring appointment a variance if needed
                '
                modifyTimeProperty = True
                Dim appt As Appointment = Me.owningAppointment

                If appt.IsRecurringAppointmentRoot OrElse appt.RecurringAppointmentRoot Is Nothing Then

                    Me._displayIntervalUnits = value
                    ' The enumeration is written to the bound data as its Integer value, matching
                    ' the Integer read in the getter.
                    appt.BoundPropertySet( _
                        AppointmentsDataBindingPropertyId.ReminderUnitsMember, _
                        CInt(value), _
                        AppointmentPropIds.Reminder_DisplayIntervalUnits)
                Else

                    appt.MakeVarianceHelper()

                    ' SSP 8/3/07 BR25063 - Added support for getting reminder from recurring appointment.
                    ' Added if block and moved the existing code into else block.
                    '
                    ' --------------------------------------------------------------------------------------
                    Dim variance As Appointment = appt.Variance
                    If Nothing IsNot variance AndAlso variance IsNot appt Then
                        variance.Reminder.DisplayIntervalUnits = value
                        modifyTimeProperty = False
                    Else
                        Me._displayIntervalUnits = value
                        appt.BoundPropertySet( _
                            AppointmentsDataBindingPropertyId.ReminderUnitsMember, _
                            CInt(value), AppointmentPropIds.Reminder_DisplayIntervalUnits)
                    End If
                    ' --------------------------------------------------------------------------------------

                    ' SSP 5/5/06
                    '
                    appt.DirtyPropertyValue( AppointmentPropIds.Reminder_DisplayIntervalUnits )

                End If

                ' SSP 8/3/07 BR25063 - Added support for getting reminder from recurring appointment.
                ' Added code below to avoid duplicate property notifications.
                '
                If modifyTimeProperty Then
                    Me.NotifyPropChange(PropertyIds.DisplayIntervalUnits)
                End If

            End Set
        End Property

        Protected Function ShouldSerializeDisplayIntervalUnits() As Boolean
            Return Me._displayIntervalUnits <> Reminder.displayIntervalUnitsDefault
        End Function

		<EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
		Public Sub ResetDisplayIntervalUnits()
            Me.DisplayIntervalUnits = Reminder.displayIntervalUnitsDefault
        End Sub

        ''' <summary>
        ''' Indicates whether the associated appointment's reminder is enabled.
        ''' </summary>
        ''' <value>Indicates whether the associated appointment's reminder is enabled.</value>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property Enabled() As Boolean
            Get

                ' if the owning appointment is null we need to get the prop value 
                If Me.owningAppointment Is Nothing Then
                    Return Me._enabled
                End If

                ' Check first to see if the prop is bound, and if so, get the value from the
                ' CalendarInfo's DataProvider
                Dim value As Object
                If Me.owningAppointment IsNot Nothing Then
                    If Me.owningAppointment.IsBoundPropertyValueDirty(AppointmentPropIds.Reminder_Enabled) Then
                        ' The bound value is read as a Boolean; the rest of this getter follows
                        ' DisplayInterval.
                        If Me.owningAppointment.BoundPropertyGet(AppointmentsDataBindingPropertyId.ReminderEnabledMember, GetType(Boolean), value, True) Then

                            ' Clear the dirty bit on the property
                            Me.owningAppointment.UndirtyBoundPropertyValue(AppointmentPropIds.Reminder_Enabled)

                            Me._enabled = CBool(value)

                        End If
                    End If
                End If

				Dim appt As Appointment = Me.owningAppointment

				' SSP 8/3/07 BR25063 - Added support for getting reminder from recurring appointment.
				' Added whole If ... Else block. If we are dealing with an occurrence (variance), then
				' first check if there's a variance 
				'
				If Nothing Is appt.RecurringAppointmentRoot _
					OrElse appt.Disposed Then
					Return Me._enabled
				End If
				Dim variance As Appointment = appt.Variance
				If Nothing IsNot variance AndAlso variance.IsPropertyValueDirty(AppointmentPropIds.Reminder_Enabled) Then
					If variance IsNot appt Then
						Return variance.Reminder.Enabled
					End If

					Return Me._enabled
				End If

				' Since the variance isn't available, use the value from the root.
				'
				Debug.Assert(Not appt.IsRecurringAppointmentRoot)
				Return appt.RecurringAppointmentRoot.Reminder.Enabled

            End Get

            Set(ByVal value As Boolean)

                ' No-op when equal to the resolved value; the routing below matches
                ' DisplayInterval.
                If value = Me.Enabled Then
                    Return
                End If

                ' SSP 8/3/07 BR25063 - Added support for getting reminder from recurring appointment.
                ' Added a local variable.
                '
                Dim modifyTimeProperty As Boolean = True


				If Me.owningAppointment Is Nothing Then
					Me._enabled = value
					Me.NotifyPropChange(PropertyIds.Enabled)
					Return
				End If

                ' JJD 12/19/01
                ' Make a recurring appointment a variance if needed
                '
                Dim appt As Appointment = Me.owningAppointment

                If appt.IsRecurringAppointmentRoot OrElse appt.RecurringAppointmentRoot Is Nothing Then

                    Me._enabled = value
                    Me.owningAppointment.BoundPropertySet( _
                        AppointmentsDataBindingPropertyId.ReminderEnabledMember, _
                        value, AppointmentPropIds.Reminder_Enabled)
                Else

                    appt.MakeVarianceHelper()

                    ' SSP 8/3/07 BR25063 - Added support for getting reminder from recurring appointment.
                    ' Added if block and moved the existing code into else block.
                    '
                    ' --------------------------------------------------------------------------------------
                    Dim variance As Appointment = appt.Variance
                    If Nothing IsNot variance AndAlso variance IsNot appt Then
                        variance.Reminder.Enabled = value
                        modifyTimeProperty = False
                    Else
                        Me._enabled = value
                        Me.owningAppointment.BoundPropertySet( _
                            AppointmentsDataBindingPropertyId.ReminderEnabledMember, value, _
                            AppointmentPropIds.Reminder_Enabled)
                    End If
                    ' --------------------------------------------------------------------------------------

                    ' SSP 5/5/06
                    '
                    appt.DirtyPropertyValue( AppointmentPropIds.Reminder_Enabled )

                End If

                ' SSP 8/3/07 BR25063 - Added support for getting reminder from recurring appointment.
                ' Added code below to avoid duplicate property notifications.
                '
                If modifyTimeProperty Then
                    Me.NotifyPropChange(PropertyIds.Enabled)
                End If

            End Set
        End Property


		<EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
		Public Sub ResetEnabled()
			' Goes through the setter, so binding and variance routing apply.
			Me.Enabled = Reminder.enabledDefault
		End Sub


        ''' <summary>
        ''' Snoozes the reminder for the specified interval.
        ''' </summary>
        ''' <param name="intervalUnits">The <see cref="Infragistics.Win.UltraWinSchedule.SnoozeIntervalUnits">units</see> used to specify interval.</param>
        ''' <param name="interval">the snooze interval. Will be used with the given <see cref="Infragistics.Win.UltraWinSchedule.SnoozeIntervalUnits">SnoozeIntervalUnits</see>.</param>
		Public Sub Snooze(ByVal intervalUnits As SnoozeIntervalUnits, _
						  ByVal interval As Integer)
			' Zero is accepted; with a forward unit it makes ReminderDate equal to the snooze
			' start.
			If interval < 0 Then
				Throw New ArgumentOutOfRangeException(SR.GetString("LER_Exception_369"), interval, SR.GetString("LE_V2_Exception_127", 0))
			End If

			' Set up the snooze info.
			Me._snoozeInterval = interval
			Me._snoozeIntervalUnits = intervalUnits
			' Forward units in ReminderDate count from this snooze start. The fields are written
			' directly, so only the single Snoozed notification below is raised.
			Me._snoozeTime = DateTime.Now
			Me._snoozed = True


			' SSP 5/22/02
			' Make a recurring appointment a variance if needed
			'
			If Not Me.owningAppointment Is Nothing Then
				' Only an occurrence, meaning an appointment with a series root, is made a
				' variance; the snooze values stay on this reminder.
				If Not Me.owningAppointment.RecurringAppointmentRoot Is Nothing Then
					Me.owningAppointment.MakeVarianceHelper()
				End If
			End If

			Me.NotifyPropChange(PropertyIds.Snoozed)
		End Sub

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Property Snoozed() As Boolean
			Get

				Return Me._snoozed
			End Get
			Set(ByVal value As Boolean)
				' Set the value.
				If Me._snoozed <> value Then
					' Notifies only on an actual change; setting False does not clear SnoozeTime
					' or the interval.
					Me._snoozed = value

					Me.NotifyPropChange(PropertyIds.Snoozed)
				End If

			End Set
		End Property


		<EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
		Public Sub ResetSnoozed()
			Me.Snoozed = Reminder.snoozedDefault
		End Sub

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Property SnoozeIntervalUnits() As SnoozeIntervalUnits
			Get
				Return Me._snoozeIntervalUnits
			End Get
			Set(ByVal value As SnoozeIntervalUnits)
				' Set the value.
				If Me._snoozeIntervalUnits <> value Then
					Me._snoozeIntervalUnits = value

					Me.NotifyPropChange(PropertyIds.SnoozeIntervalUnits)
				End If

			End Set
		End Property

		Protected Function ShouldSerializeSnoozeIntervalUnits() As Boolean
			Return Me._snoozeIntervalUnits <> Reminder.snoozeIntervalUnitsDefault
		End Function

		<EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
		Public Sub ResetSnoozeIntervalUnits()
			Me.SnoozeIntervalUnits = Reminder.snoozeIntervalUnitsDefault
		End Sub

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property SnoozeInterval() As Integer
            Get
                Return Me._snoozeInterval
            End Get
			Set(ByVal value As Integer)
				' Set the value.
				If Me._snoozeInterval <> value Then

					' The range check runs only when the value changes.
					If value < Reminder.intervalMinValue Then
						Throw New ArgumentOutOfRangeException(SR.GetString("LER_Exception_370", Reminder.intervalMinValue))
					End If

					Me._snoozeInterval = value

					Me.NotifyPropChange(PropertyIds.SnoozeInterval)
				End If

            End Set
        End Property

        Protected Function ShouldSerializeSnoozeInterval() As Boolean
            Return Me._snoozeInterval <> Reminder.snoozeIntervalDefault
        End Function


		<EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
		Public Sub ResetSnoozeInterval()
            Me.SnoozeInterval = Reminder.snoozeIntervalDefault
        End Sub


        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property SnoozeTime() As DateTime
            Get
                Return Me._snoozeTime
            End Get
            Set(ByVal Value As DateTime)
                If Me._snoozeTime <> Value Then

                    ' No validation is done; any value, including the MaxValue sentinel, is
                    ' stored.
                    Me._snoozeTime = Value

					Me.NotifyPropChange(PropertyIds.SnoozeTime)
				End If
			End Set
		End Property

		Protected Function ShouldSerializeSnoozeTime() As Boolean
			Return Me._snoozeTime <> DateTime.MaxValue
		End Function

		<EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
		Public Sub ResetSnoozeTime()
			Me.SnoozeTime = DateTime.MaxValue
		End Sub


		''' <summary>
		''' Precondition: an owner must be attached, because its start time is read before the Try.
		''' When snoozed, plain units count forward from SnoozeTime and the Before units count back
		''' from the appointment start; otherwise the display interval counts back from the start.
		''' An unknown unit, or any exception such as a date pushed past DateTime's range, yields
		''' the start time.
		''' </summary>
		Friend ReadOnly Property ReminderDate() As DateTime
			Get
				Dim startDt As DateTime = Me.owningAppointment.StartDateTime
				Dim now As DateTime

				Try
                    Dim snoozeDt As DateTime = Me.SnoozeTime


					now = DateTime.Now

					If Me.Snoozed Then
                        ' Widened to Long, so negating it for the Before cases cannot overflow.
                        Dim snoozeIntervalValue As Long = Me.SnoozeInterval

						' Example: snoozed at 10:00 for 5 Minutes gives 10:05; MinutesBefore 15
						' with a 14:00 start gives 13:45.
						Select Case Me.SnoozeIntervalUnits
                            Case SnoozeIntervalUnits.Days
                                Return snoozeDt.AddDays(snoozeIntervalValue)
                            Case SnoozeIntervalUnits.DaysBefore
                                Return startDt.AddDays(-snoozeIntervalValue)
                            Case SnoozeIntervalUnits.Hours
                                Return snoozeDt.AddHours(snoozeIntervalValue)
                            Case SnoozeIntervalUnits.HoursBefore
                                Return startDt.AddHours(-snoozeIntervalValue)
                            Case SnoozeIntervalUnits.Minutes
                                Return snoozeDt.AddMinutes(snoozeIntervalValue)
                            Case SnoozeIntervalUnits.MinutesBefore
                                Return startDt.AddMinutes(-snoozeIntervalValue)
                            Case SnoozeIntervalUnits.Months
                                ' Math.Min keeps the Long within Integer range for AddMonths.
                                Return snoozeDt.AddMonths( CInt( Math.Min( snoozeIntervalValue, Int32.MaxValue ) ) )
                            Case SnoozeIntervalUnits.MonthsBefore
                                Return startDt.AddMonths(-(CInt(Math.Min(snoozeIntervalValue, Int32.MaxValue))))
                            Case Else
                                Return startDt
                        End Select
                    Else
                        Dim displayIntervalValue As Long = Me.DisplayInterval

                        ' Example: Minutes with interval 15 and a 9:00 start gives 8:45; Days with
                        ' 2 gives two days before the start.
                        Select Case Me.DisplayIntervalUnits
                            'Use interval to modify reminder time
                            Case DisplayIntervalUnits.Days
                                Return startDt.AddDays(-displayIntervalValue)
                            Case DisplayIntervalUnits.Hours
                                Return startDt.AddHours(-displayIntervalValue)
                            Case DisplayIntervalUnits.Minutes
                                Return startDt.AddMinutes(-displayIntervalValue)
                            Case DisplayIntervalUnits.Months
                                Return startDt.AddMonths(-(CInt(Math.Min(displayIntervalValue, Int32.MaxValue))))

                            Case Else
                                Return startDt
                        End Select
                    End If
                Catch
                    ' Example: if Snoozed is set True while SnoozeTime is still MaxValue,
                    ' AddMinutes throws and the start time is returned.
                    Return startDt
                End Try

            End Get
        End Property

        ''' <summary>
        ''' Builds a reminder for the same owner, then copies each value as read through its
        ''' property, so bound, variance and root values are resolved first. Assigning the fields
        ''' directly keeps the new reminder's setters, with their data-source writes, from running.
        ''' </summary>
        Friend Function Clone() As Reminder
            Dim newReminder As New Reminder(Me.owningAppointment)

            ' AS 4/15/05 NAS 5.2
            ' Prevent the variance from being created when the reminder
            ' is initialized.
            '
            ' -------------------------------------------------------
            newReminder._dialogText = Me.DialogText
            newReminder._displayInterval = Me.DisplayInterval
            newReminder._displayIntervalUnits = Me.DisplayIntervalUnits
            newReminder._enabled = Me.Enabled
            newReminder._snoozed = Me.Snoozed
            newReminder._snoozeInterval = Me.SnoozeInterval
            newReminder._snoozeIntervalUnits = Me.SnoozeIntervalUnits
            newReminder._snoozeTime = Me.SnoozeTime
            ' -------------------------------------------------------

            Return newReminder
        End Function


		#End Region ' Properties


        ''' <summary>
        ''' Lets designer code generation express a Reminder as a call to its parameterless
        ''' constructor.
        ''' </summary>
        Public NotInheritable Class ReminderTypeConverter
            Inherits TypeConverter


            Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
                ' InstanceDescriptor is always reported as supported; other targets defer to the
                ' base converter.
                If destinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) Then
                    Return True
                End If

                Return MyBase.CanConvertTo(context, destinationType)
            End Function

            Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
                If destinationType Is Nothing Then
                    Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_28"))
                End If

                If destinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) AndAlso TypeOf (value) Is Reminder Then
                    Dim reminderValue As Reminder = CType(value, Reminder)

                    Dim constructor As ConstructorInfo = GetType(Reminder).GetConstructor(New Type() {})

                    If constructor IsNot Nothing Then
                        ' The descriptor is marked incomplete, so the serializer also writes the
                        ' individual properties after construction.
                        Return New System.ComponentModel.Design.Serialization.InstanceDescriptor(constructor, New Object() {}, False)
                    End If

                End If

                ' Non-Reminder values and other targets fall through to the base conversion.
                Return MyBase.ConvertTo(context, culture, value, destinationType)
            End Function

        End Class

    End Class


#End Region ' Reminder Class


End Namespace
