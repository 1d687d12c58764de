Imports System.ComponentModel
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinTree
#Region "UltraTree Class"

    <System.ComponentModel.DesignerAttribute("Infragistics.Win.UltraWinTree.Design.UltraTreeDesigner, Infragistics.Win.UltraWinTree.v5.2.Design, Version=5.2.20052.31, Culture=neutral, PublicKeyToken=7dd5c3163f2cd0cb"), System.Drawing.ToolboxBitmapAttribute(GetType(UltraTree)), DefaultProperty("Nodes"), DefaultEvent("AfterSelect")> _
    Partial Public Class UltraTree
        Inherits UltraControlBase
        Implements Infragistics.Shared.IUltraLicensedComponent, ISelectionManager, System.ComponentModel.ISupportInitialize, IScrollableControl, ISilentTextBoxOwner, IImageListProvider, Infragistics.Win.UltraWinTree.Design.ITreeDesignInfo

        Friend Const DEFAULT_IMAGES_SIZE As Integer = 16

        Friend Const HORIZONTAL_SCROLL_SMALL_CHANGE As Integer = 16
        Friend Const HORIZONTAL_SCROLL_TIMER_MAX_INTERVAL As Integer = 250

        Friend Const DEFAULT_INDENT As Integer = 19
        Friend Const DEFAULT_IMAGE_PADDING As Integer = 3

        Friend Const KEYBOARD_SEARCH_INTERVAL As Integer = 500

        Private Const autoDragScrollThreshold As Integer = 15


        Friend Const defaultSynchronizeCurrencyManager As System.Boolean = False

        Friend Const defaultShowBandNodes As Infragistics.Win.UltraWinTree.ShowBandNodes = ShowBandNodes.OnlyForSiblingBands
        Friend Const AUTO_DRAG_HOVER_INTERVAL_DEFAULT As Integer = 2000

        Private imagePadding As Integer
        Private license As Infragistics.Shared.UltraLicense

        Private element As UltraTreeUIElement

        Private _borderStyle As UIElementBorderStyle
        Private _nodes As TreeNodesCollection

        Private overrideObj As Override

        Private _subObjectPropChangeHandler As Infragistics.Shared.SubObjectPropChangeEventHandler

        Private nextNodeIndex As Integer

        Private _activeNode As UltraTreeNode
        Private hotTrackingNode As UltraTreeNode
        Private _indent As Integer
        Private initialSelection As SelectedNodesCollection
        Private _selectedNodes As SelectedNodesCollection
        Private pivotItem As UltraTreeNode
        Private scrollable As Scrollbar

        Private selectionStrategyFilter As ISelectionStrategyFilter
        Private defaultSelectionStrategy As ISelectionStrategy

        Private showLines As Boolean
        Private showRootLines As Boolean
        Private _nodeConnectorColor As Color
        Private nodeConnectorStyle As NodeConnectorStyle
        Private expansionIndicatorColor As Color
        Private _hideSelection As Boolean

        Private _imageList As System.Windows.Forms.ImageList

        Private leftImagesSize As System.Drawing.Size
        Private rightImagesSize As System.Drawing.Size
        Private _nodeLevelOverrides As NodeLevelOverridesCollection
        Private pathSeparator As System.String
        Private appearanceHolder As AppearanceHolder

        Private _appearances As AppearancesCollection

        Private _scrollbarControl As ScrollbarControl
        Private recalcVScrollbars As Boolean
        Private recalcHScrollbars As Boolean

        Private keyActionMappings As TreeKeyActionMappings
        Private _topNode As UltraTreeNode


        Friend labelEditNode As LabelEditNodeBase

        Private _eventManager As TreeEventManager

        'Hashtable to keep a collection of all nodes in the tree, keyed by their Key property
        Private treeNodeKeys As System.Collections.Specialized.HybridDictionary

        ' let us know if we are initializing
        Private _initializing As Boolean

        ' keyboard search
        Private allowKeyboardSearch As Boolean
        Private keyboardSearchString As String
        Private timerCount As Integer


        Private scrollbarLook As Infragistics.Win.UltraWinScrollBar.ScrollBarLook

        Friend keyboardTimerTickHandler As EventHandler
        Friend keyboardTimer As System.Windows.Forms.Timer


        Private allowAutoDragScrolling As Boolean

        Friend dragHoverTimerTickHandler As EventHandler
        Friend dragHoverTimer As System.Windows.Forms.Timer
        Private lastHoverNode As UltraTreeNode
        Private autoDragExpandDelay As Integer


        Friend dragInProgress As Boolean

        Friend toolTip As ToolTip


        Private fullRowSelect As Boolean

        Private oldLabelEditText As String


        Private visibleNodesManager As VisibleNodesManager


        Private verticalPositionVersion As UInteger

        Private isScrollingVertically As Boolean

        Private isOnNodePropertyEditor As Boolean

        Private _imageTransparentColor As Color

        'keep flag to we know if we are already in this kind of
        'operation
        Private isInExternalDragDropOperation As Boolean
        Private defaultEditor As EditorWithText


        Private editorOwner As UltraTreeEditorOwner
        Private lastEditorKeyDownKeyData As Keys


        Private inBeginEdit As Boolean
        Private inEndEdit As Boolean

        ' Show the NodeToolTip property as a tooltip
        '
        Private showingTipForNode As UltraTreeNode

        Private isDeserializing As Boolean


        Private mouseDownTimer As System.Windows.Forms.Timer

        Private metricsVersion As Integer

        ''' <summary>
        ''' A WeakReference does not keep its target alive. Its Target can turn into Nothing after
        ''' garbage collection, so every read must check for Nothing.
        ''' </summary>
        Private editorControlForm As WeakReference

        Private _hasPainted As Boolean

        'We need a list of the allocated columns for the tree
        '
        Private _columnSettings As UltraTreeColumnSettings

        Private selectedColumn As UltraTreeNodeColumn

        Private _gridBagLayoutDragManager As UltraTreeGridBagLayoutDragManager

#Region "NAS 8.2 - Printing"
        Private spanResizeCursorVert As System.Windows.Forms.Cursor
        Private spanResizeCursorHorz As System.Windows.Forms.Cursor
#End Region 'NAS 8.2 - Printing


#Region "NAS 8.3 - Data Filtering"

        Private synchronizeCurrencyManager As Boolean

#End Region 'NAS 8.3 - Data Filtering

#Region "NAS 9.1 - UltraTreeNodeExpansionStyle"

        Private viewStyle As ViewStyle

#End Region 'NAS 9.1 - UltraTreeNodeExpansionStyle

        Private _defaultCellEditor As EditorWithText

        Private propertyDescriptorManager As PropertyDescriptorManager

#Region "NAS 9.1 - XSD Support"

        Private internalDesignerChangeNotificationsDisabled As Integer

#End Region ' NAS 9.1 - XSD Support

#Region "ScrollCue"
        Friend inSetBindingManagerPosition As Boolean

#End Region

        Private boundRootDescendantCount As Integer
        Private columnStructureVersion As Integer

        ' Setting the ColumnSettings.ForceSpanResizeMode to true will always 
        ' have the tree prevent column overlap.
        Private forceSpanResizeMode As Boolean

        Private preventColumnOverlap As Boolean

        ''' <summary>
        ''' This is a Friend flag, so any code in the assembly can set it. Its value persists until
        ''' it is explicitly reset.
        ''' </summary>
        Friend preventPropChangeNotification As Boolean

