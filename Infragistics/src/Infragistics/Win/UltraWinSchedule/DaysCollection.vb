' Keeps Day objects for an UltraCalendarInfo in a collection that always reports itself as
' read-only. Days enter it only through the Friend Add, which passes each one to the base
' InternalAdd. The indexer and the typed enumerator both read from the base storage and cast the
' stored object to Day.
#Region "Using directives"

Imports Infragistics.Shared
Imports System.ComponentModel

#End Region

Namespace Infragistics.Win.UltraWinSchedule

    'This class represents a collection of Day objects
    #Region "DaysCollection class"

    Public Class DaysCollection
        Inherits Infragistics.Shared.SubObjectsCollectionBase
#Region "Data"

        ''' <summary>
        ''' InitialCapacity below returns this value as the base collection's starting capacity.
        ''' </summary>
        Private Const defaultInitialCapacity As Integer = 50

        Private owningCalendarInfo As UltraCalendarInfo = Nothing

#End Region

#Region "Constructor"
        Friend Sub New(ByVal owningCalendarInfo As UltraCalendarInfo)
            Me.owningCalendarInfo = owningCalendarInfo
        End Sub ' New
#End Region

#Region "Methods"

        ''' <summary>
        ''' IsReadOnly always returns True, so this Friend method is the only way days are put into
        ''' the list.
        ''' </summary>
        Friend Sub Add(ByVal day As Day)
            Me.InternalAdd(day)
        End Sub ' Add 

#End Region

#Region "Public Properties"

        <Browsable(False)> _
        Protected Overrides ReadOnly Property InitialCapacity() As Integer
            Get
                Return defaultInitialCapacity
            End Get
        End Property

        Public Overrides ReadOnly Property IsReadOnly() As Boolean
            Get
                Return True
            End Get
        End Property

        Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As Day
            Get
                ' TryCast returns Nothing instead of throwing when the stored object is not a Day.
                Return TryCast(MyBase.GetItem(index), Day)
            End Get
        End Property

        Public Overloads Function GetEnumerator() As DayEnumerator
            Return New DayEnumerator(Me)
        End Function


        Public Overloads Sub CopyTo(ByVal array() As Day, ByVal index As Integer)
            MyBase.CopyTo(array, index)
        End Sub

#End Region


    End Class ' end of DaysCollection class

#End Region

    #Region "DayEnumerator class"


    Public Class DayEnumerator
        Inherits Infragistics.Shared.DisposableObjectEnumeratorBase

#Region "Constructor"

        Friend Sub New(ByVal days As DaysCollection)
            MyBase.New(days)
        End Sub

#End Region

#Region "Current"

        ''' <summary>
        ''' Gets the current <see cref="Day"/> object
        ''' in the enumeration.
        ''' </summary>
        ''' <Remarks>This property is required by the 
        ''' enumeration interface. It can be called
        ''' after <see cref="MoveNext"/> or
        ''' <see cref="Reset"/>.
        ''' </Remarks>
        Public Overloads ReadOnly Property Current() As Day
            Get
                ' This reads the base enumerator's interface Current and converts it with CType. A
                ' stored object that is not a Day therefore throws InvalidCastException here,
                ' whereas the collection's indexer returns Nothing for it.
                Return CType(CType(Me, IEnumerator).Current, Day)
            End Get
        End Property

#End Region

    End Class
#End Region
End Namespace
