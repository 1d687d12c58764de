' Builds the accessibility tree that screen readers see for UltraExplorerBar and its
' navigation-pane parts. The control's accessible object presents its children as one flat,
' numbered list. GetChild walks that list in a fixed order and subtracts each section's size from
' the index until one section contains it. GetChildCount adds up per-section counts, and both
' depend on the current Style. The splitter bar and quick customize button objects supply keyboard
' navigation between navigation-pane regions, using the owning control reached through their UI
' element.
#Region "Imports"

Imports System
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing

Imports Infragistics.Win
Imports Infragistics.Win.Misc

#End Region ' Imports

Namespace Infragistics.Win.UltraWinExplorerBar

#Region "UltraExplorerBar"

    Partial Public Class UltraExplorerBar
        Inherits UltraControlBase

#Region "AnimationType Enum"

        ''' <summary>
        ''' Animation kinds: none, a listbar slide in either direction, and an explorer bar expand
        ''' or collapse.
        ''' </summary>
        Friend Enum AnimationTypes
            None
            ListbarSlideUp
            ListbarSlideDown
            ExplorerBarExpand
            ExplorerBarCollapse
        End Enum

#End Region ' AnimationType Enum

#Region "ExplorerBarAccessibleObject Class"

        ''' <summary> 
        ''' Provides the Accessible Object for the UltraExplorerBar.
        ''' </summary>
        Partial Protected Class ExplorerBarAccessibleObject
            Inherits UltraControlBase.UltraControlAccessibleObject

            ''' <summary>
            ''' The control whose focus, enabled, visible and role settings GetFocused, Role and
            ''' State read; callers reach it through the ExplorerBar property, which GetChild and
            ''' the count helpers use.
            ''' </summary>
            Private m_explorerBar As UltraExplorerBar