#Region "Raise Event Methods"

        ''' <summary>
        ''' Single entry point for raising tree events. Events are dropped, not queued, in three
        ''' cases, checked in this order: while the tree is initializing, when the event manager has
        ''' the id disabled, and when the id is not a defined TreeEventIds value. Only an id that
        ''' passes all three is counted as in progress, so a suppressed event never leaves the
        ''' in-progress count raised.
        ''' </summary>
        Friend Sub FireEvent(ByVal id As TreeEventIds, ByVal e As System.EventArgs)

            'Don't fire any events while we are initializing
            If Me.Initializing Then
                ' Returning here means anything that happens during initialization is never
                ' announced later from this method. Code that needs handlers to hear about such
                ' changes must raise them again once initialization ends.
                Return
            End If

            ' Since the EventManager may have all events disabled, check to see if
            ' the specific event has been disabled.
            '
            If Not Me.EventManager.CanFireEvent(id) Then
                ' This test comes before the in-progress increment on purpose. A disabled event is
                ' neither raised nor counted, so code that asks the event manager whether an event
                ' is in progress sees only events that actually reach handlers.
                Return
            End If

            ' If the specific event is valid, continue processing.
            '
            If System.Enum.IsDefined(GetType(TreeEventIds), id) Then

                ' Keep track of the actual events being raised.
                '
                Me.EventManager.IncrementInProgress(id)

                ' The increment just above is matched by the decrement in Finally. If a handler
                ' throws, or a DirectCast below fails because e has the wrong type, the count
                ' still drops back before the exception leaves this method. Without the Finally,
                ' one failing handler would leave the id marked in progress for good.
                Try
                    ' There is no Case Else. A defined id with no case here is counted up and down
                    ' but reaches no handler and raises no error. A new event id needs its own
                    ' case, or its handlers will never run.
                    Select Case id
                        Case TreeEventIds.AfterActivate
                            ' Each case casts e to the exact argument type its On method expects.
                            ' Passing the wrong type throws InvalidCastException from inside the
                            ' Try, and the in-progress count is still restored.
                            Me.OnAfterActivate(DirectCast(e, NodeEventArgs))
                        Case TreeEventIds.AfterCheck
                            Me.OnAfterCheck(DirectCast(e, NodeEventArgs))
                        Case TreeEventIds.AfterCollapse
                            Me.OnAfterCollapse(DirectCast(e, NodeEventArgs))
                        Case TreeEventIds.AfterCopy
                            Me.OnAfterCopy(DirectCast(e, AfterCopyEventArgs))
                        Case TreeEventIds.AfterCut
                            Me.OnAfterCut(DirectCast(e, AfterCutEventArgs))
                        Case TreeEventIds.AfterDelete
                            ' AfterDelete takes plain EventArgs with no cast, so any EventArgs
                            ' instance, including a derived one, is passed through unchanged.
                            Me.OnAfterDelete(e)
                        Case TreeEventIds.AfterExpand
                            Me.OnAfterExpand(DirectCast(e, NodeEventArgs))
                        Case TreeEventIds.AfterLabelEdit
                            Me.OnAfterLabelEdit(DirectCast(e, NodeEventArgs))
                        Case TreeEventIds.AfterPaste
                            Me.OnAfterPaste(DirectCast(e, AfterPasteEventArgs))
                        Case TreeEventIds.AfterSelect
                            Me.OnAfterSelect(DirectCast(e, SelectEventArgs))
                        Case TreeEventIds.BeforeActivate
                            ' The before-events below get cancelable argument types. This method
                            ' does not read any cancel flag. The caller keeps its own reference to
                            ' e and decides what to do with what the handlers set on it.
                            Me.OnBeforeActivate(DirectCast(e, CancelableNodeEventArgs))
                        Case TreeEventIds.BeforeCheck
                            Me.OnBeforeCheck(DirectCast(e, BeforeCheckEventArgs))
                        Case TreeEventIds.BeforeCollapse
                            Me.OnBeforeCollapse(DirectCast(e, CancelableNodeEventArgs))
                        Case TreeEventIds.BeforeCopy
                            Me.OnBeforeCopy(DirectCast(e, BeforeCopyEventArgs))
                        Case TreeEventIds.BeforeCut
                            Me.OnBeforeCut(DirectCast(e, BeforeCutEventArgs))
                        Case TreeEventIds.BeforeDelete
                            Me.OnBeforeDelete(DirectCast(e, BeforeNodesDeletedEventArgs))
                        Case TreeEventIds.BeforeExpand
                            Me.OnBeforeExpand(DirectCast(e, CancelableNodeEventArgs))
                        Case TreeEventIds.BeforeLabelEdit
                            Me.OnBeforeLabelEdit(DirectCast(e, CancelableNodeEventArgs))
                        Case TreeEventIds.BeforePaste
                            Me.OnBeforePaste(DirectCast(e, BeforePasteEventArgs))
                        Case TreeEventIds.BeforeSelect
                            Me.OnBeforeSelect(DirectCast(e, BeforeSelectEventArgs))
                        Case TreeEventIds.PasteError
                            Me.OnPasteError(DirectCast(e, PasteErrorEventArgs))
                        Case TreeEventIds.SelectionDragStart
                            ' The e given to FireEvent is ignored for this id. Handlers receive a
                            ' new EventArgs created in OnSelectionDragStart.
                            Me.OnSelectionDragStart()
                        Case TreeEventIds.ValidateLabelEdit
                            Me.OnValidateLabelEdit(DirectCast(e, ValidateLabelEditEventArgs))
                        Case TreeEventIds.Scroll
                            Me.OnScroll(DirectCast(e, TreeScrollEventArgs))
                        Case TreeEventIds.AfterNodeLayoutItemResize
                            Me.OnAfterNodeLayoutItemResize(DirectCast(e, AfterNodeLayoutItemResizeEventArgs))
                        Case TreeEventIds.AfterSortChange
                            Me.OnAfterSortChange(DirectCast(e, AfterSortChangeEventArgs))
                        Case TreeEventIds.BeforeNodeLayoutItemResize
                            Me.OnBeforeNodeLayoutItemResize(DirectCast(e, BeforeNodeLayoutItemResizeEventArgs))
                        Case TreeEventIds.BeforeSortChange
                            Me.OnBeforeSortChange(DirectCast(e, BeforeSortChangeEventArgs))

                        Case TreeEventIds.InitializeDataNode
                            ' The binding and column events use the same dispatch as the rest.
                            ' They are dropped during initialization and when disabled, exactly
                            ' like the node events.
                            Me.OnInitializeDataNode(DirectCast(e, InitializeDataNodeEventArgs))

                        Case TreeEventIds.BeforeDataNodesCollectionPopulated
                            Me.OnBeforeDataNodesCollectionPopulated(DirectCast(e, BeforeDataNodesCollectionPopulatedEventArgs))

                        Case TreeEventIds.AfterDataNodesCollectionPopulated
                            Me.OnAfterDataNodesCollectionPopulated(DirectCast(e, AfterDataNodesCollectionPopulatedEventArgs))

                        Case TreeEventIds.ColumnSetGenerated
                            Me.OnColumnSetGenerated(DirectCast(e, ColumnSetGeneratedEventArgs))

                        Case TreeEventIds.BeforeColumnMoved
                            Me.OnBeforeColumnMoved(DirectCast(e, BeforeColumnMovedEventArgs))

                        Case TreeEventIds.AfterColumnMoved
                            Me.OnAfterColumnMoved(DirectCast(e, AfterColumnMovedEventArgs))

                        Case TreeEventIds.BeforeNodeLayoutItemSpanResize
                            Me.OnBeforeNodeLayoutItemSpanResize(DirectCast(e, BeforeNodeLayoutItemSpanResizeEventArgs))

                        Case TreeEventIds.AfterNodeLayoutItemSpanResize
                            Me.OnAfterNodeLayoutItemSpanResize(DirectCast(e, AfterNodeLayoutItemSpanResizeEventArgs))
                    End Select

                Finally
                    ' Keep track of the actual events being raised.
                    '
                    Me.EventManager.DecrementInProgress(id)
                End Try
            End If
        End Sub

#Region "AfterActivate"

        '''<summary>
        ''' Occurs after the node is no longer activated.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The AfterActivate event occurs after the node is no longer activated.</p>
        ''' <seealso cref="UltraTreeNode.Activated"/>
        ''' <seealso cref="UltraTree.ActiveNode"/>
        ''' <seealso cref="UltraTree.BeforeActivate"/>
        ''' </remarks>
        <LocalizedDescription("LD_UltraTree_E_AfterActivate")> _
        Public Custom Event AfterActivate As AfterNodeChangedEventHandler
            AddHandler(ByVal value As AfterNodeChangedEventHandler)
                ' Handlers live in the component's EventHandlerList under a key shared with
                ' RemoveHandler and the On method. Adding more than one handler combines them into
                ' one multicast delegate under that key. If the three places ever use different
                ' keys, handlers are stored but never called or never removed.
                Me.Events.AddHandler(UltraTree.EVENT_AFTERACTIVATE, value)
            End AddHandler
            RemoveHandler(ByVal value As AfterNodeChangedEventHandler)
                ' Removing a handler that was never added is ignored by EventHandlerList, and no
                ' exception is thrown.
                Me.Events.RemoveHandler(UltraTree.EVENT_AFTERACTIVATE, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As NodeEventArgs)
            End RaiseEvent
        End Event

        '''<summary>
        ''' Raises the <see cref="AfterActivate"/> event.
        ''' </summary>
        ''' <param name="e">An <see cref="NodeEventArgs"/> containing the event data.</param>
        ''' <remarks>
        ''' <p class="body">The <b>OnAfterActivate</b> method raises the <see cref="UltraTree.AfterActivate"/> 
        ''' event. An event is raised when the active node has been changed.</p>
        ''' <seealso cref="UltraTree.AfterActivate"/>
        ''' <seealso cref="UltraTreeNode.Activated"/>
        ''' <seealso cref="UltraTree.ActiveNode"/>
        ''' </remarks>
        Protected Overridable Sub OnAfterActivate(ByVal e As NodeEventArgs)
            ' The delegate is looked up by key on each call, so handlers added or removed just
            ' before this line are taken into account. A Nothing result means no subscribers, and
            ' the method does nothing.
            Dim temp As AfterNodeChangedEventHandler = DirectCast(Me.Events(UltraTree.EVENT_AFTERACTIVATE), AfterNodeChangedEventHandler)
            ' The Nothing check is needed because calling a Nothing delegate throws
            ' NullReferenceException. EventHandlerList returns Nothing for a key with no handlers.
            If Not temp Is Nothing Then
                ' A multicast delegate runs its handlers in the order they were added. If one
                ' throws, the later ones are skipped, and the exception passes out through
                ' FireEvent's Finally to the caller.
                temp(Me, e)
            End If
        End Sub

#End Region 'AfterActivate

#Region "AfterCheck"

        '''<summary>
        ''' Occurs after the check box state has changed.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The AfterCheck is occured after the check box state has changed.</p>
        ''' <seealso cref="UltraTreeNode.Checked"/>
        ''' <seealso cref="UltraTreeNode.CheckedState"/><seealso cref="Infragistics.Win.UltraWinTree.UltraTree.BeforeCheck"/><seealso cref="Infragistics.Win.UltraWinTree.UltraTree.DisplayCheckBoxes"/>
        ''' </remarks>
        <LocalizedDescription("LD_UltraTree_E_AfterCheck")> _
        Public Custom Event AfterCheck As AfterNodeChangedEventHandler
            AddHandler(ByVal value As AfterNodeChangedEventHandler)
                ' Same keyed pattern as AfterActivate. The EVENT_AFTERCHECK key must match the one
                ' read in OnAfterCheck.
                Me.Events.AddHandler(UltraTree.EVENT_AFTERCHECK, value)
            End AddHandler
            RemoveHandler(ByVal value As AfterNodeChangedEventHandler)
                Me.Events.RemoveHandler(UltraTree.EVENT_AFTERCHECK, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As NodeEventArgs)
            End RaiseEvent
        End Event

        '''<summary>
        ''' Raises the <see cref="AfterCheck"/> event.
        ''' </summary>
        ''' <param name="e">An <see cref="NodeEventArgs"/> containing the event data.</param>
        ''' <remarks>
        ''' <p class="body">The <b>OnAfterCheck</b> method raises the <see cref="UltraTree.AfterCheck"/> 
        ''' event. An event is raised when the check box state has changed.</p>
        ''' <seealso cref="UltraTree.AfterCheck"/>
        ''' <seealso cref="UltraTreeNode.Checked"/>
        ''' <seealso cref="UltraTreeNode.CheckedState"/><seealso cref="Infragistics.Win.UltraWinTree.UltraTree.BeforeCheck"/><seealso cref="Infragistics.Win.UltraWinTree.UltraTree.DisplayCheckBoxes"/>
        ''' </remarks>
        Protected Overridable Sub OnAfterCheck(ByVal e As NodeEventArgs)
            ' An override of this method that does not call the base version stops AfterCheck
            ' handlers from running for every check change sent through FireEvent.
            Dim temp As AfterNodeChangedEventHandler = DirectCast(Me.Events(UltraTree.EVENT_AFTERCHECK), AfterNodeChangedEventHandler)
            If Not temp Is Nothing Then
                temp(Me, e)
            End If
        End Sub

#End Region 'AfterCheck

