' Stand-in for the control vendor's tree event arguments and delegates (Infragistics.Win.UltraWinTree), not in
' the code base. Written from UltraTree's events and the places that raise them; only the members they use.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinTree

    ''' <summary>An event about one node.</summary>
    Public Class NodeEventArgs
        Inherits EventArgs

        Private ReadOnly _node As UltraTreeNode

        Public Sub New(ByVal node As UltraTreeNode)
            Me._node = node
        End Sub

        Public ReadOnly Property TreeNode() As UltraTreeNode
            Get
                Return Me._node
            End Get
        End Property
    End Class

    ''' <summary>An event about one node that a handler may cancel.</summary>
    Public Class CancelableNodeEventArgs
        Inherits CancelEventArgs

        Private ReadOnly _node As UltraTreeNode

        Public Sub New(ByVal node As UltraTreeNode)
            Me._node = node
        End Sub

        Public ReadOnly Property TreeNode() As UltraTreeNode
            Get
                Return Me._node
            End Get
        End Property
    End Class

    Public Class BeforeCheckEventArgs
        Inherits CancelableNodeEventArgs

        Private ReadOnly _newValue As CheckState

        Public Sub New(ByVal node As UltraTreeNode, ByVal newValue As CheckState)
            MyBase.New(node)
            Me._newValue = newValue
        End Sub

        Public ReadOnly Property NewValue() As CheckState
            Get
                Return Me._newValue
            End Get
        End Property
    End Class

    ''' <summary>The nodes selected after a change of selection.</summary>
    Public Class SelectEventArgs
        Inherits EventArgs

        Private ReadOnly _newSelections As SelectedNodesCollection

        Public Sub New(ByVal newSelections As SelectedNodesCollection)
            Me._newSelections = newSelections
        End Sub

        Public ReadOnly Property NewSelections() As SelectedNodesCollection
            Get
                Return Me._newSelections
            End Get
        End Property
    End Class

    ''' <summary>The nodes about to be selected; a handler may cancel.</summary>
    Public Class BeforeSelectEventArgs
        Inherits CancelEventArgs

        Private ReadOnly _newSelections As SelectedNodesCollection

        Public Sub New(ByVal newSelections As SelectedNodesCollection)
            Me._newSelections = newSelections
        End Sub

        Public ReadOnly Property NewSelections() As SelectedNodesCollection
            Get
                Return Me._newSelections
            End Get
        End Property
    End Class

    ''' <summary>The nodes about to be deleted; a handler may cancel or suppress the prompt.</summary>
    Public Class BeforeNodesDeletedEventArgs
        Inherits CancelEventArgs

        Private ReadOnly _nodes As UltraTreeNode()
        Private _displayPromptMsg As Boolean = True

        Public Sub New(ByVal nodes As UltraTreeNode())
            Me._nodes = nodes
        End Sub

        Public ReadOnly Property Nodes() As UltraTreeNode()
            Get
                Return Me._nodes
            End Get
        End Property

        Public Property DisplayPromptMsg() As Boolean
            Get
                Return Me._displayPromptMsg
            End Get
            Set(ByVal value As Boolean)
                Me._displayPromptMsg = value
            End Set
        End Property
    End Class

    ''' <summary>The nodes a clipboard operation acts on.</summary>
    Public Class ClipboardNodesEventArgs
        Inherits CancelEventArgs

        Private ReadOnly _nodes As UltraTreeNode()

        Public Sub New(ByVal nodes As UltraTreeNode())
            Me._nodes = nodes
        End Sub

        Public ReadOnly Property Nodes() As UltraTreeNode()
            Get
                Return Me._nodes
            End Get
        End Property
    End Class

    ''' <summary>A scroll of the tree's nodes.</summary>
    Public Class TreeScrollEventArgs
        Inherits EventArgs

        Private ReadOnly _scrollEventArgs As ScrollEventArgs

        Public Sub New(ByVal scrollEventArgs As ScrollEventArgs)
            Me._scrollEventArgs = scrollEventArgs
        End Sub

        Public ReadOnly Property ScrollEventArgs() As ScrollEventArgs
            Get
                Return Me._scrollEventArgs
            End Get
        End Property
    End Class

    ''' <summary>A label edit about to be committed; a handler may refuse the text.</summary>
    Public Class ValidateLabelEditEventArgs
        Inherits CancelableNodeEventArgs

        Private _labelEditText As String
        Private _stayInEditMode As Boolean

        Public Sub New(ByVal node As UltraTreeNode, ByVal labelEditText As String)
            MyBase.New(node)
            Me._labelEditText = labelEditText
        End Sub

        Public Property LabelEditText() As String
            Get
                Return Me._labelEditText
            End Get
            Set(ByVal value As String)
                Me._labelEditText = value
            End Set
        End Property

        Public Property StayInEditMode() As Boolean
            Get
                Return Me._stayInEditMode
            End Get
            Set(ByVal value As Boolean)
                Me._stayInEditMode = value
            End Set
        End Property
    End Class

    Public Class PasteErrorEventArgs
        Inherits EventArgs

        Private ReadOnly _exception As Exception
        Private _displayErrorMessage As Boolean = True

        Public Sub New(ByVal exception As Exception)
            Me._exception = exception
        End Sub

        Public ReadOnly Property Exception() As Exception
            Get
                Return Me._exception
            End Get
        End Property

        Public Property DisplayErrorMessage() As Boolean
            Get
                Return Me._displayErrorMessage
            End Get
            Set(ByVal value As Boolean)
                Me._displayErrorMessage = value
            End Set
        End Property
    End Class

    ''' <summary>A column set whose sort changes.</summary>
    Public Class AfterSortChangeEventArgs
        Inherits EventArgs

        Private ReadOnly _columnSet As UltraTreeColumnSet

        Public Sub New(ByVal columnSet As UltraTreeColumnSet)
            Me._columnSet = columnSet
        End Sub

        Public ReadOnly Property ColumnSet() As UltraTreeColumnSet
            Get
                Return Me._columnSet
            End Get
        End Property
    End Class

    Public Class BeforeSortChangeEventArgs
        Inherits CancelEventArgs

        Private ReadOnly _columnSet As UltraTreeColumnSet

        Public Sub New(ByVal columnSet As UltraTreeColumnSet)
            Me._columnSet = columnSet
        End Sub

        Public ReadOnly Property ColumnSet() As UltraTreeColumnSet
            Get
                Return Me._columnSet
            End Get
        End Property
    End Class

    ''' <summary>A node created for a data row.</summary>
    Public Class InitializeDataNodeEventArgs
        Inherits NodeEventArgs

        Private ReadOnly _reinitialize As Boolean

        Public Sub New(ByVal node As UltraTreeNode, ByVal reinitialize As Boolean)
            MyBase.New(node)
            Me._reinitialize = reinitialize
        End Sub

        Public ReadOnly Property Reinitialize() As Boolean
            Get
                Return Me._reinitialize
            End Get
        End Property
    End Class

    Public Class BeforeDataNodesCollectionPopulatedEventArgs
        Inherits EventArgs

        Private ReadOnly _nodes As TreeNodesCollection

        Public Sub New(ByVal nodes As TreeNodesCollection)
            Me._nodes = nodes
        End Sub

        Public ReadOnly Property Nodes() As TreeNodesCollection
            Get
                Return Me._nodes
            End Get
        End Property
    End Class

    Public Class AfterDataNodesCollectionPopulatedEventArgs
        Inherits BeforeDataNodesCollectionPopulatedEventArgs

        Public Sub New(ByVal nodes As TreeNodesCollection)
            MyBase.New(nodes)
        End Sub
    End Class

    Public Class ColumnSetGeneratedEventArgs
        Inherits AfterSortChangeEventArgs

        Public Sub New(ByVal columnSet As UltraTreeColumnSet)
            MyBase.New(columnSet)
        End Sub
    End Class

    ''' <summary>A column moved (or about to move) in a column set's layout.</summary>
    Public Class AfterColumnMovedEventArgs
        Inherits EventArgs

        Private ReadOnly _column As UltraTreeNodeColumn

        Public Sub New(ByVal column As UltraTreeNodeColumn)
            Me._column = column
        End Sub

        Public ReadOnly Property Column() As UltraTreeNodeColumn
            Get
                Return Me._column
            End Get
        End Property
    End Class

    Public Class BeforeColumnMovedEventArgs
        Inherits CancelEventArgs

        Private ReadOnly _column As UltraTreeNodeColumn

        Public Sub New(ByVal column As UltraTreeNodeColumn)
            Me._column = column
        End Sub

        Public ReadOnly Property Column() As UltraTreeNodeColumn
            Get
                Return Me._column
            End Get
        End Property
    End Class

    ''' <summary>A node's layout item (one column's cell or label) resized.</summary>
    Public Class AfterNodeLayoutItemResizeEventArgs
        Inherits EventArgs

        Private ReadOnly _node As UltraTreeNode
        Private ReadOnly _column As UltraTreeNodeColumn

        Public Sub New(ByVal node As UltraTreeNode, ByVal column As UltraTreeNodeColumn)
            Me._node = node
            Me._column = column
        End Sub

        Public ReadOnly Property Node() As UltraTreeNode
            Get
                Return Me._node
            End Get
        End Property

        Public ReadOnly Property Column() As UltraTreeNodeColumn
            Get
                Return Me._column
            End Get
        End Property
    End Class

    Public Class BeforeNodeLayoutItemResizeEventArgs
        Inherits CancelEventArgs

        Private ReadOnly _node As UltraTreeNode
        Private ReadOnly _column As UltraTreeNodeColumn

        Public Sub New(ByVal node As UltraTreeNode, ByVal column As UltraTreeNodeColumn)
            Me._node = node
            Me._column = column
        End Sub

        Public ReadOnly Property Node() As UltraTreeNode
            Get
                Return Me._node
            End Get
        End Property

        Public ReadOnly Property Column() As UltraTreeNodeColumn
            Get
                Return Me._column
            End Get
        End Property
    End Class

    Public Class AfterNodeLayoutItemSpanResizeEventArgs
        Inherits AfterNodeLayoutItemResizeEventArgs

        Public Sub New(ByVal node As UltraTreeNode, ByVal column As UltraTreeNodeColumn)
            MyBase.New(node, column)
        End Sub
    End Class

    Public Class BeforeNodeLayoutItemSpanResizeEventArgs
        Inherits BeforeNodeLayoutItemResizeEventArgs

        Public Sub New(ByVal node As UltraTreeNode, ByVal column As UltraTreeNodeColumn)
            MyBase.New(node, column)
        End Sub
    End Class

    Public Class AfterCopyEventArgs
        Inherits ClipboardNodesEventArgs

        Public Sub New(ByVal nodes As UltraTreeNode())
            MyBase.New(nodes)
        End Sub
    End Class

    Public Class AfterCutEventArgs
        Inherits ClipboardNodesEventArgs

        Public Sub New(ByVal nodes As UltraTreeNode())
            MyBase.New(nodes)
        End Sub
    End Class

    Public Class AfterPasteEventArgs
        Inherits ClipboardNodesEventArgs

        Public Sub New(ByVal nodes As UltraTreeNode())
            MyBase.New(nodes)
        End Sub
    End Class

    Public Class BeforeCopyEventArgs
        Inherits ClipboardNodesEventArgs

        Public Sub New(ByVal nodes As UltraTreeNode())
            MyBase.New(nodes)
        End Sub
    End Class

    Public Class BeforeCutEventArgs
        Inherits ClipboardNodesEventArgs

        Public Sub New(ByVal nodes As UltraTreeNode())
            MyBase.New(nodes)
        End Sub
    End Class

    Public Class BeforePasteEventArgs
        Inherits ClipboardNodesEventArgs

        Public Sub New(ByVal nodes As UltraTreeNode())
            MyBase.New(nodes)
        End Sub
    End Class

    Public Delegate Sub AfterNodeChangedEventHandler(ByVal sender As Object, ByVal e As NodeEventArgs)
    Public Delegate Sub BeforeNodeChangedEventHandler(ByVal sender As Object, ByVal e As CancelableNodeEventArgs)
    Public Delegate Sub ChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub AfterNodeSelectEventHandler(ByVal sender As Object, ByVal e As SelectEventArgs)
    Public Delegate Sub BeforeNodeSelectEventHandler(ByVal sender As Object, ByVal e As BeforeSelectEventArgs)
    Public Delegate Sub BeforeNodeDeleteChangedEventHandler(ByVal sender As Object, ByVal e As BeforeNodesDeletedEventArgs)
    Public Delegate Sub TreeScrollEventHandler(ByVal sender As Object, ByVal e As TreeScrollEventArgs)
    Public Delegate Sub BeforeCheckEventHandler(ByVal sender As Object, ByVal e As BeforeCheckEventArgs)
    Public Delegate Sub ValidateLabelEditEventHandler(ByVal sender As Object, ByVal e As ValidateLabelEditEventArgs)
    Public Delegate Sub PasteErrorEventHandler(ByVal sender As Object, ByVal e As PasteErrorEventArgs)
    Public Delegate Sub AfterCopyEventHandler(ByVal sender As Object, ByVal e As AfterCopyEventArgs)
    Public Delegate Sub AfterCutEventHandler(ByVal sender As Object, ByVal e As AfterCutEventArgs)
    Public Delegate Sub AfterPasteEventHandler(ByVal sender As Object, ByVal e As AfterPasteEventArgs)
    Public Delegate Sub BeforeCopyEventHandler(ByVal sender As Object, ByVal e As BeforeCopyEventArgs)
    Public Delegate Sub BeforeCutEventHandler(ByVal sender As Object, ByVal e As BeforeCutEventArgs)
    Public Delegate Sub BeforePasteEventHandler(ByVal sender As Object, ByVal e As BeforePasteEventArgs)
    Public Delegate Sub AfterSortChangeEventHandler(ByVal sender As Object, ByVal e As AfterSortChangeEventArgs)
    Public Delegate Sub BeforeSortChangeEventHandler(ByVal sender As Object, ByVal e As BeforeSortChangeEventArgs)
    Public Delegate Sub InitializeDataNodeEventHandler(ByVal sender As Object, ByVal e As InitializeDataNodeEventArgs)
    Public Delegate Sub BeforeDataNodesCollectionPopulatedEventHandler(ByVal sender As Object, ByVal e As BeforeDataNodesCollectionPopulatedEventArgs)
    Public Delegate Sub AfterDataNodesCollectionPopulatedEventHandler(ByVal sender As Object, ByVal e As AfterDataNodesCollectionPopulatedEventArgs)
    Public Delegate Sub ColumnSetGeneratedEventHandler(ByVal sender As Object, ByVal e As ColumnSetGeneratedEventArgs)
    Public Delegate Sub AfterColumnMovedEventHandler(ByVal sender As Object, ByVal e As AfterColumnMovedEventArgs)
    Public Delegate Sub BeforeColumnMovedEventHandler(ByVal sender As Object, ByVal e As BeforeColumnMovedEventArgs)
    Public Delegate Sub AfterNodeLayoutItemResizeEventHandler(ByVal sender As Object, ByVal e As AfterNodeLayoutItemResizeEventArgs)
    Public Delegate Sub BeforeNodeLayoutItemResizeEventHandler(ByVal sender As Object, ByVal e As BeforeNodeLayoutItemResizeEventArgs)
    Public Delegate Sub AfterNodeLayoutItemSpanResizeEventHandler(ByVal sender As Object, ByVal e As AfterNodeLayoutItemSpanResizeEventArgs)
    Public Delegate Sub BeforeNodeLayoutItemSpanResizeEventHandler(ByVal sender As Object, ByVal e As BeforeNodeLayoutItemSpanResizeEventArgs)

End Namespace
