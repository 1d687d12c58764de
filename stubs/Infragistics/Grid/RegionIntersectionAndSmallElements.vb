' Stand-in for further grid elements of the control vendor (Infragistics.Win.UltraWinGrid): the intersection of a
' row and a column scroll region, card captions and label areas, the card area's scroll region, the data error
' icon, the swap and sort indicator and row summaries buttons, summary values and footers, special row
' separators, the row selector header and the row preview. Not in the code base; written from the callers in Infragistics'
' UltraWinGrid folder (each element is made by its parent with the parent's context). The intersection lays out the
' headers and rows of its row scroll region in its column scroll region.
Imports Infragistics.Shared
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinGrid

    Public Class RowColRegionIntersectionUIElement
        Inherits UIElement

        Private _rowScrollRegion As RowScrollRegion
        Private _colScrollRegion As ColScrollRegion

        Public Sub New(ByVal parent As UIElement, ByVal rowScrollRegion As RowScrollRegion, ByVal colScrollRegion As ColScrollRegion)
            MyBase.New(parent)
            Me._rowScrollRegion = rowScrollRegion
            Me._colScrollRegion = colScrollRegion
        End Sub

        Public ReadOnly Property RowScrollRegion() As RowScrollRegion
            Get
                Return Me._rowScrollRegion
            End Get
        End Property

        Public ReadOnly Property ColScrollRegion() As ColScrollRegion
            Get
                Return Me._colScrollRegion
            End Get
        End Property

        ''' <summary>The element's scroll regions are its contexts.</summary>
        Public Overrides Function GetContext(ByVal type As Type, ByVal checkParentElementContexts As Boolean) As Object
            If type.IsInstanceOfType(Me._rowScrollRegion) Then Return Me._rowScrollRegion
            If type.IsInstanceOfType(Me._colScrollRegion) Then Return Me._colScrollRegion
            Return MyBase.GetContext(type, checkParentElementContexts)
        End Function

        ''' <summary>For each row the row scroll region shows, from its top: the band's headers when the visible row has
        ''' them (BandHeadersUIElement), then the row's element (made by the row, kept for the same row), both from the
        ''' band's origin in the column scroll region across the band's extent.</summary>
        Protected Overrides Sub PositionChildElements()
            Dim oldElements As UIElementsCollection = Me.childElementsCollection
            Me.childElementsCollection = Nothing
            Dim rsr As RowScrollRegion = Me._rowScrollRegion
            Dim csr As ColScrollRegion = Me._colScrollRegion
            If rsr IsNot Nothing AndAlso csr IsNot Nothing AndAlso rsr.Layout IsNot Nothing Then
                Dim area As Rectangle = Me.Rect
                Dim rows As VisibleRowsCollection = rsr.VisibleRows
                For i As Integer = 0 To rows.Count - 1
                    Dim vr As VisibleRow = rows(i)
                    Dim gridRow As UltraGridRow = vr.Row
                    Dim band As UltraGridBand = vr.Band
                    If gridRow Is Nothing OrElse band Is Nothing Then Continue For
                    Dim left As Integer = csr.Origin + csr.GetBandOrigin(band) - csr.Position
                    Dim width As Integer = csr.GetBandExtent(band)
                    If vr.HasHeader Then
                        ' The band's header is the headers element's context.
                        Dim headersElement As BandHeadersUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(BandHeadersUIElement), True, band.Header), BandHeadersUIElement)
                        If headersElement Is Nothing Then headersElement = New BandHeadersUIElement(Me)
                        headersElement.InitializeBand(band, False, gridRow.ParentCollection, gridRow.ParentRow)
                        headersElement.Rect = New Rectangle(left, rsr.Origin + vr.GetTop(), width, band.GetTotalHeaderHeight())
                        Me.ChildElements.Add(headersElement)
                    End If
                    Dim rowElement As UIElement = Nothing
                    If oldElements IsNot Nothing Then
                        For Each old As UIElement In oldElements
                            If gridRow.IsUIElementCompatible(Me, old) AndAlso gridRow.HasSameContext(Me, old) Then
                                rowElement = old
                                Exit For
                            End If
                        Next
                        If rowElement IsNot Nothing Then oldElements.Remove(rowElement)
                    End If
                    If rowElement Is Nothing Then rowElement = gridRow.CreateRowUIElement(Me)
                    If rowElement Is Nothing Then Continue For
                    gridRow.InitializeUIElement(rowElement)
                    Dim rowRect As New Rectangle(left, rsr.Origin + vr.GetTopOfRow(False), width, gridRow.BaseHeight)
                    gridRow.AdjustUIElementRect(rowRect)
                    If Not rowRect.IntersectsWith(area) Then
                        rowElement.Dispose()
                        Continue For
                    End If
                    rowElement.Rect = rowRect
                    Me.ChildElements.Add(rowElement)
                Next
            End If
            If oldElements IsNot Nothing Then oldElements.DisposeElements()
        End Sub

        ''' <summary>Draws its rows and headers clipped to the intersection.</summary>
        Protected Overrides ReadOnly Property ClipChildren() As Boolean
            Get
                Return True
            End Get
        End Property
    End Class

    Public Class CardCaptionUIElement
        Inherits UIElement
        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class

    Public Class CardLabelAreaUIElement
        Inherits UIElement
        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class

    Public Class CardAreaScrollRegionUIElement
        Inherits UIElement
        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class

    Public Class DataErrorIconUIElement
        Inherits UIElement
        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class

    Public Class SwapButtonUIElement
        Inherits UIElement
        Friend Const SWAP_DROPDOWN_BUTTON_WIDTH As Integer = 13
        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class

    Public Class SortIndicatorUIElement
        Inherits UIElement
        Friend Const SORTIND_WIDTH As Integer = 12
        Private _ascending As Boolean

        Public Sub New(ByVal parent As UIElement, ByVal ascending As Boolean)
            MyBase.New(parent)
            Me._ascending = ascending
        End Sub

        Friend Sub InitAscending(ByVal ascending As Boolean)
            Me._ascending = ascending
        End Sub

        Public ReadOnly Property Ascending() As Boolean
            Get
                Return Me._ascending
            End Get
        End Property

        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            ' A small triangle: point up for ascending, down for descending.
            Dim r As Rectangle = Me.RectInsideBorders
            Dim cx As Integer = r.X + r.Width \ 2
            Dim cy As Integer = r.Y + r.Height \ 2
            Dim pts As Point() = If(Me._ascending, _
                New Point() {New Point(cx - 4, cy + 2), New Point(cx + 4, cy + 2), New Point(cx, cy - 3)}, _
                New Point() {New Point(cx - 4, cy - 2), New Point(cx + 4, cy - 2), New Point(cx, cy + 3)})
            Using b As New SolidBrush(SystemColors.ControlDark)
                drawParams.Graphics.FillPolygon(b, pts)
            End Using
        End Sub
    End Class

    Public Class RowSummariesButtonUIElement
        Inherits UIElement
        Friend Const ROW_SUMMARIES_BUTTON_WIDTH As Integer = 13
        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class

    Public Class SummaryValueUIElement
        Inherits UIElement
        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class

    Public Class SummaryFooterUIElement
        Inherits UIElement
        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class

    Public Class SummaryFooterCaptionUIElement
        Inherits UIElement
        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class

    Public Class SpecialRowSeparatorUIElement
        Inherits UIElement
        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class

    Public Class RowSelectorHeaderUIElement
        Inherits HeaderUIElementBase
        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent, False, False)
        End Sub
    End Class

    Public Class RowAutoPreviewUIElement
        Inherits UIElement
        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class

End Namespace
