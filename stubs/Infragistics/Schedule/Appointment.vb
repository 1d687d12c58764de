' Stand-in for the control vendor's Infragistics.Win.UltraWinSchedule.Appointment, which is not in the code base.
' Written from its callers in UltraWinSchedule (the views, UltraCalendarInfo, AppointmentRecurrence, the
' variances, reminders, actions and data binding): an activity with a start and end, subject, owner,
' recurrence and reminder; only the members they use.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.Text
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinSchedule

    Public Enum AppointmentPropIds
        All
        StartDateTime
        EndDateTime
        Subject
        Description
        Location
        AllDayEvent
        Locked
        Visible
        OwnerKey
        DataKey
        Recurrence
        RecurrenceId
        OriginalStartDateTime
        BarColor
        Appearance
        Reminder_Enabled
        Reminder_DisplayInterval
        Reminder_DisplayIntervalUnits
        Action_Command
        Action_Enabled
        Action_Parameters
        Action_Type
    End Enum

    <Serializable()> _
    Public Class Appointment
        Inherits SubObjectBase
        Implements ISerializable, ISelectableItem, IEditableActivity, ICloneable, IDataBoundItem

        Private _calendarInfo As UltraCalendarInfo
        Private _startDateTime As DateTime
        Private _endDateTime As DateTime
        Private _originalStartDateTime As DateTime = DateTime.MinValue
        Private _subject As String = String.Empty
        Private _description As String = String.Empty
        Private _location As String = String.Empty
        Private _allDayEvent As Boolean
        Private _locked As Boolean
        Private _visible As Boolean = True
        Private _selected As Boolean
        Private _owner As Owner
        Private _ownerKey As String
        Private _dataKey As Object
        Private _barColor As Color = Color.Empty
        Private _appearanceHolder As AppearanceHolder
        Private _recurrence As AppointmentRecurrence
        Private _recurringRoot As Appointment
        Private _reminder As Reminder
        Private _action As AppointmentAction
        Private _variancesVersion As Integer
        Private _varianceSuspended As Integer
        Private _isVariance As Boolean
        Private _isRemoved As Boolean
        Private _isBeingReparented As Boolean
        Private _editModeControl As UltraScheduleControlBase
        Private _editorContext As Object
        Private _listIndex As Integer = -1
        Private _listObject As Object
        Private _dirtyProps As New Dictionary(Of AppointmentPropIds, Boolean)()
        Private _boundDirty As Boolean = True
        Friend apptDialog As AppointmentDialog
        Friend reminderDialog As ReminderDialog

#Region "Constructors"

        Public Sub New(ByVal startDateTime As DateTime, ByVal endDateTime As DateTime)
            Me.SetDateProperties(startDateTime, endDateTime, False)
        End Sub

        Friend Sub New(ByVal calendarInfo As UltraCalendarInfo, ByVal startDateTime As DateTime, ByVal endDateTime As DateTime, ByVal subject As String)
            Me._calendarInfo = calendarInfo
            Me._subject = If(subject, String.Empty)
            Me.SetDateProperties(startDateTime, endDateTime, False)
        End Sub

        Friend Sub New(ByVal calendarInfo As UltraCalendarInfo, ByVal listIndex As Integer, ByVal listObject As Object)
            Me._calendarInfo = calendarInfo
            Me._listIndex = listIndex
            Me._listObject = listObject
            Me._startDateTime = DateTime.Today
            Me._endDateTime = DateTime.Today
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            Dim e As SerializationInfoEnumerator = info.GetEnumerator()
            While e.MoveNext()
                Dim entry As SerializationEntry = e.Current
                Select Case entry.Name
                    Case "StartDateTime" : Me._startDateTime = CDate(entry.Value)
                    Case "EndDateTime" : Me._endDateTime = CDate(entry.Value)
                    Case "Subject" : Me._subject = CStr(entry.Value)
                    Case "Description" : Me._description = CStr(entry.Value)
                    Case "Location" : Me._location = CStr(entry.Value)
                    Case "AllDayEvent" : Me._allDayEvent = CBool(entry.Value)
                    Case "Locked" : Me._locked = CBool(entry.Value)
                    Case "Visible" : Me._visible = CBool(entry.Value)
                    Case "OwnerKey" : Me._ownerKey = CStr(entry.Value)
                    Case "Recurrence" : Me._recurrence = TryCast(entry.Value, AppointmentRecurrence)
                    Case "Reminder" : Me._reminder = TryCast(entry.Value, Reminder)
                    Case "Tag" : Me.DeserializeTag(entry)
                End Select
            End While
        End Sub

        Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
            info.AddValue("StartDateTime", Me._startDateTime)
            info.AddValue("EndDateTime", Me._endDateTime)
            info.AddValue("Subject", Me._subject)
            info.AddValue("Description", Me._description)
            info.AddValue("Location", Me._location)
            info.AddValue("AllDayEvent", Me._allDayEvent)
            info.AddValue("Locked", Me._locked)
            info.AddValue("Visible", Me._visible)
            If Me._ownerKey IsNot Nothing Then info.AddValue("OwnerKey", Me._ownerKey)
            If Me._recurrence IsNot Nothing Then info.AddValue("Recurrence", Me._recurrence)
            If Me._reminder IsNot Nothing Then info.AddValue("Reminder", Me._reminder)
            Me.SerializeTag(info)
        End Sub

