#Region "Imports"

Imports System
Imports Infragistics.Shared


Imports System.Collections
Imports System.Collections.Generic
Imports System.IO
Imports System.ComponentModel
Imports System.Drawing


Imports System.Windows.Forms
Imports System.Runtime.Remoting

Imports Infragistics.Shared.Serialization
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.Serialization.Formatters


#End Region ' Imports

Namespace Infragistics.Win.UltraWinSchedule

    ''' <summary>
    ''' Represents an calendar owner.
    ''' </summary>
    ''' <seealso cref="ScheduleRemoteDataProvider.DefaultOwner"/>
    ''' <seealso cref="AppointmentRemoteDataProvider.DefaultOwner"/>
    <Serializable()> _
    Public NotInheritable Class Owner
        Inherits KeyedSubObjectBase
        Implements System.Runtime.Serialization.ISerializable, IDataBoundItem

#Region "Member Variables"

        ''' <summary>
        ''' Reserved key that marks the special unassigned owner. The key constructor compares
        ''' against it to set _isUnassigned, the Key setter refuses to assign it to any other owner,
        ''' and GetObjectData leaves the key out of the stream for the unassigned owner. The query
        ''' methods below match items whose Owner is Nothing when this owner is the unassigned one,
        ''' rather than matching by reference.
        ''' </summary>
        Friend Const UnassignedOwnerKey As String = "{unassigned_owner}"

        ''' <summary>
        ''' Owning calendar info. It is Nothing until the binding constructor, InitCalendarInfo or
        ''' InitializeFrom sets it. While it is Nothing, the appearance holders have no shared
        ''' appearances collection, Index relies on the cached _index, DeleteAllActivity does
        ''' nothing, and the query methods throw InvalidOperationException.
        ''' </summary>
        Private _calendarInfo As UltraCalendarInfo

        ''' <summary>
        ''' The appearance holders are created lazily by their property getters or setters, or
        ''' restored by the deserialization constructor. A holder left as Nothing means the
        ''' appearance was never touched. The Has* properties check both that the holder exists and
        ''' that the holder reports HasAppearance.
        ''' </summary>
        Private headerAppearanceHolder As AppearanceHolder
        Private nonWorkingHourTimeSlotAppearanceHolder As AppearanceHolder
        Private selectedTimeSlotAppearanceHolder As AppearanceHolder
        Private workingHourTimeSlotAppearanceHolder As AppearanceHolder
        Private dayAppearanceHolder As AppearanceHolder
        Private alternateMonthDayAppearanceHolder As AppearanceHolder

        Private _name As String
        Private _emailAddress As String
        ''' <summary>
        ''' Cached position of this owner in the calendar info's owners collection. The Index getter
        ''' checks it against the collection before returning it, and recomputes it with IndexOf
        ''' when the check fails.
        ''' </summary>
        Private _index As Integer
        Private _isUnassigned As Boolean
        ''' <summary>
        ''' Tri-state setting. Default means AppointmentActionsEnabledResolved takes the value from
        ''' the calendar info, or True when there is none. The value is serialized only when it is
        ''' not Default.
        ''' </summary>
        Private _appointmentActionsEnabled As DefaultableBoolean = DefaultableBoolean.Default

        ' Bindable property related members.
        Private _bindingListIndex As Integer = -1
        ''' <summary>
        ''' Row object from the bound data source. While it is Nothing, BoundPropertyGet,
        ''' BoundPropertySet, DirtyItem's backing-data step and OnThisObjectChanged all do nothing,
        ''' so an unbound owner works only from its own fields.
        ''' </summary>
        Private _bindingListObject As Object = Nothing
        Private _visible As Boolean = True
        Private _locked As Boolean = False

        ''' <summary>
        ''' Bit flags for the bound properties whose cached field may be stale compared with the
        ''' data source. The value starts at All, so the first read of Name, EmailAddress or Visible
        ''' pulls from the row. UndirtyBoundPropertyValue clears the bits one property at a time,
        ''' and DirtyItem sets them all again.
        ''' </summary>
        Private bindingDirtyProps As OwnerBindablePropIds = OwnerBindablePropIds.All
        ''' <summary>
        ''' Set by DirtyItem when the whole owner was restored from the backing-data blob. While it
        ''' is True, BoundPropertyGet does not raise OwnerDataError and does not show a message box
        ''' for a key that fails validation.
        ''' </summary>
        Private usedAllProperties As Boolean = False


#End Region ' Member Variables

#Region "Constructors"


        ''' <summary>
        ''' Key constructor used by Clone and by other code that creates owners by key. The
        ''' unassigned flag is worked out only here from the key and copied elsewhere only by
        ''' InitializeFrom. No calendar info is attached, so InitCalendarInfo must be called before
        ''' the calendar-dependent members work.
        ''' </summary>
        Friend Sub New(ByVal key As String)
            MyBase.New(key)
            Me._isUnassigned = (key = UnassignedOwnerKey)
        End Sub

        ''' <summary>
        ''' Binding constructor. The key starts as the placeholder "TMP_KEY" and is replaced when
        ''' DirtyItem reads the key member from listObject. Because _isUnassigned is not set here, a
        ''' bound owner is never the unassigned one at creation.
        ''' </summary>
        Friend Sub New(ByVal owningCalendarInfo As UltraCalendarInfo, ByVal listIndex As Integer, ByVal listObject As Object)
            MyBase.New("TMP_KEY")

            Me._calendarInfo = owningCalendarInfo

            ' Bindable property related members.
            Me._bindingListIndex = listIndex
            Me._bindingListObject = listObject
        End Sub


#End Region ' Constructors


#Region "Serialization"

        ''' <summary>
        ''' Deserialization constructor. It resets every field to the same default as its field
        ''' initializer before reading the entries, so any entry missing from the stream keeps its
        ''' default. This matches GetObjectData, which writes only non-default values. Entries are
        ''' matched by name, so their order in the stream does not matter and unknown names are
        ''' skipped.
        ''' </summary>
        Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            Me._appointmentActionsEnabled = DefaultableBoolean.Default

            Dim entry As SerializationEntry
            Dim enumerator As SerializationInfoEnumerator = info.GetEnumerator()

            Me._visible = True

            Me._locked = False

            Me._bindingListIndex = -1

            Me._bindingListObject = Nothing

            Me.bindingDirtyProps = OwnerBindablePropIds.All

            Me.usedAllProperties = False


            While enumerator.MoveNext()
                entry = enumerator.Current

                Select Case entry.Name
                    Case "AlternateMonthDayAppearance"

                        ' Each appearance entry passes the holder's current value, here still
                        ' Nothing, as the fallback argument to Utils.DeserializeProperty.
                        Me.alternateMonthDayAppearanceHolder = DirectCast(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.alternateMonthDayAppearanceHolder), AppearanceHolder)
                    Case "HeaderAppearance"

                        Me.headerAppearanceHolder = DirectCast(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.headerAppearanceHolder), AppearanceHolder)
                    Case "AppointmentActionsEnabled"

                        Me._appointmentActionsEnabled = DirectCast(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._appointmentActionsEnabled), DefaultableBoolean)
                    Case "EmailAddress"

                        Me._emailAddress = DirectCast(Utils.DeserializeProperty(entry, GetType(String), Nothing), String)
                    Case "Key"


                        ' The key is assigned through the overriding Key property. An unchanged
                        ' value is therefore a no-op, and the reserved unassigned key throws
                        ' NotSupportedException. On a real change, BoundPropertySet returns
                        ' without effect because _bindingListObject was reset to Nothing above.
                        Me.Key = DirectCast(Utils.DeserializeProperty(entry, GetType(String), Nothing), String)
                    Case "Locked"

                        Me._locked = DirectCast(Utils.DeserializeProperty(entry, GetType(Boolean), Me._locked), Boolean)
                    Case "DayAppearance"

                        Me.dayAppearanceHolder = DirectCast(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.dayAppearanceHolder), AppearanceHolder)
                    Case "Name"

                        Me._name = DirectCast(Utils.DeserializeProperty(entry, GetType(String), Nothing), String)
                    Case "NonWorkingHourTimeSlotAppearance"

                        Me.nonWorkingHourTimeSlotAppearanceHolder = DirectCast(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.nonWorkingHourTimeSlotAppearanceHolder), AppearanceHolder)
                    Case "SelectedTimeSlotAppearance"

                        Me.selectedTimeSlotAppearanceHolder = DirectCast(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.selectedTimeSlotAppearanceHolder), AppearanceHolder)
                    ' The tag entry uses the base class's TagSerializationName and DeserializeTag.
                    ' It is the counterpart of the SerializeTag call at the end of GetObjectData.
                    Case TagSerializationName
                        Me.DeserializeTag(entry)
                    Case "Visible"

                        Me._visible = DirectCast(Utils.DeserializeProperty(entry, GetType(Boolean), Me._visible), Boolean)
                    Case "WorkingHourTimeSlotAppearance"

                        Me.workingHourTimeSlotAppearanceHolder = DirectCast(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.workingHourTimeSlotAppearanceHolder), AppearanceHolder)
                End Select
            End While
        End Sub

        ''' <summary>
        ''' Writes only the values that differ from their defaults, and the deserialization
        ''' constructor restores defaults for anything absent. For example, a visible, unlocked
        ''' owner with key "R1", name "Room 1" and no appearances writes only Key, Name and whatever
        ''' SerializeTag adds. Save and OnThisObjectChanged use this method through the binary
        ''' formatter to build the backing-data blob.
        ''' </summary>
        Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData

            If Me.ShouldSerializeAlternateMonthDayAppearance() Then
                Utils.SerializeProperty(info, "AlternateMonthDayAppearance", Me.alternateMonthDayAppearanceHolder)
            End If

            ' AppointmentActionsEnabled is written only when it is True or False; Default is
            ' implied by its absence.
            If Me._appointmentActionsEnabled <> DefaultableBoolean.Default Then
                Utils.SerializeProperty(info, "AppointmentActionsEnabled", Me._appointmentActionsEnabled)
            End If

            If Me.ShouldSerializeHeaderAppearance() Then
                Utils.SerializeProperty(info, "HeaderAppearance", Me.headerAppearanceHolder)
            End If

            ' Don't serialize default (empty) string.
            If Me._emailAddress IsNot Nothing AndAlso Me._emailAddress.Length > 0 Then
                Utils.SerializeProperty(info, "EmailAddress", Me._emailAddress)
            End If

            ' The unassigned owner's key is implied and never written. A regular owner always
            ' writes its key, even when it is empty.
            If Not Me.IsUnassigned Then
                Utils.SerializeProperty(info, "Key", Me.Key)
            End If

            ' Locked is written only when True, and Visible (below) only when False. These are the
            ' opposites of the defaults the deserialization constructor sets.
            If Me._locked Then
                Utils.SerializeProperty(info, "Locked", Me._locked)
            End If

            If Me.ShouldSerializeDayAppearance() Then
                Utils.SerializeProperty(info, "DayAppearance", Me.dayAppearanceHolder)
            End If

            ' ShouldSerializeName compares against the localized default name for the unassigned
            ' owner and against the empty string for all others.
            If Me.ShouldSerializeName() Then
                Utils.SerializeProperty(info, "Name", Me._name)
            End If

            If Me.ShouldSerializeNonWorkingHourTimeSlotAppearance() Then
                Utils.SerializeProperty(info, "NonWorkingHourTimeSlotAppearance", Me.nonWorkingHourTimeSlotAppearanceHolder)
            End If

            If Me.ShouldSerializeSelectedTimeSlotAppearance() Then
                Utils.SerializeProperty(info, "SelectedTimeSlotAppearance", Me.selectedTimeSlotAppearanceHolder)
            End If

            If Not Me._visible Then
                Utils.SerializeProperty(info, "Visible", Me._visible)
            End If

            If Me.ShouldSerializeWorkingHourTimeSlotAppearance() Then
                Utils.SerializeProperty(info, "WorkingHourTimeSlotAppearance", Me.workingHourTimeSlotAppearanceHolder)
            End If

            ' The tag goes last through the base class helper. Any tag data therefore follows the
            ' owner's own entries in the stream.
            Me.SerializeTag(info)
        End Sub

#End Region ' Serialization

#Region "Key"

        ''' <summary>
        ''' Returns or sets the key for the owner
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' Keys are used to identify which owner each appointment belongs to. The settings for a particular owner,
        ''' as well as ownership of appointment or notes, can be set by storing the key associated with the owner
        ''' that the property settings, appointments, or notes belong to.
        ''' </p>
        ''' <p class="body">
        ''' Each owner is required to have a unique key.
        ''' </p>
        ''' </remarks>
        Public Overrides Property Key() As String
            Get
                Return MyBase.Key
            End Get
            Set(ByVal value As String)
                ' String.Equals is an ordinal, case-sensitive comparison, so assigning the current
                ' key again returns without any check or side effect. For example, setting the
                ' unassigned owner's key to UnassignedOwnerKey passes silently.
                If Not String.Equals(MyBase.Key, value) Then

                    ' For the unassigned owner, any different key is rejected before the
                    ' reserved-key test. Neither check is reached when the value is unchanged.
                    If Me.IsUnassigned Then
                        Throw New NotSupportedException("Can't change the key of the special unassigned owner.")
                    End If

                    If value = UnassignedOwnerKey Then
                        Throw New NotSupportedException("This key value is reserved for the special unassigned owner.")
                    End If

                    ' The base key is updated first and then written through to the bound row.
                    ' BoundPropertySet also clears the Key dirty flag. This setter raises no
                    ' NotifyPropChange of its own.
                    MyBase.Key = value

                    ' Bindable property related code.
                    Me.BoundPropertySet(OwnersDataBindingPropertyId.KeyMember, value, OwnerBindablePropIds.Key)
                End If
            End Set
        End Property

