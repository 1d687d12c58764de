' Declares the event-raising methods, design-time and appearance properties, and property change
' routing for this part of UltraTree. Each On* event method fetches a delegate from the control's
' Events list by key and invokes it only when one is attached. The appearance holder, the
' Appearances collection and the Nodes collection are created on first access, and each is hooked
' to one cached SubObjectPropChangeEventHandler. That handler, OnSubObjectPropChanged, bumps the
' metrics version, re-sorts or refreshes band nodes, and forwards each change through
' NotifyPropChange under the PropertyIds value of the sub-object that raised it. OnPropertyChanged
' then dirties visible nodes and UI elements, keeps columns from overlapping and bumps the column
' structure version. Sorting runs from the public RefreshSort overloads into recursive
' RefreshNodesSort helpers.
Imports System.ComponentModel
Imports System.ComponentModel.Design

Imports Infragistics.Shared
Imports Infragistics.Win

Imports System.Drawing
Imports System.Windows.Forms

Namespace Infragistics.Win.UltraWinTree
    Partial Public Class UltraTree
        Inherits UltraControlBase
        Implements Infragistics.Shared.IUltraLicensedComponent
        Implements ISelectionManager
        Implements System.ComponentModel.ISupportInitialize
        Implements IScrollableControl
        Implements ISilentTextBoxOwner
        Implements IImageListProvider
        Implements Infragistics.Win.UltraWinTree.Design.ITreeDesignInfo

#Region "Events"

#Region "Sort"

        ''' <summary>
        ''' Raises BeforeSortChange using the delegate stored in Events under
        ''' EVENT_BEFORESORTCHANGE; when no handler is attached the lookup yields Nothing and the
        ''' call does nothing. An override that skips the base call stops the event from reaching
        ''' handlers.
        ''' </summary>
        Protected Overridable Sub OnBeforeSortChange(ByVal e As BeforeSortChangeEventArgs)
            Dim eh = CType(Me.Events(UltraTree.EVENT_BEFORESORTCHANGE), BeforeSortChangeEventHandler)
            If eh IsNot Nothing Then
                eh(Me, e)
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Same lookup-and-invoke pattern as OnBeforeSortChange, keyed by EVENT_INITIALIZEDATANODE,
        ''' passing the caller's args object so handlers can change it.
        ''' </summary>
        Protected Overridable Sub OnInitializeDataNode(ByVal e As InitializeDataNodeEventArgs)
            Dim eh = CType(Me.Events(UltraTree.EVENT_INITIALIZEDATANODE), InitializeDataNodeEventHandler)
            If eh IsNot Nothing Then
                eh(Me, e)
            End If
        End Sub

        ''' <summary>
        ''' Raises the event keyed by EVENT_BEFORENODESCOLLECTIONPOPULATED; the key name differs
        ''' from the method name, so the two must be kept in step when the event's add and remove
        ''' accessors change.
        ''' </summary>
        Protected Overridable Sub OnBeforeDataNodesCollectionPopulated(ByVal e As BeforeDataNodesCollectionPopulatedEventArgs)
            Dim eh = CType(Me.Events(UltraTree.EVENT_BEFORENODESCOLLECTIONPOPULATED), BeforeDataNodesCollectionPopulatedEventHandler)
            If eh IsNot Nothing Then
                eh(Me, e)
            End If
        End Sub

        ''' <summary>
        ''' Counterpart of the method above, keyed by EVENT_AFTERNODESCOLLECTIONPOPULATED.
        ''' </summary>
        Protected Overridable Sub OnAfterDataNodesCollectionPopulated(ByVal e As AfterDataNodesCollectionPopulatedEventArgs)
            Dim eh = CType(Me.Events(UltraTree.EVENT_AFTERNODESCOLLECTIONPOPULATED), AfterDataNodesCollectionPopulatedEventHandler)
            If eh IsNot Nothing Then
                eh(Me, e)
            End If
        End Sub

        ''' <summary>
        ''' Raises the event keyed by EVENT_COLUMNSETGENERATED with the caller's args.
        ''' </summary>
        Protected Overridable Sub OnColumnSetGenerated(ByVal e As ColumnSetGeneratedEventArgs)
            Dim eh = CType(Me.Events(UltraTree.EVENT_COLUMNSETGENERATED), ColumnSetGeneratedEventHandler)
            If eh IsNot Nothing Then
                eh(Me, e)
            End If
        End Sub

        ''' <summary>
        ''' Unlike the other raisers this one is Friend and not overridable, and uses the plain
        ''' EventHandler type, so subclasses cannot intercept it.
        ''' </summary>
        Friend Sub OnBeforeDataSourceChanged(ByVal e As EventArgs)
            Dim handler As EventHandler = CType(Me.Events(UltraTree.EVENT_BEFOREDATASOURCECHANGED), EventHandler)

            If Not handler Is Nothing Then
                handler(Me, e)
            End If
        End Sub

        ''' <summary>
        ''' Raises the event keyed by EVENT_BEFORECOLUMNMOVED; any state the handler sets on e is
        ''' read back by the caller after this returns.
        ''' </summary>
        Protected Overridable Sub OnBeforeColumnMoved(ByVal e As BeforeColumnMovedEventArgs)
            Dim eh = CType(Me.Events(UltraTree.EVENT_BEFORECOLUMNMOVED), BeforeColumnMovedEventHandler)
            If eh IsNot Nothing Then
                eh(Me, e)
            End If
        End Sub

        ''' <summary>
        ''' Raises the event keyed by EVENT_AFTERCOLUMNMOVED.
        ''' </summary>
        Protected Overridable Sub OnAfterColumnMoved(ByVal e As AfterColumnMovedEventArgs)
            Dim eh = CType(Me.Events(UltraTree.EVENT_AFTERCOLUMNMOVED), AfterColumnMovedEventHandler)
            If eh IsNot Nothing Then
                eh(Me, e)
            End If
        End Sub

        ''' <summary>
        ''' Raises the event keyed by EVENT_BEFORENODELAYOUTITEMSPANRESIZE.
        ''' </summary>
        Protected Overridable Sub OnBeforeNodeLayoutItemSpanResize(ByVal e As BeforeNodeLayoutItemSpanResizeEventArgs)
            Dim eh = CType(Me.Events(UltraTree.EVENT_BEFORENODELAYOUTITEMSPANRESIZE), BeforeNodeLayoutItemSpanResizeEventHandler)
            If eh IsNot Nothing Then
                eh(Me, e)
            End If
        End Sub

        ''' <summary>
        ''' Raises the event keyed by EVENT_AFTERNODELAYOUTITEMSPANRESIZE.
        ''' </summary>
        Protected Overridable Sub OnAfterNodeLayoutItemSpanResize(ByVal e As AfterNodeLayoutItemSpanResizeEventArgs)
            Dim eh = CType(Me.Events(UltraTree.EVENT_AFTERNODELAYOUTITEMSPANRESIZE), AfterNodeLayoutItemSpanResizeEventHandler)
            If eh IsNot Nothing Then
                eh(Me, e)
            End If
        End Sub

