#Region "Namespaces"

Imports System
Imports Infragistics.Win
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Shared.Serialization
Imports Infragistics.Shared
Imports System.Security.Permissions
Imports System.Drawing


#End Region

Namespace Infragistics.Win.UltraWinToolbars

#Region "PopupMenuAgent Class"

    ''' <summary>
    ''' Drives a PopupMenuTool's popup. The resolved PopupStyle decides whether the popup shows a
    ''' menu or a hosted toolbar.
    ''' </summary>
    Friend Class PopupMenuAgent
        Inherits PopupToolAgentBase

#Region "Private Variables"

        Private menuTool As PopupMenuTool = Nothing

#End Region

#Region "Constructor"

        Public Sub New(ByVal popupMenuTool As PopupMenuTool)
            MyBase.New(popupMenuTool)
            Me.menuTool = popupMenuTool
        End Sub

#End Region

#Region "Base Class Overrides"

        Protected Friend Overrides Sub AfterDropDown()
            ' The event fires before the base queues layout.
            Me.ToolbarsManager.FireEvent(ToolbarEventIds.AfterToolDropdown, New ToolDropdownEventArgs(Me.PopupMenuTool, Me.SourceControl))

            ' base implementation queues layout and save toolbar settings message
            MyBase.AfterDropDown()
        End Sub

        Protected Friend Overrides ReadOnly Property AllowTearaway() As Boolean
            Get
                Return Me.PopupMenuTool.AllowTearaway AndAlso _
                    Me.TearawayTool IsNot Nothing
            End Get
        End Property

        Protected Friend Overrides Sub BeforeDropDown(ByRef cancel As Boolean)
            ' Handlers can cancel. The tools are refreshed only when the drop-down is not
            ' cancelled, and the base still receives the final cancel value.
            Dim args As New BeforeToolDropdownEventArgs(Me.PopupTool, Me.SourceControl)
            Me.ToolbarsManager.FireEvent(ToolbarEventIds.BeforeToolDropdown, args)
            cancel = args.Cancel

            If cancel = False Then
                ' should we refresh the tool?
                Me.PopupMenuTool.RefreshDropDownIfToolsWereChanged()
            End If

            ' base implementation queues layout and save toolbar settings message
            MyBase.BeforeDropDown(cancel)
        End Sub

        Protected Friend Overrides ReadOnly Property CanResize() As Boolean
            Get
                ' A toolbar-style popup takes its size from the toolbar's metrics, so it cannot be
                ' resized.
                Return Me.PopupMenuTool.SettingsResolved.PopupStyleResolved <> Infragistics.Win.UltraWinToolbars.PopupStyle.Toolbar
            End Get
        End Property

        Protected Friend Overrides Function GetPopupControl() As PopupControlBase
            Dim menuControl As PopupMenuControl = Nothing

            ' A toolbar-style popup hosts the popup toolbar in a floating dock area
            ' (DockStyle.None). The toolbar is measured against the default width.
            If Me.PopupMenuTool.SettingsResolved.PopupStyleResolved = Infragistics.Win.UltraWinToolbars.PopupStyle.Toolbar Then
                Dim toolbarSize As Size = Me.PopupMenuTool.PopupToolbar.GetMetrics(New Size(PopupMenuAgent.POPUP_TOOLBAR_DEFAULT_WIDTH, 0), Size.Empty).Size

                Dim dockArea As New UltraToolbarsDockArea(DockStyle.None)
                dockArea.Size = toolbarSize
                ' The manager is assigned before AddToolbar.
                dockArea.ToolbarsManager = Me.ToolbarsManager
                dockArea.AddToolbar(Me.PopupMenuTool.PopupToolbar, 0, 0)

                ' we need to provide the initial floating style
                Me.PopupMenuTool.PopupToolbar.InternalSetFloatingSize(toolbarSize)

                menuControl = PopupMenuControl.Create(Me, dockArea)

                ' Sizes the popup and places the dock area before it is added as the only child.
                ' RefreshContentsForPopupStyleToolbar relies on it being Controls(0).
                SetControlSizeForPopupStyleToolbar(menuControl, dockArea)

                menuControl.Controls.Add(dockArea)
            Else
                menuControl = PopupMenuControl.Create(Me)
                menuControl.Size = Me.CalculateRequiredDropDownSize()
            End If

            Return menuControl
        End Function

        Protected Friend Overrides ReadOnly Property IsSideStripVisible() As Boolean
            Get
                Return Me.PopupMenuTool.SettingsResolved.IsSideStripVisibleResolved
            End Get
        End Property

        Protected Friend Overrides ReadOnly Property OkToDropDown() As Boolean
            Get
                ' Styles other than Menu need a PopupToolbar to drop down. The base rule applies
                ' only to the Menu style.
                If Me.PopupMenuTool.SettingsResolved.PopupStyleResolved <> Infragistics.Win.UltraWinToolbars.PopupStyle.Menu Then
                    If Me.PopupMenuTool.PopupToolbar IsNot Nothing Then
                        Return True
                    End If
                    Return False
                Else
                    Return MyBase.OkToDropDown
                End If
            End Get
        End Property

        Protected Friend Overrides Sub OnPopupClosed(ByVal sender As Object, ByVal e As EventArgs)
            ' The close-up event fires before the base closing logic.
            Me.ToolbarsManager.FireEvent(ToolbarEventIds.AfterToolCloseup, New ToolDropdownEventArgs(Me.PopupMenuTool, Me.SourceControl))

            MyBase.OnPopupClosed(sender, e)
        End Sub

        Protected Friend Overrides ReadOnly Property PopupStyle() As PopupStyle
            Get
                Return Me.PopupMenuTool.SettingsResolved.PopupStyleResolved
            End Get
        End Property

        Protected Friend Overrides Function ProcessLeftArrowKey() As Boolean
            Dim tool As PopupMenuTool = Me.PopupMenuTool
            ' In a submenu, Left closes this menu and reactivates the parent item that opened it.
            ' If the parent is closed or has no agent, the submenu only closes. Either way the key
            ' counts as handled.
            If tool IsNot Nothing AndAlso tool.OwnerIsMenuInternal Then
                Me.CloseDropDown(False)

                Dim owner As PopupMenuTool = tool.OwningMenuInternal

                If owner.IsOpen AndAlso owner.MenuAgent IsNot Nothing Then
                    For Each item As MenuItemBase In owner.MenuAgent.MenuItems
                        If item.Tool Is tool AndAlso item.CanActivate Then
                            item.Activate()
                            Exit For
                        End If
                    Next
                End If

                ' go back to active state
                Return True

            Else
                Return MyBase.ProcessLeftArrowKey()
            End If
        End Function

        Protected Friend Overrides Sub ResolveSideStripAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Me.ToolbarsManager.ResolveSideStripAppearance(Me.PopupMenuTool, appearance, requestedProps)
        End Sub

        Protected Overrides ReadOnly Property ShowSupplementalDropShadows() As Boolean
            Get
                ' System menus get no supplemental shadows. Other tools follow the base
                ' ShowDropShadows value.
                Dim systemMenuTool As SystemMenuTool = TryCast(PopupTool, SystemMenuTool)
                If systemMenuTool IsNot Nothing Then
                    Return False
                End If

                Return MyBase.ShowDropShadows
            End Get
        End Property

        Protected Friend Overrides ReadOnly Property SideStripImagePadding() As Integer
            Get
                Return Me.PopupMenuTool.SettingsResolved.SideStripImagePaddingResolved
            End Get
        End Property

        Protected Friend Overrides ReadOnly Property SideStripWidth() As Integer
            Get
                Return Me.PopupMenuTool.SettingsResolved.SideStripWidthResolved
            End Get
        End Property

        Protected Friend Overrides ReadOnly Property SideStripText() As String
            Get
                Return Me.PopupMenuTool.SettingsResolved.SideStripTextResolved
            End Get
        End Property

        Protected Friend Overrides ReadOnly Property TearawayTool() As TearawayToolBase
            Get
                Return Me.PopupMenuTool
            End Get
        End Property