#End Region ' Key

#Region "Private Methods - OnSubObjectPropChanged"

        ''' <summary>
        ''' Forwards change notifications from the six appearance holders as owner notifications
        ''' with the matching property id. Each branch first checks the Has* property, so a holder
        ''' without an appearance, or never created, is skipped before its RootAppearance is read.
        ''' Only the first matching source is reported. Header changes are reported as
        ''' PropertyIds.Appearance, and a source that matches no holder is ignored.
        ''' </summary>
        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)

            If Me.HasAlternateMonthDayAppearance AndAlso propChange.Source Is Me.alternateMonthDayAppearanceHolder.RootAppearance Then
                Me.NotifyPropChange(PropertyIds.AlternateMonthDayAppearance, propChange)
            ElseIf Me.HasHeaderAppearance AndAlso propChange.Source Is Me.headerAppearanceHolder.RootAppearance Then
                Me.NotifyPropChange(PropertyIds.Appearance, propChange)
            ElseIf Me.HasDayAppearance AndAlso propChange.Source Is Me.dayAppearanceHolder.RootAppearance Then
                Me.NotifyPropChange(PropertyIds.DayAppearance, propChange)
            ElseIf Me.HasNonWorkingHourTimeSlotAppearance AndAlso propChange.Source Is Me.nonWorkingHourTimeSlotAppearanceHolder.RootAppearance Then
                Me.NotifyPropChange(PropertyIds.NonWorkingHourTimeSlotAppearance, propChange)
            ElseIf Me.HasSelectedTimeSlotAppearance AndAlso propChange.Source Is Me.selectedTimeSlotAppearanceHolder.RootAppearance Then
                Me.NotifyPropChange(PropertyIds.SelectedTimeSlotAppearance, propChange)
            ElseIf Me.HasWorkingHourTimeSlotAppearance AndAlso propChange.Source Is Me.workingHourTimeSlotAppearanceHolder.RootAppearance Then
                Me.NotifyPropChange(PropertyIds.WorkingHourTimeSlotAppearance, propChange)
            End If
        End Sub

#End Region ' OnSubObjectPropChanged

#Region "HeaderAppearance"

        ''' <summary>
        ''' Provides access to the appearance used to render the header text.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' The header is the area which appears at the left of each row and contains owner specific information.
        ''' </p>
        ''' </remarks>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property HeaderAppearance() As AppearanceBase
            Get
                ' The getter creates the holder on first use and hooks its SubObjectPropChanged
                ' event to the base class handler. Because HasHeaderAppearance also checks
                ' HasAppearance, creating the holder here does not by itself make it count as set.
                If Me.headerAppearanceHolder Is Nothing Then
                    Me.headerAppearanceHolder = New AppearanceHolder
                    AddHandler Me.headerAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                ' The holder's Collection is reassigned on every access, so it follows the
                ' calendar info's appearances collection even if the holder was created while the
                ' owner was detached.
                If Not Me._calendarInfo Is Nothing Then
                    Me.headerAppearanceHolder.Collection = Me._calendarInfo.Appearances
                End If

                Return Me.headerAppearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                ' The setter returns without notifying only when a holder already holds an
                ' appearance and value is that same instance. Every other case, including a first
                ' assignment, stores the value and notifies.
                If Me.headerAppearanceHolder Is Nothing OrElse Not Me.headerAppearanceHolder.HasAppearance OrElse Not value Is Me.headerAppearanceHolder.Appearance Then

                    If Me.headerAppearanceHolder Is Nothing Then
                        Me.headerAppearanceHolder = New AppearanceHolder
                        AddHandler Me.headerAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    If Not Me._calendarInfo Is Nothing Then
                        Me.headerAppearanceHolder.Collection = Me._calendarInfo.Appearances
                    End If

                    ' The value is stored in the holder before PropertyIds.Appearance is raised,
                    ' so listeners that read HeaderAppearance see the new value.
                    Me.headerAppearanceHolder.Appearance = value
                    Me.NotifyPropChange(PropertyIds.Appearance)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the HeaderAppearance property is not null.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasHeaderAppearance() As Boolean
            Get
                Return Not Me.headerAppearanceHolder Is Nothing AndAlso Me.headerAppearanceHolder.HasAppearance
            End Get
        End Property

        Private Function ShouldSerializeHeaderAppearance() As Boolean
            ' Serialized only when an appearance is present and the holder itself reports that it
            ' has something worth writing.
            Return Me.HasHeaderAppearance AndAlso Me.headerAppearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Resets the HeaderAppearance property.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetHeaderAppearance()
            ' Reset and its notification happen only when an appearance is set. Calling it on an
            ' untouched owner raises nothing.
            If Me.HasHeaderAppearance Then
                Me.headerAppearanceHolder.Reset()
                Me.NotifyPropChange(PropertyIds.Appearance)
            End If
        End Sub

#End Region 'HeaderAppearance

#Region "AppointmentActionsEnabled"

        ''' <summary>
        ''' Indicates if the user can perform any action at all on the appointments for this owner. Default value is <b>Default</b>.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' Actions include activating, selecting, moving, resizing and deleting appointments.
        ''' </p>
        ''' </remarks>
        <DefaultValue(DefaultableBoolean.Default), LocalizedDescription("LD_Owner_P_AppointmentActionsEnabled"), LocalizedCategory("LC_Behavior")> _
        Public Property AppointmentActionsEnabled() As DefaultableBoolean
            Get
                Return Me._appointmentActionsEnabled
            End Get
            Set(ByVal value As DefaultableBoolean)
                ' The value is validated only when it differs from the stored one. Enum.IsDefined
                ' rejects any number that is not a declared member, such as 99 cast to
                ' DefaultableBoolean, with an ArgumentException before the field changes.
                If value <> Me._appointmentActionsEnabled Then
                    If Not [Enum].IsDefined(GetType(Infragistics.Win.DefaultableBoolean), value) Then
                        Throw New ArgumentException
                    End If

                    Me._appointmentActionsEnabled = value
                    Me.NotifyPropChange(PropertyIds.AppointmentActionsEnabled)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns the <see cref="AppointmentActionsEnabled"/> property but resolves
        ''' any Default setting to the value of the <b>AppointmentActionsEnabled</b> property 
        ''' of the <see cref="UltraCalendarInfo"/> object.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property AppointmentActionsEnabledResolved() As Boolean
            Get
                ' Explicit True or False wins. Default defers to the calendar info's
                ' AppointmentActionsEnabled, and a detached owner with Default resolves to True.
                Select Case Me.AppointmentActionsEnabled
                    Case DefaultableBoolean.True
                        Return True

                    Case DefaultableBoolean.False
                        Return False

                    Case Else ' DefaultableBoolean.Default
                        Return Me._calendarInfo Is Nothing OrElse Me._calendarInfo.AppointmentActionsEnabled
                End Select
            End Get
        End Property

#End Region ' AppointmentActionsEnabled

#Region "BindingListIndex - DataBinding"

        ''' <summary>
        ''' Read-only view of the list index given to the binding constructor or set through
        ''' IDataBoundItem.ListIndex. It is -1 for an unbound owner.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property BindingListIndex() As Integer
            Get
                Return Me._bindingListIndex
            End Get
        End Property

