Imports AccessibleObject = System.Windows.Forms.AccessibleObject
Imports Border3DSide = System.Windows.Forms.Border3DSide

Namespace Infragistics.Win.UltraWinToolbars

    Public Class PopupMenuItemUIElement
        Inherits UIElement
        Implements IPopupElement
		Implements IProvideToolElementResizeInfo

#Region "Constructor"
        Friend Sub New(ByVal parent As UIElement, ByVal item As MenuItemBase)
            MyBase.New(parent)
            Me.PrimaryContext = item
        End Sub
#End Region

#Region "Properties"

        Private lastClickProcessedTime As DateTime = DateTime.MinValue
        Private mouseDownSinceLastClick As Boolean = False


#Region "AccessibilityInstance"

        Public Overrides ReadOnly Property AccessibilityInstance() As AccessibleObject

            Get
                If Me.MenuItem Is Nothing Then
                    Return Nothing
                End If

                Return Me.MenuItem.AccessibilityObject
            End Get

        End Property

#End Region

#Region "BorderSides"

        Public Overrides ReadOnly Property BorderSides() As Border3DSide
            Get
                ' if this item is being customized, draw all borders
                If Me.MenuItem.IsBeingCustomized Then
                    Return Border3DSide.All
                Else
                    ' if the menu item was recently used, don't draw borders
                    If Me.MenuItem.RecentlyUsed OrElse Me.ToolbarsManager.AlwaysShowFullMenus OrElse Me.ToolbarsManager.Style <> ToolbarStyle.Office2000 Then
                        ' if this item is active or affine style, then draw a border around it
                        If Me.MenuItem.DrawAsActive AndAlso Me.ToolbarsManager.IsXpOr2003OrVS2005Style Then
                            Return Border3DSide.All
                        End If
                    Else

                        Dim sides As Border3DSide = 0

                        ' Draw the borders adjacent to recently used items.
                        If Me.IsAdjacentToolRecentlyUsed(True) Then
                            sides = sides Or Border3DSide.Top
                        End If

                        If Me.IsAdjacentToolRecentlyUsed(False) Then
                            sides = sides Or Border3DSide.Bottom
                        End If

                        Return sides
                    End If
                End If

                ' Every other case gets no borders.
                Return CType(0, Border3DSide)
            End Get

        End Property

#End Region

#Region "BorderStyle"

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                ' Make sure this follows the BorderSides logic.

                ' if this item is active or affine style, then draw a border around it
                If Me.MenuItem.DrawAsActive Then
                    If Me.ToolbarsManager.IsXpOr2003OrVS2005Style Then
                        Return UIElementBorderStyle.Solid
                    Else
                        Return UIElementBorderStyle.None
                    End If
                Else

                    ' if the menu item was recently used or the recently 
                    ' used menus should not be shown don't draw a border
                    If Not Me.MenuItem.RecentlyUsed AndAlso Me.ToolbarsManager.Style = ToolbarStyle.Office2000 Then
                        ' In the Office2000 style, an inactive item that was not recently used
                        ' gets the inset look.
                        Return UIElementBorderStyle.InsetSoft
                    End If

                End If

                Return UIElementBorderStyle.None

            End Get
        End Property

#End Region

#Region "Cursor"

        Public Overrides ReadOnly Property Cursor() As System.Windows.Forms.Cursor
            Get
                Dim elementControl As System.Windows.Forms.Control = MyBase.Control

                ' Enable the resizing of menu items at runtime.
                ' 
                If Me.ToolbarsManager.Customizing AndAlso Not elementControl Is Nothing AndAlso _
                    Not elementControl.IsDisposed AndAlso Not elementControl.Disposing AndAlso _
                    Me.PointInAdjustableArea(elementControl.PointToClient(System.Windows.Forms.Cursor.Position)) Then
                    Return Me.ToolbarsManager.CustomizeToolResizeCursorEW
                Else
                    Return MyBase.Cursor
                End If
            End Get
        End Property

#End Region

#End Region

#Region "Methods"

