' Provides the tree's accessibility object, the manager for dragging its column layout items, a
' serialization streamer, the tree's root UI element and its vertical scrollbar element. The
' accessibility object answers focus, selection, hit-test, role and state queries from the tree's
' active node, focus and visibility. The drag manager holds at most one GridBagLayoutDragStrategy
' in its dragStrategy field. A start method disposes the old strategy and creates a new one, the
' move methods forward to it while it exists, and the end and abort methods dispose it. The root
' element rebuilds its children on every layout pass: an optional column header area, the node
' client area, the scrollbars and their intersection. It also forwards keyboard actions, mouse
' panning and theme drawing to the tree.
#Region "Imports"

Imports System.ComponentModel
Imports System.Runtime.Serialization

Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.Layout
Imports Infragistics.Win.UltraWinScrollBar

#End Region ' Imports

Namespace Infragistics.Win.UltraWinTree

    Partial Public Class UltraTree
        Inherits UltraControlBase
        Implements Infragistics.Shared.IUltraLicensedComponent
        Implements ISelectionManager
        Implements System.ComponentModel.ISupportInitialize
        Implements Infragistics.Win.IScrollableControl
        Implements Infragistics.Win.ISilentTextBoxOwner
        Implements IImageListProvider
        Implements Infragistics.Win.UltraWinTree.Design.ITreeDesignInfo