#Region "AfterCollapse"

        '''<summary>
        ''' Occurs after the node is collapsed.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The AfterCollapse event occurs after the node is collapsed.</p>
        ''' <seealso cref="UltraTreeNode.Collapse"/>
        ''' <seealso cref="Infragistics.Win.UltraWinTree.UltraTree.BeforeCollapse"/><seealso cref="Infragistics.Win.UltraWinTree.UltraTree.DisplayCheckBoxes"/>
        ''' </remarks>
        <LocalizedDescription("LD_UltraTree_E_AfterCollapse")> _
        Public Custom Event AfterCollapse As AfterNodeChangedEventHandler
            AddHandler(ByVal value As AfterNodeChangedEventHandler)
                ' Uses AfterNodeChangedEventHandler, the same delegate type as AfterActivate,
                ' AfterCheck and AfterExpand. Only the key keeps these events apart, so a key
                ' mix-up would send handlers to the wrong event without any compile error.
                Me.Events.AddHandler(UltraTree.EVENT_AFTERCOLLAPSE, value)
            End AddHandler
            RemoveHandler(ByVal value As AfterNodeChangedEventHandler)
                Me.Events.RemoveHandler(UltraTree.EVENT_AFTERCOLLAPSE, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As NodeEventArgs)
            End RaiseEvent
        End Event

        '''<summary>
        ''' Raises the <see cref="AfterCollapse"/> event.
        ''' </summary>
        ''' <param name="e">An <see cref="NodeEventArgs"/> containing the event data.</param>
        ''' <remarks>
        ''' <p class="body">The <b>OnAfterCollapse</b> method raises the <see cref="UltraTree.AfterCollapse"/> 
        ''' event. An event is raised after the node is collapsed.</p>
        ''' <seealso cref="UltraTree.AfterCollapse"/>
        ''' <seealso cref="UltraTreeNode.Collapse"/>
        ''' <seealso cref="Infragistics.Win.UltraWinTree.UltraTree.BeforeCollapse"/><seealso cref="Infragistics.Win.UltraWinTree.UltraTree.DisplayCheckBoxes"/>
        ''' </remarks>
        Protected Overridable Sub OnAfterCollapse(ByVal e As NodeEventArgs)
            ' Runs after the collapse, so a handler cannot veto it here. Vetoing belongs in
            ' BeforeCollapse.
            Dim temp As AfterNodeChangedEventHandler = DirectCast(Me.Events(UltraTree.EVENT_AFTERCOLLAPSE), AfterNodeChangedEventHandler)
            If Not temp Is Nothing Then
                temp(Me, e)
            End If
        End Sub

#End Region 'AfterCollapse

#Region "AfterCopy"

        '''<summary>
        ''' Occurs after the selected node has been copied.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The AfterCopy event occurs after the selected node has been copied.</p>
        ''' <seealso cref="UltraTree.BeforeCopy"/>
        ''' <seealso cref="UltraTree.Copy"/>
        ''' </remarks>
        <LocalizedDescription("LD_UltraTree_E_AfterCopy")> _
        Public Custom Event AfterCopy As AfterCopyEventHandler
            AddHandler(ByVal value As AfterCopyEventHandler)
                ' The delegate type is AfterCopyEventHandler, so the Add, Remove and On method
                ' must all agree on it. Otherwise the DirectCast in OnAfterCopy throws.
                Me.Events.AddHandler(UltraTree.EVENT_AFTERCOPY, value)
            End AddHandler
            RemoveHandler(ByVal value As AfterCopyEventHandler)
                Me.Events.RemoveHandler(UltraTree.EVENT_AFTERCOPY, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As AfterCopyEventArgs)
            End RaiseEvent
        End Event

        '''<summary>
        ''' Raises the <see cref="AfterCopy"/> event.
        ''' </summary>
        ''' <param name="e">An <see cref="AfterCopyEventArgs"/> containing the event data.</param>
        ''' <remarks>
        ''' <p class="body">The <b>OnAfterCopy</b> method raises the <see cref="UltraTree.AfterCopy"/> 
        ''' event. An event is raised when after the selected node are copied.</p>
        ''' <seealso cref="UltraTree.AfterCopy"/>
        ''' <seealso cref="UltraTree.BeforeCopy"/>
        ''' <seealso cref="UltraTree.Copy"/>
        ''' </remarks>
        Protected Overridable Sub OnAfterCopy(ByVal e As AfterCopyEventArgs)
            ' The DirectCast assumes whatever is stored under EVENT_AFTERCOPY is an
            ' AfterCopyEventHandler. That holds only while AddHandler is the sole writer of this
            ' key.
            Dim temp As AfterCopyEventHandler = DirectCast(Me.Events(UltraTree.EVENT_AFTERCOPY), AfterCopyEventHandler)
            If Not temp Is Nothing Then
                temp(Me, e)
            End If
        End Sub

#End Region 'AfterCopy

#Region "AfterCut"

        '''<summary>
        ''' Occurs after the selected nodes have been cut.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The AfterCut event occurs after the selected node has been cut.</p>
        ''' <seealso cref="UltraTree.BeforeCut"/>
        ''' <seealso cref="UltraTree.Cut"/>
        ''' </remarks>
        <LocalizedDescription("LD_UltraTree_E_AfterCut")> _
        Public Custom Event AfterCut As AfterCutEventHandler
            AddHandler(ByVal value As AfterCutEventHandler)
                ' Cut has a before/after pair like copy and paste. BeforeCut is the place to
                ' cancel, and this event only reports.
                Me.Events.AddHandler(UltraTree.EVENT_AFTERCUT, value)
            End AddHandler
            RemoveHandler(ByVal value As AfterCutEventHandler)
                Me.Events.RemoveHandler(UltraTree.EVENT_AFTERCUT, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As AfterCutEventArgs)
            End RaiseEvent
        End Event

        '''<summary>
        ''' Raises the <see cref="AfterCut"/> event.
        ''' </summary>
        ''' <param name="e">An <see cref="AfterCutEventArgs"/> containing the event data.</param>
        ''' <remarks>
        ''' <p class="body">The <b>OnAfterCut</b> method raises the <see cref="UltraTree.AfterCut"/> 
        ''' event. An event is raised when the selected nodes has been cut.</p>
        ''' <seealso cref="UltraTree.AfterCut"/>
        ''' <seealso cref="UltraTree.BeforeCut"/>
        ''' <seealso cref="UltraTree.Cut"/>
        ''' </remarks>
        Protected Overridable Sub OnAfterCut(ByVal e As AfterCutEventArgs)
            ' Handlers receive the same AfterCutEventArgs instance that the caller passed to
            ' FireEvent, not a copy made here.
            Dim temp As AfterCutEventHandler = DirectCast(Me.Events(UltraTree.EVENT_AFTERCUT), AfterCutEventHandler)
            If Not temp Is Nothing Then
                temp(Me, e)
            End If
        End Sub

#End Region 'AfterCut

#Region "AfterDelete"

        '''<summary>
        ''' Occurs after the selected nodes has been deleted.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The AfterDelete is generated after the selected node or nodes have been deleted from the UltraTree.</p>
        ''' <seealso cref="UltraTree.BeforeDelete"/>
        ''' </remarks>
        <LocalizedDescription("LD_UltraTree_E_AfterDelete")> _
        Public Custom Event AfterDelete As ChangedEventHandler
            AddHandler(ByVal value As ChangedEventHandler)
                ' AfterDelete uses ChangedEventHandler with plain EventArgs. Handlers get no list
                ' of deleted nodes from this event's arguments.
                Me.Events.AddHandler(UltraTree.EVENT_AFTERDELETE, value)
            End AddHandler
            RemoveHandler(ByVal value As ChangedEventHandler)
                Me.Events.RemoveHandler(UltraTree.EVENT_AFTERDELETE, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As System.EventArgs)
            End RaiseEvent
        End Event

        '''<summary>
        ''' Raises the <see cref="AfterDelete"/> event.
        ''' </summary>
        ''' <param name="e">An <see cref="System.EventArgs "/> containing the event data.</param>
        ''' <remarks>
        ''' <p class="body">The <b>OnAfterDelete</b> method raises the <see cref="UltraTree.AfterDelete"/> 
        ''' event. An event is raised after the selected node or nodes have been deleted from the UltraTree.</p>
        ''' <seealso cref="UltraTree.AfterDelete"/>
        ''' <seealso cref="UltraTree.BeforeDelete"/>
        ''' </remarks>
        Protected Overridable Sub OnAfterDelete(ByVal e As System.EventArgs)
            ' Because the argument is plain EventArgs, an override may be called with any
            ' EventArgs subtype and should not cast it.
            Dim temp As ChangedEventHandler = DirectCast(Me.Events(UltraTree.EVENT_AFTERDELETE), ChangedEventHandler)
            If Not temp Is Nothing Then
                temp(Me, e)
            End If
        End Sub

#End Region 'AfterDelete

#Region "AfterExpand"

        '''<summary>
        ''' Occurs after the node is expanded.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The AfterExpand event occurs after the node is expanded.</p>
        ''' <seealso cref="UltraTreeNode.Expand"/>
        ''' <seealso cref="Infragistics.Win.UltraWinTree.UltraTree.BeforeExpand"/>
        ''' </remarks>
        <LocalizedDescription("LD_UltraTree_E_AfterExpand")> _
        Public Custom Event AfterExpand As AfterNodeChangedEventHandler
            AddHandler(ByVal value As AfterNodeChangedEventHandler)
                ' Keyed separately from AfterCollapse, even though both use
                ' AfterNodeChangedEventHandler.
                Me.Events.AddHandler(UltraTree.EVENT_AFTEREXPAND, value)
            End AddHandler
            RemoveHandler(ByVal value As AfterNodeChangedEventHandler)
                Me.Events.RemoveHandler(UltraTree.EVENT_AFTEREXPAND, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As NodeEventArgs)
            End RaiseEvent
        End Event

        '''<summary>
        ''' Raises the <see cref="AfterExpand"/> event.
        ''' </summary>
        ''' <param name="e">An <see cref="NodeEventArgs"/> containing the event data.</param>
        ''' <remarks>
        ''' <p class="body">The <b>OnAfterExpand</b> method raises the <see cref="UltraTree.AfterExpand"/> 
        ''' event. An event is raised when the node is expanded.</p>
        ''' <seealso cref="UltraTree.AfterExpand"/>
        ''' <seealso cref="UltraTreeNode.Expand"/>
        ''' <seealso cref="Infragistics.Win.UltraWinTree.UltraTree.DisplayCheckBoxes"/>
        ''' </remarks>
        Protected Overridable Sub OnAfterExpand(ByVal e As NodeEventArgs)
            ' Runs after the expand. Handlers that change the tree here do so inside FireEvent,
            ' while the in-progress count for AfterExpand is still raised.
            Dim temp As AfterNodeChangedEventHandler = DirectCast(Me.Events(UltraTree.EVENT_AFTEREXPAND), AfterNodeChangedEventHandler)
            If Not temp Is Nothing Then
                temp(Me, e)
            End If
        End Sub

#End Region 'AfterExpand