#End Region

#Region "Properties"
#Region "Design-Time Properties"

        ''' <summary>
        ''' Lets you supply information about yourself and view information about ultraWinTree.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">This property is only available at design time, and is not accessible through code.</p>
        ''' </remarks>

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        <LocalizedDescription("LD_UltraTree_P_About")> _
        <LocalizedCategory("LC_Design")> _
        <DesignOnly(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <ParenthesizePropertyName(True)> _
        <Editor(GetType(AboutDialogEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public ReadOnly Property About() As Object
            Get
                ' The value is never used; the property exists so the designer lists an entry
                ' whose editor, AboutDialogEditor, opens the dialog.
                Return Nothing
            End Get
        End Property

#End Region

#Region "IUltraLicensedComponent"

        ''' <summary>
        ''' Private explicit implementation, so the license field is reachable only through an
        ''' IUltraLicensedComponent reference.
        ''' </summary>
        Private ReadOnly Property IUltraLicensedComponent_License() As UltraLicense Implements Infragistics.Shared.IUltraLicensedComponent.License
            Get
                Return Me.license
            End Get
        End Property

#End Region

#End Region    ' Properties

#Region "SubObjectPropChangeHandler (Base Class Override)"

        Protected ReadOnly Property SubObjectPropChangeHandler() As Infragistics.Shared.SubObjectPropChangeEventHandler
            Get
                ' Creates the delegate once and reuses it, so the appearance holder, the
                ' appearances collection and the nodes collection all report to the same
                ' OnSubObjectPropChanged handler.
                If Me._subObjectPropChangeHandler Is Nothing Then
                    Me._subObjectPropChangeHandler = New Infragistics.Shared.SubObjectPropChangeEventHandler(AddressOf Me.OnSubObjectPropChanged)
                End If

                Return Me._subObjectPropChangeHandler
            End Get
        End Property

        ''' <summary>
        ''' Central listener for changes raised by sub-objects; it first reacts to specific
        ''' PropertyIds values and then forwards the change under the PropertyIds value that names
        ''' the sub-object that raised it.
        ''' </summary>
        Protected Sub OnSubObjectPropChanged(ByVal propChangeInfo As PropChangeInfo)
            ' we don't need to do any processing during InitializeComponent
            '
            If (Me.initializing) Then
                ' Returning here also skips the forwarding below, so no property change
                ' notifications leave this method while initializing is set.
                Return
            End If

            ' When PropId belongs to another enum, for example an appearance id, this block is
            ' skipped but the source-based forwarding below still runs.
            If TypeOf propChangeInfo.PropId Is PropertyIds Then

                ' Changes to the columns or column sets are handled as column settings changes.
                '
                If propChangeInfo.FindPropId(PropertyIds.Columns) IsNot Nothing OrElse propChangeInfo.FindPropId(PropertyIds.ColumnSet) IsNot Nothing OrElse propChangeInfo.FindPropId(PropertyIds.ColumnSets) IsNot Nothing OrElse propChangeInfo.FindPropId(PropertyIds.ShowColumns) IsNot Nothing Then
                    ' The early Return means such changes reach listeners only as a ColumnSettings
                    ' notification, never under Override, Nodes or the other sub-object ids.
                    Me.OnColumnSettingsChanged(propChangeInfo)
                    Return
                End If

                ' Matches only the direct PropId of this change, not ids nested further down the
                ' change chain.
                Select Case CType(propChangeInfo.PropId, PropertyIds)

                    Case PropertyIds.ActiveNodeAppearance, PropertyIds.ExpandedNodeAppearance, PropertyIds.HotTrackingNodeAppearance, PropertyIds.NodeAppearance, PropertyIds.SelectedNodeAppearance, PropertyIds.NodeStyle, PropertyIds.BorderStyleNode, PropertyIds.ReserveCheckBoxSpace, PropertyIds.ReserveImageSpace, PropertyIds.ImageSize _
                         , PropertyIds.ShowExpansionIndicator, PropertyIds.ShowEditorButtons, PropertyIds.LeftImages, PropertyIds.RightImages, PropertyIds.Editor, PropertyIds.MaxLabelWidth, PropertyIds.MaxLabelHeight, PropertyIds.Multiline, PropertyIds.UseEditor, PropertyIds.ItemHeight
                        ' These settings can change node size, so the metrics version is bumped
                        ' and sizes are computed again.
                        Me.BumpMetricsVersion()
                    Case PropertyIds.SortComparer, PropertyIds.Sort
                        ' Unlike the node-level override path below, this runs without first
                        ' checking whether any nodes exist.
                        OnSortCriteriaChanged()
                    Case PropertyIds.ShowBandNodes
                        ' Lets the root collection update its band nodes when ShowBandNodes
                        ' changes.
                        Me.Nodes.RefreshShowBandNode()
                End Select
            End If

            ' The source is compared by reference against each owned sub-object, and the original
            ' change info is passed along as part of the new notification.
            If propChangeInfo.Source Is Me.overrideObj Then
                Me.NotifyPropChange(PropertyIds.Override, propChangeInfo)
            ElseIf Me.HasAppearance AndAlso propChangeInfo.Source Is Me.appearanceHolder.RootAppearance Then
                Me.NotifyPropChange(PropertyIds.Appearance, propChangeInfo)
            ElseIf propChangeInfo.Source Is Me._appearances Then
                Me.NotifyPropChange(PropertyIds.Appearances, propChangeInfo)
            ElseIf propChangeInfo.Source Is Me._nodes Then
                Me.NotifyPropChange(PropertyIds.Nodes, propChangeInfo)
            ElseIf propChangeInfo.Source Is Me.nodeLevelOverrides Then
                ' For the node level overrides collection the useful change is its trigger, the
                ' change raised by the individual Override inside it.
                Dim info As Infragistics.Shared.PropChangeInfo = propChangeInfo.Trigger

                If Not info Is Nothing AndAlso TypeOf info.Source Is Override Then

                    Select Case CType(info.PropId, PropertyIds)

                        Case PropertyIds.ActiveNodeAppearance, PropertyIds.ExpandedNodeAppearance, PropertyIds.HotTrackingNodeAppearance, PropertyIds.NodeAppearance, PropertyIds.SelectedNodeAppearance, PropertyIds.NodeStyle, PropertyIds.BorderStyleNode, PropertyIds.ReserveCheckBoxSpace, PropertyIds.ReserveImageSpace, PropertyIds.ImageSize _
                            , PropertyIds.ShowExpansionIndicator, PropertyIds.Editor, PropertyIds.MaxLabelWidth, PropertyIds.MaxLabelHeight, PropertyIds.Multiline, PropertyIds.UseEditor, PropertyIds.ShowEditorButtons, PropertyIds.ItemHeight
                            Me.BumpMetricsVersion()
                            ' Unlike the top-level case, a node-level metrics change also dirties
                            ' the child elements right away.
                            Me.UIElement.DirtyChildElements()


                        Case PropertyIds.Sort, PropertyIds.SortComparer
                            ' A tree without root nodes has nothing to re-sort, so the call is
                            ' skipped.
                            If Not (Me._nodes Is Nothing) AndAlso Me._nodes.Count > 0 Then
                                Me.OnSortCriteriaChanged()
                            End If

                    End Select

                End If

                ' Forwarded whether or not the trigger matched one of the cases above.
                Me.NotifyPropChange(PropertyIds.NodeLevelOverrides, propChangeInfo)

            ElseIf propChangeInfo.Source Is Me.scrollbarLook Then
                Me.NotifyPropChange(PropertyIds.ScrollBarLook, propChangeInfo)

                ' If the column settings object got changed then notify
                '
            ElseIf propChangeInfo.Source Is Me.columnSettings Then
                ' Changes raised by the column settings object take the same path as
                ' column-related ids found at the top of this method.
                Me.OnColumnSettingsChanged(propChangeInfo)
            End If
        End Sub

        ''' <summary>
        ''' Marks the scroll size as dirty, bumps the metrics version, dirties every child element
        ''' and forwards the change as ColumnSettings, which OnPropertyChanged then checks for
        ''' column overlap.
        ''' </summary>
        Private Sub OnColumnSettingsChanged(ByVal propChangeInfo As Infragistics.Shared.PropChangeInfo)
            ' Recalculate the scroll size in case a column got removed or added to the column settings collection. 
            ' Also it's possible that the width of a column changed or the visible property of a column changed.
            ' SSP 5/19/03 - Fixed headers
            ' Any changes to the column settings collection can affect the fixed header height as well. Bump 
            ' the metric version.
            Me.VisibleNodesManager.IsScrollSizeDirty = True
            ' The Boolean argument is True only when a SortType change appears in the change info,
            ' and False for every other column settings change.
            BumpMetricsVersion(propChangeInfo.FindPropId(PropertyIds.SortType) IsNot Nothing)


            If Me.UIElement IsNot Nothing Then
                ' SSP 5/19/03 - Fixed headers
                ' In the original code it used to dirty all the child elements.
                '
                Me.UIElement.DirtyChildElements(True)
            End If

            ' Raised after the dirtying above, so listeners see the control already marked for
            ' recalculation.
            Me.NotifyPropChange(PropertyIds.ColumnSettings, propChangeInfo)
        End Sub


#End Region ' SubObjectPropChangeHandler (Base Class Override)

#Region " OnPropertyChanged (Base Class Overrides)"

        ''' <summary>
        ''' Turns property notifications into layout work (dirty flags, metrics and column structure
        ''' versions) before the base class raises the notification.
        ''' </summary>
        Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
            ' This flag skips everything, including the base call, so no notification goes out at
            ' all.
            If Me.preventPropChangeNotification Then Return

            ' Before the control is created or while initializing, no layout work is done, but the
            ' base call at the end still runs.
            If MyBase.Created AndAlso Not Me.initializing Then
                ' Only changes reported by the tree itself with a PropertyIds id go through the
                ' Select; changes from other sources just dirty the child elements.
                If e.ChangeInfo.Source Is Me AndAlso TypeOf e.ChangeInfo.PropId Is PropertyIds Then

                    Select Case CType(e.ChangeInfo.PropId, PropertyIds)

                        Case PropertyIds.ActiveNodeAppearance, PropertyIds.ExpandedNodeAppearance, PropertyIds.HotTrackingNodeAppearance, PropertyIds.NodeAppearance, PropertyIds.SelectedNodeAppearance, PropertyIds.Appearance
                            ' Appearance changes that affect the size of the nodes require the metrics to be recalculated.
                            Dim trigger As Infragistics.Shared.PropChangeInfo = e.ChangeInfo.Trigger
                            ' Of the appearance properties, only font data, image horizontal
                            ' alignment and the image bump the metrics version; a color change
                            ' only causes the dirtying below.
                            If trigger IsNot Nothing AndAlso TypeOf trigger.PropId Is AppearancePropIds Then
                                Select Case CType(trigger.PropId, AppearancePropIds)
                                    Case AppearancePropIds.FontData, AppearancePropIds.ImageHAlign, AppearancePropIds.Image
                                        Me.BumpMetricsVersion()
                                End Select
                            End If

                            ' Runs for every appearance change, whether or not the metrics version
                            ' was bumped.
                            Me.VisibleNodesManager.IsDirty = True
                            Me.UIElement.DirtyChildElements(True)

                        ' Empty case on purpose: these ids must not fall into Case Else, which
                        ' would dirty the visible nodes and every child element.
                        Case PropertyIds.LabelEdit, PropertyIds.PathSeparator, PropertyIds.TopNode

                        Case PropertyIds.HideSelection
                            ' Hiding or showing the selection needs only a repaint, not new
                            ' layout.
                            Me.UIElement.Invalidate()

                        Case PropertyIds.ColumnSettings
                            ' Do not allow the column to be partially or completely hidden due to it overlapping another column.
                            If CType(Me, Infragistics.Win.UltraWinTree.Design.ITreeDesignInfo).PreventColumnOverlap Then
                                ' Looks at the change returned by FindTrigger(Nothing) rather than
                                ' the ColumnSettings wrapper, since only that change names the
                                ' column property that was set.
                                Dim info As Infragistics.Shared.PropChangeInfo = e.ChangeInfo.FindTrigger(Nothing)
                                If TypeOf info.PropId Is PropertyIds Then
                                    Dim propId As PropertyIds = CType(info.PropId, PropertyIds)
                                    Dim changedColumn As UltraTreeNodeColumn = Nothing

                                    ' When the visible property of a column is changed, or a column's span is changed 
                                    ' make sure that it does not overlap other columns.
                                    If propId = PropertyIds.Visible Then
                                        ' A Visible change is raised by the column itself.
                                        changedColumn = TryCast(info.Source, UltraTreeNodeColumn)
                                    ElseIf propId = PropertyIds.SpanX OrElse propId = PropertyIds.SpanY Then
                                        ' A span change is raised by the column's layout info, so
                                        ' the column is reached through its Column property; any
                                        ' other source leaves changedColumn as Nothing.
                                        Dim nodeImp As UltraTreeNodeLayoutInfo = TryCast(info.Source, UltraTreeNodeLayoutInfo)
                                        changedColumn = If(nodeImp Is Nothing, Nothing, nodeImp.Column)
                                    End If

                                    ' A hidden column takes no space, so no overlap check is
                                    ' needed for it.
                                    If Not changedColumn Is Nothing AndAlso changedColumn.Visible Then
                                        ' The last argument is True only for a SpanY change; for
                                        ' Visible and SpanX changes it is False.
                                        Me.GridBagLayoutDragManager.EnsureItemDoesntOverlap(changedColumn, True, True, propId = PropertyIds.SpanY)
                                    End If
                                End If
                            End If

                        Case Else
                            ' Any other tree property is assumed to affect layout, so the visible
                            ' nodes and every child element are marked dirty.
                            Me.VisibleNodesManager.IsDirty = True
                            Me.UIElement.DirtyChildElements(True)

                    End Select
                Else
                    ' Changes raised by sub-objects arrive here with a source other than the tree
                    ' and only dirty the child elements.
                    Me.UIElement.DirtyChildElements(True)
                End If


                ' This check runs for every source, including the tree itself, using the change
                ' returned by FindTrigger(Nothing).
                Dim changeInfo As Infragistics.Shared.PropChangeInfo = e.ChangeInfo.FindTrigger(Nothing)
                If TypeOf changeInfo.PropId Is PropertyIds Then
                    Dim propId As PropertyIds = CType(changeInfo.PropId, PropertyIds)

                    ' Bump the version on the layout columns collection if the chapteredness or 
                    ' visibility of a column changes.
                    If TypeOf changeInfo.Source Is Override Then
                        ' A ColumnSet change on an Override counts only when it came through the
                        ' node level overrides collection or the control's own Override.
                        If (TypeOf e.ChangeInfo.Source Is NodeLevelOverridesCollection OrElse e.ChangeInfo.Source Is Me.Override) AndAlso propId = PropertyIds.ColumnSet Then
                            Me.BumpColumnStructureVersion()
                        End If
                    ElseIf TypeOf changeInfo.Source Is UltraTreeNodeColumn Then
                        ' A column's visibility or IsChaptered state changes the column structure.
                        If propId = PropertyIds.Visible OrElse propId = PropertyIds.IsChaptered Then
                            Me.BumpColumnStructureVersion()
                        End If
                    ElseIf TypeOf changeInfo.Source Is TreeColumnsCollection Then
                        ' Adding or removing columns in a columns collection changes the column
                        ' structure.
                        If propId = PropertyIds.Columns Then
                            Me.BumpColumnStructureVersion()
                        End If
                    ElseIf TypeOf changeInfo.Source Is ColumnSetsCollection Then
                        ' Adding or removing column sets changes the column structure.
                        If propId = PropertyIds.ColumnSets Then
                            Me.BumpColumnStructureVersion()
                        End If
                    End If
                End If

            End If

            ' Reached on every path except the early return for preventPropChangeNotification.
            MyBase.OnPropertyChanged(e)

        End Sub

#End Region ' OnPropertyChanged (Base Class Overrides)

        ''' <summary>
        ''' Re-sorts the whole tree after the sort criteria change and resets the view so the active
        ''' node stays visible.
        ''' </summary>
        Private Sub OnSortCriteriaChanged()
            ' With any other resolved sort value, such as None, nothing is re-sorted or dirtied.
            If Me.SortResolved = SortType.Ascending OrElse Me.SortResolved = SortType.Descending Then
                Dim vsOffset As Integer = Me.VScrollOriginOffSet
                ' Sorts from the root down, recursing into every node that has children.
                Me.RefreshNodesSort(Me.Nodes, True)

                ' After reordering, the first root node becomes the top node, so the view jumps
                ' back to the start of the tree.
                If Me.Nodes.Count > 0 Then Me.TopNode = Me.Nodes(0)

                ' When the tree scrolls and there is an active node, the scroll value goes to 0
                ' first so ScrollNodeIntoView starts from a known position.
                If Not Me.AllVisibleNodesAreInView AndAlso Not Me.ActiveNode Is Nothing Then
                    Me.ScrollbarControl.VerticalScroll.Value = 0
                    Me.ScrollNodeIntoView(Me.ActiveNode, False)
                End If

                ' Dirties the child elements again after TopNode and scrolling have changed.
                Me.UIElement.DirtyChildElements(True)
            End If
        End Sub
        ' SSP 10/31/03 UWT258
        ' Refresh the sort criteria externally. For example, after changing the
        ' SortComparer.
        '
        Public Sub RefreshSort()
            ' Re-sorts every collection from the root down; this helps when a comparer's results
            ' change without a property change, so no notification arrives.
            Me.RefreshSort(Me.Nodes, True)
        End Sub
        Public Sub RefreshSort(ByVal nodes As TreeNodesCollection)
            ' Re-sorts the given collection and all of its descendants.
            Me.RefreshSort(nodes, True)
        End Sub
        Public Sub RefreshSort(ByVal nodes As TreeNodesCollection, ByVal recursive As Boolean)
            ' With recursive False only the given collection is re-sorted and its child
            ' collections keep their order.
            Me.RefreshNodesSort(nodes, recursive)
        End Sub

        ' SSP 2/15/05 BR02605
        ' Since nodes with particular indentation can get shifted to a different level,
        ' redo the sort on all the collections.
        Public Sub RefreshSort(ByVal level As Integer)
            ' Re-sorts only the collections whose nodes sit at the given level, searching the
            ' whole tree from the root.
            RefreshNodesSort(Me.Nodes, level)
            ' The root collection's control or its UIElement may be Nothing, so the redraw is
            ' skipped then.
            If Not Me._nodes.Control Is Nothing AndAlso Me._nodes.Control.UIElement IsNot Nothing Then
                Me._nodes.Control.UIElement.DirtyChildElements(True)
            End If
        End Sub

        ''' <summary>
        ''' Depth-first re-sort: this collection is sorted before its children, and each collection
        ''' dirties the child elements after its subtree is done.
        ''' </summary>
        Private Sub RefreshNodesSort(ByVal nodes As TreeNodesCollection, ByVal recursive As Boolean)
            ' SSP 12/21/04 - Optimizations
            ' Only apply the sort if the nodes collection is sorted.
            If nodes.SortResolved <> SortType.None Then nodes.ApplySort()

            ' The non-recursive path dirties the elements at once and does not visit child
            ' collections.
            If Not recursive Then
                nodes.Control.UIElement.DirtyChildElements(True)
            Else
                ' this code accounts for the issue - we need to dirty the child elements
                ' on the nodes as we sort it in case the user calls this from BeforeSortChange
                For i = 0 To nodes.Count - 1
                    ' Only nodes with children are visited. For roots A (children A1, A2) and B
                    ' (leaf), the root is sorted, then A's collection is sorted and dirties, then
                    ' the root dirties.
                    If nodes(i).HasNodes Then
                        RefreshNodesSort(nodes(i).Nodes, recursive)
                    End If
                Next

                ' make sure the child elements are dirtied for the nodes collection just in
                ' case none of the nodes have child nodes collections
                If Not nodes.Control Is Nothing AndAlso nodes.Control.UIElement IsNot Nothing Then
                    nodes.Control.UIElement.DirtyChildElements(True)
                End If
            End If
        End Sub

        ' SSP 2/15/05 BR02605
        ' Added an overload of RefreshNodesSort that refreshes all the sort critieria at a specific level.
        '
        Private Sub RefreshNodesSort(ByVal nodes As TreeNodesCollection, ByVal level As Integer)
            ' A collection's level is taken from its first node, so empty collections are never
            ' sorted; with level = 2, only collections whose first node reports Level 2 are
            ' sorted.
            If nodes.Count > 0 AndAlso nodes(0).Level = level AndAlso nodes.SortResolved <> SortType.None Then nodes.ApplySort()

            ' Recursion goes on through every level, below the target as well, since sortable
            ' collections can sit anywhere in the tree.
            For i As Integer = 0 To nodes.Count - 1
                If nodes(i).HasNodes Then
                    RefreshNodesSort(nodes(i).Nodes, level)
                End If
            Next
        End Sub

        ''' <summary>
        ''' This gets called whenever the paint event is fired.
        ''' </summary>
        ''' <param name="pe">Refers to the PaintEventArgs.</param>
        Protected Overrides Sub OnPaint(ByVal pe As PaintEventArgs)
            ' The flag is set only after the base paint has finished.
            MyBase.OnPaint(pe)
            _hasPainted = True
        End Sub

        ''' <summary>
        ''' Lets code in the same assembly tell whether the control has painted at least once.
        ''' </summary>
        Friend ReadOnly Property HasPainted() As Boolean
            Get
                Return _hasPainted
            End Get
        End Property