#End Region ' BindingListIndex - DataBinding

#Region "BindingListObject - DataBinding"

        ''' <summary>
        ''' Read-only view of the bound row object. It is the same field that BoundPropertyGet and
        ''' BoundPropertySet read and write through.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property BindingListObject() As Object
            Get
                Return Me._bindingListObject
            End Get
        End Property

#End Region ' BindingListObject - DataBinding

#Region "CalendarInfo"

        ''' <summary>
        ''' Gets a reference to the associated <see cref="UltraCalendarInfo"/> instance.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property CalendarInfo() As UltraCalendarInfo
            Get
                Return Me._calendarInfo
            End Get
        End Property

#End Region 'CalendarInfo

#Region "EmailAddress"

        ''' <summary>
        ''' Specifies the e-mail address for this Owner.
        ''' </summary>
        <LocalizedDescription("LD_Owner_P_EmailAddress"), LocalizedCategory("LC_Appearance"), DefaultValue("")> _
        Public Property EmailAddress() As String
            Get
                ' Bindable property related code.
                Dim boundValue As Object
                ' The value is pulled from the row only while the EmailAddress dirty flag is set
                ' and BoundPropertyGet succeeds. On success the flag is cleared, so later reads
                ' use the cached field until DirtyItem marks everything dirty again. With
                ' ignoreDBNull True, a DBNull cell makes BoundPropertyGet return False, so the
                ' cached field stays and the next read retries.
                If Me.IsBoundPropertyValueDirty(OwnerBindablePropIds.EmailAddress) AndAlso Me.BoundPropertyGet(OwnersDataBindingPropertyId.EmailAddressMember, GetType(System.String), boundValue, True) Then
                    Me.UndirtyBoundPropertyValue(OwnerBindablePropIds.EmailAddress)
                    Me._emailAddress = DirectCast(boundValue, String)
                End If

                ' A Nothing field is reported as the empty string, so callers such as
                ' InitializeFrom and ShouldSerialize never get Nothing from this property.
                If Me._emailAddress Is Nothing Then
                    Return String.Empty
                Else
                    Return Me._emailAddress
                End If
            End Get
            Set(ByVal value As String)
                ' Nothing and the empty string count as different here, so switching between them
                ' writes through. BoundPropertySet stores Nothing as DBNull. The field is updated
                ' before the write-through and the notification, and the write-through clears the
                ' dirty flag so the getter does not immediately read the value back.
                If Not String.Equals(value, Me._emailAddress) Then
                    Me._emailAddress = value

                    ' Bindable property related code.
                    Me.BoundPropertySet(OwnersDataBindingPropertyId.EmailAddressMember, value, OwnerBindablePropIds.EmailAddress)

                    Me.NotifyPropChange(PropertyIds.EmailAddress)
                End If
            End Set
        End Property

#End Region ' EmailAddress

#Region "Index"

        ''' <summary>
        ''' Returns of sets the index for the owner.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' Owners can be reordered by changing the index. The owners are displayed by starting at the first row 
        ''' and moving down to the last row.
        ''' </p>
        ''' </remarks>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property Index() As Integer
            Get
                ' A non-negative cached index is trusted when the owner is detached, or when the
                ' collection holds this owner at that position. An out-of-range index throws
                ' inside Owners(...), which the empty Catch swallows before falling through to a
                ' search. For example, with a cached 3 after the owner moved to 1, Owners(3) is
                ' another owner, so IndexOf returns 1, which is cached and returned.
                If Me._index >= 0 Then
                    Try
                        If Me._calendarInfo Is Nothing OrElse Me Is Me._calendarInfo.Owners(Me._index) Then
                            Return Me._index
                        End If
                    Catch
                        ' ignore exceptions thrown due to an invalid index.
                    End Try
                End If

                ' A detached owner with a negative cached index reports -1. With a non-negative
                ' cache it returned that value above.
                If Me._calendarInfo Is Nothing Then
                    Return -1
                End If

                ' The search result replaces the cache, so the next call can usually return
                ' without searching.
                Me._index = Me._calendarInfo.Owners.IndexOf(Me)
                Return Me._index
            End Get
            Set(ByVal value As Integer)
                ' The comparison uses the resolved Index, so a stale cache is refreshed before
                ' deciding whether anything changes. The collection performs the actual move
                ' through SetOwnerIndex, and the requested value is then cached even for a
                ' detached owner.
                If value <> Me.Index Then
                    If Not Me._calendarInfo Is Nothing Then
                        Me._calendarInfo.Owners.SetOwnerIndex(Me, value)
                    End If

                    Me._index = value
                    Me.NotifyPropChange(PropertyIds.Index)
                End If
            End Set
        End Property

#End Region ' Index

#Region "IsUnassigned"

        ''' <summary>
        ''' Specifies whether or not this is the special unassigned owner.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsUnassigned() As Boolean
            Get
                Return Me._isUnassigned
            End Get
        End Property

#End Region ' IsUnassigned

#Region "Locked"

        ''' <summary>
        ''' Returns or sets a value indicating whether an Owner can't be dragged or resized.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' By default, the <see cref="Locked"/> property has a value of False.
        ''' </p>
        ''' </remarks>
        <DefaultValue(False), LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_Owner_P_Locked")> _
        Public Property Locked() As Boolean
            Get
                Return Me._locked
            End Get
            Set(ByVal Value As Boolean)
                ' Locked is not a bound property, so a change only updates the field and notifies.
                ' Nothing is written to the data source.
                If Value <> Me._locked Then
                    Me._locked = Value
                    Me.NotifyPropChange(PropertyIds.Locked)
                End If
            End Set
        End Property

#End Region ' Locked

#Region "Name"


        ''' <summary>
        ''' Returns or sets the name for the owner which is displayed in the header. By default, an Owner's name 
        ''' is the empty string.
        ''' </summary>
        <LocalizedDescription("LD_Owner_P_Name"), LocalizedCategory("LC_Appearance")> _
        Public Property Name() As String
            Get
                ' Bindable property related code.
                Dim boundValue As Object
                ' Same pull-on-dirty pattern as EmailAddress. Name is read from the row only while
                ' its dirty flag is set, and a DBNull cell leaves the cached field in place.
                If Me.IsBoundPropertyValueDirty(OwnerBindablePropIds.Name) AndAlso Me.BoundPropertyGet(OwnersDataBindingPropertyId.NameMember, GetType(System.String), boundValue, True) Then
                    Me.UndirtyBoundPropertyValue(OwnerBindablePropIds.Name)
                    Me._name = DirectCast(boundValue, String)
                End If

                If Me._name Is Nothing Then
                    Return String.Empty
                Else
                    Return Me._name
                End If
            End Get
            Set(ByVal Value As String)
                ' As with EmailAddress, Nothing and the empty string count as different values.
                ' The field is updated first, then written through, which clears the dirty flag,
                ' and PropertyIds.Name is raised last.
                If Not String.Equals(Value, Me._name) Then
                    Me._name = Value

                    ' Bindable property related code.
                    Me.BoundPropertySet(OwnersDataBindingPropertyId.NameMember, Value, OwnerBindablePropIds.Name)

                    Me.NotifyPropChange(PropertyIds.Name)

                End If
            End Set
        End Property

        ''' <summary>
        ''' Display name that falls back to the key. For example, Name "" with Key "R1" yields "R1",
        ''' while Name "Room 1" yields "Room 1". Because the Name getter maps Nothing to the empty
        ''' string, the length test is what decides.
        ''' </summary>
        Friend ReadOnly Property NameResolved() As String
            Get
                Dim ret As String = Me.Name


                If Not ret Is Nothing AndAlso ret.Length > 0 Then
                    Return ret
                Else
                    Return Me.Key
                End If
            End Get

        End Property

        ''' <summary>
        ''' For the unassigned owner, the default is the localized UnassignedOwner_DefaultName
        ''' resource, so the name is serialized only when it differs from that text. For any other
        ''' owner, any non-empty name is serialized. Reading Name here can pull a pending bound
        ''' value first.
        ''' </summary>
        Private Function ShouldSerializeName() As Boolean
            If Me.IsUnassigned Then
                Return Me.Name <> SR.GetString("UnassignedOwner_DefaultName")
            Else
                Return Me.Name.Length > 0
            End If
        End Function

        ''' <summary>
        ''' Resets the Name property.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetName()
            ' Goes through the Name setter, so a reset also writes through to the bound row and
            ' raises PropertyIds.Name when the value actually changes.
            If Me.IsUnassigned Then
                Me.Name = SR.GetString("UnassignedOwner_DefaultName")
            Else
                Me.Name = String.Empty
            End If
        End Sub

#End Region ' Name

