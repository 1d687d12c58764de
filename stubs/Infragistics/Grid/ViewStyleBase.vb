' Stand-in for the control vendor's grid class ViewStyleBase (Infragistics.Win.UltraWinGrid), which is not in the code base.
' Written from the callers in Infragistics' UltraWinGrid folder; only the members they use.
Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinGrid

    Public MustInherit Class ViewStyleBase

        Private ReadOnly _layout As UltraGridLayout

        Protected Friend Sub New(ByVal layout As UltraGridLayout)
            Me._layout = layout
        End Sub

        Friend ReadOnly Property Layout() As UltraGridLayout
            Get
                Return Me._layout
            End Get
        End Property

        Friend Overridable ReadOnly Property IsOutlookGroupBy() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>The height of the fixed headers above the scrolling rows (none in this view style).</summary>
        Friend Function GetFixedHeaderHeight(ByVal includeSpacing As Boolean) As Integer
            Return 0
        End Function

        Friend Function GetFixedHeaderHeight() As Integer
            Return Me.GetFixedHeaderHeight(True)
        End Function

        ''' <summary>Adds the band's visible headers to the region's headers; True when one was added.</summary>
        Friend Function AddBandHeaders(ByVal csr As ColScrollRegion, ByVal band As UltraGridBand) As Boolean
            Dim added As Boolean = False
            Dim headers As HeadersCollection = band.OrderedHeaders
            For i As Integer = 0 To headers.Count - 1
                If Not headers(i).Hidden Then added = True
            Next
            Return added
        End Function

        Friend Sub SetNextCrossBandSibling(ByRef context As VisibleRowFetchRowContext, ByVal visibleRow As VisibleRow)
        End Sub

        Friend Sub SetExclusiveMetrics(ByVal header As HeaderBase, ByVal extent As Integer)
        End Sub

        ''' <summary>The last row shown under the row: its last visible descendant when expanded, else the row.</summary>
        Friend Function GetLastDescendantRow(ByVal row As UltraGridRow) As UltraGridRow
            While row IsNot Nothing AndAlso row.IsExpanded
                Dim last As UltraGridRow = row.GetChild(ChildRow.Last)
                If last Is Nothing Then Exit While
                row = last
            End While
            Return row
        End Function

        Friend Overridable Function ShouldApplySpecialRowFiltersCode() As Boolean
            Return False
        End Function

        Friend Overridable Sub OnAfterRowListCreated_ProcessBand(ByVal band As UltraGridBand)
        End Sub


        Friend Overridable ReadOnly Property IsMultiBandDisplay() As Boolean
            Get
                Return False
            End Get
        End Property

        Friend Overridable Function IsLastRow(ByVal row As UltraGridRow) As Boolean
            Return False
        End Function

        Friend Overridable ReadOnly Property LastRow() As UltraGridRow
            Get
                Return Nothing
            End Get
        End Property

        Friend Overridable Function RecreateHeaderList(ByVal csr As ColScrollRegion) As Boolean
            Return False
        End Function

        Protected Overridable Sub OrientVisibleRowForward(ByRef context As VisibleRowFetchRowContext, ByVal visibleRow As VisibleRow)
        End Sub

        Friend Overridable ReadOnly Property HasMultiRowTiers() As Boolean
            Get
                Return False
            End Get
        End Property

        Friend Overridable Sub FitColumnsToWidth()
        End Sub

        Protected Overridable Sub OrientVisibleRowBackward(ByRef context As VisibleRowFetchRowContext, ByVal visibleRow As VisibleRow)
        End Sub

        Friend Overridable Sub AdjustDescendantBandOrigins(ByVal band As UltraGridBand, ByVal adjustment As Integer)
        End Sub

        Friend Overridable Sub AdjustBandOrigin(ByVal band As UltraGridBand, ByVal priorBand As UltraGridBand, ByRef origin As Integer)
        End Sub

        Friend Overridable Sub AdjustExclusiveMetrics(ByVal csr As ColScrollRegion, ByVal header As HeaderBase, ByVal priorHeader As HeaderBase)
        End Sub

        Friend Overridable Sub GetFixedHeaderBands(ByVal visibleRows As VisibleRowsCollection, ByVal headerBands() As UltraGridBand, ByRef headerBandCount As Integer)
        End Sub

        Friend Overridable ReadOnly Property SupportsFixedRows() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overridable Function CalculateRowSpecialFlags(ByVal visibleRow As VisibleRow, ByVal lastVisibleRow As VisibleRow) As ViewStyleSpecialFlags
            Return Nothing
        End Function

        Friend Overridable ReadOnly Property HasFixedHeaders() As Boolean
            Get
                Return False
            End Get
        End Property

        Friend lastVisibleRowHadHeaders As VisibleRow

    End Class

    ''' <summary>The single band view style: the rows of band zero only.</summary>
    Friend Class ViewStyleSingle
        Inherits ViewStyleBase

        Friend Sub New(ByVal layout As UltraGridLayout)
            MyBase.New(layout)
        End Sub
    End Class

    ''' <summary>The outlook group-by view style (rows grouped under group-by rows), multi band.</summary>
    Friend Class ViewStyleOutlookGroupBy
        Inherits ViewStyleVertical

        Friend Sub New(ByVal layout As UltraGridLayout)
            MyBase.New(layout)
        End Sub

        Friend Overrides ReadOnly Property IsOutlookGroupBy() As Boolean
            Get
                Return True
            End Get
        End Property
    End Class

    ''' <summary>The outlook group-by view style for a single band.</summary>
    Friend Class ViewStyleOutlookGroupBySingle
        Inherits ViewStyleSingle

        Friend Sub New(ByVal layout As UltraGridLayout)
            MyBase.New(layout)
        End Sub

        Friend Overrides ReadOnly Property IsOutlookGroupBy() As Boolean
            Get
                Return True
            End Get
        End Property
    End Class

End Namespace
