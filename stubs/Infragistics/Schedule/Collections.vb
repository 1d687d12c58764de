' Stand-in for the control vendor's schedule collections (AppointmentsCollection, NotesCollection, the subset and
' selection collections, TimeSlotsCollection, WeeksOfYearCollection and WeekOfYear, WeeksOfYearLookCollection),
' which are not in the code base. Written from their callers in UltraWinSchedule; only the members they use.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinSchedule

#Region "AppointmentsCollection"

    <Serializable()> _
    Public Class AppointmentsCollection
        Inherits SubObjectsCollectionBase
        Implements ISerializable

        ''' <summary>Tells the calendar that the collection changed (the data binding adapter calls this).</summary>
        Friend Shadows Sub NotifyPropChange(ByVal propId As Object)
            MyBase.NotifyPropChange(propId)
        End Sub

        Private _calendarInfo As UltraCalendarInfo
        Private _version As Integer

        Friend Sub New(ByVal calendarInfo As UltraCalendarInfo)
            Me._calendarInfo = calendarInfo
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            For Each entry As SerializationEntry In info
                Dim appt As Appointment = TryCast(entry.Value, Appointment)
                If appt IsNot Nothing Then Me.InternalAdd(appt)
            Next
        End Sub

        Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
            For i As Integer = 0 To Me.Count - 1
                info.AddValue(i.ToString(), Me.List(i))
            Next
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As Appointment
            Get
                Return CType(Me.List(index), Appointment)
            End Get
        End Property

        Friend ReadOnly Property Version() As Integer
            Get
                Return Me._version
            End Get
        End Property

        Friend Sub BumpVersionNumber()
            Me._version += 1
        End Sub

        Friend Sub InitCalendarInfo(ByVal calendarInfo As UltraCalendarInfo)
            Me._calendarInfo = calendarInfo
            For Each appt As Appointment In Me.List
                appt.InitCalendarInfo(calendarInfo)
            Next
        End Sub

        Public Function Add(ByVal startDateTime As DateTime, ByVal subject As String) As Appointment
            Return Me.Add(startDateTime, startDateTime.AddMinutes(30), subject)
        End Function

        Public Function Add(ByVal startDateTime As DateTime, ByVal endDateTime As DateTime, ByVal subject As String) As Appointment
            Dim appt As New Appointment(Me._calendarInfo, startDateTime, endDateTime, subject)
            Return Me.Add(appt)
        End Function

        Public Function Add(ByVal appointment As Appointment) As Appointment
            If appointment Is Nothing Then Throw New ArgumentNullException("appointment")
            If Me._calendarInfo IsNot Nothing Then
                Dim args As New CancelableAppointmentEventArgs(appointment)
                Me._calendarInfo.FireBeforeAppointmentAdded(args)
                If args.Cancel Then Return Nothing
            End If
            Me.AddAppointmentHelper(appointment)
            If Me._calendarInfo IsNot Nothing Then Me._calendarInfo.FireAfterAppointmentAdded(New AppointmentEventArgs(appointment))
            Return appointment
        End Function

        Friend Function AddAppointmentHelper(ByVal appointment As Appointment, Optional ByVal addToDataSource As Boolean = True) As Integer
            appointment.InitCalendarInfo(Me._calendarInfo)
            appointment.SetRemoved(False)
            Dim index As Integer = Me.InternalAdd(appointment)
            Me.BumpVersionNumber()
            Me.NotifyPropChange(PropertyIds.Appointments)
            Return index
        End Function

        Public Sub Remove(ByVal appointment As Appointment)
            If appointment Is Nothing OrElse Not Me.List.Contains(appointment) Then Return
            If Me._calendarInfo IsNot Nothing Then
                Dim args As New CancelableAppointmentEventArgs(appointment)
                Me._calendarInfo.FireBeforeAppointmentRemoved(args)
                If args.Cancel Then Return
            End If
            Me.RemoveHelper(appointment, True)
        End Sub

        Public Sub RemoveAt(ByVal index As Integer)
            Me.Remove(Me.Item(index))
        End Sub

        Friend Sub RemoveHelper(ByVal appointment As Appointment, ByVal removeFromDataSource As Boolean)
            If appointment Is Nothing Then Return
            If Me._calendarInfo IsNot Nothing AndAlso appointment.IsSelected Then Me._calendarInfo.SelectedAppointments.Remove(appointment)
            Me.InternalRemove(appointment)
            appointment.SetRemoved(True)
            Me.BumpVersionNumber()
            Me.NotifyPropChange(PropertyIds.Appointments)
        End Sub

        Public Sub Clear()
            Me.ClearHelper(True)
        End Sub

        Friend Sub ClearHelper(ByVal removeFromDataSource As Boolean)
            For Each appt As Appointment In Me.List.ToArray()
                Me.RemoveHelper(appt, removeFromDataSource)
            Next
        End Sub

        Friend Sub RemoveAllAppointmentsForOwnerInternal(ByVal owner As Owner)
            For Each appt As Appointment In Me.List.ToArray()
                If owner Is Nothing OrElse appt.IsAssociatedWithOwner(owner) Then Me.RemoveHelper(appt, False)
            Next
        End Sub

        Friend Sub RemoveAllAssignedAppointments()
            For Each appt As Appointment In Me.List.ToArray()
                If Me._calendarInfo Is Nothing OrElse appt.Owner IsNot Me._calendarInfo.Owners.UnassignedOwner Then Me.RemoveHelper(appt, False)
            Next
        End Sub

        Friend Sub DirtyAllAppointments(Optional ByVal checkValidity As Boolean = False)
            For Each appt As Appointment In Me.List
                CType(appt, IDataBoundItem).DirtyItem(checkValidity)
            Next
            Me.BumpVersionNumber()
        End Sub

        Friend Function DoesDateRangeHaveActivity(ByVal rangeStart As DateTime, ByVal rangeEnd As DateTime, ByVal includeHidden As Boolean) As Boolean
            For Each appt As Appointment In Me.List
                If appt.DoesDateRangeHaveActivity(rangeStart, rangeEnd, includeHidden) Then Return True
            Next
            Return False
        End Function

        ''' <summary>Fills a subset list with the appointments (and the occurrences of recurring ones) of the owners
        ''' that lie in the range, in order of their start.</summary>
        Friend Sub PopulateSubsetListHelper(ByVal owners As Owner(), ByVal list As ArrayList, ByVal rangeStart As DateTime, ByVal rangeEnd As DateTime)
            Dim found As New ArrayList()
            For Each appt As Appointment In Me.List
                If Not appt.IsAssociatedWithOwners(owners) Then Continue For
                If appt.IsRecurringAppointmentRoot Then
                    appt.Recurrence.AddAppointmentsForDateRange(found, rangeStart, rangeEnd)
                ElseIf Not appt.IsVariance AndAlso appt.IntersectsRange(rangeStart, rangeEnd) Then
                    found.Add(appt)
                ElseIf appt.IsVariance AndAlso appt.IntersectsRange(rangeStart, rangeEnd) AndAlso Not found.Contains(appt) Then
                    found.Add(appt)
                End If
            Next
            found.Sort(New AppointmentStartComparer())
            list.AddRange(found)
        End Sub

        Public Shadows Function GetEnumerator() As IEnumerator
            Return Me.List.ToArray().GetEnumerator()
        End Function

        Private Class AppointmentStartComparer
            Implements IComparer

            Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
                Dim a As Appointment = CType(x, Appointment)
                Dim b As Appointment = CType(y, Appointment)
                Dim r As Integer = a.StartDateTime.CompareTo(b.StartDateTime)
                If r = 0 Then r = b.EndDateTime.CompareTo(a.EndDateTime)
                Return r
            End Function
        End Class

    End Class

#End Region

#Region "NotesCollection"

    <Serializable()> _
    Public Class NotesCollection
        Inherits SubObjectsCollectionBase
        Implements ISerializable

        ''' <summary>Tells the calendar that the collection changed (the data binding adapter calls this).</summary>
        Friend Shadows Sub NotifyPropChange(ByVal propId As Object)
            MyBase.NotifyPropChange(propId)
        End Sub

        Private _calendarInfo As UltraCalendarInfo
        Private _version As Integer

        Friend Sub New(ByVal calendarInfo As UltraCalendarInfo)
            Me._calendarInfo = calendarInfo
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            For Each entry As SerializationEntry In info
                Dim n As Note = TryCast(entry.Value, Note)
                If n IsNot Nothing Then Me.InternalAdd(n)
            Next
        End Sub

        Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
            For i As Integer = 0 To Me.Count - 1
                info.AddValue(i.ToString(), Me.List(i))
            Next
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As Note
            Get
                Return CType(Me.List(index), Note)
            End Get
        End Property

        Friend ReadOnly Property Version() As Integer
            Get
                Return Me._version
            End Get
        End Property

        Friend Sub CollectionChanged()
            Me._version += 1
            Me.NotifyPropChange(PropertyIds.Notes)
        End Sub

        Friend Sub InitCalendarInfo(ByVal calendarInfo As UltraCalendarInfo)
            Me._calendarInfo = calendarInfo
            For Each n As Note In Me.List
                n.InitCalendarInfo(calendarInfo)
            Next
        End Sub

        Public Function Add(ByVal [date] As DateTime, ByVal description As String) As Note
            Return Me.Add(New Note(Me._calendarInfo, [date], description))
        End Function

        Public Function Add(ByVal note As Note) As Note
            If note Is Nothing Then Throw New ArgumentNullException("note")
            If Me._calendarInfo IsNot Nothing Then
                Dim args As New CancelableNoteEventArgs(note)
                Me._calendarInfo.FireBeforeNoteAdded(args)
                If args.Cancel Then Return Nothing
            End If
            Me.AddNoteHelper(note)
            If Me._calendarInfo IsNot Nothing Then Me._calendarInfo.FireAfterNoteAdded(New NoteEventArgs(note))
            Return note
        End Function

        Friend Function AddNoteHelper(ByVal note As Note) As Integer
            note.InitCalendarInfo(Me._calendarInfo)
            Dim index As Integer = Me.InternalAdd(note)
            Me.CollectionChanged()
            Return index
        End Function

        Public Sub Remove(ByVal note As Note)
            If note Is Nothing OrElse Not Me.List.Contains(note) Then Return
            If Me._calendarInfo IsNot Nothing Then
                Dim args As New CancelableNoteEventArgs(note)
                Me._calendarInfo.FireBeforeNoteRemoved(args)
                If args.Cancel Then Return
            End If
            Me.RemoveHelper(note)
        End Sub

        Friend Sub RemoveHelper(ByVal note As Note)
            If note Is Nothing Then Return
            If Me._calendarInfo IsNot Nothing AndAlso note.IsSelected Then Me._calendarInfo.SelectedNotes.Remove(note)
            Me.InternalRemove(note)
            Me.CollectionChanged()
        End Sub

        Public Sub Clear()
            Me.ClearHelper(True)
        End Sub

        Friend Sub ClearHelper(ByVal removeFromDataSource As Boolean)
            For Each n As Note In Me.List.ToArray()
                Me.RemoveHelper(n)
            Next
        End Sub

        Friend Sub RemoveAllNotesForOwnerInternal(ByVal owner As Owner)
            For Each n As Note In Me.List.ToArray()
                If owner Is Nothing OrElse n.IsAssociatedWithOwner(owner) Then Me.RemoveHelper(n)
            Next
        End Sub

        Friend Sub RemoveAllAssignedNotes()
            For Each n As Note In Me.List.ToArray()
                If Me._calendarInfo Is Nothing OrElse n.Owner IsNot Me._calendarInfo.Owners.UnassignedOwner Then Me.RemoveHelper(n)
            Next
        End Sub

        Friend Sub DirtyAllNotes(Optional ByVal checkValidity As Boolean = False)
            For Each n As Note In Me.List
                CType(n, IDataBoundItem).DirtyItem(checkValidity)
            Next
            Me.CollectionChanged()
        End Sub

        Public Shadows Function GetEnumerator() As IEnumerator
            Return Me.List.ToArray().GetEnumerator()
        End Function

    End Class

    ''' <summary>The notes of a date range (and of some owners), kept up to date with the calendar's notes.</summary>
    Public Class NotesSubsetCollection
        Inherits SubObjectsCollectionBase

        Private ReadOnly _calendarInfo As UltraCalendarInfo
        Private ReadOnly _startDate As DateTime
        Private ReadOnly _endDate As DateTime
        Private ReadOnly _includeVisibleOwners As Boolean = True
        Private ReadOnly _includeNonVisibleOwners As Boolean
        Private ReadOnly _owners As Owner()
        Private _version As Integer = -1

        Friend Sub New(ByVal calendarInfo As UltraCalendarInfo, ByVal startDate As DateTime, ByVal endDate As DateTime)
            Me._calendarInfo = calendarInfo
            Me._startDate = startDate.Date
            Me._endDate = endDate.Date
        End Sub

        Friend Sub New(ByVal calendarInfo As UltraCalendarInfo, ByVal startDate As DateTime, ByVal endDate As DateTime, ByVal includeVisibleOwners As Boolean, ByVal includeNonVisibleOwners As Boolean, ByVal owners As Owner())
            Me.New(calendarInfo, startDate, endDate)
            Me._includeVisibleOwners = includeVisibleOwners
            Me._includeNonVisibleOwners = includeNonVisibleOwners
            Me._owners = owners
        End Sub

        Private Sub Verify()
            If Me._calendarInfo Is Nothing OrElse Me._version = Me._calendarInfo.Notes.Version Then Return
            Me.InternalClear()
            For Each n As Note In Me._calendarInfo.Notes.All
                If n.Date.Date < Me._startDate OrElse n.Date.Date > Me._endDate Then Continue For
                If Me._owners IsNot Nothing Then
                    If Not n.IsAssociatedWithOwners(Me._owners) Then Continue For
                Else
                    Dim visible As Boolean = n.Owner Is Nothing OrElse n.Owner.Visible
                    If visible AndAlso Not Me._includeVisibleOwners Then Continue For
                    If Not visible AndAlso Not Me._includeNonVisibleOwners Then Continue For
                End If
                Me.InternalAdd(n)
            Next
            Me._version = Me._calendarInfo.Notes.Version
        End Sub

        Public Overrides ReadOnly Property Count() As Integer
            Get
                Me.Verify()
                Return MyBase.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Note
            Get
                Me.Verify()
                Return CType(Me.List(index), Note)
            End Get
        End Property

        Public Overrides Function GetEnumerator() As IEnumerator
            Me.Verify()
            Return Me.List.ToArray().GetEnumerator()
        End Function

    End Class

#End Region

#Region "Selected collections"

    ''' <summary>Base of the selected-activity collections: a list that tells the calendar when it changes.</summary>
    Public MustInherit Class SelectedItemsCollectionBase
        Inherits SubObjectsCollectionBase

        Private ReadOnly _calendarInfo As UltraCalendarInfo

        Friend Sub New(ByVal calendarInfo As UltraCalendarInfo)
            Me._calendarInfo = calendarInfo
        End Sub

        Protected ReadOnly Property CalendarInfo() As UltraCalendarInfo
            Get
                Return Me._calendarInfo
            End Get
        End Property

        Protected MustOverride ReadOnly Property ChangePropertyId() As PropertyIds

        Protected Function AddItem(ByVal item As Object) As Integer
            If Me.List.Contains(item) Then Return Me.List.IndexOf(item)
            Dim i As Integer = Me.InternalAdd(item)
            Me.NotifyPropChange(Me.ChangePropertyId)
            Return i
        End Function

        Protected Sub RemoveItem(ByVal item As Object)
            If Not Me.List.Contains(item) Then Return
            Me.InternalRemove(item)
            Me.NotifyPropChange(Me.ChangePropertyId)
        End Sub

        Public Sub Clear()
            If Me.Count = 0 Then Return
            Me.InternalClear()
            Me.NotifyPropChange(Me.ChangePropertyId)
        End Sub

        Public Function Exists(ByVal item As Object) As Boolean
            Return Me.List.Contains(item)
        End Function

    End Class

    Public Class SelectedAppointmentsCollection
        Inherits SelectedItemsCollectionBase

        Friend Sub New(ByVal calendarInfo As UltraCalendarInfo)
            MyBase.New(calendarInfo)
        End Sub

        Protected Overrides ReadOnly Property ChangePropertyId() As PropertyIds
            Get
                Return PropertyIds.SelectedAppointments
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Appointment
            Get
                Return CType(Me.List(index), Appointment)
            End Get
        End Property

        Public Function Add(ByVal appointment As Appointment) As Integer
            Return Me.AddItem(appointment)
        End Function

        Public Sub Remove(ByVal appointment As Appointment)
            Me.RemoveItem(appointment)
        End Sub

        Public ReadOnly Property SelectedAppointmentsArray() As Appointment()
            Get
                Dim result(Me.Count - 1) As Appointment
                Me.List.CopyTo(result)
                Return result
            End Get
        End Property

        Protected Overrides Function CreateArray() As Object()
            Return New Appointment(Me.Count - 1) {}
        End Function

    End Class

    Public Class SelectedNotesCollection
        Inherits SelectedItemsCollectionBase

        Friend Sub New(ByVal calendarInfo As UltraCalendarInfo)
            MyBase.New(calendarInfo)
        End Sub

        Protected Overrides ReadOnly Property ChangePropertyId() As PropertyIds
            Get
                Return PropertyIds.SelectedNotes
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Note
            Get
                Return CType(Me.List(index), Note)
            End Get
        End Property

        Public Function Add(ByVal note As Note) As Integer
            Return Me.AddItem(note)
        End Function

        Public Sub Remove(ByVal note As Note)
            Me.RemoveItem(note)
        End Sub

    End Class

    Public Class SelectedHolidaysCollection
        Inherits SelectedItemsCollectionBase

        Friend Sub New(ByVal calendarInfo As UltraCalendarInfo)
            MyBase.New(calendarInfo)
        End Sub

        Protected Overrides ReadOnly Property ChangePropertyId() As PropertyIds
            Get
                Return PropertyIds.SelectedHolidays
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Holiday
            Get
                Return CType(Me.List(index), Holiday)
            End Get
        End Property

        Public Function Add(ByVal holiday As Holiday) As Integer
            Return Me.AddItem(holiday)
        End Function

        Public Sub Remove(ByVal holiday As Holiday)
            Me.RemoveItem(holiday)
        End Sub

    End Class

#End Region

#Region "TimeSlotsCollection"

    ''' <summary>The time slots of a day view: the logical day cut into pieces of the time slot interval.</summary>
    Public Class TimeSlotsCollection
        Inherits SubObjectsCollectionBase

        Private ReadOnly _dayView As UltraDayView
        Private ReadOnly _interval As TimeSlotInterval

        Friend Sub New(ByVal dayView As UltraDayView, ByVal interval As TimeSlotInterval)
            Me.New(dayView, interval, TimeSpan.Zero)
        End Sub

        ''' <summary>The slots of a day shifted by timeZoneOffset (the clock times another time zone shows for them).</summary>
        Friend Sub New(ByVal dayView As UltraDayView, ByVal interval As TimeSlotInterval, ByVal timeZoneOffset As TimeSpan)
            Me._dayView = dayView
            Me._interval = interval
            Dim offset As TimeSpan = TimeSpan.Zero
            Dim duration As TimeSpan = TimeSpan.FromDays(1)
            If dayView IsNot Nothing AndAlso dayView.CalendarInfo IsNot Nothing Then
                offset = dayView.CalendarInfo.LogicalDayOffset
                duration = dayView.CalendarInfo.LogicalDayDuration
            End If
            Dim start As DateTime = DateTime.Today.Add(offset)
            Dim [end] As DateTime = start.Add(duration)
            Dim current As DateTime = start
            While current < [end]
                Dim nextTime As DateTime = current.AddMinutes(CInt(interval))
                If nextTime > [end] Then nextTime = [end]
                ' A slot ends on its last minute (8:00 to 8:29), as TimeSlot's TimeSpanned and ContainsTime read it.
                Dim slot As New TimeSlot(dayView, current.Add(timeZoneOffset), nextTime.AddMinutes(-1).Add(timeZoneOffset))
                slot.ParentCollection = Me
                Me.InternalAdd(slot)
                current = nextTime
            End While
        End Sub

        Public ReadOnly Property TimeSlotInterval() As TimeSlotInterval
            Get
                Return Me._interval
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As TimeSlot
            Get
                Return CType(Me.List(index), TimeSlot)
            End Get
        End Property

        ''' <summary>Index of the slot holding the time of day of the given time, or -1.</summary>
        Public Function GetTimeSlotFromTime(ByVal time As DateTime) As Integer
            For i As Integer = 0 To Me.Count - 1
                If Me.Item(i).ContainsTime(time.Hour, time.Minute) Then Return i
            Next
            Return -1
        End Function

    End Class

#End Region

#Region "WeeksOfYear"

    ''' <summary>A week of the year (1 to 53) that can be disabled for every year.</summary>
    <Serializable()> _
    Public Class WeekOfYear
        Inherits SubObjectBase
        Implements ISerializable

        Private owningCalendarInfo As UltraCalendarInfo
        Private ReadOnly _weekNumber As Integer
        Private _enabled As Boolean = True

        Friend Sub New(ByVal owningCalendarInfo As UltraCalendarInfo, ByVal weekNumber As Integer)
            Me.owningCalendarInfo = owningCalendarInfo
            Me._weekNumber = weekNumber
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            For Each entry As SerializationEntry In info
                Select Case entry.Name
                    Case "Enabled" : Me._enabled = CBool(entry.Value)
                    Case "WeekNumber" : Me._weekNumber = CInt(entry.Value)
                    Case "Tag" : Me.DeserializeTag(entry)
                End Select
            Next
        End Sub

        Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
            info.AddValue("WeekNumber", Me._weekNumber)
            If Not Me._enabled Then info.AddValue("Enabled", Me._enabled)
            Me.SerializeTag(info)
        End Sub

        Friend Sub InitCalendarInfo(ByVal calendarInfo As UltraCalendarInfo)
            Me.owningCalendarInfo = calendarInfo
        End Sub

        Public ReadOnly Property WeekNumber() As Integer
            Get
                Return Me._weekNumber
            End Get
        End Property

        Public Property Enabled() As Boolean
            Get
                Return Me._enabled
            End Get
            Set(ByVal value As Boolean)
                If value = Me._enabled Then Return
                Me._enabled = value
                Me.NotifyPropChange(PropertyIds.Enabled)
            End Set
        End Property

        Public Function ShouldSerialize() As Boolean
            Return Not Me._enabled OrElse Me.ShouldSerializeTag()
        End Function

        Public Sub Reset()
            Me.Enabled = True
            Me.ResetTag()
        End Sub

    End Class

    <Serializable()> _
    Public Class WeeksOfYearCollection
        Inherits UltraScheduleInfoArray
        Implements ISerializable

        Private Const NumberOfWeeks As Integer = 53

        Friend Sub New(ByVal owningCalendarInfo As UltraCalendarInfo)
            MyBase.New(owningCalendarInfo, NumberOfWeeks)
            Me.ArrayBase = 1
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As WeekOfYear
            Get
                Return CType(Me.GetItem(index, True), WeekOfYear)
            End Get
        End Property

        Protected Overrides Function CreateSubObject(ByVal index As Integer) As SubObjectBase
            Return New WeekOfYear(Me.CalendarInfo, index)
        End Function

        Protected Overrides Sub InitializeSubObject(ByVal subObject As SubObjectBase, ByVal owningCalendarInfo As UltraCalendarInfo)
            Dim week As WeekOfYear = TryCast(subObject, WeekOfYear)
            If week IsNot Nothing Then week.InitCalendarInfo(owningCalendarInfo)
        End Sub

        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
            Me.NotifyPropChange(PropertyIds.WeeksOfYear, propChange)
        End Sub

        Protected Overrides Sub ArrayChanged()
            Me.NotifyPropChange(PropertyIds.WeeksOfYear)
        End Sub

        Protected Overrides Function GetSubObjectPosition(ByVal subObject As SubObjectBase) As Integer
            Return CType(subObject, WeekOfYear).WeekNumber
        End Function

        Protected Overrides Function ShouldSerializeSubObject(ByVal subObject As SubObjectBase) As Boolean
            Return subObject IsNot Nothing AndAlso CType(subObject, WeekOfYear).ShouldSerialize()
        End Function

        Protected Overrides Sub ResetSubItem(ByVal subObject As SubObjectBase)
            Dim week As WeekOfYear = TryCast(subObject, WeekOfYear)
            If week IsNot Nothing Then week.Reset()
        End Sub

    End Class

    ''' <summary>The per-week look settings of a year look; no week carries settings of its own here.</summary>
    <Serializable()> _
    Public Class WeeksOfYearLookCollection
        Inherits SubObjectBase

        Private _calendarLook As UltraCalendarLook

        Friend Sub New(ByVal calendarLook As UltraCalendarLook)
            Me._calendarLook = calendarLook
        End Sub

        Friend Sub InitCalendarLook(ByVal calendarLook As UltraCalendarLook)
            Me._calendarLook = calendarLook
        End Sub

        Public Function ShouldSerialize() As Boolean
            Return False
        End Function

        Public Sub Reset()
        End Sub

    End Class

#End Region

End Namespace
