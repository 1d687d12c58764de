' Stand-in part of the control vendor's GridBagLayoutManager (Infragistics.Win.Layout; the rest is
' stubs/Infragistics/Layout.vb): laying out into an ILayoutContainer (which positions the items), the preferred and
' minimum sizes of the layout, the cell each item got, and the widths and heights of the last layout's columns and
' rows. Constraints are GridBagConstraint or IGridBagConstraint. Written from the callers in Infragistics.
Namespace Infragistics.Win.Layout

    Partial Public Class GridBagLayoutManager

        Private _columnWidths As Integer() = New Integer() {}
        Private _rowHeights As Integer() = New Integer() {}
        Private _layoutMode As GridBagLayoutMode = GridBagLayoutMode.Default

        Public Property LayoutMode() As GridBagLayoutMode
            Get
                Return Me._layoutMode
            End Get
            Set(ByVal value As GridBagLayoutMode)
                Me._layoutMode = value
            End Set
        End Property

        ''' <summary>The widths of the columns of the last layout.</summary>
        Public ReadOnly Property ColumnWidths() As Integer()
            Get
                Return Me._columnWidths
            End Get
        End Property

        ''' <summary>The heights of the rows of the last layout.</summary>
        Public ReadOnly Property RowHeights() As Integer()
            Get
                Return Me._rowHeights
            End Get
        End Property

        Private Structure Cell
            Public X, Y, SpanX, SpanY As Integer
            Public WeightX, WeightY As Single
            Public Fill As FillType
            Public Anchor As AnchorType
            Public Insets As Padding
        End Structure

        Private Function CellOf(ByVal item As ILayoutItem, ByRef nextX As Integer) As Cell
            Dim c As New Cell()
            Dim constraint As Object = Me.LayoutItems.GetConstraint(item)
            Dim igb As IGridBagConstraint = TryCast(constraint, IGridBagConstraint)
            Dim gb As GridBagConstraint = TryCast(constraint, GridBagConstraint)
            If igb IsNot Nothing Then
                c.X = igb.OriginX : c.Y = igb.OriginY : c.SpanX = igb.SpanX : c.SpanY = igb.SpanY
                c.WeightX = igb.WeightX : c.WeightY = igb.WeightY : c.Fill = igb.Fill : c.Anchor = igb.Anchor
                If igb.Insets IsNot Nothing Then c.Insets = New Padding(igb.Insets.Left, igb.Insets.Top, igb.Insets.Right, igb.Insets.Bottom)
            Else
                If gb Is Nothing Then gb = New GridBagConstraint()
                c.X = gb.OriginX : c.Y = gb.OriginY : c.SpanX = gb.SpanX : c.SpanY = gb.SpanY
                c.WeightX = gb.WeightX : c.WeightY = gb.WeightY : c.Fill = gb.Fill : c.Anchor = gb.Anchor : c.Insets = gb.Insets
            End If
            c.SpanX = Math.Max(1, c.SpanX)
            c.SpanY = Math.Max(1, c.SpanY)
            If c.X < 0 Then c.X = nextX
            If c.Y < 0 Then c.Y = 0
            nextX = c.X + c.SpanX
            Return c
        End Function

        ''' <summary>The cells of the visible items and the widths and heights of the columns and rows (from the
        ''' items' preferred or minimum sizes), spread over size when it is given.</summary>
        Private Function Measure(ByVal useMinimum As Boolean, ByVal size As Size, ByVal distribute As Boolean, ByRef widths As Integer(), ByRef heights As Integer()) As Dictionary(Of ILayoutItem, Cell)
            Dim cells As New Dictionary(Of ILayoutItem, Cell)()
            Dim nextX As Integer = 0
            Dim cols As Integer = 0
            Dim rows As Integer = 0
            For Each item As ILayoutItem In Me.VisibleItems()
                Dim c As Cell = Me.CellOf(item, nextX)
                cells(item) = c
                cols = Math.Max(cols, c.X + c.SpanX)
                rows = Math.Max(rows, c.Y + c.SpanY)
            Next
            widths = New Integer(cols - 1) {}
            heights = New Integer(rows - 1) {}
            Dim wx(Math.Max(0, cols - 1)) As Single
            Dim wy(Math.Max(0, rows - 1)) As Single
            For Each pair As KeyValuePair(Of ILayoutItem, Cell) In cells
                Dim c As Cell = pair.Value
                Dim s As Size = If(useMinimum, pair.Key.MinimumSize, pair.Key.PreferredSize)
                Dim w As Integer = (s.Width + c.Insets.Horizontal + c.SpanX - 1) \ c.SpanX
                Dim h As Integer = (s.Height + c.Insets.Vertical + c.SpanY - 1) \ c.SpanY
                For i As Integer = c.X To c.X + c.SpanX - 1
                    widths(i) = Math.Max(widths(i), w)
                    wx(i) = Math.Max(wx(i), c.WeightX / c.SpanX)
                Next
                For j As Integer = c.Y To c.Y + c.SpanY - 1
                    heights(j) = Math.Max(heights(j), h)
                    wy(j) = Math.Max(wy(j), c.WeightY / c.SpanY)
                Next
            Next
            If distribute Then
                Spread(widths, wx, size.Width, Me.ExpandToFitWidth)
                Spread(heights, wy, size.Height, Me.ExpandToFitHeight)
            End If
            Return cells
        End Function

        Private Shared Sub Spread(ByVal sizes As Integer(), ByVal weights As Single(), ByVal available As Integer, ByVal expandAll As Boolean)
            If sizes.Length = 0 Then Return
            Dim total As Integer = 0
            For Each s As Integer In sizes : total += s : Next
            Dim extra As Integer = available - total
            If extra <= 0 Then Return
            Dim weightSum As Single = 0
            For i As Integer = 0 To sizes.Length - 1 : weightSum += weights(i) : Next
            If weightSum <= 0 Then
                If Not expandAll Then Return
                For i As Integer = 0 To sizes.Length - 1 : weights(i) = 1 : Next
                weightSum = sizes.Length
            End If
            Dim given As Integer = 0
            For i As Integer = 0 To sizes.Length - 1
                Dim add As Integer = CInt(Math.Floor(extra * weights(i) / weightSum))
                sizes(i) += add
                given += add
            Next
            sizes(sizes.Length - 1) += extra - given
        End Sub

        Private Shared Function Sum(ByVal sizes As Integer(), ByVal first As Integer, ByVal count As Integer) As Integer
            Dim total As Integer = 0
            For i As Integer = first To Math.Min(sizes.Length, first + count) - 1 : total += sizes(i) : Next
            Return total
        End Function

        ''' <summary>The area of the cell's items: its columns and rows from the container's top left.</summary>
        Private Shared Function ItemBounds(ByVal item As ILayoutItem, ByVal c As Cell, ByVal origin As Point, ByVal widths As Integer(), ByVal heights As Integer()) As Rectangle
            Dim x As Integer = origin.X + Sum(widths, 0, c.X)
            Dim y As Integer = origin.Y + Sum(heights, 0, c.Y)
            Dim area As New Rectangle(x + c.Insets.Left, y + c.Insets.Top, Sum(widths, c.X, c.SpanX) - c.Insets.Horizontal, Sum(heights, c.Y, c.SpanY) - c.Insets.Vertical)
            If c.Fill = FillType.Both OrElse (c.Fill = FillType.Horizontal AndAlso c.Fill = FillType.Vertical) Then Return area
            Dim s As Size = item.PreferredSize
            If c.Fill = FillType.Horizontal Then s.Width = area.Width
            If c.Fill = FillType.Vertical Then s.Height = area.Height
            s.Width = Math.Min(s.Width, area.Width)
            s.Height = Math.Min(s.Height, area.Height)
            Dim ix As Integer = area.X + (area.Width - s.Width) \ 2
            Dim iy As Integer = area.Y + (area.Height - s.Height) \ 2
            Select Case c.Anchor
                Case AnchorType.Left, AnchorType.TopLeft, AnchorType.BottomLeft : ix = area.X
                Case AnchorType.Right, AnchorType.TopRight, AnchorType.BottomRight : ix = area.Right - s.Width
            End Select
            Select Case c.Anchor
                Case AnchorType.Top, AnchorType.TopLeft, AnchorType.TopRight : iy = area.Y
                Case AnchorType.Bottom, AnchorType.BottomLeft, AnchorType.BottomRight : iy = area.Bottom - s.Height
            End Select
            Return New Rectangle(ix, iy, s.Width, s.Height)
        End Function

        ''' <summary>Lays the items out in the container's bounds; the container puts each item where it goes.</summary>
        Public Overloads Sub LayoutContainer(ByVal container As ILayoutContainer, ByVal containerContext As Object)
            Dim bounds As Rectangle = container.GetBounds(containerContext)
            Dim widths As Integer() = Nothing
            Dim heights As Integer() = Nothing
            Dim cells As Dictionary(Of ILayoutItem, Cell) = Me.Measure(False, bounds.Size, True, widths, heights)
            Me._columnWidths = widths
            Me._rowHeights = heights
            For Each pair As KeyValuePair(Of ILayoutItem, Cell) In cells
                container.PositionItem(pair.Key, ItemBounds(pair.Key, pair.Value, bounds.Location, widths, heights), containerContext)
            Next
        End Sub

        Public Function CalculatePreferredSize(ByVal container As ILayoutContainer, ByVal containerContext As Object) As Size
            Dim widths As Integer() = Nothing
            Dim heights As Integer() = Nothing
            Me.Measure(False, Size.Empty, False, widths, heights)
            Return New Size(Sum(widths, 0, widths.Length), Sum(heights, 0, heights.Length))
        End Function

        Public Function CalculateMinimumSize(ByVal container As ILayoutContainer, ByVal containerContext As Object) As Size
            Dim widths As Integer() = Nothing
            Dim heights As Integer() = Nothing
            Me.Measure(True, Size.Empty, False, widths, heights)
            Return New Size(Sum(widths, 0, widths.Length), Sum(heights, 0, heights.Length))
        End Function

        ''' <summary>Where each item goes when laid out in the container (without positioning them).</summary>
        Public Function GetLayoutItemDimensions(ByVal container As ILayoutContainer, ByVal containerContext As Object) As GridBagLayoutItemDimensionsCollection
            Dim bounds As Rectangle = container.GetBounds(containerContext)
            Dim widths As Integer() = Nothing
            Dim heights As Integer() = Nothing
            Dim cells As Dictionary(Of ILayoutItem, Cell) = Me.Measure(False, bounds.Size, True, widths, heights)
            Dim colDims(widths.Length) As Integer
            For i As Integer = 0 To widths.Length - 1 : colDims(i + 1) = colDims(i) + widths(i) : Next
            Dim rowDims(heights.Length) As Integer
            For j As Integer = 0 To heights.Length - 1 : rowDims(j + 1) = rowDims(j) + heights(j) : Next
            Dim result As New GridBagLayoutItemDimensionsCollection(colDims, rowDims)
            For Each pair As KeyValuePair(Of ILayoutItem, Cell) In cells
                Dim c As Cell = pair.Value
                result.Add(pair.Key, New GridBagLayoutItemDimensions(c.X, c.Y, c.SpanX, c.SpanY, ItemBounds(pair.Key, c, bounds.Location, widths, heights)))
            Next
            Return result
        End Function
    End Class

End Namespace
