' Stand-in for the control vendor's ColScrollRegion (Infragistics.Win.UltraWinGrid), which is not in the code base: a
' vertical band of the grid's data area showing the columns from its scroll position across, with the origin and
' extent of each band in it. Written from the callers in Infragistics' UltraWinGrid folder; only the members they use.
Imports Infragistics.Shared
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinGrid

    Public Class ColScrollRegion
        Inherits ScrollRegionBase

        Friend Const HORIZONTAL_SCROLLBAR_SMALL_CHANGE As Integer = 20

        Private _position As Integer
        Private _exclusiveWidth As Integer

        Public Sub New()
        End Sub

        ''' <summary>How far the columns are scrolled to the left (in pixels).</summary>
        Public Property Position() As Integer
            Get
                Return Me._position
            End Get
            Set(ByVal value As Integer)
                value = Math.Max(0, value)
                If value <> Me._position Then
                    Me._position = value
                    ' The grid's element lays its headers and cells out again from the new position.
                    If Me.Layout IsNot Nothing Then Me.Layout.DirtyGridElement(False)
                    Me.Invalidate()
                End If
            End Set
        End Property

        ''' <summary>The headers the region shows: band zero's visible headers in order, each at its origin (in the grid,
        ''' from the region's origin).</summary>
        Friend ReadOnly Property VisibleHeaders() As VisibleHeadersCollection
            Get
                Dim result As New VisibleHeadersCollection()
                If Me.Layout Is Nothing OrElse Me.Layout.Bands.Count = 0 Then Return result
                Dim band As UltraGridBand = Me.Layout.Bands(0)
                Dim x As Integer = Me.Origin + Me.GetBandOrigin(band)
                Dim headers As HeadersCollection = band.OrderedHeaders
                Dim first As Boolean = True
                For i As Integer = 0 To headers.Count - 1
                    Dim header As HeaderBase = headers(i)
                    header.FirstItem = False
                    header.LastItem = False
                    If header.Hidden Then Continue For
                    ' The first header's origin and extent take in the row selectors.
                    header.SetOrigin(x)
                    header.FirstItem = first
                    first = False
                    result.InternalAdd(New VisibleHeader(header, x))
                    x += header.Extent
                Next
                If result.Count > 0 Then result(result.Count - 1).Header.LastItem = True
                Return result
            End Get
        End Property

        ''' <summary>The left of the band's rows: its parent band's origin plus the band's indentation.</summary>
        Friend Function GetBandOrigin(ByVal band As UltraGridBand) As Integer
            If band Is Nothing Then Return 0
            Return Me.GetBandOrigin(band.ParentBand) + If(band.ParentBand Is Nothing, 0, band.Indentation)
        End Function

        ''' <summary>The width of the band's rows: its row selectors and visible headers.</summary>
        Friend Function GetBandExtent(ByVal band As UltraGridBand) As Integer
            If band Is Nothing Then Return 0
            Dim width As Integer = band.RowSelectorExtent
            Dim headers As HeadersCollection = band.OrderedHeaders
            For i As Integer = 0 To headers.Count - 1
                If Not headers(i).Hidden Then width += headers(i).GetActualWidth(False)
            Next
            Return width
        End Function

        Friend ReadOnly Property IsExclusive() As Boolean
            Get
                Return Me.HasExclusiveItems
            End Get
        End Property

        Friend Sub UpdateExclusiveWidth(ByVal header As HeaderBase)
            Me.UpdateExclusiveWidth()
        End Sub

        Friend Sub UpdateExclusiveWidth()
            Me._exclusiveWidth = 0
            If Me.HasExclusiveItems Then
                For i As Integer = 0 To Me.ExclusiveItems.Count - 1
                    Me._exclusiveWidth += Me.ExclusiveItems(i).Extent
                Next
            End If
        End Sub

        Protected Overrides ReadOnly Property IsVerticalScrollbar() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>How far the columns can scroll: the width of band zero's rows (from its origin) less the region's.</summary>
        Private ReadOnly Property ScrollRange() As Integer
            Get
                If Me.Layout Is Nothing OrElse Me.Layout.Bands.Count = 0 Then Return 0
                Return Math.Max(0, Me.GetBandOrigin(Me.Layout.Bands(0)) + Me.GetBandExtent(Me.Layout.Bands(0)) - Me.Extent)
            End Get
        End Property

        ''' <summary>Gives the scroll bar its range: a position a pixel up to the scroll range, a page the region's width, at
        ''' the region's position.</summary>
        Protected Overrides Sub ResetScrollInfo()
            Me.ScrollBarInfo.Initialize(0, Me.ScrollRange, HORIZONTAL_SCROLLBAR_SMALL_CHANGE, Math.Max(1, Me.Extent))
            Me.ScrollBarInfo.Value = Math.Min(Me._position, Me.ScrollRange)
        End Sub

        ''' <summary>A scroll of the bar scrolls the columns to the bar's position; other scrolls (the keys') by a step or a
        ''' page.</summary>
        Friend Overrides Function OnScroll(ByVal scrollBar As Infragistics.Win.UltraWinScrollBar.ScrollBarInfo, ByVal scrollType As ScrollEventType, ByVal exitEditMode As Boolean, ByVal invalidateRegion As Boolean) As Boolean
            If scrollBar IsNot Nothing Then
                Me.Position = scrollBar.Value
                Return True
            End If
            Select Case scrollType
                Case ScrollEventType.SmallIncrement
                    Me.Position += HORIZONTAL_SCROLLBAR_SMALL_CHANGE
                Case ScrollEventType.SmallDecrement
                    Me.Position -= HORIZONTAL_SCROLLBAR_SMALL_CHANGE
                Case ScrollEventType.LargeIncrement
                    Me.Position += Math.Max(1, Me.Extent)
                Case ScrollEventType.LargeDecrement
                    Me.Position -= Math.Max(1, Me.Extent)
                Case ScrollEventType.First
                    Me.Position = 0
            End Select
            Return True
        End Function

        Friend Overrides Sub CheckIfSizeChanged()
        End Sub

        Friend Overrides Function WillScrollbarBeShown(ByVal assumeRowScrollbarsVisible As ScrollbarVisibility) As Boolean
            Return Me.ScrollRange > 0
        End Function

        ''' <summary>Keeps a position within the scroll range (columns that fit again are not left scrolled; the widths are
        ''' not asked for while unscrolled, before the columns are set up), and shows the scroll bar while it has a
        ''' rectangle (given by the data area), with its range as it is now.</summary>
        Friend Overrides Sub PositionScrollbar(ByVal resetScrollInfo As Boolean)
            If Me._position > 0 Then Me._position = Math.Min(Me._position, Me.ScrollRange)
            If Me.ScrollbarRect.IsEmpty OrElse Me.Layout Is Nothing Then Return
            Me.ShowScrollbar(True, True)
        End Sub

        Public Overrides ReadOnly Property IsActiveScrollRegion() As Boolean
            Get
                Return Me.Layout IsNot Nothing AndAlso Me.Layout.Grid IsNot Nothing AndAlso Me.Layout.Grid.ActiveColScrollRegion Is Me
            End Get
        End Property

        ''' <summary>The region's rectangle in the grid: the grid's height, from its origin across by its extent.</summary>
        Public Overrides ReadOnly Property Rect() As Rectangle
            Get
                Dim height As Integer = If(Me.Layout Is Nothing OrElse Me.Layout.Grid Is Nothing, 0, Me.Layout.Grid.ClientSize.Height)
                Return New Rectangle(Me.Origin, 0, Me.Extent, height)
            End Get
        End Property
    End Class

End Namespace