#Region "Accessible Properties"

            ''' <summary>
            ''' Reports the base control bounds unchanged; State marks the object Offscreen when
            ''' this rectangle is empty.
            ''' </summary>
            Public Overrides ReadOnly Property Bounds() As System.Drawing.Rectangle
                Get
                    Return MyBase.Bounds
                End Get
            End Property

            ''' <summary>
            ''' Maps a flat child index to an accessible object by consuming sections in order:
            ''' style-specific groups and items, then base-class child controls, then scroll
            ''' elements. Each section subtracts its size from index before the next is tried, so
            ''' the order here decides what each index means to assistive tools.
            ''' </summary>
            Public Overrides Function GetChild(ByVal index As Integer) As AccessibleObject

                ' return null is index is out of range
                If index < 0 OrElse index >= GetChildCount() Then
                    Return Nothing
                End If

                ' Navigation pane order is: selected group's summary header, that group's visible
                ' items, splitter bar, one entry per visible group, quick customize button.
                If Me.ExplorerBar.Style = UltraExplorerBarStyle.OutlookNavigationPane Then

                    Dim navSelectedGroup As UltraExplorerBarGroup = Me.ExplorerBar.SelectedGroup
                    Dim selectedItemCount As Integer = 0
                    ' A missing selected group or a control-container group contributes no item
                    ' slots, so the splitter then directly follows the header slot.
                    If navSelectedGroup IsNot Nothing AndAlso navSelectedGroup.SettingsResolved.Style <> GroupStyle.ControlContainer Then
                        selectedItemCount = navSelectedGroup.VisibleItems.Count
                    End If

                    If index = 0 Then

                        ' Add the navigation pane summary header for the current group
                        If navSelectedGroup Is Nothing Then
                            ' Without a selected group the header slot still exists in the
                            ' numbering but yields no object.
                            Return Nothing
                        End If
                        Return navSelectedGroup.NavigationPaneHeaderAccesibleObject
                    End If

                    ' Drop the header slot so index now counts from the first item of the selected
                    ' group.
                    index = index - 1

                    ' Add visible items for the current group next
                    If index < selectedItemCount Then
                        Return navSelectedGroup.VisibleItems(index).AccessibilityObject
                    End If

                    ' Example: selected group has 2 visible items and index is 4; after the header
                    ' it becomes 3, after the items 1, so it is not the splitter, and after the
                    ' splitter it is 0, the first visible group.
                    index = index - selectedItemCount
                    If index = 0 Then
                        Return Me.ExplorerBar.SplitterBarAccessibleObject
                    End If

                    index = index - 1

                    ' Add the group header accessible objects
                    If index < Me.ExplorerBar.VisibleGroups.Count Then
                        ' Groups up to the last one that still has a full header in the navigation
                        ' area are exposed through their header object; later groups appear only
                        ' as overflow buttons, so they are exposed through their overflow button
                        ' object.
                        Dim graphicalButtonAreaLastGroup As UltraExplorerBarGroup
                        graphicalButtonAreaLastGroup = Me.ExplorerBar.GetLastNavigationGroupWithHeader()
                        Dim graphicalButtonAreaLastGroupIndex As Integer
                        If graphicalButtonAreaLastGroup Is Nothing Then
                            graphicalButtonAreaLastGroupIndex = -1
                        Else
                            graphicalButtonAreaLastGroupIndex = graphicalButtonAreaLastGroup.VisibleIndex
                        End If
                        ' Example: if the last group with a header has VisibleIndex 2, indexes 0
                        ' to 2 give header objects and 3 or higher give overflow buttons; with no
                        ' such group the bound is -1 and every group maps to its overflow button.
                        If index <= graphicalButtonAreaLastGroupIndex Then
                            Return Me.ExplorerBar.VisibleGroups(index).AccessibilityObject
                        Else
                            Return Me.ExplorerBar.VisibleGroups(index).OverflowButtonAccesibleObject
                        End If
                    End If

                    index = index - Me.ExplorerBar.VisibleGroups.Count
                    If index = 0 Then
                        Return Me.ExplorerBar.QuickCustomizeButtonAccessibleObject
                    End If

                    ' Past the quick customize slot, the remaining index falls through to the
                    ' base-class children below.
                    index = index - 1
                Else
                    Dim visibleGroup As UltraExplorerBarGroup = Nothing
                    Dim vgIndex As Integer

                    ' Other styles list each visible group header, followed directly by that
                    ' group's visible items when it is expanded.
                    If index < GetVisibleGroupAndItemCount() Then
                        ' Add group header accessibility objects
                        For vgIndex = 0 To Me.ExplorerBar.VisibleGroups.Count - 1
                            ' Example: group A expanded with 2 items and group B collapsed; index
                            ' 3 goes 3 to 2 at A's header, 2 to 0 after A's items, then returns
                            ' B's header.
                            visibleGroup = Me.ExplorerBar.VisibleGroups(vgIndex)
                            If index = 0 Then
                                Return visibleGroup.AccessibilityObject
                            Else
                                index = index - 1
                            End If

                            ' Items count only for expanded groups that are not control
                            ' containers, which is the same test GetVisibleGroupAndItemCount uses
                            ' for the skip below.
                            If visibleGroup.ExpandedResolved AndAlso visibleGroup.SettingsResolved.Style <> GroupStyle.ControlContainer Then
                                If index < visibleGroup.VisibleItems.Count Then

                                    Return visibleGroup.VisibleItems(index).AccessibilityObject
                                Else
                                    index = index - visibleGroup.VisibleItems.Count
                                End If
                            End If
                        Next vgIndex
                    Else
                        ' Skip the whole group-and-item section at once instead of walking it.
                        index = index - GetVisibleGroupAndItemCount()
                    End If
                End If

                ' If the child index is within the visible child count from UltraControlBase, then return the UltraControlBase child.
                If index < MyBase.GetChildCount Then
                    ' Base-class children, such as hosted child controls, come right after the
                    ' group and item entries.
                    Return MyBase.GetChild(index)
                Else
                    index -= MyBase.GetChildCount
                End If

                ' If the explorer bar has a scroll button, it will be within our child count, so we return it. We must
                ' subtract to get the correct child index from the children below.
                Dim scrollElementCount As Integer = 0

                ' Scroll elements come last, and their number depends on the style: one scroll
                ' bar, the listbar buttons that exist now, or two toolbox slots.
                Select Case Me.ExplorerBar.style
                    Case UltraExplorerBarStyle.ExplorerBar

                        Dim scrollBar As Infragistics.Win.UltraWinScrollBar.ScrollBarUIElement

                        ' In ExplorerBar style the scroll arrows belong to one scroll bar element,
                        ' so the scroll bar fills a single slot and only when it is currently
                        ' present.
                        scrollBar = Me.ExplorerBar.UIElement.GetDescendant(GetType(Infragistics.Win.UltraWinScrollBar.ScrollBarUIElement))

                        If scrollBar IsNot Nothing Then
                            If index = 0 Then
                                ' Add the ScrollBar
                                Return Me.ExplorerBar.ScrollBarAccessibleObject
                            End If

                            ' Scrollbar is the first element that gets added
                            index -= 1
                        End If
                    Case UltraExplorerBarStyle.Listbar

                        ' Listbar scroll buttons are counted from the selected group's item area
                        ' at call time, so the numbering follows which buttons exist now.
                        scrollElementCount = Me.GetListBarStyleScrollButtonCount()

                        If index < scrollElementCount Then
                            ' Add the scroll buttons that can be visible on the possible max of two scroll buttons
                            Dim itemAreaElement As ItemAreaInnerUIElement = CType(Me.ExplorerBar.SelectedGroup.UIElement.GetDescendant(GetType(ItemAreaInnerUIElement)), ItemAreaInnerUIElement)

                            Dim scrollButtonElement As ListbarScrollButtonUIElement = Nothing

                            ' Slot 0 is the up button, or the only button when just one exists;
                            ' slot 1 is the down button.
                            Select Case index
                                Case 0
                                    ' With a single button, whichever direction it is, it is taken
                                    ' as the first descendant of that type.
                                    If scrollElementCount = 1 Then
                                        scrollButtonElement = CType(itemAreaElement.GetDescendant(GetType(ListbarScrollButtonUIElement)), ListbarScrollButtonUIElement)
                                    Else
                                        ' The loop stops at the Up button; if none is found,
                                        ' scrollButtonElement keeps the last scroll button seen.
                                        For Each childElement As UIElement In itemAreaElement.ChildElements
                                            If TypeOf childElement Is ListbarScrollButtonUIElement Then
                                                scrollButtonElement = TryCast(childElement, ListbarScrollButtonUIElement)
                                                If scrollButtonElement.ScrollButtonType = ScrollButton.Up Then
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                    End If
                                Case 1
                                    ' Same scan as above, stopping at the Down button instead.
                                    For Each childElement As UIElement In itemAreaElement.ChildElements
                                        If TypeOf childElement Is ListbarScrollButtonUIElement Then
                                            scrollButtonElement = TryCast(childElement, ListbarScrollButtonUIElement)
                                            If scrollButtonElement.ScrollButtonType = ScrollButton.Down Then
                                                Exit For
                                            End If
                                        End If
                                    Next
                            End Select

                            ' No matching element gives no child object for this slot.
                            If scrollButtonElement Is Nothing Then
                                Return Nothing
                            Else
                                Return scrollButtonElement.AccessibilityInstance
                            End If
                        Else
                            index = index - scrollElementCount
                        End If
                    Case UltraExplorerBarStyle.Toolbox

                        ' Toolbox style reserves two scroll slots whenever the control has any
                        ' groups, whether or not the buttons are shown.
                        If Me.ExplorerBar.Groups.Count > 0 Then
                            scrollElementCount = 2
                        End If

                        If index < scrollElementCount Then
                            Dim scrollButtonElement As ListbarScrollButtonUIElement = Nothing
                            Select Case index
                                Case 0
                                    ' The first toolbox scroll button is looked for inside the
                                    ' selected group's element, and only when that element exists.
                                    If Me.ExplorerBar.SelectedGroup.UIElement IsNot Nothing Then
                                        scrollButtonElement = CType(Me.ExplorerBar.SelectedGroup.UIElement.GetDescendant(GetType(ListbarScrollButtonUIElement)), ListbarScrollButtonUIElement)
                                    End If
                                Case 1

                                    ' The second button lives in the next visible group's element,
                                    ' or on the control's own element when the selected group is
                                    ' the last visible one.
                                    If Not Me.ExplorerBar.IsLastVisibleGroup(Me.ExplorerBar.SelectedGroup) Then
                                        Dim nextGroup As UltraExplorerBarGroup = Me.ExplorerBar.VisibleGroups(Me.ExplorerBar.SelectedGroup.VisibleIndex + 1)
                                        If nextGroup.UIElement IsNot Nothing Then
                                            scrollButtonElement = CType(nextGroup.UIElement.GetDescendant(GetType(ListbarScrollButtonUIElement)), ListbarScrollButtonUIElement)
                                        End If
                                    Else
                                        ' Scans the control's top-level children and keeps the
                                        ' last scroll button found.
                                        For Each childElement As UIElement In Me.ExplorerBar.UIElement.ChildElements
                                            If TypeOf childElement Is ListbarScrollButtonUIElement Then
                                                scrollButtonElement = TryCast(childElement, ListbarScrollButtonUIElement)
                                            End If
                                        Next
                                    End If
                            End Select

                            If scrollButtonElement Is Nothing Then
                                Return Nothing
                            Else
                                Return scrollButtonElement.AccessibilityInstance
                            End If
                        Else
                            index = index - scrollElementCount
                        End If

                End Select

                ' Indexes beyond every section, including a leftover after the ExplorerBar scroll
                ' bar, return nothing.
                Return Nothing
            End Function

            ''' <summary>
            ''' Adds up the sizes of the same sections GetChild walks: fixed navigation-pane slots,
            ''' groups and items, base children and scroll elements.
            ''' </summary>
            Public Overrides Function GetChildCount() As Integer

                ' The three fixed navigation-pane slots are the summary header, the splitter bar
                ' and the quick customize button.
                Dim accObjectAboveScrollButtons As Integer = If(Me.ExplorerBar.Style = UltraExplorerBarStyle.OutlookNavigationPane, 3, 0)

                ' Calculate the no of child elements in styles that can have scroll buttons
                Dim scrollButtonCount As Integer = 0
                Select Case Me.ExplorerBar.Style
                    Case UltraExplorerBarStyle.ExplorerBar
                        ' The Explorer bar can at most have one scroll bar since the buttons are part of the 
                        ' scrollBar UIElement, which dictates the scroll direction.

                        Dim scrollBar As Infragistics.Win.UltraWinScrollBar.ScrollBarUIElement

                        ' The scroll bar is looked up again on each call, so the count changes as
                        ' the bar appears or disappears.
                        scrollBar = Me.ExplorerBar.UIElement.GetDescendant(GetType(Infragistics.Win.UltraWinScrollBar.ScrollBarUIElement))

                        If scrollBar IsNot Nothing Then
                            scrollButtonCount = 1
                        End If
                    Case UltraExplorerBarStyle.Listbar
                        ' For the current group in listbar style there can be 2 scroll buttons.
                        ' check getlistbarscrollbuttoncount method
                        scrollButtonCount = Me.GetListBarStyleScrollButtonCount()
                    Case UltraExplorerBarStyle.Toolbox
                        ' Toolbox always adds two here, whether or not groups exist.
                        scrollButtonCount = 2
                End Select

                ' Example: ExplorerBar style with group A expanded with 2 items, group B
                ' collapsed, 1 base child and a visible scroll bar gives 0 + 3 + 1 + 1 = 5.
                Dim resultCount As Integer = accObjectAboveScrollButtons + Me.GetVisibleGroupAndItemCount() + MyBase.GetChildCount + scrollButtonCount
                Return resultCount

            End Function

            ''' <summary>
            ''' Counts one entry per visible group plus the visible items of each group that is
            ''' expanded and not a control container; GetChild and GetChildCount use this for the
            ''' non-navigation-pane layout.
            ''' </summary>
            Private Function GetVisibleGroupAndItemCount() As Integer
                Dim numVisibleElements As Integer = 0

                ' Get the number of elements from the visible groups.
                ' Each group accounts for one element, plus each item if the group is not collapsed.
                Dim visibleGroup As UltraExplorerBarGroup = Nothing
                For i As Integer = 0 To Me.ExplorerBar.VisibleGroups.Count - 1

                    visibleGroup = Me.ExplorerBar.VisibleGroups(i)

                    ' One child for each group
                    numVisibleElements = numVisibleElements + 1

                    ' Collapsed and control-container groups add only their header entry.
                    If visibleGroup.ExpandedResolved AndAlso visibleGroup.SettingsResolved.Style <> GroupStyle.ControlContainer Then
                        ' Add an element for each visible item
                        numVisibleElements = numVisibleElements + visibleGroup.VisibleItems.Count
                    End If

                Next i

                Return numVisibleElements
            End Function

            ''' <summary>
            ''' Gives 0 outside Listbar style, so callers can use it without checking the style
            ''' first.
            ''' </summary>
            Private Function GetListBarStyleScrollButtonCount() As Integer

                If Me.ExplorerBar.Style <> UltraExplorerBarStyle.Listbar Then
                    Return 0
                End If

                Dim scrollButtonVisibleCount As Integer = 0
                ' Without a UI element for the selected group, or without an item area inside it,
                ' the result is 0.
                Dim explorerbarGroupUIElement As GroupUIElement = Me.ExplorerBar.SelectedGroup.UIElement
                If explorerbarGroupUIElement IsNot Nothing Then
                    Dim itemAreaElement As ItemAreaInnerUIElement = TryCast(explorerbarGroupUIElement.GetDescendant(GetType(ItemAreaInnerUIElement)), ItemAreaInnerUIElement)
                    If itemAreaElement IsNot Nothing Then
                        For Each element As UIElement In itemAreaElement.ChildElements
                            If TypeOf element Is ListbarScrollButtonUIElement Then
                                scrollButtonVisibleCount += 1
                            End If
                        Next
                    End If
                End If

                Return scrollButtonVisibleCount
            End Function

            ''' <summary>
            ''' When the control has focus, the focused object is chosen in this order: active item,
            ''' active group, quick customize button, then the control itself.
            ''' </summary>
            Public Overrides Function GetFocused() As AccessibleObject
                If Me.m_explorerBar.Focused Then
                    If Me.m_explorerBar.ActiveItem IsNot Nothing Then
                        Return Me.m_explorerBar.ActiveItem.AccessibilityObject.GetFocused()

                    ElseIf Me.m_explorerBar.ActiveGroup IsNot Nothing Then
                        Return Me.m_explorerBar.ActiveGroup.AccessibilityObject.GetFocused()

                    ElseIf Me.m_explorerBar.IsQuickCustomizeButtonActive Then
                        Return Me.m_explorerBar.QuickCustomizeButtonAccessibleObject
                    Else
                        Return Me
                    End If
                Else
                    ' When the control itself lacks focus, the search is handed to
                    ' GetFocusedChildControl.
                    Return Me.GetFocusedChildControl()
                End If
            End Function

            ''' <summary>
            ''' Reports no selected child for the control as a whole.
            ''' </summary>
            Public Overrides Function GetSelected() As AccessibleObject
                Return Nothing
            End Function

            ''' <summary>
            ''' Screen coordinates are converted to client coordinates to find the UI element under
            ''' the point; listbar scroll buttons are matched first because they can extend past
            ''' their group's area.
            ''' </summary>
            Public Overrides Function HitTest(ByVal x As Integer, ByVal y As Integer) As AccessibleObject
                ' check if the point is within the listbar style's scroll buttons and
                ' if so return it. These buttons can overflow the group's area in
                ' listbar-style and changing the ux or element structure, which would
                ' have been the ideal solution, would require a whole set of new
                ' source code for listbar so it was avoided here.
                Dim element As UIElement = Me.ExplorerBar.UIElement.ElementFromPoint(Me.ExplorerBar.PointToClient(New Point(x, y)), False)

                Dim scrollButtonElement As ListbarScrollButtonUIElement = Nothing
                ' A hit on a scroll button's inner element is mapped up to the button through
                ' GetAncestor.
                If TypeOf element Is ListbarScrollButtonUIElement Then
                    scrollButtonElement = TryCast(element, ListbarScrollButtonUIElement)
                ElseIf element IsNot Nothing Then
                    scrollButtonElement = CType(element.GetAncestor(GetType(ListbarScrollButtonUIElement)), ListbarScrollButtonUIElement)
                End If

                If scrollButtonElement IsNot Nothing Then
                    Return scrollButtonElement.AccessibilityInstance
                End If

                ' if not in the case above base class will check the child controls and return the active child control 
                Dim returnValue As AccessibleObject = MyBase.HitTest(x, y)
                ' The base class reports itself when no child control claims the point; any other
                ' answer is returned as is.
                If returnValue IsNot Me Then
                    Return returnValue
                End If
                ' if the child is inside the control return ChildControl else return null
                Dim uie As UIElement = Me.m_explorerBar.UIElement
                ' Otherwise the control's element tree is hit-tested with the original
                ' coordinates, or nothing is returned when the control has no UI element.
                Return If(uie Is Nothing, Nothing, uie.HitTest(x, y))
            End Function


            ''' <summary>
            ''' Navigation from the control's object is handled entirely by the base class.
            ''' </summary>
            Public Overrides Function Navigate(ByVal navdir As AccessibleNavigation) As AccessibleObject
                Return MyBase.Navigate(navdir)
            End Function

            ''' <summary>
            ''' An AccessibleRole set on the control other than Default wins; otherwise the control
            ''' reports itself as an outline.
            ''' </summary>
            Public Overrides ReadOnly Property Role() As AccessibleRole
                Get
                    If Me.m_explorerBar.AccessibleRole <> AccessibleRole.Default Then
                        Return MyBase.Role
                    Else
                        Return AccessibleRole.Outline
                    End If
                End Get
            End Property

            ''' <summary>
            ''' Builds the state flags: disabled gives Unavailable only, enabled and visible gives
            ''' Focusable and Focused as they apply, and enabled but hidden gives Invisible.
            ''' </summary>
            Public Overrides ReadOnly Property State() As AccessibleStates
                Get
                    Dim states As AccessibleStates = AccessibleStates.None

                    If Not (Me.m_explorerBar.Enabled) Then
                        states = states Or AccessibleStates.Unavailable
                    ElseIf Me.m_explorerBar.Visible Then
                        ' Set this flag on controls which can have an associated label in accNavigate
                        If Me.m_explorerBar.AcceptsFocusResolved Then
                            states = states Or AccessibleStates.Focusable
                        End If

                        If Me.m_explorerBar.Focused Then
                            states = states Or AccessibleStates.Focused
                        End If
                    Else
                        states = states Or AccessibleStates.Invisible
                    End If

                    ' Offscreen is added in every case when Bounds is empty.
                    If Me.Bounds.IsEmpty Then
                        states = states Or AccessibleStates.Offscreen
                    End If

                    Return states
                End Get
            End Property

