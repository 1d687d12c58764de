' Keeps three fixed-size, lazily filled lookup arrays of calendar settings: seven day-of-week
' looks indexed from 0 by DayOfWeekEnum, and 366 day-of-year infos and 366 day looks indexed from
' 1. Each collection only supplies the hooks its base array calls: CreateSubObject builds the item
' for a slot, InitializeSubObject reattaches it to its owning calendar object, and
' GetSubObjectPosition maps an item back to its slot. Changes inside an item are re-raised as a
' property change tagged with the collection's PropertyIds value, and serialization and reset are
' passed on to each item. The enumerator classes only retype Current for For Each.
Imports System
Imports System.ComponentModel
Imports Infragistics.Win
Imports Infragistics.Shared
Imports System.Runtime.Serialization


Namespace Infragistics.Win.UltraWinSchedule

#Region "DaysOfWeekLookCollection"

	''' <summary>
	''' Specifies all of the day look objects used by the calendar control
	''' </summary>
<Serializable()> _
Public Class DaysOfWeekLookCollection
	Inherits UltraScheduleLookArray
	Implements ISerializable

    '///'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''  
    ' Instance Data
    '
    Private Const numberOfDays As Integer = 7

	''' <summary>
	''' The base array is sized to seven slots, one per day of the week.
	''' </summary>
	Friend Sub New(ByVal owningCalendarLook As UltraCalendarLook)
		MyBase.New(owningCalendarLook, numberOfDays)
		' Base 0 lets the integer value of a DayOfWeekEnum be used directly as the slot index.
		Me.ArrayBase = 0
	End Sub

	''' <summary>
	''' Deserialization rebuilds the array entirely through the base constructor.
	''' </summary>
	Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
		MyBase.New(info, context)
	End Sub 'New


#Region "Properties"

	''' <summary>
	''' Returns a <see cref="DayOfWeekLook"/> setting the formatting for the given day of the week.
	''' </summary>
	''' <param name="DayOfWeek">Specifies the day of week whose look is to be returned</param>
	Default Public ReadOnly Property Item(ByVal DayOfWeek As DayOfWeekEnum) As DayOfWeekLook
		Get
			' Passing True asks GetItem to create the look on first access, so this indexer does
			' not hand back Nothing for a day that has never been configured.
			Return Me.GetItem(CType(DayOfWeek, Integer), True)
		End Get
	End Property

#End Region

    '///'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''  
    ' Virtual Implementation
    '
    Protected Overrides Function CreateSubObject(ByVal index As Integer) As SubObjectBase
        ' The slot index is cast back to DayOfWeekEnum, so the new look knows which weekday it
        ' formats; GetSubObjectPosition reverses this mapping.
        Return New DayOfWeekLook(Me.CalendarLook, CType(index, DayOfWeekEnum))
    End Function

    ''' <summary>
    ''' Called by the base array to hand an item its owning calendar look, for example after the
    ''' items are restored by deserialization.
    ''' </summary>
    Protected Overrides Sub InitializeSubObject(ByVal subObject As SubObjectBase, ByVal owningCalendarLook As UltraCalendarLook)
        Dim weekdayLook As DayOfWeekLook = TryCast(subObject, DayOfWeekLook)

        If Not weekdayLook Is Nothing Then
            weekdayLook.InitCalendarLook(owningCalendarLook)
        End If
    End Sub

    ''' <summary>
    ''' Re-raises a change inside one weekday look as a DayOfWeekLook change of this collection,
    ''' keeping the original change as the inner information.
    ''' </summary>
    Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)
        Me.NotifyPropChange(PropertyIds.DayOfWeekLook, propChange)
    End Sub 'OnSubObjectPropChanged

    ''' <summary>
    ''' Raised when the array itself changes rather than one of its items.
    ''' </summary>
    Protected Overrides Sub ArrayChanged()
        Me.NotifyPropChange(PropertyIds.DayOfWeekLook)
    End Sub

    ''' <summary>
    ''' Casts without checking, so it expects only DayOfWeekLook items, which is all CreateSubObject
    ''' produces.
    ''' </summary>
    Protected Overrides Function GetSubObjectPosition(ByVal subObject As SubObjectBase) As Integer
        Dim weekdayLook As DayOfWeekLook = TryCast(subObject, DayOfWeekLook)
        Return CType(weekdayLook.DayOfWeek, Integer)
    End Function


    ''' <summary>
    ''' Returns a typed enumerator so For Each yields DayOfWeekLook without casting.
    ''' </summary>
    Public Function GetEnumerator() As DayofWeekLookEnumerator
        Return New DayofWeekLookEnumerator(Me)
    End Function

    ''' <summary>
    ''' A slot that was never created has nothing to serialize; otherwise the look decides for
    ''' itself.
    ''' </summary>
    Protected Overrides Function ShouldSerializeSubObject(ByVal subObject As SubObjectBase) As Boolean
        If subObject Is Nothing Then
            Return False
        Else
            Return CType(subObject, DayOfWeekLook).ShouldSerialize()
        End If
    End Function

    ''' <summary>
    ''' Items of another type are skipped without error.
    ''' </summary>
    Protected Overrides Sub ResetSubItem(ByVal subObject As SubObjectBase)
        Dim weekdayLook As DayOfWeekLook = TryCast(subObject, DayOfWeekLook)

        If Not weekdayLook Is Nothing Then
            weekdayLook.Reset()
        End If

    End Sub

	''' <summary>
	''' Shadows the base CopyTo with a typed array parameter and forwards unchanged.
	''' </summary>
	Public Shadows Sub CopyTo(ByVal array() As DayOfWeekLook, ByVal index As Integer)
		MyBase.CopyTo(array, index)
	End Sub	'CopyTo
End Class


''' <summary>
''' Thin wrapper whose only addition is the typed Current property.
''' </summary>
Public Class DayofWeekLookEnumerator
    Inherits DisposableObjectEnumeratorBase

    Friend Sub New(ByVal days As DaysOfWeekLookCollection)
        MyBase.New(days)
    End Sub

    Public Shadows ReadOnly Property Current() As DayOfWeekLook
        Get
            Return CType(MyBase.Current, DayOfWeekLook)
        End Get
    End Property
