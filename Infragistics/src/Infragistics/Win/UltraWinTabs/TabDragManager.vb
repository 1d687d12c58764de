Namespace Infragistics.Win.UltraWinTabs

#Region "TabDragManager Class"

Public Class TabDragManager
    Inherits Infragistics.Shared.DisposableObject
    ' /// <summary>
    ' /// Initializes an new <see cref="TabDragManager"/> instance.
    ' /// </summary>
    ' /// <param name="manager">The associated <see cref="TabManager"/></param>
    Public Sub New(ByVal manager As TabManager)
        If manager Is Nothing Then
            Throw New ArgumentNullException("manager", _
                                            "A valid 'TabManager' must be specified.")
        End If

        Me._tabManager = manager
    End Sub

    ' /// <summary>
    ' /// Returns true if a drag operation is being performed.
    ' /// </summary>
    Public Overridable ReadOnly Property IsDragging() As Boolean
        Get
            Return _isDragging
        End Get
    End Property

    ' /// <summary>
    ' /// Returns the <see cref="ITabItem"/> being dragged or null if no drag operation is being performed.
    ' /// </summary>
    Public ReadOnly Property Tab() As ITabItem
        Get
            Return Me.tabBeingDragged
        End Get
    End Property

    ' /// <summary>
    ' /// Returns the <see cref="TabManager"/> associated with this instance.
    ' /// </summary>
    Public ReadOnly Property TabManager() As TabManager
        Get
            Return Me._tabManager
        End Get
    End Property

    ' /// <summary>
    ' /// Returns the <see cref="DragDropIndicatorManager"/> associated with this instance.
    ' /// </summary>
    ' /// <remarks>
    ' /// <para class="note"><b>Note:</b> This property is reset to null at the end of a drag and drop 
    ' /// operation and may return null if queried when no drag and drop operation is being performed.</para>
    ' /// </remarks>
    Protected ReadOnly Property IndicatorManager() As DragDropIndicatorManager
        Get
            Return Me._indicatorManager
        End Get
    End Property

    ' /// <summary>
    ' /// Returns the <see cref="Timer"/> control that is used to implement auto-scroll functionality.
    ' /// </summary>
    ' /// <remarks>
    ' /// <para class="note"><b>Note:</b> This property is reset to null at the end of a drag and drop 
    ' /// operation and may return null if queried when no drag and drop operation is being performed.</para>
    ' /// </remarks>
    Protected ReadOnly Property ScrollTimer() As Timer
        Get

            If Me._scrollTimer Is Nothing Then
                Me._scrollTimer = Infragistics.Win.Utilities.CreateTimer()

                ' The handler is attached once for each timer created. DragEnded disposes the
                ' timer and nulls it, so the next access builds a new one with its own handler.
                AddHandler Me._scrollTimer.Tick, AddressOf OnScrollTimerTick
            End If
            Return Me._scrollTimer
        End Get
    End Property

    ' /// <summary>
    ' /// Returns true if the <see cref="TabDragManager"/> is currently using a <see cref="Timer"/> instance.
    ' /// </summary>
    Protected ReadOnly Property HasScrollTimer() As Boolean
        Get
            Return Me._scrollTimer IsNot Nothing
        End Get
    End Property

    ' /// <summary>
    ' /// Returns the control that the drag operation started in.
    ' /// </summary>
    ' /// <remarks>
    ' /// <para class="note"><b>Note:</b> This property is reset to null at the end of a drag and drop 
    ' /// operation and may return null if queried when no drag and drop operation is being performed.</para>
    ' /// </remarks>
    Protected ReadOnly Property DragSourceControl() As System.Windows.Forms.Control
        Get
            Return Me._dragSourceControl
        End Get
    End Property

    ' /// <summary>
    ' /// Initiates a new drag operation.
    ' /// </summary>
    ' /// <param name="tabOffset">Mouse location relative to the upper left corner of the tab</param>
    ' /// <param name="tabToDrag">Tab to be dragged</param>
    ' /// <param name="tabElement">Current tab ui element</param>
    Public Function StartDrag(ByVal tabOffset As Point, ByVal tabToDrag As ITabItem, ByVal tabElement As Infragistics.Win.UIElement) As Boolean
        ' If InitiateDrag fails, the source control and tab are cleared, so ProcessMouseMove
        ' returns at once until a drag starts.
        Me._isDragging = Me.InitiateDrag(tabOffset, tabToDrag, tabElement)
        If Me._isDragging Then
            Me.tabBeingDragged = tabToDrag
            Me._dragSourceControl = tabElement.Control
        Else
            Me._dragSourceControl = Nothing
            Me.tabBeingDragged = Nothing
        End If
        Return Me._isDragging
    End Function

    ' /// <summary>
    ' /// Performs any action as a result of a drag operation being requested.
    ' /// </summary>
    ' /// <param name="tabOffset">Mouse location relative to the upper left corner of the tab.</param>
    ' /// <param name="tabToDrag">Tab being dragged.</param>
    ' /// <param name="tabElement">TabItemUIElement associated with the tab.</param>
    ' /// <returns>True if the drag operation was initiated.</returns>
    ' /// <remarks>
    ' /// <p class="body">This method does not need to be overriden if the derived <see cref="TabDragManager"/> is
    ' /// only used to handle the moving of tabs within the tab strip; however, it must be overriden to
    ' /// handle other operations such as populating a <see cref="TabGroup"/> with <see cref="Tab"/>s from
    ' /// a data source, moving tabs to other <see cref="TabGroup"/>s, etc.</p>
    ' /// </remarks>
    Protected Overridable Function InitiateDrag(ByVal tabOffset As Point, _
                                            ByVal tabToDrag As ITabItem, _
                                            ByVal tabElement As Infragistics.Win.UIElement) As Boolean

        Dim indicatorOrientation As Orientation
        ' The indicator lies across the strip, so vertical tabs get a horizontal indicator and
        ' horizontal tabs a vertical one.
        indicatorOrientation = CType(IIf(Me.TabManager.IsVerticalTab(), _
                                Orientation.Horizontal, _
                                Orientation.Vertical), Orientation)

        Me._indicatorManager = New DragDropIndicatorManager(tabOffset, tabElement, indicatorOrientation, tabElement.Control)
        ' The base implementation always succeeds once the indicator manager exists.
        Return True
    End Function

    Protected Overridable Sub OnScrollTimerTick(ByVal sender As Object, ByVal e As EventArgs)
        ' If we've canceled during the scroll, then don't scroll
        '
        If Me.IsDragging AndAlso Me.lastHitTest.ScrollDirection <> DragScrollDirection.None Then
            ' Each tick scrolls by exactly one tab in the last hit-tested direction.
            Dim scroll As ScrollType = CType(IIf(Me.lastHitTest.ScrollDirection = DragScrollDirection.Next, ScrollType.Next, ScrollType.Previous), ScrollType)

            Me.TabManager.ScrollTabs(scroll, 1)
        End If
    End Sub

    ''' <summary>
    ''' A larger distance gives a shorter interval and so faster scrolling: 10 gives 500 ms, 150
    ''' gives 100 ms, and 300 or more gives 25 ms.
    ''' </summary>
    Private Function GetScrollInterval(ByVal distance As Integer) As Integer
        If distance < 20 Then
            Return 500
        ElseIf distance < 100 Then
            Return 200
        ElseIf distance < 200 Then
            Return 100
        ElseIf distance < 300 Then
            Return 50
        Else
            Return 25
        End If
    End Function
    Private Sub ForceControlUpdate()
        ' Update is skipped on a control that is gone or going away.
        If Me._dragSourceControl Is Nothing OrElse Me._dragSourceControl.IsDisposed OrElse Me._dragSourceControl.Disposing Then
            Return
        End If
        ' Force all controls to update
        Me._dragSourceControl.Update()
    End Sub

    ' /// <summary>
    ' /// Processes a MouseMove event for the associated control.
    ' /// </summary>
    ' /// <param name="e">Mouse event args.</param>
    ' /// <remarks>
    ' /// <p class="body">This method must be called on every MouseMove so the <see cref="TabDragManager"/> can
    ' /// update its drop indicators and display the appropriate mouse cursor.</p>
    ' /// </remarks>
    Public Overridable Sub ProcessMouseMove(ByVal e As MouseEventArgs)
        ' Without a source control no drag has started, so the mouse move is ignored.
        If Me._dragSourceControl Is Nothing Then
            Return
        End If

        ' Return if the mouse hasn't move since last MouseMove
        '
        Dim mousePosition As Point = System.Windows.Forms.Control.MousePosition
        Dim pt As Point = Me._dragSourceControl.PointToClient(mousePosition)
        ' The position comes from Control.MousePosition converted to client coordinates, not from
        ' e. A move event that lands on the same point as the last one does nothing.
        If pt = Me.lastPoint Then
            Return
        End If

        ' Since each control has its own clipping region, we need to take that into 
        ' account when invalidating the last drop box
        '
        If Me._indicatorManager IsNot Nothing AndAlso Me._indicatorManager.IsDragIndicatorVisible Then

            ' NOTE: Here, we're using the hit test to get the element which should match
            ' the control with the indicator, and the bounds of that element to clip. This
            ' should be OK since we should not be drawing the drop indicator outside the
            ' area for the element.
            '
            Dim lastElement As UIElement = Me.TabManager.TabGroupElement

            If lastElement IsNot Nothing Then
                Dim lastControl As System.Windows.Forms.Control = lastElement.Control

                If lastControl IsNot Nothing AndAlso Not lastControl.IsDisposed AndAlso lastControl.IsHandleCreated Then

                    ' Make our region relative to the last control with the indicator
                    ' that we're invalidating. Also, add 5 extra for good measure
                    '
                    Dim invalidRect As Rectangle = lastControl.RectangleToClient(Me._indicatorManager.DragIndicatorRectangle)
                    ' Each side grows by 5, so a 20x10 rectangle becomes 30x20.
                    invalidRect.Inflate(5, 5)

                    Dim spacingBetweenTabs As Int32 = Me._tabManager.InterTabSpacingResolved

                    ' NOTE: You may be wondering why this code uses "InterTabSpacing" 
                    ' (namely, if the width of the margin area between tabs is 
                    ' less than zero). It's apparently a side effect of setting this 
                    ' negative to make room for borders between tabs, and so forth. 
                    ' Just leave it. Also see similar code in TabAreaUIElement.OnPaint
                    '
                    If spacingBetweenTabs < 0 Then
                        ' A negative spacing widens the area by its magnitude, so -2 adds 2 more
                        ' pixels on each side.
                        invalidRect.Inflate(-spacingBetweenTabs, -spacingBetweenTabs)
                    End If

                    ' Check to see if the control is updating, in which case we
                    ' shouldn't call invalidate on it.
                    '
                    If invalidRect.IntersectsWith(lastElement.Rect) AndAlso _
                        Not UltraControlBase.IsUpdatingHelper(lastControl) Then
                        ' False leaves child controls out of the invalidation.
                        lastControl.Invalidate(invalidRect, False)
                    End If
                End If
            End If
        End If

        Dim hitTest As TabHitTestInfo = Me.TabManager.HitTest(pt)
        Dim element As UIElement = hitTest.Element, hitTab As ITabItem = hitTest.Tab

        ' Look for invalid drop location (i.e. when no TabItemUIElement is under the mouse)
        '
        If element Is Nothing OrElse hitTab Is Nothing Then
            ' Clearing these makes a drop at this point a no-op in ProcessDrop.
            isValidDropLocation = False
            dropTab = Nothing

            If Me._indicatorManager IsNot Nothing Then
                If Me._indicatorManager.IsDropIndicatorVisible Then
                    ' Control.Update paints any pending invalidated areas now, and only when a
                    ' drop indicator was showing.
                    ForceControlUpdate()
                End If

                Me._indicatorManager.HideDropIndicator()
            End If

            ' The cursor is only assigned when it differs, so each move does not reset it.
            If System.Windows.Forms.Cursor.Current <> System.Windows.Forms.Cursors.No Then
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.No
            End If

            ' We need to determine whether we're in scrolling mode, 
            ' even though we don't yet have a tab under the cursor.
            '
            ' If we are scrolling, create and start the timer...
            '
            If hitTest.ScrollDirection = DragScrollDirection.None OrElse hitTest.Distance < 0 Then
                ' HasScrollTimer is checked first because reading ScrollTimer would create a timer
                ' just to disable it.
                If Me.HasScrollTimer Then
                    Me.ScrollTimer.Enabled = False
                End If
            Else
                Dim scrollInterval As Int32 = Me.GetScrollInterval(hitTest.Distance)
                ' The timer is only touched when it is new, stopped, or needs a different
                ' interval, so repeated moves at the same distance leave it running unchanged.
                If Not Me.HasScrollTimer OrElse Not Me.ScrollTimer.Enabled OrElse Me.ScrollTimer.Interval <> scrollInterval Then
                    Me.ScrollTimer.Interval = scrollInterval
                    Me.ScrollTimer.Enabled = True
                End If
            End If
        Else
            If Me.HasScrollTimer Then
                Me.ScrollTimer.Enabled = False
            End If

            ' Mark the location as valid and the drop tab
            '
            isValidDropLocation = True
            dropTab = hitTab

            ' Determine location of indicator box
            '
            Dim indicatorSourceRect As Rectangle = element.Rect
            Dim isVerticalTab As Boolean = Me.TabManager.IsVerticalTab()

            ' The indicator spans the whole parent across the strip, not just the tab, so it
            ' covers the full row.
            If element.Parent IsNot Nothing Then
                Dim parentRect As Rectangle = element.Parent.Rect

                If isVerticalTab Then
                    indicatorSourceRect.X = parentRect.X
                    indicatorSourceRect.Width = parentRect.Width
                Else
                    indicatorSourceRect.Y = parentRect.Y
                    indicatorSourceRect.Height = parentRect.Height
                End If
            End If

            ' Element rectangles are client coordinates of the source control, and the indicator
            ' is given screen coordinates.
            Dim indicatorRect As Rectangle = Me._dragSourceControl.RectangleToScreen(indicatorSourceRect)
            Dim alignment As IndicatorAlignment

            ' The item below and to the right of the
            ' actual dividing point should really be
            ' allowed to get the drop too. By offsetting
            ' the item, it will have more of the drop
            ' area.
            If isVerticalTab Then
                ' The midpoint decides the side. For a tab at Y 10 with height 30, e.Y below 25 is
                ' Near and anything else is Far, and Far also grows the indicator by one pixel.
                If e.Y < (indicatorSourceRect.Y + (indicatorSourceRect.Height \ 2)) Then
                    alignment = IndicatorAlignment.Near
                Else
                    indicatorRect.Height += 1
                    alignment = IndicatorAlignment.Far
                End If
            Else
                If e.X < (indicatorSourceRect.X + (indicatorSourceRect.Width \ 2)) Then
                    alignment = IndicatorAlignment.Near
                Else
                    indicatorRect.Width += 1
                    alignment = IndicatorAlignment.Far
                End If
            End If

            ' Check if the drop point is actually going to end up before
            ' or after the tab.
            '
            Dim orientation As TabOrientation = Me.TabManager.TabOrientationResolved
            ' In the Right and Bottom orientations a Far alignment counts as before the drop tab.
            ' Orientations not listed keep the previous value of isDropPointBeforeDropTab.
            Select Case orientation
                Case TabOrientation.TopLeft, TabOrientation.BottomLeft, TabOrientation.LeftTop, TabOrientation.RightTop
                    Me.isDropPointBeforeDropTab = alignment = IndicatorAlignment.Near
                Case TabOrientation.TopRight, TabOrientation.BottomRight, TabOrientation.LeftBottom, TabOrientation.RightBottom
                    Me.isDropPointBeforeDropTab = alignment = IndicatorAlignment.Far
            End Select

            If Me._indicatorManager IsNot Nothing Then
                ' Some tab styles require spacing between the tabs, in
                ' order to display the indicators to display line between the two tabs.  
                '
                Dim interTabSpacing As Int32 = Me._tabManager.InterTabSpacingResolved

                If interTabSpacing <> 0 Then
                    Dim row As Int32 = Me._tabManager.GetTabItemRowNumber(hitTab)

                    ' The shift is only applied when a neighbouring tab exists on the same row. A
                    ' drop before the first visible tab or after the last one keeps the indicator
                    ' at the tab's own edge.
                    If (Me.isDropPointBeforeDropTab AndAlso Me._tabManager.GetFirstVisibleTabOnRow(row) IsNot hitTab) OrElse _
                        (Not Me.isDropPointBeforeDropTab AndAlso Me._tabManager.GetLastVisibleTabOnRow(row) IsNot hitTab) Then
                        Select Case orientation
                            Case TabOrientation.LeftTop, TabOrientation.RightTop
                                If Me.isDropPointBeforeDropTab Then
                                    ' The spacing is split between the two sides. With a spacing
                                    ' of 5, a before drop shifts by 3 (5 - 5 \ 2) and an after
                                    ' drop by 2 (5 \ 2), so the two shifts always add up to the
                                    ' full gap.
                                    indicatorRect.Y -= interTabSpacing - interTabSpacing \ 2
                                Else
                                    indicatorRect.Y += interTabSpacing \ 2
                                End If
                            Case TabOrientation.LeftBottom, TabOrientation.RightBottom
                                If Me.isDropPointBeforeDropTab Then
                                    indicatorRect.Y += interTabSpacing - interTabSpacing \ 2
                                Else
                                    indicatorRect.Y -= interTabSpacing \ 2
                                End If
                            Case TabOrientation.BottomRight, TabOrientation.TopRight
                                If Me.isDropPointBeforeDropTab Then
                                    indicatorRect.X += interTabSpacing - interTabSpacing \ 2
                                Else
                                    indicatorRect.X -= interTabSpacing \ 2
                                End If
                            Case Else
                                If Me.isDropPointBeforeDropTab Then
                                    indicatorRect.X -= interTabSpacing - interTabSpacing \ 2
                                Else
                                    indicatorRect.X += interTabSpacing \ 2
                                End If
                        End Select
                    End If
                End If

                Me._indicatorManager.ShowDropIndicator(indicatorRect, alignment)

                ' If the element has changed, make sure to update
                ' on the current control
                '
                If Me.lastHitTest.Element IsNot hitTest.Element Then
                    ForceControlUpdate()
                End If
            End If

            If System.Windows.Forms.Cursor.Current <> System.Windows.Forms.Cursors.Arrow Then
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow
            End If
        End If

        ' OnScrollTimerTick reads the scroll direction from this stored hit test, so the timer
        ' keeps scrolling the way of the latest mouse position.
        Me.lastHitTest = hitTest

        If Me._indicatorManager IsNot Nothing Then
            Me._indicatorManager.ShowDragIndicator(mousePosition)
        End If

        Me.lastPoint = pt
    End Sub

    ' /// <summary>
    ' /// Processes a cancel drag event
    ' /// </summary>
    ' /// <remarks>
    ' /// <p class="body">This method should be invoked by the control when the user presses the ESC key
    ' /// or any other means used to performed a cancel operation.</p>
    ' /// </remarks>
    Public Overridable Sub CancelDrag()
        Me.DragEnded()
    End Sub

    Protected Overridable Sub DragEnded()
        Me._isDragging = False

        ' Clean up the timer used for scrolling.
        '
        If Me.HasScrollTimer Then
            ' The timer is stopped before it is disposed, and the field is nulled so
            ' HasScrollTimer reports false afterwards.
            Me._scrollTimer.Enabled = False
            Me._scrollTimer.Dispose()
            Me._scrollTimer = Nothing
        End If

        If Me._indicatorManager IsNot Nothing Then
            Me._indicatorManager.Dispose()
            Me._indicatorManager = Nothing
        End If

        Me.isValidDropLocation = False
        Me._dragSourceControl = Nothing
        Me.tabBeingDragged = Nothing
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    ' /// <summary>
    ' /// Returns true if the drag/drop operation can be canceled using the ESC key.
    ' /// </summary>
    Public Overridable ReadOnly Property CancelOnEscape() As Boolean
        Get
            Return True
        End Get
    End Property

    ' /// <summary>
    ' /// Drops the current tab at the current drop location.
    ' /// </summary>
    Public Overridable Sub ProcessDrop()
        ' Dropping a tab onto itself moves nothing, but the drag still ends in every case.
        If Me.isValidDropLocation Then
            Dim dragTab As ITabItem = Me.tabBeingDragged

            If dragTab IsNot Me.dropTab Then
                Dim relation As Infragistics.Win.RelativePosition = _
                    CType(IIf(Me.isDropPointBeforeDropTab, RelativePosition.Before, RelativePosition.After), RelativePosition)
                Me.TabManager.MoveTabItem(dragTab, Me.dropTab, relation)
            End If
        End If

        Me.DragEnded()
    End Sub

    ' /// <summary>
    ' /// Performs any necessary cleanup on Dispose.
    ' /// </summary>
    Protected Overrides Sub OnDispose()
        ' Disposing mid-drag releases the timer and the indicator manager through the normal
        ' cancel path.
        Me.CancelDrag()
    End Sub

    Private lastHitTest As TabHitTestInfo
    Private lastPoint As Point

    Private _tabManager As TabManager = Nothing
    Private _dragSourceControl As System.Windows.Forms.Control = Nothing
    Private tabBeingDragged As ITabItem = Nothing
    Private _isDragging As Boolean = False
    Private dropTab As ITabItem = Nothing
    Private _indicatorManager As DragDropIndicatorManager = Nothing
    Private isValidDropLocation As Boolean = False
    Private isDropPointBeforeDropTab As Boolean = False
    Private _scrollTimer As Timer = Nothing
End Class

#End Region 'TabDragManager Class

End Namespace
