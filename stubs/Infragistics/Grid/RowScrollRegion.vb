' Stand-in for the control vendor's RowScrollRegion (Infragistics.Win.UltraWinGrid), which is not in the code base: a
' horizontal band of the grid's data area showing rows from its first row down, each as a visible row (with its
' band's header above it where the band changes), and scrolling them. Written from the callers in Infragistics' UltraWinGrid
' folder; only the members they use.
Imports Infragistics.Shared
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinGrid

    Public Class RowScrollRegion
        Inherits ScrollRegionBase

        Private _visibleRows As VisibleRowsCollection
        Private _firstRow As UltraGridRow
        Private _visibleRowsDirty As Boolean = True
        Private _scrollOffset As Integer

        Public Sub New()
        End Sub

        ''' <summary>The rows the region shows, made again from its first row when dirty.</summary>
        Friend ReadOnly Property VisibleRows() As VisibleRowsCollection
            Get
                If Me._visibleRows Is Nothing Then Me._visibleRows = New VisibleRowsCollection(Me)
                If Me._visibleRowsDirty Then Me.RegenerateVisibleRows()
                Return Me._visibleRows
            End Get
        End Property

        ''' <summary>The row at the top of the region (the first visible row when not set or no longer valid).</summary>
        Public Property FirstRow() As UltraGridRow
            Get
                If Me._firstRow IsNot Nothing AndAlso (Not Me._firstRow.IsStillValid OrElse Me._firstRow.HiddenResolved) Then Me._firstRow = Nothing
                If Me._firstRow Is Nothing AndAlso Me.Layout IsNot Nothing Then Me._firstRow = Me.Layout.Rows.GetFirstVisibleRow()
                Return Me._firstRow
            End Get
            Set(ByVal value As UltraGridRow)
                If value IsNot Me._firstRow Then
                    Me._firstRow = value
                    Me.SetDestroyVisibleRows()
                    ' The grid's element lays its rows (and the scroll bar) out again from the new first row.
                    If Me.Layout IsNot Nothing AndAlso Me.Layout.Grid IsNot Nothing Then Me.Layout.Grid.GridElement.DirtyChildElements(True)
                End If
            End Set
        End Property

        ''' <summary>How far the rows are scrolled from the top (in rows).</summary>
        Friend ReadOnly Property ScrollOffset() As Integer
            Get
                Return Me._scrollOffset
            End Get
        End Property

        Friend Sub SetDestroyVisibleRows()
            Me._visibleRowsDirty = True
            Me.Invalidate()
        End Sub

        ''' <summary>Fills the region with rows from its first row down (in the order rows are shown) until it is full;
        ''' a band header goes above each row whose band differs from the row before it.</summary>
        Friend Sub RegenerateVisibleRows()
            Me._visibleRowsDirty = False
            If Me._visibleRows Is Nothing Then Me._visibleRows = New VisibleRowsCollection(Me)
            Me._visibleRows.InternalClear()
            If Me.Layout Is Nothing Then Return
            Dim height As Integer = If(Me.Extent > 0, Me.Extent, Integer.MaxValue)
            Dim top As Integer = 0
            Dim lastBand As UltraGridBand = Nothing
            Dim row As UltraGridRow = Me.FirstRow
            Dim index As Integer = 0
            Dim first As UltraGridRow = Me.Layout.Rows.GetFirstVisibleRow()
            Dim r As UltraGridRow = first
            Me._scrollOffset = 0
            While r IsNot Nothing AndAlso r IsNot row
                Me._scrollOffset += 1
                r = r.GetNextVisibleRow()
            End While
            While row IsNot Nothing AndAlso top < height
                Dim vr As VisibleRow = Me._visibleRows.VisibleRowFromCache
                vr.Initialize(row, Me._visibleRows.GetAssociatedVisibleRow(row.ParentRow))
                vr.HasHeader = row.Band IsNot lastBand AndAlso row.Band.ColHeadersVisible
                vr.SetTop(top)
                Me._visibleRows.InternalAdd(vr)
                top += vr.GetTotalHeight(True)
                lastBand = row.Band
                row = row.GetNextVisibleRow()
                index += 1
            End While
        End Sub

        ''' <summary>The first shown row of the band (any band when Nothing); fully shown ones only when fullyVisible.</summary>
        Friend Function GetFirstVisibleRow(ByVal band As UltraGridBand, ByVal byCell As Boolean, ByVal fullyVisible As Boolean) As UltraGridRow
            For Each vr As VisibleRow In Me.VisibleRows
                If (band Is Nothing OrElse vr.Band Is band) AndAlso (Not fullyVisible OrElse Me.IsRowFullyVisible(ScrollbarVisibility.Check, vr)) Then Return vr.Row
            Next
            Return Nothing
        End Function

        ''' <summary>The last shown row of the band (any band when Nothing); fully shown ones only when fullyVisible.</summary>
        Friend Function GetLastVisibleRow(ByVal band As UltraGridBand, ByVal byCell As Boolean, ByVal fullyVisible As Boolean) As UltraGridRow
            Dim result As UltraGridRow = Nothing
            For Each vr As VisibleRow In Me.VisibleRows
                If (band Is Nothing OrElse vr.Band Is band) AndAlso (Not fullyVisible OrElse Me.IsRowFullyVisible(ScrollbarVisibility.Check, vr)) Then result = vr.Row
            Next
            Return result
        End Function

        Friend Function GetFirstVisibleRow() As UltraGridRow
            Dim rows As VisibleRowsCollection = Me.VisibleRows
            Return If(rows.Count = 0, Nothing, rows(0).Row)
        End Function

        Friend Function GetLastVisibleRow() As UltraGridRow
            Dim rows As VisibleRowsCollection = Me.VisibleRows
            Return If(rows.Count = 0, Nothing, rows(rows.Count - 1).Row)
        End Function

        ''' <summary>True when the row shows in the region with all of its height.</summary>
        Friend Function IsRowFullyVisible(ByVal colScrollbarVisibility As ScrollbarVisibility, ByVal visibleRow As VisibleRow) As Boolean
            Return visibleRow IsNot Nothing AndAlso visibleRow.GetTop() + visibleRow.GetTotalHeight(False) <= Me.Extent
        End Function

        Friend ReadOnly Property IsFirstScrollableRowVisible() As Boolean
            Get
                Return Me._scrollOffset = 0
            End Get
        End Property

        Friend ReadOnly Property IsLastScrollableRowVisible() As Boolean
            Get
                Dim last As UltraGridRow = Me.GetLastVisibleRow()
                Return last Is Nothing OrElse last.GetNextVisibleRow() Is Nothing
            End Get
        End Property

        ''' <summary>Scrolls so that the row shows (making it the first row when it is above or below the region).</summary>
        Public Sub ScrollRowIntoView(ByVal row As UltraGridRow)
            ' A region not laid out yet has no height to scroll in.
            If row Is Nothing OrElse Me.Extent <= 0 Then Return
            Dim rows As VisibleRowsCollection = Me.VisibleRows
            Dim vr As VisibleRow = rows.GetAssociatedVisibleRow(row)
            If vr IsNot Nothing AndAlso Me.IsRowFullyVisible(ScrollbarVisibility.Check, vr) Then Return
            ' A row below the view comes in at its bottom: the first row shown is as many rows above it as fit in full.
            Dim below As UltraGridRow = Me.FirstRow
            While below IsNot Nothing AndAlso below IsNot row
                below = below.GetNextVisibleRow()
            End While
            Me.FirstRow = If(below Is Nothing, row, StepVisibleRows(row, Me.FullyVisibleRowCount() - 1, False))
        End Sub

        ''' <summary>The rows the region shows in full.</summary>
        Private Function FullyVisibleRowCount() As Integer
            Dim shown As Integer = 0
            For Each vr As VisibleRow In Me.VisibleRows
                If Me.IsRowFullyVisible(ScrollbarVisibility.Check, vr) Then shown += 1
            Next
            Return shown
        End Function

        ''' <summary>The visible row count rows below the row, or above it when Not down (the last or first row when there
        ''' are fewer).</summary>
        Friend Shared Function StepVisibleRows(ByVal row As UltraGridRow, ByVal count As Integer, ByVal down As Boolean) As UltraGridRow
            For i As Integer = 1 To count
                Dim other As UltraGridRow = If(row Is Nothing, Nothing, row.GetNextVisibleRelative(down, False, False))
                If other Is Nothing Then Exit For
                row = other
            Next
            Return row
        End Function

        Friend Sub ScrollRowIntoView(ByVal row As UltraGridRow, ByVal scrollToTop As Boolean, ByVal force As Boolean)
            Me.ScrollRowIntoView(row)
        End Sub

        ''' <summary>Scrolls a row or a page up or down, or to the first or last row.</summary>
        Friend Sub KybdScroll(ByVal scrollType As ScrollEventType)
            Dim first As UltraGridRow = Me.FirstRow
            If first Is Nothing Then Return
            Select Case scrollType
                Case ScrollEventType.SmallIncrement
                    Dim [next] As UltraGridRow = first.GetNextVisibleRow()
                    If [next] IsNot Nothing Then Me.FirstRow = [next]
                Case ScrollEventType.SmallDecrement
                    Dim prev As UltraGridRow = first.GetPrevVisibleRow()
                    If prev IsNot Nothing Then Me.FirstRow = prev
                Case ScrollEventType.LargeIncrement
                    Dim last As UltraGridRow = Me.GetLastVisibleRow()
                    If last IsNot Nothing AndAlso last IsNot first Then Me.FirstRow = last
                Case ScrollEventType.LargeDecrement
                    Me.FirstRow = StepVisibleRows(first, Math.Max(1, Me.VisibleRows.Count - 1), False)
                Case ScrollEventType.First
                    Me.FirstRow = Me.Layout.Rows.GetFirstVisibleRow()
            End Select
        End Sub

        ''' <summary>The item selection pivots on in this region (the grid's active row).</summary>
        Friend Function GetPivotItem() As GridItemBase
            Return If(Me.Layout Is Nothing OrElse Me.Layout.Grid Is Nothing, Nothing, Me.Layout.Grid.ActiveRow)
        End Function

        Friend Function AreRowsSelectionCompatible(ByVal row1 As UltraGridRow, ByVal row2 As UltraGridRow) As Boolean
            Return row1 IsNot Nothing AndAlso row2 IsNot Nothing AndAlso row1.Band Is row2.Band
        End Function

        Protected Overrides ReadOnly Property IsVerticalScrollbar() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>Gives the scroll bar its range: a position a row, a page the rows shown in full, at the first row shown.</summary>
        Protected Overrides Sub ResetScrollInfo()
            Dim total As Integer = If(Me.Layout Is Nothing, 0, Me.Layout.Rows.ScrollCount)
            Dim shown As Integer = Math.Max(1, Math.Min(Me.FullyVisibleRowCount(), total))
            Me.ScrollBarInfo.Initialize(0, Math.Max(0, total - shown), 1, shown)
            Me.ScrollBarInfo.Value = Math.Min(Me._scrollOffset, Math.Max(0, total - shown))
        End Sub

        ''' <summary>A scroll of the bar makes the row at the bar's position the first row shown; other scrolls (the keys')
        ''' scroll by a row or a page.</summary>
        Friend Overrides Function OnScroll(ByVal scrollBar As Infragistics.Win.UltraWinScrollBar.ScrollBarInfo, ByVal scrollType As ScrollEventType, ByVal exitEditMode As Boolean, ByVal invalidateRegion As Boolean) As Boolean
            If scrollBar Is Nothing Then
                Me.KybdScroll(scrollType)
            ElseIf scrollType <> ScrollEventType.EndScroll AndAlso Me.Layout IsNot Nothing Then
                Me.FirstRow = Me.Layout.Rows.GetRowAtScrollIndex(scrollBar.Value)
            End If
            Return True
        End Function

        Friend Overrides Sub CheckIfSizeChanged()
            Me.SetDestroyVisibleRows()
        End Sub

        ''' <summary>A region of another height shows other rows.</summary>
        Friend Overrides Sub SetOriginAndExtent(ByVal origin As Integer, ByVal extent As Integer)
            If extent <> Me.Extent Then Me._visibleRowsDirty = True
            MyBase.SetOriginAndExtent(origin, extent)
        End Sub

        Friend Overrides Function WillScrollbarBeShown(ByVal assumeRowScrollbarsVisible As ScrollbarVisibility) As Boolean
            Return Not Me.IsFirstScrollableRowVisible OrElse Not Me.IsLastScrollableRowVisible
        End Function

        ''' <summary>Shows the scroll bar while it has a rectangle (given by the data area), with its range as it is now.</summary>
        Friend Overrides Sub PositionScrollbar(ByVal resetScrollInfo As Boolean)
            If Me.ScrollbarRect.IsEmpty OrElse Me.Layout Is Nothing Then Return
            Me.ShowScrollbar(True, True)
        End Sub

        Public Overrides ReadOnly Property IsActiveScrollRegion() As Boolean
            Get
                Return Me.Layout IsNot Nothing AndAlso Me.Layout.Grid IsNot Nothing AndAlso Me.Layout.Grid.ActiveRowScrollRegion Is Me
            End Get
        End Property

        ''' <summary>The region's rectangle in the grid: the grid's width, from its origin down by its extent.</summary>
        Public Overrides ReadOnly Property Rect() As Rectangle
            Get
                Dim width As Integer = If(Me.Layout Is Nothing OrElse Me.Layout.Grid Is Nothing, 0, Me.Layout.Grid.ClientSize.Width)
                Return New Rectangle(0, Me.Origin, width, Me.Extent)
            End Get
        End Property
    End Class

End Namespace