#End Region

#Region "Calendar info"

        Public ReadOnly Property CalendarInfo() As UltraCalendarInfo
            Get
                Return Me._calendarInfo
            End Get
        End Property

        Friend Sub InitCalendarInfo(ByVal calendarInfo As UltraCalendarInfo)
            Me._calendarInfo = calendarInfo
            If Me._recurrence IsNot Nothing Then Me._recurrence.InitAppointment(Me)
            If Me._reminder IsNot Nothing Then Me._reminder.InitAppointment(Me)
            If Me._action IsNot Nothing Then Me._action.InitCalendarInfo(calendarInfo, Me)
            If Me._ownerKey IsNot Nothing AndAlso calendarInfo IsNot Nothing AndAlso calendarInfo.Owners.Exists(Me._ownerKey) Then
                Me._owner = calendarInfo.Owners(Me._ownerKey)
            End If
        End Sub

        Friend Sub ClearCalendarInfo()
            Me._calendarInfo = Nothing
        End Sub

        Friend Sub SetAppearancesCollection(ByVal appearances As AppearancesCollection)
            If Me._appearanceHolder IsNot Nothing Then Me._appearanceHolder.Collection = appearances
        End Sub

#End Region

#Region "Dates"

        Public Property StartDateTime() As DateTime
            Get
                Return Me._startDateTime
            End Get
            Set(ByVal value As DateTime)
                If value = Me._startDateTime Then Return
                Dim duration As TimeSpan = Me._endDateTime.Subtract(Me._startDateTime)
                If value > Me._endDateTime Then
                    Me.SetDateProperties(value, value.Add(duration), True)
                Else
                    Me.SetDateProperties(value, Me._endDateTime, True)
                End If
            End Set
        End Property

        Public Property EndDateTime() As DateTime
            Get
                Return Me._endDateTime
            End Get
            Set(ByVal value As DateTime)
                If value = Me._endDateTime Then Return
                If value < Me._startDateTime Then Throw New ArgumentOutOfRangeException("EndDateTime")
                Me.SetDateProperties(Me._startDateTime, value, True)
            End Set
        End Property

        Public ReadOnly Property Duration() As TimeSpan
            Get
                Return Me._endDateTime.Subtract(Me._startDateTime)
            End Get
        End Property

        Public ReadOnly Property OriginalStartDateTime() As DateTime
            Get
                If Me._originalStartDateTime = DateTime.MinValue Then Return Me._startDateTime
                Return Me._originalStartDateTime
            End Get
        End Property

        Friend Sub SetDateProperties(ByVal startDateTime As DateTime, ByVal endDateTime As DateTime, ByVal notify As Boolean)
            If endDateTime < startDateTime Then endDateTime = startDateTime
            Dim isOccurrence As Boolean = Me._recurringRoot IsNot Nothing AndAlso Not notify
            Me._startDateTime = startDateTime
            Me._endDateTime = endDateTime
            If Me._originalStartDateTime = DateTime.MinValue OrElse isOccurrence Then Me._originalStartDateTime = startDateTime
            If notify Then
                ' A series' root that is moved or resized takes its series with it.
                If Me._recurrence IsNot Nothing AndAlso Me._recurringRoot Is Nothing Then Me._recurrence.OnRootAppointmentDatesChanged()
                Me.NotifyPropChange(PropertyIds.StartDateTime)
            End If
        End Sub

        Public Sub OffsetStartTime(ByVal offset As TimeSpan)
            Me.SetDateProperties(Me._startDateTime.Add(offset), Me._endDateTime.Add(offset), True)
        End Sub

        Friend Sub MoveIntoToLogicalDay()
            If Me._allDayEvent Then
                Dim duration As TimeSpan = Me.Duration
                Me.SetDateProperties(Me._startDateTime.Date, Me._startDateTime.Date.Add(duration), True)
            End If
        End Sub

        Public ReadOnly Property IsMultiDay() As Boolean
            Get
                If Me._allDayEvent Then Return Me._endDateTime.Date > Me._startDateTime.Date
                Dim lastMoment As DateTime = Me._endDateTime
                If lastMoment > Me._startDateTime AndAlso lastMoment.TimeOfDay = TimeSpan.Zero Then lastMoment = lastMoment.AddTicks(-1)
                Return lastMoment.Date > Me._startDateTime.Date
            End Get
        End Property

        Friend Function DoesDateRangeHaveActivity(ByVal rangeStart As DateTime, ByVal rangeEnd As DateTime, ByVal includeHidden As Boolean) As Boolean
            If Not includeHidden AndAlso Not Me.VisibleResolved Then Return False
            If Me._recurrence IsNot Nothing AndAlso Me._recurringRoot Is Nothing Then
                Return Me._recurrence.DoesDateRangeHaveActivity(rangeStart, rangeEnd, includeHidden)
            End If
            Return Me.IntersectsRange(rangeStart, rangeEnd)
        End Function

        ''' <summary>True when the appointment's time lies (at least partly) within the range; a zero-length
        ''' appointment counts when its start falls in the range.</summary>
        Friend Function IntersectsRange(ByVal rangeStart As DateTime, ByVal rangeEnd As DateTime) As Boolean
            If Me._endDateTime = Me._startDateTime Then Return Me._startDateTime >= rangeStart AndAlso Me._startDateTime <= rangeEnd
            Return Me._startDateTime <= rangeEnd AndAlso Me._endDateTime > rangeStart
        End Function