#Region "NonWorkingHourTimeSlotAppearance"

        ''' <summary>
        ''' Provides access to the appearance used to render a non-working hour time slot.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property NonWorkingHourTimeSlotAppearance() As AppearanceBase
            Get
                ' Same lazy-create-and-hook pattern as HeaderAppearance. Reading the property
                ' creates the holder, but HasNonWorkingHourTimeSlotAppearance stays False until
                ' the holder reports an appearance.
                If Me.nonWorkingHourTimeSlotAppearanceHolder Is Nothing Then
                    Me.nonWorkingHourTimeSlotAppearanceHolder = New AppearanceHolder
                    AddHandler Me.nonWorkingHourTimeSlotAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If Not Me._calendarInfo Is Nothing Then
                    Me.nonWorkingHourTimeSlotAppearanceHolder.Collection = Me._calendarInfo.Appearances
                End If

                Return Me.nonWorkingHourTimeSlotAppearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                ' No-op only when the same appearance instance is already held. Otherwise the
                ' holder is created if needed, attached to the calendar's appearances, given the
                ' value, and PropertyIds.NonWorkingHourTimeSlotAppearance is raised.
                If Me.nonWorkingHourTimeSlotAppearanceHolder Is Nothing OrElse Not Me.nonWorkingHourTimeSlotAppearanceHolder.HasAppearance OrElse Not value Is Me.nonWorkingHourTimeSlotAppearanceHolder.Appearance Then

                    If Me.nonWorkingHourTimeSlotAppearanceHolder Is Nothing Then
                        Me.nonWorkingHourTimeSlotAppearanceHolder = New AppearanceHolder
                        AddHandler Me.nonWorkingHourTimeSlotAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    If Not Me._calendarInfo Is Nothing Then
                        Me.nonWorkingHourTimeSlotAppearanceHolder.Collection = Me._calendarInfo.Appearances
                    End If

                    Me.nonWorkingHourTimeSlotAppearanceHolder.Appearance = value
                    Me.NotifyPropChange(PropertyIds.NonWorkingHourTimeSlotAppearance)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the NonWorkingHourTimeSlotAppearance property is not null.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property HasNonWorkingHourTimeSlotAppearance() As Boolean
            Get
                Return Not Me.nonWorkingHourTimeSlotAppearanceHolder Is Nothing AndAlso Me.nonWorkingHourTimeSlotAppearanceHolder.HasAppearance
            End Get
        End Property

        Private Function ShouldSerializeNonWorkingHourTimeSlotAppearance() As Boolean
            ' Serialized only when an appearance exists and the holder's ShouldSerialize agrees.
            Return Me.HasNonWorkingHourTimeSlotAppearance AndAlso Me.nonWorkingHourTimeSlotAppearanceHolder.ShouldSerialize
        End Function

        ''' <summary>
        ''' Resets the NonWorkingHourTimeSlotAppearance property.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetNonWorkingHourTimeSlotAppearance()
            ' Reset and its notification happen only when an appearance is present.
            If Me.HasNonWorkingHourTimeSlotAppearance Then
                Me.nonWorkingHourTimeSlotAppearanceHolder.Reset()
                Me.NotifyPropChange(PropertyIds.NonWorkingHourTimeSlotAppearance)
            End If
        End Sub

#End Region 'NonWorkingHourTimeSlotAppearance

#Region "SelectedTimeSlotAppearance"

        ''' <summary>
        ''' Provides access to the appearance used to render a selected time slot.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property SelectedTimeSlotAppearance() As AppearanceBase
            Get
                ' Same lazy pattern as HeaderAppearance. The holder's Collection is refreshed from
                ' the calendar info on every read, so it follows a later attachment.
                If Me.selectedTimeSlotAppearanceHolder Is Nothing Then
                    Me.selectedTimeSlotAppearanceHolder = New AppearanceHolder
                    AddHandler Me.selectedTimeSlotAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If Not Me._calendarInfo Is Nothing Then
                    Me.selectedTimeSlotAppearanceHolder.Collection = Me._calendarInfo.Appearances
                End If

                Return Me.selectedTimeSlotAppearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                ' Returns early only when the identical appearance instance is already stored. Any
                ' other value, including the first assignment, is stored and raises
                ' PropertyIds.SelectedTimeSlotAppearance.
                If Me.selectedTimeSlotAppearanceHolder Is Nothing OrElse Not Me.selectedTimeSlotAppearanceHolder.HasAppearance OrElse Not value Is Me.selectedTimeSlotAppearanceHolder.Appearance Then

                    If Me.selectedTimeSlotAppearanceHolder Is Nothing Then
                        Me.selectedTimeSlotAppearanceHolder = New AppearanceHolder
                        AddHandler Me.selectedTimeSlotAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    If Not Me._calendarInfo Is Nothing Then
                        Me.selectedTimeSlotAppearanceHolder.Collection = Me._calendarInfo.Appearances
                    End If

                    Me.selectedTimeSlotAppearanceHolder.Appearance = value
                    Me.NotifyPropChange(PropertyIds.SelectedTimeSlotAppearance)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the SelectedTimeSlotAppearance property is not null.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property HasSelectedTimeSlotAppearance() As Boolean
            Get
                Return Not Me.selectedTimeSlotAppearanceHolder Is Nothing AndAlso Me.selectedTimeSlotAppearanceHolder.HasAppearance
            End Get
        End Property

        Private Function ShouldSerializeSelectedTimeSlotAppearance() As Boolean
            ' Serialized only when an appearance exists and the holder's ShouldSerialize agrees.
            Return Me.HasSelectedTimeSlotAppearance AndAlso Me.selectedTimeSlotAppearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Resets the SelectedTimeSlotAppearance property.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetSelectedTimeSlotAppearance()
            ' Reset and its notification happen only when an appearance is present.
            If Me.HasSelectedTimeSlotAppearance Then
                Me.selectedTimeSlotAppearanceHolder.Reset()
                Me.NotifyPropChange(PropertyIds.SelectedTimeSlotAppearance)
            End If
        End Sub

#End Region 'SelectedTimeSlotAppearance

#Region "DayAppearance"

        ''' <summary>
        ''' Provides access to the appearance used to render a day.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property DayAppearance() As AppearanceBase
            Get
                ' Same lazy-create-and-hook pattern as HeaderAppearance, applied to the day
                ' appearance holder.
                If Me.dayAppearanceHolder Is Nothing Then
                    Me.dayAppearanceHolder = New AppearanceHolder
                    AddHandler Me.dayAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If Not Me._calendarInfo Is Nothing Then
                    Me.dayAppearanceHolder.Collection = Me._calendarInfo.Appearances
                End If

                Return Me.dayAppearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                ' Returns early only when the identical appearance instance is already stored.
                ' Otherwise the value is stored and PropertyIds.DayAppearance is raised.
                If Me.dayAppearanceHolder Is Nothing OrElse Not Me.dayAppearanceHolder.HasAppearance OrElse Not value Is Me.dayAppearanceHolder.Appearance Then

                    If Me.dayAppearanceHolder Is Nothing Then
                        Me.dayAppearanceHolder = New AppearanceHolder
                        AddHandler Me.dayAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    If Not Me._calendarInfo Is Nothing Then
                        Me.dayAppearanceHolder.Collection = Me._calendarInfo.Appearances
                    End If

                    Me.dayAppearanceHolder.Appearance = value
                    Me.NotifyPropChange(PropertyIds.DayAppearance)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the DayAppearance property is not null.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property HasDayAppearance() As Boolean
            Get
                Return Not Me.dayAppearanceHolder Is Nothing AndAlso Me.dayAppearanceHolder.HasAppearance
            End Get
        End Property

        Private Function ShouldSerializeDayAppearance() As Boolean
            ' Serialized only when an appearance exists and the holder's ShouldSerialize agrees.
            Return Me.HasDayAppearance AndAlso Me.dayAppearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Resets the DayAppearance property.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetDayAppearance()
            ' Reset and its notification happen only when an appearance is present.
            If Me.HasDayAppearance Then
                Me.dayAppearanceHolder.Reset()
                Me.NotifyPropChange(PropertyIds.DayAppearance)
            End If
        End Sub

#End Region 'DayAppearance

#Region "AlternateMonthDayAppearance"

        ''' <summary>
        ''' Provides access to the appearance used to render a day in MonthView not shown in the month of the ActiveDay.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property AlternateMonthDayAppearance() As AppearanceBase
            Get
                ' Same lazy-create-and-hook pattern as HeaderAppearance, applied to the
                ' alternate-month day holder.
                If Me.alternateMonthDayAppearanceHolder Is Nothing Then
                    Me.alternateMonthDayAppearanceHolder = New AppearanceHolder
                    AddHandler Me.alternateMonthDayAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If Not Me._calendarInfo Is Nothing Then
                    Me.alternateMonthDayAppearanceHolder.Collection = Me._calendarInfo.Appearances
                End If

                Return Me.alternateMonthDayAppearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                ' Returns early only when the identical appearance instance is already stored.
                ' Otherwise the value is stored and PropertyIds.AlternateMonthDayAppearance is
                ' raised.
                If Me.alternateMonthDayAppearanceHolder Is Nothing OrElse Not Me.alternateMonthDayAppearanceHolder.HasAppearance OrElse Not value Is Me.alternateMonthDayAppearanceHolder.Appearance Then

                    If Me.alternateMonthDayAppearanceHolder Is Nothing Then
                        Me.alternateMonthDayAppearanceHolder = New AppearanceHolder
                        AddHandler Me.alternateMonthDayAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    If Not Me._calendarInfo Is Nothing Then
                        Me.alternateMonthDayAppearanceHolder.Collection = Me._calendarInfo.Appearances
                    End If

                    Me.alternateMonthDayAppearanceHolder.Appearance = value
                    Me.NotifyPropChange(PropertyIds.AlternateMonthDayAppearance)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the AlternateMonthDayAppearance property is not null.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property HasAlternateMonthDayAppearance() As Boolean
            Get
                Return Not Me.alternateMonthDayAppearanceHolder Is Nothing AndAlso Me.alternateMonthDayAppearanceHolder.HasAppearance
            End Get
        End Property

        Private Function ShouldSerializeAlternateMonthDayAppearance() As Boolean
            ' Serialized only when an appearance exists and the holder's ShouldSerialize agrees.
            Return Me.HasAlternateMonthDayAppearance AndAlso Me.alternateMonthDayAppearanceHolder.ShouldSerialize
        End Function

        ''' <summary>
        ''' Resets the AlternateMonthDayAppearance property.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAlternateMonthDayAppearance()
            ' Reset and its notification happen only when an appearance is present.
            If Me.HasAlternateMonthDayAppearance Then
                Me.alternateMonthDayAppearanceHolder.Reset()
                Me.NotifyPropChange(PropertyIds.AlternateMonthDayAppearance)
            End If
        End Sub

#End Region 'AlternateMonthDayAppearance

