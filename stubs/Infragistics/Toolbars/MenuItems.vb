' Stand-in for the control vendor's menu items and popup control (Infragistics.Win.UltraWinToolbars), which are not
' in the code base: MenuItemBase (one entry of a menu agent's menu), the special command items, PopupControlBase
' (the top-level window a menu shows in) and the main element of a popup menu control. Written from their callers
' and subclasses in UltraWinToolbars.
Imports System.ComponentModel
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinToolbars

    ''' <summary>One item of a menu shown by a menu agent.</summary>
    Public MustInherit Class MenuItemBase
        Inherits KeyedSubObjectBase

        Private _menuAgent As MenuAgentBase
        Private _isBeingCustomized As Boolean
        Private _isInEditMode As Boolean
        Private _accessibilityObject As AccessibleObject
        Private _clickCount As Integer

        Protected Sub New()
            MyBase.New()
        End Sub

        Protected Sub New(ByVal menuAgent As MenuAgentBase)
            MyBase.New()
            Me._menuAgent = menuAgent
        End Sub

        ''' <summary>The agent of the menu the item is in.</summary>
        Friend ReadOnly Property MenuAgent() As MenuAgentBase
            Get
                If Me._menuAgent Is Nothing AndAlso Me.ParentCollection IsNot Nothing Then Return Me.ParentCollection.MenuAgent
                Return Me._menuAgent
            End Get
        End Property

        Friend ReadOnly Property ParentCollection() As MenuItemsCollection
            Get
                Return TryCast(Me.PrimaryCollection, MenuItemsCollection)
            End Get
        End Property

        Friend ReadOnly Property ToolbarsManager() As UltraToolbarsManager
            Get
                If Me.MenuAgent IsNot Nothing Then Return Me.MenuAgent.ToolbarsManager
                If Me.Tool IsNot Nothing Then Return Me.Tool.ToolbarsManagerInControl
                Return Nothing
            End Get
        End Property

        Friend Property IsInEditMode() As Boolean
            Get
                Return Me._isInEditMode
            End Get
            Set(ByVal value As Boolean)
                Me._isInEditMode = value
            End Set
        End Property

        ''' <summary>The space around the item's content.</summary>
        Friend Overridable ReadOnly Property Padding() As Size
            Get
                Return Size.Empty
            End Get
        End Property

        Friend ReadOnly Property AccessibilityObject() As AccessibleObject
            Get
                If Me._accessibilityObject Is Nothing Then Me._accessibilityObject = Me.CreateAccessibilityInstance()
                Return Me._accessibilityObject
            End Get
        End Property

        Protected Friend Overridable Function CreateAccessibilityInstance() As System.Windows.Forms.AccessibleObject
            Return New MenuItemAccessibleObject(Me)
        End Function

        Friend Overridable ReadOnly Property AccessibleRole() As System.Windows.Forms.AccessibleRole
            Get
                Return System.Windows.Forms.AccessibleRole.MenuItem
            End Get
        End Property

        Friend Overridable ReadOnly Property AccessibleState() As System.Windows.Forms.AccessibleStates
            Get
                Dim state As AccessibleStates = AccessibleStates.Focusable
                If Not Me.Enabled Then state = state Or AccessibleStates.Unavailable
                If Me.DrawAsActive Then state = state Or AccessibleStates.Focused
                Return state
            End Get
        End Property

        Protected Overridable Property AccessibleValue() As String
            Get
                Return Nothing
            End Get
            Set(ByVal value As String)
            End Set
        End Property

        Friend Overridable ReadOnly Property DefaultAction() As String
            Get
                Return "Execute"
            End Get
        End Property

        Friend Overridable Sub DoDefaultAction()
            If Me.Enabled Then Me.OnClick()
        End Sub

        Friend Overridable ReadOnly Property KeyboardShortcut() As String
            Get
                Return Me.ShortcutText
            End Get
        End Property

        ''' <summary>Makes the item the menu's active item.</summary>
        Protected Friend Overridable Sub Activate()
            If Me.MenuAgent IsNot Nothing Then
                Me.MenuAgent.ActiveMenuItem = Me
                Me.MenuAgent.MenuItemsActivated = True
            End If
        End Sub

        Protected Friend Overridable Sub Deactivate()
            If Me.MenuAgent IsNot Nothing AndAlso Me.MenuAgent.ActiveMenuItem Is Me Then Me.MenuAgent.ActiveMenuItem = Nothing
        End Sub

        Protected Friend Overridable ReadOnly Property CanActivate() As Boolean
            Get
                Return Me.Enabled
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property DrawAsActive() As Boolean
            Get
                Return Me.MenuAgent IsNot Nothing AndAlso Me.MenuAgent.ActiveMenuItem Is Me
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property DrawAsPressed() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property DrawStateUsingCheckmark() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property IsCheckedAsVisible() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property DisplayImage() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property DisplayText() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property Enabled() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property Editor() As Infragistics.Win.EmbeddableEditorBase
            Get
                Return Nothing
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property ImageList() As System.Windows.Forms.ImageList
            Get
                If Me.MenuAgent Is Nothing Then Return Nothing
                Return Me.MenuAgent.ImageList
            End Get
        End Property

        Protected Friend Overridable Property IsBeingCustomized() As Boolean
            Get
                Return Me._isBeingCustomized
            End Get
            Set(ByVal value As Boolean)
                Me._isBeingCustomized = value
            End Set
        End Property

        Protected Friend Overridable ReadOnly Property IsFirstInGroup() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property IsOpen() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property IsPopup() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property RecentlyUsed() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property ShortcutText() As String
            Get
                Return String.Empty
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property Text() As String
            Get
                Return String.Empty
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property Tool() As ToolBase
            Get
                Return Nothing
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property TextAreaSize() As Size
            Get
                Return Me.GetTextSize()
            End Get
        End Property

        Friend Overridable Function IsSameMenuItem(ByVal menuItem As MenuItemBase) As Boolean
            Return menuItem Is Me
        End Function

        Protected Friend Overridable Function IncrementClickCount() As Integer
            Me._clickCount += 1
            Return Me._clickCount
        End Function

        ''' <summary>The item was clicked.</summary>
        Protected Friend Overridable Sub OnClick()
        End Sub

        Protected Friend Overridable Function ProcessEnterKey() As Boolean
            If Not Me.Enabled Then Return False
            Me.OnClick()
            Return True
        End Function

        Protected Friend Overridable Sub DisplayCustomizeContextMenu(ByVal location As System.Drawing.Point)
        End Sub

        Protected Friend Overridable Sub DropDown(ByVal owningControl As System.Windows.Forms.Control, ByVal point As System.Drawing.Point, ByVal exclusionRect As System.Drawing.Rectangle, ByVal dropDownPosition As DropDownPosition, ByVal delay As Boolean, ByVal closeIfAlreadyOpen As Boolean, ByVal alignRight As Boolean, ByVal autocloseDropdown As Boolean)
        End Sub

        Friend Overridable Sub CloseDropDown(ByVal delay As Boolean)
        End Sub

        Friend Overridable Sub RepositionDropDown(ByVal newLocation As Point, ByVal newExclusionRect As Rectangle)
        End Sub

        Protected Friend Overridable Sub ResolveAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal drawAsActive As Boolean)
            If Me.MenuAgent IsNot Nothing Then Me.MenuAgent.ResolveMenuAppearance(appearance, requestedProps)
        End Sub

        Protected Friend Overridable Function GetTextSize() As System.Drawing.Size
            Dim appearance As New AppearanceData()
            Dim flags As AppearancePropFlags = AppearancePropFlags.FontData
            Me.ResolveAppearance(appearance, flags, False)
            Return Me.GetTextSize(appearance)
        End Function

        Protected Friend Overridable Function GetTextSize(ByVal appearance As AppearanceData) As System.Drawing.Size
            Dim text As String = Me.Text
            If String.IsNullOrEmpty(text) Then Return New Size(0, Control.DefaultFont.Height)
            Return TextRenderer.MeasureText(text.Replace("&&", "&"), Control.DefaultFont, New Size(Integer.MaxValue, Integer.MaxValue), TextFormatFlags.SingleLine)
        End Function

        Friend Function GetImageRect(ByVal element As UIElement) As Rectangle
            If Me.MenuAgent Is Nothing Then Return Rectangle.Empty
            Return Me.MenuAgent.GetImageRect(element, False)
        End Function

        ''' <summary>The element showing the item in the menu (reusing previousElement when it fits).</summary>
        Protected Overridable Function GetMenuUIElement(ByVal parentElement As Infragistics.Win.UIElement, ByVal previousElement As Infragistics.Win.UIElement) As Infragistics.Win.UIElement
            Dim element As PopupMenuItemUIElement = TryCast(previousElement, PopupMenuItemUIElement)
            If element IsNot Nothing AndAlso element.GetType() Is GetType(PopupMenuItemUIElement) Then
                element.InitializeElement(Me)
                Return element
            End If
            Return New PopupMenuItemUIElement(parentElement, Me)
        End Function

        Friend Function GetMenuUIElement(ByVal parentElement As Infragistics.Win.UIElement) As Infragistics.Win.UIElement
            Return Me.GetMenuUIElement(parentElement, Nothing)
        End Function

        ''' <summary>The item's element in the popup's item area (reusing previousElement when it fits).</summary>
        Friend Function GetItemUIElement(ByVal parentElement As Infragistics.Win.UIElement, ByVal previousElement As Infragistics.Win.UIElement) As Infragistics.Win.UIElement
            Return Me.GetMenuUIElement(parentElement, previousElement)
        End Function

        Protected Friend Overridable Function GetMenuUIElementType() As System.Type
            Return GetType(PopupMenuItemUIElement)
        End Function

        ''' <summary>The accessible object of a menu item.</summary>
        Private Class MenuItemAccessibleObject
            Inherits AccessibleObject

            Private ReadOnly _item As MenuItemBase

            Friend Sub New(ByVal item As MenuItemBase)
                Me._item = item
            End Sub

            Public Overrides Property Name() As String
                Get
                    Return Me._item.Text.Replace("&", "")
                End Get
                Set(ByVal value As String)
                End Set
            End Property

            Public Overrides ReadOnly Property Role() As AccessibleRole
                Get
                    Return Me._item.AccessibleRole
                End Get
            End Property

            Public Overrides ReadOnly Property State() As AccessibleStates
                Get
                    Return Me._item.AccessibleState
                End Get
            End Property

            Public Overrides ReadOnly Property DefaultAction() As String
                Get
                    Return Me._item.DefaultAction
                End Get
            End Property

            Public Overrides Sub DoDefaultAction()
                Me._item.DoDefaultAction()
            End Sub
        End Class

    End Class

    ''' <summary>A menu item that runs a command of the menu itself rather than a tool.</summary>
    Friend MustInherit Class SpecialCommandMenuItemBase
        Inherits MenuItemBase

        Protected Sub New(ByVal menuAgent As MenuAgentBase)
            MyBase.New(menuAgent)
        End Sub

        Protected Overrides Function GetMenuUIElement(ByVal parentElement As UIElement, ByVal previousElement As UIElement) As UIElement
            Dim element As SpecialCommandMenuItemUIElement = TryCast(previousElement, SpecialCommandMenuItemUIElement)
            If element IsNot Nothing AndAlso element.GetType() Is GetType(SpecialCommandMenuItemUIElement) Then Return element
            Return New SpecialCommandMenuItemUIElement(parentElement, Me)
        End Function

        Protected Friend Overrides Function GetMenuUIElementType() As Type
            Return GetType(SpecialCommandMenuItemUIElement)
        End Function

        Friend Overrides Function IsSameMenuItem(ByVal menuItem As MenuItemBase) As Boolean
            Return menuItem IsNot Nothing AndAlso menuItem.GetType() Is Me.GetType()
        End Function
    End Class

    ''' <summary>The "Add or Remove Buttons" item of the quick-customize menu: opens the buttons submenu.</summary>
    Friend Class AddRemoveButtonsMenuItem
        Inherits MenuItemBase

        Private ReadOnly _tool As QuickCustomizeTool

        Friend Sub New(ByVal tool As QuickCustomizeTool)
            MyBase.New()
            Me._tool = tool
        End Sub

        ''' <summary>The toolbar whose buttons the item's submenu shows and hides.</summary>
        Friend ReadOnly Property Toolbar() As UltraToolbar
            Get
                Return Me._tool.Toolbar
            End Get
        End Property

        Protected Friend Overrides ReadOnly Property Text() As String
            Get
                Return SR.GetString("QuickCustomizeAddRemoveButtons")
            End Get
        End Property

        Protected Friend Overrides ReadOnly Property IsPopup() As Boolean
            Get
                Return True
            End Get
        End Property
    End Class

    ''' <summary>The element of a menu item that runs a special command: its caption.</summary>
    Public Class SpecialCommandMenuItemUIElement
        Inherits UIElement

        Private _menuItem As MenuItemBase

        Friend Sub New(ByVal parent As UIElement, ByVal menuItem As MenuItemBase)
            MyBase.New(parent)
            Me._menuItem = menuItem
        End Sub

        Friend Sub InitializeElement(ByVal menuItem As MenuItemBase)
            Me._menuItem = menuItem
            Me.DirtyChildElements()
        End Sub

        Friend ReadOnly Property MenuItem() As MenuItemBase
            Get
                Return Me._menuItem
            End Get
        End Property

        Protected Overrides Sub PositionChildElements()
            Dim old As UIElementsCollection = Me.ChildElements
            Dim text As TextUIElement = TryCast(UIElement.ExtractExistingElement(old, GetType(TextUIElement), True), TextUIElement)
            If text Is Nothing Then text = New TextUIElement(Me, Me._menuItem.Text)
            Dim rect As Rectangle = Me.RectInsideBorders
            text.Rect = New Rectangle(rect.X + 24, rect.Y, Math.Max(0, rect.Width - 24), rect.Height)
            Me.ChildElements.Clear()
            Me.ChildElements.Add(text)
        End Sub

        Protected Overrides Sub OnClick()
            Me._menuItem.OnClick()
        End Sub
    End Class

    ''' <summary>The top-level window a menu agent shows its menu in; its element draws the items.</summary>
    <ToolboxItem(False)> _
    Public MustInherit Class PopupControlBase
        Inherits Control

        Private ReadOnly _menuAgent As MenuAgentBase
        Private _owner As Control

        Protected Sub New(ByVal menuAgent As MenuAgentBase)
            Me._menuAgent = menuAgent
            Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer, True)
            Me.Visible = False
        End Sub

        Friend ReadOnly Property MenuAgent() As MenuAgentBase
            Get
                Return Me._menuAgent
            End Get
        End Property

        Friend ReadOnly Property ToolbarsManager() As UltraToolbarsManager
            Get
                If Me._menuAgent Is Nothing Then Return Nothing
                Return Me._menuAgent.ToolbarsManager
            End Get
        End Property

        ''' <summary>The control's main element (created by GetControlUIElement).</summary>
        Friend ReadOnly Property ControlElement() As ControlUIElementBase
            Get
                Return Me.GetControlUIElement()
            End Get
        End Property

        Friend ReadOnly Property UIElement() As ControlUIElementBase
            Get
                Return Me.GetControlUIElement()
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property SupportsAnimation() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Friend MustOverride Function GetControlUIElement() As Win.ControlUIElementBase

        Protected Overrides ReadOnly Property CreateParams() As CreateParams
            Get
                Dim cp As CreateParams = MyBase.CreateParams
                Const WS_POPUP As Integer = &H80000000
                Const WS_CHILD As Integer = &H40000000
                Const WS_EX_TOOLWINDOW As Integer = &H80
                Const WS_EX_TOPMOST As Integer = &H8
                ' A top-level window: without a parent a child window is never shown.
                cp.Style = (cp.Style And Not WS_CHILD) Or WS_POPUP
                cp.ExStyle = cp.ExStyle Or WS_EX_TOOLWINDOW Or WS_EX_TOPMOST
                Return cp
            End Get
        End Property

        ''' <summary>Shows the control as a top-level popup at bounds (screen).</summary>
        Friend Sub ShowPopup(ByVal bounds As Rectangle, ByVal owner As Control)
            Me._owner = owner
            Me.Bounds = bounds
            Me.Visible = True
            ' Made visible first: a hidden control makes no window.
            Me.CreateControl()
            Me.GetControlUIElement().DirtyChildElements()
            Me.Invalidate()
        End Sub

        Friend Sub ClosePopup()
            Me.Visible = False
            Me.Dispose()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim element As ControlUIElementBase = Me.GetControlUIElement()
            If element IsNot Nothing Then
                element.Rect = Me.ClientRectangle
                element.Draw(e.Graphics, e.ClipRectangle, False, AlphaBlendMode.Standard)
            End If
        End Sub

    End Class

    ''' <summary>The main element of a popup menu control: the items area inside the border.</summary>
    Public Class PopupMenuControlUIElement
        Inherits ControlUIElementBase

        Private ReadOnly _popupControl As PopupControlBase

        Public Sub New(ByVal popupControl As PopupControlBase)
            MyBase.New(popupControl, Nothing)
            Me._popupControl = popupControl
        End Sub

        Friend ReadOnly Property PopupControl() As PopupControlBase
            Get
                Return Me._popupControl
            End Get
        End Property

        Friend ReadOnly Property MenuAgent() As MenuAgentBase
            Get
                Return Me._popupControl.MenuAgent
            End Get
        End Property

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Return UIElementBorderStyle.Solid
            End Get
        End Property

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If Me.MenuAgent IsNot Nothing Then Me.MenuAgent.ResolveMenuAppearance(appearance, requestedProps)
            MyBase.InitAppearance(appearance, requestedProps)
        End Sub

        Protected Overrides Sub PositionChildElements()
            Dim old As UIElementsCollection = Me.ChildElements
            Dim area As PopupMenuItemAreaUIElement = TryCast(UIElement.ExtractExistingElement(old, GetType(PopupMenuItemAreaUIElement), True), PopupMenuItemAreaUIElement)
            If area Is Nothing Then area = New PopupMenuItemAreaUIElement(Me, Me.MenuAgent)
            Dim rect As Rectangle = Me.RectInsideBorders
            If Me.MenuAgent IsNot Nothing AndAlso Me.MenuAgent.IsSideStripVisible Then
                rect.X += Me.MenuAgent.SideStripWidth
                rect.Width -= Me.MenuAgent.SideStripWidth
            End If
            area.Rect = rect
            Me.ChildElements.Clear()
            Me.ChildElements.Add(area)
            Me.PositionMenuItems(area)
        End Sub

        ''' <summary>
        ''' Stacks the menu's items in the item area, one row each (the sizes CalculateRequiredDropDownSize
        ''' gave the popup), with a separator's height before an item that starts a group.
        ''' </summary>
        Private Sub PositionMenuItems(ByVal area As PopupMenuItemAreaUIElement)
            Dim agent As MenuAgentBase = Me.MenuAgent
            Dim oldItems As UIElementsCollection = area.ChildElements
            Dim items As New List(Of UIElement)()
            If agent IsNot Nothing Then
                Dim metrics As PopupMenuMetrics = agent.Metrics
                Dim imageSize As Size = agent.ImageSize
                Dim bounds As Rectangle = area.Rect
                bounds.Inflate(-metrics.PaddingAroundMenuitem, -metrics.PaddingAroundMenuitem)
                Dim y As Integer = bounds.Y
                Dim index As Integer = 0
                For Each item As MenuItemBase In agent.MenuItems
                    index += 1
                    If index <= agent.FirstItemIndex Then Continue For
                    If agent.HideNonRecentlyUsedItems AndAlso Not item.RecentlyUsed Then Continue For
                    If item.IsFirstInGroup AndAlso y > bounds.Y Then y += metrics.MenuitemSeparatorHeight
                    Dim height As Integer = Math.Max(imageSize.Height, item.GetTextSize().Height) + 2 * metrics.MenuitemPaddingTopBottom
                    If y >= bounds.Bottom Then Exit For
                    Dim previous As UIElement = Nothing
                    If oldItems IsNot Nothing Then previous = UIElement.ExtractExistingElement(oldItems, item.GetMenuUIElementType(), True)
                    Dim element As UIElement = item.GetItemUIElement(area, previous)
                    element.Rect = New Rectangle(bounds.X, y, bounds.Width, height)
                    items.Add(element)
                    y += height
                Next
            End If
            area.ChildElements.Clear()
            For Each element As UIElement In items
                area.ChildElements.Add(element)
            Next
        End Sub
    End Class

End Namespace