#End Region

#Region "Simple properties"

        Public Property Subject() As String
            Get
                Return Me._subject
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then value = String.Empty
                If value = Me._subject Then Return
                Me._subject = value
                Me.NotifyPropChange(PropertyIds.Subject)
            End Set
        End Property

        Public Property Description() As String
            Get
                Return Me._description
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then value = String.Empty
                If value = Me._description Then Return
                Me._description = value
                Me.NotifyPropChange(PropertyIds.Description)
            End Set
        End Property

        Public Property Location() As String
            Get
                Return Me._location
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then value = String.Empty
                If value = Me._location Then Return
                Me._location = value
                Me.NotifyPropChange(PropertyIds.Location)
            End Set
        End Property

        Public Property AllDayEvent() As Boolean
            Get
                Return Me._allDayEvent
            End Get
            Set(ByVal value As Boolean)
                If value = Me._allDayEvent Then Return
                Me._allDayEvent = value
                Me.NotifyPropChange(PropertyIds.AllDayEvent)
            End Set
        End Property

        Public Property Locked() As Boolean
            Get
                Return Me._locked
            End Get
            Set(ByVal value As Boolean)
                If value = Me._locked Then Return
                Me._locked = value
                Me.NotifyPropChange(PropertyIds.Locked)
            End Set
        End Property

        Public ReadOnly Property LockedResolved() As Boolean
            Get
                Return Me._locked OrElse (Me._owner IsNot Nothing AndAlso Me._owner.Locked)
            End Get
        End Property

        Public Property Visible() As Boolean
            Get
                Return Me._visible
            End Get
            Set(ByVal value As Boolean)
                If value = Me._visible Then Return
                Me._visible = value
                Me.NotifyPropChange(PropertyIds.Visible)
            End Set
        End Property

        Public ReadOnly Property VisibleResolved() As Boolean
            Get
                Return Me._visible AndAlso (Me._owner Is Nothing OrElse Me._owner.Visible)
            End Get
        End Property

        Public Property BarColor() As Color
            Get
                If Me._barColor.IsEmpty Then Return Color.Blue
                Return Me._barColor
            End Get
            Set(ByVal value As Color)
                Me._barColor = value
                Me.NotifyPropChange(PropertyIds.Appearance)
            End Set
        End Property

        Public Property DataKey() As Object
            Get
                Return Me._dataKey
            End Get
            Set(ByVal value As Object)
                Me._dataKey = value
            End Set
        End Property

        Public Property Appearance() As AppearanceBase
            Get
                If Me._appearanceHolder Is Nothing Then
                    Me._appearanceHolder = New AppearanceHolder()
                    If Me._calendarInfo IsNot Nothing Then Me._appearanceHolder.Collection = Me._calendarInfo.Appearances
                End If
                Return Me._appearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                If Me._appearanceHolder Is Nothing Then Me._appearanceHolder = New AppearanceHolder()
                Me._appearanceHolder.Appearance = value
                Me.NotifyPropChange(PropertyIds.Appearance)
            End Set
        End Property

        Public ReadOnly Property HasAppearance() As Boolean
            Get
                Return Me._appearanceHolder IsNot Nothing AndAlso Me._appearanceHolder.HasAppearance
            End Get
        End Property