#Region "DrawBackColor"

        Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
            MyBase.DrawBackColor(drawParams)

            If Me.ToolbarsManager.IsXpOr2003OrVS2005Style AndAlso Not Me.MenuItem.DrawAsActive Then
                If Me.MenuAgent.ShowImages OrElse Me.MenuAgent.ShowAddRemoveCheckColumn Then

                    ' Resolve the backcolor to render in the image area.
                    ' 
                    Dim imageAreaRect As Rectangle = GetImageAreaRectForOfficeXP()


                    ' The recently used look applies only when the item was not recently used and
                    ' full menus are not forced.
                    Dim considerRecentlyUsed As Boolean = Not Me.MenuItem.RecentlyUsed AndAlso Not Me.ToolbarsManager.AlwaysShowFullMenus

                    Dim imageAreaAppearance As New AppearanceData()
                    Dim imageAreaPropFlags As AppearancePropFlags = AppearancePropFlags.AllRender
                    Me.MenuAgent.ResolveIconAreaAppearance(imageAreaAppearance, imageAreaPropFlags, considerRecentlyUsed)

                    ' The fill rect takes the parent's height, so a gradient spans the whole image
                    ' column and is not restarted for each item, while the clip keeps painting
                    ' inside this item's image area.
                    Dim fillRect As Rectangle = Me.Parent.RectInsideBorders
                    fillRect.Width = imageAreaRect.Width + Me.MenuAgent.Metrics.PaddingAroundMenuitem

                    If Me.MenuAgent.ShowAddRemoveCheckColumn AndAlso _
                        Me.MenuAgent.ShowImages Then
                        drawParams.DrawBackColor(imageAreaAppearance, fillRect, imageAreaRect, True, Me.ToolbarsManager.CheckColumnGradientBlend)
                    Else
                        drawParams.DrawBackColor(imageAreaAppearance, fillRect, imageAreaRect, True, Me.ToolbarsManager.GradientBlend)
                    End If

                End If
            End If

            ' if we're drawing in this style fill the background behind the images
            '
            If Me.ToolbarsManager.IsXpOr2003OrVS2005Style AndAlso Me.MenuItem.DrawAsPressed AndAlso _
                Not Me.MenuItem.DrawStateUsingCheckmark Then

                Dim imageAndTextUIElementEx As UIElement = Nothing
                ' The lookup passes False here, unlike the True used in PositionChildElements.
                imageAndTextUIElementEx = UIElement.ExtractExistingElement(Me.ChildElements, GetType(ImageAndTextUIElementEx), False)

                If Not imageAndTextUIElementEx Is Nothing Then

                    ' Call ResolveMenuItemCheckMarkAppearance to resolve the appearance.
                    ' 

                    Dim appear As New AppearanceData()
                    Dim appearFlags As AppearancePropFlags = AppearancePropFlags.AllRender
                    Me.ToolbarsManager.ResolveMenuItemCheckMarkAppearance(Me.MenuItem.Tool.OwningMenuInternal, appear, appearFlags, Me.MenuItem.DrawAsActive)

                    Dim elementRect As Rectangle = imageAndTextUIElementEx.Rect
                    Dim invalidRect As Rectangle = drawParams.InvalidRect
                    ' Painting is limited to the part of the image element that needs redrawing.
                    invalidRect.Intersect(elementRect)

                    If Me.MenuAgent.ShowAddRemoveCheckColumn AndAlso _
                        Me.MenuAgent.ShowImages Then
                        ' we should show check column (an image column), and a repeating pattern for that 
                        drawParams.DrawBackColor(appear, elementRect, invalidRect, True, Me.ToolbarsManager.CheckColumnGradientBlend)
                    Else
                        ' we should not show the check column
                        drawParams.DrawBackColor(appear, elementRect, invalidRect, True, Me.ToolbarsManager.GradientBlend)
                    End If
                End If
            End If

            If Me.ToolbarsManager.Style = ToolbarStyle.Office2000 AndAlso Me.MenuItem.DrawAsActive Then

                If Me.MenuAgent.ShowImages OrElse Me.MenuAgent.ShowAddRemoveCheckColumn Then
                    Dim appearance As New AppearanceData()
                    Dim requestedProps As AppearancePropFlags = AppearancePropFlags.BackColor Or AppearancePropFlags.ForeColor Or AppearancePropFlags.Image Or AppearancePropFlags.BackColor2 Or AppearancePropFlags.BackGradientStyle Or AppearancePropFlags.BackHatchStyle
                    Me.MenuItem.ResolveAppearance(appearance, requestedProps, False)

                    Dim drawImageBackground As Boolean = False
                    If Me.MenuItem.DisplayImage AndAlso Not appearance.Image Is Nothing Then

                        Dim img As Image = appearance.GetImage(Me.MenuItem.ImageList)
                        If Not img Is Nothing Then
                            drawImageBackground = True
                        End If
                    End If

                    If drawImageBackground OrElse Me.MenuAgent.ShowAddRemoveCheckColumn Then

                        Dim fillRect As Rectangle = Me.RectInsideBorders
                        If drawImageBackground Then
                            ' The extra 2 pixels leave room for that border.
                            fillRect.Width = Me.MenuItem.GetImageRect(Me).Width + 2
                        Else
                            fillRect.Width = Me.ToolbarsManager.CheckMarkElementSize.Width + 2
                        End If

                        Dim clipRect As Rectangle = fillRect
                        ' clip with a 1 pixel border to show a border around the image column
                        clipRect.Inflate(1, 1)
                        drawParams.DrawBackColor(appearance, fillRect, clipRect, True)
                    End If
                End If
            End If
        End Sub

#End Region

#Region "DrawForeground"

        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            MyBase.DrawForeground(drawParams)

            If Me.ToolbarsManager.ShouldDisplayInsertionPoint(Me.MenuItem.Tool, Me) Then
                UltraToolbarsManager.DrawToolDragInsertionPoint(False, Me.ToolbarsManager.DrawInsertionPointAtFarEnd, _
                    Me, drawParams)
            End If

        End Sub

#End Region

#Region "DrawImageBackground"

        Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
            MyBase.DrawImageBackground(drawParams)

            ' if we're drawing in this style fill the background behind the images
            Dim drawCheckBackground As Boolean = Me.ToolbarsManager.IsXpOr2003OrVS2005Style AndAlso Not Me.MenuItem.DrawAsActive
            If drawCheckBackground Then
                If Me.MenuAgent.ShowImages OrElse Me.MenuAgent.ShowAddRemoveCheckColumn Then

                    Dim appearance As New AppearanceData()
                    Dim resolveProps As New AppearancePropFlags()
                    resolveProps = AppearancePropFlags.ImageBackgroundOrigin Or AppearancePropFlags.ImageBackgroundStyle Or _
                        AppearancePropFlags.ImageBackground Or AppearancePropFlags.ImageBackgroundAlpha

                    ' Use the ResolveIconAreaAppearance to resolve the appearance. We will use the
                    ' ImageBackground for this call
                    Me.MenuAgent.ResolveIconAreaAppearance(appearance, resolveProps, False)

                    ' Drawing happens only when an image background is resolved.
                    If Not appearance.ImageBackground Is Nothing Then

                        Dim imageAreaRect As Rectangle = Me.GetImageAreaRectForOfficeXP()

                        ' The call to GetImageAreaRectForOfficeXP() resets the width of the rect,
                        ' so clip to the image column of the parent.
                        '
                        Dim clipRect As Rectangle = Me.Parent.RectInsideBorders
                        clipRect.Width = imageAreaRect.Width + Me.MenuAgent.Metrics.PaddingAroundMenuitem

                        DrawUtility.DrawImageBackground(drawParams.Graphics, appearance, _
                            Me.ToolbarsManager.AlphaBlendMode, imageAreaRect, Me.PopupControl, clipRect, Nothing)

                    End If

                End If

            End If

        End Sub

#End Region

#Region "GetContext"

        Public Overrides Function GetContext(ByVal type As System.Type, _
            ByVal checkParentElementContexts As Boolean) As Object

            ' Requests for ToolBase or any subclass get the item's tool. If there is no tool, the
            ' base lookup runs.
            If Not type Is Nothing AndAlso _
                (type Is GetType(ToolBase) OrElse type.IsSubclassOf(GetType(ToolBase))) Then

                If Not Me.MenuItem.Tool Is Nothing Then
                    Return Me.MenuItem.Tool
                End If

            End If

            Return MyBase.GetContext(type, checkParentElementContexts)
        End Function

#End Region

#Region "InitAppearance"

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Me.MenuItem.ResolveAppearance(appearance, requestedProps, Me.MenuItem.DrawAsActive)
        End Sub

#End Region