#Region "TreeAccessibleObject Class"

        ''' <summary>
        ''' Custom accessibility object for the UltraTree control.
        ''' </summary>
        Partial Protected Class TreeAccessibleObject
            Inherits UltraControlAccessibleObject

            ''' <summary>
            ''' The tree whose focus, active node, enabled and visible state, and AccessibleRole
            ''' setting drive every answer this object gives; the Tree property returns this same
            ''' reference.
            ''' </summary>
            Private owningTree As UltraTree

            ''' <summary>
            ''' Returns the currently focused accessible object.
            ''' </summary>
            ''' <returns>An AccessibleObject representing the currently focused UI element.</returns>
            Public Overrides Function GetFocused() As System.Windows.Forms.AccessibleObject
                ' When the tree itself holds focus, focus is reported inside it. The active node's
                ' accessible object is asked for its own focused descendant, and this object is
                ' returned when there is no active node. Otherwise the base helper looks for a
                ' focused child control.
                If Me.Tree.Focused Then
                    Dim currentNode As UltraTreeNode = owningTree.ActiveNode

                    If currentNode IsNot Nothing Then
                        Return currentNode.AccessibilityObject.GetFocused()
                    End If

                    Return Me
                End If

                Return Me.GetFocusedChildControl()
            End Function

            ''' <summary>
            ''' Returns the currently selected node, or null if no node is selected.
            ''' </summary>
            ''' <returns>An AccessibleObject representing the currently selected UI element.</returns>
            Public Overrides Function GetSelected() As System.Windows.Forms.AccessibleObject
                ' Selection is taken to be the active node, not a selected-nodes collection; with
                ' no active node Nothing is returned, so clients see no selection at all.
                Dim currentNode As UltraTreeNode = owningTree.ActiveNode

                If currentNode IsNot Nothing Then
                    Return currentNode.AccessibilityObject
                End If

                Return Nothing
            End Function

            ''' <summary>
            ''' Returns the object that is located at the specified coordinates.
            ''' </summary>
            ''' <param name="x">The X-coordinate of the object to locate.</param>
            ''' <param name="y">The Y-coordinate of the object to locate.</param>
            ''' <returns>An AccessibleObject indicating the UI element that is located at the specified coordinates.</returns>
            Public Overrides Function HitTest(ByVal x As Integer, ByVal y As Integer) As System.Windows.Forms.AccessibleObject
                ' The base hit test runs first, and any result other than this object, such as a
                ' child control's accessible object, is returned unchanged.
                Dim hitTestResult As System.Windows.Forms.AccessibleObject = MyBase.HitTest(x, y)

                If hitTestResult IsNot Me Then
                    Return hitTestResult
                End If

                ' don't allow the ControlUIElement to be returned
                ' by the hit testing done by UIElementsCollection
                Dim treeElement As UIElement = owningTree.UIElement
                ' With no root UI element there is nothing to resolve the point against, so
                ' Nothing is returned rather than this object.
                If treeElement Is Nothing Then
                    Return Nothing
                Else
                    ' The root element's hit test resolves the coordinates against its descendant
                    ' elements and returns the matching accessible object.
                    Return treeElement.HitTest(x, y)
                End If
            End Function

            ''' <summary>
            ''' Returns an AccessibleObject that is related to the current object.
            ''' </summary>
            ''' <param name="navdir">One of the values on the <b>AccessibleNavigation</b> enumeration.</param>
            ''' <returns>An <b>AccessibleObject</b> object.</returns>
            Public Overrides Function Navigate(ByVal navdir As System.Windows.Forms.AccessibleNavigation) As System.Windows.Forms.AccessibleObject
                ' Navigation is left entirely to the base implementation; no tree-specific
                ' handling is added here.
                Return MyBase.Navigate(navdir)
            End Function

            ''' <summary>
            ''' Gets the accessibility role for this object.
            ''' </summary>
            Public Overrides ReadOnly Property Role() As System.Windows.Forms.AccessibleRole
                Get
                    ' An explicit AccessibleRole on the control wins through the base Role; only
                    ' the Default setting is mapped to Outline, the role used for tree views.
                    If owningTree.AccessibleRole <> System.Windows.Forms.AccessibleRole.Default Then
                        Return MyBase.Role
                    End If

                    Return System.Windows.Forms.AccessibleRole.Outline
                End Get
            End Property

            ''' <summary>
            ''' Gets the state of this object.
            ''' </summary>
            Public Overrides ReadOnly Property State() As System.Windows.Forms.AccessibleStates
                Get
                    ' States build up from None. A disabled tree is only Unavailable. An enabled,
                    ' visible tree is Focusable, plus Focused when it or a child contains focus.
                    ' An enabled but hidden tree is Invisible. Example: enabled, visible, with
                    ' focus in a child editor gives Focusable Or Focused.
                    Dim accessibleState As System.Windows.Forms.AccessibleStates = System.Windows.Forms.AccessibleStates.None

                    If Not (owningTree.Enabled) Then
                        accessibleState = accessibleState Or System.Windows.Forms.AccessibleStates.Unavailable
                    ElseIf (owningTree.Visible) Then
                        accessibleState = accessibleState Or System.Windows.Forms.AccessibleStates.Focusable

                        If (owningTree.ContainsFocus) Then
                            accessibleState = accessibleState Or System.Windows.Forms.AccessibleStates.Focused
                        End If
                    Else
                        accessibleState = accessibleState Or System.Windows.Forms.AccessibleStates.Invisible
                    End If

                    ' Offscreen is added whenever the bounds are empty, whichever branch ran
                    ' above, so a hidden tree of zero size reports Invisible Or Offscreen.
                    If Me.Bounds.IsEmpty Then
                        accessibleState = accessibleState Or System.Windows.Forms.AccessibleStates.Offscreen
                    End If

                    Return accessibleState
                End Get
            End Property

            Public ReadOnly Property Tree() As UltraTree
                Get
                    Return Me.owningTree
                End Get
            End Property

        End Class

#End Region ' TreeAccessibilityObject Class

#Region "UltraTreeGridBagLayoutDragManager Class"

        ''' <summary>
        ''' Runs column reposition and span-resize drags over the tree's grid bag column layouts
        ''' through a single dragStrategy. Callers are expected to pair a DragStart with its
        ''' DragMove calls and finish with DragEnd or DragAbort, after which the field is Nothing
        ''' again.
        ''' </summary>
        Friend Class UltraTreeGridBagLayoutDragManager

            Friend Sub New(ByVal tree As UltraTree)
                Me.owningTree = tree
            End Sub

            Private owningTree As UltraTree = Nothing
            ''' <summary>
            ''' The strategy for the drag in progress, or Nothing between drags; ResetDragStrategy
            ''' disposes it before it is replaced or cleared.
            ''' </summary>
            Private dragStrategy As Infragistics.Win.Layout.GridBagLayoutDragStrategy = Nothing

            Friend ReadOnly Property IsInSpanResizeMode As Boolean
                Get
                    ' Span-resize mode is on when the design info forces it or the Control key is
                    ' held, so the same mouse gesture switches between repositioning and resizing.
                    Return DirectCast(owningTree, Infragistics.Win.UltraWinTree.Design.ITreeDesignInfo).ForceSpanResizeMode OrElse TreeUtils.IsControlKeyDown
                End Get
            End Property

            ''' <summary>
            ''' Returns False and leaves dragStrategy as it is when the column has no column set,
            ''' when the resolved permission for the drag type is None, or when the new manager's
            ''' control is not this tree. Only on True is the field replaced; the callers in this
            ''' class reset it first, so the old strategy is disposed before it is overwritten.
            ''' </summary>
            Private Function CreateDragStrategy(ByVal column As UltraTreeNodeColumn, ByVal dragType As UltraTreeNodeColumnDragManager.DragType) As Boolean
                Dim columnSet As UltraTreeColumnSet = column.ColumnSet
                If Nothing Is columnSet Then Return False

                ' Each drag type is checked against its own resolved setting: column moving for
                ' HeaderReposition, label span sizing for HeaderSpanResize and cell span sizing
                ' for CellSpanResize. There is no Case Else, so any other drag type passes this
                ' check.
                Select Case dragType
                    Case UltraTreeNodeColumnDragManager.DragType.HeaderReposition
                        If columnSet.SettingsResolved.AllowColMoving = GridBagLayoutAllowMoving.None Then Return False
                    Case UltraTreeNodeColumnDragManager.DragType.HeaderSpanResize
                        If columnSet.SettingsResolved.AllowLabelSpanSizing = GridBagLayoutAllowSpanSizing.None Then Return False
                    Case UltraTreeNodeColumnDragManager.DragType.CellSpanResize
                        If columnSet.SettingsResolved.AllowCellSpanSizing = GridBagLayoutAllowSpanSizing.None Then Return False
                End Select

                Dim mgr As New UltraTreeNodeColumnDragManager(column, dragType)
                Dim tree As UltraTree = mgr.Control

                ' The manager is built before this check because the owning control is read from
                ' it; a column attached to no tree, or to a different tree, is rejected.
                If Nothing Is tree OrElse Not Object.ReferenceEquals(tree, owningTree) Then
                    Return False
                End If

                Me.dragStrategy = New Infragistics.Win.Layout.GridBagLayoutDragStrategy(mgr)

                Return True
            End Function
            ''' <summary>
            ''' Disposes the strategy and clears the field; with no strategy it does nothing, so
            ''' every start, end and abort path can call it unconditionally.
            ''' </summary>
            Friend Sub ResetDragStrategy()
                If Not Nothing Is Me.dragStrategy Then
                    Me.dragStrategy.Dispose()
                    Me.dragStrategy = Nothing
                End If
            End Sub


            ''' <summary>
            ''' Returns the current strategy and creates one around the given manager only when none
            ''' exists. An existing strategy is returned as is, even if it was built from a
            ''' different manager.
            ''' </summary>
            Friend Function GetDragStrategy(ByVal dragManager As UltraTreeNodeColumnDragManager) As GridBagLayoutDragStrategy
                If Nothing Is Me.dragStrategy Then
                    Me.dragStrategy = New GridBagLayoutDragStrategy(dragManager)
                End If

                Dim gridBagLayoutDragManager As IGridBagLayoutDragManager = Me.dragStrategy.GridBagLayoutDragManager

                Return Me.dragStrategy
            End Function
            ''' <summary>
            ''' Begins a reposition drag. Any previous strategy is disposed and a HeaderReposition
            ''' strategy is created. The layout item elements under the cursor are then looked up,
            ''' and the cursor's offset within them is passed to DragStart. If no elements are
            ''' found, False is returned and the new strategy stays in place until the next reset.
            ''' </summary>
            Friend Function ColumnRepositionDragStart(ByVal column As UltraTreeNodeColumn, ByVal cursorPos As Point) As Boolean
                Me.ResetDragStrategy()

                Dim created As Boolean = Me.CreateDragStrategy(column, UltraTreeNodeColumnDragManager.DragType.HeaderReposition)
                If Not created Then
                    Return False
                End If

                ' TryCast recovers the concrete manager that CreateDragStrategy wrapped, because
                ' GetMouseOffSet is defined on that type and not on the interface.
                Dim dragManager As UltraTreeNodeColumnDragManager = TryCast(Me.dragStrategy.GridBagLayoutDragManager, UltraTreeNodeColumnDragManager)

                ' Element lookup goes through the IGridBagLayoutDragManager view of the same
                ' manager object.
                Dim itf As IGridBagLayoutDragManager = dragManager
                Dim elements() As UIElement = itf.GetLayoutItemElementsFromPoint(cursorPos)

                If Nothing IsNot elements Then
                    Dim mouseOffset As Point = dragManager.GetMouseOffSet(elements, cursorPos)


                    Return dragStrategy.DragStart(elements, mouseOffset)
                End If

                Return False
            End Function
            ''' <summary>
            ''' Moves are ignored when no strategy exists, for example after a refused start or
            ''' after an end or abort.
            ''' </summary>
            Friend Sub ColumnRepositionDragMove(ByVal clientPos As Point)
                If Not Nothing Is Me.dragStrategy Then
                    Me.dragStrategy.DragMove(clientPos)
                End If
            End Sub
            ''' <summary>
            ''' The DragEnd result is captured first because the strategy that produced it is
            ''' disposed immediately afterwards.
            ''' </summary>
            Friend Function ColumnRepositionDragEnd(ByVal clientPoint As Point) As Boolean
                Dim ret As Boolean = Me.dragStrategy.DragEnd(clientPoint)

                ' Reset the drag strategy so that the drag manager gets re-created during 
                ' the next drag operation.
                '
                Me.ResetDragStrategy()

                Return ret
            End Function

            ''' <summary>
            ''' Begins a span-resize drag. The column must belong to a column set, and the old
            ''' strategy is disposed. BeforeNodeLayoutItemSpanResize is raised before any new
            ''' strategy exists, so a handler that sets Cancel leaves the manager idle.
            ''' </summary>
            Friend Function ColumnSpanResizeDragStart(ByVal column As UltraTreeNodeColumn, ByVal isDragSpanHorizontal As Boolean, ByVal element As UIElement) As Boolean

                Dim columnSet As UltraTreeColumnSet = column.ColumnSet
                If Nothing Is columnSet Then Return False

                Me.ResetDragStrategy()


                ' If the element is of type UltraTreeNodeCellUIElement, cast it and get the Node, otherwise set the node to nothing.
                Dim dragNode As UltraTreeNode = If(TypeOf element Is UltraTreeNodeCellUIElement, DirectCast(element, UltraTreeNodeCellUIElement).Node, Nothing)

                ' For a header element dragNode is Nothing, so handlers receive only the column;
                ' for a cell element they also receive the node whose cell is being resized.
                Dim beforeArgs As New BeforeNodeLayoutItemSpanResizeEventArgs(dragNode, column)

                Me.owningTree.FireEvent(TreeEventIds.BeforeNodeLayoutItemSpanResize, beforeArgs)

                If beforeArgs.Cancel Then
                    Return False
                End If


                ' The element type picks the drag type and therefore which permission
                ' CreateDragStrategy checks: header elements use label span sizing, every other
                ' element uses cell span sizing.
                Dim isOnHeader As Boolean = TypeOf element Is UltraTreeNodeColumnHeaderUIElement

                Dim dragType As UltraTreeNodeColumnDragManager.DragType = If(isOnHeader, UltraTreeNodeColumnDragManager.DragType.HeaderSpanResize, UltraTreeNodeColumnDragManager.DragType.CellSpanResize)
                If Not CreateDragStrategy(column, dragType) Then
                    Return False
                End If

                ' Headers count as visible drag items when the column set draws them in a separate
                ' area. Labels count as visible only when the column's label sits to the left or
                ' right of the cell; other label positions give False. The fourth DragSpanStart
                ' argument is always False here.
                Dim dragItemsHaveVisibleHeaders As Boolean = columnSet.SettingsResolved.HeadersInSeparateArea

                Dim dragItemsHaveVisibleLabels As Boolean = _
                    ( _
                    NodeLayoutLabelPosition.Left = column.SettingsResolved.LabelPosition OrElse _
                    NodeLayoutLabelPosition.Right = column.SettingsResolved.LabelPosition _
                    )

                Return Me.dragStrategy.DragSpanStart(isDragSpanHorizontal, dragItemsHaveVisibleHeaders, isOnHeader, False, dragItemsHaveVisibleLabels)
            End Function

            Friend Sub ColumnSpanResizeDragMove(ByVal clientPos As Point, _
                ByVal dragElement As UIElement, _
                ByVal headerDragItem As Infragistics.Win.Layout.ILayoutItem, ByVal columnDragItem As Infragistics.Win.Layout.ILayoutItem)
                ' Span moves are forwarded only while a strategy exists; otherwise the call does
                ' nothing.
                If Not Nothing Is Me.dragStrategy Then
                    Me.dragStrategy.DragSpanMove(clientPos, dragElement, headerDragItem, columnDragItem)
                End If
            End Sub

            Friend Sub ColumnSpanResizeDragEnd(ByVal clientPos As Point, _
                ByVal dragElement As UIElement, _
                ByVal headerDragItem As Infragistics.Win.Layout.ILayoutItem, ByVal columnDragItem As Infragistics.Win.Layout.ILayoutItem)
                If Not Nothing Is Me.dragStrategy Then
                    ' The original spans are read before DragSpanEnd can change them. The header
                    ' item is used when one is given; otherwise the column item is used, which
                    ' must then be non-null.
                    Dim oldSpanX As Integer = If(headerDragItem IsNot Nothing, DirectCast(headerDragItem, IGridBagConstraint).SpanX, DirectCast(columnDragItem, IGridBagConstraint).SpanX)
                    Dim oldSpanY As Integer = If(headerDragItem IsNot Nothing, DirectCast(headerDragItem, IGridBagConstraint).SpanY, DirectCast(columnDragItem, IGridBagConstraint).SpanY)

                    ' The drop indicator is hidden before the end is applied, and the strategy is
                    ' disposed right after, so this drag leaves no indicator or strategy behind.
                    Me.dragStrategy.HideDropIndicator()
                    Me.dragStrategy.DragSpanEnd(clientPos, dragElement, headerDragItem, columnDragItem)

                    Me.ResetDragStrategy()

                    ' If the element is of type UltraTreeNodeCellUIElement, cast it and get the Node, otherwise set the node to nothing.
                    Dim dragNode As UltraTreeNode = If(TypeOf dragElement Is UltraTreeNodeCellUIElement, DirectCast(dragElement, UltraTreeNodeCellUIElement).Node, Nothing)
                    ' The column is found from whichever item supplied the old spans; if that item
                    ' is not a LayoutItemBase or has no owning column, no after event is raised.
                    Dim layoutItem As LayoutItemBase = If(headerDragItem IsNot Nothing, TryCast(headerDragItem, LayoutItemBase), TryCast(columnDragItem, LayoutItemBase))
                    Dim column As UltraTreeNodeColumn = If(layoutItem IsNot Nothing, layoutItem.OwningColumn, Nothing)

                    If column IsNot Nothing Then
                        Dim newSpanX As Integer
                        Dim newSpanY As Integer

                        If headerDragItem IsNot Nothing Then
                            newSpanX = DirectCast(headerDragItem, IGridBagConstraint).SpanX
                            newSpanY = DirectCast(headerDragItem, IGridBagConstraint).SpanY
                        Else
                            newSpanX = DirectCast(columnDragItem, IGridBagConstraint).SpanX
                            newSpanY = DirectCast(columnDragItem, IGridBagConstraint).SpanY
                        End If

                        ' The after event fires only on a real change. Example: a header item at
                        ' SpanX 2, SpanY 1 dragged to SpanX 3 gives changed True and the event
                        ' fires; dragging it back to SpanX 2 gives False and the event is skipped.
                        Dim changed As Boolean = newSpanX <> oldSpanX OrElse newSpanY <> oldSpanY

                        If changed Then
                            Dim afterArgs As New AfterNodeLayoutItemSpanResizeEventArgs(dragNode, column)

                            Me.owningTree.FireEvent(TreeEventIds.AfterNodeLayoutItemSpanResize, afterArgs)
                        End If
                    End If
                End If
            End Sub

            Friend Sub ColumnSpanResizeDragAbort()
                ' Abort hides the indicator and disposes the strategy without applying spans or
                ' raising AfterNodeLayoutItemSpanResize.
                If Not Nothing Is Me.dragStrategy Then
                    Me.dragStrategy.HideDropIndicator()
                    Me.ResetDragStrategy()
                End If
            End Sub

            ''' <summary>
            ''' Repositions a column's layout item so it no longer overlaps others, using a
            ''' temporary reposition strategy disposed by Using. The local dragStrategy shadows the
            ''' field, so a drag in progress is not disturbed. Columns without a column set,
            ''' belonging to another tree, or hidden are skipped; the right, below and belowFirst
            ''' flags pass straight to the strategy.
            ''' </summary>
            Friend Sub EnsureItemDoesntOverlap(ByVal column As UltraTreeNodeColumn, ByVal right As Boolean, ByVal below As Boolean, ByVal belowFirst As Boolean)
                If Nothing Is column.ColumnSet OrElse Not Object.ReferenceEquals(column.Control, Me.owningTree) Then
                    Return
                End If

                If Not column.Visible Then
                    Return
                End If

                Dim dragManager As New UltraTreeNodeColumnDragManager(column, UltraTreeNodeColumnDragManager.DragType.HeaderReposition)
                Using dragStrategy As New GridBagLayoutDragStrategy(dragManager)
                    Dim itf As IGridBagLayoutDragManager = dragManager
                    ' The same resolved-constraints Hashtable is handed to the strategy and then
                    ' written back through SetResolvedGCs, so the adjustment reaches the layout.
                    Dim resolveGCs As Hashtable = itf.GetResolvedGCs()

                    dragStrategy.EnsureItemDoesntOverlap(itf.ItemBeingDragged, itf.GetVisibleLayoutItems(), resolveGCs, right, below, belowFirst)

                    itf.SetResolvedGCs(resolveGCs)
                End Using
            End Sub
        End Class