#End Region ' Accessible Properties

            ''' <summary>
            ''' Exposes the owning control, which GetChild and the count helpers use for style,
            ''' groups and elements.
            ''' </summary>
            Public ReadOnly Property ExplorerBar() As UltraExplorerBar
                Get
                    Return Me.m_explorerBar
                End Get
            End Property

        End Class

#End Region ' ExplorerBarAccessibleObject Class

#Region "NavigationSplitterBarAccessibleObject Class"

        ''' <summary> 
        ''' Provides the Accessible child object for the Navigation pane's splitter bar.
        ''' </summary>
        Protected Class NavigationSplitterBarAccessibleObject
            Inherits UIElementAccessibleObject

            ''' <summary>
            ''' Kept so Navigate can reach the owning control through element.Control.
            ''' </summary>
            Dim element As UIElement = Nothing

#Region "Constructors"

            Public Sub New(ByVal element As UIElement)
                ' Exposed as a push button with a fixed name.
                MyBase.New(element, AccessibleRole.PushButton, "Splitter Bar")
                Me.element = element
            End Sub

#End Region ' Constructors

#Region "Accessible Properties"

            ''' <summary>
            ''' Returning Nothing tells assistive tools that the splitter has no action to invoke.
            ''' </summary>
            Public Overrides ReadOnly Property DefaultAction() As String
                Get
                    ' No default action for the separator
                    Return Nothing
                End Get
            End Property

#End Region ' Accessible Properties

#Region "Accessible Methods"

            ''' <summary>
            ''' Moves focus across the splitter in the navigation pane: up to the selected group's
            ''' items, down to the group buttons.
            ''' </summary>
            Public Overrides Function Navigate(ByVal navdir As System.Windows.Forms.AccessibleNavigation) As AccessibleObject
                Dim result As AccessibleObject = Nothing
                Dim tempExplorerBar As UltraExplorerBar = CType(element.Control, UltraExplorerBar)

                Select Case navdir
                    ' Up and Previous go to the last visible item of the selected group, or to
                    ' nothing when there is no selected group or it has no visible items.
                    Case AccessibleNavigation.Up, AccessibleNavigation.Previous
                        If tempExplorerBar.SelectedGroup IsNot Nothing AndAlso tempExplorerBar.SelectedGroup.VisibleItems.Count > 0 Then
                            result = tempExplorerBar.SelectedGroup.VisibleItems(tempExplorerBar.SelectedGroup.VisibleItems.Count - 1).AccessibilityObject
                        End If
                        Exit Select

                    Case AccessibleNavigation.Down, AccessibleNavigation.Next
                        If tempExplorerBar.VisibleGroups.Count > 0 Then
                            ' Down and Next go to the first visible group, through its header
                            ' object when the pane shows any group headers, otherwise through its
                            ' overflow button.
                            If tempExplorerBar.Metrics.NavigationPane.NavigationGroupHeaderCount > 0 Then
                                result = tempExplorerBar.VisibleGroups(0).AccessibilityObject
                            Else
                                result = tempExplorerBar.VisibleGroups(0).OverflowButtonAccesibleObject
                            End If
                        End If
                        Exit Select

                    Case Else
                        ' Left, Right and the other directions use the base class.
                        result = MyBase.Navigate(navdir)
                        Exit Select
                End Select

                Return result
            End Function


#End Region ' Accessible Methods

        End Class

#End Region ' NavigationSplitterBarAccessibleObject Class

#Region "NavigationQuickCustomizeButtonAccessibleObject Class"
        ''' <summary>
        ''' The child object for the NavigationPane's QuickCustomize button
        ''' </summary>
        Protected Class NavigationQuickCustomizeButtonAccessibleObject
            Inherits UIElementAccessibleObject

            ''' <summary>
            ''' Kept so DoDefaultAction, Navigate and State can reach the owning control and the
            ''' button's element.
            ''' </summary>
            Dim element As UIElement = Nothing