#Region "AfterLabelEdit"

        '''<summary>
        ''' Occurs after the label edit is canceled.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The AfterLabelEdit event occurs when the label edit is canceled, or display text is edited.</p>
        ''' <seealso cref="UltraTreeNode.DisplayText"/>
        ''' <seealso cref="UltraTree.BeforeLabelEdit"/>
        ''' </remarks>
        <LocalizedDescription("LD_UltraTree_E_AfterLabelEdit")> _
        Public Custom Event AfterLabelEdit As AfterNodeChangedEventHandler
            AddHandler(ByVal value As AfterNodeChangedEventHandler)
                ' Shares AfterNodeChangedEventHandler with the other after-node events, and only
                ' the EVENT_AFTERLABELEDIT key separates them.
                Me.Events.AddHandler(UltraTree.EVENT_AFTERLABELEDIT, value)
            End AddHandler
            RemoveHandler(ByVal value As AfterNodeChangedEventHandler)
                Me.Events.RemoveHandler(UltraTree.EVENT_AFTERLABELEDIT, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As NodeEventArgs)
            End RaiseEvent
        End Event

        '''<summary>
        ''' Raises the <see cref="AfterLabelEdit"/> event.
        ''' </summary>
        ''' <param name="e">An <see cref="NodeEventArgs"/> containing the event data.</param>
        ''' <remarks>
        ''' <p class="body">The <b>OnAfterLabelEdit</b> method raises the <see cref="UltraTree.AfterLabelEdit"/> 
        ''' event. An event is raised when the field is exited after the end user edits or attempts to edit a <b>DisplayText</b> property.</p>
        ''' <seealso cref="UltraTree.AfterLabelEdit"/>
        ''' <seealso cref="UltraTreeNode.DisplayText"/>
        ''' <seealso cref="Infragistics.Win.UltraWinTree.UltraTree.BeforeLabelEdit"/>
        ''' </remarks>
        Protected Overridable Sub OnAfterLabelEdit(ByVal e As NodeEventArgs)
            ' Handlers run while AfterLabelEdit is counted as in progress by the event manager.
            Dim temp As AfterNodeChangedEventHandler = DirectCast(Me.Events(UltraTree.EVENT_AFTERLABELEDIT), AfterNodeChangedEventHandler)
            If Not temp Is Nothing Then
                temp(Me, e)
            End If
        End Sub

#End Region 'AfterLabelEdit

#Region "AfterPaste"

        '''<summary>
        ''' Occurs after the selected nodes have been pasted.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The AfterPaste event occurs after the selected nodes have been pasted.</p>
        ''' <seealso cref="UltraTree.BeforePaste"/>
        ''' </remarks>
        <LocalizedDescription("LD_UltraTree_E_AfterPaste")> _
        Public Custom Event AfterPaste As AfterPasteEventHandler
            AddHandler(ByVal value As AfterPasteEventHandler)
                ' Paste has three events: BeforePaste, AfterPaste and PasteError. Each is keyed on
                ' its own.
                Me.Events.AddHandler(UltraTree.EVENT_AFTERPASTE, value)
            End AddHandler
            RemoveHandler(ByVal value As AfterPasteEventHandler)
                Me.Events.RemoveHandler(UltraTree.EVENT_AFTERPASTE, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As AfterPasteEventArgs)
            End RaiseEvent
        End Event

        '''<summary>
        ''' Raises the <see cref="AfterPaste"/> event.
        ''' </summary>
        ''' <param name="e">An <see cref="AfterPasteEventArgs"/> containing the event data.</param>
        ''' <remarks>
        ''' <p class="body">The <b>OnAfterPaste</b> method raises the <see cref="UltraTree.AfterPaste"/> 
        ''' event. An event is raised when after the selected node are pasted.</p>
        ''' <seealso cref="UltraTree.AfterPaste"/>
        ''' <seealso cref="UltraTree.BeforePaste"/>
        ''' </remarks>
        Protected Overridable Sub OnAfterPaste(ByVal e As AfterPasteEventArgs)
            ' Handlers receive the AfterPasteEventArgs passed in, unchanged by this method.
            Dim temp As AfterPasteEventHandler = DirectCast(Me.Events(UltraTree.EVENT_AFTERPASTE), AfterPasteEventHandler)
            If Not temp Is Nothing Then
                temp(Me, e)
            End If
        End Sub

#End Region 'AfterPaste

#Region "AfterSelect"

        '''<summary>
        ''' Occurs when the selected node is changed.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The AfterSelect event occurs when the selected node is changed.</p>
        ''' <p class="body">If a new node is selected the SelectEventHandler is always called, however if multiple nodes will be selected the SelectEventHandler is only called once.</p>
        ''' </remarks>
        <LocalizedDescription("LD_UltraTree_E_AfterSelect")> _
        Public Custom Event AfterSelect As AfterNodeSelectEventHandler
            AddHandler(ByVal value As AfterNodeSelectEventHandler)
                ' AfterSelect uses its own AfterNodeSelectEventHandler type, unlike the shared
                ' AfterNodeChangedEventHandler of the other after-events.
                Me.Events.AddHandler(UltraTree.EVENT_AFTERSELECT, value)
            End AddHandler
            RemoveHandler(ByVal value As AfterNodeSelectEventHandler)
                Me.Events.RemoveHandler(UltraTree.EVENT_AFTERSELECT, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As SelectEventArgs)
            End RaiseEvent
        End Event

        '''<summary>
        ''' Raises the <see cref="AfterSelect"/> event.
        ''' </summary>
        ''' <param name="e">An <see cref="SelectEventArgs "/> containing the event data.</param>
        ''' <remarks>
        ''' <p class="body">The <b>OnAfterSelect</b> method raises the <see cref="AfterSelect"/> 
        ''' event. An event is raised when the selected node is changed.</p>
        ''' <seealso cref="UltraTree.AfterSelect"/>
        ''' </remarks>
        Protected Overridable Sub OnAfterSelect(ByVal e As SelectEventArgs)

            ' Handlers run before the appearance pass below. While they run, newly selected nodes
            ' have not yet been flagged for a size recalc.
            Dim temp As AfterNodeSelectEventHandler = DirectCast(Me.Events(UltraTree.EVENT_AFTERSELECT), AfterNodeSelectEventHandler)
            If Not temp Is Nothing Then
                temp(Me, e)
            End If

            ' When nothing was newly selected, for example when the change only removed nodes from
            ' the selection, no recalc is flagged. Deselected nodes are not marked here even if
            ' they have a selected appearance.
            If e.NewSelections.Count = 0 Then
                Return
            End If

            ' Check if a selected node has a selected appearance.  If it does, mark
            ' the node for a recalc.
            '
            Dim needDirtyChildElements As Boolean = False
            ' Every newly selected node that has a selected appearance is flagged, not just the
            ' first. For example, 3 new selections where 2 have such an appearance flag exactly
            ' those 2 nodes.
            For Each node As UltraTreeNode In e.NewSelections
                If node.HasSelectedNodeAppearance Then
                    needDirtyChildElements = True
                    ' RecalcSize is set per node because a selected appearance may change the
                    ' node's size. Nodes without one keep their cached size.
                    node.RecalcSize = True
                End If
            Next
            ' DirtyChildElements runs once after the loop, not once per node, and only if at least
            ' one node was flagged. The UIElement check skips it when the tree has no element yet.
            If needDirtyChildElements AndAlso Not Me.UIElement Is Nothing Then
                ' Overriding OnAfterSelect without calling the base version also skips this step.
                ' Newly selected nodes with a selected appearance would then keep their old size
                ' until something else forces a recalc.
                Me.UIElement.DirtyChildElements()
            End If

        End Sub

#End Region 'AfterSelect

#Region "BeforeActivate"

        '''<summary>
        ''' Occurs before a node is activated.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The BeforeActivate event occurs before a node is activated.</p>
        ''' <seealso cref="UltraTreeNode.Activated"/>
        ''' <seealso cref="UltraTree.ActiveNode"/>
        ''' <seealso cref="UltraTree.AfterActivate"/>
        ''' </remarks>
        <LocalizedDescription("LD_UltraTree_E_BeforeActivate")> _
        Public Custom Event BeforeActivate As BeforeNodeChangedEventHandler
            AddHandler(ByVal value As BeforeNodeChangedEventHandler)
                ' BeforeActivate uses BeforeNodeChangedEventHandler, shared with BeforeCollapse,
                ' BeforeExpand and BeforeLabelEdit. Only the key tells them apart.
                Me.Events.AddHandler(UltraTree.EVENT_BEFOREACTIVATE, value)
            End AddHandler
            RemoveHandler(ByVal value As BeforeNodeChangedEventHandler)
                Me.Events.RemoveHandler(UltraTree.EVENT_BEFOREACTIVATE, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As CancelableNodeEventArgs)
            End RaiseEvent
        End Event

        '''<summary>
        ''' Raises the <see cref="BeforeActivate"/> event.
        ''' </summary>
        ''' <param name="e">An <see cref="CancelableNodeEventArgs"/> containing the event data.</param>
        ''' <remarks>
        ''' <p class="body">The <b>OnBeforeActivate</b> method raises the <see cref="UltraTree.BeforeActivate"/> 
        ''' event. An event is raised when the before a node is activated.</p>
        ''' <seealso cref="UltraTree.BeforeActivate"/>
        ''' <seealso cref="UltraTreeNode.Activated"/>
        ''' <seealso cref="UltraTree.ActiveNode"/>
        ''' <seealso cref="UltraTree.AfterActivate"/>
        ''' </remarks>
        Protected Overridable Sub OnBeforeActivate(ByVal e As CancelableNodeEventArgs)
            ' This method does not inspect the arguments after the handlers return. Any cancel
            ' decision is whatever the handlers left on e, and it is read by the code that called
            ' FireEvent.
            Dim temp As BeforeNodeChangedEventHandler = DirectCast(Me.Events(UltraTree.EVENT_BEFOREACTIVATE), BeforeNodeChangedEventHandler)
            If Not temp Is Nothing Then
                temp(Me, e)
            End If
        End Sub

#End Region 'BeforeActivate

#Region "BeforeCheck"

        '''<summary>
        ''' Occurs before the check box state has changed.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The BeforeCheck event occurs before the check box state has changed.</p>
        ''' <seealso cref="UltraTreeNode.Checked"/>
        ''' <seealso cref="UltraTreeNode.CheckedState"/><seealso cref="Infragistics.Win.UltraWinTree.UltraTree.AfterCheck"/><seealso cref="Infragistics.Win.UltraWinTree.UltraTree.DisplayCheckBoxes"/>
        ''' </remarks>
        <LocalizedDescription("LD_UltraTree_E_BeforeCheck")> _
        Public Custom Event BeforeCheck As BeforeCheckEventHandler
            AddHandler(ByVal value As BeforeCheckEventHandler)
                ' BeforeCheck has its own argument type, BeforeCheckEventArgs, rather than the
                ' CancelableNodeEventArgs used by most node before-events.
                Me.Events.AddHandler(UltraTree.EVENT_BEFORECHECK, value)
            End AddHandler
            RemoveHandler(ByVal value As BeforeCheckEventHandler)
                Me.Events.RemoveHandler(UltraTree.EVENT_BEFORECHECK, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As BeforeCheckEventArgs)
            End RaiseEvent
        End Event

        '''<summary>
        ''' Raises the <see cref="BeforeCheck"/> event.
        ''' </summary>
        ''' <param name="e">An <see cref="BeforeCheckEventArgs"/> containing the event data.</param>
        ''' <remarks>
        ''' <p class="body">The <b>OnBeforeCheck</b> method raises the <see cref="UltraTree.BeforeCheck"/> 
        ''' event. An event is raised before a node is before the check box state has changed.</p>
        ''' <seealso cref="UltraTree.BeforeCheck"/>
        ''' <seealso cref="UltraTreeNode.Checked"/>
        ''' <seealso cref="UltraTreeNode.CheckedState"/><seealso cref="Infragistics.Win.UltraWinTree.UltraTree.AfterCheck"/><seealso cref="Infragistics.Win.UltraWinTree.UltraTree.DisplayCheckBoxes"/>
        ''' </remarks>
        Protected Overridable Sub OnBeforeCheck(ByVal e As BeforeCheckEventArgs)
            ' When no handler is attached, e is returned exactly as the caller built it, so the
            ' caller's defaults decide the outcome.
            Dim temp As BeforeCheckEventHandler = DirectCast(Me.Events(UltraTree.EVENT_BEFORECHECK), BeforeCheckEventHandler)
            If Not temp Is Nothing Then
                temp(Me, e)
            End If
        End Sub

#End Region 'BeforeCheck

#Region "BeforeCollapse"

        '''<summary>
        ''' Occurs before a node is collapsed.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The BeforeCollapse event occurs before the node is collapsed.</p>
        ''' <seealso cref="UltraTreeNode.Collapse"/>
        ''' <seealso cref="Infragistics.Win.UltraWinTree.UltraTree.AfterCollapse"/><seealso cref="Infragistics.Win.UltraWinTree.UltraTree.DisplayCheckBoxes"/>
        ''' </remarks>
        <LocalizedDescription("LD_UltraTree_E_BeforeCollapse")> _
        Public Custom Event BeforeCollapse As BeforeNodeChangedEventHandler
            AddHandler(ByVal value As BeforeNodeChangedEventHandler)
                ' Keyed separately from BeforeExpand, although both use the same delegate type.
                Me.Events.AddHandler(UltraTree.EVENT_BEFORECOLLAPSE, value)
            End AddHandler
            RemoveHandler(ByVal value As BeforeNodeChangedEventHandler)
                Me.Events.RemoveHandler(UltraTree.EVENT_BEFORECOLLAPSE, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As CancelableNodeEventArgs)
            End RaiseEvent
        End Event

        '''<summary>
        ''' Raises the <see cref="BeforeCollapse"/> event.
        ''' </summary>
        ''' <param name="e">An <see cref="CancelableNodeEventArgs"/> containing the event data.</param>
        ''' <remarks>
        ''' <p class="body">The <b>OnBeforeCollapse</b> method raises the <see cref="UltraTree.BeforeCollapse"/> 
        ''' event. An event is raised before a collapse a node.</p>
        ''' <seealso cref="UltraTree.BeforeCollapse"/>
        ''' <seealso cref="UltraTreeNode.Collapse"/>
        ''' <seealso cref="Infragistics.Win.UltraWinTree.UltraTree.AfterCollapse"/><seealso cref="Infragistics.Win.UltraWinTree.UltraTree.DisplayCheckBoxes"/>
        ''' </remarks>
        Protected Overridable Sub OnBeforeCollapse(ByVal e As CancelableNodeEventArgs)
            ' Every attached handler runs even if an earlier one has already set e to cancel. Each
            ' later handler sees and may change that earlier choice.
            Dim temp As BeforeNodeChangedEventHandler = DirectCast(Me.Events(UltraTree.EVENT_BEFORECOLLAPSE), BeforeNodeChangedEventHandler)
            If Not temp Is Nothing Then
                temp(Me, e)
            End If
        End Sub

#End Region 'BeforeCollapse

#Region "BeforeCopy"

        '''<summary>
        ''' Occurs before the selected nodes has been copied.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The BeforeCopy event occurs before the selected nodes is copied.</p>
        ''' <seealso cref="UltraTree.AfterCopy"/><seealso cref="Infragistics.Win.UltraWinTree.UltraTree.Copy"/>
        ''' </remarks>
        <LocalizedDescription("LD_UltraTree_E_BeforeCopy")> _
        Public Custom Event BeforeCopy As BeforeCopyEventHandler
            AddHandler(ByVal value As BeforeCopyEventHandler)
                ' BeforeCopy, BeforeCut and BeforePaste each have their own argument and delegate
                ' types. A handler for one cannot be attached to another.
                Me.Events.AddHandler(UltraTree.EVENT_BEFORECOPY, value)
            End AddHandler
            RemoveHandler(ByVal value As BeforeCopyEventHandler)
                Me.Events.RemoveHandler(UltraTree.EVENT_BEFORECOPY, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As BeforeCopyEventArgs)
            End RaiseEvent
        End Event

        '''<summary>
        ''' Raises the <see cref="BeforeCopy"/> event.
        ''' </summary>
        ''' <param name="e">An <see cref="BeforeCopyEventArgs"/> containing the event data.</param>
        ''' <remarks>
        ''' <p class="body">The <b>OnBeforeCopy</b> method raises the <see cref="UltraTree.BeforeCopy"/> 
        ''' event. An event is raised before a copy selected nodes.</p>
        ''' <seealso cref="UltraTree.BeforeCopy"/>
        ''' <seealso cref="UltraTree.Copy"/>
        ''' <seealso cref="Infragistics.Win.UltraWinTree.UltraTree.AfterCopy"/>
        ''' </remarks>
        Protected Overridable Sub OnBeforeCopy(ByVal e As BeforeCopyEventArgs)
            ' With no subscribers this does nothing, and the caller proceeds according to the
            ' unchanged e.
            Dim temp As BeforeCopyEventHandler = DirectCast(Me.Events(UltraTree.EVENT_BEFORECOPY), BeforeCopyEventHandler)
            If Not temp Is Nothing Then
                temp(Me, e)
            End If
        End Sub