End Class


#End Region  ' DaysOfWeekLookCollection


#Region "DaysOfYearCollection"

	''' <summary>
	''' Specifies all of the day objects used by the calendar control
	''' </summary>
<Serializable()> _
Public Class DaysOfYearCollection
	Inherits UltraScheduleInfoArray
	Implements ISerializable
	''' <summary>
	''' 366 slots leave room for the leap day, so every month and day pair has its own entry.
	''' </summary>
	Private Const NumberOfDays As Integer = 366 ' hard coded number of days in the calendar

	''' <summary>
	''' constructor for the DaysOfYearCollection
	''' </summary>
	Friend Sub New(ByVal owningCalendarInfo As UltraCalendarInfo)
		MyBase.New(owningCalendarInfo, NumberOfDays)
		' Base 1 means index 1 is the first day of the year and 366 the last.
		Me.ArrayBase = 1
	End Sub 'New

	''' <summary>
	''' deserialization constructor used by serialization
	''' </summary>
	''' <param name="info"></param>
	''' <param name="context"></param>
	Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
		MyBase.New(info, context)
	End Sub 'New


    ''' <summary>
    ''' Creates the DayOfYear on first access rather than returning Nothing.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal index As Integer) As DayOfYear
        Get
            Return Me.GetItem(index, True)
        End Get
    End Property

    ''' <summary>
    ''' Converts the month and day with UltraCalendarLook.DayOfYearIndexFromMonthAndDay, the same
    ''' conversion the look collection uses, so both collections address matching slots.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal month As Integer, ByVal day As Integer) As DayOfYear
        Get
            Return Me.GetItem(UltraCalendarLook.DayOfYearIndexFromMonthAndDay(month, day), True)
        End Get
    End Property


    ''' <summary>
    ''' Passes False so the lookup does not create the entry; the result is True only when settings
    ''' for that day were already created.
    ''' </summary>
    Public Overloads Function Exists(ByVal month As Integer, ByVal day As Integer) As Boolean
        Return (Not Nothing Is Me.GetItem(UltraCalendarLook.DayOfYearIndexFromMonthAndDay(month, day), False))
    End Function

    Protected Overrides Function CreateSubObject(ByVal index As Integer) As SubObjectBase
        ' Each DayOfYear keeps the index it was created for, which GetSubObjectPosition later
        ' reads back as DayNumber.
        Return New DayOfYear(Me.CalendarInfo, index)
    End Function


    Protected Overrides Sub InitializeSubObject(ByVal subObject As SubObjectBase, ByVal owningCalendarInfo As UltraCalendarInfo)
        Dim yearDay As DayOfYear = TryCast(subObject, DayOfYear)

        If Not yearDay Is Nothing Then
            yearDay.InitCalendarInfo(owningCalendarInfo)
        End If
    End Sub

    Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)
        Me.NotifyPropChange(PropertyIds.DayOfYear, propChange)
    End Sub 'OnSubObjectPropChanged

    Protected Overrides Sub ArrayChanged()
        Me.NotifyPropChange(PropertyIds.DayOfYear)
    End Sub

    ''' <summary>
    ''' Returns DayNumber, the index given when the item was created, so the item goes back into the
    ''' same slot.
    ''' </summary>
    Protected Overrides Function GetSubObjectPosition(ByVal subObject As SubObjectBase) As Integer
        Dim yearDay As DayOfYear = TryCast(subObject, DayOfYear)
        Return yearDay.DayNumber
    End Function


    Public Function GetEnumerator() As DayOfYearEnumerator
        Return New DayOfYearEnumerator(Me)
    End Function


    ''' <summary>
    ''' Slots that were never created return False, so only days that have been touched can be
    ''' written out.
    ''' </summary>
    Protected Overrides Function ShouldSerializeSubObject(ByVal subObject As SubObjectBase) As Boolean
        If subObject Is Nothing Then
            Return False
        Else
            Return CType(subObject, DayOfYear).ShouldSerialize()
        End If
    End Function

    Protected Overrides Sub ResetSubItem(ByVal subObject As SubObjectBase)
        Dim yearDay As DayOfYear = TryCast(subObject, DayOfYear)

        If Not yearDay Is Nothing Then
            yearDay.Reset()
        End If

    End Sub

	Public Shadows Sub CopyTo(ByVal array() As DayOfYear, ByVal index As Integer)
		MyBase.CopyTo(array, index)
	End Sub	'CopyTo
End Class


''' <summary>
''' Typed enumerator for DaysOfYearCollection; only Current is retyped.
''' </summary>
Public Class DayOfYearEnumerator
    Inherits DisposableObjectEnumeratorBase

    Friend Sub New(ByVal days As DaysOfYearCollection)
        MyBase.New(days)
    End Sub

    Public Shadows ReadOnly Property Current() As DayOfYear
        Get
            Return CType(MyBase.Current, DayOfYear)
        End Get
    End Property