#End Region ' UltraTreeGridBagLayoutDragManager Class

    End Class


    ''' <summary>
    ''' Streamer for UltraTree control.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced), Serializable()> _
    Public NotInheritable Class UltraTreeStreamer
        Implements ISerializable

        ''' <summary>
        ''' When this is Nothing, GetObjectData adds nothing to the SerializationInfo; otherwise the
        ''' tree's SerializationHelper writes the data.
        ''' </summary>
        Private tree As UltraTree

        ''' <summary>
        ''' These fields are named after tree properties; within this class only the tree field is
        ''' read.
        ''' </summary>
        Friend allowKeyboardSearch As Boolean
        Friend allowAutoDragScrolling As Boolean
        Friend appearanceHolder As AppearanceHolder
        Friend appearances As AppearancesCollection
        Friend autoDragExpandDelay As Integer
        Friend borderStyle As UIElementBorderStyle
        Friend fullRowSelect As Boolean
        Friend hideSelection As Boolean
        Friend imagePadding As Integer
        Friend imageTransparentColor As Color
        Friend indent As Integer
        Friend leftImagesSize As Size
        Friend expansionIndicatorColor As Color
        Friend nodeConnectorColor As Color
        Friend nodeConnectorStyle As NodeConnectorStyle
        Friend nodeLevelOverrides As NodeLevelOverridesCollection
        Friend nodes As TreeNodesCollection
        Friend overrideObj As Override
        Friend pathSeparator As String
        Friend rightImagesSize As Size
        Friend scrollable As Scrollbar
        Friend scrollbarLook As ScrollBarLook
        Friend showLines As Boolean
        Friend showRootLines As Boolean
        Friend columnSettings As UltraTreeColumnSettings
        Friend synchronizeCurrencyManager As Boolean
        Friend viewStyle As ViewStyle

        Private Sub System_Runtime_Serialization_ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
            ' Skips serialization entirely when no tree is attached.
            If Nothing Is Me.tree Then Return
            Me.tree.SerializationHelper(info, context)
        End Sub

    End Class

    ''' <summary>
    ''' Root UI element of the tree. It rebuilds its children on each layout pass, maps the border
    ''' style and theming, and passes keyboard actions, paint state, font and ink changes, and mouse
    ''' panning on to the owning tree.
    ''' </summary>
    Public Class UltraTreeUIElement
        Inherits ControlUIElementBase

        Friend Sub New(ByVal control As UltraTree)
            MyBase.New(control, control)
            Me.owningTree = control
        End Sub

        Private owningTree As UltraTree

        Friend ReadOnly Property TreeControl() As UltraTree
            Get
                Return Me.owningTree
            End Get
        End Property

        ''' <summary>
        ''' With a themed border, any style other than None becomes Solid. Without theming, Default
        ''' becomes Inset and every other style is kept. Example: Default with an active theme gives
        ''' Solid, Default without one gives Inset, and None stays None in both cases.
        ''' </summary>
        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                ' Don't support flat.
                '
                Dim style As UIElementBorderStyle = Me.owningTree.BorderStyle

                If Me.IsBorderThemed AndAlso style <> UIElementBorderStyle.None Then
                    Return UIElementBorderStyle.Solid
                End If

                ' This could be flat but we don't support that.
                '
                If UIElementBorderStyle.Default = style Then
                    style = UIElementBorderStyle.Inset
                End If

                Return style
            End Get
        End Property

        Private ReadOnly Property IsBorderThemed() As Boolean
            Get
                ' Themed only when theme support is enabled and a system theme is active, and not
                ' when the tree has an appearance whose ThemedElementAlpha is Transparent.
                ' HasAppearance is tested before Appearance is read.
                If Not UltraControl.SupportThemes OrElse Not XPThemes.IsThemeActive Then
                    Return False
                End If

                Dim tree As UltraTree = Me.TreeControl
                If Nothing IsNot tree AndAlso tree.HasAppearance AndAlso tree.Appearance.ThemedElementAlpha = Alpha.Transparent Then
                    Return False
                End If

                Return True
            End Get
        End Property

        ''' <summary>
        ''' Appearance resolution is delegated to the tree, which fills the requested properties of
        ''' the passed structure.
        ''' </summary>
        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            ' Get the resolved appearance
            '
            Me.TreeControl.ResolveAppearance(appearance, requestedProps)

        End Sub

        Protected Overrides Sub PositionChildElements()
            ' The old children are captured before the collection is cleared, so
            ' ExtractExistingElement can reuse elements by type instead of creating new ones on
            ' every pass.
            Dim allElements As UIElementsCollection = Me.ChildElements

            ' Clear this so that it wont keep growing an eating up tons of memory.
            '
            Me.childElementsCollection = Nothing

            ' Create and position the node client area element
            '
            Dim clientAreaUI As NodeClientAreaUIElement = DirectCast(UIElement.ExtractExistingElement(allElements, GetType(NodeClientAreaUIElement), True), NodeClientAreaUIElement)

            If clientAreaUI Is Nothing Then
                clientAreaUI = New NodeClientAreaUIElement(Me)
            End If

            ' The client area's children are marked dirty here, and VerifyChildElements rebuilds
            ' them only after the final rect is assigned below.
            clientAreaUI.DirtyChildElements(False)

            Dim clientRect As Rectangle = Me.RectInsideBorders

            Try
                ' The client width and height shrink by the shown scrollbars. Example: a 200 by
                ' 150 inside-border rect with a 16-wide vertical bar becomes 184 by 150. Any
                ' exception is swallowed, leaving whatever adjustment was already made.
                If CType(Control, IScrollableControl).IsScrollShown(ScrollBarType.Vertical) Then clientRect.Width -= CType(Control, UltraTree).ScrollbarControl.VScrollRect.Width
                If CType(Control, IScrollableControl).IsScrollShown(ScrollBarType.Horizontal) Then clientRect.Height -= CType(Control, UltraTree).ScrollbarControl.HScrollRect.Height
            Catch
            End Try

            Dim tree As UltraTree = TryCast(Control, UltraTree)
            ' A separate header area is laid out only when the resolved settings call for one in
            ' the Outlook Express view style and a display column set exists.
            If tree.ColumnSettings.SettingsResolved.HasSeparateHeaderAreaInOutlookExpressViewStyle Then
                Dim columnSet As UltraTreeColumnSet = tree.ColumnSettings.OutlookExpressDisplayColumnSet
                If Not Nothing Is columnSet Then
                    Dim headerAreaUI As ColumnHeaderAreaUIElement = TryCast(UIElement.ExtractExistingElement(allElements, GetType(ColumnHeaderAreaUIElement), True), ColumnHeaderAreaUIElement)
                    If Nothing Is headerAreaUI Then
                        headerAreaUI = New ColumnHeaderAreaUIElement(Me, columnSet)
                    Else
                        headerAreaUI.Initialize(columnSet)
                    End If

                    Dim layoutManager As ColumnSetLayoutManager = columnSet.LayoutManager
                    Dim headerSize As Size = layoutManager.HeaderAreaSize

                    ' The header area is shifted left by the horizontal scroll position so headers
                    ' scroll with the cells. Example: client left 2 and scroll position 50 give a
                    ' left of -48. Its size comes from the layout manager, so it can be wider than
                    ' the client rect.
                    Dim leftPos As Integer = clientRect.Left - tree.GetScrollPosition(ScrollBarType.Horizontal)

                    headerAreaUI.Rect = New Rectangle(New Point(leftPos, clientRect.Top), headerSize)

                    ' Adust the rect for the data area by subtracting the header area height.
                    '
                    clientRect.Y += headerSize.Height
                    ' The node area starts below the headers. Example: top 2 and height 150 with
                    ' 20-high headers become top 22 and height 130.
                    clientRect.Height -= headerSize.Height

                    ' The header area is added before the client area, so it comes first in the
                    ' child collection.
                    Me.ChildElements.Add(headerAreaUI)
                End If
            End If

            clientAreaUI.Rect = clientRect
            Me.ChildElements.Add(clientAreaUI)
            ' Node elements are verified only after the client rect is final, so they are built
            ' against the space left by the scrollbars and headers.
            clientAreaUI.VerifyChildElements()

            ' Create and position the vertical scrollbar
            '
            If CType(Me.Control, IScrollableControl).IsScrollShown(ScrollBarType.Vertical) Then
                ' When the vertical bar is shown, an existing element is reused or a new one
                ' created. It is re-initialized with the tree and placed at VScrollRect, and the
                ' tree is told to show the bar.
                Dim scrollUIElement As VerticalScrollbarUIElement = DirectCast(UIElement.ExtractExistingElement(allElements, GetType(VerticalScrollbarUIElement), True), VerticalScrollbarUIElement)

                If scrollUIElement Is Nothing Then
                    scrollUIElement = New VerticalScrollbarUIElement(Me, Me.TreeControl.ScrollbarControl.VerticalScroll)
                End If
                scrollUIElement.initialize(DirectCast(Control, UltraTree))
                Dim scrollRect As Rectangle = CType(Control, UltraTree).ScrollbarControl.VScrollRect
                scrollUIElement.Rect = scrollRect
                Me.ChildElements.Add(scrollUIElement)
                Me.owningTree.ShowScrollBar(ScrollBarType.Vertical, True)
            Else
                Me.owningTree.ShowScrollBar(ScrollBarType.Vertical, False)
                ' When the bar is hidden, a leftover element is not re-added, so it drops out of
                ' the children; its scroll info is reset first.
                Dim scrollUIElement As VerticalScrollbarUIElement = DirectCast(UIElement.ExtractExistingElement(allElements, GetType(VerticalScrollbarUIElement), True), VerticalScrollbarUIElement)

                ' Reset the scroll info of a scrollbar element that is no longer shown,
                ' so that it is not left in a stale state.
                '
                If Not scrollUIElement Is Nothing Then scrollUIElement.ResetScrollInfo()
            End If


            ' Create and position the horizontal scrollbar
            '
            If CType(Me.Control, IScrollableControl).IsScrollShown(ScrollBarType.Horizontal) Then

                ' Mirrors the vertical case, using HScrollRect and the horizontal scroll info.
                Dim scrollUIElement As HorizontalScrollbarUIElement = DirectCast(UIElement.ExtractExistingElement(allElements, GetType(HorizontalScrollbarUIElement), True), HorizontalScrollbarUIElement)

                If scrollUIElement Is Nothing Then
                    scrollUIElement = New HorizontalScrollbarUIElement(Me, Me.TreeControl.ScrollbarControl.HorizontalScroll)
                End If
                scrollUIElement.initialize(DirectCast(Control, UltraTree))
                scrollUIElement.Rect = CType(Control, UltraTree).ScrollbarControl.HScrollRect
                Me.ChildElements.Add(scrollUIElement)
                Me.owningTree.ShowScrollBar(ScrollBarType.Horizontal, True)
            Else
                Me.owningTree.ShowScrollBar(ScrollBarType.Horizontal, False)
                Dim scrollUIElement As HorizontalScrollbarUIElement = DirectCast(UIElement.ExtractExistingElement(allElements, GetType(HorizontalScrollbarUIElement), True), HorizontalScrollbarUIElement)

                If Not scrollUIElement Is Nothing Then scrollUIElement.ResetScrollInfo()
            End If

            ' Create and position the scrollbar intersection element
            '
            If Me.owningTree.ScrollbarControl.ShowIntersectionElement Then

                ' The intersection element fills the corner between the two bars and is added only
                ' when the scrollbar control asks for it; its rect is assigned after it is added.
                Dim intersectionRect As Rectangle = Me.owningTree.ScrollbarControl.IntersectionElementRect
                Dim scrollbarIntersectionUI As ScrollbarIntersectionUIElement = DirectCast(UIElement.ExtractExistingElement(allElements, GetType(ScrollbarIntersectionUIElement), True), ScrollbarIntersectionUIElement)

                If scrollbarIntersectionUI Is Nothing Then
                    scrollbarIntersectionUI = New ScrollbarIntersectionUIElement(Me)
                End If
                Me.ChildElements.Add(scrollbarIntersectionUI)

                scrollbarIntersectionUI.Rect = intersectionRect
            End If
        End Sub

        protected overrides function OnPreMouseDown(ByRef msgInfo as infragistics.win.MouseMessageInfo) As Boolean            
            ' Clicking an enabled element whose control lacks focus first gives the control focus.
            ' The UI permission is asserted only when the control's type shares this assembly's
            ' public key, and any exception from focusing is swallowed. The function returns False
            ' in every case.
            If Me.Enabled AndAlso Not control.ContainsFocus Then
                ' Focusing the control may result in a security exception when focus is
                ' moved to controls of an untrusted kind, therefore wrap it in a try block.
                ' 
                Try
                    ' If we are in partial trust and the same public key then we should temporarily
                    ' assert the UI permission.
                    ' 
                    If Infragistics.Shared.DisposableObject.HasSamePublicKey(Me.control.GetType()) Then
                        Dim permission As New System.Security.Permissions.UIPermission(System.Security.Permissions.UIPermissionWindow.AllWindows)
                        permission.Assert()
                    End If

                    Me.control.Focus()

                Catch
                End Try
            End If

            Return False
        End Function

        ' Should be implemented by derived classes that can receive 
        ' input from the keyboard.
        '
        Protected Overrides ReadOnly Property KeyActionMappings() As KeyActionMappingsBase
            Get
                ' Key-to-action mappings come from the tree, so keyboard handling is defined there
                ' rather than on the element.
                Return Me.owningTree.GetKeyActionMappings()
            End Get
        End Property

        ' Should be implemented by derived classes that can receive 
        ' input from the keyboard.
        '
        Protected Overrides Function PerformKeyAction(ByVal actionCode As System.Enum, ByVal shiftKeyDown As Boolean, ByVal ctlKeyDown As Boolean) As Boolean
            ' The action code and modifier flags are passed unchanged to the tree, whose result is
            ' returned.
            Return Me.owningTree.PerformKeyAction(actionCode, shiftKeyDown, ctlKeyDown)
        End Function

        ' This is a long that is overriden by derived classes to 
        ' return a unique value every time the state of the element changes.
        ' This information is used internally to optimize painting.
        Protected Overrides ReadOnly Property CurrentState() As Long
            Get
                ' The tree's state value is used directly, so any change the tree tracks also
                ' changes this element's paint state.
                Return owningTree.GetCurrentState()
            End Get
        End Property

        ' Bump the metrics version of the tree if the font changes because the cached
        ' metrics may have become stale. In particular the font height may change
        '
        protected overrides sub OnFontChanged(  )
            Me.owningTree.BumpMetricsVersion()
            MyBase.OnFontChanged()
        End sub

        Protected Overrides ReadOnly Property SupportsVerticalMousePanning() As Boolean
            Get
                ' Vertical panning is offered only when some visible nodes lie outside the view.
                Dim tree As UltraTree = TryCast(Me.Control, UltraTree)
                Return Not tree.AllVisibleNodesAreInView
            End Get
        End Property

        Protected Overrides ReadOnly Property SupportsHorizontalMousePanning() As Boolean
            Get
                ' Horizontal panning is offered only while a horizontal scrollbar element exists
                ' among the control element's descendants, which PositionChildElements adds only
                ' when that bar is shown.
                If Nothing IsNot DirectCast(Me.ControlElement, ControlUIElementBase).GetDescendant(GetType(HorizontalScrollbarUIElement)) Then
                    Return True
                End If

                Return False
            End Get
        End Property

        Protected Overrides Sub OnMousePanHorizontal(ByVal delta As Integer)
            ' The new position is clamped to 0 through MaximumDragValue. Example: position 90,
            ' delta 30 and maximum 100 give 100; a delta of -120 gives 0. The position is set
            ' before the scroll handler runs, and nothing happens when the clamped value equals
            ' the current one.
            Dim pos As Integer = Me.owningTree.ScrollbarControl.HScrollPosition + delta
            Dim scrollInfo As ScrollBarInfo = Me.owningTree.ScrollbarControl.HorizontalScroll

            If pos > scrollInfo.MaximumDragValue Then
                pos = scrollInfo.MaximumDragValue
            Else
                If pos < 0 Then
                    pos = 0
                End If
            End If

            If pos <> Me.owningTree.ScrollbarControl.HScrollPosition Then

                Me.owningTree.ScrollbarControl.HScrollPosition = pos

                ' A positive delta is reported as SmallIncrement and a negative one as
                ' SmallDecrement, with the clamped position as the new value.
                Dim scrollType As System.Windows.Forms.ScrollEventType = If(delta > 0, System.Windows.Forms.ScrollEventType.SmallIncrement, System.Windows.Forms.ScrollEventType.SmallDecrement)
                Dim scrollEventArgs As New System.Windows.Forms.ScrollEventArgs(scrollType, pos)

                Me.owningTree.ScrollbarControl.OnHorizontalScroll(Nothing, scrollEventArgs)
            End If
        End Sub

        Protected Overrides Sub OnMousePanVertical(ByVal delta As Integer)
            ' Integer division turns the delta into a node count, truncating toward zero, so any
            ' delta between -11 and 11 scrolls nothing. Example: top node at visible index 5 with
            ' delta 40 gives amount 3 and position 8, clamped to the last visible index.
            Dim amount As Integer = delta \ 12
            Dim pos As Integer = Me.owningTree.TopNode.VisibleIndex + amount
            If pos < 0 Then
                pos = 0
            Else
                If pos > Me.owningTree.VisibleNodesArray.Count - 1 Then
                    pos = Me.owningTree.VisibleNodesArray.Count - 1
                End If
            End If

            If pos <> Me.owningTree.TopNode.VisibleIndex Then

                Dim scrollType As System.Windows.Forms.ScrollEventType = If(amount > 0, System.Windows.Forms.ScrollEventType.SmallIncrement, System.Windows.Forms.ScrollEventType.SmallDecrement)
                Dim scrollEventArgs As New System.Windows.Forms.ScrollEventArgs(scrollType, pos)

                ' Unlike horizontal panning, no position is assigned here; the target visible
                ' index reaches the tree only through OnVerticalScroll.
                Me.owningTree.ScrollbarControl.OnVerticalScroll(Nothing, scrollEventArgs)
            End If
        End Sub


        Protected Overrides Sub OnInkProviderRegistrationChanged(ByVal inkProvider As IInkProvider, ByVal inkProviderListVersion As Integer)
            ' Ink provider changes bump the tree's metrics version before the base handler runs,
            ' so cached metrics are recomputed.
            Me.owningTree.BumpMetricsVersion()

            MyBase.OnInkProviderRegistrationChanged(inkProvider, inkProviderListVersion)
        End Sub


        Protected Overrides Sub OnInkProviderStateChange(ByVal invalidate As Boolean)
            ' Same metrics bump for ink provider state changes, again ahead of the base handler.
            Me.owningTree.BumpMetricsVersion()

            MyBase.OnInkProviderStateChange(invalidate)
        End Sub


        protected overrides function DrawTheme(ByRef drawParams as infragistics.win.UIElementDrawParams) As Boolean
            ' With no border, False is returned so the theme background is not drawn. Otherwise
            ' the back color and image are painted, then the tree-view theme background over this
            ' element's rect, clipped to the invalid rect, and that call's result is returned.
            If Me.BorderStyle = UIElementBorderStyle.None Then
                Return False
            End If

            ' Draw the back color and image background here because for the client area
            ' which is a child element of the tree, the call to DrawBackColor and DrawImageBackground are not
            ' made before calling DrawTheme since this does not derive from ControlUIElement but from 
            ' ControlUIElementBase.
            ' 
            Me.DrawBackColor(drawParams)
            Me.DrawImageBackground(drawParams)

            Return XPThemes.TreeView.DrawBackground(True, drawParams, Me.Rect, drawParams.InvalidRect)
        End Function

    End Class


    ''' <summary>
    ''' Derived class of scrollbar UI element.
    ''' </summary>
    Public Class VerticalScrollbarUIElement
        Inherits ScrollBarUIElement

        ''' <summary>
        ''' Constructor for VerticalScrollbarUIElement
        ''' </summary>
        ''' <param name="parent">Parent UI Element</param>
        ''' <param name="scrollInfo">Scrollbar information structure</param>
        Friend Sub New(parent As UIElement, scrollInfo As ScrollBarInfo)
            ' The base element is built on the given parent and scroll info; the tree is attached
            ' later through initialize.
            MyBase.New(parent, scrollInfo)
        End Sub

        Private owningTree As UltraTree = Nothing

        ''' <summary>
        ''' Records the tree and makes it the primary context. PositionChildElements calls this on
        ''' every pass, including for reused elements.
        ''' </summary>
        Friend Sub initialize(tree As UltraTree)
            Me.owningTree = tree
            Me.PrimaryContext = tree
        End Sub

        Public ReadOnly Property UltraTree() As UltraTree
            Get
                Return Me.owningTree
            End Get
        End Property

        ''' <summary>
        ''' Clears the element's scroll info by passing Nothing to Reset; PositionChildElements
        ''' calls this on an element whose bar is no longer shown.
        ''' </summary>
        Friend Sub ResetScrollInfo()
            Me.Reset(Nothing)
        End Sub

    End Class


End Namespace
