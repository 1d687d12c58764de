#Region "Using directives"

Imports Infragistics.Shared
Imports System.ComponentModel
Imports Infragistics.Shared.Serialization
Imports System.Security.Permissions

#End Region 'Using directives

Namespace Infragistics.Win.UltraWinSchedule

    ' <summary>
    ' Class used to hold a collection of
    ' DayLook objects
    ' </summary>
    <Serializable()> _
     Public Class DaysOfMonthLookCollection
        Inherits UltraScheduleLookArray
        Implements System.Runtime.Serialization.ISerializable

#Region "Member Data"

        ''' <summary>
        ''' The array has 31 slots, one for each day of the longest month.
        ''' </summary>
        Const numberOfDays As Integer = 31
#End Region 'Member Data

#Region "Constructor"

        Friend Sub New(ByVal owningCalendarLook As UltraCalendarLook)
            MyBase.New(owningCalendarLook, numberOfDays)
            ' ArrayBase 1 makes Item(1) through Item(31) valid. Item(0) throws.
            Me.ArrayBase = 1
        End Sub 'New 

        '
        '	Constructor used for deserialization
        '
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub 'New

#End Region 'Constructor

#Region "Properties"

#Region "Item property"
        Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As DayLook
            Get
                ' Reading any valid day through Item creates its DayLook if it does not exist.
                Return CType(Me.GetItem(index, True), DayLook)
            End Get
        End Property
#End Region 'Item property

#End Region 'Properties 

#Region "GetDayLook"
        'Priveleged access to CreateItem
        Friend Function GetDayLook(ByVal index As Integer, ByVal createIfNull As Boolean) As DayLook
            ' With createIfNull set to False, an unset day returns Nothing without creating an
            ' object. Callers can probe for a DayLook without filling the slot.
            Return CType(Me.GetItem(index, createIfNull), DayLook)
        End Function 'GetDayLook
#End Region 'GetDayLook

#Region "Base class overrides"

#Region "Methods"

        Protected Overrides Function CreateSubObject(ByVal index As Integer) As SubObjectBase
            ' The index is the external day number, so it is passed on directly.
            Return New DayLook(Me.CalendarLook, index)
        End Function 'CreateSubObject

        Protected Overrides Sub InitializeSubObject(ByVal subObject As SubObjectBase, ByVal owningCalendarLook As UltraCalendarLook)
            Dim dayLookItem As DayLook = TryCast(subObject, DayLook)
            If dayLookItem IsNot Nothing Then

                dayLookItem.InitCalendarLook(owningCalendarLook)
            End If
        End Sub

        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
            ' A change inside one DayLook is reported as a DayLook change that carries the
            ' original change info.
            Me.NotifyPropChange(PropertyIds.DayLook, propChange)
        End Sub ' OnSubObjectPropChanged

        ' <summary>
        ' Notifies when the array has been changed.
        ' </summary>
        Protected Overrides Sub ArrayChanged()
            Me.NotifyPropChange(PropertyIds.DayLook)
        End Sub 'ArrayChanged

        Protected Overrides Function GetSubObjectPosition(ByVal subObject As SubObjectBase) As Integer
            Dim dayLookItem As DayLook = TryCast(subObject, DayLook)
            ' DayNumber is in external numbering, which Add converts to a slot by subtracting
            ' ArrayBase.
            Return dayLookItem.DayNumber
        End Function 'GetSubObjectPosition

        '
        ' Some of the base class operations had to be
        ' overridden here to do some special processing
        '

        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate")> _
        Public Shadows Function GetEnumerator() As DayLookEnumerator
            ' This typed enumerator serves For Each on this type. The IEnumerable path still uses
            ' the base class.
            Return New DayLookEnumerator(Me)
        End Function 'GetEnumerator

        Protected Overrides Function ShouldSerializeSubObject(ByVal subObject As SubObjectBase) As Boolean
            If subObject Is Nothing Then
                Return False
            End If

            ' CType throws for an item that is not a DayLook. An empty slot has already returned
            ' False above.
            Dim dayLookItem As DayLook = CType(subObject, DayLook)

            Return dayLookItem.ShouldSerialize()
        End Function 'ShouldSerializeSubObject

        Protected Overrides Sub ResetSubItem(ByVal subObject As SubObjectBase)
            ' An item of any other type is left untouched.
            Dim dayLookItem As DayLook = TryCast(subObject, DayLook)
            If dayLookItem Is Nothing Then

                Return
            End If
            dayLookItem.Reset()
        End Sub ' ResetSubItem

#End Region 'Methods


#End Region 'Base class overrides

#Region "Other methods"

        Public Overloads Sub CopyTo(ByVal array() As DayLook, ByVal index As Integer)
            MyBase.CopyTo(array, index)
        End Sub

#End Region 'Other methods

    End Class 'DaysOfMonthLookCollection

#Region "DayLookEnumerator class"

    Public Class DayLookEnumerator
        Inherits DisposableObjectEnumeratorBase

#Region "Constructor"

        Friend Sub New(ByVal daysOfMonth As DaysOfMonthLookCollection)
            MyBase.New(daysOfMonth)
        End Sub

        ''' <summary>
        ''' The same enumerator type also serves DaysOfYearLookCollection, because both hold DayLook
        ''' items.
        ''' </summary>
        Friend Sub New(ByVal daysOfYear As DaysOfYearLookCollection)
            MyBase.New(daysOfYear)
        End Sub

#End Region 'Constructor

#Region "Current property"
        ''' <summary>
        ''' Gets the current <see cref="DayLook"/> object
        ''' in the enumeration.
        ''' </summary>
        ''' <remarks>This property is required by the 
        ''' enumeration interface. It can be called
        ''' after <see cref="MoveNext"/> or
        ''' <see cref="Reset"/>.</remarks>
        Public Overloads ReadOnly Property Current() As DayLook
            Get
                Return CType(CType(Me, IEnumerator).Current, DayLook)
            End Get
        End Property

#End Region 'Current property

    End Class 'DayLookEnumerator

#End Region

End Namespace