#Region "IsAccessibleElement"

        Public Overrides ReadOnly Property IsAccessibleElement() As Boolean
            Get
                ' An element with no menu item reports that it is not accessible.
                Return Not Me.AccessibilityInstance Is Nothing
            End Get
        End Property

#End Region

#Region "OnClick"

        Protected Overrides Sub OnClick()
            Me.DoClickProcessing(Nothing)
        End Sub

#End Region

#Region "OnDoubleClick"
        Protected Overrides Sub OnDoubleClick(ByVal adjustableArea As Boolean)
            ' A double click runs the same click processing as a single click, so it is subject to
            ' the same mouse down and timing checks.
            Me.OnClick()
        End Sub
#End Region

#Region "OnAfterDraw"

        Protected Overrides Sub OnAfterDraw(ByRef drawParams As UIElementDrawParams)
            ' if menu item is being customized, show selection 
            If Me.MenuItem.IsBeingCustomized Then
                Me.ToolbarsManager.DrawToolSelectionRect(Me, drawParams, Me.MenuItem.Tool)
            End If

            ' if we are dragging, display the drop indicator here
            If Me.ToolbarsManager.ShouldDisplayInsertionPoint(Me.MenuItem.Tool, Me) Then
                UltraToolbarsManager.DrawToolDragInsertionPoint(False, Me.ToolbarsManager.DrawInsertionPointAtFarEnd, _
                    Me, drawParams)
            End If

        End Sub

#End Region

#Region "OnMouseDown"

        Protected Overrides Function OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            ' This is set on every mouse down and is true only when the left button is involved.
            ' DoClickProcessing needs it before it processes a click.
            Me.ToolbarsManager.LeftButtonDownOnMenuItem = ((e.Button And MouseButtons.Left) = MouseButtons.Left)
            Me.mouseDownSinceLastClick = True

            ' If we are in the customize mode then return and don't bring up submenus or close them up.
            If Me.ToolbarsManager.Customizing Then
                ' In customize mode the base handler is skipped and no submenu is opened or
                ' closed.
                Return True
            End If

            ' Verify that tool being edited is not the popup itself
            If Not Me.ToolbarsManager.ToolBeingEdited Is Nothing AndAlso _
                Me.ToolbarsManager.ToolBeingEdited IsNot Me.MenuItem.Tool AndAlso _
                Me.ToolbarsManager.ToolBeingEdited.OwnerIsMenuInternal AndAlso _
                Me.ToolbarsManager.ToolBeingEdited.OwningMenuInternal Is Me.MenuAgent.PopupTool Then

                ' Another tool in this popup that is being edited is taken out of edit mode before
                ' this item is activated.
                Me.ToolbarsManager.ForceExitEditMode()

                ' Activate the menu item so it draws like selected.
                '
                If Not Me.MenuItem.DrawAsActive Then
                    Me.MenuItem.Activate()

                    ' Dirty the child elements of the popup control element so that
                    ' the scroll range in the popup menu gets recalculated after
                    ' closing up the inplace editor.
                    '
                    Dim agentPopupControl As PopupControlBase = Me.MenuAgent.PopupControl
                    If Not agentPopupControl Is Nothing AndAlso Not agentPopupControl.ControlElement Is Nothing Then
                        ' Once the editor closes, the popup's scroll range has to be recalculated.
                        agentPopupControl.ControlElement.DirtyChildElements()
                    End If
                End If

            End If

            Dim ret As Boolean = MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)

            ' Bring up the popup only if the left mouse is clicked.
            ' 
            If MouseButtons.Left = e.Button AndAlso Me.MenuItem.IsPopup Then

                ' Activation may not take effect, so DrawAsActive is checked again before dropping
                ' the submenu down.
                If Not Me.MenuItem.DrawAsActive Then
                    Me.MenuItem.Activate()
                End If

                If Me.MenuItem.DrawAsActive Then
                    ' Clear all the pending close requests first.
                    '
                    Me.ToolbarsManager.DropdownCloseupManager.ClearPendingRequests()

                    Me.MenuAgent.CancelPendingSubmenuDropDowns()
                    Me.MenuAgent.CancelPendingFullMenuDisplay()

                    ' Since this is where the popup should get preserved, explicitly pass
                    ' in the closeIfAlreadyOpen of false.
                    '
                    Me.DropdownPopupItem(False, False)
                End If
            End If

            Return ret
        End Function

#End Region
        
#Region "OnMouseEnter"

        Protected Overrides Sub OnMouseEnter()
            ' If we are in the customize mode then return and don't bring up submenus or close them up.
            If Me.ToolbarsManager.Customizing Then
                ' The base handler is skipped too, so in customize mode hovering has no effect.
                Return
            End If

            MyBase.OnMouseEnter()

            ' Verify that tool being edited is not the popup itself
            If Not Me.ToolbarsManager.ToolBeingEdited Is Nothing AndAlso _
                Me.ToolbarsManager.ToolBeingEdited.OwnerIsMenuInternal AndAlso _
                Me.ToolbarsManager.ToolBeingEdited.OwningMenuInternal Is Me.MenuAgent.PopupTool Then
                ' While a tool of this popup is being edited, hovering does not change the active
                ' item.
                Return
            End If

            Me.MenuItem.Activate()
            ' Nothing else runs unless activation took effect.
            If Not Me.MenuItem.DrawAsActive Then
                Return
            End If

            Me.DirtyChildElements()

            Me.Parent.Invalidate()

            Me.MenuAgent.CloseOpenSubmenuTools(Me.MenuItem, True)

            ' Cancel any pending drop down in the popup so the menu item
            ' doesn't pop up the drop down (cascaded menu) if the mouse
            ' had entered it before and then moved away before the delay
            ' timer ticked.
            '
            Me.MenuAgent.CancelPendingSubmenuDropDowns()

            ' Cancel any closeup requests
            '
            Me.ToolbarsManager.DropdownCloseupManager.CancelPendingCloseup(Me.MenuAgent)

            ' Cancel any pending drop down operations in the parent popup that was
            ' initiated by this popup.
            '
            If Not Me.MenuAgent.PopupTool Is Nothing AndAlso Me.MenuAgent.PopupTool.OwnerIsMenuInternal Then
                ' Cancelling the parent popup's pending drop-downs stops it from opening another
                ' submenu over this one.
                Me.MenuAgent.PopupTool.OwningMenuInternal.MenuAgent.CancelPendingSubmenuDropDowns()
            End If

            ' Until the full menu timer has expired, each hover restarts it with the long delay.
            If Not Me.MenuAgent.IsShowFullMenuTimerExpired Then
                Me.MenuAgent.CancelPendingFullMenuDisplay()

                Me.MenuAgent.ShowFullMenu(Me.MenuAgent.ShowFullMenuDelayLong)
            End If

            If Me.MenuItem.Enabled AndAlso Me.MenuItem.IsPopup Then

                ' Cancel any closeup requests
                '
                If Me.MenuItem.Tool.PopupTool.IsMenuAgentCreated Then
                    Me.ToolbarsManager.DropdownCloseupManager.CancelPendingCloseup(Me.MenuItem.Tool.PopupTool.MenuAgent)
                End If

                Me.MenuAgent.CancelPendingFullMenuDisplay()

                ' If the user moves the mouse over a menu item with popup,
                ' we should initiate the drop down.
                ' 
                Me.DropdownPopupItem(True, False)

            End If

        End Sub

