' Keeps a lazily rebuilt, read-only view of the calendar's appointments that fall between two
' dates and belong to a chosen set of owners. Every read (Count, Item, All, IndexOf, CopyTo,
' GetEnumerator) first calls VerifyCollectionIsUpToDate. That method compares stored version
' numbers with the calendar's appointments collection and owner visibility, and when they differ
' it clears the inner list and refills it through PopulateSubsetListHelper. Remove, RemoveAt and
' Clear delete appointments from the calendar's main Appointments collection before dropping them
' from the subset. AppointmentSubsetEnumerator walks the subset and returns each item typed as an
' Appointment.
#Region "Namespaces"

Imports System
Imports System.ComponentModel

#End Region ' Namespaces

Namespace Infragistics.Win.UltraWinSchedule
#Region "AppointmentsSubsetCollection"

    Public Class AppointmentsSubsetCollection
        Inherits Infragistics.Shared.SubObjectsCollectionBase

#Region "Member Variables"

        ' The subsetStartDate and subsetEndDate are of type Date and not DateTime.
        ' We're representing dates and date ranges, NOT date/time instances.
        '
        Private subsetStartDate As DateTime
        ''' <summary>
        ''' These bounds are handed unchanged to PopulateSubsetListHelper on every rebuild and never
        ''' change after construction.
        ''' </summary>
        Private subsetEndDate As DateTime

        ' used to track the ownersCollection Version.
        '
        Private ownersVisibilityVersion As Integer

        ''' <summary>
        ''' The two include flags are consulted only when specificOwners is Nothing, to choose which
        ''' owners' appointments are gathered.
        ''' </summary>
        Private includeNonVisibleOwners As Boolean
        Private includeVisibleOwners As Boolean
        ''' <summary>
        ''' When set, this fixed owner list is used as is, and owner visibility changes no longer
        ''' force a rebuild.
        ''' </summary>
        Private specificOwners As Owner()

#End Region ' Member Variables

#Region "Constructors"

        ''' <summary>
        ''' Convenience overload that gathers appointments of visible owners only, with no specific
        ''' owner list.
        ''' </summary>
        Friend Sub New(ByVal owningCalendarInfo As UltraCalendarInfo, ByVal subsetStartDate As DateTime, ByVal subsetEndDate As DateTime, ByVal adjustDates As Boolean)
            Me.New(owningCalendarInfo, subsetStartDate, subsetEndDate, adjustDates, True, False, Nothing)
        End Sub

        ''' <summary>
        ''' Nothing is gathered here; the list is filled on the first read, when the stored versions
        ''' are compared with the calendar's.
        ''' </summary>
        Friend Sub New(ByVal owningCalendarInfo As UltraCalendarInfo, _
                          ByVal subsetStartDate As DateTime, _
                          ByVal subsetEndDate As DateTime, _
                          ByVal adjustDates As Boolean, _
                          ByVal includeVisibleOwners As Boolean, _
                          ByVal includeNonVisibleOwners As Boolean, _
                          ByVal specificOwners As Owner())

            Me.owningCalendarInfo = owningCalendarInfo

            ' Note: we want to keep the subset start and end values to be
            '       in the same month/day/year as was passed in.
            '       we're dealing with dates, not date/times
            '
            If adjustDates Then
                ' Moves the bounds to the earliest and latest time of their own days, so inputs
                ' carrying a time of day still cover whole days.
                Me.subsetStartDate = UltraCalendarInfo.ForceEarliestTimeOfDay(subsetStartDate)
                Me.subsetEndDate = UltraCalendarInfo.ForceLatestTimeOfDay(subsetEndDate)
            Else
                Me.subsetStartDate = subsetStartDate
                Me.subsetEndDate = subsetEndDate
            End If

            Me.includeVisibleOwners = includeVisibleOwners
            Me.includeNonVisibleOwners = includeNonVisibleOwners
            Me.specificOwners = specificOwners

            ' Snapshot taken once at construction and exposed through LogicalDayVersion; nothing
            ' in this class refreshes it.
            Me._logicalDayVersion = Me.owningCalendarInfo.LogicalDayVersion
        End Sub

#End Region ' Constructors

#Region "Subclasses should override the following methods"

