' Stand-in for the control vendor's tree object model (Infragistics.Win.UltraWinTree) that is not in the code base:
' the node, its collections, the columns and column sets, the selected nodes, the visible-nodes manager, the editor
' owner and the elements the tree's own files build on. Written from UltraTree's files; only the members they call.
' Compiled with the Tree family.
Imports System.ComponentModel
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinTree

    ''' <summary>The tree's events, as its event manager knows them.</summary>
    Public Enum TreeEventIds
        AfterActivate
        AfterCheck
        AfterCollapse
        AfterColumnMoved
        AfterCopy
        AfterCut
        AfterDataNodesCollectionPopulated
        AfterDelete
        AfterExpand
        AfterLabelEdit
        AfterNodeLayoutItemResize
        AfterNodeLayoutItemSpanResize
        AfterPaste
        AfterSelect
        AfterSortChange
        BeforeActivate
        BeforeCheck
        BeforeCollapse
        BeforeColumnMoved
        BeforeCopy
        BeforeCut
        BeforeDataNodesCollectionPopulated
        BeforeDelete
        BeforeExpand
        BeforeLabelEdit
        BeforeNodeLayoutItemResize
        BeforeNodeLayoutItemSpanResize
        BeforePaste
        BeforeSelect
        BeforeSortChange
        ColumnSetGenerated
        InitializeDataNode
        PasteError
        Scroll
        SelectionDragStart
        ValidateLabelEdit
    End Enum

    ''' <summary>The properties of the tree's objects, as their change notifications name them.</summary>
    Public Enum PropertyIds
        ActiveNodeAppearance
        AllowAutoDragExpand
        AllowCellSizing
        AllowCopy
        AllowCut
        AllowDelete
        AllowLabelSizing
        AllowPaste
        Appearance
        Appearances
        BorderStyle
        BorderStyleNode
        Cells
        ColumnSet
        ColumnSets
        ColumnSettings
        Columns
        DrawImageBackground
        Editor
        EditorControl
        ExpandedNodeAppearance
        HideSelection
        HotTracking
        HotTrackingNodeAppearance
        ImageSize
        IsChaptered
        ItemHeight
        LabelEdit
        LabelEditAppearance
        LabelPosition
        LabelSpan
        LayoutInfo
        LeftImages
        MaxLabelHeight
        MaxLabelWidth
        MinimumCellSize
        MinimumLabelSize
        Multiline
        NodeAppearance
        NodeDoubleClickAction
        NodeLevelOverrides
        NodeSpacingAfter
        NodeSpacingBefore
        NodeStyle
        Nodes
        OriginX
        OriginY
        Override
        PathSeparator
        PreferredCellSize
        PreferredLabelSize
        ReserveCheckBoxSpace
        ReserveImageSpace
        RightImages
        ScrollBarLook
        SelectType
        SelectedNodeAppearance
        ShowBandNodes
        ShowColumns
        ShowEditorButtons
        ShowExpansionIndicator
        Sort
        SortComparer
        SortType
        SpanX
        SpanY
        TipStyleNode
        TopNode
        UseEditor
        Value
        Visible
        WeightX
        WeightY
    End Enum

    ''' <summary>A node of the tree: its text, child nodes, expansion and selection.</summary>
    Partial Public Class UltraTreeNode
        Inherits KeyedSubObjectBase
    End Class

    ''' <summary>The child nodes of a node (or the tree's root nodes).</summary>
    Partial Public Class TreeNodesCollection
        Inherits KeyedSubObjectsCollectionBase
    End Class

    ''' <summary>The nodes selected in a tree, in the order selected.</summary>
    Partial Public Class SelectedNodesCollection
        Inherits SubObjectsCollectionBase
    End Class

    ''' <summary>A column of a column set: what each node's cell under it shows.</summary>
    Partial Public Class UltraTreeNodeColumn
        Inherits KeyedSubObjectBase
    End Class

    ''' <summary>A set of columns nodes share.</summary>
    Partial Public Class UltraTreeColumnSet
        Inherits KeyedSubObjectBase
    End Class

    ''' <summary>The tree-wide defaults of columns.</summary>
    Partial Public Class UltraTreeColumnSettings
        Inherits SubObjectBase
    End Class

    ''' <summary>The Override settings of each node level.</summary>
    Partial Public Class NodeLevelOverridesCollection
        Inherits SubObjectsCollectionBase
    End Class

    ''' <summary>Tracks which nodes are on view, from the top node down.</summary>
    Partial Friend Class VisibleNodesManager
    End Class

    ''' <summary>The owner the tree gives the embeddable editors of its nodes and cells.</summary>
    Partial Public Class UltraTreeEditorOwner
        Inherits EmbeddableEditorOwnerBase

        ''' <summary>The value an editor shows for its owner context: a cell's value (the cell element's) or a node's text.</summary>
        Public Overrides Function GetValue(ByVal ownerContext As Object) As Object
            If TypeOf ownerContext Is UltraTreeNodeCellUIElement Then ownerContext = CType(ownerContext, UltraTreeNodeCellUIElement).Cell
            Dim cell As UltraTreeNodeCell = TryCast(ownerContext, UltraTreeNodeCell)
            If cell IsNot Nothing Then Return cell.Value
            Dim node As UltraTreeNode = TryCast(ownerContext, UltraTreeNode)
            If node IsNot Nothing Then Return node.Text
            Return Nothing
        End Function

        ''' <summary>A click on a cell's editor selects its node (through the cell's parents); it does not edit the cell.</summary>
        Public Overrides Function EnterEditModeOnClick(ByVal ownerContext As Object) As Boolean
            Return False
        End Function
    End Class

    ''' <summary>Enables and disables the tree's events.</summary>
    Partial Public Class TreeEventManager
    End Class

    ''' <summary>The property descriptors of bound data.</summary>
    Partial Friend Class PropertyDescriptorManager
    End Class

    ''' <summary>The tree's two scroll bars.</summary>
    Partial Public Class ScrollbarControl
    End Class

    ''' <summary>The node being edited by label edit.</summary>
    Partial Public Class LabelEditNodeBase
    End Class

    ''' <summary>The design-time editor of the Nodes property.</summary>
    Public Class TreeNodeEditor
        Inherits System.Drawing.Design.UITypeEditor
    End Class

    ''' <summary>The design-time editor of a column set's columns.</summary>
    Public Class TreeNodeColumnsCollectionEditor
        Inherits System.ComponentModel.Design.CollectionEditor

        Public Sub New(ByVal type As Type)
            MyBase.New(type)
        End Sub
    End Class

    ''' <summary>The element of a node's selectable area (its text and cells).</summary>
    Partial Public Class NodeSelectableAreaUIElement
        Inherits UIElement
    End Class

    ''' <summary>The element holding a column set's headers above the nodes.</summary>
    Partial Public Class ColumnHeaderAreaUIElement
        Inherits UIElement
    End Class

    ''' <summary>Drags a column's header or its edge.</summary>
    Partial Friend Class UltraTreeNodeColumnDragManager
        Public Enum DragType
            HeaderReposition
            HeaderSpanResize
            CellSpanResize
        End Enum
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinTree.Design

    ''' <summary>What the tree's designer asks of the tree.</summary>
    Public Interface ITreeDesignInfo
        ReadOnly Property ForceSpanResizeMode() As Boolean
        ReadOnly Property PreventColumnOverlap() As Boolean
    End Interface

    ''' <summary>The design-time editor of an Override's column set.</summary>
    Public Class UltraTreeColumnSetTypeEditor
        Inherits System.Drawing.Design.UITypeEditor
    End Class