End Class

#End Region  ' DaysOfYearCollection


#Region "DaysOfYearLookCollection"

	''' <summary>
	''' Specifies all of the day look objects used by the calendar control
	''' </summary>
<Serializable()> _
Public Class DaysOfYearLookCollection
	Inherits UltraScheduleLookArray
	Implements ISerializable
	''' <summary>
	''' Same 366-slot, 1-based layout as DaysOfYearCollection.
	''' </summary>
	Private Const numberOfDays As Integer = 366
    '///'''''''''''''''''''''''''''''''''''''''''''''''''''''''''   
    ' Instance Data
    '

	Public Sub New(ByVal owningCalendarLook As UltraCalendarLook)
		MyBase.New(owningCalendarLook, numberOfDays)
		' Index 1 is the first day of the year, matching the 1-based DayNumber that
		' GetSubObjectPosition returns.
		Me.ArrayBase = 1
	End Sub	'New

	Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
		MyBase.New(info, context)
	End Sub 'New


	''' <summary>
    ''' retrieves a <see cref="DayLook"/> object by day of year index
	''' </summary>
    Default Public ReadOnly Property Item(ByVal index As Integer) As DayLook
        Get
            Return Me.GetItem(index, True)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal month As Integer, ByVal day As Integer) As DayLook
        Get
            Return Me.GetItem(UltraCalendarLook.DayOfYearIndexFromMonthAndDay(month, day), True)
        End Get
    End Property

    ''' <summary>
    ''' Only the month and day of the date are used, so two dates in different years with the same
    ''' month and day share one DayLook.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal [date] As DateTime) As DayLook
        Get
            Return Me.GetItem(UltraCalendarLook.DayOfYearIndexFromMonthAndDay([date].Month, [date].Day), True)
        End Get
    End Property

    ''' <summary>
    ''' Does not create the look; it reports only whether one has already been created for that
    ''' month and day.
    ''' </summary>
    Public Overloads Function Exists(ByVal month As Integer, ByVal day As Integer) As Boolean
        Return (Not Nothing Is Me.GetItem(UltraCalendarLook.DayOfYearIndexFromMonthAndDay(month, day), False))
    End Function


    ''' <summary>
    ''' Internal callers choose whether a missing look is created or Nothing is returned.
    ''' </summary>
    Friend Function GetDayLook(ByVal index As Integer, ByVal createIfNull As Boolean) As DayLook
        Return Me.GetItem(index, createIfNull)
    End Function

    ''//////////////////////////////////////////////////////
    ' Virtual Implementation overrides
    '

    Protected Overrides Function CreateSubObject(ByVal index As Integer) As SubObjectBase
        Return New DayLook(Me.CalendarLook, index)
    End Function


    Protected Overrides Sub InitializeSubObject(ByVal subObject As SubObjectBase, ByVal owningCalendarLook As UltraCalendarLook)
        Dim lookOfDay As DayLook = TryCast(subObject, DayLook)

        If Not lookOfDay Is Nothing Then
            lookOfDay.InitCalendarLook(owningCalendarLook)
        End If
    End Sub


    Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)
        Me.NotifyPropChange(PropertyIds.DayLook, propChange)
    End Sub 'OnSubObjectPropChanged

    Protected Overrides Sub ArrayChanged()
        Me.NotifyPropChange(PropertyIds.DayLook)
    End Sub

    ''' <summary>
    ''' Casts without checking and expects a DayLook created by CreateSubObject; its DayNumber is
    ''' the 1-based slot.
    ''' </summary>
    Protected Overrides Function GetSubObjectPosition(ByVal subObject As SubObjectBase) As Integer
        Dim lookOfDay As DayLook = TryCast(subObject, DayLook)
        Return lookOfDay.DayNumber
    End Function

    Public Function GetEnumerator() As DayLookEnumerator
        Return New DayLookEnumerator(Me)
    End Function


    Protected Overrides Function ShouldSerializeSubObject(ByVal subObject As SubObjectBase) As Boolean
        If subObject Is Nothing Then
            Return False
        Else
            Return CType(subObject, DayLook).ShouldSerialize()
        End If
    End Function


    Protected Overrides Sub ResetSubItem(ByVal subObject As SubObjectBase)
        Dim lookOfDay As DayLook = TryCast(subObject, DayLook)

        If Not lookOfDay Is Nothing Then
            lookOfDay.Reset()
        End If
    End Sub

	''' <summary>
	''' Typed overload that forwards to the base CopyTo.
	''' </summary>
	Public Shadows Sub CopyTo(ByVal array() As DayLook, ByVal index As Integer)
		MyBase.CopyTo(array, index)
	End Sub	'CopyTo
End Class
#End Region  ' DaysOfYearLookCollection
End Namespace
