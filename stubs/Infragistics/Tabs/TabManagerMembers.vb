' Stand-in part of the control vendor's TabManager (Infragistics.Win.UltraWinTabs; the rest is in
' stubs/Infragistics/Common/TabManager.vb and this folder): tab order and navigation, moving and scrolling tabs,
' hit testing, the resolved settings the tab elements read, and the entry points through which the family's tab
' elements (UltraWinTabs' TabInfo) reach the manager's overridable hooks. Written from the callers in Infragistics
' (UltraWinTabs, UltraWinTabControl, UltraWinTabbedMdi). Tabs stand in one row.

Imports System.Drawing.Imaging

Namespace Infragistics.Win.UltraWinTabs

    Partial Public MustInherit Class TabManager

        Private _dragManager As TabDragManager
        Private _scrollBarInfo As Infragistics.Win.UltraWinScrollBar.ScrollBarInfo

#Region "Order and navigation"

        ''' <summary>The last visible tab.</summary>
        Public ReadOnly Property LastVisibleTabItem() As ITabItem
            Get
                Dim tabs As ArrayList = Me.VisibleTabs
                If tabs.Count = 0 Then Return Nothing
                Return CType(tabs(tabs.Count - 1), ITabItem)
            End Get
        End Property

        ''' <summary>The visible tab after the given one (the first when wrapping past the last; Nothing otherwise).</summary>
        Public Function GetNextVisibleTabItem(ByVal tab As ITabItem, ByVal wrap As Boolean) As ITabItem
            Return Me.GetVisibleTabItem(tab, 1, wrap, False)
        End Function

        Public Function GetPreviousVisibleTabItem(ByVal tab As ITabItem, ByVal wrap As Boolean) As ITabItem
            Return Me.GetVisibleTabItem(tab, -1, wrap, False)
        End Function

        ''' <summary>The next visible and enabled tab.</summary>
        Public Function GetNextSelectableTabItem(ByVal tab As ITabItem, ByVal wrap As Boolean) As ITabItem
            Return Me.GetVisibleTabItem(tab, 1, wrap, True)
        End Function

        Public Function GetPreviousSelectableTabItem(ByVal tab As ITabItem, ByVal wrap As Boolean) As ITabItem
            Return Me.GetVisibleTabItem(tab, -1, wrap, True)
        End Function

        Private Function GetVisibleTabItem(ByVal tab As ITabItem, ByVal stepBy As Integer, ByVal wrap As Boolean, ByVal enabledOnly As Boolean) As ITabItem
            Dim tabs As ArrayList = Me.VisibleTabs
            If tabs.Count = 0 Then Return Nothing
            Dim index As Integer = tabs.IndexOf(tab)
            If index < 0 Then index = If(stepBy > 0, -1, tabs.Count)
            For i As Integer = 1 To tabs.Count
                Dim j As Integer = index + i * stepBy
                If j < 0 OrElse j >= tabs.Count Then
                    If Not wrap Then Return Nothing
                    j = (j Mod tabs.Count + tabs.Count) Mod tabs.Count
                End If
                Dim candidate As ITabItem = CType(tabs(j), ITabItem)
                If candidate Is tab Then Return Nothing
                If Not enabledOnly OrElse candidate.Enabled Then Return candidate
            Next
            Return Nothing
        End Function

        ''' <summary>The row the tab stands in (tabs stand in one row: 1), 0 when it is not visible.</summary>
        Public Function GetTabItemRowNumber(ByVal tab As ITabItem) As Integer
            Return If(Me.VisibleTabs.Contains(tab), 1, 0)
        End Function

        Public ReadOnly Property TabRowCount() As Integer
            Get
                Return If(Me.VisibleTabs.Count > 0, 1, 0)
            End Get
        End Property

        Public Function GetFirstVisibleTabOnRow(ByVal row As Integer) As ITabItem
            Return If(row = 1, Me.FirstVisibleTabItem, Nothing)
        End Function

        Public Function GetLastVisibleTabOnRow(ByVal row As Integer) As ITabItem
            Return If(row = 1, Me.LastVisibleTabItem, Nothing)
        End Function

        ''' <summary>Moves the tab before or after the relative one in the provider's list, raising TabItemMoving
        ''' (which may cancel) and TabItemMoved.</summary>
        Public Sub MoveTabItem(ByVal tab As ITabItem, ByVal relativeTab As ITabItem, ByVal relativePosition As RelativePosition)
            If tab Is Nothing OrElse relativeTab Is Nothing OrElse tab Is relativeTab Then Return
            Dim moving As New TabItemMovingEventArgs(tab, relativeTab, relativePosition)
            RaiseEvent TabItemMoving(Me, moving)
            If moving.Cancel Then Return
            Dim provider As ITabProvider = Me.TabProvider
            Dim list As IList = If(provider Is Nothing, Nothing, provider.Tabs)
            If list IsNot Nothing AndAlso Not list.IsReadOnly AndAlso Not list.IsFixedSize AndAlso list.Contains(tab) AndAlso list.Contains(relativeTab) Then
                list.Remove(tab)
                Dim index As Integer = list.IndexOf(relativeTab)
                list.Insert(If(relativePosition = RelativePosition.After, index + 1, index), tab)
            End If
            Me.Dirty(True, True, True)
            RaiseEvent TabItemMoved(Me, New TabItemMovedEventArgs(tab, relativeTab, relativePosition))
        End Sub

