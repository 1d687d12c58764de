Imports System
Imports System.Windows.Forms
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinExplorerBar
    ''' <summary>
    ''' Innermost item area of a group. It lays out one element per visible item (a separator or an
    ''' item), the listbar scroll buttons and the drop highlight. For a control-container group it
    ''' only sizes and shows or hides the group's container control.
    ''' </summary>
    Public Class ItemAreaInnerUIElement
        Inherits UIElement

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

#Region "ItemAreaInnerUIElement Overrides"
        ' Overrides
        '
        Protected Overrides ReadOnly Property ClipChildren() As Boolean
            Get
                ' Items are placed at their virtual rects and can extend past this area, so
                ' children are clipped to it.
                Return True
            End Get
        End Property

        ''' <summary>
        ''' No back color is drawn here, so whatever is drawn beneath this element shows through.
        ''' </summary>
        Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
            Return
        End Sub

        ''' <summary>
        ''' No background image is drawn here either.
        ''' </summary>
        Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
            Return
        End Sub

        Protected Overrides Function OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
            ' Only a right-button release outside design mode shows the menu. Returning True marks
            ' the mouse-up as handled, so the base handler is skipped.
            If (e.Button And MouseButtons.Right) = MouseButtons.Right AndAlso Not Me.ExplorerBar Is Nothing AndAlso Not Me.ExplorerBar.IsDesignMode Then
                ' This is to show the context menu ( may happen when right
                ' mouse button is clicked in the white space )
                '
                Me.ExplorerBar.ShowGroupItemAreaContextMenu(Me.Group)
                Return True
            End If
            Return MyBase.OnMouseUp(e)
        End Function
#End Region 'ItemAreaInnerUIElement Overrides

#Region "ItemAreaInnerUIElement Properties"

        ''' <summary>
        ''' Returns Nothing when there is no group, or the group has no bar, even if the owning
        ''' control is an UltraExplorerBar.
        ''' </summary>
        Public ReadOnly Property ExplorerBar() As Infragistics.Win.UltraWinExplorerBar.UltraExplorerBar
            Get
                If Me.Group Is Nothing OrElse Me.Group.ExplorerBar Is Nothing Then
                    Return Nothing
                Else
                    Return TryCast(Me.Control, Infragistics.Win.UltraWinExplorerBar.UltraExplorerBar)
                End If
            End Get
        End Property

        Friend ReadOnly Property Group() As UltraExplorerBarGroup
            Get
                Return CType(Me.GetContext(GetType(UltraExplorerBarGroup), True), UltraExplorerBarGroup)
            End Get
        End Property

        ''' <summary>
        ''' Total height of the rows scrolled off the top plus one item spacing. For example, with
        ''' ItemScrollPosition 2 and row heights 20 and 24, the offset is 44 plus
        ''' VERTICAL_SPACING_BETWEEN_ITEM_ICONS. With position 0 it is just the spacing.
        ''' </summary>
        Friend ReadOnly Property ItemVScrollOffset() As Integer
            Get
                Dim amount As Integer = 0
                For scrollIdx As Integer = 0 To Me.Group.ItemScrollPosition - 1

                    ' If RowHeights has fewer rows than the scroll position, the partial sum is
                    ' returned without the spacing added.
                    If scrollIdx >= Group.VisibleItemsManager.RowHeights.Count Then
                        Return amount
                    End If

                    Dim rowHeight As Integer = CType(Me.Group.VisibleItemsManager.RowHeights(scrollIdx), Integer)
                    amount += rowHeight
                Next scrollIdx
                amount += UltraExplorerBarGroup.VERTICAL_SPACING_BETWEEN_ITEM_ICONS
                Return amount
            End Get
        End Property
#End Region 'ItemAreaInnerUIElement Properties

#Region "ItemInnerUIElement Overrides"
        ' Overrides
        '
        Protected Overrides Sub PositionChildElements()
            Dim oldElements As UIElementsCollection = Me.ChildElements

            ' The existing elements are extracted from the old
            ' collection and reused below.
            '
            Me.childElementsCollection = Nothing

            ' Every early Return below happens after the child collection was cleared, so it
            ' leaves this area with no child elements.
            Dim innerInnerRect As Rectangle = Me.RectInsideBorders

            Dim bar As UltraExplorerBar = Me.ExplorerBar

            ' Set the control container bounds and visibility
            ' based on the need.
            '
            If Me.Group.IsControlContainer Then
                ' A zero-sized area hides the container and skips positioning it.
                If innerInnerRect.Size.Height = 0 OrElse innerInnerRect.Size.Width = 0 Then
                    Me.Group.SetContainerControlVisibleStatus(False)
                    Return
                End If

                ' If we are in animation scenarios, we hide the
                ' container group before the expansion animation starts
                '
                If Not Me.ExplorerBar.IsExplorerBarStyle AndAlso (bar.IsAnimationActive OrElse bar.IsAnimationPending) Then

                    ' Hide the control for listbar and outlook navigation bar
                    ' and navigation pane, since we want the control to show
                    ' up only after the expansion of the group when animation
                    ' is in progress
                    '
                    Me.Group.SetContainerControlVisibleStatus(False)
                    Return
                End If

                ' The container is shown only after both hiding checks above have passed.
                Me.Group.SetContainerControlVisibleStatus(True)

                ' We should prevent the group's
                ' container control from resizing the group because
                ' that would cause the groups area to resize whenever
                ' the child controls are resized which in result would
                ' cause bounds setting on the controls which in result
                ' would cause the resize thus ending up in a loop.
                '
                Me.Group.IgnoreContainerControlResize = True
                ' Finally clears the flag even if setting bounds throws. Otherwise later container
                ' resizes would stay ignored.
                Try

                    ' Bounds are left alone only while an explorer-bar-style animation is pending.
                    If Not bar.IsAnimationPending OrElse Not bar.IsExplorerBarStyle Then
                        ' Location and size are assigned only when they differ from the area's
                        ' rect.
                        If Me.Group.Container.Location <> innerInnerRect.Location Then
                            Me.Group.Container.Location = innerInnerRect.Location
                        End If
                        If Me.Group.Container.Size <> innerInnerRect.Size Then
                            ' when animating we don't set the size
                            '
                            If Not bar.IsAnimationActive OrElse Not Me.Group Is bar.AnimationGroup Then

                                Me.Group.Container.Size = innerInnerRect.Size
                            End If
                        End If
                    End If
                Finally
                    Me.Group.IgnoreContainerControlResize = False
                End Try

                ' Control-container groups get no item, scroll button or highlight elements.
                Return
            End If

            Me.Group.VerifyContainerControl()

            ' Do nothing if animating
            '
            If bar.AnimationGroup Is Me.Group AndAlso Not bar.IsAnimationPending Then
                ' Only explorer-bar expand or collapse of this group, once no longer pending,
                ' skips layout. ItemAreaOuterUIElement.IsElementDrawn returns False in the same
                ' case.
                If bar.AnimationType = UltraExplorerBar.AnimationTypes.ExplorerBarCollapse OrElse bar.AnimationType = UltraExplorerBar.AnimationTypes.ExplorerBarExpand Then
                    Return
                End If
            End If

            ' Styles with scrollable groups place items at their plain virtual positions. Other
            ' styles shift them up by the height of the scrolled rows.
            Dim yOffset As Integer = If(bar.CurrentStyleSupportsScrollableGroups, 0, Me.ItemVScrollOffset)

            ' Added below variable to find out the item ui
            ' element that needs to have drop highlight
            '
            Dim dropHighlightItemUIElement As ItemUIElement = Nothing

            Dim virtInnerInnerRect As Rectangle
            ' The Exit For checks below stop at the first item past the bottom, so every later
            ' item in VisibleItems is skipped too.
            For Each item As UltraExplorerBarItem In Me.Group.VisibleItemsManager.VisibleItems

                ' Skip any items that are scrolled off the top
                '
                If bar.IsExplorerBarStyle Then
                    ' If the item is scrolled off the top
                    '
                    If innerInnerRect.Top + item.VirtualRect.Bottom < 0 Then
                        Continue For
                    End If

                    ' If the item is scrolled off the bottom
                    '  - positioning these items reduces
                    '    performance significantly in case
                    '    of long list of tasks specified
                    '    in explorer bar style.
                    '
                    If innerInnerRect.Top + item.VirtualRect.Top > bar.Height Then
                        Exit For
                    End If
                Else

                    ' Rows above the scroll position are not positioned at all.
                    If item.VirtualRow < Me.Group.ItemScrollPosition Then
                        Continue For
                    Else
                        ' Stop when we reach items that have scrolled off the bottom
                        '
                        Dim invisibleHeight As Integer = 0
                        ' Sums rows from the scroll position up to VirtualRow - 2. For example,
                        ' with position 1 and VirtualRow 4, rows 1 and 2 are summed. When
                        ' VirtualRow - 2 is below the position, the sum stays 0.
                        For scrollIdx As Integer = Me.Group.ItemScrollPosition To item.VirtualRow - 2
                            invisibleHeight += CType(Me.Group.VisibleItemsManager.RowHeights(scrollIdx), Integer)
                        Next scrollIdx
                        If invisibleHeight > innerInnerRect.Height Then
                            Exit For
                        End If
                    End If
                End If

                Dim newSeparator As SeparatorUIElement = Nothing
                Dim newItem As ItemUIElement = Nothing

                ' Separators get a SeparatorUIElement and every other style gets an ItemUIElement.
                ' An old element of the right type is reused when one is left.
                If item.SettingsResolved.Style = ItemStyle.Separator Then

                    ' Create a SeparatorStyleUIElement to draw the separator
                    '
                    newSeparator = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(SeparatorUIElement), True), SeparatorUIElement)

                    If newSeparator Is Nothing Then
                        newSeparator = New SeparatorUIElement(Me, item)
                    Else

                        ' ReInitialize the stye element
                        '
                        newSeparator.InitializeElement(item)
                    End If
                Else

                    ' Create a ItemUIElement to draw the items
                    '
                    newItem = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(ItemUIElement), True), ItemUIElement)

                    If newItem Is Nothing Then
                        newItem = New ItemUIElement(Me, item)
                    Else

                        ' ReInitialize the stye element
                        '
                        newItem.InitializeElement(item)
                    End If
                    ' A reused element may have drawn a different item before, so Enabled is
                    ' reassigned on every pass.
                    newItem.Enabled = item.SettingsResolved.Enabled

                    ' Set the dropHighlightItemUIElement to ItemUIElement
                    ' if the item is identified as drop highlight item.
                    '
                    If item.IsDropHighlightItem Then
                        ' Only one drop highlight is built. If several items are flagged, the last
                        ' one positioned wins.
                        dropHighlightItemUIElement = newItem
                    End If
                End If

                ' Settting the size of the item element according to the
                ' virtual rect of the item
                '
                Dim itemSizeElement As UIElement = Nothing
                If Not newItem Is Nothing Then
                    itemSizeElement = newItem
                Else
                    itemSizeElement = newSeparator
                End If

                virtInnerInnerRect = item.VirtualRect
                ' Example: with area Top 10 and yOffset 44, an item with virtual Y 50 lands at Y
                ' 16. The area's Left is added to X.
                Dim itemScrollOffset As Integer = innerInnerRect.Top - yOffset
                virtInnerInnerRect.Offset(innerInnerRect.Left, itemScrollOffset)
                itemSizeElement.Rect = virtInnerInnerRect
                Me.ChildElements.Add(itemSizeElement)
            Next item

            ' Adding scroll buttons for non explorer bar and non toolbox/taskbar style
            ' explorer bars
            '
            If bar.IsListbarStyle OrElse bar.IsOutlookNavigationPaneStyle Then

                ' Allow the scroll functionality to only when necessary
                '
                If 0 < Me.Group.ItemScrollPosition Then

                    Dim topButton As ListbarScrollButtonUIElement = Me.GetScrollButtonUIElement(oldElements, True, Me.Group)

                    ' Set the size of the scroll button
                    '
                    topButton.Rect = New Rectangle(innerInnerRect.Right - SystemInformation.VerticalScrollBarWidth, innerInnerRect.Top, SystemInformation.VerticalScrollBarWidth, SystemInformation.VerticalScrollBarWidth)

                    ' Add the top scroll button to the children
                    '
                    Me.ChildElements.Add(topButton)
                End If

                ' The down button needs at least one item in the group, and the last item not
                ' fully visible.
                If Me.Group.Items.Count > 0 AndAlso Not Me.Group.IsLastItemFullyVisible Then

                    Dim bottomButton As ListbarScrollButtonUIElement = Me.GetScrollButtonUIElement(oldElements, False, Me.Group)

                    ' Set the size of the scroll button
                    '
                    bottomButton.Rect = New Rectangle(innerInnerRect.Right - SystemInformation.VerticalScrollBarWidth, innerInnerRect.Bottom - SystemInformation.VerticalScrollBarWidth, SystemInformation.VerticalScrollBarWidth, SystemInformation.VerticalScrollBarWidth)

                    ' Add the bottom scroll button to the children
                    '
                    Me.ChildElements.Add(bottomButton)
                End If
            End If

            ' Adding the element that draws the dropHighlightItem item.
            ' This is done when dropHighlightItemUIElement item is set in
            ' the above foreach statement
            '
            If Not dropHighlightItemUIElement Is Nothing Then
                ' The highlight is added after the items and scroll buttons, so it is the last
                ' child.
                Dim dropHighlight As ItemDropHighlightUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(ItemDropHighlightUIElement), True), ItemDropHighlightUIElement)

                If dropHighlight Is Nothing Then
                    dropHighlight = New ItemDropHighlightUIElement(Me, dropHighlightItemUIElement)
                Else

                    ' Re-init...
                    '
                    dropHighlight.Initialize(dropHighlightItemUIElement)
                End If

                Me.ChildElements.Add(dropHighlight)
            End If
        End Sub

        ''' <summary>
        ''' Takes any leftover scroll button and retypes it, or creates one. The button's current
        ''' auto-repeat delays are passed back in, so a reused button keeps them.
        ''' </summary>
        Private Function GetScrollButtonUIElement(ByVal oldElements As UIElementsCollection, ByVal up As Boolean, ByVal group As UltraExplorerBarGroup) As ListbarScrollButtonUIElement
            Dim scrollButton As ListbarScrollButtonUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(ListbarScrollButtonUIElement), True), ListbarScrollButtonUIElement)

            Dim type As ScrollButton = If(up, System.Windows.Forms.ScrollButton.Up, System.Windows.Forms.ScrollButton.Down)


            If scrollButton Is Nothing Then
                scrollButton = New ListbarScrollButtonUIElement(Me, type)
            Else

                ' Re-init...
                '
                scrollButton.ScrollButtonType = type
            End If

            scrollButton.Initialize(type, scrollButton.AutoRepeatDelay, scrollButton.InitialAutoRepeatDelay)

            ' The enabled state is re-checked only in toolbox style.
            If Me.ExplorerBar.IsToolboxStyle Then
                scrollButton.VerifyEnabledState()
            End If

            Return scrollButton
        End Function