#End Region 'BeforeCopy

#Region "BeforeCut"

        '''<summary>
        ''' Occurs before the selected nodes have been cut.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The BeforeCut event occurs before the selected node is cut.</p>
        ''' <seealso cref="UltraTree.AfterCut"/><seealso cref="Infragistics.Win.UltraWinTree.UltraTree.Cut"/>
        ''' </remarks>
        <LocalizedDescription("LD_UltraTree_E_BeforeCut")> _
        Public Custom Event BeforeCut As BeforeCutEventHandler
            AddHandler(ByVal value As BeforeCutEventHandler)
                ' Same keyed pattern as BeforeCopy, using the EVENT_BEFORECUT key.
                Me.Events.AddHandler(UltraTree.EVENT_BEFORECUT, value)
            End AddHandler
            RemoveHandler(ByVal value As BeforeCutEventHandler)
                Me.Events.RemoveHandler(UltraTree.EVENT_BEFORECUT, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As BeforeCutEventArgs)
            End RaiseEvent
        End Event

        '''<summary>
        ''' Raises the <see cref="BeforeCut"/> event.
        ''' </summary>
        ''' <param name="e">An <see cref="BeforeCutEventArgs"/> containing the event data.</param>
        ''' <remarks>
        ''' <p class="body">The <b>OnBeforeCut</b> method raises the <see cref="UltraTree.BeforeCut"/> 
        ''' event. An event is raised before the selected nodes has been cut.</p>
        ''' <seealso cref="UltraTree.BeforeCut"/>
        ''' <seealso cref="UltraTree.Cut"/>
        ''' <seealso cref="Infragistics.Win.UltraWinTree.UltraTree.AfterCut"/>
        ''' </remarks>
        Protected Overridable Sub OnBeforeCut(ByVal e As BeforeCutEventArgs)
            ' Handlers see the BeforeCutEventArgs built by the caller, and any changes they make
            ' are visible to the caller afterward.
            Dim temp As BeforeCutEventHandler = DirectCast(Me.Events(UltraTree.EVENT_BEFORECUT), BeforeCutEventHandler)
            If Not temp Is Nothing Then
                temp(Me, e)
            End If
        End Sub

#End Region 'BeforeCut

#Region "BeforeDelete"

        '''<summary>
        ''' Occurs before the selected nodes has been deleted.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The BeforeDelete event occurs before the selected node(s) are deleted.</p>
        ''' <seealso cref="Infragistics.Win.UltraWinTree.UltraTree.AfterDelete"/><seealso cref="Infragistics.Win.UltraWinTree.UltraTree.DeleteSelectedNodes"/>
        ''' </remarks>
        <LocalizedDescription("LD_UltraTree_E_BeforeDelete")> _
        Public Custom Event BeforeDelete As BeforeNodeDeleteChangedEventHandler
            AddHandler(ByVal value As BeforeNodeDeleteChangedEventHandler)
                ' BeforeDelete carries BeforeNodesDeletedEventArgs, while the matching AfterDelete
                ' carries only plain EventArgs.
                Me.Events.AddHandler(UltraTree.EVENT_BEFOREDELETE, value)
            End AddHandler
            RemoveHandler(ByVal value As BeforeNodeDeleteChangedEventHandler)
                Me.Events.RemoveHandler(UltraTree.EVENT_BEFOREDELETE, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As BeforeNodesDeletedEventArgs)
            End RaiseEvent
        End Event

        '''<summary>
        ''' Raises the <see cref="BeforeDelete"/> event.
        ''' </summary>
        ''' <param name="e">An <see cref="BeforeNodesDeletedEventArgs"/> containing the event data.</param>
        ''' <remarks>
        ''' <p class="body">The <b>OnBeforeDelete</b> method raises the <see cref="UltraTree.BeforeDelete"/> 
        ''' event. An event is raised before the selected nodes has been deleted.</p>
        ''' <seealso cref="UltraTree.BeforeDelete"/>
        ''' <seealso cref="Infragistics.Win.UltraWinTree.UltraTree.AfterDelete"/><seealso cref="Infragistics.Win.UltraWinTree.UltraTree.DeleteSelectedNodes"/>
        ''' </remarks>
        Protected Overridable Sub OnBeforeDelete(ByVal e As BeforeNodesDeletedEventArgs)
            ' The last handler to write to e wins, because all handlers share one argument
            ' instance.
            Dim temp As BeforeNodeDeleteChangedEventHandler = DirectCast(Me.Events(UltraTree.EVENT_BEFOREDELETE), BeforeNodeDeleteChangedEventHandler)
            If Not temp Is Nothing Then
                temp(Me, e)
            End If
        End Sub

#End Region 'BeforeDelete

#Region "BeforeExpand"

        '''<summary>
        ''' Occurs before a node is expanded.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The BeforeExpand event occurs when before the node is expanded.</p>
        ''' <seealso cref="UltraTreeNode.Expand"/>
        ''' <seealso cref="UltraTree.AfterExpand"/>
        ''' </remarks>
        <LocalizedDescription("LD_UltraTree_E_BeforeExpand")> _
        Public Custom Event BeforeExpand As BeforeNodeChangedEventHandler
            AddHandler(ByVal value As BeforeNodeChangedEventHandler)
                ' Uses the shared BeforeNodeChangedEventHandler type with its own key.
                Me.Events.AddHandler(UltraTree.EVENT_BEFOREEXPAND, value)
            End AddHandler
            RemoveHandler(ByVal value As BeforeNodeChangedEventHandler)
                Me.Events.RemoveHandler(UltraTree.EVENT_BEFOREEXPAND, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As CancelableNodeEventArgs)
            End RaiseEvent
        End Event

        '''<summary>
        ''' Raises the <see cref="BeforeExpand"/> event.
        ''' </summary>
        ''' <param name="e">An <see cref="CancelableNodeEventArgs"/> containing the event data.</param>
        ''' <remarks>
        ''' <p class="body">The <b>OnBeforeExpand</b> method raises the <see cref="UltraTree.BeforeExpand"/> 
        ''' event. An event is raised before a node is expanded.</p>
        ''' <seealso cref="UltraTree.BeforeExpand"/>
        ''' <seealso cref="UltraTreeNode.Expand"/>
        ''' <seealso cref="UltraTree.AfterExpand"/>
        ''' </remarks>
        Protected Overridable Sub OnBeforeExpand(ByVal e As CancelableNodeEventArgs)
            ' If a handler throws, the exception passes out of FireEvent after the in-progress
            ' count is restored.
            Dim temp As BeforeNodeChangedEventHandler = DirectCast(Me.Events(UltraTree.EVENT_BEFOREEXPAND), BeforeNodeChangedEventHandler)
            If Not temp Is Nothing Then
                temp(Me, e)
            End If
        End Sub

#End Region 'BeforeExpand

#Region "BeforeLabelEdit"

        '''<summary>
        ''' Occurs before label editing is started.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The BeforeLabelEdit event occurs when the label edit is canceled.</p>
        ''' <seealso cref="UltraTreeNode.DisplayText"/>
        ''' <seealso cref="UltraTree.AfterLabelEdit"/>
        ''' </remarks>
        <LocalizedDescription("LD_UltraTree_E_BeforeLabelEdit")> _
        Public Custom Event BeforeLabelEdit As BeforeNodeChangedEventHandler
            AddHandler(ByVal value As BeforeNodeChangedEventHandler)
                ' BeforeLabelEdit uses CancelableNodeEventArgs, the same argument type as
                ' BeforeExpand and BeforeCollapse.
                Me.Events.AddHandler(UltraTree.EVENT_BEFORELABELEDIT, value)
            End AddHandler
            RemoveHandler(ByVal value As BeforeNodeChangedEventHandler)
                Me.Events.RemoveHandler(UltraTree.EVENT_BEFORELABELEDIT, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As CancelableNodeEventArgs)
            End RaiseEvent
        End Event

        '''<summary>
        ''' Raises the <see cref="BeforeLabelEdit"/> event.
        ''' </summary>
        ''' <param name="e">An <see cref="CancelableNodeEventArgs "/> containing the event data.</param>
        ''' <remarks>
        ''' <p class="body">The <b>OnBeforeLabelEdit</b> method raises the <see cref="UltraTree.BeforeLabelEdit"/> 
        ''' event. An event is raised before label editing is started.</p>
        ''' <seealso cref="UltraTree.BeforeLabelEdit"/>
        ''' <seealso cref="UltraTreeNode.DisplayText"/>
        ''' <seealso cref="UltraTree.AfterLabelEdit"/>
        ''' </remarks>
        Protected Overridable Sub OnBeforeLabelEdit(ByVal e As CancelableNodeEventArgs)
            ' Nothing here starts or stops editing. The method only hands e to handlers and
            ' returns.
            Dim temp As BeforeNodeChangedEventHandler = DirectCast(Me.Events(UltraTree.EVENT_BEFORELABELEDIT), BeforeNodeChangedEventHandler)
            If Not temp Is Nothing Then
                temp(Me, e)
            End If
        End Sub

#End Region 'BeforeLabelEdit

#Region "BeforePaste"

        '''<summary>
        ''' Occurs before the selected nodes are pasted.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The BeforePaste event occurs before the selected nodes are pasted.</p>
        ''' <seealso cref="UltraTree.AfterPaste"/><seealso cref="Infragistics.Win.UltraWinTree.UltraTree.Paste"/>
        ''' </remarks>
        <LocalizedDescription("LD_UltraTree_E_BeforePaste")> _
        Public Custom Event BeforePaste As BeforePasteEventHandler
            AddHandler(ByVal value As BeforePasteEventHandler)
                ' The delegate type is BeforePasteEventHandler, and a handler of any other paste
                ' delegate type will not compile against this event.
                Me.Events.AddHandler(UltraTree.EVENT_BEFOREPASTE, value)
            End AddHandler
            RemoveHandler(ByVal value As BeforePasteEventHandler)
                Me.Events.RemoveHandler(UltraTree.EVENT_BEFOREPASTE, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As BeforePasteEventArgs)
            End RaiseEvent
        End Event

        '''<summary>
        ''' Raises the <see cref="BeforePaste"/> event.
        ''' </summary>
        ''' <param name="e">An <see cref="BeforePasteEventArgs"/> containing the event data.</param>
        ''' <remarks>
        ''' <p class="body">The <b>OnBeforePaste</b> method raises the <see cref="UltraTree.BeforePaste"/> 
        ''' event. An event is raised before a paste selected nodes.</p>
        ''' <seealso cref="UltraTree.BeforePaste"/>
        ''' <seealso cref="UltraTree.Paste"/>
        ''' <seealso cref="Infragistics.Win.UltraWinTree.UltraTree.AfterPaste"/>
        ''' </remarks>
        Protected Overridable Sub OnBeforePaste(ByVal e As BeforePasteEventArgs)
            ' Same lookup-then-invoke pattern, and nothing happens when no handlers are attached.
            Dim temp As BeforePasteEventHandler = DirectCast(Me.Events(UltraTree.EVENT_BEFOREPASTE), BeforePasteEventHandler)
            If Not temp Is Nothing Then
                temp(Me, e)
            End If
        End Sub