#End Region

#Region "Scrolling and view"

        ''' <summary>True when the tab is displayed in the strip: at or after the first displayed tab and inside the
        ''' strip's length.</summary>
        Public Function IsTabItemInView(ByVal tab As ITabItem) As Boolean
            Dim tabs As ArrayList = Me.VisibleTabs
            Dim index As Integer = tabs.IndexOf(tab)
            Dim first As Integer = Math.Max(0, tabs.IndexOf(Me.FirstDisplayedTabItem))
            If index < first Then Return False
            Dim available As Integer = Me.AvailableLength
            If available <= 0 Then Return True
            Dim provider As ITabProvider = Me.TabProvider
            Dim font As Font = If(provider Is Nothing, Nothing, provider.CreateMetricsFont())
            Dim length As Integer = Me.SpaceBeforeTabs
            For i As Integer = first To index
                length += Me.MeasureTab(CType(tabs(i), ITabItem), font)
            Next
            If font IsNot Nothing Then font.Dispose()
            Return length <= available
        End Function

        Private ReadOnly Property AvailableLength() As Integer
            Get
                Dim element As TabGroupUIElement = Me.TabGroupElement
                If element Is Nothing Then Return 0
                Return If(Me.IsVertical, element.Rect.Height, element.Rect.Width)
            End Get
        End Property

        ''' <summary>Scrolls the strip so that the tab is displayed.</summary>
        Public Sub EnsureTabItemInView(ByVal tab As ITabItem)
            Dim tabs As ArrayList = Me.VisibleTabs
            Dim index As Integer = tabs.IndexOf(tab)
            If index < 0 Then Return
            If index < Math.Max(0, tabs.IndexOf(Me.FirstDisplayedTabItem)) Then
                Me.FirstDisplayedTabItem = tab
            Else
                While Not Me.IsTabItemInView(tab) AndAlso tabs.IndexOf(Me.FirstDisplayedTabItem) < index
                    Me.FirstDisplayedTabItem = CType(tabs(tabs.IndexOf(Me.FirstDisplayedTabItem) + 1), ITabItem)
                End While
            End If
            Me.Dirty(True, False, False)
        End Sub

        ''' <summary>Moves the first displayed tab by count tabs the way the scroll type says, raising TabScrolling
        ''' (which may cancel) and TabScrolled.</summary>
        Public Sub ScrollTabs(ByVal scrollType As ScrollType, ByVal count As Integer)
            Dim scrolling As New TabScrollingEventArgs(scrollType, count)
            RaiseEvent TabScrolling(Me, scrolling)
            If scrolling.Cancel Then Return
            Dim tabs As ArrayList = Me.VisibleTabs
            If tabs.Count = 0 Then Return
            Dim first As Integer = Math.Max(0, tabs.IndexOf(Me.FirstDisplayedTabItem))
            Select Case scrollType
                Case ScrollType.Next, ScrollType.Forward
                    first = Math.Min(tabs.Count - 1, first + count)
                Case Else
                    first = Math.Max(0, first - count)
            End Select
            Me.FirstDisplayedTabItem = CType(tabs(first), ITabItem)
            Me.Dirty(True, False, False)
            RaiseEvent TabScrolled(Me, New TabScrolledEventArgs(scrollType, count))
        End Sub

        Public Function CanSpin(ByVal direction As ScrollButton, ByVal spinButtonType As SpinButtonTypes) As Boolean
            Dim tabs As ArrayList = Me.VisibleTabs
            Dim first As Integer = Math.Max(0, tabs.IndexOf(Me.FirstDisplayedTabItem))
            If direction = ScrollButton.Up OrElse direction = ScrollButton.Left Then Return first > 0
            Return tabs.Count > 0 AndAlso Not Me.IsTabItemInView(Me.LastVisibleTabItem)
        End Function

        Public Sub Spin(ByVal direction As ScrollButton, ByVal spinButtonType As SpinButtonTypes)
            If Not Me.CanSpin(direction, spinButtonType) Then Return
            Dim back As Boolean = direction = ScrollButton.Up OrElse direction = ScrollButton.Left
            Me.ScrollTabs(If(back, ScrollType.Previous, ScrollType.Next), 1)
        End Sub

        ''' <summary>The scroll bar of the strip's scroll track.</summary>
        Public ReadOnly Property ScrollBarInfo() As Infragistics.Win.UltraWinScrollBar.ScrollBarInfo
            Get
                If Me._scrollBarInfo Is Nothing Then
                    Dim provider As ITabProvider = Me.TabProvider
                    Me._scrollBarInfo = New Infragistics.Win.UltraWinScrollBar.ScrollBarInfo(If(provider Is Nothing, Nothing, provider.GetMarshallingControl()), If(Me.IsVertical, Orientation.Vertical, Orientation.Horizontal), Nothing)
                End If
                Return Me._scrollBarInfo
            End Get
        End Property