#End Region

#Region "Properties"

#Region "PopupMenuTool Property"

        Friend ReadOnly Property PopupMenuTool() As PopupMenuTool
            Get
                Return Me.menuTool
            End Get
        End Property

#End Region

#End Region

#Region "Methods"

#Region "Base Class Overrides"

        Protected Friend Overrides Sub ResolveIconAreaAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal isExpanded As Boolean)
            ' Icon area appearances apply only to XP, 2003 and VS2005 styles. Other styles return
            ' before the base resolution as well.
            If Not ToolbarsManager.IsXpOr2003OrVS2005Style Then
                Return
            End If

            ' merge in appearance for expanded state
            If (isExpanded) Then

                ' The tool's own expanded or normal appearance is merged before the base
                ' resolution runs.
                If (menuTool.Settings.HasIconAreaExpandedAppearance) Then
                    menuTool.Settings.IconAreaExpandedAppearance.MergeData(appearance, requestedProps)
                End If

            Else
                If (menuTool.Settings.HasIconAreaAppearance) Then
                    menuTool.Settings.IconAreaAppearance.MergeData(appearance, requestedProps)
                End If

            End If

            MyBase.ResolveIconAreaAppearance(appearance, requestedProps, isExpanded)
        End Sub

#End Region

        Friend Sub RefreshContentsForPopupStyleToolbar()
            ' Only toolbar-style popups that are open with a popup control are refreshed.
            If Me.PopupMenuTool.SettingsResolved.PopupStyleResolved <> Infragistics.Win.UltraWinToolbars.PopupStyle.Toolbar Then
                Return
            End If

            If Not Me.IsOpen OrElse PopupControl Is Nothing Then
                Return
            End If

            Dim dockArea As UltraToolbarsDockArea
            ' Expects the dock area as the first child, as GetPopupControl adds it. Anything else
            ' ends the refresh.
            dockArea = TryCast(PopupControl.Controls(0), UltraToolbarsDockArea)
            If dockArea Is Nothing Then
                Return
            End If

            ' Measures again because the toolbar's tools may have changed since the popup opened.
            Dim toolbarSize As Size = Me.PopupMenuTool.PopupToolbar.GetMetrics(New Size(PopupMenuAgent.POPUP_TOOLBAR_DEFAULT_WIDTH, 0), Size.Empty).Size

            ' set the initial width
            Me.PopupMenuTool.PopupToolbar.InternalSetFloatingSize(toolbarSize)

            dockArea.Size = toolbarSize
            ' Returns the new outer size, including borders and the tearaway strip, and the
            ' drop-down is resized to it.
            toolbarSize = Me.SetControlSizeForPopupStyleToolbar(PopupControl, dockArea)
            Me.ResizeDropDown(toolbarSize)

            ' Both element trees are dirtied so they lay out again. Update then paints right away.
            PopupControl.ControlElement.DirtyChildElements(True)
            dockArea.ControlElement.DirtyChildElements(True)

            PopupControl.Update()
        End Sub

        ' Sizes the popup control to fit the dock area and positions the dock area inside it.
        '
        Private Function SetControlSizeForPopupStyleToolbar(ByVal popupMenuControl As PopupControlBase, ByVal dockArea As UltraToolbarsDockArea) As Size
            ' For example, a 150x40 dock area with a border of 1 gives 152x42, with the dock at
            ' (1,1). Adding a tearaway strip of 8 and padding of 2 gives 152x52, with the dock at
            ' (1,11).
            Dim controlSize As Size = dockArea.Size

            ' borders
            controlSize.Height += 2 * ToolbarsManager.Metrics.MenuBorderThickness
            controlSize.Width += 2 * ToolbarsManager.Metrics.MenuBorderThickness

            ' the tearaway handle
            If Me.AllowTearaway Then
                ' Add some padding around the tear away tool.
                controlSize.Height += ToolbarsManager.Metrics.TearawayStripHeight + ToolbarsManager.Metrics.PaddingAroundMenuitem

                popupMenuControl.Size = controlSize

                ' Also shift the element down and right as required by the padding.
                '
                dockArea.Location = New Point(ToolbarsManager.Metrics.MenuBorderThickness, _
                    ToolbarsManager.Metrics.TearawayStripHeight _
                    + ToolbarsManager.Metrics.PaddingAroundMenuitem _
                    + ToolbarsManager.Metrics.MenuBorderThickness)
            Else
                popupMenuControl.Size = controlSize

                ' Also shift the element down and right as required by the padding.
                '
                dockArea.Location = New Point(ToolbarsManager.Metrics.MenuBorderThickness, ToolbarsManager.Metrics.MenuBorderThickness)
            End If

            Return controlSize
        End Function

