' Stand-in for more members of the control vendor's UltraTree (Infragistics.Win.UltraWinTree) that its own files
' do not hold: the event keys, the active and top node, the overrides, the scroll bars, the metrics versions and the
' key actions. Written from the tree's callers; compiled with the Tree family.
Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinScrollBar

Namespace Infragistics.Win.UltraWinTree

    Partial Public Class UltraTree

#Region "Event keys"

        Friend Shared ReadOnly EVENT_AFTERACTIVATE As Object = New Object()
        Friend Shared ReadOnly EVENT_AFTERCHECK As Object = New Object()
        Friend Shared ReadOnly EVENT_AFTERCOLLAPSE As Object = New Object()
        Friend Shared ReadOnly EVENT_AFTERCOLUMNMOVED As Object = New Object()
        Friend Shared ReadOnly EVENT_AFTERCOPY As Object = New Object()
        Friend Shared ReadOnly EVENT_AFTERCUT As Object = New Object()
        Friend Shared ReadOnly EVENT_AFTERDELETE As Object = New Object()
        Friend Shared ReadOnly EVENT_AFTEREXPAND As Object = New Object()
        Friend Shared ReadOnly EVENT_AFTERLABELEDIT As Object = New Object()
        Friend Shared ReadOnly EVENT_AFTERNODELAYOUTITEMRESIZE As Object = New Object()
        Friend Shared ReadOnly EVENT_AFTERNODELAYOUTITEMSPANRESIZE As Object = New Object()
        Friend Shared ReadOnly EVENT_AFTERNODESCOLLECTIONPOPULATED As Object = New Object()
        Friend Shared ReadOnly EVENT_AFTERPASTE As Object = New Object()
        Friend Shared ReadOnly EVENT_AFTERSELECT As Object = New Object()
        Friend Shared ReadOnly EVENT_AFTERSORTCHANGE As Object = New Object()
        Friend Shared ReadOnly EVENT_BEFOREACTIVATE As Object = New Object()
        Friend Shared ReadOnly EVENT_BEFORECHECK As Object = New Object()
        Friend Shared ReadOnly EVENT_BEFORECOLLAPSE As Object = New Object()
        Friend Shared ReadOnly EVENT_BEFORECOLUMNMOVED As Object = New Object()
        Friend Shared ReadOnly EVENT_BEFORECOPY As Object = New Object()
        Friend Shared ReadOnly EVENT_BEFORECUT As Object = New Object()
        Friend Shared ReadOnly EVENT_BEFOREDATASOURCECHANGED As Object = New Object()
        Friend Shared ReadOnly EVENT_BEFOREDELETE As Object = New Object()
        Friend Shared ReadOnly EVENT_BEFOREEXPAND As Object = New Object()
        Friend Shared ReadOnly EVENT_BEFORELABELEDIT As Object = New Object()
        Friend Shared ReadOnly EVENT_BEFORENODELAYOUTITEMRESIZE As Object = New Object()
        Friend Shared ReadOnly EVENT_BEFORENODELAYOUTITEMSPANRESIZE As Object = New Object()
        Friend Shared ReadOnly EVENT_BEFORENODESCOLLECTIONPOPULATED As Object = New Object()
        Friend Shared ReadOnly EVENT_BEFOREPASTE As Object = New Object()
        Friend Shared ReadOnly EVENT_BEFORESELECT As Object = New Object()
        Friend Shared ReadOnly EVENT_BEFORESORTCHANGE As Object = New Object()
        Friend Shared ReadOnly EVENT_COLUMNSETGENERATED As Object = New Object()
        Friend Shared ReadOnly EVENT_INITIALIZEDATANODE As Object = New Object()
        Friend Shared ReadOnly EVENT_PASTEERROR As Object = New Object()
        Friend Shared ReadOnly EVENT_SCROLL As Object = New Object()
        Friend Shared ReadOnly EVENT_SELECTIONDRAGSTART As Object = New Object()
        Friend Shared ReadOnly EVENT_VALIDATELABELEDIT As Object = New Object()

