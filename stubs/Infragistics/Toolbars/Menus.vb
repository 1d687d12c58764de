' Stand-in for the control vendor's menu machinery (Infragistics.Win.UltraWinToolbars), which is not in the code
' base: the menu agent that drops a menu down in a popup control, the menu items, the popup control, the sizes of
' a menu's parts and the manager that closes dropdowns. Written from their callers in UltraWinToolbars (the popup
' menu tool, the quick-customize menu, the toolbar list, the menu item elements).
Imports System.ComponentModel
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinToolbars

    ''' <summary>Drives a menu shown in a popup control: its items, the active item, open and close.</summary>
    Public MustInherit Class MenuAgentBase
        Implements IDisposable

        Private _menuItems As MenuItemsCollection
        Private _popupControl As PopupControlBase
        Private _dropDownRect As Rectangle
        Private _exclusionRect As Rectangle
        Private _activeMenuItem As MenuItemBase
        Private _firstItemIndex As Integer
        Private _scrollDirection As ScrollDirection = ScrollDirection.ScrollNone
        Private _menuItemsActivated As Boolean
        Private _hidden As Boolean
        Private _showFullMenu As Boolean
        Private _owningControl As Control
        Private _closing As Boolean

        Friend MustOverride ReadOnly Property ToolbarsManager() As UltraToolbarsManager

        Friend ReadOnly Property MenuItems() As MenuItemsCollection
            Get
                If Me._menuItems Is Nothing Then Me._menuItems = New MenuItemsCollection(Me)
                Return Me._menuItems
            End Get
        End Property

        Friend ReadOnly Property PopupControl() As PopupControlBase
            Get
                Return Me._popupControl
            End Get
        End Property

        Friend ReadOnly Property IsOpen() As Boolean
            Get
                Return Me._popupControl IsNot Nothing AndAlso Not Me._popupControl.IsDisposed AndAlso Me._popupControl.Visible
            End Get
        End Property

        Friend ReadOnly Property IsDropDownHidden() As Boolean
            Get
                Return Me._hidden
            End Get
        End Property

        Friend ReadOnly Property DropDownRect() As Rectangle
            Get
                Return Me._dropDownRect
            End Get
        End Property

        Friend Property ExclusionRect() As Rectangle
            Get
                Return Me._exclusionRect
            End Get
            Set(ByVal value As Rectangle)
                Me._exclusionRect = value
            End Set
        End Property

        Friend Property ActiveMenuItem() As MenuItemBase
            Get
                Return Me._activeMenuItem
            End Get
            Set(ByVal value As MenuItemBase)
                If value Is Me._activeMenuItem Then Return
                Dim old As MenuItemBase = Me._activeMenuItem
                Me._activeMenuItem = value
                If old IsNot Nothing Then old.Deactivate()
                Me.InvalidatePopup()
            End Set
        End Property

        Friend Property MenuItemsActivated() As Boolean
            Get
                Return Me._menuItemsActivated
            End Get
            Set(ByVal value As Boolean)
                Me._menuItemsActivated = value
            End Set
        End Property

        ''' <summary>The first item shown when the menu is scrolled.</summary>
        Friend ReadOnly Property FirstItemIndex() As Integer
            Get
                Return Me._firstItemIndex
            End Get
        End Property

        Friend Property ScrollDirection() As ScrollDirection
            Get
                Return Me._scrollDirection
            End Get
            Set(ByVal value As ScrollDirection)
                Me._scrollDirection = value
            End Set
        End Property

        Friend Sub StartScroll(ByVal direction As ScrollDirection)
            Me._scrollDirection = direction
            If direction = ScrollDirection.ScrollDown AndAlso Me._firstItemIndex < Me.MenuItems.Count - 1 Then
                Me._firstItemIndex += 1
            ElseIf direction = ScrollDirection.ScrollUp AndAlso Me._firstItemIndex > 0 Then
                Me._firstItemIndex -= 1
            End If
            Me.DirtyPopup()
        End Sub

        Friend Sub StopScroll()
            Me._scrollDirection = ScrollDirection.ScrollNone
        End Sub

        Friend ReadOnly Property Metrics() As PopupMenuMetrics
            Get
                Dim manager As UltraToolbarsManager = Me.ToolbarsManager
                If manager Is Nothing Then Return PopupMenuMetrics.Default
                Return manager.Metrics
            End Get
        End Property

        Friend Overridable ReadOnly Property PopupTool() As PopupToolBase
            Get
                Return Nothing
            End Get
        End Property

        Friend Overridable ReadOnly Property SourceControl() As Control
            Get
                Return Me._owningControl
            End Get
        End Property

        Friend ReadOnly Property EnforceIsVisibleOnMenus() As Boolean
            Get
                Return True
            End Get
        End Property

        Friend ReadOnly Property ImageSize() As Size
            Get
                Dim manager As UltraToolbarsManager = Me.ToolbarsManager
                If manager Is Nothing Then Return New Size(16, 16)
                If manager.UseLargeImagesOnMenu Then Return manager.ImageSizeLarge
                Return manager.ImageSizeSmall
            End Get
        End Property

        Friend ReadOnly Property ImageBaseSize() As Size
            Get
                Return Me.ImageSize
            End Get
        End Property

        Friend ReadOnly Property ImageList() As ImageList
            Get
                Dim manager As UltraToolbarsManager = Me.ToolbarsManager
                If manager Is Nothing Then Return Nothing
                If manager.UseLargeImagesOnMenu Then Return manager.ImageListLarge
                Return manager.ImageListSmall
            End Get
        End Property

        Friend Overridable ReadOnly Property ShowAddRemoveCheckColumn() As Boolean
            Get
                Return False
            End Get
        End Property

        Friend ReadOnly Property IsControlContainer() As Boolean
            Get
                Return TypeOf Me.PopupTool Is PopupControlContainerToolBase
            End Get
        End Property

        Friend ReadOnly Property HideNonRecentlyUsedItems() As Boolean
            Get
                Dim manager As UltraToolbarsManager = Me.ToolbarsManager
                Return manager IsNot Nothing AndAlso Not Me._showFullMenu AndAlso manager.HideNonRecentlyUsedItems AndAlso Not manager.AlwaysShowFullMenus
            End Get
        End Property

        Friend ReadOnly Property IsShowFullMenuTimerExpired() As Boolean
            Get
                Return Me._showFullMenu
            End Get
        End Property

        Friend ReadOnly Property ShowFullMenuDelayLong() As Integer
            Get
                Dim manager As UltraToolbarsManager = Me.ToolbarsManager
                If manager Is Nothing Then Return 0
                Return manager.ShowFullMenusDelay
            End Get
        End Property

        Friend ReadOnly Property ShowFullMenuDelayShort() As Integer
            Get
                Return 0
            End Get
        End Property

        Friend Sub ShowFullMenu(ByVal delay As Integer)
            Me._showFullMenu = True
            Me.RecalculateDropdownSize()
        End Sub

        Friend Sub CancelPendingFullMenuDisplay()
        End Sub

        Friend Sub CancelPendingSubmenuDropDowns()
        End Sub

        Friend Sub CancelPendingDropDown()
            Me.OnPendingDropDownCancelled()
        End Sub

        Protected Friend Overridable Sub OnPendingDropDownCancelled()
        End Sub

        ''' <summary>Closes the submenus of the items other than except.</summary>
        Friend Sub CloseOpenSubmenuTools(ByVal except As MenuItemBase, ByVal delay As Boolean)
            For Each item As MenuItemBase In Me.MenuItems
                If item IsNot except AndAlso item.IsPopup AndAlso item.IsOpen Then item.CloseDropDown(delay)
            Next
        End Sub

        Friend Function GetMenuItemFromTool(ByVal tool As ToolBase) As MenuItemBase
            For Each item As MenuItemBase In Me.MenuItems
                If item.Tool Is tool Then Return item
            Next
            Return Nothing
        End Function

        ''' <summary>How much wider the menu must be for item than for its text alone (its image, arrow and padding).</summary>
        Friend Function GetMenuItemWidthDelta(ByVal item As MenuItemBase) As Integer
            Dim metrics As PopupMenuMetrics = Me.Metrics
            Return Me.ImageSize.Width + 2 * metrics.MenuitemImagePaddingLeftRight + metrics.MenuitemTextPaddingLeft + metrics.MenuitemArrowAreaWidth + 2 * (metrics.MenuBorderThickness + metrics.PaddingAroundMenuitem)
        End Function

        Friend Function GetImageRect(ByVal element As UIElement, ByVal forSideStrip As Boolean) As Rectangle
            Dim rect As Rectangle = element.Rect
            Dim size As Size = Me.ImageSize
            Dim pad As Integer = Me.Metrics.MenuitemImagePaddingLeftRight
            Return New Rectangle(rect.X + pad, rect.Y + (rect.Height - size.Height) \ 2, size.Width, size.Height)
        End Function

        Protected Friend Overridable ReadOnly Property ShowImages() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property PopupStyle() As PopupStyle
            Get
                Return UltraWinToolbars.PopupStyle.Menu
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property IsSideStripVisible() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property SideStripWidth() As Integer
            Get
                Return 0
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property SideStripText() As String
            Get
                Return String.Empty
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property SideStripImagePadding() As Integer
            Get
                Return 2
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property TearawayTool() As TearawayToolBase
            Get
                Return Nothing
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property AllowTearaway() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property CanResize() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property BumpedToolsToolbar() As UltraToolbar
            Get
                Return Nothing
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property OkToDropDown() As Boolean
            Get
                Return Me.MenuItems.Count > 0
            End Get
        End Property

        Protected Overridable ReadOnly Property ShowSupplementalDropShadows() As Boolean
            Get
                Return False
            End Get
        End Property

        Friend ReadOnly Property ShowDropShadows() As Boolean
            Get
                Dim manager As UltraToolbarsManager = Me.ToolbarsManager
                Return manager IsNot Nothing AndAlso manager.ShowMenuShadows <> DefaultableBoolean.False
            End Get
        End Property

        Friend Sub PositionSupplementalShadows()
        End Sub

        Friend Sub RefreshDropShadows()
        End Sub

        Protected Friend Overridable Sub ResolveMenuAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 Then
                appearance.BackColor = SystemColors.Menu
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If
            If (requestedProps And AppearancePropFlags.ForeColor) <> 0 Then
                appearance.ForeColor = SystemColors.MenuText
                requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
            End If
        End Sub

        Protected Friend Overridable Sub ResolveSideStripAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Me.ResolveMenuAppearance(appearance, requestedProps)
        End Sub

        Protected Friend Overridable Sub ResolveIconAreaAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal isExpanded As Boolean)
            Me.ResolveMenuAppearance(appearance, requestedProps)
        End Sub

        ''' <summary>The popup control the menu shows in.</summary>
        Protected Friend Overridable Function GetPopupControl() As PopupControlBase
            Dim control As PopupControlBase = PopupMenuControl.Create(Me)
            control.Size = Me.CalculateRequiredDropDownSize()
            Return control
        End Function

        ''' <summary>The size the menu needs: its widest item by the sum of the item heights, inside the border.</summary>
        Friend Overridable Function CalculateRequiredDropDownSize() As Size
            Dim metrics As PopupMenuMetrics = Me.Metrics
            Dim width As Integer = 0
            Dim height As Integer = 0
            Dim imageSize As Size = Me.ImageSize
            For Each item As MenuItemBase In Me.MenuItems
                If Me.HideNonRecentlyUsedItems AndAlso Not item.RecentlyUsed Then Continue For
                If item.IsFirstInGroup AndAlso height > 0 Then height += metrics.MenuitemSeparatorHeight
                Dim textSize As Size = item.GetTextSize()
                Dim shortcutWidth As Integer = 0
                If item.ShortcutText IsNot Nothing AndAlso item.ShortcutText.Length > 0 Then
                    shortcutWidth = TextRenderer.MeasureText(item.ShortcutText, Control.DefaultFont).Width + metrics.MenuitemTextPaddingLeft
                End If
                Dim itemWidth As Integer = imageSize.Width + 2 * metrics.MenuitemImagePaddingLeftRight + metrics.MenuitemTextPaddingLeft + textSize.Width + shortcutWidth + metrics.MenuitemArrowAreaWidth
                width = Math.Max(width, itemWidth)
                height += Math.Max(imageSize.Height, textSize.Height) + 2 * metrics.MenuitemPaddingTopBottom
            Next
            Dim border As Integer = 2 * (metrics.MenuBorderThickness + metrics.PaddingAroundMenuitem)
            Return New Size(width + border + Me.SideStripWidth, height + border)
        End Function

        Friend Sub RecalculateDropdownSize()
            If Me.IsOpen Then
                Me._popupControl.Size = Me.CalculateRequiredDropDownSize()
                Me.DirtyPopup()
            End If
        End Sub

        Friend Sub ResizeDropDown(ByVal size As Size)
            If Me.IsOpen Then
                Me._popupControl.Size = size
                Me.DirtyPopup()
            End If
        End Sub

        Friend Sub ReInitialize()
            Me._firstItemIndex = 0
            Me._activeMenuItem = Nothing
            Me.RecalculateDropdownSize()
        End Sub

        Protected Friend Overridable Sub BeforeDropDown(ByRef cancel As Boolean)
        End Sub

        Protected Friend Overridable Sub AfterDropDown()
        End Sub

        Protected Friend Overridable Sub OnPopupClosed(ByVal sender As Object, ByVal e As EventArgs)
        End Sub

        Protected Friend Overridable Function ProcessLeftArrowKey() As Boolean
            Me.CloseDropDown(False)
            Return True
        End Function

        ''' <summary>Opens the menu at point (screen), beside exclusionRect as dropDownPosition says.</summary>
        Friend Sub DropDown(ByVal owningControl As Control, ByVal point As Point, ByVal exclusionRect As Rectangle, ByVal dropDownPosition As DropDownPosition, ByVal delay As Boolean, ByVal closeIfAlreadyOpen As Boolean, ByVal alignRight As Boolean, ByVal autocloseDropdown As Boolean)
            If Me.IsOpen Then
                If closeIfAlreadyOpen Then Me.CloseDropDown(False)
                Return
            End If
            Dim cancel As Boolean = False
            Me.BeforeDropDown(cancel)
            If cancel OrElse Not Me.OkToDropDown Then Return

            Me._owningControl = owningControl
            Me._exclusionRect = exclusionRect
            Me._firstItemIndex = 0
            Me._activeMenuItem = Nothing
            Me._showFullMenu = False
            Me._popupControl = Me.GetPopupControl()
            Dim size As Size = Me._popupControl.Size
            Dim location As Point = point
            Select Case dropDownPosition
                Case DropDownPosition.AboveExclusionRect
                    location = New Point(point.X, exclusionRect.Top - size.Height)
                Case DropDownPosition.LeftOfExclusionRect
                    location = New Point(exclusionRect.Left - size.Width, point.Y)
                Case DropDownPosition.RightOfExclusionRect
                    location = New Point(exclusionRect.Right, point.Y)
            End Select
            If alignRight Then location.X -= size.Width
            Dim screen As Rectangle = System.Windows.Forms.Screen.FromPoint(point).WorkingArea
            If location.X + size.Width > screen.Right Then location.X = Math.Max(screen.Left, screen.Right - size.Width)
            If location.Y + size.Height > screen.Bottom Then location.Y = Math.Max(screen.Top, If(exclusionRect.IsEmpty, screen.Bottom, exclusionRect.Top) - size.Height)
            Me._dropDownRect = New Rectangle(location, size)
            Me._hidden = False
            Me._popupControl.ShowPopup(Me._dropDownRect, owningControl)
            ' The manager's popup manager keeps the open popups (CloseAllPopups closes them from there).
            If Me.ToolbarsManager IsNot Nothing Then Me.ToolbarsManager.PopupManager.PopupOpened(Me, Me.PopupTool)
            Me.AfterDropDown()
        End Sub

        Friend Sub RepositionDropDown(ByVal newLocation As Point, ByVal newExclusionRect As Rectangle)
            Me._exclusionRect = newExclusionRect
            If Me.IsOpen Then
                Me._dropDownRect.Location = newLocation
                Me._popupControl.Location = newLocation
            End If
        End Sub

        ''' <summary>Closes the menu (and the submenus its items opened).</summary>
        Friend Sub CloseDropDown(ByVal delay As Boolean)
            ' The popup manager releases the toolbar's capture, which closes the open menus again.
            If Me._popupControl Is Nothing OrElse Me._closing Then Return
            Me._closing = True
            Me.CloseOpenSubmenuTools(Nothing, False)
            If Me.ToolbarsManager IsNot Nothing Then Me.ToolbarsManager.PopupManager.PopupClosed(Me, Me.PopupTool)
            Dim control As PopupControlBase = Me._popupControl
            Me._popupControl = Nothing
            Me._activeMenuItem = Nothing
            Me._menuItemsActivated = False
            control.ClosePopup()
            Me._closing = False
            Me.OnPopupClosed(Me, EventArgs.Empty)
        End Sub

        Friend Sub HideDropDown()
            If Me.IsOpen Then
                Me._popupControl.Visible = False
                Me._hidden = True
            End If
        End Sub

        Friend Sub UnHideDropDown()
            If Me._hidden AndAlso Me._popupControl IsNot Nothing Then
                Me._popupControl.Visible = True
                Me._hidden = False
            End If
        End Sub

        ''' <summary>Activates the item whose caption has charCode as its mnemonic and clicks it.</summary>
        Friend Function ProcessMnemonic(ByVal charCode As Char) As Boolean
            For Each item As MenuItemBase In Me.MenuItems
                If item.Enabled AndAlso item.Text IsNot Nothing AndAlso Control.IsMnemonic(charCode, item.Text) Then
                    item.Activate()
                    item.OnClick()
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>Up and down move the active item, Enter clicks it, Escape and Left close the menu.</summary>
        Friend Function ProcessNavigationKey(ByVal keyCode As Keys) As Boolean
            Select Case keyCode
                Case Keys.Down
                    Dim item As MenuItemBase = Me.MenuItems.GetNextMenuItem(Me._activeMenuItem, True, Me.HideNonRecentlyUsedItems, True)
                    If item IsNot Nothing Then item.Activate()
                    Return True
                Case Keys.Up
                    Dim item As MenuItemBase = Me.MenuItems.GetPreviousMenuItem(Me._activeMenuItem, True, Me.HideNonRecentlyUsedItems, True)
                    If item IsNot Nothing Then item.Activate()
                    Return True
                Case Keys.Enter
                    If Me._activeMenuItem IsNot Nothing Then Return Me._activeMenuItem.ProcessEnterKey()
                    Return False
                Case Keys.Escape
                    Me.CloseDropDown(False)
                    Return True
                Case Keys.Left
                    Return Me.ProcessLeftArrowKey()
                Case Keys.Right
                    If Me._activeMenuItem IsNot Nothing AndAlso Me._activeMenuItem.IsPopup Then
                        Me._activeMenuItem.OnClick()
                        Return True
                    End If
                    Return False
            End Select
            Return False
        End Function

        Private Sub DirtyPopup()
            If Me._popupControl IsNot Nothing AndAlso Me._popupControl.ControlElement IsNot Nothing Then
                Me._popupControl.ControlElement.DirtyChildElements()
            End If
        End Sub

        Private Sub InvalidatePopup()
            If Me._popupControl IsNot Nothing AndAlso Not Me._popupControl.IsDisposed Then Me._popupControl.Invalidate()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Me.CloseDropDown(False)
            If Me._menuItems IsNot Nothing Then Me._menuItems.Dispose()
        End Sub

    End Class

    ''' <summary>The menu agent of a popup tool (a popup menu, the quick-customize menu).</summary>
    Public MustInherit Class PopupToolAgentBase
        Inherits MenuAgentBase

        Private ReadOnly _popupTool As PopupToolBase
        Private _sourceControl As Control

        Protected Sub New(ByVal popupTool As PopupToolBase)
            Me._popupTool = popupTool
        End Sub

        Friend Overrides ReadOnly Property PopupTool() As PopupToolBase
            Get
                Return Me._popupTool
            End Get
        End Property

        Friend Overrides ReadOnly Property ToolbarsManager() As UltraToolbarsManager
            Get
                If Me._popupTool Is Nothing Then Return Nothing
                Return Me._popupTool.ToolbarsManagerInControl
            End Get
        End Property

        Friend Overrides ReadOnly Property SourceControl() As Control
            Get
                Return Me._sourceControl
            End Get
        End Property

        Friend Sub InternalSetSourceControl(ByVal sourceControl As Control)
            Me._sourceControl = sourceControl
        End Sub

    End Class

    ''' <summary>The menu of toolbar names shown when a dock area is right-clicked.</summary>
    Friend Class ToolbarListMenuAgent
        Inherits MenuAgentBase

        Private ReadOnly _manager As UltraToolbarsManager

        Friend Sub New(ByVal manager As UltraToolbarsManager)
            Me._manager = manager
        End Sub

        Friend Overrides ReadOnly Property ToolbarsManager() As UltraToolbarsManager
            Get
                Return Me._manager
            End Get
        End Property

        Friend Overrides ReadOnly Property ShowAddRemoveCheckColumn() As Boolean
            Get
                Return True
            End Get
        End Property
    End Class

    ''' <summary>The quick-customize submenu listing the toolbars.</summary>
    Friend Class ToolbarPickerMenuAgent
        Inherits MenuAgentBase

        Private ReadOnly _tool As QuickCustomizeTool

        Friend Sub New(ByVal tool As QuickCustomizeTool)
            Me._tool = tool
        End Sub

        Friend Overrides ReadOnly Property ToolbarsManager() As UltraToolbarsManager
            Get
                Return Me._tool.ToolbarsManagerInControl
            End Get
        End Property

        Friend Overrides ReadOnly Property ShowAddRemoveCheckColumn() As Boolean
            Get
                Return True
            End Get
        End Property
    End Class

    ''' <summary>The quick-customize submenu that shows and hides a toolbar's buttons.</summary>
    Friend Class AddRemoveButtonsAgent
        Inherits MenuAgentBase

        Private ReadOnly _tool As QuickCustomizeTool

        Friend Sub New(ByVal tool As QuickCustomizeTool)
            Me._tool = tool
        End Sub

        Friend Overrides ReadOnly Property ToolbarsManager() As UltraToolbarsManager
            Get
                Return Me._tool.ToolbarsManagerInControl
            End Get
        End Property

        Friend Overrides ReadOnly Property ShowAddRemoveCheckColumn() As Boolean
            Get
                Return True
            End Get
        End Property
    End Class

    ''' <summary>Sizes of the parts of a popup menu, in pixels.</summary>
    Friend Class PopupMenuMetrics
        Friend Shared ReadOnly [Default] As New PopupMenuMetrics(Nothing)

        Private ReadOnly _manager As UltraToolbarsManager

        Friend Sub New(ByVal manager As UltraToolbarsManager)
            Me._manager = manager
        End Sub

        Friend ReadOnly PaddingAroundMenuitem As Integer = 1
        Friend ReadOnly MenuBorderThickness As Integer = 1
        Friend ReadOnly MenuItemBorderThickness As Integer = 1
        Friend ReadOnly MenuitemImagePaddingLeftRight As Integer = 3
        Friend ReadOnly MenuitemTextPaddingLeft As Integer = 8
        Friend ReadOnly MenuitemPaddingTopBottom As Integer = 2
        Friend ReadOnly MenuitemSeparatorHeight As Integer = 5
        Friend ReadOnly MenuitemSeparatorPaddingLeftRight2000 As Integer = 2
        Friend ReadOnly MenuitemArrowAreaWidth As Integer = 16
        Friend ReadOnly EditorLabelPadding As Integer = 4
        Friend ReadOnly MoreItemsChevronHeight As Integer = 12
        Friend ReadOnly MinimumScrollItemHeight As Integer = 12
        Friend ReadOnly TearawayStripHeight As Integer = 9
        Friend ReadOnly MenuExpandButton2003Size As New Size(16, 16)

        ''' <summary>The size of the menu font's text height plus padding (an empty item).</summary>
        Friend ReadOnly Property Size() As Size
            Get
                Return New Size(0, Control.DefaultFont.Height + 2 * Me.MenuitemPaddingTopBottom)
            End Get
        End Property
    End Class

    ''' <summary>Closes dropdowns on request after a delay, and cancels the requests.</summary>
    Friend Class DropdownCloseupManager
        Private ReadOnly _manager As UltraToolbarsManager
        Private ReadOnly _pending As New ArrayList()

        Friend Sub New(ByVal manager As UltraToolbarsManager)
            Me._manager = manager
        End Sub

        Friend Sub CancelPendingCloseup(ByVal agent As MenuAgentBase)
            Me._pending.Remove(agent)
        End Sub

        Friend Sub CancelPendingDropdownRequest(ByVal agent As MenuAgentBase)
            Me._pending.Remove(agent)
        End Sub

        Friend Sub CancelPendingDropdownRequest()
            Me._pending.Clear()
        End Sub

        Friend Sub ClearPendingRequests()
            Me._pending.Clear()
        End Sub

        Friend Sub Dispose()
            Me._pending.Clear()
        End Sub
    End Class

End Namespace
