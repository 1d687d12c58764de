' Stand-in for the control vendor's layout engine (Infragistics.Win.Layout: LayoutManagerBase, FlowLayoutManager,
' GridBagLayoutManager, GridBagConstraint and the layout item types), which is not in the code base. Written
' from the callers in Infragistics (UltraFlowLayoutManager, UltraGridBagLayoutManager): a flow layout and a grid-bag
' layout that place items in a container rectangle.
Imports System.ComponentModel

Namespace Infragistics.Win.Layout

    Public Enum FlowLayoutAlignment
        Near
        Center
        Far
        Justify
    End Enum

    Public Enum LayoutPropertyIds
        OriginX
        OriginY
        SpanX
        SpanY
        WeightX
        WeightY
        Fill
        Anchor
        Insets
    End Enum

    Public Enum AnchorType
        Center
        Top
        TopRight
        Right
        BottomRight
        Bottom
        BottomLeft
        Left
        TopLeft
    End Enum

    Public Enum FillType
        None
        Horizontal
        Vertical
        Both
    End Enum

    ''' <summary>Something a layout manager places.</summary>
    Public Interface ILayoutItem
        ReadOnly Property PreferredSize() As Size
        ReadOnly Property MinimumSize() As Size
        ReadOnly Property IsVisible() As Boolean
    End Interface

    ''' <summary>A layout item that takes the bounds the layout managers' LayoutContainer(Rectangle) gives it.</summary>
    Public Interface IBoundsLayoutItem
        Inherits ILayoutItem
        Sub SetBounds(ByVal bounds As Rectangle)
    End Interface

    ''' <summary>The items of a layout with their constraints, in order.</summary>
    Public Class LayoutItemsCollection
        Implements IEnumerable

        Private ReadOnly _items As New List(Of ILayoutItem)()
        Private ReadOnly _constraints As New Dictionary(Of ILayoutItem, Object)()

        Public Sub Add(ByVal item As ILayoutItem, ByVal constraint As Object)
            If Not Me._items.Contains(item) Then Me._items.Add(item)
            Me._constraints(item) = constraint
        End Sub

        Public Sub Remove(ByVal item As ILayoutItem)
            Me._items.Remove(item)
            Me._constraints.Remove(item)
        End Sub

        Public Sub Clear()
            Me._items.Clear()
            Me._constraints.Clear()
        End Sub

        Public Function Contains(ByVal item As ILayoutItem) As Boolean
            Return Me._items.Contains(item)
        End Function

        Public Sub SetConstraint(ByVal item As ILayoutItem, ByVal constraint As Object)
            Me._constraints(item) = constraint
        End Sub

        Public Function GetConstraint(ByVal item As ILayoutItem) As Object
            Dim c As Object = Nothing
            Me._constraints.TryGetValue(item, c)
            Return c
        End Function

        Public ReadOnly Property Count() As Integer
            Get
                Return Me._items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As ILayoutItem
            Get
                Return Me._items(index)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Me._items.GetEnumerator()
        End Function
    End Class

    ''' <summary>Places its items inside a container rectangle.</summary>
    Public MustInherit Class LayoutManagerBase
        Private ReadOnly _items As New LayoutItemsCollection()

        Public ReadOnly Property LayoutItems() As LayoutItemsCollection
            Get
                Return Me._items
            End Get
        End Property

        Public MustOverride Sub LayoutContainer(ByVal containerRect As Rectangle)

        Protected Iterator Function VisibleItems() As IEnumerable(Of ILayoutItem)
            For Each item As ILayoutItem In Me._items
                If item.IsVisible Then Yield item
            Next
        End Function
    End Class

    ''' <summary>Flows items in rows (or columns when Vertical), wrapping at the container's edge.</summary>
    Public Class FlowLayoutManager
        Inherits LayoutManagerBase

        Public Vertical As Boolean
        Public HorizontalGap As Integer = 5
        Public VerticalGap As Integer = 5
        Public Alignment As FlowLayoutAlignment = FlowLayoutAlignment.Center
        Public WrapItems As Boolean = True

        Public Overrides Sub LayoutContainer(ByVal containerRect As Rectangle)
            ' Work in "main/cross" axes: main = across a line, cross = from line to line.
            Dim mainLength As Integer = If(Me.Vertical, containerRect.Height, containerRect.Width)
            Dim mainGap As Integer = If(Me.Vertical, Me.VerticalGap, Me.HorizontalGap)
            Dim crossGap As Integer = If(Me.Vertical, Me.HorizontalGap, Me.VerticalGap)
            Dim lines As New List(Of List(Of ILayoutItem))()
            Dim line As New List(Of ILayoutItem)()
            Dim used As Integer = mainGap
            For Each item As ILayoutItem In Me.VisibleItems()
                Dim m As Integer = Me.MainSize(item.PreferredSize)
                If Me.WrapItems AndAlso line.Count > 0 AndAlso used + m + mainGap > mainLength Then
                    lines.Add(line)
                    line = New List(Of ILayoutItem)()
                    used = mainGap
                End If
                line.Add(item)
                used += m + mainGap
            Next
            If line.Count > 0 Then lines.Add(line)

            Dim cross As Integer = crossGap
            For Each l As List(Of ILayoutItem) In lines
                Dim total As Integer = mainGap
                Dim thickness As Integer = 0
                For Each item As ILayoutItem In l
                    total += Me.MainSize(item.PreferredSize) + mainGap
                    thickness = Math.Max(thickness, Me.CrossSize(item.PreferredSize))
                Next
                Dim start As Integer = mainGap
                Dim extra As Integer = 0
                Select Case Me.Alignment
                    Case FlowLayoutAlignment.Center
                        start += Math.Max(0, (mainLength - total) \ 2)
                    Case FlowLayoutAlignment.Far
                        start += Math.Max(0, mainLength - total)
                    Case FlowLayoutAlignment.Justify
                        If l.Count > 1 Then extra = Math.Max(0, (mainLength - total) \ (l.Count - 1))
                End Select
                Dim pos As Integer = start
                For Each item As ILayoutItem In l
                    Dim s As Size = item.PreferredSize
                    Dim m As Integer = Me.MainSize(s)
                    If Me.Vertical Then
                        DirectCast(item, IBoundsLayoutItem).SetBounds(New Rectangle(containerRect.X + cross, containerRect.Y + pos, s.Width, s.Height))
                    Else
                        DirectCast(item, IBoundsLayoutItem).SetBounds(New Rectangle(containerRect.X + pos, containerRect.Y + cross, s.Width, s.Height))
                    End If
                    pos += m + mainGap + extra
                Next
                cross += thickness + crossGap
            Next
        End Sub

        Private Function MainSize(ByVal s As Size) As Integer
            Return If(Me.Vertical, s.Height, s.Width)
        End Function

        Private Function CrossSize(ByVal s As Size) As Integer
            Return If(Me.Vertical, s.Width, s.Height)
        End Function
    End Class

    ''' <summary>Where an item sits in a grid-bag layout: its cell, span, weights, fill and anchor.</summary>
    <TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Class GridBagConstraint
        Inherits Infragistics.Shared.SubObjectBase

        Private _originX As Integer = -1
        Private _originY As Integer = -1
        Private _spanX As Integer = 1
        Private _spanY As Integer = 1
        Private _weightX As Single
        Private _weightY As Single
        Private _fill As FillType = FillType.None
        Private _anchor As AnchorType = AnchorType.Center
        Private _insets As Padding = Padding.Empty

        Public Sub New()
        End Sub

        Public Sub New(ByVal originX As Integer, ByVal originY As Integer)
            Me._originX = originX
            Me._originY = originY
        End Sub

        Public Sub New(ByVal originX As Integer, ByVal originY As Integer, ByVal spanX As Integer, ByVal spanY As Integer)
            Me.New(originX, originY)
            Me._spanX = spanX
            Me._spanY = spanY
        End Sub

        <DefaultValue(-1)> _
        Public Property OriginX() As Integer
            Get
                Return Me._originX
            End Get
            Set(ByVal value As Integer)
                If value <> Me._originX Then Me._originX = value : Me.NotifyPropChange(LayoutPropertyIds.OriginX)
            End Set
        End Property

        <DefaultValue(-1)> _
        Public Property OriginY() As Integer
            Get
                Return Me._originY
            End Get
            Set(ByVal value As Integer)
                If value <> Me._originY Then Me._originY = value : Me.NotifyPropChange(LayoutPropertyIds.OriginY)
            End Set
        End Property

        <DefaultValue(1)> _
        Public Property SpanX() As Integer
            Get
                Return Me._spanX
            End Get
            Set(ByVal value As Integer)
                If value < 1 Then Throw New ArgumentOutOfRangeException("SpanX")
                If value <> Me._spanX Then Me._spanX = value : Me.NotifyPropChange(LayoutPropertyIds.SpanX)
            End Set
        End Property

        <DefaultValue(1)> _
        Public Property SpanY() As Integer
            Get
                Return Me._spanY
            End Get
            Set(ByVal value As Integer)
                If value < 1 Then Throw New ArgumentOutOfRangeException("SpanY")
                If value <> Me._spanY Then Me._spanY = value : Me.NotifyPropChange(LayoutPropertyIds.SpanY)
            End Set
        End Property

        <DefaultValue(0.0F)> _
        Public Property WeightX() As Single
            Get
                Return Me._weightX
            End Get
            Set(ByVal value As Single)
                If value <> Me._weightX Then Me._weightX = value : Me.NotifyPropChange(LayoutPropertyIds.WeightX)
            End Set
        End Property

        <DefaultValue(0.0F)> _
        Public Property WeightY() As Single
            Get
                Return Me._weightY
            End Get
            Set(ByVal value As Single)
                If value <> Me._weightY Then Me._weightY = value : Me.NotifyPropChange(LayoutPropertyIds.WeightY)
            End Set
        End Property

        <DefaultValue(FillType.None)> _
        Public Property Fill() As FillType
            Get
                Return Me._fill
            End Get
            Set(ByVal value As FillType)
                If value <> Me._fill Then Me._fill = value : Me.NotifyPropChange(LayoutPropertyIds.Fill)
            End Set
        End Property

        <DefaultValue(AnchorType.Center)> _
        Public Property Anchor() As AnchorType
            Get
                Return Me._anchor
            End Get
            Set(ByVal value As AnchorType)
                If value <> Me._anchor Then Me._anchor = value : Me.NotifyPropChange(LayoutPropertyIds.Anchor)
            End Set
        End Property

        Public Property Insets() As Padding
            Get
                Return Me._insets
            End Get
            Set(ByVal value As Padding)
                If value <> Me._insets Then Me._insets = value : Me.NotifyPropChange(LayoutPropertyIds.Insets)
            End Set
        End Property

        Public Function ShouldSerialize() As Boolean
            Return Me._originX <> -1 OrElse Me._originY <> -1 OrElse Me._spanX <> 1 OrElse Me._spanY <> 1 OrElse Me._weightX <> 0 OrElse Me._weightY <> 0 OrElse Me._fill <> FillType.None OrElse Me._anchor <> AnchorType.Center OrElse Me._insets <> Padding.Empty
        End Function

        Public Sub Reset()
            Me.OriginX = -1
            Me.OriginY = -1
            Me.SpanX = 1
            Me.SpanY = 1
            Me.WeightX = 0
            Me.WeightY = 0
            Me.Fill = FillType.None
            Me.Anchor = AnchorType.Center
            Me.Insets = Padding.Empty
        End Sub
    End Class

    ''' <summary>
    ''' Places items in the cells of a grid: each column is as wide as its widest item and each row as high as its
    ''' highest; room left over goes to columns and rows by weight (or to all when ExpandToFit is set).
    ''' </summary>
    Partial Public Class GridBagLayoutManager
        Inherits LayoutManagerBase

        Public ExpandToFitWidth As Boolean
        Public ExpandToFitHeight As Boolean

        Public Overrides Sub LayoutContainer(ByVal containerRect As Rectangle)
            Dim items As New List(Of ILayoutItem)(Me.VisibleItems())
            If items.Count = 0 Then Return
            Dim cells As New Dictionary(Of ILayoutItem, Rectangle)()
            Dim nextX As Integer = 0
            Dim cols As Integer = 0
            Dim rows As Integer = 0
            For Each item As ILayoutItem In items
                Dim c As GridBagConstraint = If(TryCast(Me.LayoutItems.GetConstraint(item), GridBagConstraint), New GridBagConstraint())
                Dim x As Integer = If(c.OriginX >= 0, c.OriginX, nextX)
                Dim y As Integer = If(c.OriginY >= 0, c.OriginY, 0)
                nextX = x + c.SpanX
                cells(item) = New Rectangle(x, y, c.SpanX, c.SpanY)
                cols = Math.Max(cols, x + c.SpanX)
                rows = Math.Max(rows, y + c.SpanY)
            Next

            Dim widths(cols - 1) As Integer
            Dim heights(rows - 1) As Integer
            Dim wx(cols - 1) As Single
            Dim wy(rows - 1) As Single
            For Each item As ILayoutItem In items
                Dim cell As Rectangle = cells(item)
                Dim c As GridBagConstraint = If(TryCast(Me.LayoutItems.GetConstraint(item), GridBagConstraint), New GridBagConstraint())
                Dim s As Size = item.PreferredSize
                Dim w As Integer = (s.Width + c.Insets.Horizontal + cell.Width - 1) \ cell.Width
                Dim h As Integer = (s.Height + c.Insets.Vertical + cell.Height - 1) \ cell.Height
                For i As Integer = cell.X To cell.Right - 1
                    widths(i) = Math.Max(widths(i), w)
                    wx(i) = Math.Max(wx(i), c.WeightX / cell.Width)
                Next
                For j As Integer = cell.Y To cell.Bottom - 1
                    heights(j) = Math.Max(heights(j), h)
                    wy(j) = Math.Max(wy(j), c.WeightY / cell.Height)
                Next
            Next
            GridBagLayoutManager.Distribute(widths, wx, containerRect.Width, Me.ExpandToFitWidth)
            GridBagLayoutManager.Distribute(heights, wy, containerRect.Height, Me.ExpandToFitHeight)

            For Each item As ILayoutItem In items
                Dim cell As Rectangle = cells(item)
                Dim c As GridBagConstraint = If(TryCast(Me.LayoutItems.GetConstraint(item), GridBagConstraint), New GridBagConstraint())
                Dim x As Integer = containerRect.X
                For i As Integer = 0 To cell.X - 1 : x += widths(i) : Next
                Dim y As Integer = containerRect.Y
                For j As Integer = 0 To cell.Y - 1 : y += heights(j) : Next
                Dim w As Integer = 0
                For i As Integer = cell.X To cell.Right - 1 : w += widths(i) : Next
                Dim h As Integer = 0
                For j As Integer = cell.Y To cell.Bottom - 1 : h += heights(j) : Next
                Dim area As New Rectangle(x + c.Insets.Left, y + c.Insets.Top, w - c.Insets.Horizontal, h - c.Insets.Vertical)
                Dim s As Size = item.PreferredSize
                If c.Fill = FillType.Horizontal OrElse c.Fill = FillType.Both Then s.Width = area.Width
                If c.Fill = FillType.Vertical OrElse c.Fill = FillType.Both Then s.Height = area.Height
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
                DirectCast(item, IBoundsLayoutItem).SetBounds(New Rectangle(ix, iy, s.Width, s.Height))
            Next
        End Sub

        Private Shared Sub Distribute(ByVal sizes As Integer(), ByVal weights As Single(), ByVal available As Integer, ByVal expandAll As Boolean)
            Dim total As Integer = 0
            For Each s As Integer In sizes : total += s : Next
            Dim extra As Integer = available - total
            If extra <= 0 Then Return
            Dim weightSum As Single = 0
            For Each w As Single In weights : weightSum += w : Next
            If weightSum <= 0 Then
                If Not expandAll Then Return
                For i As Integer = 0 To sizes.Length - 1
                    weights(i) = 1
                Next
                weightSum = sizes.Length
            End If
            For i As Integer = 0 To sizes.Length - 1
                sizes(i) += CInt(Math.Floor(extra * weights(i) / weightSum))
            Next
        End Sub
    End Class

End Namespace