#End Region ' Methods

#Region "Constants"

        ''' <summary>
        ''' Width in pixels used to measure the popup toolbar before its floating size is known.
        ''' </summary>
        Friend Shared ReadOnly POPUP_TOOLBAR_DEFAULT_WIDTH As Integer = 150

#End Region 'Constants

    End Class

#End Region

#Region "PopupMenuSpecialItemUIElement class"

    ''' <summary>
    ''' A non-tool row in a popup menu. The base class has no image and never draws as active.
    ''' </summary>
    Public Class PopupMenuSpecialItemUIElement
        Inherits UIElement

#Region "Constructor"


        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

#End Region

#Region "Overriden properties"


        ''' <summary>
        ''' A border is drawn only while active. Office2000 uses the raised soft border; all other
        ''' styles use a solid one.
        ''' </summary>
        Public Overrides ReadOnly Property BorderStyle() As Infragistics.Win.UIElementBorderStyle
            Get
                ' no border if we are not drawing as active
                If Not Me.DrawAsActive Then
                    Return UIElementBorderStyle.None
                End If

                ' if we are Office2000, draw the raised 4-dots-at-corner border
                If Me.ToolbarsManager.Style = ToolbarStyle.Office2000 Then
                    Return UIElementBorderStyle.RaisedSoft
                Else ' otherwise, draw the solid border
                    Return UIElementBorderStyle.Solid
                End If
            End Get
        End Property