#End Region 'BeforePaste

#Region "BeforeSelect"

        '''<summary>
        ''' Occurs before the selection is changed.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The BeforeSelect event occurs before the selected node is changed.</p>
        ''' </remarks>
        <LocalizedDescription("LD_UltraTree_E_BeforeSelect")> _
        Public Custom Event BeforeSelect As BeforeNodeSelectEventHandler
            AddHandler(ByVal value As BeforeNodeSelectEventHandler)
                ' BeforeSelect has its own delegate and argument types, separate from the
                ' node-changed events.
                Me.Events.AddHandler(UltraTree.EVENT_BEFORESELECT, value)
            End AddHandler
            RemoveHandler(ByVal value As BeforeNodeSelectEventHandler)
                Me.Events.RemoveHandler(UltraTree.EVENT_BEFORESELECT, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As BeforeSelectEventArgs)
            End RaiseEvent
        End Event

        '''<summary>
        ''' Raises the <see cref="BeforeSelect"/> event.
        ''' </summary>
        ''' <param name="e">An <see cref="BeforeSelectEventArgs "/> containing the event data.</param>
        ''' <remarks>
        ''' <p class="body">The <b>OnBeforeSelect</b> method raises the <see cref="BeforeSelect"/> 
        ''' event. An event is raised when the selected node is changed.</p>
        ''' <seealso cref="UltraTree.BeforeSelect"/>
        ''' </remarks>
        Protected Overridable Sub OnBeforeSelect(ByVal e As BeforeSelectEventArgs)
            ' Unlike OnAfterSelect, this method has no follow-up work after the handlers run, so
            ' an override can skip the base call without losing any internal step shown here.
            Dim temp As BeforeNodeSelectEventHandler = DirectCast(Me.Events(UltraTree.EVENT_BEFORESELECT), BeforeNodeSelectEventHandler)
            If Not temp Is Nothing Then
                temp(Me, e)
            End If
        End Sub

#End Region 'BeforeSelect

