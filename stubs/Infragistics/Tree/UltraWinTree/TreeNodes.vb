' Stand-in for the control vendor's tree nodes (Infragistics.Win.UltraWinTree): UltraTreeNode, its collections and
' the selected nodes, with expansion, selection, levels and visible order. Written from UltraTree's files; only the
' members they use. Compiled with the Tree family.
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinTree

    Partial Public Class UltraTreeNode
        Implements ISelectableItem

        Private _text As String
        Private _nodes As TreeNodesCollection
        Private _parentCollection As TreeNodesCollection
        Private _expanded As Boolean
        Private _selected As Boolean
        Private _override As Override
        Private _cells As TreeNodeCellsCollection
        Private _selectedNodeAppearance As Infragistics.Win.Appearance
        Private _uiElement As TreeNodeUIElement
        Private _cellValues As Dictionary(Of UltraTreeNodeColumn, Object)
        Friend listObject As Object
        Friend RecalcSize As Boolean

        Public Sub New()
        End Sub

        Public Sub New(ByVal key As String, ByVal text As String)
            MyBase.New(key)
            Me._text = text
        End Sub

        Public Property Text() As String
            Get
                If Me._text Is Nothing Then Return String.Empty
                Return Me._text
            End Get
            Set(ByVal value As String)
                If value <> Me._text Then
                    Me._text = value
                    Me.NotifyPropChange("Text")
                End If
            End Set
        End Property

        ''' <summary>The collection holding the node (its parent's Nodes, or the tree's).</summary>
        Public ReadOnly Property ParentNodesCollection() As TreeNodesCollection
            Get
                Return Me._parentCollection
            End Get
        End Property

        Friend Sub InitParentCollection(ByVal collection As TreeNodesCollection)
            Me._parentCollection = collection
        End Sub

        Public ReadOnly Property Parent() As UltraTreeNode
            Get
                If Me._parentCollection Is Nothing Then Return Nothing
                Return Me._parentCollection.ParentNode
            End Get
        End Property

        Public ReadOnly Property Control() As UltraTree
            Get
                If Me._parentCollection Is Nothing Then Return Nothing
                Return Me._parentCollection.Control
            End Get
        End Property

        ''' <summary>0 for a root node, one more for each parent.</summary>
        Public ReadOnly Property Level() As Integer
            Get
                Dim p As UltraTreeNode = Me.Parent
                If p Is Nothing Then Return 0
                Return p.Level + 1
            End Get
        End Property

        Public ReadOnly Property Nodes() As TreeNodesCollection
            Get
                If Me._nodes Is Nothing Then Me._nodes = New TreeNodesCollection(Me.Control, Me)
                Return Me._nodes
            End Get
        End Property

        Public ReadOnly Property HasNodes() As Boolean
            Get
                Return Me._nodes IsNot Nothing AndAlso Me._nodes.Count > 0
            End Get
        End Property

        Public ReadOnly Property HasExpansionIndicator() As Boolean
            Get
                Return Me.HasNodes
            End Get
        End Property

        ''' <summary>
        ''' Whether the child nodes show. Changing it raises BeforeExpand/BeforeCollapse on the tree, which may cancel,
        ''' then AfterExpand/AfterCollapse.
        ''' </summary>
        Public Property Expanded() As Boolean
            Get
                Return Me._expanded
            End Get
            Set(ByVal value As Boolean)
                If value = Me._expanded Then Return
                Dim tree As UltraTree = Me.Control
                If tree IsNot Nothing Then
                    Dim e As New CancelableNodeEventArgs(Me)
                    If value Then tree.FireEvent(TreeEventIds.BeforeExpand, e) Else tree.FireEvent(TreeEventIds.BeforeCollapse, e)
                    If e.Cancel Then Return
                End If
                Me._expanded = value
                If tree IsNot Nothing Then
                    If Not value AndAlso tree.ActiveNode IsNot Nothing AndAlso tree.ActiveNode.IsDescendantOf(Me) Then tree.ActiveNode = Me
                    tree.DirtyChildElements()
                    If value Then tree.FireEvent(TreeEventIds.AfterExpand, New NodeEventArgs(Me)) Else tree.FireEvent(TreeEventIds.AfterCollapse, New NodeEventArgs(Me))
                End If
            End Set
        End Property

        Public Sub ExpandAll()
            Me.Expanded = True
            If Me._nodes Is Nothing Then Return
            For Each child As UltraTreeNode In Me._nodes
                child.ExpandAll()
            Next
        End Sub

        Friend Function IsDescendantOf(ByVal node As UltraTreeNode) As Boolean
            Dim p As UltraTreeNode = Me.Parent
            While p IsNot Nothing
                If p Is node Then Return True
                p = p.Parent
            End While
            Return False
        End Function

        ''' <summary>True when every parent is expanded.</summary>
        Public ReadOnly Property IsInView() As Boolean
            Get
                Dim p As UltraTreeNode = Me.Parent
                While p IsNot Nothing
                    If Not p.Expanded Then Return False
                    p = p.Parent
                End While
                Return True
            End Get
        End Property

        ''' <summary>The next node down the tree as shown: first child when expanded, else next sibling or an ancestor's.</summary>
        Public ReadOnly Property NextVisibleNode() As UltraTreeNode
            Get
                If Me._expanded AndAlso Me.HasNodes Then Return Me._nodes(0)
                Dim n As UltraTreeNode = Me
                While n IsNot Nothing
                    Dim sibling As UltraTreeNode = n.NextSibling
                    If sibling IsNot Nothing Then Return sibling
                    n = n.Parent
                End While
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property PrevVisibleNode() As UltraTreeNode
            Get
                Dim prev As UltraTreeNode = Me.PrevSibling
                If prev Is Nothing Then Return Me.Parent
                While prev.Expanded AndAlso prev.HasNodes
                    prev = prev.Nodes(prev.Nodes.Count - 1)
                End While
                Return prev
            End Get
        End Property

        Public ReadOnly Property NextSibling() As UltraTreeNode
            Get
                If Me._parentCollection Is Nothing Then Return Nothing
                Dim i As Integer = Me._parentCollection.IndexOf(Me)
                If i < 0 OrElse i + 1 >= Me._parentCollection.Count Then Return Nothing
                Return Me._parentCollection(i + 1)
            End Get
        End Property

        Public ReadOnly Property PrevSibling() As UltraTreeNode
            Get
                If Me._parentCollection Is Nothing Then Return Nothing
                Dim i As Integer = Me._parentCollection.IndexOf(Me)
                If i <= 0 Then Return Nothing
                Return Me._parentCollection(i - 1)
            End Get
        End Property

        Friend ReadOnly Property IsLastViewableSibling() As Boolean
            Get
                Return Me.NextSibling Is Nothing
            End Get
        End Property

        ''' <summary>The node's place among the tree's visible nodes (-1 when not in view).</summary>
        Public ReadOnly Property VisibleIndex() As Integer
            Get
                Dim tree As UltraTree = Me.Control
                If tree Is Nothing OrElse Not Me.IsInView Then Return -1
                Return tree.VisibleNodesArray.IndexOf(Me)
            End Get
        End Property

        ''' <summary>Whether the node is selected; setting it selects (adding to the selection) or unselects it.</summary>
        Public Property Selected() As Boolean
            Get
                Return Me._selected
            End Get
            Set(ByVal value As Boolean)
                If value = Me._selected Then Return
                Dim tree As UltraTree = Me.Control
                If tree Is Nothing Then
                    Me._selected = value
                    Return
                End If
                Dim newSelection As New SelectedNodesCollection()
                newSelection.AddRange(tree.SelectedNodes)
                If value Then newSelection.Add(Me) Else newSelection.Remove(Me)
                tree.ChangeSelection(newSelection)
            End Set
        End Property

        Friend Sub InternalSetSelected(ByVal value As Boolean)
            Me._selected = value
        End Sub

        Public ReadOnly Property IsActive() As Boolean
            Get
                Dim tree As UltraTree = Me.Control
                Return tree IsNot Nothing AndAlso tree.ActiveNode Is Me
            End Get
        End Property

        ''' <summary>The node's Override, or the node level's, or the tree's, then Single.</summary>
        Friend ReadOnly Property SelectTypeResolved() As SelectType
            Get
                If Me.HasOverride AndAlso Me.Override.SelectionType <> SelectType.Default Then Return Me.Override.SelectionType
                Dim tree As UltraTree = Me.Control
                If tree IsNot Nothing Then
                    If tree.HasNodeLevelOverride(Me.Level) AndAlso tree.NodeLevelOverrides(Me.Level).SelectionType <> SelectType.Default Then Return tree.NodeLevelOverrides(Me.Level).SelectionType
                    If tree.HasOverride AndAlso tree.Override.SelectionType <> SelectType.Default Then Return tree.Override.SelectionType
                End If
                Return SelectType.Single
            End Get
        End Property

        Public ReadOnly Property Override() As Override
            Get
                If Me._override Is Nothing Then
                    Me._override = New Override()
                    AddHandler Me._override.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me._override
            End Get
        End Property

        Public ReadOnly Property HasOverride() As Boolean
            Get
                Return Me._override IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property Cells() As TreeNodeCellsCollection
            Get
                If Me._cells Is Nothing Then Me._cells = New TreeNodeCellsCollection(Me)
                Return Me._cells
            End Get
        End Property

        ''' <summary>The column set the node's cells show: its Override's, else its level's, else the tree's.</summary>
        Friend ReadOnly Property DisplayColumnSetResolved() As UltraTreeColumnSet
            Get
                If Me.HasOverride AndAlso Me.Override.ColumnSet IsNot Nothing Then Return Me.Override.ColumnSet
                Dim tree As UltraTree = Me.Control
                If tree Is Nothing Then Return Nothing
                If tree.HasNodeLevelOverride(Me.Level) AndAlso tree.NodeLevelOverrides(Me.Level).ColumnSet IsNot Nothing Then Return tree.NodeLevelOverrides(Me.Level).ColumnSet
                If tree.HasOverride Then Return tree.Override.ColumnSet
                Return Nothing
            End Get
        End Property

        Friend ReadOnly Property DataColumns() As TreeColumnsCollection
            Get
                Dim columnSet As UltraTreeColumnSet = Me.DisplayColumnSetResolved
                If columnSet Is Nothing Then Return Nothing
                Return columnSet.Columns
            End Get
        End Property

        Friend Function GetDataColumnFromDisplayColumn(ByVal column As UltraTreeNodeColumn) As UltraTreeNodeColumn
            Return column
        End Function

        Friend ReadOnly Property DisplaysHeaderArea() As Boolean
            Get
                Return Me.DisplayColumnSetResolved IsNot Nothing AndAlso Me.PrevSibling Is Nothing
            End Get
        End Property

        Friend ReadOnly Property NodeSpacingAfterResolvedRaw() As Integer
            Get
                Return 0
            End Get
        End Property

        Friend Function IsBound(ByVal column As UltraTreeNodeColumn) As Boolean
            Return Me.listObject IsNot Nothing AndAlso Me.GetBoundPropertyDescriptor(column) IsNot Nothing
        End Function

        Friend Function GetBoundPropertyDescriptor(ByVal column As UltraTreeNodeColumn) As System.ComponentModel.PropertyDescriptor
            If Me.listObject Is Nothing OrElse column Is Nothing Then Return Nothing
            Return System.ComponentModel.TypeDescriptor.GetProperties(Me.listObject).Find(column.Key, True)
        End Function

        ''' <summary>The value of the node's cell under the column.</summary>
        Public Function GetCellValue(ByVal column As UltraTreeNodeColumn) As Object
            If column Is Nothing Then Return Nothing
            Dim pd As System.ComponentModel.PropertyDescriptor = Me.GetBoundPropertyDescriptor(column)
            If pd IsNot Nothing Then Return pd.GetValue(Me.listObject)
            Dim value As Object = Nothing
            If Me._cellValues IsNot Nothing AndAlso Me._cellValues.TryGetValue(column, value) Then Return value
            Return Nothing
        End Function

        ''' <summary>Sets the value of the node's cell under the column (the bound row's property when bound).</summary>
        Public Sub SetCellValue(ByVal column As UltraTreeNodeColumn, ByVal value As Object)
            Dim pd As System.ComponentModel.PropertyDescriptor = Me.GetBoundPropertyDescriptor(column)
            If pd IsNot Nothing Then
                pd.SetValue(Me.listObject, value)
            Else
                If Me._cellValues Is Nothing Then Me._cellValues = New Dictionary(Of UltraTreeNodeColumn, Object)()
                Me._cellValues(column) = value
            End If
            Me.NotifyPropChange(PropertyIds.Value)
        End Sub

        Public Function GetCellText(ByVal column As UltraTreeNodeColumn) As String
            Dim value As Object = Me.GetCellValue(column)
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return String.Empty
            Return value.ToString()
        End Function

        Public ReadOnly Property HasSelectedNodeAppearance() As Boolean
            Get
                Return Me._selectedNodeAppearance IsNot Nothing
            End Get
        End Property

        Friend Sub ResolveSelectedNodeAppearance(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If Me.HasOverride AndAlso Me.Override.HasSelectedNodeAppearance Then Me.Override.SelectedNodeAppearance.MergeData(appData, requestedProps)
            Dim tree As UltraTree = Me.Control
            If tree IsNot Nothing AndAlso tree.HasOverride AndAlso tree.Override.HasSelectedNodeAppearance Then tree.Override.SelectedNodeAppearance.MergeData(appData, requestedProps)
        End Sub

        Friend Sub ResolveActiveNodeAppearance(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If Me.HasOverride AndAlso Me.Override.HasActiveNodeAppearance Then Me.Override.ActiveNodeAppearance.MergeData(appData, requestedProps)
            Dim tree As UltraTree = Me.Control
            If tree IsNot Nothing AndAlso tree.HasOverride AndAlso tree.Override.HasActiveNodeAppearance Then tree.Override.ActiveNodeAppearance.MergeData(appData, requestedProps)
        End Sub

        Friend Sub ResolveExpandedNodeAppearance(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If Me.HasOverride AndAlso Me.Override.HasExpandedNodeAppearance Then Me.Override.ExpandedNodeAppearance.MergeData(appData, requestedProps)
            Dim tree As UltraTree = Me.Control
            If tree IsNot Nothing AndAlso tree.HasOverride AndAlso tree.Override.HasExpandedNodeAppearance Then tree.Override.ExpandedNodeAppearance.MergeData(appData, requestedProps)
        End Sub

        Friend Property UIElement() As TreeNodeUIElement
            Get
                Return Me._uiElement
            End Get
            Set(ByVal value As TreeNodeUIElement)
                Me._uiElement = value
            End Set
        End Property

        Public ReadOnly Property AccessibilityObject() As AccessibleObject
            Get
                Dim tree As UltraTree = Me.Control
                If tree Is Nothing Then Return Nothing
                Return tree.AccessibilityObject
            End Get
        End Property

        Private ReadOnly Property IsSelectable() As Boolean Implements ISelectableItem.IsSelectable
            Get
                Return Me.SelectTypeResolved <> SelectType.None
            End Get
        End Property

        Private ReadOnly Property IsTabStop() As Boolean Implements ISelectableItem.IsTabStop
            Get
                Return True
            End Get
        End Property

        Private ReadOnly Property IsDraggable() As Boolean Implements ISelectableItem.IsDraggable
            Get
                Return False
            End Get
        End Property

        Private ReadOnly Property IsSelected() As Boolean Implements ISelectableItem.IsSelected
            Get
                Return Me._selected
            End Get
        End Property

    End Class

    Partial Public Class TreeNodesCollection

        Private _control As UltraTree
        Private ReadOnly _parentNode As UltraTreeNode
        Private _override As Override

        Public Sub New(ByVal control As UltraTree, ByVal parentNode As UltraTreeNode)
            Me._control = control
            Me._parentNode = parentNode
        End Sub

        Public ReadOnly Property Control() As UltraTree
            Get
                If Me._control Is Nothing AndAlso Me._parentNode IsNot Nothing Then Return Me._parentNode.Control
                Return Me._control
            End Get
        End Property

        Friend Sub InitControl(ByVal control As UltraTree)
            Me._control = control
        End Sub

        Public ReadOnly Property ParentNode() As UltraTreeNode
            Get
                Return Me._parentNode
            End Get
        End Property

        Public Overloads ReadOnly Default Property Item(ByVal index As Integer) As UltraTreeNode
            Get
                Return DirectCast(Me.GetItem(index), UltraTreeNode)
            End Get
        End Property

        Public Overloads ReadOnly Default Property Item(ByVal key As String) As UltraTreeNode
            Get
                Return DirectCast(Me.GetItem(key), UltraTreeNode)
            End Get
        End Property

        ''' <summary>Adds a node with the key and text; the tree's nodes re-lay out.</summary>
        Public Function Add(ByVal key As String, ByVal text As String) As UltraTreeNode
            Dim node As New UltraTreeNode(key, text)
            Me.Add(node)
            Return node
        End Function

        Public Function Add(ByVal text As String) As UltraTreeNode
            Return Me.Add(Nothing, text)
        End Function

        Public Function Add(ByVal node As UltraTreeNode) As Integer
            If node.Key.Length > 0 Then Me.ValidateKeyDoesNotExist(node.Key)
            node.InitParentCollection(Me)
            Dim index As Integer = Me.InternalAdd(node)
            Dim tree As UltraTree = Me.Control
            If tree IsNot Nothing Then tree.DirtyChildElements()
            Return index
        End Function

        Public Sub Remove(ByVal node As UltraTreeNode)
            Me.InternalRemove(node)
            node.InitParentCollection(Nothing)
            Dim tree As UltraTree = Me.Control
            If tree IsNot Nothing Then tree.DirtyChildElements()
        End Sub

        Public Sub Clear()
            For Each node As UltraTreeNode In Me.All
                node.InitParentCollection(Nothing)
            Next
            Me.InternalClear()
        End Sub

        Public ReadOnly Property Override() As Override
            Get
                If Me._override Is Nothing Then Me._override = New Override()
                Return Me._override
            End Get
        End Property

        Public ReadOnly Property HasOverride() As Boolean
            Get
                Return Me._override IsNot Nothing
            End Get
        End Property

        ''' <summary>The sort of these nodes: their Override's, the tree's, else None.</summary>
        Friend ReadOnly Property SortResolved() As SortType
            Get
                If Me.HasOverride AndAlso Me._override.Sort <> SortType.Default Then Return Me._override.Sort
                Dim tree As UltraTree = Me.Control
                If tree IsNot Nothing AndAlso tree.HasOverride AndAlso tree.Override.Sort <> SortType.Default Then Return tree.Override.Sort
                Return SortType.None
            End Get
        End Property

        ''' <summary>Orders the nodes by text as SortResolved asks.</summary>
        Friend Sub ApplySort()
            Dim sortType As SortType = Me.SortResolved
            If sortType = SortType.None Then Return
            Dim nodes As New List(Of UltraTreeNode)()
            For Each n As UltraTreeNode In Me.All
                nodes.Add(n)
            Next
            nodes.Sort(Function(a, b) String.Compare(a.Text, b.Text, StringComparison.CurrentCulture))
            If sortType = SortType.Descending Then nodes.Reverse()
            Me.List.Clear()
            Me.List.AddRange(nodes)
        End Sub

        Friend Sub RefreshShowBandNode()
        End Sub

    End Class

    Partial Public Class SelectedNodesCollection

        Public Sub New()
        End Sub

        Public Overloads ReadOnly Default Property Item(ByVal index As Integer) As UltraTreeNode
            Get
                Return DirectCast(Me.GetItem(index), UltraTreeNode)
            End Get
        End Property

        Public Sub Add(ByVal node As UltraTreeNode)
            Me.List.Add(node)
        End Sub

        Public Sub AddRange(ByVal nodes As SelectedNodesCollection)
            Me.List.AddRange(nodes.List)
        End Sub

        Public Sub Remove(ByVal node As UltraTreeNode)
            Me.List.Remove(node)
        End Sub

        Public Function ToArray() As UltraTreeNode()
            Return DirectCast(Me.List.ToArray(GetType(UltraTreeNode)), UltraTreeNode())
        End Function

        Friend Shadows Sub InternalClear()
            Me.List.Clear()
        End Sub

    End Class

    Partial Public Class NodeLevelOverridesCollection

        ''' <summary>The Override of the node level (created, with those above it, when first asked for).</summary>
        Public Overloads ReadOnly Default Property Item(ByVal level As Integer) As Override
            Get
                While Me.Count <= level
                    Me.InternalAdd(New Override())
                End While
                Return DirectCast(Me.GetItem(level), Override)
            End Get
        End Property

    End Class

End Namespace
