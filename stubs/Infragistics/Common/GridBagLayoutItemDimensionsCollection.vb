' Stand-in for the control vendor's GridBagLayoutItemDimensionsCollection (Infragistics.Win.Layout), which is not in the code base.
' Written from the callers in Infragistics: the dimensions a grid-bag layout gave each of its items, and the offsets of its rows and columns.
Namespace Infragistics.Win.Layout

    Public Class GridBagLayoutItemDimensionsCollection
        Private ReadOnly _dims As New Hashtable()
        Private ReadOnly _columnDims As Integer()
        Private ReadOnly _rowDims As Integer()

        Public Sub New(ByVal columnDims As Integer(), ByVal rowDims As Integer())
            Me._columnDims = columnDims
            Me._rowDims = rowDims
        End Sub

        Public Sub Add(ByVal item As ILayoutItem, ByVal dimensions As GridBagLayoutItemDimensions)
            Me._dims(item) = dimensions
        End Sub

        Default Public ReadOnly Property Item(ByVal layoutItem As ILayoutItem) As GridBagLayoutItemDimensions
            Get
                Return DirectCast(Me._dims(layoutItem), GridBagLayoutItemDimensions)
            End Get
        End Property

        Public Function Exists(ByVal layoutItem As ILayoutItem) As Boolean
            Return Me._dims.ContainsKey(layoutItem)
        End Function

        ''' <summary>The left of each column of the layout, and the right of the last.</summary>
        Public ReadOnly Property ColumnDims() As Integer()
            Get
                Return Me._columnDims
            End Get
        End Property

        ''' <summary>The top of each row of the layout, and the bottom of the last.</summary>
        Public ReadOnly Property RowDims() As Integer()
            Get
                Return Me._rowDims
            End Get
        End Property
    End Class

End Namespace
