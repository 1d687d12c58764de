' Connects an UltraCalendarInfo's appointments and owners to an external data source. Each binding
' class keeps a table of field names, one slot per property id. Its public *Member properties read
' and write that table, and changing a name strips it, rebuilds the property descriptors and
' raises the matching change notification. A private adapter in each class presents the calendar's
' own collection as the DataBoundItemsBase list the base class fills, and DataBoundItemCreator
' builds one Appointment or Owner per source row. A full owner synchronization also calls the
' appointment and note removal helpers and dirties all appointments, so reloading owners reaches
' into appointment data.
Imports System
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Text

Namespace Infragistics.Win.UltraWinSchedule

    ''' <summary>
    ''' Maps each appointment value to a field name in the bound data source. The names live in the
    ''' base class's PropertyNames table, indexed by the integer value of an
    ''' AppointmentsDataBindingPropertyId, and the same index selects the notification in
    ''' notificationMapping, so the enum order, the table and the mapping array must stay aligned.
    ''' </summary>
    <TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Class AppointmentsDataBinding
        Inherits DataBindingsBase
        Friend Sub New(ByVal ownerCalendarInfo As UltraCalendarInfo)
            ' The base constructor receives the number of names in
            ' AppointmentsDataBindingPropertyId reduced by four, not the full name count that
            ' OwnersDataBinding passes for its own enum.
            MyBase.New(ownerCalendarInfo, [Enum].GetNames(GetType(AppointmentsDataBindingPropertyId)).Length - 4)

            ' The adapter wraps the calendar's own Appointments collection, so rows the base class
            ' adds or removes through ItemList go straight into that collection; it is created
            ' once and kept for the life of this binding.
            Me._appointmentsAdapter = New AppointmentsDataBinding.AppointmentsAdapter(Me.OwnerCalendarInfo.Appointments)
        End Sub

        ''' <summary>
        ''' Hands the base class the adapter rather than the collection, so list edits go through
        ''' the collection's helper methods.
        ''' </summary>
        Friend Overrides ReadOnly Property ItemList() As DataBoundItemsBase
            Get
                Return Me._appointmentsAdapter
            End Get
        End Property


        ''' <summary>
        ''' Always throws with a localized message, so any attempt by the base class to build a
        ''' descriptor for an appointment item property fails instead of binding to it.
        ''' </summary>
        Protected Overrides Function ItemPropertyDescriptorCreator(ByVal type As Type, ByVal name As String) As PropertyDescriptor
            Throw New Exception(SR.GetString("LE_AppointmentsDataBinding_CannotBind"))
        End Function

        ''' <summary>
        ''' Builds one Appointment for the source row at listIndex. isValidItem receives the result
        ''' of marking the new item dirty with DirtyItem(True), and the appointment is returned
        ''' either way, leaving the caller to act on an invalid one.
        ''' </summary>
        Friend Overrides Function DataBoundItemCreator(ByVal listIndex As Integer, ByVal listObject As Object, ByRef isValidItem As Boolean) As IDataBoundItem
            Dim newAppointment As New Appointment(Me.OwnerCalendarInfo, listIndex, listObject)
            isValidItem = DirectCast(newAppointment, IDataBoundItem).DirtyItem(True)
            Return newAppointment
        End Function

        ''' <summary>
        ''' Converts a raw field value to destinationType for date fields, using the invariant
        ''' culture together with DateTimeFormatString and DateTimeFormatInfo. Both settings are
        ''' read at call time, so changing them affects the next conversion without rebuilding
        ''' anything.
        ''' </summary>
        Friend Function ConvertDateTimeHelper(ByVal source As Object, ByVal destinationType As Type) As Object
            Dim isNullableDBNull As Boolean

            ' The DBNull flag reported through isNullableDBNull is not passed back; callers only
            ' get the converted value.
            Return DataBindingUtils.DataBindConvert(source, destinationType, CultureInfo.InvariantCulture, Me._dateTimeFormatString, Me._dateTimeFormatInfo, isNullableDBNull)
        End Function


        ''' <summary>
        ''' Reads the field name for one property; the enum value itself is the index into
        ''' PropertyNames.
        ''' </summary>
        Private Function GetPropertyName(ByVal currentPropertyId As AppointmentsDataBindingPropertyId) As String
            Return Me.PropertyNames(CType(currentPropertyId, Int32))
        End Function

        ''' <summary>
        ''' Stores a field name for one property. The name first goes through
        ''' DataBindingUtils.StripMember, and the stripped form is what gets compared and stored, so
        ''' setting the same name twice, or a name that strips to the current one, changes nothing
        ''' and raises no notification.
        ''' </summary>
        Private Sub SetPropertyName(ByVal name As String, ByVal currentPropertyId As AppointmentsDataBindingPropertyId)
            Dim strippedName As String = DataBindingUtils.StripMember(name)

            If Not String.Equals(strippedName, Me.PropertyNames(CType(currentPropertyId, Int32))) Then

                Me.PropertyNames(CType(currentPropertyId, Int32)) = strippedName
                ' Descriptors are rebuilt before the notification goes out, so listeners reacting
                ' to it already find descriptors for the new name.
                Me.InitializePropertyDescriptors()
                ' The id's integer value picks the entry at that position in notificationMapping;
                ' for example the third entry, PropertyIds.SubjectMember, is only the right one if
                ' SubjectMember has the value 2.
                Me.NotifyPropChange(notificationMapping(CType(currentPropertyId, Int32)))
            End If
        End Sub

        ''' <summary>
        ''' Each *Member property names the data-source field for one appointment value. Getter and
        ''' setter only route through GetPropertyName and SetPropertyName, and the DefaultValue of
        ''' Nothing matches the IsNot Nothing test in ShouldSerialize.
        ''' </summary>
        <LocalizedCategory("LC_Data"), DefaultValue(CType(Nothing, String)), Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design", "System.Drawing.Design.UITypeEditor, System.Drawing"), LocalizedDescription("LD_AppointmentsDataBinding_P_StartDateTimeMember")> Public Property StartDateTimeMember() As String
            Get
                Return GetPropertyName(AppointmentsDataBindingPropertyId.StartDateTimeMember)
            End Get

            Set(ByVal Value As String)
                SetPropertyName(Value, AppointmentsDataBindingPropertyId.StartDateTimeMember)
            End Set
        End Property


        <LocalizedCategory("LC_Data"), DefaultValue(CType(Nothing, String)), Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design", "System.Drawing.Design.UITypeEditor, System.Drawing"), LocalizedDescription("LD_AppointmentsDataBinding_P_EndDateTimeMember")> Public Property EndDateTimeMember() As String
            Get
                Return GetPropertyName(AppointmentsDataBindingPropertyId.EndDateTimeMember)
            End Get

            Set(ByVal Value As String)
                SetPropertyName(Value, AppointmentsDataBindingPropertyId.EndDateTimeMember)
            End Set
        End Property


        <LocalizedCategory("LC_Data"), DefaultValue(CType(Nothing, String)), Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design", "System.Drawing.Design.UITypeEditor, System.Drawing"), LocalizedDescription("LD_AppointmentsDataBinding_P_SubjectMember")> Public Property SubjectMember() As String
            Get
                Return GetPropertyName(AppointmentsDataBindingPropertyId.SubjectMember)
            End Get

            Set(ByVal Value As String)
                SetPropertyName(Value, AppointmentsDataBindingPropertyId.SubjectMember)
            End Set
        End Property


        <LocalizedCategory("LC_Data"), DefaultValue(CType(Nothing, String)), Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design", "System.Drawing.Design.UITypeEditor, System.Drawing"), LocalizedDescription("LD_AppointmentsDataBinding_P_DescriptionMember")> Public Property DescriptionMember() As String
            Get
                Return GetPropertyName(AppointmentsDataBindingPropertyId.DescriptionMember)
            End Get

            Set(ByVal Value As String)
                SetPropertyName(Value, AppointmentsDataBindingPropertyId.DescriptionMember)
            End Set
        End Property


        <LocalizedCategory("LC_Data"), DefaultValue(CType(Nothing, String)), Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design", "System.Drawing.Design.UITypeEditor, System.Drawing"), LocalizedDescription("LD_AppointmentsDataBinding_P_AllDayEventMember")> Public Property AllDayEventMember() As String
            Get
                Return GetPropertyName(AppointmentsDataBindingPropertyId.AllDayEventMember)
            End Get

            Set(ByVal Value As String)
                SetPropertyName(Value, AppointmentsDataBindingPropertyId.AllDayEventMember)
            End Set
        End Property


        <LocalizedCategory("LC_Data"), DefaultValue(CType(Nothing, String)), Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design", "System.Drawing.Design.UITypeEditor, System.Drawing"), LocalizedDescription("LD_AppointmentsDataBinding_P_ReminderEnabledMember")> Public Property ReminderEnabledMember() As String
            Get
                Return GetPropertyName(AppointmentsDataBindingPropertyId.ReminderEnabledMember)
            End Get

            Set(ByVal Value As String)
                SetPropertyName(Value, AppointmentsDataBindingPropertyId.ReminderEnabledMember)
            End Set
        End Property


        <LocalizedCategory("LC_Data"), DefaultValue(CType(Nothing, String)), Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design", "System.Drawing.Design.UITypeEditor, System.Drawing"), LocalizedDescription("LD_AppointmentsDataBinding_P_ReminderIntervalMember")> Public Property ReminderIntervalMember() As String
            Get
                Return GetPropertyName(AppointmentsDataBindingPropertyId.ReminderIntervalMember)
            End Get

            Set(ByVal Value As String)
                SetPropertyName(Value, AppointmentsDataBindingPropertyId.ReminderIntervalMember)
            End Set
        End Property


        <LocalizedCategory("LC_Data"), DefaultValue(CType(Nothing, String)), Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design", "System.Drawing.Design.UITypeEditor, System.Drawing"), LocalizedDescription("LD_AppointmentsDataBinding_P_ReminderUnitsMember")> Public Property ReminderUnitsMember() As String
            Get
                Return GetPropertyName(AppointmentsDataBindingPropertyId.ReminderUnitsMember)
            End Get

            Set(ByVal Value As String)
                SetPropertyName(Value, AppointmentsDataBindingPropertyId.ReminderUnitsMember)
            End Set
        End Property


        <LocalizedCategory("LC_Data"), DefaultValue(CType(Nothing, String)), Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design", "System.Drawing.Design.UITypeEditor, System.Drawing"), LocalizedDescription("LD_AppointmentsDataBinding_P_OwnerKeyMember")> Public Property OwnerKeyMember() As String
            Get
                Return GetPropertyName(AppointmentsDataBindingPropertyId.OwnerKeyMember)
            End Get

            Set(ByVal Value As String)
                SetPropertyName(Value, AppointmentsDataBindingPropertyId.OwnerKeyMember)
            End Set
        End Property


        <LocalizedCategory("LC_Data"), DefaultValue(CType(Nothing, String)), Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design", "System.Drawing.Design.UITypeEditor, System.Drawing"), LocalizedDescription("LD_AppointmentsDataBinding_P_DataKeyMember")> Public Property DataKeyMember() As String
            Get
                Return GetPropertyName(AppointmentsDataBindingPropertyId.DataKeyMember)
            End Get

            Set(ByVal Value As String)
                SetPropertyName(Value, AppointmentsDataBindingPropertyId.DataKeyMember)
            End Set
        End Property


        <LocalizedCategory("LC_Data"), DefaultValue(CType(Nothing, String)), Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design", "System.Drawing.Design.UITypeEditor, System.Drawing"), LocalizedDescription("LD_AppointmentsDataBinding_P_RecurrenceMember")> Public Property RecurrenceMember() As String
            Get
                Return GetPropertyName(AppointmentsDataBindingPropertyId.RecurrenceMember)
            End Get

            Set(ByVal Value As String)
                SetPropertyName(Value, AppointmentsDataBindingPropertyId.RecurrenceMember)
            End Set
        End Property


        <LocalizedCategory("LC_Data"), DefaultValue(CType(Nothing, String)), Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design", "System.Drawing.Design.UITypeEditor, System.Drawing"), LocalizedDescription("LD_AppointmentsDataBinding_P_RecurrenceIdMember")> Public Property RecurrenceIdMember() As String
            Get
                Return GetPropertyName(AppointmentsDataBindingPropertyId.RecurrenceIdMember)
            End Get

            Set(ByVal Value As String)
                SetPropertyName(Value, AppointmentsDataBindingPropertyId.RecurrenceIdMember)
            End Set
        End Property


        <LocalizedCategory("LC_Data"), DefaultValue(CType(Nothing, String)), Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design", "System.Drawing.Design.UITypeEditor, System.Drawing"), LocalizedDescription("LD_AppointmentsDataBinding_P_OriginalStartDateTimeMember")> Public Property OriginalStartDateTimeMember() As String
            Get
                Return GetPropertyName(AppointmentsDataBindingPropertyId.OriginalStartDateTimeMember)
            End Get

            Set(ByVal Value As String)
                SetPropertyName(Value, AppointmentsDataBindingPropertyId.OriginalStartDateTimeMember)
            End Set
        End Property


        <LocalizedCategory("LC_Data"), DefaultValue(CType(Nothing, String)), Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design", "System.Drawing.Design.UITypeEditor, System.Drawing"), LocalizedDescription("LD_AppointmentsDataBinding_P_AllPropertiesMember")> Public Property AllPropertiesMember() As String
            Get
                Return GetPropertyName(AppointmentsDataBindingPropertyId.AllPropertiesMember)
            End Get

            Set(ByVal Value As String)
                SetPropertyName(Value, AppointmentsDataBindingPropertyId.AllPropertiesMember)
            End Set
        End Property

        ''' <summary>
        ''' Format string that ConvertDateTimeHelper hands to DataBindConvert. Unlike the member
        ''' names, it is stored as given, without StripMember, and setting it does not rebuild
        ''' property descriptors.
        ''' </summary>
        <LocalizedCategory("LC_Data"), DefaultValue(CType(Nothing, String)), LocalizedDescription("LD_AppointmentsDataBinding_P_DateTimeFormatString")> Public Property DateTimeFormatString() As String
            Get
                Return Me._dateTimeFormatString
            End Get

            Set(ByVal Value As String)
                ' String.Equals treats Nothing and an empty string as different, so switching
                ' between them counts as a change and notifies.
                If Not String.Equals(Value, Me._dateTimeFormatString) Then
                    Me._dateTimeFormatString = Value
                    Me.NotifyPropChange(PropertyIds.DateTimeFormatString)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Format provider passed along with DateTimeFormatString to date conversions.
        ''' Serialization visibility is Visible so the designer writes it out, and
        ''' FormatProviderTypeConverter and FormatProviderEditor handle its design-time form.
        ''' </summary>
        <LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_DataBinding_P_FormatProvider"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), TypeConverter(GetType(FormatProviderTypeConverter)), Editor(GetType(FormatProviderEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property DateTimeFormatInfo() As IFormatProvider
                Get
                    Return Me._dateTimeFormatInfo
                End Get

                Set(ByVal Value As IFormatProvider)
                    ' Compares by reference, so assigning a different provider instance with
                    ' identical settings still replaces the stored one and notifies.
                    If Value IsNot Me._dateTimeFormatInfo Then
                        Me._dateTimeFormatInfo = Value
                        Me.NotifyPropChange(PropertyIds.DateTimeFormatInfo)
                    End If
                End Set
        End Property

        ''' <summary>
        ''' Picked up by the designer through the ShouldSerialize naming pattern; the provider is
        ''' written out only when one is set.
        ''' </summary>
        Protected Function ShouldSerializeDateTimeFormatInfo() As Boolean
            Return (Me._dateTimeFormatInfo IsNot Nothing)
        End Function

        ''' <summary>
        ''' Paired with ShouldSerializeDateTimeFormatInfo by the same naming pattern; going through
        ''' the property setter means the reset raises a change notification when a provider was
        ''' set.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetDateTimeFormatInfo()
            Me.DateTimeFormatInfo = Nothing
        End Sub

        ''' <summary>
        ''' Reports whether this binding holds anything worth writing out. That is true when any
        ''' member name or the format string is not Nothing, when either serialization mode is off
        ''' its default, or when the base class reports state. The two mode defaults tested here
        ''' must match the DefaultValue attributes, the field initializers and Reset.
        ''' </summary>
        Public Function ShouldSerialize() As Boolean
            Return _
                Me.StartDateTimeMember IsNot Nothing OrElse _
                Me.EndDateTimeMember IsNot Nothing OrElse _
                Me.SubjectMember IsNot Nothing OrElse _
                Me.DescriptionMember IsNot Nothing OrElse _
                Me.AllDayEventMember IsNot Nothing OrElse _
                Me.ReminderEnabledMember IsNot Nothing OrElse _
                Me.ReminderIntervalMember IsNot Nothing OrElse _
                Me.ReminderUnitsMember IsNot Nothing OrElse _
                Me.OwnerKeyMember IsNot Nothing OrElse _
                Me.DataKeyMember IsNot Nothing OrElse _
                Me.RecurrenceMember IsNot Nothing OrElse _
                Me.RecurrenceIdMember IsNot Nothing OrElse _
                Me.OriginalStartDateTimeMember IsNot Nothing OrElse _
                Me.AllPropertiesMember IsNot Nothing OrElse _
                Me.DateTimeFormatString IsNot Nothing OrElse _
                Me._allPropertiesMemberSerializationMode <> DateSerializationMode.SerializeDatesAsUniversalTime OrElse _
                Me._dateMembersSerializationMode <> DateSerializationMode.SerializeDatesAsLocalTime OrElse _
                MyBase.ShouldSerialize
        End Function

        ''' <summary>
        ''' Stored without a change notification, unlike the member names and format settings, so
        ''' changing it alone raises nothing.
        ''' </summary>
        <DefaultValue(DateSerializationMode.SerializeDatesAsUniversalTime), LocalizedCategory("LC_Data"), LocalizedDescription("LD_AppointmentsAdapter_P_AllPropertiesMemberSerializationMode")> Public Property AllPropertiesMemberSerializationMode() As DateSerializationMode
            Get
                Return Me._allPropertiesMemberSerializationMode
            End Get

            Set(ByVal Value As DateSerializationMode)
                Me._allPropertiesMemberSerializationMode = Value
            End Set
        End Property

        ''' <summary>
        ''' Same pattern as AllPropertiesMemberSerializationMode, but with local time as the
        ''' default.
        ''' </summary>
        <DefaultValue(DateSerializationMode.SerializeDatesAsLocalTime), LocalizedCategory("LC_Data"), LocalizedDescription("LD_AppointmentsAdapter_P_DateMembersSerializationMode")> Public Property DateMembersSerializationMode() As DateSerializationMode
            Get
                Return Me._dateMembersSerializationMode
            End Get

            Set(ByVal Value As DateSerializationMode)
                Me._dateMembersSerializationMode = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns every setting to its default through the public setters. Each member that
        ''' actually changes rebuilds the descriptors and raises its own notification, so one call
        ''' can raise several, and the base class reset runs last. Member names are assigned
        ''' String.Empty, which passes through StripMember like any other name.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Overrides Sub Reset()
            Me.AllDayEventMember = String.Empty
            Me.AllPropertiesMember = String.Empty
            Me.AllPropertiesMemberSerializationMode = DateSerializationMode.SerializeDatesAsUniversalTime
            Me.DataKeyMember = String.Empty
            Me.DateMembersSerializationMode = DateSerializationMode.SerializeDatesAsLocalTime
            Me.DateTimeFormatInfo = Nothing
            Me.DateTimeFormatString = Nothing
            Me.DescriptionMember = String.Empty
            Me.EndDateTimeMember = String.Empty
            Me.OriginalStartDateTimeMember = String.Empty
            Me.OwnerKeyMember = String.Empty
            Me.RecurrenceIdMember = String.Empty
            Me.RecurrenceMember = String.Empty
            Me.ReminderEnabledMember = String.Empty
            Me.ReminderIntervalMember = String.Empty
            Me.ReminderUnitsMember = String.Empty
            Me.StartDateTimeMember = String.Empty
            Me.SubjectMember = String.Empty
            MyBase.Reset()
        End Sub

        ''' <summary>
        ''' Indexed in SetPropertyName by the integer value of AppointmentsDataBindingPropertyId;
        ''' its 14 entries must stay in the enum's order.
        ''' </summary>
        Private Shared notificationMapping() As PropertyIds = {PropertyIds.StartDateTimeMember, PropertyIds.EndDateTimeMember, PropertyIds.SubjectMember, PropertyIds.DescriptionMember, PropertyIds.AllDayEventMember, PropertyIds.ReminderEnabledMember, PropertyIds.ReminderIntervalMember, PropertyIds.ReminderUnitsMember, PropertyIds.OwnerKeyMember, PropertyIds.DataKeyMember, PropertyIds.RecurrenceMember, PropertyIds.RecurrenceIdMember, PropertyIds.OriginalStartDateTimeMember, PropertyIds.AllPropertiesMember}
        ''' <summary>
        ''' Presents the calendar's AppointmentsCollection through the DataBoundItemsBase interface
        ''' the base class works with. Clear, Add and RemoveAt are forwarded to the collection's
        ''' helper methods with a False flag, and reads come straight from the collection, so the
        ''' adapter holds no items of its own.
        ''' </summary>
        Private Class AppointmentsAdapter
            Inherits DataBoundItemsBase
            Public Sub New(ByVal appointments As AppointmentsCollection)
                Me.appointments = appointments
            End Sub

            ''' <summary>
            ''' Marks the list as changed. With dirtyEveryItem every appointment is dirtied first;
            ''' the version number bump and the PropertyIds.Appointment notification happen on every
            ''' call.
            ''' </summary>
            Public Overrides Sub DirtyList(ByVal dirtyEveryItem As Boolean)
                If dirtyEveryItem Then
                    Me.appointments.DirtyAllAppointments(False)
                End If

                Me.appointments.BumpVersionNumber()
                Me.appointments.NotifyPropChange(PropertyIds.Appointment)
            End Sub

            Public Overrides Sub Clear()
                Me.appointments.ClearHelper(False)
            End Sub

            Public Overrides Function Add(ByVal value As Object) As Integer
                ' TryCast yields Nothing for anything that is not an Appointment, and that Nothing
                ' is passed on to AddAppointmentHelper; the returned integer is whatever the
                ' helper reports.
                Return Me.appointments.AddAppointmentHelper(TryCast(value, Appointment), False)
            End Function

            Public Overrides ReadOnly Property Count() As Integer
                Get
                    Return Me.appointments.Count
                End Get
            End Property

            Public Overrides Sub RemoveAt(ByVal index As Integer)
                ' Removal is by object, so the appointment is first looked up through the
                ' collection's indexer.
                Me.appointments.RemoveHelper(Me.appointments(index), False)
            End Sub

            Default Public Overrides Property Item(ByVal index As Integer) As Object
                Get
                    Return Me.appointments(index)
                End Get
                Set(ByVal value As Object)
                    ' Writes are not forwarded to the appointments collection; they go to the
                    ' DataBoundItemsBase implementation.
                    MyBase.Item(index) = value
                End Set
            End Property

            Public Overrides Function GetEnumerator() As System.Collections.IEnumerator
                Return Me.appointments.GetEnumerator()
            End Function

            Private appointments As AppointmentsCollection
        End Class

        ''' <summary>
        ''' Both start as Nothing; ConvertDateTimeHelper reads them on each call.
        ''' </summary>
        Private _dateTimeFormatString As String = Nothing
        Private _dateTimeFormatInfo As IFormatProvider = Nothing

        ''' <summary>
        ''' Set once in the constructor and returned by ItemList.
        ''' </summary>
        Private _appointmentsAdapter As AppointmentsDataBinding.AppointmentsAdapter = Nothing
        ''' <summary>
        ''' These initial values must agree with the DefaultValue attributes, ShouldSerialize and
        ''' Reset, or a binding at its defaults would be treated as changed.
        ''' </summary>
        Private _allPropertiesMemberSerializationMode As DateSerializationMode = DateSerializationMode.SerializeDatesAsUniversalTime
        Private _dateMembersSerializationMode As DateSerializationMode = DateSerializationMode.SerializeDatesAsLocalTime

    End Class

    '******************************************************************************************************

    <TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Class OwnersDataBinding
        Inherits DataBindingsBase
        ''' <summary>
        ''' Constructor of the owner binding, the counterpart of AppointmentsDataBinding for the
        ''' calendar's owners. It passes the full name count of OwnersDataBindingPropertyId to the
        ''' base constructor and wraps the Owners collection in an OwnersAdapter.
        ''' </summary>
        Friend Sub New(ByVal ownerCalendarInfo As UltraCalendarInfo)
            MyBase.New(ownerCalendarInfo, [Enum].GetNames(GetType(OwnersDataBindingPropertyId)).Length)

            Me._ownersAdapter = New OwnersDataBinding.OwnersAdapter(Me.OwnerCalendarInfo.Owners)
        End Sub

        Friend Overrides ReadOnly Property ItemList() As DataBoundItemsBase
            Get
                Return Me._ownersAdapter
            End Get
        End Property


        ''' <summary>
        ''' Always throws, as in the appointment binding, so item property descriptors cannot be
        ''' created for owners.
        ''' </summary>
        Protected Overrides Function ItemPropertyDescriptorCreator(ByVal type As Type, ByVal name As String) As PropertyDescriptor
            Throw New Exception(SR.GetString("LE_OwnersDataBinding_CannotBind"))
        End Function

        ''' <summary>
        ''' Runs the base synchronization first. It then calls the appointment and note removal
        ''' helpers with Nothing as the owner and dirties all appointments with
        ''' DirtyAllAppointments(True), so reloading the owner list also reaches into appointment
        ''' and note data.
        ''' </summary>
        Protected Overrides Sub FullSynchronization(ByVal itemList As IList, ByVal boundList As IList)
            MyBase.FullSynchronization(itemList, boundList)

            Me.OwnerCalendarInfo.Appointments.RemoveAllAppointmentsForOwnerInternal(Nothing)
            Me.OwnerCalendarInfo.Notes.RemoveAllNotesForOwnerInternal(Nothing)

            Me.OwnerCalendarInfo.Appointments.DirtyAllAppointments(True)
        End Sub

        ''' <summary>
        ''' Builds one Owner per source row and reports validity through DirtyItem(True), as in the
        ''' appointment binding.
        ''' </summary>
        Friend Overrides Function DataBoundItemCreator(ByVal listIndex As Integer, ByVal listObject As Object, ByRef isValidItem As Boolean) As IDataBoundItem
            Dim newOwner As New Owner(Me.OwnerCalendarInfo, listIndex, listObject)
            isValidItem = DirectCast(newOwner, IDataBoundItem).DirtyItem(True)

            ' Each new owner's SubObjectPropChanged event is wired to its own OnThisObjectChanged,
            ' so the owner handles changes in its sub-objects itself.
            AddHandler newOwner.SubObjectPropChanged, AddressOf newOwner.OnThisObjectChanged
            Return newOwner
        End Function

        ''' <summary>
        ''' Same indexing rule as in AppointmentsDataBinding: the OwnersDataBindingPropertyId value
        ''' is the PropertyNames index.
        ''' </summary>
        Private Function GetPropertyName(ByVal currentPropertyId As OwnersDataBindingPropertyId) As String
            Return Me.PropertyNames(CType(currentPropertyId, Int32))
        End Function

        ''' <summary>
        ''' Strips and compares the name, and only on a real change stores it, rebuilds the
        ''' descriptors and notifies through this class's notificationMapping.
        ''' </summary>
        Private Sub SetPropertyName(ByVal name As String, ByVal currentPropertyId As OwnersDataBindingPropertyId)
            Dim strippedName As String = DataBindingUtils.StripMember(name)

            If Not String.Equals(strippedName, Me.PropertyNames(CType(currentPropertyId, Int32))) Then

                Me.PropertyNames(CType(currentPropertyId, Int32)) = strippedName
                Me.InitializePropertyDescriptors()
                Me.NotifyPropChange(notificationMapping(CType(currentPropertyId, Int32)))
            End If
        End Sub


        ''' <summary>
        ''' Each owner *Member property follows the appointment pattern and only routes through
        ''' GetPropertyName and SetPropertyName.
        ''' </summary>
        <LocalizedCategory("LC_Data"), DefaultValue(CType(Nothing, String)), Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design", "System.Drawing.Design.UITypeEditor, System.Drawing"), LocalizedDescription("LD_OwnersDataBinding_P_KeyMember")> Public Property KeyMember() As String
            Get
                Return GetPropertyName(OwnersDataBindingPropertyId.KeyMember)
            End Get

            Set(ByVal Value As String)
                SetPropertyName(Value, OwnersDataBindingPropertyId.KeyMember)
            End Set
        End Property


        <LocalizedCategory("LC_Data"), DefaultValue(CType(Nothing, String)), Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design", "System.Drawing.Design.UITypeEditor, System.Drawing"), LocalizedDescription("LD_OwnersDataBinding_P_NameMember")> Public Property NameMember() As String
            Get
                Return GetPropertyName(OwnersDataBindingPropertyId.NameMember)
            End Get

            Set(ByVal Value As String)
                SetPropertyName(Value, OwnersDataBindingPropertyId.NameMember)
            End Set
        End Property


        <LocalizedCategory("LC_Data"), DefaultValue(CType(Nothing, String)), Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design", "System.Drawing.Design.UITypeEditor, System.Drawing"), LocalizedDescription("LD_OwnersDataBinding_P_EmailAddressMember")> Public Property EmailAddressMember() As String
            Get
                Return GetPropertyName(OwnersDataBindingPropertyId.EmailAddressMember)
            End Get

            Set(ByVal Value As String)
                SetPropertyName(Value, OwnersDataBindingPropertyId.EmailAddressMember)
            End Set
        End Property


        <LocalizedCategory("LC_Data"), DefaultValue(CType(Nothing, String)), Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design", "System.Drawing.Design.UITypeEditor, System.Drawing"), LocalizedDescription("LD_OwnersDataBinding_P_VisibleMember")> Public Property VisibleMember() As String
            Get
                Return GetPropertyName(OwnersDataBindingPropertyId.VisibleMember)
            End Get

            Set(ByVal Value As String)
                SetPropertyName(Value, OwnersDataBindingPropertyId.VisibleMember)
            End Set
        End Property


        <LocalizedCategory("LC_Data"), DefaultValue(CType(Nothing, String)), Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design", "System.Drawing.Design.UITypeEditor, System.Drawing"), LocalizedDescription("LD_OwnersDataBinding_P_AllPropertiesMember")> Public Property AllPropertiesMember() As String
            Get
                Return GetPropertyName(OwnersDataBindingPropertyId.AllPropertiesMember)
            End Get

            Set(ByVal Value As String)
                SetPropertyName(Value, OwnersDataBindingPropertyId.AllPropertiesMember)
            End Set
        End Property


        ''' <summary>
        ''' True when any of the five member names is not Nothing or the base class has state to
        ''' write; this binding has no format or mode settings to check.
        ''' </summary>
        Public Function ShouldSerialize() As Boolean
            Return _
                Me.KeyMember IsNot Nothing OrElse _
                Me.NameMember IsNot Nothing OrElse _
                Me.EmailAddressMember IsNot Nothing OrElse _
                Me.VisibleMember IsNot Nothing OrElse _
                Me.AllPropertiesMember IsNot Nothing OrElse _
                MyBase.ShouldSerialize
        End Function

        ''' <summary>
        ''' Resets the five member names through their setters, each notifying only if it changes,
        ''' then resets the base state last.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Overrides Sub Reset()
            Me.AllPropertiesMember = String.Empty
            Me.EmailAddressMember = String.Empty
            Me.KeyMember = String.Empty
            Me.NameMember = String.Empty
            Me.VisibleMember = String.Empty
            MyBase.Reset()
        End Sub

        ''' <summary>
        ''' Indexed by the OwnersDataBindingPropertyId value; its five entries must follow the
        ''' enum's order.
        ''' </summary>
        Private Shared notificationMapping() As PropertyIds = {PropertyIds.KeyMember, PropertyIds.NameMember, PropertyIds.EmailAddressMember, PropertyIds.VisibleMember, PropertyIds.AllPropertiesMember}
        ''' <summary>
        ''' Adapter over the OwnersCollection, the owner counterpart of AppointmentsAdapter; here
        ''' the add and remove helpers take no flag.
        ''' </summary>
        Private Class OwnersAdapter
            Inherits DataBoundItemsBase
            Public Sub New(ByVal owners As OwnersCollection)
                Me.owners = owners
            End Sub

            ''' <summary>
            ''' With dirtyEveryItem all owners are dirtied first; the version bump and the
            ''' PropertyIds.Owner notification happen on every call.
            ''' </summary>
            Public Overrides Sub DirtyList(ByVal dirtyEveryItem As Boolean)
                If dirtyEveryItem Then
                    Me.owners.DirtyAllOwners()
                End If

                Me.owners.BumpVersion()
                Me.owners.NotifyPropChange(PropertyIds.Owner)
            End Sub

            Public Overrides Sub Clear()
                Me.owners.ClearHelper(False)
            End Sub

            Public Overrides Function Add(ByVal value As Object) As Integer
                ' A value that is not an Owner becomes Nothing through TryCast before it reaches
                ' AddOwnerHelper.
                Return Me.owners.AddOwnerHelper(TryCast(value, Owner))
            End Function

            Public Overrides ReadOnly Property Count() As Integer
                Get
                    Return Me.owners.Count
                End Get
            End Property

            Public Overrides Sub RemoveAt(ByVal index As Integer)
                Me.owners.RemoveHelper(Me.owners(index))
            End Sub

            Default Public Overrides Property Item(ByVal index As Integer) As Object
                Get
                    Return Me.owners(index)
                End Get
                Set(ByVal value As Object)
                    ' Writes go to the base implementation, not to the owners collection.
                    MyBase.Item(index) = value
                End Set
            End Property

            Public Overrides Function GetEnumerator() As System.Collections.IEnumerator
                Return Me.owners.GetEnumerator()
            End Function
            Private owners As OwnersCollection
        End Class

        ''' <summary>
        ''' Created once in the constructor and returned by ItemList.
        ''' </summary>
        Private _ownersAdapter As OwnersDataBinding.OwnersAdapter = Nothing

    End Class

End Namespace
