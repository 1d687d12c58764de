' Stand-in for the members of the control vendor's UltraTree (Infragistics.Win.UltraWinTree) that UltraTree's own
' files (UltraTree.vb and UltraTree.*.vb) do not hold: its selection manager, initialization and image
' list. Written from the tree's callers; compiled with the Tree family.
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinTree

    Partial Public Class UltraTree


#Region "Initialization"

        Public Sub New()
            Me.visibleNodesManager = New VisibleNodesManager()
            Me.imagePadding = DEFAULT_IMAGE_PADDING
            Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)
        End Sub

        ''' <summary>True between BeginInit and EndInit.</summary>
        Friend ReadOnly Property Initializing() As Boolean
            Get
                Return Me._initializing
            End Get
        End Property

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
            Me._initializing = True
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            Me._initializing = False
            Me.DirtyChildElements()
        End Sub

#End Region

#Region "ImageList"

        ''' <summary>The images nodes and columns refer to by index or key.</summary>
        Public Property ImageList() As ImageList Implements IImageListProvider.ImageList
            Get
                Return Me._imageList
            End Get
            Set(ByVal value As ImageList)
                If value IsNot Me._imageList Then
                    Me._imageList = value
                    Me.DirtyChildElements()
                End If
            End Set
        End Property

#End Region