#End Region

#Region "InitAppearance and Draw Overrides"

        Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
            MyBase.DrawBackColor(drawParams)

            ' draw Office XP and higher
            If ToolbarsManager.IsXpOr2003OrVS2005Style Then
                ' draw the gradient background in a different way for Office XP+
                ' draw only when we do not draw as active
                If Not Me.DrawAsActive Then
                    ' draw as the image background & check area is designed (for Office XP+ )
                    ' compute the image areaRect
                    Dim rectImageArea As Rectangle = Me.GetImageAreaRectForOfficeXP()

                    Dim appearance As AppearanceData = New AppearanceData()
                    Dim flags As AppearancePropFlags = AppearancePropFlags.AllRender

                    ' in the below call, we must NOT consider the special state of DrawAsActive
                    ' so we do not call ToolbarsManager.ResolvePopupItemAppearance.
                    Me.MenuAgent.ResolveIconAreaAppearance(appearance, flags, False)

                    ' Limits the gradient to the icon column plus padding, so this row lines up
                    ' with the icon column of the regular items.
                    Dim rectElement As Rectangle = Me.Parent.RectInsideBorders
                    rectElement.Width = rectImageArea.Width + MenuAgent.Metrics.PaddingAroundMenuitem

                    ' The check column blend is used only when the check column and images are
                    ' both shown.
                    If Me.MenuAgent.ShowAddRemoveCheckColumn AndAlso Me.MenuAgent.ShowImages Then
                        drawParams.DrawBackColor(appearance, rectElement, rectImageArea, True, ToolbarsManager.CheckColumnGradientBlend)
                    Else
                        drawParams.DrawBackColor(appearance, rectElement, rectImageArea, True, ToolbarsManager.GradientBlend)
                    End If
                End If
            End If
        End Sub

        Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
            MyBase.DrawImageBackground(drawParams)

            ' draw Office XP and higher
            If ToolbarsManager.IsXpOr2003OrVS2005Style Then
                ' draw the image background in a different way for Office XP+
                ' draw only when we do not draw as active
                If Not Me.DrawAsActive Then
                    Dim appearance As New AppearanceData()
                    Dim flags As AppearancePropFlags = AppearancePropFlags.ImageBackgroundOrigin Or AppearancePropFlags.ImageBackgroundStyle Or AppearancePropFlags.ImageBackground Or AppearancePropFlags.ImageBackgroundAlpha

                    ' in the below call, we must NOT consider the special state of DrawAsActive
                    ' so we do not call ToolbarsManager.ResolvePopupItemAppearance.
                    Me.MenuAgent.ResolveIconAreaAppearance(appearance, flags, False)

                    ' Drawn only when the icon area defines a background image.
                    If Not appearance.ImageBackground Is Nothing Then
                        ' compute the image areaRect
                        Dim rectImageArea As Rectangle = Me.GetImageAreaRectForOfficeXP()

                        Dim rectElement As Rectangle = Me.Parent.RectInsideBorders
                        rectElement.Width = rectImageArea.Width + MenuAgent.Metrics.PaddingAroundMenuitem

                        DrawUtility.DrawImageBackground(drawParams.Graphics, appearance, ToolbarsManager.AlphaBlendMode, _
                            rectImageArea, PopupControl, rectElement, Nothing)
                    End If
                End If
            End If
        End Sub

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            ' Resolved against the agent's tearaway tool, which is the tool that owns this popup.
            ToolbarsManager.ResolvePopupItemAppearance(PopupControl.MenuAgent.TearawayTool, appearance, requestedProps, Me.DrawAsActive)
        End Sub