#End Region

#Region "Selection"

        Public Property Selected() As Boolean
            Get
                Return Me.IsSelected
            End Get
            Set(ByVal value As Boolean)
                If Me._calendarInfo Is Nothing Then
                    Me._selected = value
                    Return
                End If
                If value AndAlso Not Me.IsSelected Then
                    Me._calendarInfo.SelectedAppointments.Add(Me)
                ElseIf Not value AndAlso Me.IsSelected Then
                    Me._calendarInfo.SelectedAppointments.Remove(Me)
                End If
            End Set
        End Property

        Public ReadOnly Property IsSelected() As Boolean
            Get
                If Me._calendarInfo Is Nothing Then Return Me._selected
                Return Me._calendarInfo.SelectedAppointments.Exists(Me)
            End Get
        End Property

        Private ReadOnly Property ISelectableItem_IsSelectable() As Boolean Implements ISelectableItem.IsSelectable
            Get
                Return Me.VisibleResolved
            End Get
        End Property

        Private ReadOnly Property ISelectableItem_IsTabStop() As Boolean Implements ISelectableItem.IsTabStop
            Get
                Return True
            End Get
        End Property

        Private ReadOnly Property ISelectableItem_IsDraggable() As Boolean Implements ISelectableItem.IsDraggable
            Get
                Return Not Me.LockedResolved
            End Get
        End Property

        Private ReadOnly Property ISelectableItem_IsSelected() As Boolean Implements ISelectableItem.IsSelected
            Get
                Return Me.IsSelected
            End Get
        End Property

#End Region

#Region "Owner"

        Public Property Owner() As Owner
            Get
                If Me._owner Is Nothing AndAlso Me._calendarInfo IsNot Nothing Then
                    If Me._ownerKey IsNot Nothing AndAlso Me._ownerKey.Length > 0 AndAlso Me._calendarInfo.Owners.Exists(Me._ownerKey) Then
                        Me._owner = Me._calendarInfo.Owners(Me._ownerKey)
                    Else
                        Return Me._calendarInfo.Owners.UnassignedOwner
                    End If
                End If
                Return Me._owner
            End Get
            Set(ByVal value As Owner)
                Me.InternalSetOwner(value)
                Me.NotifyPropChange(PropertyIds.Owner)
            End Set
        End Property

        Public Property OwnerKey() As String
            Get
                If Me._owner IsNot Nothing Then Return Me._owner.Key
                If Me._ownerKey Is Nothing Then Return String.Empty
                Return Me._ownerKey
            End Get
            Set(ByVal value As String)
                Me._ownerKey = value
                Me._owner = Nothing
                Me.NotifyPropChange(PropertyIds.Owner)
            End Set
        End Property

        Friend Sub InternalSetOwner(ByVal newOwner As Owner)
            Me._owner = newOwner
            Me._ownerKey = If(newOwner Is Nothing, Nothing, newOwner.Key)
        End Sub

        Friend Function IsAssociatedWithOwner(ByVal owner As Owner) As Boolean
            Dim mine As Owner = Me.Owner
            If owner Is Nothing Then Return mine Is Nothing OrElse (Me._calendarInfo IsNot Nothing AndAlso mine Is Me._calendarInfo.Owners.UnassignedOwner)
            Return mine Is owner
        End Function

        Friend Function IsAssociatedWithOwners(ByVal owners As Owner()) As Boolean
            If owners Is Nothing Then Return True
            For Each o As Owner In owners
                If Me.IsAssociatedWithOwner(o) Then Return True
            Next
            Return False
        End Function