#Region "Count"

        Public Overrides ReadOnly Property Count() As Integer
            Get
                Me.VerifyCollectionIsUpToDate()

                Return MyBase.Count
            End Get
        End Property

        ''' <summary>
        ''' AndAlso binds tighter than OrElse, so a rebuild happens when the appointments version
        ''' changed, or when no specific owners were given and owner visibility changed.
        ''' </summary>
        Private Sub VerifyCollectionIsUpToDate()

            ' After the call to populate, the underlying list has the correct
            ' count. Before populating the underlying list, we may return
            ' the wrong count.
            '
            If Me.appointmentsCollectionVersion <> Me.owningCalendarInfo.Appointments.Version OrElse _
                Me.specificOwners Is Nothing AndAlso Me.ownersVisibilityVersion <> Me.owningCalendarInfo.Owners.VersionOwnerVisibility Then

                ' clear the subset
                '
                Me.InternalClear()

                Dim ownerCollection As Owner() = Nothing
                Dim specifyAll As Boolean = False

                If Me.specificOwners Is Nothing Then
                    ' All owners qualify when both flags are set, when only visible owners are
                    ' wanted and every owner is visible, or when only hidden owners are wanted and
                    ' none is visible. For example, with 5 owners of which 5 are visible and only
                    ' visible owners wanted, specifyAll is set; with 3 of 5 visible, a 3-element
                    ' array is built instead.
                    If (Me.includeVisibleOwners AndAlso Me.includeNonVisibleOwners) OrElse _
                        (Me.includeVisibleOwners AndAlso Me.owningCalendarInfo.Owners.Count = Me.owningCalendarInfo.VisibleOwners.Count) OrElse _
                        (Me.includeNonVisibleOwners AndAlso Me.owningCalendarInfo.VisibleOwners.Count = 0) Then

                        specifyAll = True
                    Else
                        ownerCollection = Me.owningCalendarInfo.Owners.CreateArray(Me.includeVisibleOwners, Me.includeNonVisibleOwners)
                    End If

                Else
                    ownerCollection = Me.specificOwners
                End If

                ' OrElse short-circuits, so Length is never read when specifyAll left
                ' ownerCollection as Nothing. An empty owner array skips population and leaves the
                ' list empty, yet the versions below are still stored, so no retry happens until a
                ' version changes.
                If specifyAll OrElse ownerCollection.Length > 0 Then
                    Me.owningCalendarInfo.Appointments.PopulateSubsetListHelper(ownerCollection, Me.List, Me.subsetStartDate, Me.subsetEndDate)
                End If

                ' update our version value
                '
                Me.appointmentsCollectionVersion = Me.owningCalendarInfo.Appointments.Version
                Me.ownersVisibilityVersion = Me.owningCalendarInfo.Owners.VersionOwnerVisibility
            End If
        End Sub

#End Region ' Count

#Region " RemoveAt"

        ''' <summary>
        ''' The index refers to the list as refreshed by the check above; the appointment is read
        ''' before any removal so it can be deleted from the calendar itself.
        ''' </summary>
        Public Sub RemoveAt(ByVal index As Integer)
            Me.VerifyCollectionIsUpToDate()

            Dim appToRemove As Appointment = CType(Me.GetItem(index), Appointment)

            Me.owningCalendarInfo.Appointments.Remove(appToRemove)

            Me.InternalRemove(index)
        End Sub

        ''' <summary>
        ''' The appointment is removed from the calendar's collection first, then from this subset,
        ''' without checking that it belonged to the subset.
        ''' </summary>
        Public Sub Remove(ByVal value As Appointment)
            Me.VerifyCollectionIsUpToDate()

            Me.owningCalendarInfo.Appointments.Remove(value)

            Me.InternalRemove(CType(value, Infragistics.Shared.SubObjectBase))
        End Sub

#End Region ' RemoveAt

#Region "Item (by index)"

        Public Default ReadOnly Property Item(ByVal index As Integer) As Infragistics.Win.UltraWinSchedule.Appointment
            Get
                Me.VerifyCollectionIsUpToDate()

                Return CType(Me.GetItem(index), Infragistics.Win.UltraWinSchedule.Appointment)
            End Get
        End Property

#End Region ' Item (by index)

#Region "InitialCapacity"

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Protected Overrides ReadOnly Property InitialCapacity As Integer
            Get
                Return Me._initialCapacity
            End Get
        End Property

#End Region ' InitialCapacity

#Region "CalendarInfo"

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
         <EditorBrowsable(EditorBrowsableState.Advanced)> _
         <Browsable(False)> _
         Public ReadOnly Property CalendarInfo() As UltraCalendarInfo
            Get
                Return Me.owningCalendarInfo
            End Get
        End Property

#End Region ' CalendarInfo

