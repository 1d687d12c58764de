' Stand-in for the control vendor's ScrollRegionsCollectionBase, RowScrollRegionsCollection and
' ColScrollRegionsCollection (Infragistics.Win.UltraWinGrid), which are not in the code base: the row (column) scroll
' regions of a layout, one at least, splitting the height (width) of the grid's data area between the visible ones.
' Written from the callers in Infragistics' UltraWinGrid folder; only the members they use.
Imports Infragistics.Shared
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinGrid

    Public MustInherit Class ScrollRegionsCollectionBase
        Inherits Infragistics.Shared.SubObjectsCollectionBase

        Private _layout As UltraGridLayout

        Protected Sub New(ByVal layout As UltraGridLayout)
            Me._layout = layout
        End Sub

        Public ReadOnly Property Layout() As UltraGridLayout
            Get
                Return Me._layout
            End Get
        End Property

        Friend Sub InitLayout(ByVal layout As UltraGridLayout)
            Me._layout = layout
        End Sub

        Protected MustOverride Function CreateRegion() As ScrollRegionBase

        ''' <summary>Adds the first region when there is none.</summary>
        Friend Sub InitFirstRegion()
            If Me.Count > 0 Then Return
            Dim region As ScrollRegionBase = Me.CreateRegion()
            region.InitCollection(Me)
            Me.InternalAdd(region)
        End Sub

        Friend ReadOnly Property FirstVisibleRegion() As ScrollRegionBase
            Get
                For i As Integer = 0 To Me.Count - 1
                    Dim r As ScrollRegionBase = DirectCast(Me.GetItem(i), ScrollRegionBase)
                    If Not r.Hidden Then Return r
                Next
                Return Nothing
            End Get
        End Property

        Friend ReadOnly Property LastVisibleRegion() As ScrollRegionBase
            Get
                For i As Integer = Me.Count - 1 To 0 Step -1
                    Dim r As ScrollRegionBase = DirectCast(Me.GetItem(i), ScrollRegionBase)
                    If Not r.Hidden Then Return r
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>The visible region after (before) the given one, Nothing past the last (first); from the ends when
        ''' region is Nothing.</summary>
        Friend Function GetNextVisibleRegion(ByVal region As ScrollRegionBase, ByVal wrap As Boolean) As ScrollRegionBase
            Dim start As Integer = If(region Is Nothing, -1, Me.IndexOf(region))
            For i As Integer = start + 1 To Me.Count - 1
                Dim r As ScrollRegionBase = DirectCast(Me.GetItem(i), ScrollRegionBase)
                If Not r.Hidden Then Return r
            Next
            Return Nothing
        End Function

        Friend Function GetPreviousVisibleRegion(ByVal region As ScrollRegionBase, ByVal wrap As Boolean) As ScrollRegionBase
            Dim start As Integer = If(region Is Nothing, Me.Count, Me.IndexOf(region))
            For i As Integer = start - 1 To 0 Step -1
                Dim r As ScrollRegionBase = DirectCast(Me.GetItem(i), ScrollRegionBase)
                If Not r.Hidden Then Return r
            Next
            Return Nothing
        End Function

        ''' <summary>Gives the visible regions equal shares of the length, one after the other from start.</summary>
        Friend Sub SplitLength(ByVal length As Integer, Optional ByVal start As Integer = 0)
            Dim visible As New List(Of ScrollRegionBase)()
            For i As Integer = 0 To Me.Count - 1
                Dim r As ScrollRegionBase = DirectCast(Me.GetItem(i), ScrollRegionBase)
                If Not r.Hidden Then visible.Add(r)
            Next
            If visible.Count = 0 Then Return
            Dim share As Integer = length \ visible.Count
            Dim origin As Integer = start
            For i As Integer = 0 To visible.Count - 1
                Dim extent As Integer = If(i = visible.Count - 1, start + length - origin, share)
                visible(i).SetOriginAndExtent(origin, extent)
                origin += extent
            Next
        End Sub

        Friend Sub CheckIfSizeChanged()
            For i As Integer = 0 To Me.Count - 1
                DirectCast(Me.GetItem(i), ScrollRegionBase).CheckIfSizeChanged()
            Next
        End Sub

        Public Function ShouldSerialize() As Boolean
            Return Me.Count > 1
        End Function

        ''' <summary>Keeps only the first region.</summary>
        Public Sub Reset()
            For i As Integer = Me.Count - 1 To 1 Step -1
                Me.InternalRemove(i)
            Next
        End Sub
    End Class

    Public Class RowScrollRegionsCollection
        Inherits ScrollRegionsCollectionBase

        Public Sub New(ByVal layout As UltraGridLayout)
            MyBase.New(layout)
        End Sub

        Protected Overrides Function CreateRegion() As ScrollRegionBase
            Return New RowScrollRegion()
        End Function

        Default Public ReadOnly Property Item(ByVal index As Integer) As RowScrollRegion
            Get
                Return DirectCast(Me.GetItem(index), RowScrollRegion)
            End Get
        End Property

        ''' <summary>Makes every region's visible rows again when they are next used.</summary>
        Friend Sub DirtyAllVisibleRows()
            Me.DirtyAllVisibleRows(False)
        End Sub

        ''' <summary>Makes every region's visible rows again; a region showing the first row keeps showing the first row
        ''' (the rows may have been sorted), the others (all when scrollToTop) go back to it.</summary>
        Friend Sub DirtyAllVisibleRows(ByVal scrollToTop As Boolean)
            For i As Integer = 0 To Me.Count - 1
                If scrollToTop OrElse Me(i).ScrollOffset = 0 Then Me(i).FirstRow = Nothing
                Me(i).SetDestroyVisibleRows()
            Next
        End Sub
    End Class

    Public Class ColScrollRegionsCollection
        Inherits ScrollRegionsCollectionBase

        Private _initializingMetrics As Boolean

        Public Sub New(ByVal layout As UltraGridLayout)
            MyBase.New(layout)
        End Sub

        Protected Overrides Function CreateRegion() As ScrollRegionBase
            Return New ColScrollRegion()
        End Function

        Default Public ReadOnly Property Item(ByVal index As Integer) As ColScrollRegion
            Get
                Return DirectCast(Me.GetItem(index), ColScrollRegion)
            End Get
        End Property

        Friend ReadOnly Property InitializingMetrics() As Boolean
            Get
                Return Me._initializingMetrics
            End Get
        End Property

        ''' <summary>Lays the regions out across the grid again (and scrolls them to the left when setScrollToBeginning).</summary>
        Friend Sub DirtyMetrics(ByVal setScrollToBeginning As Boolean)
            If setScrollToBeginning Then
                For i As Integer = 0 To Me.Count - 1
                    Me(i).Position = 0
                Next
            End If
            Me.InitializeMetrics()
        End Sub

        Friend Sub DirtyMetrics()
            Me.DirtyMetrics(False)
        End Sub

        Friend Sub InitializeMetrics()
            If Me._initializingMetrics Then Return
            Me._initializingMetrics = True
            Try
                Dim grid As UltraGridBase = If(Me.Layout Is Nothing, Nothing, Me.Layout.Grid)
                If grid IsNot Nothing Then
                    ' Across the grid's data area: the grid element inside its borders.
                    Dim area As Rectangle = grid.GridElement.RectInsideBorders
                    Me.SplitLength(area.Width, area.Left)
                End If
                For i As Integer = 0 To Me.Count - 1
                    Me(i).Invalidate()
                Next
            Finally
                Me._initializingMetrics = False
            End Try
        End Sub
    End Class

End Namespace