#End Region

#Region "Overriden Mouse Event Functions"

        Protected Overrides Sub OnMouseEnter()
            MyBase.OnMouseEnter()

            ' Close all open submenu tools and cancel any pending display of submenus.
            '
            Me.MenuAgent.CloseOpenSubmenuTools(Nothing, True)
            Me.MenuAgent.CancelPendingSubmenuDropDowns()
        End Sub

#End Region

#Region "Properties"

#Region "DrawAsActive property"

        Protected Friend Overridable ReadOnly Property DrawAsActive() As Boolean
            Get
                Return False
            End Get
        End Property

#End Region

#Region "MenuAgent Property"

        Friend ReadOnly Property MenuAgent() As MenuAgentBase
            Get
                Return Me.PopupControl.MenuAgent
            End Get
        End Property

#End Region

#Region "PopupControl Property"

        Friend ReadOnly Property PopupControl() As PopupControlBase
            Get
                Return CType(Me.Control, PopupControlBase)
            End Get
        End Property

#End Region

#Region "ToolbarsManager Property"

        Friend ReadOnly Property ToolbarsManager() As UltraToolbarsManager
            Get
                Return Me.PopupControl.ToolbarsManager
            End Get
        End Property

#End Region

#End Region

#Region "Methods"

#Region "GetImageElement Method"

        Protected Friend Overridable Function GetImageElement(ByVal oldElements As UIElementsCollection, ByVal rectParent As Rectangle) As ImageUIElementBase
            Return Nothing ' do nothing in the base class
        End Function

#End Region