#Region "Visible"

        ''' <summary>
        ''' Returns or sets a value that determines whether an owner's row 
        ''' is displayed in the user interface.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' By default, the <see cref="Visible"/> property has a value 
        ''' of True to show the owner's row.
        ''' </p>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance"), DefaultValue(True), LocalizedDescription("LD_Owner_P_Visible")> _
        Public Property Visible() As Boolean
            Get
                ' Bindable property related code.
                Dim boundValue As Object
                ' Same pull-on-dirty pattern as Name. The row value is converted to Boolean by
                ' BoundPropertyGet before the DirectCast, and a DBNull cell leaves the cached flag
                ' unchanged.
                If Me.IsBoundPropertyValueDirty(OwnerBindablePropIds.Visible) AndAlso Me.BoundPropertyGet(OwnersDataBindingPropertyId.VisibleMember, GetType(System.Boolean), boundValue, True) Then
                    Me.UndirtyBoundPropertyValue(OwnerBindablePropIds.Visible)
                    Me._visible = DirectCast(boundValue, Boolean)
                End If

                Return Me._visible
            End Get
            Set(ByVal Value As Boolean)
                ' The field is updated first, then written through to the row, which clears the
                ' Visible dirty flag, and PropertyIds.Visible is raised last.
                If Value <> Me._visible Then
                    Me._visible = Value

                    ' Bindable property related code.
                    Me.BoundPropertySet(OwnersDataBindingPropertyId.VisibleMember, Value, OwnerBindablePropIds.Visible)

                    Me.NotifyPropChange(PropertyIds.Visible)

                End If
            End Set
        End Property

#End Region ' Visible

#Region "WorkingHourTimeSlotAppearance"

        ''' <summary>
        ''' Provides access to the appearance used to render a working hour time slot.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property WorkingHourTimeSlotAppearance() As AppearanceBase
            Get
                ' Same lazy-create-and-hook pattern as HeaderAppearance, applied to the
                ' working-hour holder.
                If Me.workingHourTimeSlotAppearanceHolder Is Nothing Then
                    Me.workingHourTimeSlotAppearanceHolder = New AppearanceHolder
                    AddHandler Me.workingHourTimeSlotAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If Not Me._calendarInfo Is Nothing Then
                    Me.workingHourTimeSlotAppearanceHolder.Collection = Me._calendarInfo.Appearances
                End If

                Return Me.workingHourTimeSlotAppearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                ' Returns early only when the identical appearance instance is already stored.
                ' Otherwise the value is stored and PropertyIds.WorkingHourTimeSlotAppearance is
                ' raised.
                If Me.workingHourTimeSlotAppearanceHolder Is Nothing OrElse Not Me.workingHourTimeSlotAppearanceHolder.HasAppearance OrElse Not value Is Me.workingHourTimeSlotAppearanceHolder.Appearance Then

                    If Me.workingHourTimeSlotAppearanceHolder Is Nothing Then
                        Me.workingHourTimeSlotAppearanceHolder = New AppearanceHolder
                        AddHandler Me.workingHourTimeSlotAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    If Not Me._calendarInfo Is Nothing Then
                        Me.workingHourTimeSlotAppearanceHolder.Collection = Me._calendarInfo.Appearances
                    End If

                    Me.workingHourTimeSlotAppearanceHolder.Appearance = value
                    Me.NotifyPropChange(PropertyIds.WorkingHourTimeSlotAppearance)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the WorkingHourTimeSlotAppearance property is not null.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property HasWorkingHourTimeSlotAppearance() As Boolean
            Get
                Return Not Me.workingHourTimeSlotAppearanceHolder Is Nothing AndAlso Me.workingHourTimeSlotAppearanceHolder.HasAppearance
            End Get
        End Property

        Private Function ShouldSerializeWorkingHourTimeSlotAppearance() As Boolean
            ' Serialized only when an appearance exists and the holder's ShouldSerialize agrees.
            Return Me.HasWorkingHourTimeSlotAppearance AndAlso Me.workingHourTimeSlotAppearanceHolder.ShouldSerialize
        End Function

        ''' <summary>
        ''' Resets the WorkingHourTimeSlotAppearance property.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetWorkingHourTimeSlotAppearance()
            ' Reset and its notification happen only when an appearance is present.
            If Me.HasWorkingHourTimeSlotAppearance Then
                Me.workingHourTimeSlotAppearanceHolder.Reset()
                Me.NotifyPropChange(PropertyIds.WorkingHourTimeSlotAppearance)
            End If
        End Sub

#End Region 'WorkingHourTimeSlotAppearance

#Region "Methods"

#Region "DeleteAllActivity"

        ''' <summary>
        ''' Deletes all activity for this owner.
        ''' </summary>
        Public Sub DeleteAllActivity()
            ' A detached owner returns quietly here, unlike the query methods, which throw.
            ' Appointments are removed before notes.
            If Not Me.CalendarInfo Is Nothing Then
                Me.CalendarInfo.Appointments.RemoveAllAppointmentsForOwnerInternal(Me)
                Me.CalendarInfo.Notes.RemoveAllNotesForOwnerInternal(Me)
            End If
        End Sub

#End Region ' DeleteAllActivity

#Region "GetAppointmentsInRange"

        ''' <summary>
        ''' Gets the <see cref="AppointmentsSubsetCollection"/> of appointments for this row within the specified date range.
        ''' </summary>
        ''' <param name="startDateTime">The start of the range.</param>
        ''' <param name="endDateTime">The end of the range.</param>
        ''' <remarks>
        ''' <para class="body">Includes all recurring appointments with instances that fall wholely or partially in specified date range.</para>
        ''' </remarks>
        Public Function GetAppointmentsInRange(ByVal startDateTime As DateTime, ByVal endDateTime As DateTime) As AppointmentsSubsetCollection

            ' A detached owner cannot be queried. Otherwise the range query is delegated to the
            ' calendar info with this owner as the filter.
            If Me._calendarInfo Is Nothing Then
                Throw New System.InvalidOperationException("Owner not initialized")
            End If

            Return Me._calendarInfo.GetAppointmentsInRange(startDateTime, endDateTime, Me)
        End Function


#End Region ' GetAppointmentsInRange

#Region "GetNotesInRange"

        ''' <summary>
        ''' Get notes for this owner within the specified range.
        ''' </summary>
        ''' <remarks>
        ''' Includes all notes with instances that fall wholely or partially in specified date range.
        ''' </remarks>
        Public Function GetNotesInRange(ByVal startDateTime As DateTime, ByVal endDateTime As DateTime) As NotesSubsetCollection

            ' Same rule as GetAppointmentsInRange. Detached owners throw, and the calendar info
            ' filters notes by this owner.
            If Me._calendarInfo Is Nothing Then
                Throw New System.InvalidOperationException("Owner not initialized")
            End If

            Return Me._calendarInfo.GetNotesInRange(startDateTime, endDateTime, Me)
        End Function


#End Region ' GetNotesInRange

#Region "GetOwnedNonRecurringAppointments"

        ''' <summary>
        ''' Gets all of the non-recurring <see cref="Appointment"/>s owned by the owner.
        ''' </summary>
        ''' <returns>A array of <see cref="Appointment"/>s.</returns>
        ''' <remarks>
        ''' <para class="body">The returned <see cref="Appointment"/> may or may not intersect the visible portion of the calendar.</para>
        ''' </remarks>
        Public Function GetOwnedNonRecurringAppointments() As Appointment()
            Dim calInfo As UltraCalendarInfo = Me._calendarInfo

            If calInfo Is Nothing Then
                Throw New System.InvalidOperationException("Owner not initialized")
            End If

            Dim coll As AppointmentsCollection = calInfo.Appointments

            ' With no appointments at all, an empty array is returned without touching the owners
            ' count. In VB, an upper bound of -1 gives a zero-length array.
            If coll.Count = 0 Then
                Return New Appointment(-1) {}
            End If

            ' The initial capacity is the average number of appointments per owner, but at least
            ' 20. For example, 500 appointments over 10 owners gives 50, and 30 appointments over
            ' 10 owners gives 20.
            Dim list As New ArrayList(Math.Max(20, coll.Count \ calInfo.Owners.Count))
            For i As Integer = 0 To coll.Count - 1
                Dim appt As Appointment = coll.Item(i)

                ' An appointment counts as non-recurring only if it is neither a recurrence root
                ' nor an occurrence that points to a root.
                If appt.IsRecurringAppointmentRoot = False AndAlso appt.RecurringAppointmentRoot Is Nothing Then
                    ' The unassigned owner collects the appointments whose Owner is Nothing. Every
                    ' other owner collects only those whose Owner is this exact instance.
                    If Me._isUnassigned Then
                        If appt.Owner Is Nothing Then
                            list.Add(appt)
                        End If
                    Else
                        If appt.Owner Is Me Then
                            list.Add(appt)
                        End If
                    End If
                End If
            Next

            ' The result array has exactly list.Count elements. When nothing matched, the bound is
            ' -1, which gives an empty array, and CopyTo is skipped.
            Dim ret(list.Count - 1) As Appointment

            If list.Count > 0 Then
                list.CopyTo(ret, 0)
            End If

            Return ret
        End Function

#End Region ' GetOwnedNonRecurringAppointments

#Region "GetOwnedNotes"

        ''' <summary>
        ''' Gets all of the <see cref="Note"/>s owned by the owner.
        ''' </summary>
        ''' <returns>A array of <see cref="Note"/>s.</returns>
        ''' <remarks>
        ''' <para class="body">The returned <see cref="Note"/> may or may not intersect the visible portion of the calendar.</para>
        ''' </remarks>
        Public Function GetOwnedNotes() As Note()
            Dim calInfo As UltraCalendarInfo = Me._calendarInfo

            If calInfo Is Nothing Then
                Throw New System.InvalidOperationException("Owner not initialized")
            End If

            Dim coll As NotesCollection = calInfo.Notes

            If coll.Count = 0 Then
                Return New Note(-1) {}
            End If

            ' Same capacity estimate as for appointments. Every note is considered, with no
            ' recurrence filtering.
            Dim list As New ArrayList(Math.Max(20, coll.Count \ calInfo.Owners.Count))
            For i As Integer = 0 To coll.Count - 1
                Dim noteItem As Note = coll.Item(i)
                ' Same ownership test as for appointments: Owner Is Nothing for the unassigned
                ' owner, and reference equality for all others.
                If Me._isUnassigned Then
                    If noteItem.Owner Is Nothing Then
                        list.Add(noteItem)
                    End If
                Else
                    If noteItem.Owner Is Me Then
                        list.Add(noteItem)
                    End If
                End If
            Next

            ' The result is sized to the matches. A count of zero gives an empty array, and the
            ' copy is skipped.
            Dim ret(list.Count - 1) As Note

            If list.Count > 0 Then
                list.CopyTo(ret, 0)
            End If

            Return ret
        End Function

