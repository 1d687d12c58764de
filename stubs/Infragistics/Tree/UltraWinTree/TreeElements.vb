' Stand-in for the control vendor's tree elements and helpers (Infragistics.Win.UltraWinTree) that UltraTree's files
' build on: the node, node area, header area and scroll bar elements, the scroll bar holder, the visible-nodes
' manager, the event manager, the column metrics and the column drag manager. Written from those callers; only the
' members they use. Compiled with the Tree family.
Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinScrollBar

Namespace Infragistics.Win

    Public Enum ScrollBarType
        Horizontal
        Vertical
    End Enum

End Namespace

Namespace Infragistics.Win.UltraWinScrollBar

    Partial Public Class ScrollBarUIElement

        ''' <summary>Binds the element to other scroll info (Nothing keeps the current one) and lays it out again.</summary>
        Friend Sub Reset(ByVal scrollBarInfo As ScrollBarInfo)
            If scrollBarInfo IsNot Nothing Then Me.ScrollBarInfo = scrollBarInfo
            Me.DirtyChildElements()
        End Sub

    End Class

End Namespace

Namespace Infragistics.Win.UltraWinTree

    ''' <summary>The visible columns of a column set, in order.</summary>
    Public Class VisibleColumnsCollection
        Inherits List(Of UltraTreeNodeColumn)
    End Class

    ''' <summary>Tests of the keyboard state the tree asks about.</summary>
    Friend NotInheritable Class TreeUtils
        Private Sub New()
        End Sub

        Friend Shared ReadOnly Property IsControlKeyDown() As Boolean
            Get
                Return (Control.ModifierKeys And Keys.Control) = Keys.Control
            End Get
        End Property
    End Class

    ''' <summary>The defaults a column falls back on when nothing sets a value.</summary>
    Friend NotInheritable Class ColumnSettingsUltimateDefaults
        Private Sub New()
        End Sub

        Friend Shared ReadOnly ColumnHeaderImageSize As Size = New Size(16, 16)
    End Class

    ''' <summary>The sizes of a column's header: default size, paddings and the sort indicator.</summary>
    Friend Class HeaderMetrics
        Friend Const minimumColumnWidth As Integer = 8
        Private ReadOnly _column As UltraTreeNodeColumn

        Friend Sub New(ByVal column As UltraTreeNodeColumn)
            Me._column = column
        End Sub

        Friend ReadOnly ImagePadding As Size = New Size(2, 2)
        Friend ReadOnly TextPadding As Size = New Size(3, 2)
        Friend ReadOnly SortIndicatorSize As Size = New Size(9, 5)
        Friend ReadOnly SortIndicatorPadding As Size = New Size(3, 0)

        ''' <summary>The header's text on one line in the tree's font, with padding.</summary>
        Friend ReadOnly Property DefaultHeaderSize() As Size
            Get
                Dim tree As UltraTree = Me._column.Control
                Dim font As Font = If(tree IsNot Nothing, tree.Font, Control.DefaultFont)
                Dim textSize As Size = TextRenderer.MeasureText(Me._column.Text, font)
                Return New Size(Math.Max(minimumColumnWidth, textSize.Width + 2 * Me.TextPadding.Width), textSize.Height + 2 * Me.TextPadding.Height)
            End Get
        End Property

        Friend Function GetHeaderSize(ByVal width As Integer) As Size
            Return New Size(width, Me.DefaultHeaderSize.Height)
        End Function
    End Class

    ''' <summary>The sizes of a column's cells.</summary>
    Friend Class CellMetrics
        Private ReadOnly _column As UltraTreeNodeColumn

        Friend Sub New(ByVal column As UltraTreeNodeColumn)
            Me._column = column
        End Sub

        Friend ReadOnly Property CellTextHeight() As Integer
            Get
                Dim tree As UltraTree = Me._column.Control
                Return If(tree IsNot Nothing, tree.Font, Control.DefaultFont).Height + 2
            End Get
        End Property
    End Class

    ''' <summary>A column's header and cell metrics.</summary>
    Friend Class ColumnMetrics
        Friend ReadOnly HeaderMetrics As HeaderMetrics
        Friend ReadOnly CellMetrics As CellMetrics

        Friend Sub New(ByVal column As UltraTreeNodeColumn)
            Me.HeaderMetrics = New HeaderMetrics(column)
            Me.CellMetrics = New CellMetrics(column)
        End Sub
    End Class

    Partial Public Class UltraTreeNodeColumn
        Private _metrics As ColumnMetrics

        Friend ReadOnly Property Metrics() As ColumnMetrics
            Get
                If Me._metrics Is Nothing Then Me._metrics = New ColumnMetrics(Me)
                Return Me._metrics
            End Get
        End Property
    End Class

    Partial Public Class TreeEventManager
        Inherits EventManagerBase

        Private ReadOnly _tree As UltraTree

        Public Sub New(ByVal tree As UltraTree)
            MyBase.New([Enum].GetValues(GetType(TreeEventIds)).Length)
            Me._tree = tree
        End Sub

        Public Overloads Function InProgress(ByVal eventId As TreeEventIds) As Boolean
            Return MyBase.InProgress(CInt(eventId))
        End Function

        Public Overloads Function IsEnabled(ByVal eventId As TreeEventIds) As Boolean
            Return MyBase.IsEnabled(CInt(eventId))
        End Function

        Public Overloads Sub SetEnabled(ByVal eventId As TreeEventIds, ByVal enabled As Boolean)
            MyBase.SetEnabled(CInt(eventId), enabled)
        End Sub

        ''' <summary>An event may be raised when it is enabled and not already being raised.</summary>
        Public Function CanFireEvent(ByVal eventId As TreeEventIds) As Boolean
            Return Me.IsEnabled(eventId) AndAlso Not Me.InProgress(eventId)
        End Function

        Public Overloads Sub IncrementInProgress(ByVal eventId As TreeEventIds)
            MyBase.IncrementInProgress(CInt(eventId))
        End Sub

        Public Overloads Sub DecrementInProgress(ByVal eventId As TreeEventIds)
            MyBase.DecrementInProgress(CInt(eventId))
        End Sub
    End Class

    Partial Friend Class VisibleNodesManager
        Friend IsDirty As Boolean
        Friend IsScrollSizeDirty As Boolean
    End Class

    ''' <summary>The tree's vertical (nodes) and horizontal (pixels) scroll bars and where they sit.</summary>
    Partial Public Class ScrollbarControl
        Private ReadOnly _tree As UltraTree
        Private ReadOnly _vertical As ScrollBarInfo
        Private ReadOnly _horizontal As ScrollBarInfo
        Private _showVertical As Boolean
        Private _showHorizontal As Boolean

        Friend Sub New(ByVal tree As UltraTree)
            Me._tree = tree
            Me._vertical = New ScrollBarInfo(tree, Orientation.Vertical, Nothing)
            Me._horizontal = New ScrollBarInfo(tree, Orientation.Horizontal, Nothing)
            AddHandler Me._vertical.Scroll, AddressOf Me.OnVerticalScroll
            AddHandler Me._horizontal.Scroll, AddressOf Me.OnHorizontalScroll
        End Sub

        Friend ReadOnly Property VerticalScroll() As ScrollBarInfo
            Get
                Return Me._vertical
            End Get
        End Property

        Friend ReadOnly Property HorizontalScroll() As ScrollBarInfo
            Get
                Return Me._horizontal
            End Get
        End Property

        Friend Function IsShown(ByVal scrollBar As ScrollBarType) As Boolean
            If scrollBar = ScrollBarType.Vertical Then Return Me._showVertical
            Return Me._showHorizontal
        End Function

        Friend Sub Show(ByVal scrollBar As ScrollBarType, ByVal show As Boolean)
            If scrollBar = ScrollBarType.Vertical Then Me._showVertical = show Else Me._showHorizontal = show
        End Sub

        Friend ReadOnly Property VScrollRect() As Rectangle
            Get
                If Not Me._showVertical Then Return Rectangle.Empty
                Dim client As Rectangle = Me._tree.ClientRectangle
                Dim height As Integer = client.Height - If(Me._showHorizontal, SystemInformation.HorizontalScrollBarHeight, 0)
                Return New Rectangle(client.Right - SystemInformation.VerticalScrollBarWidth, client.Top, SystemInformation.VerticalScrollBarWidth, height)
            End Get
        End Property

        Friend ReadOnly Property HScrollRect() As Rectangle
            Get
                If Not Me._showHorizontal Then Return Rectangle.Empty
                Dim client As Rectangle = Me._tree.ClientRectangle
                Dim width As Integer = client.Width - If(Me._showVertical, SystemInformation.VerticalScrollBarWidth, 0)
                Return New Rectangle(client.Left, client.Bottom - SystemInformation.HorizontalScrollBarHeight, width, SystemInformation.HorizontalScrollBarHeight)
            End Get
        End Property

        Friend ReadOnly Property ShowIntersectionElement() As Boolean
            Get
                Return Me._showVertical AndAlso Me._showHorizontal
            End Get
        End Property

        Friend ReadOnly Property IntersectionElementRect() As Rectangle
            Get
                Return New Rectangle(Me.VScrollRect.Left, Me.HScrollRect.Top, Me.VScrollRect.Width, Me.HScrollRect.Height)
            End Get
        End Property

        Friend Property HScrollPosition() As Integer
            Get
                Return Me._horizontal.Value
            End Get
            Set(ByVal value As Integer)
                Me._horizontal.Value = value
            End Set
        End Property

        ''' <summary>A vertical scroll makes the node at the new position the top node.</summary>
        Friend Sub OnVerticalScroll(ByVal sender As Object, ByVal e As ScrollEventArgs)
            Dim nodes As List(Of UltraTreeNode) = Me._tree.VisibleNodesArray
            If e.NewValue >= 0 AndAlso e.NewValue < nodes.Count Then Me._tree.TopNode = nodes(e.NewValue)
            Me._tree.FireEvent(TreeEventIds.Scroll, New TreeScrollEventArgs(e))
        End Sub

        Friend Sub OnHorizontalScroll(ByVal sender As Object, ByVal e As ScrollEventArgs)
            Me._tree.DirtyChildElements()
        End Sub
    End Class

    ''' <summary>
    ''' The element of one node, indented by level: the node's expansion sign when it has child nodes, and its
    ''' selectable area (its text, highlighted when selected, and, under a column set, its cells at the columns' places).
    ''' </summary>
    Public Class TreeNodeUIElement
        Inherits UIElement

        Private ReadOnly _node As UltraTreeNode

        Public Sub New(ByVal parent As UIElement, ByVal node As UltraTreeNode)
            MyBase.New(parent)
            Me._node = node
            Me.PrimaryContext = node
            node.UIElement = Me
        End Sub

        Protected Overrides Sub PositionChildElements()
            Me.ChildElements.Clear()
            Dim tree As UltraTree = Me._node.Control
            If tree Is Nothing Then Return
            Dim x As Integer = Me.Rect.Left + 2 + Me._node.Level * tree.Indent
            If Me._node.HasExpansionIndicator Then
                Dim sign As New ExpansionIndicatorUIElement(Me)
                Dim size As Integer = ExpansionIndicatorUIElement.PreferredIndicatorSize
                sign.Rect = New Rectangle(x, Me.Rect.Top + (Me.Rect.Height - size) \ 2, size, size)
                Me.ChildElements.Add(sign)
            End If
            x += 12
            Dim area As New NodeSelectableAreaUIElement(Me, Me._node)
            area.Rect = New Rectangle(x, Me.Rect.Top, Math.Max(0, Me.Rect.Right - x), Me.Rect.Height)
            Me.ChildElements.Add(area)
        End Sub

        Public ReadOnly Property Node() As UltraTreeNode
            Get
                Return Me._node
            End Get
        End Property
    End Class

    ''' <summary>The expansion sign of a node: it shows the node's expanded state, and a click on it toggles it.</summary>
    Public Class ExpansionIndicatorUIElement
        Inherits Infragistics.Win.ExpansionIndicatorUIElement

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

        Private ReadOnly Property Node() As UltraTreeNode
            Get
                Return TryCast(Me.GetContext(GetType(UltraTreeNode), True), UltraTreeNode)
            End Get
        End Property

        Public Overrides ReadOnly Property IsOpen() As Boolean
            Get
                Return Me.Node IsNot Nothing AndAlso Me.Node.Expanded
            End Get
        End Property

        Protected Overrides Sub Toggle()
            If Me.Node IsNot Nothing Then Me.Node.Expanded = Not Me.Node.Expanded
        End Sub
    End Class

    Partial Public Class NodeSelectableAreaUIElement
        Private ReadOnly _node As UltraTreeNode

        Public Sub New(ByVal parent As UIElement, ByVal node As UltraTreeNode)
            MyBase.New(parent)
            Me._node = node
            Me.PrimaryContext = node
        End Sub

        Public ReadOnly Property Node() As UltraTreeNode
            Get
                Return Me._node
            End Get
        End Property

        ''' <summary>The width the node's text takes; under a column set the cells follow it.</summary>
        Private ReadOnly Property TextWidth() As Integer
            Get
                If Me._node.DisplayColumnSetResolved Is Nothing Then Return Me.Rect.Width
                Return Math.Max(60, 120 - Me._node.Level * Me._node.Control.Indent)
            End Get
        End Property

        ''' <summary>Under a column set, a cell a visible column, side by side after the text's place.</summary>
        Protected Overrides Sub PositionChildElements()
            Me.ChildElements.Clear()
            Dim columnSet As UltraTreeColumnSet = Me._node.DisplayColumnSetResolved
            If columnSet Is Nothing Then Return
            Dim cellX As Integer = Me.Rect.Left + 120
            For Each column As UltraTreeNodeColumn In columnSet.VisibleColumns
                Dim width As Integer = column.Metrics.HeaderMetrics.DefaultHeaderSize.Width + 40
                Dim cell As New UltraTreeNodeCellUIElement(Me, column)
                cell.Rect = New Rectangle(cellX, Me.Rect.Top, width, Me.Rect.Height)
                Me.ChildElements.Add(cell)
                cellX += width
            Next
        End Sub

        ''' <summary>The node's text, highlighted when the node is selected.</summary>
        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            Dim tree As UltraTree = Me._node.Control
            If tree Is Nothing Then Return
            Dim g As Graphics = drawParams.Graphics
            Dim textRect As New Rectangle(Me.Rect.Left, Me.Rect.Top, Me.TextWidth, Me.Rect.Height)
            Dim textColor As Color = SystemColors.ControlText
            If Me._node.Selected AndAlso Not (tree.HideSelection AndAlso Not tree.ContainsFocus) Then
                g.FillRectangle(SystemBrushes.Highlight, textRect)
                textColor = SystemColors.HighlightText
            End If
            TextRenderer.DrawText(g, Me._node.Text, tree.Font, textRect, textColor, TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
            If Me._node.IsActive AndAlso tree.ContainsFocus Then ControlPaint.DrawFocusRectangle(g, textRect)
        End Sub

        ''' <summary>A left button press makes the node the active one and selects it.</summary>
        Protected Overrides Function OnMouseDown(ByVal e As MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            Dim tree As UltraTree = Me._node.Control
            If e.Button <> MouseButtons.Left OrElse tree Is Nothing Then Return False
            tree.ActiveNode = Me._node
            CType(tree, ISelectionManager).SelectItem(Me._node, True)
            Return True
        End Function
    End Class

    Partial Public Class ColumnHeaderAreaUIElement
        Private _columnSet As UltraTreeColumnSet

        Public Sub New(ByVal parent As UIElement, ByVal columnSet As UltraTreeColumnSet)
            MyBase.New(parent)
            Me.Initialize(columnSet)
        End Sub

        Friend Sub Initialize(ByVal columnSet As UltraTreeColumnSet)
            Me._columnSet = columnSet
            Me.PrimaryContext = columnSet
        End Sub

        Public ReadOnly Property ColumnSet() As UltraTreeColumnSet
            Get
                Return Me._columnSet
            End Get
        End Property

        ''' <summary>The headers of the visible columns, side by side after the node text's place.</summary>
        Protected Overrides Sub PositionChildElements()
            Me.ChildElements.Clear()
            If Me._columnSet Is Nothing Then Return
            Dim x As Integer = Me.Rect.Left + 2 + 12 + 120
            For Each column As UltraTreeNodeColumn In Me._columnSet.VisibleColumns
                Dim width As Integer = column.Metrics.HeaderMetrics.DefaultHeaderSize.Width + 40
                Dim header As New UltraTreeNodeColumnHeaderUIElement(Me, column)
                header.Rect = New Rectangle(x, Me.Rect.Top, width, Me.Rect.Height)
                Me.ChildElements.Add(header)
                x += width
            Next
        End Sub
    End Class

    ''' <summary>The area the node elements are laid out in: one row a visible node, from the top node down.</summary>
    Public Class NodeClientAreaUIElement
        Inherits UIElement

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

        Protected Overrides Sub PositionChildElements()
            Dim tree As UltraTree = TryCast(Me.Control, UltraTree)
            Me.ChildElements.Clear()
            If tree Is Nothing Then Return
            Dim rowHeight As Integer = tree.Font.Height + 4
            Dim y As Integer = Me.Rect.Top
            Dim node As UltraTreeNode = tree.TopNode
            While node IsNot Nothing AndAlso y < Me.Rect.Bottom
                ' The first node of a column set's nodes shows the columns' headers above it.
                If node.DisplaysHeaderArea Then
                    Dim headerArea As New ColumnHeaderAreaUIElement(Me, node.DisplayColumnSetResolved)
                    headerArea.Rect = New Rectangle(Me.Rect.Left + node.Level * tree.Indent, y, Me.Rect.Width, rowHeight)
                    Me.ChildElements.Add(headerArea)
                    y += rowHeight
                End If
                Dim element As New TreeNodeUIElement(Me, node)
                element.Rect = New Rectangle(Me.Rect.Left, y, Me.Rect.Width, rowHeight)
                Me.ChildElements.Add(element)
                y += rowHeight
                node = node.NextVisibleNode
            End While
            ' A node cut off at the bottom is not shown: the bar scrolls it into view.
            tree.ShowScrollBar(ScrollBarType.Vertical, node IsNot Nothing OrElse y > Me.Rect.Bottom OrElse tree.TopNode IsNot tree.Nodes(0))
            ' The bar's range: one value a visible node, a page the nodes shown whole, the top node's index its value.
            Dim scroll As ScrollBarInfo = tree.ScrollbarControl.VerticalScroll
            Dim whole As Integer = 0
            For Each element As UIElement In Me.ChildElements
                If TypeOf element Is TreeNodeUIElement AndAlso element.Rect.Bottom <= Me.Rect.Bottom Then whole += 1
            Next
            scroll.Maximum = Math.Max(0, tree.VisibleNodesArray.Count - 1)
            scroll.LargeChange = Math.Max(1, whole)
            If tree.TopNode IsNot Nothing Then scroll.Value = Math.Max(0, tree.TopNode.VisibleIndex)
        End Sub
    End Class

    ''' <summary>The square where the two scroll bars meet.</summary>
    Public Class ScrollbarIntersectionUIElement
        Inherits UIElement

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            appearance.BackColor = SystemColors.Control
            requestedProps = requestedProps And Not AppearancePropFlags.BackColor
        End Sub
    End Class

    ''' <summary>The tree's horizontal scroll bar element.</summary>
    Public Class HorizontalScrollbarUIElement
        Inherits ScrollBarUIElement

        Private owningTree As UltraTree

        Friend Sub New(ByVal parent As UIElement, ByVal scrollInfo As ScrollBarInfo)
            MyBase.New(parent, scrollInfo)
        End Sub

        Friend Sub initialize(ByVal tree As UltraTree)
            Me.owningTree = tree
            Me.PrimaryContext = tree
        End Sub

        Public ReadOnly Property UltraTree() As UltraTree
            Get
                Return Me.owningTree
            End Get
        End Property

        Friend Sub ResetScrollInfo()
            Me.Reset(Nothing)
        End Sub
    End Class

    Partial Friend Class UltraTreeNodeColumnDragManager
        Private ReadOnly _column As UltraTreeNodeColumn
        Private ReadOnly _dragType As DragType

        Friend Sub New(ByVal column As UltraTreeNodeColumn, ByVal dragType As DragType)
            Me._column = column
            Me._dragType = dragType
        End Sub

        Friend ReadOnly Property Control() As UltraTree
            Get
                Return Me._column.Control
            End Get
        End Property

        ''' <summary>The cursor's offset from the top left of the first dragged element.</summary>
        Friend Function GetMouseOffSet(ByVal elements As UIElement(), ByVal cursorPos As Point) As Point
            If elements Is Nothing OrElse elements.Length = 0 Then Return Point.Empty
            Return New Point(cursorPos.X - elements(0).Rect.X, cursorPos.Y - elements(0).Rect.Y)
        End Function
    End Class

    Partial Public Class UltraTree

        Partial Protected Class TreeAccessibleObject
            Public Sub New(ByVal tree As UltraTree)
                MyBase.New(tree)
                Me.owningTree = tree
            End Sub
        End Class

        Private ReadOnly Property ITreeDesignInfo_ForceSpanResizeMode() As Boolean Implements Infragistics.Win.UltraWinTree.Design.ITreeDesignInfo.ForceSpanResizeMode
            Get
                Return Me.forceSpanResizeMode
            End Get
        End Property

        Private ReadOnly Property ITreeDesignInfo_PreventColumnOverlap() As Boolean Implements Infragistics.Win.UltraWinTree.Design.ITreeDesignInfo.PreventColumnOverlap
            Get
                Return Me.preventColumnOverlap
            End Get
        End Property

        Private Function IScrollableControl_IsScrollShown(ByVal scrollBar As ScrollBarType) As Boolean Implements IScrollableControl.IsScrollShown
            Return Me.IsScrollShown(scrollBar)
        End Function

    End Class

End Namespace