#End Region

#Region "Hit testing and elements"

        ''' <summary>What lies under the point (in the control's coordinates).</summary>
        Public Function HitTest(ByVal point As Point) As TabHitTestInfo
            Dim group As TabGroupUIElement = Me.TabGroupElement
            If group Is Nothing Then Return New TabHitTestInfo(point, Nothing, Nothing, Rectangle.Empty, DragScrollDirection.None, 0)
            Dim rowArea As Rectangle = group.Rect
            Dim tab As ITabItem = Nothing
            Dim hitElement As UIElement = group.ElementFromPoint(point)
            Dim element As UIElement = hitElement
            While element IsNot Nothing AndAlso tab Is Nothing
                tab = TryCast(element.GetContext(GetType(ITabItem)), ITabItem)
                element = element.Parent
            End While
            Dim direction As DragScrollDirection = DragScrollDirection.None
            Dim distance As Integer = 0
            If rowArea.Contains(point) Then
                Dim near As Integer = If(Me.IsVertical, point.Y - rowArea.Top, point.X - rowArea.Left)
                Dim far As Integer = If(Me.IsVertical, rowArea.Bottom - point.Y, rowArea.Right - point.X)
                Dim edge As Integer = Math.Max(4, Me.TabHeight \ 2)
                If near < edge Then
                    direction = DragScrollDirection.Previous
                    distance = near
                ElseIf far < edge Then
                    direction = DragScrollDirection.Next
                    distance = far
                End If
            End If
            Return New TabHitTestInfo(point, hitElement, tab, rowArea, direction, distance)
        End Function

        ''' <summary>The element that shows the tab, or Nothing.</summary>
        Public Function GetUIElement(ByVal tab As ITabItem) As UIElement
            Dim group As TabGroupUIElement = Me.TabGroupElement
            If group Is Nothing Then Return Nothing
            Return group.GetDescendant(GetType(TabItemUIElement), tab)
        End Function

        ''' <summary>The size of the tab as the strip lays it out.</summary>
        Public Function GetTabItemSize(ByVal tab As ITabItem) As Size
            Dim provider As ITabProvider = Me.TabProvider
            Dim font As Font = If(provider Is Nothing, Nothing, provider.CreateMetricsFont())
            Dim length As Integer = Me.MeasureTab(tab, font)
            If font IsNot Nothing Then font.Dispose()
            Return If(Me.IsVertical, New Size(Me.TabHeight, length), New Size(length, Me.TabHeight))
        End Function

        ''' <summary>The accessible object of one tab.</summary>
        Public Class TabItemAccessibleObject
            Private ReadOnly _accessibleObject As AccessibleObject

            Public Sub New(ByVal tab As ITabItem, ByVal manager As TabManager)
                Me._accessibleObject = New TabAccessible(tab, manager)
            End Sub

            Public ReadOnly Property AccessibleObject() As AccessibleObject
                Get
                    Return Me._accessibleObject
                End Get
            End Property

            Private Class TabAccessible
                Inherits AccessibleObject

                Private ReadOnly _tab As ITabItem
                Private ReadOnly _manager As TabManager

                Public Sub New(ByVal tab As ITabItem, ByVal manager As TabManager)
                    Me._tab = tab
                    Me._manager = manager
                End Sub

                Public Overrides Property Name() As String
                    Get
                        Return Me._tab.Text
                    End Get
                    Set(ByVal value As String)
                    End Set
                End Property

                Public Overrides ReadOnly Property Role() As AccessibleRole
                    Get
                        Return AccessibleRole.PageTab
                    End Get
                End Property

                Public Overrides Sub DoDefaultAction()
                    Me._manager.SelectedTabItem = Me._tab
                End Sub
            End Class
        End Class