#End Region

#Region "OnMouseLeave"

        Protected Overrides Sub OnMouseLeave()
            ' If we are in the customize mode then return and don't undraw the menu items when mouse leaves.
            If Me.ToolbarsManager Is Nothing OrElse Me.ToolbarsManager.Customizing Then
                Return
            End If

            MyBase.OnMouseLeave()

            ' The item is deactivated only while its menu is open.
            If Me.MenuAgent.IsOpen Then
                Me.MenuItem.Deactivate()

                ' mark our child elements dirty so they get recreated
                Me.DirtyChildElements()
            End If
        End Sub

#End Region

#Region "OnMouseUp"

        Protected Overrides Function OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean

            ' A mouse up outside the item goes to the base handler only and is never treated as a
            ' click.
            If Not Me.Rect.Contains(New Point(e.X, e.Y)) Then
                Return MyBase.OnMouseUp(e)
            End If

            Return Me.DoClickProcessing(e)
        End Function

#End Region

#Region "PointInAdjustableArea"

        Public Overrides Function PointInAdjustableArea(ByVal point As System.Drawing.Point) As Boolean

            ' Resizing is allowed only on the left and right edges, only while the item is being
            ' customized and only if its tool allows its width to be set.
            Return _
                Not Me.MenuItem.Tool Is Nothing AndAlso _
                Me.MenuItem.Tool.CanSetToolWidth AndAlso _
                Me.MenuItem.IsBeingCustomized AndAlso _
                UltraToolbarsManager.PointInToolResizeArea(ToolResizeEdges.Left Or ToolResizeEdges.Right, Me.Rect, point)

        End Function

#End Region

#Region "ShowDropdown"

        Private Sub ShowDropdown( ByVal delay As Boolean ) Implements IPopupElement.ShowDropdown
            If Me.MenuItem.IsPopup Then
                Me.DropdownPopupItem(delay, True)
            End If
        End Sub

#End Region

#End Region

#Region "Private/Hidden Methods and Properties"

#Region "MenuItem"

        Friend ReadOnly Property MenuItem() As MenuItemBase
            Get
                ' This is Nothing if PrimaryContext is not a MenuItemBase.
                Return TryCast(Me.PrimaryContext, MenuItemBase)
            End Get
        End Property

#End Region

#Region "MenuAgent"

        Friend ReadOnly Property MenuAgent() As MenuAgentBase
            Get
                Return PopupControl.MenuAgent
            End Get
        End Property

#End Region

#Region "PopupControl"

        Friend ReadOnly Property PopupControl() As PopupControlBase
            Get
                ' DirectCast throws if the element's control is not a PopupControlBase. MenuAgent
                ' and ToolbarsManager both depend on this.
                Return DirectCast(Me.Control, PopupControlBase)
            End Get
        End Property

#End Region

#Region "ToolbarsManager"

        Friend ReadOnly Property ToolbarsManager() As UltraToolbarsManager
            Get
                Return Me.PopupControl.ToolbarsManager
            End Get
        End Property

#End Region


#Region "Methods"

#Region "InitializeElement"

        Friend Sub InitializeElement(ByVal item As MenuItemBase)
            ' This points the element at another item without creating a new one.
            Me.PrimaryContext = item
        End Sub

#End Region


#Region "IsAdjacentToolRecentlyUsed"

        Private Function IsAdjacentToolRecentlyUsed(ByVal searchBackwards As Boolean) As Boolean
            ' For the first item, for an item with no parent collection, and for the last item
            ' searched forwards, this returns True.
            Dim index As Integer = Me.MenuItem.Index

            ' If this is the first item in the menu, then don't bother checking adjacent items.
            If index = 0 Then
                Return True
            End If

            Dim items As MenuItemsCollection = Me.MenuItem.ParentCollection

            If items Is Nothing Then
                Return True
            End If

            If searchBackwards Then
                If index > 0 Then
                    Return items(index - 1).RecentlyUsed
                End If
            Else
                If index < (items.Count - 1) Then
                    Return items(index + 1).RecentlyUsed
                End If
            End If

            ' If we didn't find an adjacent item, then assume that
            ' changing the border to 3D would look fine.
            Return True
        End Function

#End Region