#End Region ' GetOwnedNotes

#Region "GetOwnedRecurringAppointments"

        ''' <summary>
        ''' Gets all of the recurring <see cref="Appointment"/>s owned by the owner.
        ''' </summary>
        ''' <returns>A array of <see cref="Appointment"/>s.</returns>
        ''' <remarks>
        ''' <para class="body">The returned <see cref="Appointment"/> may or may not intersect the visible portion of the calendar.</para>
        ''' </remarks>
        Public Function GetOwnedRecurringAppointments() As Appointment()
            Dim calInfo As UltraCalendarInfo = Me._calendarInfo

            If calInfo Is Nothing Then
                Throw New System.InvalidOperationException("Owner not initialized")
            End If

            Dim coll As AppointmentsCollection = calInfo.Appointments

            If coll.Count = 0 Then
                Return New Appointment(-1) {}
            End If

            ' Recurrence roots are usually few, so a fixed starting capacity of 20 is used instead
            ' of the per-owner estimate.
            Dim list As New ArrayList(20)
            For i As Integer = 0 To coll.Count - 1
                Dim appt As Appointment = coll.Item(i)

                ' Only recurrence roots are returned. Their individual occurrences are excluded.
                If appt.IsRecurringAppointmentRoot Then
                    If Me._isUnassigned Then
                        If appt.Owner Is Nothing Then
                            list.Add(appt)
                        End If
                    Else
                        If appt.Owner Is Me Then
                            list.Add(appt)
                        End If
                    End If
                End If
            Next

            ' The result is sized to the matches. A count of zero gives an empty array, and the
            ' copy is skipped.
            Dim ret(list.Count - 1) As Appointment

            If list.Count > 0 Then
                list.CopyTo(ret, 0)
            End If

            Return ret
        End Function

#End Region ' GetOwnedRecurringAppointments


#Region "ReassignAllActivity"

        ''' <summary>
        ''' Reassigns all activity for this owner to the specified owner.
        ''' </summary>
        ''' <param name="newOwner"></param>
        Public Sub ReassignAllActivity(ByVal newOwner As Owner)

            ' Reassigning to this same owner returns before the detached check, so even a detached
            ' owner returns quietly in that case.
            If newOwner Is Me Then
                Return
            End If

            If Me._calendarInfo Is Nothing Then
                Throw New System.InvalidOperationException("Owner not initialized")
            End If

            ' Passing Nothing is allowed and leaves the matched activity with no owner. A non-null
            ' target must belong to this same calendar info.
            If Not newOwner Is Nothing AndAlso newOwner.CalendarInfo IsNot Me._calendarInfo Then
                Throw New System.ArgumentException("The new owner must be from the same CalendarInfo")
            End If

            'First we do appointments
            Dim firstAppt As Appointment = Nothing
            Dim coll As AppointmentsCollection = Me._calendarInfo.Appointments
            ' The count is taken once before the loop. Only Owner references are changed inside
            ' the loop, and no items are added or removed.
            Dim collCount As Integer = coll.Count

            Dim i As Integer
            Dim appt As Appointment

            If collCount > 0 Then
                ' All matching appointments except the first are moved with InternalSetOwner. The
                ' first match is held back and moved through the public Owner setter after both
                ' loops. For example, with appointments A(me), B(other), C(me) and D(me), C and D
                ' move inside the loop and A moves on the line near the end. Only items whose
                ' Owner is this instance match, so an unassigned owner moves nothing here.
                For i = 0 To collCount - 1
                    appt = coll.Item(i)

                    If appt.Owner Is Me Then
                        If firstAppt Is Nothing Then
                            firstAppt = appt
                        Else
                            appt.InternalSetOwner(newOwner)
                        End If
                    End If
                Next
            End If

            Dim firstNote As Note = Nothing
            Dim notes As NotesCollection = Me._calendarInfo.Notes
            collCount = notes.Count

            If collCount > 0 Then
                ' Notes follow the same scheme. The first matching note is held back, and the rest
                ' are moved with InternalSetOwner.
                For i = 0 To collCount - 1
                    Dim noteItem As Note = notes.Item(i)

                    If noteItem.Owner Is Me Then
                        If firstNote Is Nothing Then
                            firstNote = noteItem
                        Else
                            noteItem.InternalSetOwner(newOwner)
                        End If
                    End If
                Next
            End If

            ' The held-back appointment and note are assigned through their public Owner
            ' properties last. The public setter therefore runs at most once per collection, after
            ' everything else has moved.
            If Not firstAppt Is Nothing Then
                firstAppt.Owner = newOwner
            End If

            If Not firstNote Is Nothing Then
                firstNote.Owner = newOwner
            End If
        End Sub

#End Region ' ReassignAllActivity

#Region "SwapIndex"

        ''' <summary>
        ''' Swaps the index of this owner with the index of another.
        ''' </summary>
        ''' <param name="owner">The owner to swap index with.</param>
        Public Sub SwapIndex(ByVal owner As Owner)
            ' A null partner is rejected before anything changes.
            If owner Is Nothing Then
                Throw New ArgumentNullException
            End If

            ' An attached owner swaps positions through the owners collection. A detached owner
            ' just exchanges the cached _index values. For example, 2 and 5 become 5 and 2.
            If Not Me._calendarInfo Is Nothing Then
                Me._calendarInfo.Owners.SwapOwners(Me, owner)
            Else

                Dim temp As Integer = Me._index

                Me._index = owner._index
                owner._index = temp
            End If
        End Sub

#End Region ' SwapIndex

#End Region 'Methods

#Region "Internal Methods and Properties"

#Region "InitCalendarInfo - Owner's InitCalendarInfo(...)"

        ''' <summary>
        ''' Attaches or detaches this owner. Holders that already exist, for example from
        ''' deserialization, are pointed at the calendar's appearances collection and hooked to the
        ''' change handler. Holders created later hook themselves in the property getters and
        ''' setters. Passing Nothing only clears the reference and leaves the holders as they were.
        ''' </summary>
        Friend Sub InitCalendarInfo(ByVal calendarInfo As UltraCalendarInfo)

            Me._calendarInfo = calendarInfo

            If Not Me._calendarInfo Is Nothing Then
                If Not Me.alternateMonthDayAppearanceHolder Is Nothing Then
                    Me.alternateMonthDayAppearanceHolder.Collection = Me._calendarInfo.Appearances
                    AddHandler Me.alternateMonthDayAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If Not Me.headerAppearanceHolder Is Nothing Then
                    Me.headerAppearanceHolder.Collection = Me._calendarInfo.Appearances
                    AddHandler Me.headerAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If Not Me.dayAppearanceHolder Is Nothing Then
                    Me.dayAppearanceHolder.Collection = Me._calendarInfo.Appearances
                    AddHandler Me.dayAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If Not Me.nonWorkingHourTimeSlotAppearanceHolder Is Nothing Then
                    Me.nonWorkingHourTimeSlotAppearanceHolder.Collection = Me._calendarInfo.Appearances
                    AddHandler Me.nonWorkingHourTimeSlotAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If Not Me.selectedTimeSlotAppearanceHolder Is Nothing Then
                    Me.selectedTimeSlotAppearanceHolder.Collection = Me._calendarInfo.Appearances
                    AddHandler Me.selectedTimeSlotAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If Not Me.workingHourTimeSlotAppearanceHolder Is Nothing Then
                    Me.workingHourTimeSlotAppearanceHolder.Collection = Me._calendarInfo.Appearances
                    AddHandler Me.workingHourTimeSlotAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
            End If
        End Sub

#End Region 'InitCalendarInfo - Owner's InitCalendarInfo(...)

#Region "InitializeUnassignedOwnerFrom"

        ''' <summary>
        ''' Copies user settings from another unassigned owner onto this one. The key, index and
        ''' binding state are not copied.
        ''' </summary>
        Friend Sub InitializeUnassignedOwnerFrom(ByVal source As Owner)
            Debug.Assert(Me.IsUnassigned AndAlso source.IsUnassigned)

            Me._visible = source._visible
            Me._locked = source._locked
            Me._appointmentActionsEnabled = source._appointmentActionsEnabled
            Me._emailAddress = source._emailAddress

            ' The tag object reference is shared, not duplicated.
            Me.Tag = source.Tag

            ' An empty or Nothing source name leaves this owner's own name in place.
            If Not source._name Is Nothing AndAlso source._name.Length > 0 Then
                Me._name = source._name
            End If

            ' Each appearance is copied through its public setter. The copy is therefore attached
            ' to this owner's calendar appearances and raises a property notification.
            If source.HasAlternateMonthDayAppearance Then
                Me.AlternateMonthDayAppearance = source.AlternateMonthDayAppearance
            End If

            If source.HasHeaderAppearance Then
                Me.HeaderAppearance = source.HeaderAppearance
            End If

            If source.HasDayAppearance Then
                Me.DayAppearance = source.DayAppearance
            End If

            If source.HasSelectedTimeSlotAppearance Then
                Me.SelectedTimeSlotAppearance = source.SelectedTimeSlotAppearance
            End If

            If source.HasNonWorkingHourTimeSlotAppearance Then
                Me.NonWorkingHourTimeSlotAppearance = source.NonWorkingHourTimeSlotAppearance
            End If

            If source.HasWorkingHourTimeSlotAppearance Then
                Me.WorkingHourTimeSlotAppearance = source.WorkingHourTimeSlotAppearance
            End If
        End Sub

#End Region ' InitializeUnassignedOwnerFrom

#Region "ShouldSerialize"

        ''' <summary>
        ''' A regular owner is always persisted. The unassigned owner is persisted only when at
        ''' least one setting differs from its defaults. For example, an unassigned owner whose only
        ''' change is Locked = True returns True. Reading Visible, EmailAddress and Name can pull
        ''' pending bound values first.
        ''' </summary>
        Friend Function ShouldSerialize() As Boolean
            If Me.IsUnassigned Then
                Return Not Me.Visible OrElse _
                    Me.Locked OrElse _
                    Me.AppointmentActionsEnabled <> DefaultableBoolean.Default OrElse _
                    Me.EmailAddress.Length > 0 OrElse _
                     ShouldSerializeAlternateMonthDayAppearance() OrElse _
                     ShouldSerializeHeaderAppearance() OrElse _
                     ShouldSerializeDayAppearance() OrElse _
                     ShouldSerializeNonWorkingHourTimeSlotAppearance() OrElse _
                     ShouldSerializeSelectedTimeSlotAppearance() OrElse _
                     ShouldSerializeTag() OrElse _
                     ShouldSerializeWorkingHourTimeSlotAppearance() OrElse _
                     ShouldSerializeDayAppearance() OrElse _
                     ShouldSerializeAlternateMonthDayAppearance() OrElse _
                     ShouldSerializeName()
            Else
                Return True
            End If
        End Function

#End Region ' ShouldSerialize

#End Region ' Internal Methods and Properties

#Region "IOwnerData - Data Binding"


        ' Bindable property related code.
#Region "DataBinding"

#Region "ListObject - IOwnerData interface impl."

        ''' <summary>
        ''' IDataBoundItem members are private, so only the binding infrastructure, through the
        ''' interface, can replace the row object or list index after construction.
        ''' </summary>
        Private Property ListObject() As Object Implements IDataBoundItem.ListObject
            Get
                Return Me._bindingListObject
            End Get
            Set(ByVal value As Object)
                Me._bindingListObject = value
            End Set
        End Property

#End Region ' ListObject - IOwnerData interface impl.

#Region "ListIndex - IOwnerData interface impl."

        ''' <summary>
        ''' Backs the public BindingListIndex. The interface setter is the only way to change the
        ''' index after the binding constructor.
        ''' </summary>
        Private Property ListIndex() As Integer Implements IDataBoundItem.ListIndex
            Get
                Return Me._bindingListIndex
            End Get
            Set(ByVal value As Integer)
                Me._bindingListIndex = value
            End Set
        End Property

#End Region ' ListIndex - IOwnerData interface impl.

#Region "Friend Methods"

#Region "DirtyItem - Owner's DirtyItem(...)"

        ' Return true if owner dirtied correctly with new values
        Private Function DirtyItem(ByVal checkValidity As Boolean) As Boolean Implements IDataBoundItem.DirtyItem


            ' Re-syncs this owner from its bound row. When the backing-data member is mapped and
            ' not DBNull, the stored blob is deserialized and copied in. After that, all flags are
            ' marked dirty, the key is optionally validated, and the key member is read. The
            ' owners version is then bumped, OwnerDataInitialized is raised, and PropertyIds.Owner
            ' is notified. It returns False only when validation fails.
            Me.usedAllProperties = False

            If Not Me._bindingListObject Is Nothing Then
                Dim binding As OwnersDataBinding = Me.CalendarInfo.DataBindingsForOwners
                ' The backing-data member holds the blob that OnThisObjectChanged writes with
                ' Save. When no such member is mapped, the whole-owner restore is skipped and only
                ' individual members are used.
                Dim backingDataProp As PropertyDescriptor = binding.PropertyDescriptors(OwnersDataBindingPropertyId.BackingDataMember)
                If Not backingDataProp Is Nothing Then
                    Dim backingVal As Object = backingDataProp.GetValue(Me._bindingListObject)
                    If backingVal IsNot DBNull.Value Then
                        ' The cell is cast directly to a Byte array, so a non-DBNull value of
                        ' another type makes DirectCast throw.
                        Dim newOwner As Owner = Owner.FromBytes(DirectCast(backingVal, Byte()))
                        ' Passing True keeps this owner's calendar info, binding row, list index
                        ' and dirty flags. Everything else, including the appearance holders,
                        ' _index and _isUnassigned, is taken from the deserialized copy.
                        Me.InitializeFrom(newOwner, True)
                        Me.usedAllProperties = True
                    End If
                End If
            End If

            ' Reset dirty properties flags.
            Me.bindingDirtyProps = OwnerBindablePropIds.All

            ' Check validity of all bound DataSource values.
            If checkValidity AndAlso Not Me.DirtyItemValidateHelper() Then

                ' A failed validation returns before the key, version bump and notifications. The
                ' dirty flags have already been reset to All at this point.
                Return False
            End If

            Dim keyValue As Object
            ' ignoreDBNull is False, but a DBNull key still makes BoundPropertyGet return False,
            ' and the current key is kept. A string key that passes InternalValidateKey returns
            ' True and is applied.
            If Me.BoundPropertyGet(OwnersDataBindingPropertyId.KeyMember, GetType(System.String), keyValue, False) Then
                Me.UndirtyBoundPropertyValue(OwnerBindablePropIds.Key)
                ' The base key is assigned directly, bypassing the Key override. The value is
                ' therefore not written back to the row, and the unassigned and reserved-key
                ' checks are skipped.
                MyBase.Key = DirectCast(keyValue, String)
            End If


            ' The version is bumped before the event and the notification, so handlers see the
            ' updated collection version.
            Me.CalendarInfo.Owners.BumpVersion()

            Me.CalendarInfo.OnOwnerDataInitialized(New OwnerDataInitializedEventArgs(Me))
            Me.NotifyPropChange(PropertyIds.Owner)

            Return True
        End Function


        ''' <summary>
        ''' Validation fails only when there is a bound row, its key member is mapped, and the key
        ''' cell is DBNull. For example, a row whose key column is null makes DirtyItem return
        ''' False. An unbound owner, or one with no key mapping, passes.
        ''' </summary>
        Private Function DirtyItemValidateHelper() As Boolean
            If Not Me._bindingListObject Is Nothing Then
                Dim binding As OwnersDataBinding = Me.CalendarInfo.DataBindingsForOwners
                Dim keyProp As PropertyDescriptor = binding.PropertyDescriptors(OwnersDataBindingPropertyId.KeyMember)
                If Not keyProp Is Nothing Then
                    Dim keyVal As Object = keyProp.GetValue(Me._bindingListObject)
                    If keyVal Is DBNull.Value Then
                        Return False
                    End If
                End If

            End If
            Return True
        End Function