#Region "GetImageAreaRectForOfficeXP method"

        ''' <summary>
        ''' For example, a 16-pixel image with side padding 3 and item padding 2 gives 16 + 6 + 2 =
        ''' 24. An 18-pixel check column adds 19, making 43, and XP-family styles add 1 more for 44.
        ''' The height grows to at least the check mark height.
        ''' </summary>
        Private Function GetImageAreaRectForOfficeXP() As Rectangle
            Dim imageSize As Integer = MenuAgent.ImageSize.Width

            Dim imageAreaRect As Rectangle = Me.RectInsideBorders

            ' We will paint only the imageareawidth
            imageAreaRect.Width = imageSize + 2 * MenuAgent.Metrics.MenuitemImagePaddingLeftRight + MenuAgent.Metrics.PaddingAroundMenuitem

            If MenuAgent.ShowAddRemoveCheckColumn Then
                ' use the cached CheckMarkElementSize of the toolbars manager
                Dim checkMarkElementSize As Size = ToolbarsManager.CheckMarkElementSize

                imageAreaRect.Width += checkMarkElementSize.Width + 1
                ' The check mark area is an empty column separated from the Image Area
                ' by a vertical line (which is 1 pixel wide as well).
                ' Increase the width by 1 for that in this case.
                '
                If ToolbarsManager.IsXpOr2003OrVS2005Style Then
                    imageAreaRect.Width += 1
                End If

                imageAreaRect.Height = Math.Max(imageAreaRect.Height, checkMarkElementSize.Height)
            End If

            Return imageAreaRect
        End Function

#End Region

#Region "PositionChildElements Method"

        ''' <summary>
        ''' Rebuilds the child list on every layout. The old elements are passed along so
        ''' GetImageElement can reuse its element.
        ''' </summary>
        Protected Overrides Sub PositionChildElements()
            Dim oldElements As UIElementsCollection = Me.ChildElements
            Me.childElementsCollection = Nothing
            Me.ChildElements.Add(Me.GetImageElement(oldElements, Me.RectInsideBorders))
        End Sub

#End Region

#End Region

    End Class

#End Region

#Region "ChevronItemUIElement Class"

    ''' <summary>
    ''' The chevron row expands a shortened menu to the full menu, either on click or after a short
    ''' hover delay.
    ''' </summary>
    Public Class PopupMenuChevronItemUIElement
        Inherits PopupMenuSpecialItemUIElement

#Region "Variables"

        ''' <summary>
        ''' While the mouse is inside, DrawAsActive returns true.
        ''' </summary>
        Private mouseInElement As Boolean = False
        Private leftButtonDown As Boolean = False

#End Region

#Region "Constructor"

        Friend Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

#End Region

#Region "Overridden CONSTANTS and Properties"

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            MyBase.InitAppearance(appearance, requestedProps)
        End Sub

#End Region

