#Region "Using directives"

Imports Infragistics.Shared
Imports System.ComponentModel
Imports Infragistics.Shared.Serialization

#End Region 'Using directives

Namespace Infragistics.Win.UltraWinSchedule

    <Serializable()> _
     Public Class DaysOfWeekCollection
        Inherits UltraScheduleInfoArray
        Implements System.Runtime.Serialization.ISerializable
#Region "Member Data"
        ''' <summary>
        ''' The array has seven slots, one for each weekday.
        ''' </summary>
        Const NumberOfDays As Integer = 7
#End Region 'Member Data

#Region "Constructor"

        Friend Sub New(ByVal owningCalendarInfo As UltraCalendarInfo)
            MyBase.New(owningCalendarInfo, NumberOfDays)
            ' ArrayBase 0 makes each slot index equal the numeric weekday value. Both Item
            ' overloads convert their argument with CInt, so the two enums map by numeric value.
            Me.ArrayBase = 0
        End Sub 'New 

        '
        '	Constructor used for deserialization
        '
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub 'New

#End Region  'Constructor

#Region "Properties"

#Region "Item property"
        ''' <summary>
        ''' Gets/sets the <see cref="DayOfWeek">DayOfWeek</see>, representing the properties/a day of 
        ''' week in the collection.
        ''' </summary>
        ''' <remarks>This property can be used both at run-time and design-time.
        ''' At design-time, you can click the '(Collection)' entry in the Properties window
        ''' to access the collection editor. Using the collection editor you can add, remove and change the 
        ''' order of its items.
        ''' </remarks>
        Default Public Overloads ReadOnly Property Item(ByVal index As DayOfWeekEnum) As DayOfWeek
            Get
                ' A weekday's object is created on first read, so this never returns Nothing for a
                ' value from 0 to 6.
                Return CType(Me.GetItem(CInt(index), True), DayOfWeek)
            End Get
        End Property

        Default Public Overloads ReadOnly Property Item(ByVal index As System.DayOfWeek) As DayOfWeek
            Get
                Return CType(Me.GetItem(CInt(index), True), DayOfWeek)
            End Get
        End Property

#End Region

#End Region 'Properties

#Region "Base class overrides"