#Region "Clear"

        ''' <summary>
        ''' Walks from the last index down so earlier indexes stay valid while items are deleted
        ''' from the main collection; the subset is emptied afterwards.
        ''' </summary>
        Public Sub Clear()
            Me.VerifyCollectionIsUpToDate()

            For i As Integer = Me.Count - 1 To 0 Step -1

                Me.owningCalendarInfo.Appointments.Remove(Me(i))
            Next i

            Me.InternalClear()
        End Sub

#End Region ' Clear

#Region "GetEnumerator"

        Public Function GetEnumerator() As AppointmentSubsetEnumerator

            Me.VerifyCollectionIsUpToDate()

            Return New AppointmentSubsetEnumerator(Me)
        End Function

#End Region ' GetEnumerator

#Region "IsReadOnly"

        ''' <summary>
        ''' Reported as read-only to the base class; deletions go only through Remove, RemoveAt and
        ''' Clear, which act on the owning Appointments collection.
        ''' </summary>
        Public Overrides ReadOnly Property IsReadOnly() As Boolean
            Get
                Return True
            End Get
        End Property

#End Region ' IsReadOnly

#Region "CopyTo"

        Public Overrides Sub CopyTo(ByVal array As Array, ByVal index As Integer)

            Me.VerifyCollectionIsUpToDate()
            MyBase.CopyTo(array, index)
        End Sub

#End Region ' CopyTo

#Region "CreateArray"

        Protected Overrides Function CreateArray() As Object()
            ' Count refreshes the list first, and VB array bounds are inclusive, so a count of 3
            ' gives New Appointment(2), which has three slots.
            Return New Appointment(Me.Count - 1) {}
        End Function

#End Region ' CreateArray

#Region "All"

        ''' <summary>
        ''' The getter returns the refreshed contents; the setter throws because the contents are
        ''' always derived from the calendar.
        ''' </summary>
        Public Overrides Property All() As Object()
            Get
                Me.VerifyCollectionIsUpToDate()
                Return MyBase.All
            End Get
            Set(ByVal Value As Object())
                Throw New System.NotSupportedException
            End Set
        End Property

#End Region ' All

#Region "IndexOf"

        ''' <summary>
        ''' Searches the refreshed inner list directly and returns -1 when the object is absent.
        ''' </summary>
        Public Overrides Function IndexOf(ByVal obj As Object) As Integer
            Me.VerifyCollectionIsUpToDate()
            Return Me.List.IndexOf(obj)
        End Function
#End Region ' IndexOf

#End Region ' Subclasses should override the following methods

#Region "Hide Non-Applicable Methods"


#Region "CopyTo (Appointment[])"

        Public Overloads Sub CopyTo(ByVal array() As Appointment, ByVal index As Integer)
            ' The cast reaches the overridden CopyTo(Array, Integer) through virtual dispatch, so
            ' this typed overload also refreshes the list before copying.
            CType(Me, Infragistics.Shared.DisposableObjectCollectionBase).CopyTo(array, index)
        End Sub

#End Region ' CopyTo (Appointment[])

#End Region ' Hide Non-Applicable Methods



#Region "Properties"


#Region "LogicalDayVersion"

        Friend ReadOnly Property LogicalDayVersion() As Integer
            Get
                Return Me._logicalDayVersion
            End Get
        End Property

#End Region ' LogicalDayVersion

#End Region ' Properties

#Region "Member Variables"
        Private owningCalendarInfo As UltraCalendarInfo = Nothing
        ''' <summary>
        ''' Value reported by InitialCapacity to the base collection.
        ''' </summary>
        Private _initialCapacity As Integer = 50
        Private appointmentsCollectionVersion As Integer = 0

        Private _logicalDayVersion As Integer = 0

#End Region ' Member Variables

    End Class

#End Region ' AppointmentSubsetCollection

#Region "AppointmentSubsetEnumerator"

    ''' <summary>
    ''' Enumerates the subset; Current casts the untyped IEnumerator.Current to Appointment.
    ''' </summary>
    Public Class AppointmentSubsetEnumerator
        Inherits Infragistics.Shared.DisposableObjectEnumeratorBase

        Friend Sub New(ByVal AppointmentsSubset As AppointmentsSubsetCollection)
            MyBase.New(AppointmentsSubset)
        End Sub

        Public Shadows ReadOnly Property Current() As Infragistics.Win.UltraWinSchedule.Appointment
            Get
                Return CType(CType(Me, IEnumerator).Current, Infragistics.Win.UltraWinSchedule.Appointment)
            End Get
        End Property
    End Class

#End Region ' AppointmentSubsetEnumerator

End Namespace
