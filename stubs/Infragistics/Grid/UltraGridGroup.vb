' Stand-in for the control vendor's UltraGridGroup, GroupColumnsCollection and GroupsCollection
' (Infragistics.Win.UltraWinGrid), which are not in the code base: a group of a band's columns under one header, its
' columns in order, and the groups of a band. Written from the callers in Infragistics' UltraWinGrid folder; only the members
' they use.
Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinGrid

    Public Class UltraGridGroup
        Inherits Infragistics.Shared.KeyedSubObjectBase

        Private _band As UltraGridBand
        Private _header As GroupHeader
        Private ReadOnly _columns As New GroupColumnsCollection()
        Private _hidden As Boolean
        Private _internalID As Integer

        Public Sub New()
        End Sub

        Public Sub New(ByVal key As String)
            MyBase.New(key)
        End Sub

        Public ReadOnly Property Band() As UltraGridBand
            Get
                Return Me._band
            End Get
        End Property

        Friend Sub InitBand(ByVal band As UltraGridBand)
            Me._band = band
        End Sub

        Public ReadOnly Property Header() As GroupHeader
            Get
                If Me._header Is Nothing Then Me._header = New GroupHeader(Me)
                Return Me._header
            End Get
        End Property

        ''' <summary>The group's columns, in order.</summary>
        Public ReadOnly Property Columns() As GroupColumnsCollection
            Get
                Return Me._columns
            End Get
        End Property

        Public Property Hidden() As Boolean
            Get
                Return Me._hidden
            End Get
            Set(ByVal value As Boolean)
                If value <> Me._hidden Then
                    Me._hidden = value
                    Me.NotifyPropChange(PropertyIds.Hidden)
                End If
            End Set
        End Property

        Friend Property InternalID() As Integer
            Get
                Return Me._internalID
            End Get
            Set(ByVal value As Integer)
                Me._internalID = value
            End Set
        End Property

        ''' <summary>The width of the group: the sum of its visible columns' widths.</summary>
        Friend ReadOnly Property OverallWidth() As Integer
            Get
                Dim width As Integer = 0
                For i As Integer = 0 To Me._columns.Count - 1
                    If Not Me._columns(i).Hidden Then width += Me._columns(i).GetActualWidth()
                Next
                Return width
            End Get
        End Property

        Friend ReadOnly Property ProportionalResizeResolved() As Boolean
            Get
                Return False
            End Get
        End Property
    End Class

    ''' <summary>The columns of a group, in order.</summary>
    Public Class GroupColumnsCollection
        Inherits Infragistics.Shared.SubObjectsCollectionBase

        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridColumn
            Get
                Return DirectCast(Me.GetItem(index), UltraGridColumn)
            End Get
        End Property

        Public Sub Add(ByVal column As UltraGridColumn)
            If Not Me.Contains(column) Then Me.InternalAdd(column)
        End Sub

        Public Sub Remove(ByVal column As UltraGridColumn)
            If Me.Contains(column) Then Me.InternalRemove(column)
        End Sub
    End Class

    ''' <summary>The groups of a band.</summary>
    Public Class GroupsCollection
        Inherits Infragistics.Shared.KeyedSubObjectsCollectionBase

        Private _band As UltraGridBand

        Public Sub New(ByVal band As UltraGridBand)
            Me._band = band
        End Sub

        Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As UltraGridGroup
            Get
                Return DirectCast(Me.GetItem(index), UltraGridGroup)
            End Get
        End Property

        Default Public Overloads ReadOnly Property Item(ByVal key As String) As UltraGridGroup
            Get
                Return DirectCast(Me.GetItem(key), UltraGridGroup)
            End Get
        End Property

        Public Function Add(ByVal key As String) As UltraGridGroup
            Me.ValidateKeyDoesNotExist(key)
            Dim group As New UltraGridGroup(key)
            group.InitBand(Me._band)
            group.InternalID = Me.GetUniqueID()
            Me.InternalAdd(group)
            Me.NotifyPropChange(PropertyIds.Groups)
            Return group
        End Function

        Public Sub Clear()
            Me.InternalClear()
            Me.NotifyPropChange(PropertyIds.Groups)
        End Sub

        Friend Sub InitBand(ByVal band As UltraGridBand, ByVal calledFromEndInit As Boolean)
            Me._band = band
            For i As Integer = 0 To Me.Count - 1
                Me(i).InitBand(band)
            Next
        End Sub

        Friend Sub InitializeFrom(ByVal source As GroupsCollection, ByVal propCat As PropertyCategories)
            For i As Integer = 0 To source.Count - 1
                Dim key As String = source(i).Key
                Dim group As UltraGridGroup = If(Me.Exists(key), Me(key), Me.Add(key))
                group.Hidden = source(i).Hidden
                group.Header.Caption = source(i).Header.Caption
            Next
        End Sub
    End Class

End Namespace