#Region "Selection"

        ''' <summary>The nodes selected, in the order selected.</summary>
        Public ReadOnly Property SelectedNodes() As SelectedNodesCollection
            Get
                If Me._selectedNodes Is Nothing Then Me._selectedNodes = New SelectedNodesCollection()
                Return Me._selectedNodes
            End Get
        End Property

        Private Function ActivateItem(ByVal item As ISelectableItem) As Boolean Implements ISelectionManager.ActivateItem
            Dim node As UltraTreeNode = TryCast(item, UltraTreeNode)
            If node Is Nothing Then Return False
            Me.ActiveNode = node
            Return Me.ActiveNode Is node
        End Function

        Private Sub ClearInitialSelection() Implements ISelectionManager.ClearInitialSelection
            Me.pivotItem = Nothing
        End Sub

        Private Sub DoDragScrollHorizontal(ByVal timerInterval As Integer) Implements ISelectionManager.DoDragScrollHorizontal
        End Sub

        Private Sub DoDragScrollVertical(ByVal timerInterval As Integer) Implements ISelectionManager.DoDragScrollVertical
        End Sub

        Private Function DoesDragNeedScrollHorizontal(ByVal mouseLocation As Point, ByRef timerInterval As Integer) As Boolean Implements ISelectionManager.DoesDragNeedScrollHorizontal
            Return False
        End Function

        Private Function DoesDragNeedScrollVertical(ByVal mouseLocation As Point, ByRef timerInterval As Integer) As Boolean Implements ISelectionManager.DoesDragNeedScrollVertical
            Return False
        End Function

        Private Sub EnterSnakingMode(ByVal item As ISelectableItem) Implements ISelectionManager.EnterSnakingMode
        End Sub

        Private Function GetControl() As Control Implements ISelectionManager.GetControl
            Return Me
        End Function

        Private Function GetPivotItem(ByVal item As ISelectableItem) As ISelectableItem Implements ISelectionManager.GetPivotItem
            Return Me.pivotItem
        End Function

        Private Function GetSelectionStrategy(ByVal item As ISelectableItem) As ISelectionStrategy Implements ISelectionManager.GetSelectionStrategy
            Dim node As UltraTreeNode = TryCast(item, UltraTreeNode)
            Dim selectType As SelectType = SelectType.Single
            If node IsNot Nothing Then selectType = node.SelectTypeResolved
            Select Case selectType
                Case SelectType.None
                    Return New SelectionStrategyNone(Me)
                Case SelectType.Extended
                    Return New SelectionStrategyExtended(Me)
                Case SelectType.ExtendedAutoDrag
                    Return New SelectionStrategyExtendedAutoDrag(Me)
                Case SelectType.SingleAutoDrag
                    Return New SelectionStrategySingleAutoDrag(Me)
                Case Else
                    Return New SelectionStrategySingle(Me)
            End Select
        End Function

        Private Function IsItemSelectableWithCurrentSelection(ByVal item As ISelectableItem) As Boolean Implements ISelectionManager.IsItemSelectableWithCurrentSelection
            Return item IsNot Nothing AndAlso item.IsSelectable
        End Function

        Private Function IsMaxSelectedItemsExceeded(ByVal item As ISelectableItem) As Boolean Implements ISelectionManager.IsMaxSelectedItemsExceeded
            Return False
        End Function

        Private Function ItemNearestPoint(ByVal point As Point, ByVal lastItem As ISelectableItem) As ISelectableItem Implements ISelectionManager.ItemNearestPoint
            Dim node As UltraTreeNode = Me.GetNodeFromPoint(point)
            If node Is Nothing Then Return lastItem
            Return node
        End Function

        Private Sub OnDragEnd(ByVal cancelled As Boolean) Implements ISelectionManager.OnDragEnd
            Me.dragInProgress = False
        End Sub

        Private Sub OnDragMove(ByRef msginfo As MouseMessageInfo) Implements ISelectionManager.OnDragMove
        End Sub

        Private Function OnDragStart(ByVal item As ISelectableItem, ByVal mousePosition As Point) As Boolean Implements ISelectionManager.OnDragStart
            Me.dragInProgress = True
            Me.FireEvent(TreeEventIds.SelectionDragStart, EventArgs.Empty)
            Return True
        End Function

        Private Sub ISelectionManager_OnMouseUp(ByRef msginfo As MouseMessageInfo) Implements ISelectionManager.OnMouseUp
        End Sub

        ''' <summary>Selects the node (and, with clearExistingSelection, only it); False when BeforeSelect cancels.</summary>
        Private Function SelectItem(ByVal item As ISelectableItem, ByVal clearExistingSelection As Boolean) As Boolean Implements ISelectionManager.SelectItem
            Dim node As UltraTreeNode = TryCast(item, UltraTreeNode)
            If node Is Nothing Then Return False
            Dim newSelection As New SelectedNodesCollection()
            If Not clearExistingSelection Then newSelection.AddRange(Me.SelectedNodes)
            If Not newSelection.Contains(node) Then newSelection.Add(node)
            Return Me.ChangeSelection(newSelection)
        End Function

        ''' <summary>Selects the visible nodes from the pivot node to this one.</summary>
        Private Function SelectRange(ByVal item As ISelectableItem, ByVal clearExistingSelection As Boolean) As Boolean Implements ISelectionManager.SelectRange
            Dim node As UltraTreeNode = TryCast(item, UltraTreeNode)
            If node Is Nothing Then Return False
            Dim pivot As UltraTreeNode = If(Me.pivotItem, node)
            Dim newSelection As New SelectedNodesCollection()
            If Not clearExistingSelection Then newSelection.AddRange(Me.SelectedNodes)
            Dim nodes As List(Of UltraTreeNode) = Me.GetVisibleNodesBetween(pivot, node)
            For Each n As UltraTreeNode In nodes
                If Not newSelection.Contains(n) Then newSelection.Add(n)
            Next
            Return Me.ChangeSelection(newSelection)
        End Function

        Private Sub SetInitialSelection(ByVal item As ISelectableItem) Implements ISelectionManager.SetInitialSelection
            Me.pivotItem = TryCast(item, UltraTreeNode)
        End Sub

        Private Sub SetPivotItem(ByVal item As ISelectableItem, ByVal isRangeSelect As Boolean) Implements ISelectionManager.SetPivotItem
            If Not isRangeSelect OrElse Me.pivotItem Is Nothing Then Me.pivotItem = TryCast(item, UltraTreeNode)
        End Sub

        Private Sub TranslateItem(ByRef item As ISelectableItem) Implements ISelectionManager.TranslateItem
        End Sub

        Private Function UnselectItem(ByVal item As ISelectableItem, ByVal clearExistingSelection As Boolean) As Boolean Implements ISelectionManager.UnselectItem
            Dim node As UltraTreeNode = TryCast(item, UltraTreeNode)
            If node Is Nothing Then Return False
            Dim newSelection As New SelectedNodesCollection()
            If Not clearExistingSelection Then newSelection.AddRange(Me.SelectedNodes)
            newSelection.Remove(node)
            Return Me.ChangeSelection(newSelection)
        End Function

        Private Function UnselectRange(ByVal item As ISelectableItem, ByVal clearExistingSelection As Boolean) As Boolean Implements ISelectionManager.UnselectRange
            Dim node As UltraTreeNode = TryCast(item, UltraTreeNode)
            If node Is Nothing Then Return False
            Dim pivot As UltraTreeNode = If(Me.pivotItem, node)
            Dim newSelection As New SelectedNodesCollection()
            If Not clearExistingSelection Then newSelection.AddRange(Me.SelectedNodes)
            For Each n As UltraTreeNode In Me.GetVisibleNodesBetween(pivot, node)
                newSelection.Remove(n)
            Next
            Return Me.ChangeSelection(newSelection)
        End Function

        ''' <summary>
        ''' Makes newSelection the tree's selection: BeforeSelect may cancel it (False); otherwise each node's Selected
        ''' state follows and AfterSelect reports the new selection.
        ''' </summary>
        Friend Function ChangeSelection(ByVal newSelection As SelectedNodesCollection) As Boolean
            Dim before As New BeforeSelectEventArgs(newSelection)
            Me.FireEvent(TreeEventIds.BeforeSelect, before)
            If before.Cancel Then Return False
            For Each n As UltraTreeNode In Me.SelectedNodes.ToArray()
                If Not newSelection.Contains(n) Then n.InternalSetSelected(False)
            Next
            Me.SelectedNodes.InternalClear()
            For Each n As UltraTreeNode In newSelection
                Me.SelectedNodes.Add(n)
                n.InternalSetSelected(True)
            Next
            Me.Invalidate()
            Me.FireEvent(TreeEventIds.AfterSelect, New SelectEventArgs(Me.SelectedNodes))
            Return True
        End Function

        ''' <summary>The visible (expanded-into-view) nodes from one node to another, either way round, in order.</summary>
        Friend Function GetVisibleNodesBetween(ByVal fromNode As UltraTreeNode, ByVal toNode As UltraTreeNode) As List(Of UltraTreeNode)
            Dim result As New List(Of UltraTreeNode)()
            Dim inRange As Boolean = False
            Dim n As UltraTreeNode = If(Me.Nodes.Count > 0, Me.Nodes(0), Nothing)
            While n IsNot Nothing
                Dim isEnd As Boolean = n Is fromNode OrElse n Is toNode
                If isEnd OrElse inRange Then result.Add(n)
                If isEnd Then
                    If inRange OrElse fromNode Is toNode Then Exit While
                    inRange = True
                End If
                n = n.NextVisibleNode
            End While
            Return result
        End Function

#End Region

    End Class

End Namespace