#End Region ' DirtyItem - Owner's DirtyItem(...)

#Region "CloneItem - Owner's CloneItem(...)"


        ''' <summary>
        ''' IDataBoundItem asks for a copy as Object, and this returns the typed Clone.
        ''' </summary>
        Private Function CloneItem() As Object Implements IDataBoundItem.CloneItem
            Return Me.Clone()
        End Function

        ''' <summary>
        ''' The new owner starts from the key constructor, so its unassigned flag comes from the
        ''' key. InitializeFrom with False then copies everything, including the calendar info and
        ''' binding state. The appearance holders are shared by reference rather than duplicated.
        ''' </summary>
        Friend Function Clone() As Owner
            Dim temp As New Owner(Me.Key)
            temp.InitializeFrom(Me, False)
            Return temp
        End Function

        ''' <summary>
        ''' Copies state field by field, except that Name, EmailAddress and Visible are read through
        ''' their getters. Those reads can pull pending bound values on the source first and turn a
        ''' Nothing name or address into the empty string. The key and tag are not copied. With
        ''' afterSerializationCopy True, this owner's calendar info, binding row, list index and
        ''' dirty flags are kept.
        ''' </summary>
        Friend Sub InitializeFrom(ByVal owner As Owner, ByVal afterSerializationCopy As Boolean)
            Me._appointmentActionsEnabled = owner._appointmentActionsEnabled
            If Not afterSerializationCopy Then
                Me._calendarInfo = owner._calendarInfo
            End If
            Me.alternateMonthDayAppearanceHolder = owner.alternateMonthDayAppearanceHolder
            Me.headerAppearanceHolder = owner.headerAppearanceHolder
            Me.dayAppearanceHolder = owner.dayAppearanceHolder
            Me.nonWorkingHourTimeSlotAppearanceHolder = owner.nonWorkingHourTimeSlotAppearanceHolder
            Me.selectedTimeSlotAppearanceHolder = owner.selectedTimeSlotAppearanceHolder
            Me.workingHourTimeSlotAppearanceHolder = owner.workingHourTimeSlotAppearanceHolder
            If Not afterSerializationCopy Then
                Me._bindingListIndex = owner._bindingListIndex
                Me._bindingListObject = owner._bindingListObject
            End If
            Me._name = owner.Name
            Me._emailAddress = owner.EmailAddress
            Me._visible = owner.Visible
            Me._index = owner._index
            Me._locked = owner._locked
            Me._isUnassigned = owner._isUnassigned
            If Not afterSerializationCopy Then
                Me.bindingDirtyProps = owner.bindingDirtyProps
                Me.usedAllProperties = owner.usedAllProperties
            End If
        End Sub


#End Region ' CloneItem - Owner's CloneItem(...)


#End Region ' Friend Methods

#Region "Private Methods"

        ''' <summary>
        ''' Reads one mapped member from the bound row into boundValue, converted to the requested
        ''' type. It returns True only when a non-DBNull value was read and, for the key member of
        ''' an attached owner, InternalValidateKey accepted it. An unmapped member, no row, a
        ''' throwing GetValue, or a DBNull cell returns False with boundValue left as Nothing.
        ''' </summary>
        Friend Function BoundPropertyGet(ByVal currentPropertyId As OwnersDataBindingPropertyId, ByVal type As System.Type, ByRef boundValue As Object, ByVal ignoreDBNull As Boolean) As Boolean
            boundValue = Nothing


            If Not Me._bindingListObject Is Nothing Then
                Dim binding As OwnersDataBinding = Me.CalendarInfo.DataBindingsForOwners
                Dim memberName As String = String.Empty
                Dim ownerProp As PropertyDescriptor = binding.PropertyDescriptors(currentPropertyId)
                If Not ownerProp Is Nothing Then
                    memberName = ownerProp.Name
                    ' The message starts as the DBNull-key text and is replaced with the
                    ' duplicate-key text when key validation throws. It is shown only for the
                    ' key-error case.
                    Dim errorMsg As String = SR.GetString("LE_Owner_OwnerDataError_KeyIsDBNull")
                    Dim retVal As Object = Nothing
                    Try
                        retVal = ownerProp.GetValue(Me._bindingListObject)
                    Catch

                        Return False
                    End Try


                    Dim isKeyError As Boolean = False

                    ' Reached for a real value, or for DBNull only when ignoreDBNull is True. A
                    ' DBNull cell never sets boundValue, so the method ends by returning False.
                    If retVal IsNot DBNull.Value OrElse ignoreDBNull Then

                        ' Check validity of DataSource value.
                        If retVal IsNot DBNull.Value Then
                            boundValue = binding.ConvertHelper(retVal, type)

                            ' Only the key member of an attached owner is validated. Every other
                            ' member returns True right after conversion.
                            If Not Me._calendarInfo Is Nothing AndAlso currentPropertyId = OwnersDataBindingPropertyId.KeyMember AndAlso TypeOf boundValue Is String Then

                                Dim keyString As String = TryCast(boundValue, String)
                                If keyString Is Nothing Then
                                    Return False
                                End If

                                Try
                                    ' InternalValidateKey throwing, for example because another
                                    ' owner already uses this key, is treated as a key error
                                    ' rather than passed to the caller.
                                    Me._calendarInfo.Owners.InternalValidateKey(keyString, Me)
                                    Return True
                                Catch   'invalid key
                                    isKeyError = True
                                    errorMsg = SR.GetString("LE_Owner_OwnerDataError_DuplicateKey", keyString)

                                    ' if not in collection reset to default value
                                    If Not Me._calendarInfo.Owners.Contains(Me) Then
                                        ' When this owner is not yet in the owners collection, the
                                        ' rejected key is still assigned through the Key property,
                                        ' which also writes it back to the row. An owner already
                                        ' in the collection keeps its current key.
                                        Me.Key = keyString
                                    End If
                                End Try

                            Else
                                Return True
                            End If


                        End If
                    End If
                    ' No error is reported while the owner was restored from the backing-data
                    ' blob. Otherwise only key errors are reported, first by raising
                    ' OwnerDataError.
                    If Not Me.usedAllProperties Then
                        ' Notify user of error.

                        ' The ShowMessageBox property of dataBinding determines how many message
                        ' boxes the user sees. By default, the owner ShowMessageBox property will
                        ' be set to the value of dataBinding.ShowErrorMessageBox.
                        ' The user may intercept this event and set ShowMessageBox to false.
                        ' This will prevent this message box from showing up, and indicate that
                        ' this message box (the user's) was the only one we want to show for this
                        ' specific error.

                        If isKeyError Then

                            ' The event starts with ShowMessageBox set from the binding's
                            ' ShowErrorMessageBox, so a handler can clear it to suppress the box.
                            Dim [error] As New OwnerDataErrorEventArgs(Me, currentPropertyId, binding.ShowErrorMessageBox, memberName, _
                                                                       boundValue, errorMsg)

                            Me.CalendarInfo.OnOwnerDataError([error])

                            ' After the first message box is shown, the binding's
                            ' ShowErrorMessageBox is turned off. Later errors therefore start with
                            ' ShowMessageBox False and show no box unless a handler sets it.
                            If [error].ShowMessageBox Then
                                binding.ShowErrorMessageBox = False

                                ' Report exception to user.
                                MessageBox.Show(errorMsg, SR.GetString("LE_Owner_OwnerDataError_MessageBox_Title"))
                            End If
                        End If

                    End If
                End If
            End If

            Return False

        End Function


        ''' <summary>
        ''' Writes one value into the mapped member of the bound row. When there is no row or the
        ''' member is not mapped, nothing is written and the dirty flag stays set.
        ''' </summary>
        Friend Sub BoundPropertySet(ByVal currentPropertyId As OwnersDataBindingPropertyId, ByVal newValue As Object, ByVal undirtyPropertyId As OwnerBindablePropIds)

            If Not Me._bindingListObject Is Nothing Then
                Dim binding As OwnersDataBinding = Me.CalendarInfo.DataBindingsForOwners
                Dim ownerProp As PropertyDescriptor = binding.PropertyDescriptors(currentPropertyId)
                If Not ownerProp Is Nothing Then
                    ' The write is bracketed by WireDataSource(False) and BeginEdit, and the
                    ' Finally restores EndEdit and WireDataSource(True) even if SetValue throws.
                    binding.WireDataSource(False)
                    DataBindingsBase.BeginEdit(Me._bindingListObject)
                    Try
                        ' Nothing is stored as DBNull, the usual empty value for data-bound cells.
                        If newValue Is Nothing Then
                            newValue = DBNull.Value
                        End If
                        ownerProp.SetValue(Me._bindingListObject, newValue)
                        ' The dirty flag is cleared only after SetValue succeeds, so a failed
                        ' write leaves the property to be re-read from the row.
                        Me.UndirtyBoundPropertyValue(undirtyPropertyId)
                    Finally
                        DataBindingsBase.EndEdit(Me._bindingListObject)
                        binding.WireDataSource(True)
                    End Try


                End If
            End If
        End Sub

        Friend Function IsBoundPropertyValueDirty(ByVal ownerPropId As OwnerBindablePropIds) As Boolean
            ' True only when every bit in ownerPropId is set. For example, with bindingDirtyProps
            ' = All, testing Name is True. After UndirtyBoundPropertyValue(Name) it is False,
            ' while Visible is still True.
            Return (Me.bindingDirtyProps And ownerPropId) = ownerPropId
        End Function

        Friend Sub UndirtyBoundPropertyValue(ByVal ownerPropId As OwnerBindablePropIds)
            ' Clears exactly the given bits and leaves the others. Passing All clears every flag,
            ' as OnThisObjectChanged does.
            Me.bindingDirtyProps = Me.bindingDirtyProps And (Not ownerPropId)
        End Sub

        ''' <summary>
        ''' Serializes the whole owner with BinaryFormatter using simple assembly names. The content
        ''' comes from GetObjectData, so only non-default values and the tag are written.
        ''' </summary>
        Friend Sub Save(ByVal stream As System.IO.Stream)
            Dim formatter As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()

            formatter.AssemblyFormat = System.Runtime.Serialization.Formatters.FormatterAssemblyStyle.Simple

            ' the data will be deserialized by the same version of this assembly
            ' so we don't need to pass this info
            formatter.Serialize(stream, Me)

        End Sub

        ''' <summary>
        ''' Byte-array form of Save. It produces the blob that OnThisObjectChanged stores in the
        ''' backing-data member and that FromBytes reads back in DirtyItem.
        ''' </summary>
        Friend Function Save() As Byte()

            Dim bytes() As Byte
            Using memoryStream As System.IO.MemoryStream = New System.IO.MemoryStream()

                Save(memoryStream)

                bytes = memoryStream.ToArray()
            End Using
            Return bytes
        End Function

        ''' <summary>
        ''' Wraps the bytes in a memory stream and defers to FromBinary. The stream is disposed once
        ''' the owner has been read.
        ''' </summary>
        Friend Shared Function FromBytes(ByVal bytes() As Byte) As Owner
            Dim result As Owner

            Using memoryStream As System.IO.MemoryStream = New System.IO.MemoryStream(bytes)
                result = Owner.FromBinary(memoryStream)
            End Using

            Return result

        End Function


        ''' <summary>
        ''' Reads an owner written by Save, using the schedule Binder to resolve types. TryCast
        ''' yields Nothing when the stream holds some other type. The result has no calendar info or
        ''' binding row, which is why DirtyItem copies it with afterSerializationCopy True.
        ''' </summary>
        Friend Shared Function FromBinary(ByVal stream As System.IO.Stream) As Owner
            Dim formatter As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()

            formatter.AssemblyFormat = System.Runtime.Serialization.Formatters.FormatterAssemblyStyle.Simple

            ' Implement a binder to set the types for each version of the class;
            ' this allows us to preserve the current way of saving by doing so
            ' in the current class and only a conversion in the binder object
            ' when we get to a version; otherwise, we could put the conversion
            ' code into the OnDeserialization() method of this class
            formatter.Binder = New Infragistics.Win.UltraWinSchedule.Serialization.Binder()

            Return TryCast(formatter.Deserialize(stream), Owner)
        End Function