#End Region

#Region "Dragging"

        ''' <summary>True while a tab is being dragged.</summary>
        Public ReadOnly Property IsDragging() As Boolean
            Get
                Return Me._dragManager IsNot Nothing
            End Get
        End Property

        ''' <summary>True while a mouse down on a tab may still become a drag.</summary>
        Public ReadOnly Property IsInitiatingDrag() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>Makes sure the first displayed tab is still a visible one after the tabs changed.</summary>
        Protected Sub VerifyAllItemsInView()
            If Not Me.VisibleTabs.Contains(Me.FirstDisplayedTabItem) Then Me.FirstDisplayedTabItem = Nothing
        End Sub

        Public Sub CancelDrag()
            If Me._dragManager Is Nothing Then Return
            Me._dragManager.Dispose()
            Me._dragManager = Nothing
        End Sub

#End Region

#Region "Resolved settings"

        Public ReadOnly Property TabOrientationResolved() As TabOrientation
            Get
                Dim provider As ITabProvider = Me.TabProvider
                Return If(provider Is Nothing, TabOrientation.TopLeft, provider.TabOrientation)
            End Get
        End Property

        Public ReadOnly Property TextOrientationResolved() As TextOrientation
            Get
                Dim provider As ITabProvider = Me.TabProvider
                Return If(provider Is Nothing, TextOrientation.Horizontal, provider.TextOrientation)
            End Get
        End Property

        Public ReadOnly Property StyleResolved() As TabStyle
            Get
                Dim provider As ITabProvider = Me.TabProvider
                Return If(provider Is Nothing, TabStyle.Default, provider.Style)
            End Get
        End Property

        Public ReadOnly Property MultiRowSelectionStyleResolved() As MultiRowSelectionStyle
            Get
                Dim provider As ITabProvider = Me.TabProvider
                Return If(provider Is Nothing, MultiRowSelectionStyle.DefaultForStyle, provider.MultiRowSelectionStyle)
            End Get
        End Property

        Public ReadOnly Property InterTabSpacingResolved() As Integer
            Get
                Dim provider As ITabProvider = Me.TabProvider
                If provider Is Nothing OrElse provider.InterTabSpacing.IsDefault Then Return 0
                Return provider.InterTabSpacing.Value
            End Get
        End Property

        Public ReadOnly Property ScrollButtonStyleResolved() As UIElementButtonStyle
            Get
                Dim provider As ITabProvider = Me.TabProvider
                Return If(provider Is Nothing, UIElementButtonStyle.Default, provider.ScrollButtonStyle)
            End Get
        End Property

        Public ReadOnly Property ScrollThumbButtonStyle() As UIElementButtonStyle
            Get
                Return Me.ScrollButtonStyleResolved
            End Get
        End Property

        Public ReadOnly Property ScrollButtonTypesResolved() As ScrollButtonTypes
            Get
                Dim provider As ITabProvider = Me.TabProvider
                If provider Is Nothing OrElse provider.ScrollButtonTypes = ScrollButtonTypes.Default Then Return ScrollButtonTypes.NextPrevious
                Return provider.ScrollButtonTypes
            End Get
        End Property

        Public ReadOnly Property ScrollTrackExtentResolved() As Integer
            Get
                Dim provider As ITabProvider = Me.TabProvider
                Return If(provider Is Nothing, 0, Math.Max(0, provider.ScrollTrackExtent))
            End Get
        End Property

        Public ReadOnly Property IsMultiRowTabStyle() As Boolean
            Get
                Dim provider As ITabProvider = Me.TabProvider
                If provider Is Nothing Then Return False
                Select Case provider.TabLayoutStyle
                    Case TabLayoutStyle.MultiRowAutoSize, TabLayoutStyle.MultiRowFixed, TabLayoutStyle.MultiRowSizeToFit, TabLayoutStyle.MultiRowTabsPerRow
                        Return True
                End Select
                Return False
            End Get
        End Property

        ''' <summary>True when the tabs stand on the left or right.</summary>
        Public Function IsVerticalTab() As Boolean
            Return Me.IsVertical
        End Function

        ''' <summary>True when the text runs down the tab (vertical tabs with the default text orientation).</summary>
        Public ReadOnly Property IsVerticalText() As Boolean
            Get
                Return Me.IsVertical AndAlso Me.TextOrientationResolved = TextOrientation.Default
            End Get
        End Property

        ''' <summary>True when the text is turned upside down or across.</summary>
        Public ReadOnly Property IsRotatedText() As Boolean
            Get
                Select Case Me.TextOrientationResolved
                    Case TextOrientation.DefaultPlus180, TextOrientation.HorizontalPlus90, TextOrientation.HorizontalPlus270
                        Return True
                End Select
                Return False
            End Get
        End Property

        Public Overridable ReadOnly Property BaseBorderStyle() As UIElementBorderStyle
            Get
                Return UIElementBorderStyle.Solid
            End Get
        End Property

        Public ReadOnly Property TabBorderSides() As Border3DSide
            Get
                Return Border3DSide.All
            End Get
        End Property

        Public ReadOnly Property TabBorderWidths() As UIElementBorderWidths
            Get
                Return DrawUtility.CalculateBorderWidths(Me.BaseBorderStyle, Me.TabBorderSides, Nothing)
            End Get
        End Property

        ''' <summary>Whether the selected tab joins the client area (no line under it).</summary>
        Public ReadOnly Property DisplayTabClientEdge() As Boolean
            Get
                Return Me.StyleResolved <> TabStyle.StateButtons
            End Get
        End Property

        ''' <summary>How much higher the selected tab stands than the others.</summary>
        Public ReadOnly Property SelectTabHeightIncrease() As Integer
            Get
                Return If(Me.StyleResolved = TabStyle.StateButtons, 0, 2)
            End Get
        End Property

        Public ReadOnly Property InternalTabLineHeight() As Integer
            Get
                Return Me.TabLineHeight
            End Get
        End Property

        ''' <summary>The tool tips of the strip's buttons (none).</summary>
        Public ReadOnly Property ToolTipProvider() As IToolTipItem
            Get
                Return Nothing
            End Get
        End Property

        Public Sub ResolveScrollButtonAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Dim provider As ITabProvider = Me.TabProvider
            If provider IsNot Nothing Then provider.ResolveScrollButtonAppearance(appearance, requestedProps)
        End Sub

        ''' <summary>Draws a scroll button plainly as a raised button; True when drawn.</summary>
        Public Function DrawScrollButton(ByRef drawParams As UIElementDrawParams, ByVal rect As Rectangle, ByVal spinButtonType As SpinButtonTypes, ByVal direction As ScrollButton, ByVal drawBackground As Boolean, ByVal offset As Point) As Boolean
            If drawBackground Then drawParams.DrawBorders(UIElementBorderStyle.Raised, Border3DSide.All, rect)
            Return True
        End Function

        ''' <summary>Draws the tab's borders itself (False: the element draws its own).</summary>
        Public Function DrawTabBorders(ByVal tab As ITabItem, ByRef drawParams As UIElementDrawParams) As Boolean
            Return False
        End Function

        ''' <summary>Maps the text or image alignment for vertical or rotated text: horizontal and vertical swap when
        ''' the text runs down the tab.</summary>
        Public Shared Sub TranslateAlignment(ByRef horizontal As HAlign, ByRef vertical As VAlign, ByVal verticalText As Boolean, ByVal rotatedText As Boolean)
            If Not verticalText Then Return
            Dim h As HAlign = horizontal
            Select Case vertical
                Case VAlign.Top : horizontal = HAlign.Left
                Case VAlign.Bottom : horizontal = HAlign.Right
                Case VAlign.Middle : horizontal = HAlign.Center
            End Select
            Select Case h
                Case HAlign.Left : vertical = VAlign.Top
                Case HAlign.Right : vertical = VAlign.Bottom
                Case HAlign.Center : vertical = VAlign.Middle
            End Select
        End Sub