#Region "DoClickProcessing"

        Private Function DoClickProcessing(ByVal e As MouseEventArgs) As Boolean
            Dim ret As Boolean = False

            ' Keep track of the lastClickProcessedTime and compare it to the current time and make sure
            ' that time between the last click processing and this click processing is greater than the
            ' system's double click interval. This is to fix the problem when the system is kind of hung
            ' because screen doesn't get an event for the up button. When you then click the mouse, it
            ' goes to explorer which ends up talking to the toolbars and brings up the popup menus out
            ' of the blue.
            '
            Dim clickStartTime As DateTime = DateTime.Now
            Dim lastClickProcessedTimeBackup As DateTime = Me.lastClickProcessedTime

            ' If there was no left button down on this item, then don't process the click.
            If Not Me.ToolbarsManager.LeftButtonDownOnMenuItem Then
                Return ret
            End If

            Me.ToolbarsManager.LeftButtonDownOnMenuItem = False

            Try

                ' If there was no mouse down on this tool since the last time, this click is
                ' ignored if double click time hasn't elapsed since the last click time.
                If Not Me.mouseDownSinceLastClick AndAlso _
                    clickStartTime.Subtract(lastClickProcessedTimeBackup).TotalMilliseconds < System.Windows.Forms.SystemInformation.DoubleClickTime Then
                    Return ret
                End If

                ' If we are in the customize mode then don't process the click message.
                If Me.ToolbarsManager.Customizing Then
                    Return ret
                End If

                ' if this item is disabled don't do anything
                If Not Me.MenuItem.Enabled Then
                    Return ret
                End If

                If Not Me.MenuItem.Editor Is Nothing Then
                    ' Edit mode may not be entered, so the flag is read back before the editor
                    ' gets focus. Editor items return without raising the item's click.
                    Me.MenuItem.IsInEditMode = True

                    If Me.MenuItem.IsInEditMode Then
                        Me.MenuItem.Editor.Focus()
                    End If

                    Return ret
                End If

                ' A mouse up passes its event args to the base, and OnClick passes Nothing so the
                ' base OnClick runs instead.
                If Not e Is Nothing Then
                    ret = MyBase.OnMouseUp(e)
                Else
                    MyBase.OnClick()
                End If

                ' Increment the click count.
                '
                Me.MenuItem.IncrementClickCount()

                ' If the menu item is not activated, then activate it.
                '
                If Not Me.MenuItem.DrawAsActive Then
                    Me.MenuItem.Activate()
                End If

                If Me.MenuItem.DrawAsActive Then
                    If Me.MenuAgent.ShowAddRemoveCheckColumn Then
                        ' With the add/remove check column the popups stay open and the children
                        ' are rebuilt so the checkmark reflects the new state. Popup items also
                        ' keep their menus open.
                        Me.DirtyChildElements(True)
                    ElseIf Not Me.MenuItem.IsPopup Then
                        ' Rather than closing up all the popups if the clicked tool is a popup
                        ' tool, preserve the popups so that the user is able to add/remove or
                        ' check/uncheck menu tools in case the popup menu is doubling as a shortcut
                        ' menu.
                        ' 
                        Me.ToolbarsManager.PopupManager.CloseAllPopups()
                    End If

                    ' By this point any popups have already been closed, so the item's click runs
                    ' with the menus closed.
                    Me.MenuItem.OnClick()

                    ' If no popup is left open, release the toolbar capture.
                    '
                    If Me.ToolbarsManager.CurrentPopupControl Is Nothing Then
                        Me.ToolbarsManager.InternalSetActiveTool(Nothing, False, True)
                        Me.ToolbarsManager.AllowToolbarCaptureRelease = True
                        Me.ToolbarsManager.ToolbarWithCapture = Nothing
                    End If
                End If

            Finally
                ' This runs on every exit from the Try, including the early returns, so each
                ' attempt restarts the interval and uses up the mouse down.
                Me.lastClickProcessedTime = DateTime.Now
                Me.mouseDownSinceLastClick = False
            End Try

            Return ret
        End Function

#End Region

#Region "DropdownPopupItem"

        Private Sub DropdownPopupItem(ByVal delay As Boolean, ByVal closeIfAlreadyOpen As Boolean)

            If Not Me.MenuItem.IsPopup Then
                Return
            End If

            ' Get the popup control from the MenuAgent. This will create the menu agent if 
            ' its not been created already.
            '
            Dim agentPopupControl As System.Windows.Forms.Control = Me.MenuAgent.PopupControl
            ' PointToScreen and RectangleToScreen need both controls to be live.
            If Not agentPopupControl Is Nothing AndAlso Not agentPopupControl.IsDisposed AndAlso Not agentPopupControl.Disposing Then
                Dim parentControl As System.Windows.Forms.Control = Me.Control
                If Not parentControl Is Nothing AndAlso Not parentControl.IsDisposed AndAlso Not parentControl.Disposing Then
                    ' Right-aligned menus open to the left and are aligned by their right edge.
                    Dim showMenuOnLeft As Boolean = Me.ToolbarsManager.RightAlignedMenusResolved
                    ' Positioning of the cascading menus and the popup menus is different depending upon the style to
                    ' mimic that of the style.
                    '
                    Me.MenuItem.DropDown(agentPopupControl, parentControl.PointToScreen(Me.GetMenuDropDownPoint()), parentControl.RectangleToScreen(Me.GetMenuDropDownExclusionRect()), _
                        If(showMenuOnLeft, DropDownPosition.AlignRight, DropDownPosition.AlignLeft), delay, closeIfAlreadyOpen, _
                        showMenuOnLeft, Not Me.ToolbarsManager.Customizing)
                End If
            End If
        End Sub

#End Region

#Region "GetImageAreaRectForOfficeXP"


        Private Function GetImageAreaRectForOfficeXP() As Rectangle

            Dim imageWidth As Integer = 0
            Dim areaRect As Rectangle = Me.Rect

            If Me.MenuAgent.ShowImages Then

                imageWidth = Me.MenuAgent.ImageSize.Width

                ' Metrics.MenuitemImagePaddingLeftRight controls the padding around the images.
                '
                areaRect.Width = imageWidth + 2 * Me.MenuAgent.Metrics.MenuitemImagePaddingLeftRight + Me.MenuAgent.Metrics.PaddingAroundMenuitem
            Else

                ' We need to paint the background to be as wide as the image column even 
                ' if the images are not displayed
                areaRect.Width = Me.MenuAgent.Metrics.PaddingAroundMenuitem
            End If

            Dim checkAreaSize As Size
            If Me.MenuAgent.ShowAddRemoveCheckColumn Then

                checkAreaSize = Me.ToolbarsManager.CheckMarkElementSize
                areaRect.Width += 2 + checkAreaSize.Width
            End If

            Return areaRect
        End Function

#End Region

#Region "GetMenuDropDownPoint"

        Private Function GetMenuDropDownPoint() As Point
            If Me.ToolbarsManager.RightAlignedMenusResolved Then
                ' The submenu starts at the exclusion rect's left edge when menus open to the left
                ' and at its right edge otherwise, level with the item's top.
                Return New Point(Me.GetMenuDropDownExclusionRect().Left, Me.Rect.Top)
            Else

                Return New Point(Me.GetMenuDropDownExclusionRect().Right, Me.Rect.Top)
            End If
        End Function

#End Region