#End Region 'ItemInnerUIElement Overrides

#Region "Element Drag and Drop - Drag Scroll related"
        '
        ' For specifying the height of the drag scroll area
        ' when the drag element reaches the top & the bottom
        ' parts of the outline element in item style element
        '
        Friend Shared ReadOnly DROP_HIGHLIGHT_HEIGHT As Integer = 9

        ''' <summary>
        ''' The point is in screen coordinates. Returns True when it lies within
        ''' DRAG_SCROLL_AREA_HEIGHT inside the top (or bottom) edge and between the left and right
        ''' edges. distance is 0 whenever False is returned.
        ''' </summary>
        Friend Function IsPointInDragScrollArea(ByVal top As Boolean, ByVal point As Point, ByRef distance As Integer) As Boolean
            distance = 0

            ' Check if the given point is into the drop down area where
            ' the scrolling should happen
            '
            Dim clientPoint As Point = Me.Control.PointToClient(point)
            If clientPoint.X < Me.Rect.Left OrElse clientPoint.X > Me.Rect.Right Then
                Return False
            End If

            ' Item's Divider Element is dropped on Item style element's
            ' outline top part
            ' in the drop highlight space
            '
            If top Then
                If clientPoint.Y < Me.Rect.Top + UltraExplorerBar.DRAG_SCROLL_AREA_HEIGHT Then
                    ' Example: with Top 100 and an area height of 10, a point at Y 95 gives
                    ' distance 15. It grows the deeper the point sits in the band.
                    distance = Me.Rect.Top + UltraExplorerBar.DRAG_SCROLL_AREA_HEIGHT - clientPoint.Y
                    Return True
                End If
            Else

                ' Item's Divider Element is dropped on ItemStyle element's
                ' outline bottom part
                ' in the drop highlight space
                '
                If clientPoint.Y > Me.Rect.Bottom - UltraExplorerBar.DRAG_SCROLL_AREA_HEIGHT Then
                    distance = clientPoint.Y - Me.Rect.Bottom + UltraExplorerBar.DRAG_SCROLL_AREA_HEIGHT
                    Return True
                End If
            End If

            Return False
        End Function
#End Region 'Element Drag and Drop - Drag Scroll related

#Region "Method used for item drag & drop"

        ''' <summary>
        ''' The point is in control client coordinates. Returns the first child ItemUIElementBase
        ''' whose clip rect contains it, so a clipped-off part of an item is never hit. Returns
        ''' Nothing when the point is outside the control element.
        ''' </summary>
        Friend Function GetItemUIElementAtPoint(ByVal point As Point) As ItemUIElementBase
            ' Check whether the element is visible
            '
            If Not Me.ControlElement.Rect.Contains(point) Then
                Return Nothing
            End If

            Dim retElement As ItemUIElementBase = Nothing

            For i As Integer = 0 To Me.ChildElements.Count - 1
                retElement = TryCast(Me.ChildElements(i), ItemUIElementBase)

                If Not retElement Is Nothing AndAlso retElement.ClipRect.Contains(point) Then
                    Return retElement
                End If
            Next i

            Return Nothing
        End Function
#End Region

    End Class
End Namespace