End Namespace

Namespace Infragistics.Win

    ''' <summary>A control with scroll bars of its own.</summary>
    Public Interface IScrollableControl
        Function IsScrollShown(ByVal scrollBar As ScrollBarType) As Boolean
    End Interface

    ''' <summary>The owner of a hidden text box that passes its keys on.</summary>
    Public Interface ISilentTextBoxOwner
    End Interface

    ''' <summary>A provider of ink input.</summary>
    Public Interface IInkProvider
    End Interface

    ''' <summary>Filters which items a selection strategy may select.</summary>
    Public Interface ISelectionStrategyFilter
    End Interface

End Namespace

Namespace Infragistics.Win.Layout

    Public Enum LayoutItemResizeDirection
        Horizontal
        Vertical
        Diagnonal
        LeftRight
        UpDown
        Both
        HorizontalOnly
        VerticalOnly
        All
    End Enum

    ''' <summary>An item of a grid-bag layout that can be resized or moved.</summary>
    ''' <summary>Where an item sits in a grid-bag layout: origin and span.</summary>
    Partial Public Class LayoutPositionInfo
    End Class

    ''' <summary>Moves and resizes items of a grid-bag layout by dragging.</summary>
    Partial Public Class GridBagLayoutDragStrategy
        Implements IDisposable


        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