#Region "PasteError"

        '''<summary>
        ''' Occurs when a paste error has been encountered.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The PasteError event occurs when a paste cannot be completed.</p>
        ''' <seealso cref="UltraTree.BeforePaste"/><seealso cref="Infragistics.Win.UltraWinTree.UltraTree.Paste"/>
        ''' </remarks>
        <LocalizedDescription("LD_UltraTree_E_PasteError")> _
        Public Custom Event PasteError As PasteErrorEventHandler
            AddHandler(ByVal value As PasteErrorEventHandler)
                ' PasteError is keyed on its own and is raised only through FireEvent's PasteError
                ' case.
                Me.Events.AddHandler(UltraTree.EVENT_PASTEERROR, value)
            End AddHandler
            RemoveHandler(ByVal value As PasteErrorEventHandler)
                Me.Events.RemoveHandler(UltraTree.EVENT_PASTEERROR, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As PasteErrorEventArgs)
            End RaiseEvent
        End Event

        '''<summary>
        ''' Raises the <see cref="PasteError"/> Event.
        ''' </summary>
        ''' <param name="e">An <see cref="PasteErrorEventArgs"/> containing the event data.</param>
        ''' <remarks>
        ''' <p class="body">The <b>OnPasteError</b> method raises the <see cref="UltraTree.PasteError"/> 
        ''' event. An event is raised when a paste error has been encountered.</p>
        ''' <seealso cref="UltraTree.PasteError"/>
        ''' <seealso cref="UltraTree.BeforePaste"/>
        ''' <seealso cref="UltraTree.Paste"/>
        ''' </remarks>
        Protected Overridable Sub OnPasteError(ByVal e As PasteErrorEventArgs)
            ' If no handler is attached, this method neither throws nor records the error. The
            ' PasteErrorEventArgs is simply dropped here.
            Dim temp As PasteErrorEventHandler = DirectCast(Me.Events(UltraTree.EVENT_PASTEERROR), PasteErrorEventHandler)
            If Not temp Is Nothing Then
                temp(Me, e)
            End If
        End Sub

#End Region 'PasteError

#Region "Scroll"

        '''<summary>
        ''' Occurs when new scroll position is selected.
        ''' </summary>
        <LocalizedDescription("LD_UltraTree_E_Scroll")> _
        Public Custom Event Scroll As TreeScrollEventHandler
            AddHandler(ByVal value As TreeScrollEventHandler)
                ' Scroll uses TreeScrollEventHandler and TreeScrollEventArgs, not the Windows
                ' Forms scroll event types.
                Me.Events.AddHandler(UltraTree.EVENT_SCROLL, value)
            End AddHandler
            RemoveHandler(ByVal value As TreeScrollEventHandler)
                Me.Events.RemoveHandler(UltraTree.EVENT_SCROLL, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As TreeScrollEventArgs)
            End RaiseEvent
        End Event

        '''<summary>
        ''' Raises the <see cref="Scroll"/> Event.
        ''' </summary>
        ''' <param name="e">An <see cref="TreeScrollEventArgs "/> containing the event data.</param>
        ''' <remarks>
        ''' <p class="body">The <b>OnScroll</b> method raises the <see cref="UltraTree.Scroll"/> 
        ''' event. An event is raised when a new scroll position is selected.</p>
        ''' <seealso cref="UltraTree.Scroll"/>
        ''' </remarks>
        Protected Overridable Sub OnScroll(ByVal e As TreeScrollEventArgs)

            ' Handlers run inside FireEvent, so while they run the Scroll id is counted as in
            ' progress.
            Dim temp As TreeScrollEventHandler = DirectCast(Me.Events(UltraTree.EVENT_SCROLL), TreeScrollEventHandler)
            If Not temp Is Nothing Then
                temp(Me, e)
            End If
        End Sub

#End Region 'Scroll

#Region "SelectionDragStart"

        '''<summary>
        ''' Occurs before drag and drop is initiated for selected nodes
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The SelectionDragStart event occurs when the SelectionDrag action is triggered and there are nodes selected in the tree when the drag begins.</p>
        ''' <seealso cref="UltraTreeNode.Selected"/>
        ''' <seealso cref="UltraTree.Nodes"/>
        ''' <seealso cref="UltraTree.AllowDrop"/>
        ''' <seealso cref="UltraTree.Drop"/>
        ''' </remarks>
        <LocalizedDescription("LD_UltraTree_E_SelectionDragStart")> _
        Public Custom Event SelectionDragStart As EventHandler
            AddHandler(ByVal value As EventHandler)
                ' Declared with the plain EventHandler type, so handlers get only the sender and
                ' an empty EventArgs.
                Me.Events.AddHandler(UltraTree.EVENT_SELECTIONDRAGSTART, value)
            End AddHandler
            RemoveHandler(ByVal value As EventHandler)
                Me.Events.RemoveHandler(UltraTree.EVENT_SELECTIONDRAGSTART, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
            End RaiseEvent
        End Event

        '''<summary>
        ''' Raises the <see cref="SelectionDragStart"/> Event.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The <b>OnSelectionDragStart</b> method raises the <see cref="UltraTree.SelectionDragStart"/> 
        ''' event. An event is raised before drag and drop is initiated for selected node.</p>
        ''' <seealso cref="UltraTree.SelectionDragStart"/>
        ''' <seealso cref="UltraTreeNode.Selected"/>
        ''' <seealso cref="UltraTree.Nodes"/>
        ''' <seealso cref="UltraTree.AllowDrop"/>
        ''' <seealso cref="UltraTree.Drop"/>
        ''' </remarks>
        Protected Overridable Sub OnSelectionDragStart()

            ' Same keyed lookup as the other events. When no handler is attached, no EventArgs is
            ' created.
            Dim temp As EventHandler = DirectCast(Me.Events(UltraTree.EVENT_SELECTIONDRAGSTART), EventHandler)
            If Not temp Is Nothing Then
                ' A new EventArgs is created on each call, and the e given to FireEvent is never
                ' passed on for this event.
                temp(Me, New EventArgs())
            End If
        End Sub

#End Region 'SelectionDragStart

#Region "ValidateLabelEdit"

        '''<summary>
        ''' Occurs after the label edit is canceled.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The ValidateLabelEdit event occurs after the EditText is changed, but before editing has completed.</p>
        ''' </remarks>
        <LocalizedDescription("LD_UltraTree_E_event")> _
        Public Custom Event ValidateLabelEdit As ValidateLabelEditEventHandler
            AddHandler(ByVal value As ValidateLabelEditEventHandler)
                ' ValidateLabelEdit has its own delegate and argument types, keyed by
                ' EVENT_VALIDATELABELEDIT.
                Me.Events.AddHandler(UltraTree.EVENT_VALIDATELABELEDIT, value)
            End AddHandler
            RemoveHandler(ByVal value As ValidateLabelEditEventHandler)
                Me.Events.RemoveHandler(UltraTree.EVENT_VALIDATELABELEDIT, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ValidateLabelEditEventArgs)
            End RaiseEvent
        End Event

        '''<summary>
        ''' Raises the <see cref="ValidateLabelEdit"/> event.
        ''' </summary>
        ''' <param name="e">An <see cref="ValidateLabelEditEventArgs"/> containing the event data.</param>
        ''' <remarks>
        ''' <p class="body">The <b>OnValidateLabelEdit</b> method raises the <see cref="UltraTree.ValidateLabelEdit"/> 
        ''' event. An event is raised after the end user edits or attempts to edit a <b>EditorControl</b>.</p>
        ''' <seealso cref="UltraTree.ValidateLabelEdit"/>
        ''' </remarks>
        Protected Overridable Sub OnValidateLabelEdit(ByVal e As ValidateLabelEditEventArgs)
            ' Handlers share the ValidateLabelEditEventArgs instance, so the caller reads the
            ' combined result of all of them after this returns.
            Dim temp As ValidateLabelEditEventHandler = DirectCast(Me.Events(UltraTree.EVENT_VALIDATELABELEDIT), ValidateLabelEditEventHandler)
            If Not temp Is Nothing Then
                temp(Me, e)
            End If
        End Sub

#End Region 'ValidateLabelEdit

#Region "AfterNodeLayoutItemResize"

        '''<summary>
        ''' Occurs after the NodeLayoutItem has been resized.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The AfterNodeLayoutItemResize event occurs when the item in node layout is resized.</p>
        ''' </remarks>
        <LocalizedDescription("LD_UltraTree_E_AfterNodeLayoutItemResize")> _
        Public Custom Event AfterNodeLayoutItemResize As AfterNodeLayoutItemResizeEventHandler
            AddHandler(ByVal value As AfterNodeLayoutItemResizeEventHandler)
                ' The resize events come in a before/after pair keyed separately. Span resizing
                ' has its own second pair further down.
                Me.Events.AddHandler(UltraTree.EVENT_AFTERNODELAYOUTITEMRESIZE, value)
            End AddHandler
            RemoveHandler(ByVal value As AfterNodeLayoutItemResizeEventHandler)
                Me.Events.RemoveHandler(UltraTree.EVENT_AFTERNODELAYOUTITEMRESIZE, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As AfterNodeLayoutItemResizeEventArgs)
            End RaiseEvent
        End Event

        '''<summary>
        ''' Raises the <see cref="AfterNodeLayoutItemResize"/> event.
        ''' </summary>
        ''' <param name="e">An <see cref="AfterNodeLayoutItemResizeEventArgs"/> containing the event data.</param>
        ''' <remarks>
        ''' <p class="body">The <b>OnAfterNodeLayoutItemResize</b> method raises the <see cref="UltraTree.AfterNodeLayoutItemResize"/> 
        ''' event. An event is raised after an item is resized.</p>
        ''' </remarks>
        Protected Overridable Sub OnAfterNodeLayoutItemResize(ByVal e As AfterNodeLayoutItemResizeEventArgs)
            ' Handlers receive the AfterNodeLayoutItemResizeEventArgs passed to FireEvent,
            ' unchanged by this method.
            Dim temp As AfterNodeLayoutItemResizeEventHandler = DirectCast(Me.Events(UltraTree.EVENT_AFTERNODELAYOUTITEMRESIZE), AfterNodeLayoutItemResizeEventHandler)
            If Not temp Is Nothing Then
                temp(Me, e)
            End If
        End Sub

#End Region 'AfterNodeLayoutItemResize

#Region "AfterSortChange"

        '''<summary>
        ''' Occurs when the sorted column has changed.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The SortChanged event occurs when the sort criteria for an UltraTree is modified.</p>
        ''' </remarks>
        <LocalizedDescription("LD_UltraTree_E_AfterSortChange")> _
        <LocalizedCategory("LC_Behavior")> _
        Public Custom Event AfterSortChange As AfterSortChangeEventHandler
            AddHandler(ByVal value As AfterSortChangeEventHandler)
                ' Sorting events come as a BeforeSortChange/AfterSortChange pair, each with its
                ' own delegate type and key.
                Me.Events.AddHandler(UltraTree.EVENT_AFTERSORTCHANGE, value)
            End AddHandler
            RemoveHandler(ByVal value As AfterSortChangeEventHandler)
                Me.Events.RemoveHandler(UltraTree.EVENT_AFTERSORTCHANGE, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As AfterSortChangeEventArgs)
            End RaiseEvent
        End Event

        '''<summary>
        ''' Raises the <see cref="AfterSortChange"/> event.
        ''' </summary>
        ''' <param name="e">An <see cref="AfterSortChangeEventArgs"/> containing the event data.</param>
        ''' <remarks>
        ''' <p class="body">The <b>OnSortChanged</b> method raises the <see cref="UltraTree.AfterSortChange"/> 
        ''' event. An event is raised when the sort criteria for an UltraTree is modified.</p>
        ''' </remarks>
        Protected Overridable Sub OnAfterSortChange(ByVal e As AfterSortChangeEventArgs)
            ' With no subscribers this does nothing, because the lookup returns Nothing.
            Dim temp As AfterSortChangeEventHandler = DirectCast(Me.Events(UltraTree.EVENT_AFTERSORTCHANGE), AfterSortChangeEventHandler)
            If Not temp Is Nothing Then
                temp(Me, e)
            End If
        End Sub

#End Region 'AfterSortChange

#Region "BeforeNodeLayoutItemResize"

        '''<summary>
        ''' Occurs before an item in node layout is resized.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The BeforeNodeLayoutItemResize event occurs before an item in node layout is resized.</p>
        ''' </remarks>
        <LocalizedCategory("LC_Behavior")> _
        <LocalizedDescription("LD_UltraTree_E_BeforeNodeLayoutItemResize")> _
        Public Custom Event BeforeNodeLayoutItemResize As BeforeNodeLayoutItemResizeEventHandler
            AddHandler(ByVal value As BeforeNodeLayoutItemResizeEventHandler)
                ' The before-resize event is keyed separately from the after-resize event, even
                ' though both relate to the same item.
                Me.Events.AddHandler(UltraTree.EVENT_BEFORENODELAYOUTITEMRESIZE, value)
            End AddHandler
            RemoveHandler(ByVal value As BeforeNodeLayoutItemResizeEventHandler)
                Me.Events.RemoveHandler(UltraTree.EVENT_BEFORENODELAYOUTITEMRESIZE, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As BeforeNodeLayoutItemResizeEventArgs)
            End RaiseEvent
        End Event

        '''<summary>
        ''' Raises the <see cref="BeforeNodeLayoutItemResize"/> event.
        ''' </summary>
        ''' <param name="e">An <see cref="BeforeNodeLayoutItemResizeEventArgs"/> containing the event data.</param>
        ''' <remarks>
        ''' <p class="body">The <b>OnBeforeNodeLayoutItemResize</b> method raises the <see cref="UltraTree.BeforeNodeLayoutItemResize"/> 
        ''' event. An event is raised before an item is resized.</p>
        ''' </remarks>
        Protected Overridable Sub OnBeforeNodeLayoutItemResize(ByVal e As BeforeNodeLayoutItemResizeEventArgs)
            ' Whatever the handlers set on e is what the caller sees. This method adds no check of
            ' its own.
            Dim temp As BeforeNodeLayoutItemResizeEventHandler = DirectCast(Me.Events(UltraTree.EVENT_BEFORENODELAYOUTITEMRESIZE), BeforeNodeLayoutItemResizeEventHandler)
            If Not temp Is Nothing Then
                temp(Me, e)
            End If
        End Sub

#End Region 'BeforeNodeLayoutItemResize

#Region "BeforeSortChange"

        '''<summary>
        ''' Occurs before the sorted column is changed.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The BeforeSortChange event occurs when the sort criteria for an UltraTree is about to change.  This event allows you to cancel the sort action.</p>
        ''' </remarks>
        <LocalizedDescription("LD_UltraTree_E_BeforeSortChange")> _
        <LocalizedCategory("LC_Behavior")> _
        Public Custom Event BeforeSortChange As BeforeSortChangeEventHandler
            AddHandler(ByVal value As BeforeSortChangeEventHandler)
                ' Same add/remove pattern with the EVENT_BEFORESORTCHANGE key. FireEvent
                ' dispatches this id through its BeforeSortChange case.
                Me.Events.AddHandler(UltraTree.EVENT_BEFORESORTCHANGE, value)
            End AddHandler
            RemoveHandler(ByVal value As BeforeSortChangeEventHandler)
                Me.Events.RemoveHandler(UltraTree.EVENT_BEFORESORTCHANGE, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As BeforeSortChangeEventArgs)
            End RaiseEvent
        End Event

#End Region 'BeforeSortChange

#Region "NAS 8.2 - Binding Support"

#Region "InitializeDataNode"

        ''' <summary>
        ''' The data-binding events use the same keyed storage. They reach handlers only through
        ''' FireEvent, so they are also dropped while the tree is initializing.
        ''' </summary>
        <LocalizedDescription("LD_UltraTree_E_InitializeDataNode")> _
        <LocalizedCategory("LC_Behavior")> _
        Public Custom Event InitializeDataNode As InitializeDataNodeEventHandler
            AddHandler(ByVal value As InitializeDataNodeEventHandler)
                ' The key here must match the one read when InitializeDataNode is raised, or
                ' handlers are stored but never called.
                Me.Events.AddHandler(UltraTree.EVENT_INITIALIZEDATANODE, value)
            End AddHandler
            RemoveHandler(ByVal value As InitializeDataNodeEventHandler)
                Me.Events.RemoveHandler(UltraTree.EVENT_INITIALIZEDATANODE, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As InitializeDataNodeEventArgs)
            End RaiseEvent
        End Event

#End Region 'InitializeDataNode

        ''' <summary>
        ''' The before and after populate events have separate keys and delegate types, so a handler
        ''' written for one cannot be attached to the other.
        ''' </summary>
        <LocalizedDescription("LD_UltraTree_E_BeforeDataNodesCollectionPopulated")> _
        <LocalizedCategory("LC_Behavior")> _
        Public Custom Event BeforeDataNodesCollectionPopulated As BeforeDataNodesCollectionPopulatedEventHandler
            AddHandler(ByVal value As BeforeDataNodesCollectionPopulatedEventHandler)
                ' The stored key is EVENT_BEFORENODESCOLLECTIONPOPULATED. Its name does not
                ' contain "Data", so searches for the event name will not find it.
                Me.Events.AddHandler(UltraTree.EVENT_BEFORENODESCOLLECTIONPOPULATED, value)
            End AddHandler
            RemoveHandler(ByVal value As BeforeDataNodesCollectionPopulatedEventHandler)
                Me.Events.RemoveHandler(UltraTree.EVENT_BEFORENODESCOLLECTIONPOPULATED, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As BeforeDataNodesCollectionPopulatedEventArgs)
            End RaiseEvent
        End Event

        <LocalizedCategory("LC_Behavior")> _
        <LocalizedDescription("LD_UltraTree_E_AfterDataNodesCollectionPopulated")> _
        Public Custom Event AfterDataNodesCollectionPopulated As AfterDataNodesCollectionPopulatedEventHandler
            AddHandler(ByVal value As AfterDataNodesCollectionPopulatedEventHandler)
                ' The stored key is EVENT_AFTERNODESCOLLECTIONPOPULATED. As with the before event,
                ' the key name leaves out "Data".
                Me.Events.AddHandler(UltraTree.EVENT_AFTERNODESCOLLECTIONPOPULATED, value)
            End AddHandler
            RemoveHandler(ByVal value As AfterDataNodesCollectionPopulatedEventHandler)
                Me.Events.RemoveHandler(UltraTree.EVENT_AFTERNODESCOLLECTIONPOPULATED, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As AfterDataNodesCollectionPopulatedEventArgs)
            End RaiseEvent
        End Event

#End Region 'NAS 8.2 - Binding Support

#Region "NAS 9.1 - Column Chooser"

        ''' <summary>
        ''' ColumnSetGenerated is raised through FireEvent's ColumnSetGenerated case with
        ''' ColumnSetGeneratedEventArgs.
        ''' </summary>
        <LocalizedDescription("LD_UltraTree_E_ColumnSetGenerated")> _
        <LocalizedCategory("LC_Behavior")> _
        Public Custom Event ColumnSetGenerated As ColumnSetGeneratedEventHandler
            AddHandler(ByVal value As ColumnSetGeneratedEventHandler)
                Me.Events.AddHandler(UltraTree.EVENT_COLUMNSETGENERATED, value)
            End AddHandler
            RemoveHandler(ByVal value As ColumnSetGeneratedEventHandler)
                Me.Events.RemoveHandler(UltraTree.EVENT_COLUMNSETGENERATED, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ColumnSetGeneratedEventArgs)
            End RaiseEvent
        End Event

        <LocalizedCategory("LC_Behavior")> _
        <LocalizedDescription("LD_UltraTree_E_BeforeColumnMoved")> _
        Public Custom Event BeforeColumnMoved As BeforeColumnMovedEventHandler
            AddHandler(ByVal value As BeforeColumnMovedEventHandler)
                ' Column moves come as a before/after pair, keyed separately.
                Me.Events.AddHandler(UltraTree.EVENT_BEFORECOLUMNMOVED, value)
            End AddHandler
            RemoveHandler(ByVal value As BeforeColumnMovedEventHandler)
                Me.Events.RemoveHandler(UltraTree.EVENT_BEFORECOLUMNMOVED, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As BeforeColumnMovedEventArgs)
            End RaiseEvent
        End Event

        <LocalizedDescription("LD_UltraTree_E_AfterColumnMoved")> _
        <LocalizedCategory("LC_Behavior")> _
        Public Custom Event AfterColumnMoved As AfterColumnMovedEventHandler
            AddHandler(ByVal value As AfterColumnMovedEventHandler)
                ' The AfterColumnMoved key must match the one read when this event is raised.
                Me.Events.AddHandler(UltraTree.EVENT_AFTERCOLUMNMOVED, value)
            End AddHandler
            RemoveHandler(ByVal value As AfterColumnMovedEventHandler)
                Me.Events.RemoveHandler(UltraTree.EVENT_AFTERCOLUMNMOVED, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As AfterColumnMovedEventArgs)
            End RaiseEvent
        End Event

#End Region 'NAS 9.1 - Column Chooser

#Region "NAS 9.1 - Cell Span Resizing"

        <LocalizedCategory("LC_Behavior")> _
        <LocalizedDescription("LD_UltraTree_E_BeforeNodeLayoutItemSpanResize")> _
        Public Custom Event BeforeNodeLayoutItemSpanResize As BeforeNodeLayoutItemSpanResizeEventHandler
            AddHandler(ByVal value As BeforeNodeLayoutItemSpanResizeEventHandler)
                ' Span resizing has its own before/after pair, separate from the plain item resize
                ' events.
                Me.Events.AddHandler(UltraTree.EVENT_BEFORENODELAYOUTITEMSPANRESIZE, value)
            End AddHandler
            RemoveHandler(ByVal value As BeforeNodeLayoutItemSpanResizeEventHandler)
                Me.Events.RemoveHandler(UltraTree.EVENT_BEFORENODELAYOUTITEMSPANRESIZE, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As BeforeNodeLayoutItemSpanResizeEventArgs)
            End RaiseEvent
        End Event

        <LocalizedDescription("LD_UltraTree_E_AfterNodeLayoutItemSpanResize")> _
        <LocalizedCategory("LC_Behavior")> _
        Public Custom Event AfterNodeLayoutItemSpanResize As AfterNodeLayoutItemSpanResizeEventHandler
            AddHandler(ByVal value As AfterNodeLayoutItemSpanResizeEventHandler)
                ' The AfterNodeLayoutItemSpanResize key must match the one read when this event is
                ' raised, or its handlers will never run.
                Me.Events.AddHandler(UltraTree.EVENT_AFTERNODELAYOUTITEMSPANRESIZE, value)
            End AddHandler
            RemoveHandler(ByVal value As AfterNodeLayoutItemSpanResizeEventHandler)
                Me.Events.RemoveHandler(UltraTree.EVENT_AFTERNODELAYOUTITEMSPANRESIZE, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As AfterNodeLayoutItemSpanResizeEventArgs)
            End RaiseEvent
        End Event

#End Region 'NAS 9.1 - Cell Span Resizing

#End Region 'Raise Event Methods

    End Class

#End Region ' UltraTree Class

End Namespace
