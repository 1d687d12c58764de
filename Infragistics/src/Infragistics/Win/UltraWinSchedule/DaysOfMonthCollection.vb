#Region "Using directives"

Imports Infragistics.Shared
Imports System.ComponentModel
Imports Infragistics.Shared.Serialization

#End Region 'Using directives

Namespace Infragistics.Win.UltraWinSchedule

    ' <summary>
    ' Class used to hold a collection of
    ' DayOfMonth objects
    ' </summary>
    <Serializable()> _
     Public Class DaysOfMonthCollection
        Inherits UltraScheduleInfoArray
        Implements System.Runtime.Serialization.ISerializable

#Region "Constructor"

        ''' <summary>
        ''' The array has 31 slots, one for each day of the longest month.
        ''' </summary>
        Const NumberOfDays As Integer = 31
        Friend Sub New(ByVal owningCalendarInfo As UltraCalendarInfo)
            MyBase.New(owningCalendarInfo, NumberOfDays)
            ' ArrayBase 1 makes Item(1) through Item(31) valid. Item(0) and Item(32) throw.
            Me.ArrayBase = 1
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
        Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As DayOfMonth
            Get
                ' Create is True, so reading any valid day creates its object if it does not exist
                ' yet.
                Return CType(Me.GetItem(index, True), DayOfMonth)
            End Get
        End Property
#End Region 'Item property

#End Region 'Properties

#Region "Base class overrides"

#Region "Methods"

        Protected Overrides Function CreateSubObject(ByVal index As Integer) As SubObjectBase
            ' The index is the external day number from 1 to 31, so it can be used directly as the
            ' day.
            Return New DayOfMonth(Me.CalendarInfo, index)
        End Function 'CreateSubObject

        Protected Overrides Sub InitializeSubObject(ByVal subObject As SubObjectBase, ByVal owningCalendarInfo As UltraCalendarInfo)

            Dim dayItem As DayOfMonth = TryCast(subObject, DayOfMonth)

            If dayItem IsNot Nothing Then
                dayItem.InitCalendarInfo(owningCalendarInfo)
            End If

        End Sub ' InitializeSubObject

        ''' <summary>
        ''' A change inside one day is reported as a DayOfMonth change that carries the original
        ''' change info.
        ''' </summary>
        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
            Me.NotifyPropChange(PropertyIds.DayOfMonth, propChange)
        End Sub ' OnSubObjectPropChanged

        ' <summary>
        ' Notifies when the array has been changed.
        ' </summary>
        Protected Overrides Sub ArrayChanged()
            ' This reports the collection as a whole, without any item's change info.
            Me.NotifyPropChange(PropertyIds.DayOfMonth)
        End Sub 'ArrayChanged

        Protected Overrides Function GetSubObjectPosition(ByVal subObject As SubObjectBase) As Integer
            Dim dayItem As DayOfMonth = TryCast(subObject, DayOfMonth)
            ' DayNumber is already in external numbering, which is what Add expects.
            Return dayItem.DayNumber
        End Function 'GetSubObjectPosition

        '
        ' Some of the base class operations had to be
        ' overridden here to do some special processing
        '

        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate")> _
        Public Shadows Function GetEnumerator() As DayOfMonthEnumerator
            ' Shadows gives For Each on this type a typed enumerator. The IEnumerable path still
            ' goes through the base class and its design-time filtering.
            Return New DayOfMonthEnumerator(Me)
        End Function

        Protected Overrides Function ShouldSerializeSubObject(ByVal subObject As SubObjectBase) As Boolean
            If subObject Is Nothing Then
                Return False
            End If

            ' CType throws for an item that is not a DayOfMonth. An empty slot has already
            ' returned False above.
            Dim dayItem As DayOfMonth = CType(subObject, DayOfMonth)

            Return dayItem.ShouldSerialize()
        End Function 'ShouldSerializeSubObject

        Protected Overrides Sub ResetSubItem(ByVal subObject As SubObjectBase)
            ' An item of any other type is left untouched.
            Dim dayItem As DayOfMonth = TryCast(subObject, DayOfMonth)
            If dayItem Is Nothing Then

                Return
            End If
            dayItem.Reset()
        End Sub ' ResetSubItem

#End Region 'Methods

#End Region 'Base class overrides

#Region "Other methods"
        Public Overloads Sub CopyTo(ByVal array() As DayOfMonth, ByVal index As Integer)
            MyBase.CopyTo(array, index)
        End Sub

#End Region 'Other methods

    End Class 'DaysOfMonthCollection

#Region "DayOfMonthEnumerator class"

    Public Class DayOfMonthEnumerator
        Inherits DisposableObjectEnumeratorBase

#Region "Constructor"

        Friend Sub New(ByVal days As DaysOfMonthCollection)
            MyBase.New(days)
        End Sub

#End Region 'Constructor

#Region "Current property"

        ''' <summary>
        ''' Gets the current <see cref="DayOfMonth"/> object
        ''' in the enumeration.
        ''' </summary>
        ''' <remarks>This property is required by the 
        ''' enumeration interface. It can be called
        ''' after <see cref="MoveNext"/> or
        ''' <see cref="Reset"/>.</remarks>
        Public Overloads ReadOnly Property Current() As DayOfMonth
            Get
                Return CType(CType(Me, IEnumerator).Current, DayOfMonth)
            End Get
        End Property

#End Region 'Current property

    End Class ' DayOfMonthEnumerator

#End Region
End Namespace