#End Region ' Private Methods

#End Region ' DataBinding


        ''' <summary>
        ''' Saves the whole owner into the backing-data member of the bound row, if one is mapped.
        ''' Afterwards it clears every dirty flag, so later reads use the cached fields rather than
        ''' the individual row members.
        ''' </summary>
        Friend Sub OnThisObjectChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)

            If Not Me._bindingListObject Is Nothing Then
                Dim binding As OwnersDataBinding = Me.CalendarInfo.DataBindingsForOwners
                Dim backingDataProp As PropertyDescriptor = binding.PropertyDescriptors(OwnersDataBindingPropertyId.BackingDataMember)
                If Not backingDataProp Is Nothing Then
                    Dim currentKey As String = Me.Key

                    ' Reading Name, EmailAddress and Visible runs their getters. Any bound value
                    ' that is still dirty is pulled into its field before Save serializes the
                    ' owner.
                    Dim currentName As String = Me.Name

                    Dim currentEmailAddress As String = Me.EmailAddress

                    Dim currentVisible As Boolean = Me.Visible

                    binding.WireDataSource(False)
                    DataBindingsBase.BeginEdit(Me._bindingListObject)
                    Try
                        ' The blob is written inside the same WireDataSource and BeginEdit/EndEdit
                        ' bracket as BoundPropertySet, and the flags are cleared only after
                        ' SetValue succeeds.
                        backingDataProp.SetValue(Me._bindingListObject, Me.Save())
                        Me.UndirtyBoundPropertyValue(OwnerBindablePropIds.All)
                    Finally
                        DataBindingsBase.EndEdit(Me._bindingListObject)
                        binding.WireDataSource(True)
                    End Try


                End If

            End If

        End Sub

#End Region ' IOwnerData - Data Binding

    End Class

End Namespace