#End Region

#Region "Entry points of the tab elements"

        Friend Function InternalMouseDownTab(ByVal element As UIElement, ByVal tab As ITabItem, ByVal e As MouseEventArgs) As Boolean
            Return Me.MouseDownTab(element, tab, e)
        End Function

        Friend Function InternalAfterMouseDownTab(ByVal element As UIElement, ByVal tab As ITabItem, ByVal e As MouseEventArgs) As Boolean
            Return Me.AfterMouseDownTab(element, tab, e)
        End Function

        Friend Sub InternalTabClick(ByVal tab As ITabItem)
            Me.TabClick(tab)
        End Sub

        Friend Sub InternalAutoSelectTab(ByVal tab As ITabItem)
            Me.AutoSelectTab(tab)
        End Sub

        Friend Sub InternalDoubleClickTab(ByVal element As UIElement, ByVal tab As ITabItem)
            Me.DoubleClickTab(element, tab)
        End Sub

        Friend Sub InternalMouseEnterTab(ByVal tab As ITabItem)
            Me.OnTabMouseEnter(Nothing, tab)
        End Sub

        Friend Sub InternalMouseLeaveTab(ByVal tab As ITabItem)
            Me.OnTabMouseLeave(tab)
        End Sub

        Friend Sub InternalMouseHoverTab(ByVal element As UIElement, ByVal tab As ITabItem, ByVal isAllTextRendered As Boolean)
            Me.MouseHoverTab(element, tab, isAllTextRendered)
        End Sub

        Friend Function InternalGetImageList(ByVal tab As ITabItem) As ImageList
            Return Me.GetImageList(tab)
        End Function

        Friend Function InternalGetImageColorMapTable(ByVal tab As ITabItem, ByVal appearanceImage As Object) As ColorMap()
            Return Me.GetImageColorMapTable(tab, appearanceImage)
        End Function

        ''' <summary>A click on the tab's element: the tab is clicked (selected).</summary>
        Public Sub ClickTab(ByVal element As UIElement, ByVal tab As ITabItem)
            Me.TabClick(tab)
        End Sub

        Public Sub MouseMoveTab(ByVal element As UIElement, ByVal tab As ITabItem, ByVal e As MouseEventArgs)
        End Sub

        ''' <summary>True when the mouse up was handled.</summary>
        Public Function MouseUpTab(ByVal element As UIElement, ByVal tab As ITabItem, ByVal e As MouseEventArgs) As Boolean
            Return False
        End Function

        Public Sub ElementCaptureAborted(ByVal element As UIElement)
            Me.CancelDrag()
        End Sub

#End Region

    End Class

End Namespace