#Region "GetMenuDropDownExclusionRect"

        Private Function GetMenuDropDownExclusionRect() As Rectangle
            Dim rtn As Rectangle

            If Me.ToolbarsManager.IsXpOr2003OrVS2005Style Then
                Dim popupMenuControlElement As PopupMenuControlUIElement = TryCast(Me.GetAncestor(GetType(PopupMenuControlUIElement)), PopupMenuControlUIElement)

                If Not popupMenuControlElement Is Nothing Then
                    rtn = popupMenuControlElement.Rect
                    ' In the XP, 2003 and VS2005 styles the submenu is placed against the whole
                    ' popup, shrunk by 1 pixel on each side, instead of against the item. For
                    ' example, a 0,0,150,300 popup gives 1,1,148,298 with Right at 149.
                    rtn.Inflate(-1, -1)
                Else
                    rtn = Me.Rect
                End If
            Else
                rtn = Me.Rect
            End If

            Return rtn
        End Function

#End Region

#Region "PositionChildElements"

        Protected Overrides Sub PositionChildElements()

            ' If the agent is null due to the toolbar being disposed, return.
            '
            If Me.MenuAgent Is Nothing OrElse Me.MenuItem Is Nothing OrElse Me.MenuItem.MenuAgent IsNot Me.MenuAgent Then
                Return
            End If

            Dim borderRect As Rectangle = Me.RectInsideBorders
            ' An active item lays out its content over the full rect, and an inactive one inside
            ' its borders.
            Dim satRect As Rectangle = If(Me.MenuItem.DrawAsActive, Me.Rect, borderRect)

            Dim textRect As New Rectangle(0, 0, 0, 0)
            Dim shortcutRect As New Rectangle(0, 0, 0, 0)
            Dim arrowRect As New Rectangle(0, 0, 0, 0)

            Dim imageRect As Rectangle = Me.MenuItem.GetImageRect(Me)

            ' This is the width before the check column offset and before the pressed-image
            ' inflation below, so neither of those changes where the text starts.
            Dim menuTextWidthToSub As Integer = imageRect.Width

            Dim elements As UIElementsCollection = Me.ChildElements
            ' The previous children stay in elements and the collection is rebuilt; each
            ' ExtractExistingElement call with True takes a cached instance out of elements so it
            ' can be reused, and any child not added again below is dropped.
            Me.childElementsCollection = Nothing

            Dim checkElementSize As Size

            If Me.MenuAgent.ShowAddRemoveCheckColumn Then
                checkElementSize = Me.ToolbarsManager.CheckMarkElementSize

                If Me.MenuItem.IsCheckedAsVisible Then

                    Dim ckRect As Rectangle = Me.Rect
                    ckRect.Size = checkElementSize
                    ' The checkmark is placed 1 pixel in and centered vertically. For example, a
                    ' 22 pixel high item with a 16 pixel check gives a top offset of (22 - 16) \ 2
                    ' = 3.
                    ckRect.Offset(1, (Me.Rect.Height - checkElementSize.Height) \ 2)

                    ' Obtain the elements by using the ExtractExistingElement method
                    '
                    Dim checkElement As CheckMarkUIElement = CType(UIElement.ExtractExistingElement(elements, GetType(CheckMarkUIElement), True), CheckMarkUIElement)

                    If checkElement Is Nothing Then
                        checkElement = New CheckMarkUIElement(Me, Me.ToolbarsManager)
                    End If

                    checkElement.Initialize(Me.MenuItem.DrawAsActive)
                    checkElement.Rect = ckRect

                    Me.ChildElements.Add(checkElement)

                End If

                ' The image column starts after the check column. A 16 pixel check moves the image
                ' 17 pixels right, or 18 in the XP, 2003 and VS2005 styles, and the image rect
                ' shrinks by the same amount.
                Dim checkOffset As Integer = checkElementSize.Width + 1
                If Me.ToolbarsManager.IsXpOr2003OrVS2005Style Then
                    checkOffset += 1
                End If

                imageRect.X += checkOffset
                imageRect.Width -= checkOffset
            End If

            If Me.ToolbarsManager.IsXpOr2003OrVS2005Style AndAlso Me.MenuItem.DrawStateUsingCheckmark Then
                If Me.MenuItem.DrawAsPressed Then

                    Dim checkElement As CheckMarkUIElement = CType(UIElement.ExtractExistingElement(elements, GetType(CheckMarkUIElement), True), CheckMarkUIElement)

                    If checkElement Is Nothing Then
                        checkElement = New CheckMarkUIElement(Me, Me.ToolbarsManager)
                    End If

                    checkElement.Initialize(Me.MenuItem.DrawAsActive)
                    checkElement.Rect = imageRect

                    Me.ChildElements.Add(checkElement)
                End If
            ElseIf Me.ToolbarsManager.Style = ToolbarStyle.Office2000 AndAlso _
                Me.MenuItem.DrawStateUsingCheckmark AndAlso Me.MenuItem.DrawAsPressed Then

                Dim immageAreaElem As PopupMenuItemImageAreaUIElement = CType(UIElement.ExtractExistingElement(elements, GetType(PopupMenuItemImageAreaUIElement), True), PopupMenuItemImageAreaUIElement)

                If immageAreaElem Is Nothing Then
                    immageAreaElem = New PopupMenuItemImageAreaUIElement(Me)
                End If

                immageAreaElem.Rect = imageRect

                Me.ChildElements.Add(immageAreaElem)
            Else
                If Me.MenuAgent.ShowImages AndAlso Me.MenuItem.DisplayImage Then
                    ' Add image element 
                    Dim appearance As New AppearanceData()
                    Dim flags As AppearancePropFlags = AppearancePropFlags.ImageHAlign Or AppearancePropFlags.ImageVAlign Or AppearancePropFlags.Image
                    Me.MenuItem.ResolveAppearance(appearance, flags, Me.MenuItem.DrawAsActive)

                    If Not appearance.Image Is Nothing Then
                        Dim img As Image = appearance.GetImage(Me.MenuItem.ImageList)

                        If Not img Is Nothing Then
                            Dim imageElement As UIElement

                            If Me.ToolbarsManager.IsXpOr2003OrVS2005Style Then

                                imageElement = DirectCast(UIElement.ExtractExistingElement(elements, GetType(ImageAndTextUIElementEx), True), UIElement)

                                If imageElement Is Nothing Then
                                    imageElement = New ImageAndTextUIElementEx(Me)
                                End If

                                DirectCast(imageElement, ImageAndTextUIElementEx).Image = img

                                ' This makes the colored images shadowed
                                ' Only shadow images in the color mode and not the monochrome mode.
                                '
                                If Me.ToolbarsManager.Style = ToolbarStyle.OfficeXP Then
                                    ' Space for a shadow is reserved only in the OfficeXP style,
                                    ' and the image is shadowed only while the item is active.
                                    DirectCast(imageElement, ImageAndTextUIElementEx).ReserveShadowSpace = True
                                    DirectCast(imageElement, ImageAndTextUIElementEx).ShadowImage = Me.MenuItem.DrawAsActive
                                Else
                                    DirectCast(imageElement, ImageAndTextUIElementEx).ReserveShadowSpace = False
                                    DirectCast(imageElement, ImageAndTextUIElementEx).ShadowImage = False
                                End If

                                DirectCast(imageElement, ImageAndTextUIElementEx).ImageHAlign = HAlign.Center
                                DirectCast(imageElement, ImageAndTextUIElementEx).ImageVAlign = VAlign.Middle
                                DirectCast(imageElement, ImageAndTextUIElementEx).UseTextPlacement = False

                                ' We need to scale bmps. Setting ScaledImageSize property 
                                ' and ScaleImage below will do that.
                                '
                                Dim imageSize As Size = Me.MenuAgent.ImageBaseSize
                                DirectCast(imageElement, ImageAndTextUIElementEx).ScaledImageSize = imageSize
                                ' Images are scaled to ImageBaseSize only when ShouldScaleImage
                                ' asks for it, and otherwise are drawn at their own size.
                                DirectCast(imageElement, ImageAndTextUIElementEx).ScaleImage = If(Me.ToolbarsManager.ShouldScaleImage(img.Size, imageSize), ScaleImage.Always, ScaleImage.Never)

                                ' Make sure we resolve the colormapping table because that's what needs 
                                ' to get resolved, not the image color makeup.
                                '
                                If Not Me.MenuItem.Tool Is Nothing Then
                                    DirectCast(imageElement, ImageAndTextUIElementEx).ImageElement.ColorMaps = Me.MenuItem.Tool.GetColorRemapTable(appearance.Image, False)
                                End If

                                If Me.MenuItem.DrawAsPressed AndAlso Not Me.MenuAgent.ShowAddRemoveCheckColumn Then
                                    DirectCast(imageElement, ImageAndTextUIElementEx).BorderStyle = UIElementBorderStyle.Solid
                                    ' The solid border is drawn just outside the original image
                                    ' area.
                                    imageRect.Inflate(1, 1)
                                Else
                                    DirectCast(imageElement, ImageAndTextUIElementEx).BorderStyle = UIElementBorderStyle.None
                                End If
                            Else
                                imageElement = UIElement.ExtractExistingElement(elements, GetType(PopupMenuItemImageAreaUIElement), True)

                                If imageElement Is Nothing Then
                                    imageElement = New PopupMenuItemImageAreaUIElement(Me)
                                End If
                            End If

                            imageElement.Rect = imageRect

                            Me.ChildElements.Add(imageElement)
                        End If
                    End If
                End If
            End If

            ' Now position the text element.
            '
            textRect = satRect

            ' Adjust the text rect to account for the image/checkbox column 
            '
            If Me.MenuAgent.ShowAddRemoveCheckColumn AndAlso Not Me.MenuAgent.ShowImages Then
                ' The image rect already includes the check column.
                '
                menuTextWidthToSub += Me.MenuAgent.Metrics.MenuitemTextPaddingLeft
            Else
                ' Metrics.MenuitemImagePaddingLeftRight controls the padding around the images.
                '
                menuTextWidthToSub += 2 * Me.MenuAgent.Metrics.MenuitemImagePaddingLeftRight + Me.MenuAgent.Metrics.MenuitemTextPaddingLeft
            End If

            If Me.ToolbarsManager.Style = ToolbarStyle.Office2000 AndAlso Not Me.MenuItem.DrawAsActive AndAlso _
                Me.MenuAgent.ShowImages AndAlso Not Me.MenuAgent.ShowAddRemoveCheckColumn Then
                ' In the Office2000 style, an inactive item that shows images but no check column
                ' gets 2 more pixels before the text.
                menuTextWidthToSub += 2
            End If


            ' Adjust the text rect using the menuTextWidthToSub variable.
            '
            textRect.X += menuTextWidthToSub
            ' For example, with satRect at X 0 and width 200, a 22 pixel image rect, 2 pixels of
            ' image padding and 8 of text padding, the text starts at 22 + 4 + 8 = 34 and is 166
            ' wide.
            textRect.Width -= menuTextWidthToSub

            ' if the menu enforces visibility on menus, the menu item will not show
            ' unless its tool is visible on menus
            '
            If Me.MenuAgent.EnforceIsVisibleOnMenus Then
                ' Use the IsVisibleOnMenu method on the tool which takes into account
                ' the shared property settings and the VisibleOnSharedMenu settings.
                '
                If Not Me.MenuItem.Tool Is Nothing Then
                    If Not Me.MenuItem.Tool.IsVisibleOnMenus OrElse Not Me.MenuItem.Tool.IsVisibleOnMenu(TryCast(Me.MenuAgent.PopupTool, PopupMenuTool)) Then
                        ' A tool hidden on this menu returns here, after any image or check
                        ' element was added but before the text, shortcut, arrow and editor are.
                        Return
                    End If
                End If
            End If

            ' add the text element
            Dim menuText As String = Me.MenuItem.Text

            ' Obtain the elements by using the ExtractExistingElement method
            '
            Dim textElement As TextUIElement = CType(UIElement.ExtractExistingElement(elements, GetType(TextUIElement), True), TextUIElement)

            If textElement Is Nothing Then
                textElement = New TextUIElement(Me, menuText)
            Else
                textElement.Text = menuText
            End If

            ' The mnemonic underline is always drawn.
            textElement.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show

            textElement.Rect = textRect

            Me.ChildElements.Add(textElement)

            If Not Me.MenuItem.Editor Is Nothing Then

                ' Use GetEmbeddableElementType method to find the existing editor element.
                '
                Dim editorElement As EmbeddableUIElementBase = CType(UIElement.ExtractExistingElement(elements, Me.MenuItem.Editor.GetEmbeddableElementType(), True), EmbeddableUIElementBase)
                editorElement = Me.MenuItem.Editor.GetEmbeddableElement(Me, Me.ToolbarsManager.EmbeddableEditorOwner, Me.MenuItem.Tool, True, True, True, editorElement)

                If Not editorElement Is Nothing Then
                    ' If the item has text, the editor goes after the label and the editor label
                    ' padding.
                    If Not menuText Is Nothing AndAlso menuText.Length > 0 Then
                        Dim toolTextSize As Size = Me.MenuItem.Tool.GetTextSize()

                        textRect.X += toolTextSize.Width + Me.ToolbarsManager.Metrics.EditorLabelPadding
                        textRect.Width -= toolTextSize.Width + Me.ToolbarsManager.Metrics.EditorLabelPadding
                    End If

                    ' Otherwise menu items in input format would not show because
                    ' the in-place editors rect would be empty.
                    ' 
                    If Not textRect.IsEmpty Then
                        editorElement.Rect = textRect
                        Me.ChildElements.Add(editorElement)
                    End If
                End If

                ' Items with an editor end here, so they never get a shortcut text or submenu
                ' arrow.
                Return
            End If

            ' if we have a shortcut text add a text element to draw this
            '
            If Me.MenuItem.ShortcutText <> String.Empty Then

                ' Obtain the elements by using the ExtractExistingElement method
                '
                Dim shortcutTextElement As TextUIElement = CType(UIElement.ExtractExistingElement(elements, GetType(TextUIElement), True), TextUIElement)

                If shortcutTextElement Is Nothing Then
                    shortcutTextElement = New TextUIElement(Me, Me.MenuItem.ShortcutText)
                Else
                    shortcutTextElement.Text = Me.MenuItem.ShortcutText
                End If

                shortcutTextElement.TextHAlign = HAlign.Left

                ' Compute the shortcutRect here. Need to substract the text width as well
                ' as the arrow area.
                '
                Dim appearance As New AppearanceData()
                Dim flags As AppearancePropFlags = AppearancePropFlags.FontData
                Me.MenuItem.ResolveAppearance(appearance, flags, Me.MenuItem.DrawAsActive)
                Dim shortcutTextSize As Integer = Me.ToolbarsManager.MeasureString(appearance, Nothing, Me.MenuItem.ShortcutText).Width

                shortcutRect = satRect
                ' Take the arrow area into account.
                shortcutRect.X = shortcutRect.Right - Me.MenuAgent.Metrics.MenuitemArrowAreaWidth - shortcutTextSize

                shortcutRect.Width = borderRect.Right - shortcutRect.Left

                shortcutTextElement.Rect = shortcutRect

                Me.ChildElements.Add(shortcutTextElement)
            End If

            ' if this is a popup then add a ArrowUIElement so we can show a submenu
            If Me.MenuItem.IsPopup Then

                ' Get our font color so we draw the arrow in it.
                Dim appearance As New AppearanceData()
                Dim requestedProps As AppearancePropFlags = AppearancePropFlags.BackColor Or AppearancePropFlags.ForeColor
                Me.MenuItem.ResolveAppearance(appearance, requestedProps, Me.MenuItem.DrawAsActive)

                ' Create a ArrowUIElement if we don't already have one.
                '
                Dim arrowOrientation As ArrowUIElement.ArrowOrientation
                Dim arrowSize As ArrowUIElement.ArrowSize

                ' The AddRemoveButtonsUIElement subtype shows a small down arrow, and every other
                ' item shows a medium right arrow.
                If TypeOf CObj(Me) Is AddRemoveButtonsUIElement Then
                    arrowOrientation = ArrowUIElement.ArrowOrientation.Down
                    arrowSize = ArrowUIElement.ArrowSize.Small
                Else
                    arrowOrientation = ArrowUIElement.ArrowOrientation.Right
                    arrowSize = ArrowUIElement.ArrowSize.Medium
                End If

                ' Obtain the elements by using the ExtractExistingElement method
                '
                Dim arrowElement As ArrowUIElement = CType(UIElement.ExtractExistingElement(elements, GetType(ArrowUIElement), True), ArrowUIElement)

                If arrowElement Is Nothing Then
                    arrowElement = New ArrowUIElement(Me, Me.ToolbarsManager, arrowOrientation, arrowSize)
                Else
                    arrowElement.Initialize(arrowOrientation, arrowSize)
                End If

                ' Set its metrics
                '
                ' Get the image size from image and then get the rect
                ' from the image's size.
                '
                Dim arrowSizeTmp As Size = arrowElement.Image.Size

                ' Get rect to put this element
                '
                arrowRect = satRect
                ' Divide MenuAgent.Metrics.MenuitemArrowAreaWidth by 2 so that the arrow get drawn with sufficient amount
                ' of padding separating the arrow and the menu item's boundary.
                '
                arrowRect.X = satRect.Right - (Me.MenuAgent.Metrics.MenuitemArrowAreaWidth \ 2) - arrowSizeTmp.Width
                arrowRect.Width = arrowSizeTmp.Width

                ' button type elements are 1 pixel higher in the Y so adjust
                ' the image size accordingly
                '
                arrowRect.Y += ((satRect.Height - arrowSizeTmp.Height) \ 2) + 1
                arrowRect.Height = arrowSizeTmp.Height

                ' Set the rect and add its element.
                arrowElement.Rect = arrowRect

                Me.ChildElements.Add(arrowElement)

                ' Reposition the drop down if it's already open.
                '
                If Me.MenuItem.IsOpen Then
                    Dim parentControl As System.Windows.Forms.Control = Me.Control
                    If Not parentControl Is Nothing AndAlso Not parentControl.IsDisposed AndAlso Not parentControl.Disposing Then
                        Me.MenuItem.RepositionDropDown(parentControl.PointToScreen(Me.GetMenuDropDownPoint()), parentControl.RectangleToScreen(Me.GetMenuDropDownExclusionRect()))
                    End If
                End If
            End If

        End Sub


#End Region

#Region "IProvideToolElementResizeInfo"

		Private ReadOnly Property IProvideToolElementResizeInfo_CanResizeHeight() As Boolean _
			Implements IProvideToolElementResizeInfo.CanResizeHeight
			Get
				' Do not allow the resizing of menu items under the menu item area.

				Return False
			End Get
		End Property

		Private ReadOnly Property IProvideToolElementResizeInfo_CanResizeWidth() As Boolean _
			Implements IProvideToolElementResizeInfo.CanResizeWidth
			Get
                ' Enable the resizing of menu items at runtime.
                ' 
                Return Not Me.MenuItem.Tool Is Nothing AndAlso Me.MenuItem.Tool.CanSetToolWidth AndAlso Me.MenuItem.IsBeingCustomized
			End Get
		End Property

#End Region

#End Region

#End Region

    End Class

End Namespace