#Region "UIElement (ElementBasedDrawing Child Override)"

        Protected Overrides ReadOnly Property ControlUIElement() As ControlUIElementBase
            Get
                ' Gives the base drawing code this tree's own element, which is created on first
                ' access.
                Return Me.UIElement
            End Get
        End Property

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property UIElement() As UltraTreeUIElement
            Get
                ' Created on first access, so after this getter runs the property is never
                ' Nothing.
                If (Me.element Is Nothing) Then
                    Me.element = New UltraTreeUIElement(Me)
                End If

                Return Me.element
            End Get
        End Property

#End Region


#Region "BorderStyle"

        <LocalizedDescription("LD_Ultratree_P_BorderStyle")> _
        <LocalizedCategory("LC_Appearance")> _
        Public Property BorderStyle() As Win.UIElementBorderStyle
            Get
                Return Me._borderStyle
            End Get
            Set(ByVal value As Win.UIElementBorderStyle)
                ' Setting the current value does nothing: no refresh and no notification.
                If value <> Me._borderStyle Then
                    ' Values that are not defined in UIElementBorderStyle, such as integers cast
                    ' to the enum, are rejected before anything is stored.
                    If Not System.Enum.IsDefined(GetType(UIElementBorderStyle), value) Then
                        Throw New ArgumentException(SR.GetString("LE_ArgumentException_20"))
                    End If

                    Me._borderStyle = value

                    ' Repaints first, then notifies listeners.
                    Me.Refresh()
                    Me.NotifyPropChange(PropertyIds.BorderStyle)
                End If


            End Set
        End Property

        Protected Function ShouldSerializeBorderStyle() As Boolean
            ' Only a non-Default border style is written by the designer.
            Return Me._borderStyle <> Win.UIElementBorderStyle.Default
        End Function

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub ResetBorderStyle()
            ' Goes through the setter, so refresh and notification happen only when the style was
            ' not already Default.
            Me.BorderStyle = Win.UIElementBorderStyle.Default
        End Sub