#Region "Overridden Mouse and Click functions"

        Protected Overrides Sub OnClick()
            ' the button must be pressed in order to fire a click event
            ' (ie: we get a click when the mouse goes down on one element,
            ' than slides over a second element and goes up... this would normally be treated
            ' as a click on the second element since get MouseUp... 
            ' furthermore we don't process single clicks on the title area of popups)
            If Not Me.leftButtonDown Then
                Return
            End If

            MyBase.OnClick()

            ' show the full menu
            Me.MenuAgent.ShowFullMenu(0)
        End Sub

        Protected Overrides Function OnMouseDown(ByVal e As MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            ' Records whether the left button was among those pressed, so OnClick can ignore
            ' presses that began elsewhere.
            Me.leftButtonDown = (e.Button And MouseButtons.Left) = MouseButtons.Left

            Return False
        End Function

        Protected Overrides Sub OnMouseEnter()
            MyBase.OnMouseEnter()

            ' set this flag to draw as active
            Me.mouseInElement = True

            ' schedule a repaint message now since the DrawAsActive property depends on mouseInElement variable
            Me.DirtyChildElements()

            ' reset this flag since the mouse is free to leave one object and enter another
            Me.MenuAgent.MenuItemsActivated = False

            ' shedule a full menu display with the shortest delay
            Me.MenuAgent.ShowFullMenu(Me.MenuAgent.ShowFullMenuDelayShort)
        End Sub

        Protected Overrides Sub OnMouseLeave()
            MyBase.OnMouseLeave()

            ' reset this flag to draw as inactive
            Me.mouseInElement = False

            ' schedule a repaint message now since the DrawAsActive property depends on mouseInElement variable
            Me.DirtyChildElements()
            ' Cancels the scheduled full display. DrawAsActive can still be true if the timer has
            ' already expired.
            Me.MenuAgent.CancelPendingFullMenuDisplay()
        End Sub

#End Region

#Region "Overridden Methods"

        Protected Friend Overrides Function GetImageElement(ByVal oldElements As Infragistics.Win.UIElementsCollection, ByVal rectParent As System.Drawing.Rectangle) As ImageUIElementBase
            ' Reuses an existing chevron element and refreshes its image, so a change of colour
            ' scheme takes effect. The 2003 image is used when MSColors is set; otherwise the
            ' plain chevron bitmap is used.
            Dim chevronElement As ChevronUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(ChevronUIElement), True), ChevronUIElement)

            ' get the chevron element
            If ToolbarsManager.MSColors IsNot Nothing Then
                If chevronElement Is Nothing Then
                    chevronElement = New ChevronUIElement(Me, ToolbarsManager.MenuExpandButton2003)
                Else
                    chevronElement.Image = ToolbarsManager.MenuExpandButton2003
                End If
            Else
                If chevronElement Is Nothing Then
                    chevronElement = New ChevronUIElement(Me, ToolbarsManager.GetChevronBitmap(False, False))
                Else
                    chevronElement.Image = ToolbarsManager.GetChevronBitmap(False, False)
                End If
            End If

            ' position the chevron
            Dim rectChevron As Rectangle = rectParent
            ' center it along the x axis
            rectChevron.X += (rectChevron.Width - chevronElement.Image.Size.Width) \ 2
            rectChevron.Width = chevronElement.Image.Size.Width
            ' center it along the y axis
            rectChevron.Y += (rectChevron.Height - chevronElement.Image.Size.Height) \ 2
            rectChevron.Height = chevronElement.Image.Size.Height
            chevronElement.Rect = rectChevron

            ' return the positioned chevron element
            Return chevronElement
        End Function

#End Region

#Region "Overridden Properties"

        Protected Friend Overrides ReadOnly Property DrawAsActive() As Boolean
            Get
                ' Also draws as active once the full-menu timer has expired, even with the mouse
                ' outside.
                Return Me.mouseInElement OrElse Me.MenuAgent.IsShowFullMenuTimerExpired
            End Get
        End Property

#End Region

#Region "Overridden Methods"

        Protected Overrides Sub PositionChildElements()
            MyBase.PositionChildElements()
        End Sub

#End Region

    End Class

#End Region

#Region "PopupMenuControlTrusted Class"

    ''' <summary>
    '''   The trusted version of <see cref="PopupMenuControl"/> class.
    ''' </summary>
    Public Class PopupMenuControlTrusted
        Inherits PopupMenuControl

#Region "Constructor"

        Friend Sub New(ByVal menuAgent As MenuAgentBase, ByVal dockArea As UltraToolbarsDockArea)
            MyBase.New(menuAgent, dockArea)
        End Sub

#End Region

#Region "ProcessDialogKey Method"

        Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
            ' evaluate the key without its modifiers
            Dim excludedModifierKey As Keys = keyData And Not (Keys.Control Or Keys.Shift Or Keys.Alt)

            Select Case excludedModifierKey
                Case Keys.Escape
                    ' Escape while the menu is closed falls through to the base.
                    If MyBase.MenuAgent.IsOpen Then
                        Return MyBase.MenuAgent.ToolbarsManager.ProcessEscapeKey(False)
                    End If

                Case Keys.Enter, Keys.Left, Keys.Up, Keys.Right, Keys.Down
                    ' Navigation keys always return the manager's result and never reach the base.
                    Return MyBase.MenuAgent.ToolbarsManager.ProcessNavigationKey(excludedModifierKey, False)
            End Select

            Return MyBase.ProcessDialogKey(keyData)
        End Function

#End Region

    End Class

#End Region

End Namespace