#End Region

#Region "Recurrence and variances"

        Public Property Recurrence() As AppointmentRecurrence
            Get
                If Me._recurringRoot IsNot Nothing Then Return Me._recurringRoot.Recurrence
                Return Me._recurrence
            End Get
            Set(ByVal value As AppointmentRecurrence)
                If value Is Me._recurrence Then Return
                Me._recurrence = value
                If value IsNot Nothing Then value.InitializeFromAppointment(Me)
                Me.NotifyPropChange(PropertyIds.Recurrence)
            End Set
        End Property

        Public ReadOnly Property IsRecurringAppointmentRoot() As Boolean
            Get
                Return Me._recurrence IsNot Nothing AndAlso Me._recurringRoot Is Nothing
            End Get
        End Property

        Public ReadOnly Property RecurringAppointmentRoot() As Appointment
            Get
                Return Me._recurringRoot
            End Get
        End Property

        Public ReadOnly Property IsVariance() As Boolean
            Get
                Return Me._isVariance
            End Get
        End Property

        Public ReadOnly Property IsOccurrence() As Boolean
            Get
                Return Me._recurringRoot IsNot Nothing
            End Get
        End Property

        Friend Sub SetRecurringAppointmentRoot(ByVal root As Appointment)
            Me._recurringRoot = root
        End Sub

        Friend Sub RemoveRecurringAppointmentRoot()
            Me._recurringRoot = Nothing
            Me._isVariance = False
        End Sub

        Friend Property VariancesVersion() As Integer
            Get
                Return Me._variancesVersion
            End Get
            Set(ByVal value As Integer)
                Me._variancesVersion = value
            End Set
        End Property

        ''' <summary>The variance standing for this occurrence in its series, if one was made.</summary>
        Friend ReadOnly Property Variance() As Appointment
            Get
                If Me._isVariance Then Return Me
                If Me._recurringRoot Is Nothing OrElse Me._recurringRoot.Recurrence Is Nothing Then Return Nothing
                If Me._recurringRoot.Recurrence.Variances.Count = 0 Then Return Nothing
                Return Me._recurringRoot.Recurrence.Variances(Me.OriginalStartDateTime)
            End Get
        End Property

        Friend Sub SuspendVarianceCreation()
            Me._varianceSuspended += 1
        End Sub

        Friend Sub ResumeVarianceCreation()
            If Me._varianceSuspended > 0 Then Me._varianceSuspended -= 1
        End Sub

        ''' <summary>Turns this occurrence into a variance of its series (kept in the calendar's appointments).</summary>
        Friend Sub MakeVarianceHelper()
            If Me._isVariance OrElse Me._recurringRoot Is Nothing OrElse Me._varianceSuspended > 0 Then Return
            Me._isVariance = True
            If Me._calendarInfo IsNot Nothing AndAlso Not Me._calendarInfo.Appointments.Contains(Me) Then
                Me._calendarInfo.Appointments.Add(Me)
            End If
            If Me._recurringRoot.Recurrence IsNot Nothing Then Me._recurringRoot.Recurrence.BumpVariancesVersion()
        End Sub

        Friend Function IsSameAppointment(ByVal other As Appointment) As Boolean
            If other Is Nothing Then Return False
            If other Is Me Then Return True
            If Me._recurringRoot IsNot Nothing AndAlso Me._recurringRoot Is other._recurringRoot Then
                Return Me.OriginalStartDateTime = other.OriginalStartDateTime
            End If
            Return False
        End Function

        Friend Function Clone(ByVal copyRecurrence As Boolean, ByVal copyBindingInformation As Boolean) As Appointment
            Dim appt As New Appointment(Me._calendarInfo, Me._startDateTime, Me._endDateTime, Me._subject)
            appt._description = Me._description
            appt._location = Me._location
            appt._allDayEvent = Me._allDayEvent
            appt._locked = Me._locked
            appt._visible = Me._visible
            appt._owner = Me._owner
            appt._ownerKey = Me._ownerKey
            appt._barColor = Me._barColor
            appt._appearanceHolder = Me._appearanceHolder
            appt.tagValue = Me.tagValue
            If Me._reminder IsNot Nothing Then
                appt._reminder = Me._reminder.Clone()
                appt._reminder.InitAppointment(appt)
            End If
            If copyRecurrence AndAlso Me._recurrence IsNot Nothing Then
                appt._recurrence = Me._recurrence.Clone()
                appt._recurrence.InitAppointment(appt)
            End If
            If copyBindingInformation Then
                appt._listIndex = Me._listIndex
                appt._listObject = Me._listObject
                appt._dataKey = Me._dataKey
            End If
            Return appt
        End Function

        Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
            Return Me.Clone(True, False)
        End Function

#End Region

#Region "Reminder and action"

        Public Property Reminder() As Reminder
            Get
                If Me._reminder Is Nothing Then Me._reminder = New Reminder(Me)
                Return Me._reminder
            End Get
            Set(ByVal value As Reminder)
                Me._reminder = value
                If value IsNot Nothing Then value.InitAppointment(Me)
            End Set
        End Property

        Public ReadOnly Property HasReminder() As Boolean
            Get
                Return Me._reminder IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property Action() As AppointmentAction
            Get
                If Me._action Is Nothing Then Me._action = New AppointmentAction(Me._calendarInfo, Me)
                Return Me._action
            End Get
        End Property

        ''' <summary>Hooks the reminder to the timer server when it is enabled and still due.</summary>
        Friend Sub CheckTimer()
            If Me._reminder Is Nothing OrElse Not Me._reminder.Enabled Then Return
            Me._reminder.InitAppointment(Me)
        End Sub

#End Region

#Region "State"

        Public Property IsRemoved() As Boolean
            Get
                Return Me._isRemoved
            End Get
            Friend Set(ByVal value As Boolean)
                Me._isRemoved = value
            End Set
        End Property

        Friend Sub SetRemoved(ByVal removed As Boolean)
            Me._isRemoved = removed
        End Sub

        Friend Property IsBeingReparented() As Boolean
            Get
                Return Me._isBeingReparented
            End Get
            Set(ByVal value As Boolean)
                Me._isBeingReparented = value
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return Me._subject
        End Function

#End Region

#Region "IEditableActivity"

        Private ReadOnly Property IEditableActivity_ActivityType() As ActivityTypeEnum Implements IEditableActivity.ActivityType
            Get
                Return ActivityTypeEnum.Appointment
            End Get
        End Property

        Private ReadOnly Property IEditableActivity_IsInEditMode() As Boolean Implements IEditableActivity.IsInEditMode
            Get
                Return Me._editModeControl IsNot Nothing
            End Get
        End Property

        Private ReadOnly Property IEditableActivity_IsReadOnly() As Boolean Implements IEditableActivity.IsReadOnly
            Get
                Return Me.LockedResolved
            End Get
        End Property

        Private Sub IEditableActivity_ResolveAppearance(ByVal infoProvider As IEmbeddableEditorOwner, ByRef resolvedAppearance As AppearanceData, ByRef requestedProps As AppearancePropFlags) Implements IEditableActivity.ResolveAppearance
            If infoProvider Is Nothing Then Return
            infoProvider.ResolveEditAppearance(Me, infoProvider.IsActivityInEditMode(Me), resolvedAppearance, requestedProps)
        End Sub

        Private Property IEditableActivity_EditModeControl() As UltraScheduleControlBase Implements IEditableActivity.EditModeControl
            Get
                Return Me._editModeControl
            End Get
            Set(ByVal value As UltraScheduleControlBase)
                Me._editModeControl = value
            End Set
        End Property

        Private Property IEditableActivity_EditorContext() As Object Implements IEditableActivity.EditorContext
            Get
                Return Me._editorContext
            End Get
            Set(ByVal value As Object)
                Me._editorContext = value
            End Set
        End Property

#End Region

#Region "Data binding"

        Public ReadOnly Property BindingListIndex() As Integer
            Get
                Return Me._listIndex
            End Get
        End Property

        Public ReadOnly Property BindingListObject() As Object
            Get
                Return Me._listObject
            End Get
        End Property

        Friend Sub DirtyPropertyValue(ByVal propId As AppointmentPropIds)
            Me._dirtyProps(propId) = True
        End Sub

        Friend Function IsPropertyValueDirty(ByVal propId As AppointmentPropIds) As Boolean
            Return Me._dirtyProps.ContainsKey(propId)
        End Function

        Friend Function IsBoundPropertyValueDirty(ByVal propId As AppointmentPropIds) As Boolean
            Return Me._listObject IsNot Nothing AndAlso Me._boundDirty
        End Function

        Friend Sub UndirtyBoundPropertyValue(ByVal propId As AppointmentPropIds)
        End Sub

        ''' <summary>Reads a bound field of the row behind this appointment through the calendar's data binding.</summary>
        Friend Function BoundPropertyGet(ByVal memberId As AppointmentsDataBindingPropertyId, ByVal type As Type, ByRef boundValue As Object, ByVal ignoreDBNull As Boolean) As Boolean
            boundValue = Nothing
            If Me._listObject Is Nothing OrElse Me._calendarInfo Is Nothing Then Return False
            Dim dataBinding As AppointmentsDataBinding = Me._calendarInfo.DataBindingsForAppointments
            Dim descriptor As PropertyDescriptor = dataBinding.PropertyDescriptors(CInt(memberId))
            If descriptor Is Nothing Then Return False
            Dim value As Object
            Try
                value = descriptor.GetValue(Me._listObject)
            Catch
                Return False
            End Try
            If value Is DBNull.Value Then
                boundValue = DBNull.Value
                Return False
            End If
            If type Is GetType(Date) Then
                boundValue = dataBinding.ConvertDateTimeHelper(value, type)
            Else
                boundValue = dataBinding.ConvertHelper(value, type)
            End If
            Return True
        End Function

        ''' <summary>Writes a value back to the bound row's field of the member (when the appointment is bound).</summary>
        Friend Sub BoundPropertySet(ByVal memberId As AppointmentsDataBindingPropertyId, ByVal newValue As Object, ByVal propId As AppointmentPropIds)
            Me._dirtyProps(propId) = True
            If Me._listObject Is Nothing OrElse Me._calendarInfo Is Nothing Then Return
            Dim descriptor As PropertyDescriptor = Me._calendarInfo.DataBindingsForAppointments.PropertyDescriptors(CInt(memberId))
            If descriptor Is Nothing OrElse descriptor.IsReadOnly Then Return
            descriptor.SetValue(Me._listObject, newValue)
        End Sub

        Private Property IDataBoundItem_ListObject() As Object Implements IDataBoundItem.ListObject
            Get
                Return Me._listObject
            End Get
            Set(ByVal value As Object)
                Me._listObject = value
            End Set
        End Property

        Private Property IDataBoundItem_ListIndex() As Integer Implements IDataBoundItem.ListIndex
            Get
                Return Me._listIndex
            End Get
            Set(ByVal value As Integer)
                Me._listIndex = value
            End Set
        End Property

        Private Function IDataBoundItem_DirtyItem(ByVal checkValidity As Boolean) As Boolean Implements IDataBoundItem.DirtyItem
            Me._boundDirty = True
            Return True
        End Function

        Private Function IDataBoundItem_CloneItem() As Object Implements IDataBoundItem.CloneItem
            Return Me.Clone(True, True)
        End Function

#End Region

#Region "iCalendar"

        Friend Shared Sub AppendICalendarHeader(ByVal builder As StringBuilder)
            builder.Append("BEGIN:VCALENDAR").Append(ControlChars.CrLf)
            builder.Append("VERSION:2.0").Append(ControlChars.CrLf)
        End Sub

        Friend Shared Sub AppendICalendarFooter(ByVal builder As StringBuilder)
            builder.Append("END:VCALENDAR").Append(ControlChars.CrLf)
        End Sub

        Friend Sub AppendAppointment(ByVal builder As StringBuilder)
            Const format As String = "yyyyMMdd\THHmmss"
            builder.Append("BEGIN:VEVENT").Append(ControlChars.CrLf)
            builder.Append("DTSTART:").Append(Me._startDateTime.ToString(format)).Append(ControlChars.CrLf)
            builder.Append("DTEND:").Append(Me._endDateTime.ToString(format)).Append(ControlChars.CrLf)
            builder.Append("SUMMARY:").Append(Me._subject).Append(ControlChars.CrLf)
            If Me._location.Length > 0 Then builder.Append("LOCATION:").Append(Me._location).Append(ControlChars.CrLf)
            If Me._description.Length > 0 Then builder.Append("DESCRIPTION:").Append(Me._description.Replace(ControlChars.CrLf, "\n")).Append(ControlChars.CrLf)
            builder.Append("END:VEVENT").Append(ControlChars.CrLf)
        End Sub

#End Region

#Region "AppointmentAccessibleObject"

        ''' <summary>The accessible object of an appointment shown in a view (a child of the day or view that lists it).</summary>
        Public Class AppointmentAccessibleObject
            Inherits AccessibleObjectWrapper

            Private ReadOnly _appointment As Appointment
            Private ReadOnly _marshallingControl As Control
            Private ReadOnly _parent As AccessibleObject
            Private ReadOnly _index As Integer

            Public Sub New(ByVal appointment As Appointment, ByVal marshallingControl As Control, ByVal parent As AccessibleObject, ByVal index As Integer)
                If appointment Is Nothing Then Throw New ArgumentNullException("appointment")
                If marshallingControl Is Nothing Then Throw New ArgumentNullException("marshallingControl")
                If parent Is Nothing Then Throw New ArgumentNullException("parent")
                Me._appointment = appointment
                Me._marshallingControl = marshallingControl
                Me._parent = parent
                Me._index = index
            End Sub

            Public ReadOnly Property Appointment() As Appointment
                Get
                    Return Me._appointment
                End Get
            End Property

            Protected Overrides Function GetMarshallingControl() As Control
                Return Me._marshallingControl
            End Function

            Public Overrides Property Name() As String
                Get
                    Dim baseName As String = MyBase.Name
                    If Not String.IsNullOrEmpty(baseName) Then Return baseName
                    Return Me._appointment.Subject
                End Get
                Set(ByVal value As String)
                    MyBase.Name = value
                End Set
            End Property

            Public Overrides Function Navigate(ByVal navdir As AccessibleNavigation) As AccessibleObject
                Select Case navdir
                    Case AccessibleNavigation.Next
                        If Me._index < Me._parent.GetChildCount() - 1 Then Return Me._parent.GetChild(Me._index + 1)
                    Case AccessibleNavigation.Previous
                        If Me._index > 0 Then Return Me._parent.GetChild(Me._index - 1)
                End Select
                Return Nothing
            End Function

            Public Overrides ReadOnly Property Parent() As AccessibleObject
                Get
                    Return Me._parent
                End Get
            End Property

            Public Overrides ReadOnly Property Role() As AccessibleRole
                Get
                    Return AccessibleRole.ListItem
                End Get
            End Property

            Public Overrides ReadOnly Property State() As AccessibleStates
                Get
                    Dim states As AccessibleStates = AccessibleStates.Selectable Or AccessibleStates.Focusable
                    If Me._appointment.IsSelected Then states = states Or AccessibleStates.Selected
                    Return states
                End Get
            End Property

            Public Overrides Property Value() As String
                Get
                    Return String.Format("{0:g} - {1:g}", Me._appointment.StartDateTime, Me._appointment.EndDateTime)
                End Get
                Set(ByVal value As String)
                End Set
            End Property

        End Class

#End Region

    End Class

End Namespace