#End Region

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
         <Browsable(False)> _
         <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
         Public Shadows Property [BackColor]() As System.Drawing.Color
            Get
                ' BackColor is hidden: it reads Color.Empty and cannot be set; ResolveAppearance
                ' supplies the back color from the appearance or a system default.
                Return System.Drawing.Color.Empty
            End Get
            Set(ByVal value As System.Drawing.Color)
                Throw New System.NotSupportedException(SR.GetString("LE_NotSupportedException_21"))
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Shadows Property [ForeColor]() As System.Drawing.Color
            Get
                ' Like BackColor, ForeColor reads Color.Empty and setting it throws
                ' NotSupportedException.
                Return System.Drawing.Color.Empty
            End Get

            Set(ByVal value As System.Drawing.Color)
                ' SSP 8/4/06 BR14471
                ' Isn't doing anything so throwing not supported exception.
                ' 
                Throw New System.NotSupportedException(SR.GetString("LE_NotSupportedException_22"))

            End Set
        End Property

        <Browsable(False)> _
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Shadows Property [Text]() As String
            Get
                ' Text cannot be set; the setter throws NotSupportedException.
                Return ""
            End Get

            Set(ByVal value As String)
                ' SSP 8/4/06 BR14471
                ' Isn't doing anything so throwing not supported exception.
                ' 
                Throw New System.NotSupportedException(SR.GetString("LE_NotSupportedException_23"))
            End Set
        End Property

        ' SSP 2/18/04 UWT568
        ' Hide this from the property browser and take it off of the documentation.
        '
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Overrides Property Cursor() As Cursor
            Get
                ' Passes straight through to the base; only the attributes differ, hiding the
                ' property from the designer and serialization.
                Return MyBase.Cursor
            End Get

            Set(ByVal Value As Cursor)
                MyBase.Cursor = Value
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        <Browsable(False)> _
        Public Overrides Property BackgroundImage() As Image
            Get
                ' Passes straight through to the base; the attributes hide it from the designer
                ' and from serialization.
                Return MyBase.BackgroundImage
            End Get

            Set(ByVal Value As Image)
                MyBase.BackgroundImage = Value
            End Set
        End Property


        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Protected Overrides ReadOnly Property DefaultSize() As System.Drawing.Size
            Get
                ' Starting size in pixels, 121 wide by 97 high, used when the control is first
                ' created.
                Return New Size(121, 97)
            End Get
        End Property