#End Region

        ''' <summary>The tree's event manager: which events are enabled and in progress.</summary>
        Public ReadOnly Property EventManager() As TreeEventManager
            Get
                If Me._eventManager Is Nothing Then Me._eventManager = New TreeEventManager(Me)
                Return Me._eventManager
            End Get
        End Property

        ''' <summary>The node with the focus; setting it raises BeforeActivate (which may cancel) and AfterActivate.</summary>
        Public Property ActiveNode() As UltraTreeNode
            Get
                Return Me._activeNode
            End Get
            Set(ByVal value As UltraTreeNode)
                If value Is Me._activeNode Then Return
                If value IsNot Nothing Then
                    Dim e As New CancelableNodeEventArgs(value)
                    Me.FireEvent(TreeEventIds.BeforeActivate, e)
                    If e.Cancel Then Return
                End If
                Me._activeNode = value
                Me.Invalidate()
                If value IsNot Nothing Then Me.FireEvent(TreeEventIds.AfterActivate, New NodeEventArgs(value))
            End Set
        End Property

        ''' <summary>The first node shown at the top of the tree's client area.</summary>
        Public Property TopNode() As UltraTreeNode
            Get
                If Me._topNode Is Nothing AndAlso Me.Nodes.Count > 0 Then Return Me.Nodes(0)
                Return Me._topNode
            End Get
            Set(ByVal value As UltraTreeNode)
                Me._topNode = value
                Me.DirtyChildElements()
            End Set
        End Property

        ''' <summary>The visible nodes, in display order, from the first root node down.</summary>
        Friend ReadOnly Property VisibleNodesArray() As List(Of UltraTreeNode)
            Get
                Dim list As New List(Of UltraTreeNode)()
                Dim n As UltraTreeNode = If(Me.Nodes.Count > 0, Me.Nodes(0), Nothing)
                While n IsNot Nothing
                    list.Add(n)
                    n = n.NextVisibleNode
                End While
                Return list
            End Get
        End Property

        ''' <summary>True when every visible node fits in the client area from the top.</summary>
        Friend ReadOnly Property AllVisibleNodesAreInView() As Boolean
            Get
                Return Not Me.IsScrollShown(ScrollBarType.Vertical)
            End Get
        End Property

        ''' <summary>Brings the node into view by making it (or, with its parents first, them) the top node when above.</summary>
        Public Sub ScrollNodeIntoView(ByVal node As UltraTreeNode, ByVal forceToTop As Boolean)
            If node Is Nothing Then Return
            Dim parent As UltraTreeNode = node.Parent
            While parent IsNot Nothing
                If Not parent.Expanded Then parent.Expanded = True
                parent = parent.Parent
            End While
            If forceToTop OrElse node.VisibleIndex < Me.TopNode.VisibleIndex Then Me.TopNode = node
        End Sub

        ''' <summary>The pixel offset of the vertical scroll origin (nodes scroll whole, so none).</summary>
        Friend ReadOnly Property VScrollOriginOffSet() As Integer
            Get
                Return 0
            End Get
        End Property

        Friend Sub DirtyChildElements()
            If Me.element IsNot Nothing Then Me.element.DirtyChildElements()
            Me.Invalidate()
        End Sub

        Friend Sub BumpMetricsVersion()
            Me.BumpMetricsVersion(False)
        End Sub

        ''' <summary>Cached metrics are stale (with sortChanged, because the sort changed): lay out again.</summary>
        Friend Sub BumpMetricsVersion(ByVal sortChanged As Boolean)
            Me.metricsVersion += 1
            If sortChanged Then Me.Nodes.ApplySort()
            Me.DirtyChildElements()
        End Sub

        Friend Sub BumpColumnStructureVersion()
            Me.columnStructureVersion += 1
            Me.DirtyChildElements()
        End Sub

        Friend ReadOnly Property EditorControlContainer() As Control
            Get
                Return Me
            End Get
        End Property

        Friend ReadOnly Property GetSelectionManagerInternal() As ISelectionManager
            Get
                Return Me
            End Get
        End Property

        ''' <summary>The settings every node falls back on.</summary>
        Public ReadOnly Property Override() As Override
            Get
                If Me.overrideObj Is Nothing Then
                    Me.overrideObj = New Override()
                    AddHandler Me.overrideObj.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me.overrideObj
            End Get
        End Property

        Public ReadOnly Property HasOverride() As Boolean
            Get
                Return Me.overrideObj IsNot Nothing
            End Get
        End Property

        ''' <summary>The settings of each node level.</summary>
        Public ReadOnly Property NodeLevelOverrides() As NodeLevelOverridesCollection
            Get
                If Me._nodeLevelOverrides Is Nothing Then
                    Me._nodeLevelOverrides = New NodeLevelOverridesCollection()
                    AddHandler Me._nodeLevelOverrides.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me._nodeLevelOverrides
            End Get
        End Property

        Friend Function HasNodeLevelOverride(ByVal level As Integer) As Boolean
            Return Me._nodeLevelOverrides IsNot Nothing AndAlso level >= 0 AndAlso level < Me._nodeLevelOverrides.Count
        End Function

        ''' <summary>The tree-wide column settings.</summary>
        Public ReadOnly Property ColumnSettings() As UltraTreeColumnSettings
            Get
                If Me._columnSettings Is Nothing Then
                    Me._columnSettings = New UltraTreeColumnSettings()
                    Me._columnSettings.InitControl(Me)
                    AddHandler Me._columnSettings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me._columnSettings
            End Get
        End Property

        Friend ReadOnly Property DefaultCellEditor() As EditorWithText
            Get
                If Me._defaultCellEditor Is Nothing Then Me._defaultCellEditor = New EditorWithText()
                Return Me._defaultCellEditor
            End Get
        End Property

        Friend ReadOnly Property GridBagLayoutDragManager() As UltraTreeGridBagLayoutDragManager
            Get
                If Me._gridBagLayoutDragManager Is Nothing Then Me._gridBagLayoutDragManager = New UltraTreeGridBagLayoutDragManager(Me)
                Return Me._gridBagLayoutDragManager
            End Get
        End Property

        Friend Sub SetSelectedColumn(ByVal column As UltraTreeNodeColumn)
            Me.selectedColumn = column
            Me.Invalidate()
        End Sub

        Public Property HideSelection() As Boolean
            Get
                Return Me._hideSelection
            End Get
            Set(ByVal value As Boolean)
                Me._hideSelection = value
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>How far each level is indented, in pixels.</summary>
        Public Property Indent() As Integer
            Get
                If Me._indent <= 0 Then Return DEFAULT_INDENT
                Return Me._indent
            End Get
            Set(ByVal value As Integer)
                Me._indent = value
                Me.BumpMetricsVersion()
            End Set
        End Property

        Public Property NodeConnectorColor() As Color
            Get
                If Me._nodeConnectorColor.IsEmpty Then Return SystemColors.ControlDark
                Return Me._nodeConnectorColor
            End Get
            Set(ByVal value As Color)
                Me._nodeConnectorColor = value
                Me.Invalidate()
            End Set
        End Property

        Friend ReadOnly Property NodeConnectorBorderStyle() As UIElementBorderStyle
            Get
                Select Case Me.nodeConnectorStyle
                    Case NodeConnectorStyle.Solid
                        Return UIElementBorderStyle.Solid
                    Case NodeConnectorStyle.Dashed
                        Return UIElementBorderStyle.Dashed
                    Case NodeConnectorStyle.None
                        Return UIElementBorderStyle.None
                    Case Else
                        Return UIElementBorderStyle.Dotted
                End Select
            End Get
        End Property

        Public Property ImageTransparentColor() As Color
            Get
                Return Me._imageTransparentColor
            End Get
            Set(ByVal value As Color)
                Me._imageTransparentColor = value
                Me.Invalidate()
            End Set
        End Property

        Friend ReadOnly Property IsViewStyleOutlookExpress() As Boolean
            Get
                Return Me.viewStyle = ViewStyle.OutlookExpress
            End Get
        End Property

        ''' <summary>The sort of the root nodes: the override's, None by default.</summary>
        Friend ReadOnly Property SortResolved() As SortType
            Get
                Return Me.Nodes.SortResolved
            End Get
        End Property

        Friend ReadOnly Property ThemesActive() As Boolean
            Get
                Return False
            End Get
        End Property

        Friend ReadOnly Property ScrollbarControl() As ScrollbarControl
            Get
                If Me._scrollbarControl Is Nothing Then Me._scrollbarControl = New ScrollbarControl(Me)
                Return Me._scrollbarControl
            End Get
        End Property

        Friend Function IsScrollShown(ByVal scrollBar As ScrollBarType) As Boolean
            Return Me.ScrollbarControl.IsShown(scrollBar)
        End Function

        Friend Sub ShowScrollBar(ByVal scrollBar As ScrollBarType, ByVal show As Boolean)
            Me.ScrollbarControl.Show(scrollBar, show)
        End Sub

        ''' <summary>The wheel steps the vertical bar, by the system's wheel lines a notch, as its arrows do.</summary>
        Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            If Not Me.IsScrollShown(ScrollBarType.Vertical) Then Return
            For i As Integer = 1 To Math.Abs(e.Delta \ 120) * SystemInformation.MouseWheelScrollLines
                Me.ScrollbarControl.VerticalScroll.PerformAction(If(e.Delta < 0, ScrollBarAction.SmallIncrement, ScrollBarAction.SmallDecrement))
            Next
        End Sub

        Friend Function GetScrollPosition(ByVal scrollBar As ScrollBarType) As Integer
            If scrollBar = ScrollBarType.Horizontal Then Return Me.ScrollbarControl.HorizontalScroll.Value
            Return Me.ScrollbarControl.VerticalScroll.Value
        End Function

        ''' <summary>The node whose element holds the point (client coordinates), or Nothing.</summary>
        Public Function GetNodeFromPoint(ByVal point As Point) As UltraTreeNode
            If Me.UIElement Is Nothing Then Return Nothing
            Dim element As UIElement = Me.UIElement.ElementFromPoint(point)
            While element IsNot Nothing
                Dim node As UltraTreeNode = TryCast(element.GetContext(GetType(UltraTreeNode)), UltraTreeNode)
                If node IsNot Nothing Then Return node
                element = element.Parent
            End While
            Return Nothing
        End Function

        Friend Function GetKeyActionMappings() As KeyActionMappingsBase
            If Me.keyActionMappings Is Nothing Then
                Me.keyActionMappings = New TreeKeyActionMappings()
                Me.keyActionMappings.LoadDefaultMappings()
            End If
            Return Me.keyActionMappings
        End Function

        ''' <summary>The tree's state the key mappings test, from the active node.</summary>
        Friend Function GetCurrentState() As Long
            Dim state As UltraTreeState = UltraTreeState.None
            Dim node As UltraTreeNode = Me.ActiveNode
            If node IsNot Nothing Then
                If node.HasNodes Then state = state Or UltraTreeState.NodeHasChildren Or UltraTreeState.NodeExpandable
                If node.Expanded Then state = state Or UltraTreeState.NodeExpanded
                If node.Parent IsNot Nothing Then state = state Or UltraTreeState.NodeChild
            End If
            Return CLng(state)
        End Function

        ''' <summary>Does what a mapped key asks: moves the active node, expands or collapses it.</summary>
        Friend Function PerformKeyAction(ByVal actionCode As System.Enum, ByVal shiftKeyDown As Boolean, ByVal ctlKeyDown As Boolean) As Boolean
            Dim node As UltraTreeNode = Me.ActiveNode
            Dim target As UltraTreeNode = Nothing
            Select Case CType(actionCode, UltraTreeAction)
                Case UltraTreeAction.NextNode, UltraTreeAction.NextNodeNoSelect
                    If node IsNot Nothing Then target = node.NextVisibleNode
                Case UltraTreeAction.PrevNode, UltraTreeAction.PrevNodeNoSelect
                    If node IsNot Nothing Then target = node.PrevVisibleNode
                Case UltraTreeAction.ParentNode
                    If node IsNot Nothing Then target = node.Parent
                Case UltraTreeAction.FirstNode, UltraTreeAction.FirstNodeNoSelect
                    If Me.Nodes.Count > 0 Then target = Me.Nodes(0)
                Case UltraTreeAction.LastNode, UltraTreeAction.LastNodeNoSelect
                    Dim all As List(Of UltraTreeNode) = Me.VisibleNodesArray
                    If all.Count > 0 Then target = all(all.Count - 1)
                Case UltraTreeAction.ExpandNode
                    If node IsNot Nothing Then node.Expanded = True
                    Return node IsNot Nothing
                Case UltraTreeAction.ExpandAllNode
                    If node IsNot Nothing Then node.ExpandAll()
                    Return node IsNot Nothing
                Case UltraTreeAction.CollapseNode
                    If node IsNot Nothing Then node.Expanded = False
                    Return node IsNot Nothing
                Case UltraTreeAction.ToggleSelection
                    If node IsNot Nothing Then node.Selected = Not node.Selected
                    Return node IsNot Nothing
                Case UltraTreeAction.SelectActiveNode
                    If node IsNot Nothing Then node.Selected = True
                    Return node IsNot Nothing
                Case UltraTreeAction.ClearAllSelectedNodes
                    Return Me.ChangeSelection(New SelectedNodesCollection())
                Case Else
                    Return False
            End Select
            If target Is Nothing Then Return False
            Me.ActiveNode = target
            Dim selects As Boolean = Not actionCode.ToString().EndsWith("NoSelect")
            If selects Then CType(Me, ISelectionManager).SelectItem(target, True)
            Me.ScrollNodeIntoView(target, False)
            Return True
        End Function

        ''' <summary>Writes the tree's nodes and settings for UltraTreeStreamer.</summary>
        Friend Sub SerializationHelper(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            info.AddValue("Nodes", Me.Nodes)
            If Me.HasOverride Then info.AddValue("Override", Me.Override)
        End Sub

    End Class

End Namespace