#Region "Constructors"

            Public Sub New(ByVal element As UIElement)
                ' Exposed as a push button named for configuring the navigation buttons.
                MyBase.New(element, AccessibleRole.PushButton, "Configure Buttons")
                Me.element = element
            End Sub

#End Region ' Constructors

#Region "Accessible Properties"
            Public Overrides ReadOnly Property DefaultAction() As String
                Get
                    ' The action name is read from the localized string resources.
                    Return SR.GetString("DefaultAction_Press")
                End Get
            End Property

            Public Overrides Sub DoDefaultAction()
                ' Pressing the button opens the quick customize menu of the navigation overflow
                ' area.
                CType(Me.element.Control, UltraExplorerBar).ShowNavigationOverflowButtonAreaQuickCustomizeMenu()
            End Sub

            Public Overrides Function Navigate(ByVal navdir As System.Windows.Forms.AccessibleNavigation) As AccessibleObject
                Dim result As AccessibleObject = Nothing

                Select Case navdir

                    ' Up skips the other overflow buttons and goes to whatever the control reports
                    ' as above the overflow area.
                    Case AccessibleNavigation.Up
                        ' Navigation up goes to the overflow area, then up to the items
                        result = CType(Me.element.Control, UltraExplorerBar).GetAccessibleObjectAboveOverflowArea()
                        Exit Select

                    Case AccessibleNavigation.Previous
                        ' Previous first tries the neighbour to the left, meaning an overflow
                        ' button, and falls back to the object above the overflow area when there
                        ' is none.
                        result = MyBase.Navigate(AccessibleNavigation.Left)

                        If result Is Nothing Then
                            result = CType(Me.element.Control, UltraExplorerBar).GetAccessibleObjectAboveOverflowArea()
                        End If
                        Exit Select

                    Case Else
                        result = MyBase.Navigate(navdir)
                        Exit Select
                End Select

                Return result
            End Function

            ''' <summary>
            ''' Builds Focusable, HotTracked, Focused and Offscreen from the control and the button
            ''' element.
            ''' </summary>
            Public Overrides ReadOnly Property State() As AccessibleStates
                Get
                    Dim states As AccessibleStates = AccessibleStates.None

                    Dim ultraExplorerBar As UltraExplorerBar = TryCast(Me.element.Control, UltraExplorerBar)
                    ' An element that does not belong to an UltraExplorerBar reports no state
                    ' flags.
                    If ultraExplorerBar Is Nothing Then
                        Return states
                    End If
                    If ultraExplorerBar.AcceptsFocusResolved Then
                        states = states Or AccessibleStates.Focusable
                    End If

                    ' Hover state is read by treating the element as the overflow quick customize
                    ' button element.
                    If CType(Me.element, NavigationOverflowQuickCustomizeButtonUIElement).IsMouseOver Then
                        states = states Or AccessibleStates.HotTracked
                    End If

                    ' Focused requires both that the control has focus and that this button is the
                    ' active part.
                    If ultraExplorerBar.Focused AndAlso ultraExplorerBar.IsQuickCustomizeButtonActive Then
                        states = states Or AccessibleStates.Focused
                    End If

                    If Me.Bounds.IsEmpty Then
                        states = states Or AccessibleStates.Offscreen
                    End If

                    Return states
                End Get
            End Property

#End Region ' Accessible Properties

        End Class

#End Region ' NavigationQuickCustomizeButtonAccessibleObject Class

    End Class 'UltraExplorerBar

#End Region ' UltraExplorerBar

End Namespace 'Infragistics.Win.UltraWinExplorerBar
