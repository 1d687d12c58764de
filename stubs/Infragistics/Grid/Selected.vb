' Stand-in for the control vendor's Selected, SelectedRowsCollection and SelectedCellsCollection
' (Infragistics.Win.UltraWinGrid), which are not in the code base: the rows, cells and columns a grid has selected.
' Written from the callers in Infragistics' UltraWinGrid folder; only the members they use.
Imports Infragistics.Shared
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinGrid

    Public Class Selected
        Inherits Infragistics.Shared.SubObjectBase

        Private ReadOnly _rows As New SelectedRowsCollection()
        Private ReadOnly _cells As New SelectedCellsCollection()
        Private ReadOnly _columns As New ArrayList()

        Public ReadOnly Property Rows() As SelectedRowsCollection
            Get
                Return Me._rows
            End Get
        End Property

        Public ReadOnly Property Cells() As SelectedCellsCollection
            Get
                Return Me._cells
            End Get
        End Property

        ''' <summary>The selected column headers.</summary>
        Public ReadOnly Property Columns() As ArrayList
            Get
                Return Me._columns
            End Get
        End Property
    End Class

    Public Class SelectedRowsCollection
        Inherits Infragistics.Shared.SubObjectsCollectionBase

        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridRow
            Get
                Return DirectCast(Me.GetItem(index), UltraGridRow)
            End Get
        End Property

        Public Sub Add(ByVal row As UltraGridRow)
            If Not Me.Contains(row) Then Me.InternalAdd(row)
        End Sub

        Public Sub Remove(ByVal row As UltraGridRow)
            If Me.Contains(row) Then Me.InternalRemove(row)
        End Sub

        Public Sub Clear()
            Me.InternalClear()
        End Sub

        Public Function ToArray() As UltraGridRow()
            Dim a(Me.Count - 1) As UltraGridRow
            Me.CopyTo(a, 0)
            Return a
        End Function
    End Class

    Public Class SelectedCellsCollection
        Inherits Infragistics.Shared.SubObjectsCollectionBase

        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridCell
            Get
                Return DirectCast(Me.GetItem(index), UltraGridCell)
            End Get
        End Property

        Public Sub Add(ByVal cell As UltraGridCell)
            If Not Me.Contains(cell) Then Me.InternalAdd(cell)
        End Sub

        Public Sub Remove(ByVal cell As UltraGridCell)
            If Me.Contains(cell) Then Me.InternalRemove(cell)
        End Sub

        Public Sub Clear()
            Me.InternalClear()
        End Sub

        Public Function ToArray() As UltraGridCell()
            Dim a(Me.Count - 1) As UltraGridCell
            Me.CopyTo(a, 0)
            Return a
        End Function
    End Class

End Namespace