#Region "Appearance"

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
            <LocalizedDescription("LD_UltraTree_P_Appearance")> _
            <LocalizedCategory("LC_Appearance")> _
        Public Shadows Property Appearance() As AppearanceBase
            Get
                ' The holder is created on first read and hooked to the shared handler, so reading
                ' Appearance already creates it.
                If Me.appearanceHolder Is Nothing Then
                    Me.appearanceHolder = New AppearanceHolder()
                    AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                ' Set on every read so the holder works against this control's Appearances
                ' collection, which this line also creates if needed.
                Me.appearanceHolder.Collection = Me.Appearances
                Return Me.appearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                ' The only skipped case is assigning the same instance the holder already holds:
                ' setting one appearance object twice notifies once.
                If Me.appearanceHolder Is Nothing OrElse Not Me.appearanceHolder.HasAppearance OrElse value IsNot Me.appearanceHolder.Appearance Then
                    If Me.appearanceHolder Is Nothing Then
                        Me.appearanceHolder = New AppearanceHolder()
                        AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    Me.appearanceHolder.Collection = Me.Appearances
                    Me.appearanceHolder.Appearance = value
                    Me.NotifyPropChange(PropertyIds.Appearance)
                End If

            End Set
        End Property

        <LocalizedDescription("LD_UltraTree_P_Appearances")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        <LocalizedCategory("LC_Appearance")> _
        Public ReadOnly Property Appearances() As AppearancesCollection
            Get
                ' Passes the control to the collection and hooks it to the shared handler on
                ' creation.
                If Me._appearances Is Nothing Then
                    Me._appearances = New AppearancesCollection(Me)
                    AddHandler Me._appearances.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Return Me._appearances
            End Get
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
            <Browsable(False)> _
        Public ReadOnly Property HasAppearance() As Boolean
            Get
                ' Unlike the Appearance getter, this never creates the holder.
                Return Not Me.appearanceHolder Is Nothing AndAlso Me.appearanceHolder.HasAppearance
            End Get
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Function ShouldSerializeAppearance() As Boolean
            ' Serializes only when an appearance exists and the holder itself reports something to
            ' save.
            Return Me.HasAppearance AndAlso Me.appearanceHolder.ShouldSerialize()
        End Function

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub ResetAppearance()
            ' When no appearance is set there is nothing to reset, so no notification is raised.
            If Me.HasAppearance Then
                Me.appearanceHolder.Reset()
                Me.NotifyPropChange(PropertyIds.Appearance)

            End If
        End Sub

        ''' <summary>
        ''' Merges this control's appearance into appData first, then fills system defaults for
        ''' requested properties still unset, removing each filled flag from requestedProps so later
        ''' steps do not resolve it again.
        ''' </summary>
        Friend Sub ResolveAppearance(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If Me.HasAppearance Then
                Me.appearanceHolder.Appearance.MergeData(appData, requestedProps)
            End If

            ' Apply default values for some of the properties if not already set...
            '
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                appData.BackColor = System.Drawing.SystemColors.Window
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If

            If (requestedProps And AppearancePropFlags.BorderColor) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.BorderColor) Then
                appData.BorderColor = System.Drawing.SystemColors.WindowFrame
                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
            End If

            If (requestedProps And AppearancePropFlags.ForeColor) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
                appData.ForeColor = System.Drawing.SystemColors.WindowText
                requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
            End If

            If (requestedProps And AppearancePropFlags.BorderColor3DBase) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.BorderColor3DBase) Then
                appData.BorderColor3DBase = System.Drawing.SystemColors.Control
                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor3DBase
            End If

            If (requestedProps And AppearancePropFlags.TextHAlign) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) Then
                appData.TextHAlign = HAlign.Left
                requestedProps = requestedProps And Not AppearancePropFlags.TextHAlign
            End If

            If (requestedProps And AppearancePropFlags.TextVAlign) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) Then
                appData.TextVAlign = VAlign.Middle
                requestedProps = requestedProps And Not AppearancePropFlags.TextVAlign
            End If

            If (requestedProps And AppearancePropFlags.ImageHAlign) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.ImageHAlign) Then
                appData.ImageHAlign = HAlign.Left
                requestedProps = requestedProps And Not AppearancePropFlags.ImageHAlign
            End If

            If (requestedProps And AppearancePropFlags.ImageVAlign) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.ImageVAlign) Then
                appData.ImageVAlign = VAlign.Middle
                requestedProps = requestedProps And Not AppearancePropFlags.ImageVAlign
            End If
        End Sub

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected Function ShouldSerializeAppearances() As Boolean
            ' Serializes only when the collection has been created and holds at least one
            ' appearance.
            Return Not Me._appearances Is Nothing AndAlso Me._appearances.Count > 0
        End Function

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub ResetAppearances()
            ' A collection that was never created stays uncreated; Clear runs only on an existing
            ' one.
            If Not Me._appearances Is Nothing Then
                Me._appearances.Clear()
            End If
        End Sub

#End Region	' Appearance

#Region "Nodes"

        <LocalizedDescription("LD_UltraTree_P_Nodes")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        <Editor(GetType(TreeNodeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        <LocalizedCategory("LC_Appearance")> _
        Public Shadows Property Nodes() As TreeNodesCollection
            Get

                ' Created on first read with this control as owner and Nothing as the second
                ' argument, and hooked to the shared handler.
                If Me._nodes Is Nothing Then
                    Me._nodes = New TreeNodesCollection(Me, Nothing)
                    AddHandler Me._nodes.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Return Me._nodes
            End Get

            Set(ByVal Value As TreeNodesCollection)
                ' Assigning the collection already in use does nothing, so no rehooking and no
                ' notification.
                If Me._nodes Is Value Then
                    Return
                End If

                Dim newNodesColl As TreeNodesCollection = Nothing

                ' A collection owned by another control is copied by serializing it with the
                ' tree's Binder, so that control keeps its own nodes; a collection with no
                ' control, or owned by this one, is used directly.
                If Not Value.Control Is Nothing AndAlso Not Value.Control Is Me Then
                    ' If the copy is not a TreeNodesCollection, TryCast yields Nothing and the
                    ' tree is left with no nodes collection until Nodes is read again.
                    newNodesColl = TryCast(Infragistics.Shared.DisposableObject.CloneSerializableObject(Value, New Infragistics.Win.UltraWinTree.Serialization.Binder()), TreeNodesCollection)
                Else
                    newNodesColl = Value
                End If


                If Not Me._nodes Is Nothing Then
                    ' The old collection is unhooked so its later changes no longer reach this
                    ' control.
                    RemoveHandler Me._nodes.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Me._nodes = newNodesColl

                If Not Me._nodes Is Nothing Then
                    AddHandler Me._nodes.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    ' Hooks the new collection and binds it to this control before listeners are
                    ' told of the change.
                    Me._nodes.InitControl(Me)
                End If

                ' Raised even when the new collection is Nothing.
                Me.NotifyPropChange(PropertyIds.Nodes)
            End Set
        End Property


#End Region	'	Nodes

    End Class
End Namespace