#Region "Methods"

        '
        ' Creates a new item for the collection
        '
        ''' <summary>
        ''' Returns a new <see cref="DayOfWeek"/> object.
        ''' </summary>
        ''' <param name="index">The index of the item.</param>
        ''' <Remarks>This method creates a new DayOfWeek object. 
        ''' Use this method to force addition of an item to the
        ''' collection.</Remarks>
        Protected Overrides Function CreateSubObject(ByVal index As Integer) As SubObjectBase
            ' The index is the weekday value, so the cast recovers the weekday directly.
            Return New DayOfWeek(Me.CalendarInfo, CType(index, DayOfWeekEnum))
        End Function

        Protected Overrides Sub InitializeSubObject(ByVal subObject As SubObjectBase, ByVal owningCalendarInfo As UltraCalendarInfo)
            Dim dayItem As DayOfWeek = TryCast(subObject, DayOfWeek)

            If dayItem IsNot Nothing Then
                dayItem.InitCalendarInfo(owningCalendarInfo)
            End If
        End Sub 'InitializeSubObject

        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
            Me.NotifyPropChange(PropertyIds.DayOfWeek, propChange)
        End Sub ' OnSubObjectPropChanged

        ' <summary>
        ' Notifies when the array has been changed.
        ' </summary>
        Protected Overrides Sub ArrayChanged()
            Me.NotifyPropChange(PropertyIds.DayOfWeek)
        End Sub 'ArrayChanged


        Protected Overrides Function GetSubObjectPosition(ByVal subObject As SubObjectBase) As Integer
            Dim dayItem As DayOfWeek = TryCast(subObject, DayOfWeek)
            ' The enum value is the external position, which Add turns into a slot by subtracting
            ' ArrayBase 0.
            Return CInt(dayItem.DayOfTheWeek)
        End Function 'GetSubObjectPosition

        Public Shadows Function GetEnumerator() As DayOfWeekEnumerator
            Return New DayOfWeekEnumerator(Me)
        End Function 'GetEnumerator

        Protected Overrides Function ShouldSerializeSubObject(ByVal subObject As SubObjectBase) As Boolean
            If subObject Is Nothing Then
                Return False
            End If

            Dim dayItem As DayOfWeek = CType(subObject, DayOfWeek)

            Return dayItem.ShouldSerialize()
        End Function 'ShouldSerializeSubObject

        Protected Overrides Sub ResetSubItem(ByVal subObject As SubObjectBase)
            Dim dayItem As DayOfWeek = TryCast(subObject, DayOfWeek)
            If dayItem Is Nothing Then

                Return
            End If
            dayItem.Reset()
        End Sub ' ResetSubItem

        Friend Function GetFirstVisibleDay() As DayOfWeek
            If Me.CalendarInfo Is Nothing Then Return Nothing

            ' This finds the day before the first day of the week, so that the search below starts
            ' on the first day itself. Count is added before Mod to keep the result non-negative.
            ' With a first day of 1, (1 + 7 - 1) Mod 7 = 0, and the search starts at 1. With a
            ' first day of 0, the result is 6, and the search starts at 0.
            Dim lastDayOfWeek As Integer = (CInt(Me.CalendarInfo.FirstDayOfWeekResolved) + Me.Count - 1) Mod Me.Count

            Return Me.GetNextVisibleDay(CType(lastDayOfWeek, DayOfWeekEnum))
        End Function 'GetFirstVisibleDay

        Friend Function GetNextVisibleDay(ByVal dayOfTheWeek As DayOfWeekEnum) As DayOfWeek
            If Me.CalendarInfo Is Nothing Then Return Nothing

            Dim dow As DayOfWeek = Nothing

            ' This runs from the day after the given day up to seven days later, wrapping with
            ' Mod. For day 5 it checks 6, 0, 1, 2, 3, 4 and finally 5. The given day is checked
            ' last, and Nothing is returned only when no day is visible.
            For i As Integer = CInt(dayOfTheWeek) + 1 To Me.Count + CInt(dayOfTheWeek)
                ' Item creates the weekday on demand, so dow is never Nothing here.
                dow = Me.Item(CType((i Mod Me.Count), DayOfWeekEnum))

                If dow.Visible Then
                    Return dow
                End If
            Next i

            Return Nothing
        End Function 'GetNextVisibleDay

        Friend Function GetPreviousVisibleDay(ByVal dayOfTheWeek As DayOfWeekEnum) As DayOfWeek
            If Me.CalendarInfo Is Nothing Then Return Nothing

            Dim dow As DayOfWeek = Nothing

            ' This runs down from six days after the given day to the given day, wrapping with
            ' Mod. For day 2 it checks 1, 0, 6, 5, 4, 3 and finally 2. The given day is checked
            ' last, and Nothing is returned only when no day is visible.
            For i As Integer = Me.Count + CInt(dayOfTheWeek) - 1 To CInt(dayOfTheWeek) Step -1
                dow = Me.Item(CType((i Mod Me.Count), DayOfWeekEnum))

                If dow.Visible Then
                    Return dow
                End If
            Next i

            Return Nothing
        End Function 'GetPreviousVisibleDay

#End Region 'Methods

#End Region 'Base class overrides

#Region "Other methods"
        Public Overloads Sub CopyTo(ByVal array() As DayOfWeek, ByVal index As Integer)
            MyBase.CopyTo(array, index)
        End Sub

#End Region 'Other methods


    End Class 'DaysOfWeekCollection

#Region "DayOfWeekEnumerator class"

    Public Class DayOfWeekEnumerator
        Inherits DisposableObjectEnumeratorBase

#Region "Constructor"

        Friend Sub New(ByVal daysOfWeek As DaysOfWeekCollection)
            MyBase.New(daysOfWeek)
        End Sub

#End Region  'Constructor

#Region "Current property"
        ''' <summary>
        ''' Gets the current <see cref="DayOfWeek"/> object
        ''' in the enumeration.
        ''' </summary>
        ''' <remarks>This property is required by the 
        ''' enumeration interface. It can be called
        ''' after <see cref="MoveNext"/> or
        ''' <see cref="Reset"/>.</remarks>
        Public Overloads ReadOnly Property Current() As DayOfWeek
            Get
                Return CType(CType(Me, IEnumerator).Current, DayOfWeek)
            End Get
        End Property

#End Region 'Current property

    End Class ' DayOfWeekEnumerator

#End Region
End Namespace
