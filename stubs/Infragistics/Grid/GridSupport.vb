' Stand-in for the control vendor's grid classes DropLocationInfo, GroupByColumnComparer, ColumnComparer, BandsSerializer, RowLayoutsCollection (Infragistics.Win.UltraWinGrid), which are not in the code base.
' Written from the callers in Infragistics' UltraWinGrid folder; only the members they use.
Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinGrid

    Public Class DropLocationInfo

    End Class

    Public NotInheritable Class GroupByColumnComparer

    End Class

    Public NotInheritable Class ColumnComparer

    End Class

    ''' <summary>The bands of a layout as loaded (from a saved layout), before they are matched to the bound bands.</summary>
    Public Class BandsSerializer
        Inherits Infragistics.Shared.SubObjectsCollectionBase

        Private _layout As UltraGridLayout

        Public Sub New(ByVal layout As UltraGridLayout)
            Me._layout = layout
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridBand
            Get
                Return DirectCast(Me.GetItem(index), UltraGridBand)
            End Get
        End Property

        Public Sub Add(ByVal band As UltraGridBand)
            Me.InternalAdd(band)
        End Sub

        Public Sub Clear()
            Me.InternalClear()
        End Sub

        ''' <summary>Gives the loaded bands (and so their columns) the layout.</summary>
        Friend Sub InitLayout(ByVal layout As UltraGridLayout, ByVal calledFromEndInit As Boolean)
            Me._layout = layout
            For i As Integer = 0 To Me.Count - 1
                Me(i).InitLayout(layout, calledFromEndInit)
            Next
        End Sub
    End Class

    Public Class RowLayoutsCollection
        Inherits Infragistics.Shared.KeyedSubObjectsCollectionBase

    End Class

End Namespace
