Imports System.Runtime.InteropServices
Imports System.ComponentModel.Design
Imports System.ComponentModel
Imports Infragistics.Shared
Imports System.Drawing.Design
Imports Infragistics.Shared.Serialization
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Runtime.InteropServices.Expando
Imports Infragistics.Win.UltraWinToolbars

Namespace Infragistics.Win.UltraWinToolbars

#Region "QuickCustomizeToolUIElement Class"

    ''' <summary>
    ''' Element used to represent the quickcustomize menu item that appears when tools have been bumped.
    ''' </summary>
    Public Class QuickCustomizeToolUIElement
        Inherits UIElement

        ' BR15682
        Private popupAlreadyOpen As Boolean = False

        ''' <summary>
        ''' These are created on first use and cleared by InitializeElement so they are rebuilt for
        ''' the new toolbar.
        ''' </summary>
        Private _chevronElement As ChevronUIElement = Nothing
        Private _arrowElement As ArrowUIElement = Nothing

        ' Kept to avoid recreating the bitmaps.
        '
        Private _quickCustomize2003Element As QuickCustomize2003UIElement = Nothing
        ''' <summary>
        ''' These are created once. Later reads re-initialize them with the current toolbar instead
        ''' of recreating them.
        ''' </summary>
        Private _quickCustomizeBumped2003Element As QuickCustomizeBumped2003UIElement = Nothing

        ''' <summary>
        ''' Toolbar and ToolbarsManager are both derived from PrimaryContext, so nothing in this
        ''' element works before it is set.
        ''' </summary>
        Friend Sub New(ByVal parent As UIElement, ByVal toolbar As UltraToolbar)
            MyBase.New(parent)
            Me.PrimaryContext = toolbar.QuickCustomizeTool
        End Sub

#Region "BorderSides"

        ' Supports the office 2003 style drop down in which the popup menu's
        ' border is merged with the toolbar's.
        '
        ''' <summary>
        ''' BorderSides determines which sides of the element have borders drawn.
        ''' </summary>
        ''' <value>The default value is LeftTopRightBottom.  The value of this property is a bit-flag combination of LeftTopRightBottom enumeration values - AllBorders is also available for convenience. If set to NoBorders, no borders are drawn, even if the BorderStyle property is set to draw borders.</value>
        ''' <remarks>
        ''' <para>Setting the value of this property does not affect how much space is allocated for borders since the borders are always allocated whether they are drawn or not. This provides a level of insulation from aesthetic conditions that may otherwise change the layout of the control.</para>
        ''' </remarks>
        ''' <seealso cref="BorderStyle"/>
        Public Overrides ReadOnly Property BorderSides As System.Windows.Forms.Border3DSide
            Get
                Dim tool As QuickCustomizeTool = Me.Toolbar.QuickCustomizeTool
                ' Sides are dropped only while the popup is open in XP, 2003 or VS2005 style.
                ' Otherwise the base sides apply.
                If tool IsNot Nothing AndAlso tool.IsOpen AndAlso tool.ToolbarsManager.IsXpOr2003OrVS2005Style Then
                    Dim ctrl As Control = Me.Control
                    If ctrl Is Nothing OrElse ctrl.IsDisposed OrElse ctrl.Disposing Then
                        ' With no live control, no sides are drawn, so RectangleToScreen is never
                        ' called on a disposed control.
                        Return CType(0, System.Windows.Forms.Border3DSide)
                    End If

                    Dim popupCtrl As Control = tool.MenuAgent.PopupControl
                    If popupCtrl Is Nothing OrElse popupCtrl.IsDisposed OrElse popupCtrl.Disposing Then
                        Return CType(0, System.Windows.Forms.Border3DSide)
                    End If

                    Dim rectScreen As Rectangle = ctrl.RectangleToScreen(Me.Rect)
                    Dim popupRectScreen As Rectangle = If(popupCtrl.Parent Is Nothing, popupCtrl.Bounds, popupCtrl.Parent.RectangleToScreen(popupCtrl.Bounds))

                    Select Case tool.DropDownLocation
                        Case DropDownLocation.Below
                            ' Rectangle.IntersectsWith is false for rectangles that only share an
                            ' edge, so the element grows one pixel toward the popup first.
                            ' Example: an element at Y=10 with Height=20 covers rows 10 to 29; a
                            ' popup starting at Y=30 only counts as touching once Height becomes
                            ' 21.
                            rectScreen.Height += 1
                            If Not rectScreen.IntersectsWith(popupRectScreen) Then
                                Return Border3DSide.Left Or Border3DSide.Top Or Border3DSide.Right Or Border3DSide.Bottom
                            Else
                                ' Merging the popup border with the toolbar: the side facing the popup is not drawn.
                                Return Border3DSide.Left Or Border3DSide.Top Or Border3DSide.Right
                            End If
                        Case DropDownLocation.Above
                            ' This shifts the whole rectangle up one pixel rather than growing it,
                            ' so a popup ending right at the top edge counts as touching. The same
                            ' applies to the X shift for Left.
                            rectScreen.Y -= 1
                            If Not rectScreen.IntersectsWith(popupRectScreen) Then
                                Return Border3DSide.Left Or Border3DSide.Top Or Border3DSide.Right Or Border3DSide.Bottom
                            Else
                                ' Merging the popup border with the toolbar: the side facing the popup is not drawn.
                                Return Border3DSide.Left Or Border3DSide.Right Or Border3DSide.Bottom
                            End If
                        Case DropDownLocation.Left
                            rectScreen.X -= 1
                            If Not rectScreen.IntersectsWith(popupRectScreen) Then
                                Return Border3DSide.Left Or Border3DSide.Top Or Border3DSide.Right Or Border3DSide.Bottom
                            Else
                                ' Merging the popup border with the toolbar: the side facing the popup is not drawn.
                                Return Border3DSide.Top Or Border3DSide.Right Or Border3DSide.Bottom
                            End If
                        Case DropDownLocation.Right
                            rectScreen.Width += 1
                            If Not rectScreen.IntersectsWith(popupRectScreen) Then
                                Return Border3DSide.Left Or Border3DSide.Top Or Border3DSide.Right Or Border3DSide.Bottom
                            Else
                                ' Merging the popup border with the toolbar: the side facing the popup is not drawn.
                                Return Border3DSide.Left Or Border3DSide.Top Or Border3DSide.Bottom
                            End If
                        Case Else
                            Return MyBase.BorderSides
                    End Select
                End If

                Return MyBase.BorderSides
            End Get
        End Property

#End Region ' BorderSides

#Region "BorderStyle"

        ' Adds support for Office 2003 style.
        '
        ''' <summary>
        ''' BorderStyle specifies the style of border to draw
        ''' </summary>
        ''' <remarks>
        ''' <para class="body">Use the BorderSides property to specify which sides should have borders drawn.</para>
        ''' </remarks>
        Public Overrides ReadOnly Property BorderStyle As UIElementBorderStyle
            Get
                ' With MSColors set, there is no border except in a floating caption while the
                ' tool is active or open.
                If Me.ToolbarsManager.MSColors IsNot Nothing Then
                    ' BR17211
                    ' ----------------------------------------------------------------------------------
                    If TypeOf Me.Parent Is FloatingToolbarCaptionAreaUIElement Then
                        ' BR16502
                        If Me.Toolbar.QuickCustomizeTool.IsActiveTool OrElse Me.Toolbar.QuickCustomizeTool.IsOpen Then
                            Return UIElementBorderStyle.Solid
                        End If
                    End If
                    ' ----------------------------------------------------------------------------------

                    Return UIElementBorderStyle.None
                End If

                If Me.Toolbar.QuickCustomizeTool.IsOpen Then
                    ' Office2000 uses sunken (open) or raised (active) soft borders, except in a
                    ' floating caption. Other styles draw a solid border.
                    If ToolbarStyle.Office2000 = Me.ToolbarsManager.Style Then
                        ' If the popup is open, don't draw the border. When the popup is open
                        ' applying raised style with a thick border would look wrong - thick on
                        ' one side and thin on the other side.
                        '
                        If TypeOf Me.Parent Is FloatingToolbarCaptionAreaUIElement Then
                            Return UIElementBorderStyle.None
                        Else
                            Return UIElementBorderStyle.InsetSoft
                        End If
                    Else
                        Return UIElementBorderStyle.Solid
                    End If
                ElseIf Me.ActiveBorders AndAlso
                    Me.Toolbar.QuickCustomizeTool.IsActiveTool Then
                    If ToolbarStyle.Office2000 = Me.ToolbarsManager.Style Then
                        If TypeOf Me.Parent Is FloatingToolbarCaptionAreaUIElement Then
                            Return UIElementBorderStyle.None
                        Else
                            Return UIElementBorderStyle.RaisedSoft
                        End If
                    Else
                        Return UIElementBorderStyle.Solid
                    End If
                End If

                Return UIElementBorderStyle.None
            End Get
        End Property

#End Region ' BorderStyle

#Region "ClipSelf"

        ' Returns true for Office 2003 style so the region gets
        ' set so the pie is carved out for the corners.
        '
        ''' <summary>
        ''' Gets a value indicating whether the interior area of the element should be clipped from its border elements and from the clipping regions of previously drawn siblings.
        ''' </summary>
        Protected Overrides ReadOnly Property ClipSelf As Boolean
            Get
                ' Clipping is needed only where Region carves out corners, so this uses the same
                ' MSColors-and-docked condition as Region and DrawBackColor.
                If Me.ToolbarsManager.MSColors IsNot Nothing AndAlso
                    DockedPosition.Floating <> Me.Toolbar.DockedPosition Then
                    Return True
                End If

                Return MyBase.ClipSelf
            End Get
        End Property

#End Region ' ClipSelf

#Region "DrawBackColor"

        ' Adds support for Office 2003 style so
        ' the pie is carved out for the corners.
        '
        ''' <summary>
        ''' Draws the element's background color
        ''' </summary>
        ''' <param name="drawParams">Parameters to be used in drawing the background</param>
        Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
            MyBase.DrawBackColor(drawParams)

            ' --------------------------------------------------------------------------------
            If Me.ToolbarsManager.MSColors IsNot Nothing AndAlso
                DockedPosition.Floating <> Me.Toolbar.DockedPosition Then
                ' Clipping to the element keeps the corner lines from spilling onto neighbours.
                ' The previous clip is restored once drawing is done.
                Dim clipRegion As Region = New Region(Me.Rect)
                Dim clipBefore As Region = drawParams.Graphics.Clip
                drawParams.Graphics.Clip = clipRegion

                Dim elementRect As Rectangle = Me.Rect
                Dim cornerShadowMediumPen As Pen = Utilities.CreatePen(Me.ToolbarsManager.MSColors.ToolbarCornerShadowMedium)
                Dim cornerShadowDarkPen As Pen = Utilities.CreatePen(Me.ToolbarsManager.MSColors.ToolbarCornerShadowDark)

                If Me.IsVertical Then
                    ' Rectangle.Right and Bottom are exclusive, so Right - 1 and Bottom - 1 are
                    ' the last pixels inside. Vertical toolbars put the dark pen on the right
                    ' corners; horizontal toolbars put it on the bottom corners.
                    drawParams.Graphics.DrawLine(cornerShadowMediumPen, New Point(elementRect.Left, elementRect.Top), New Point(elementRect.Left + 1, elementRect.Top + 1))
                    drawParams.Graphics.DrawLine(cornerShadowMediumPen, New Point(elementRect.Left, elementRect.Bottom - 2), New Point(elementRect.Left + 1, elementRect.Bottom - 1))
                    drawParams.Graphics.DrawLine(cornerShadowDarkPen, New Point(elementRect.Right - 2, elementRect.Top + 1), New Point(elementRect.Right - 1, elementRect.Top))
                    drawParams.Graphics.DrawLine(cornerShadowDarkPen, New Point(elementRect.Right - 2, elementRect.Bottom - 1), New Point(elementRect.Right - 1, elementRect.Bottom - 2))
                Else
                    drawParams.Graphics.DrawLine(cornerShadowMediumPen, New Point(elementRect.Left, elementRect.Top), New Point(elementRect.Left + 1, elementRect.Top + 1))
                    drawParams.Graphics.DrawLine(cornerShadowDarkPen, New Point(elementRect.Left, elementRect.Bottom - 1), New Point(elementRect.Left + 1, elementRect.Bottom - 2))
                    drawParams.Graphics.DrawLine(cornerShadowMediumPen, New Point(elementRect.Right - 2, elementRect.Top), New Point(elementRect.Right - 1, elementRect.Top + 1))
                    drawParams.Graphics.DrawLine(cornerShadowDarkPen, New Point(elementRect.Right - 2, elementRect.Bottom - 1), New Point(elementRect.Right - 1, elementRect.Bottom - 2))
                End If

                cornerShadowDarkPen.Dispose()
                cornerShadowMediumPen.Dispose()

                drawParams.Graphics.Clip = clipBefore
                clipBefore.Dispose()
                clipRegion.Dispose()
            End If
            ' --------------------------------------------------------------------------------
        End Sub

#End Region ' DrawBackColor

#Region "InitAppearance"

        ''' <summary>
        ''' Returns the color to use for text. If the element is disabled, the text will be gray colored and offset by one pixel.
        ''' </summary>
        ''' <param name="appearance"></param>
        ''' <param name="requestedProps"></param>
        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            ' Support for Office 2003 style so BackColor and ForeColor are
            ' set depending on the state.
            '
            Dim selected As Boolean = Me.Toolbar.QuickCustomizeTool.IsActiveTool AndAlso False = Me.Toolbar.QuickCustomizeTool.IsOpen AndAlso Me.ActiveBorders

            ' --------------------------------------------------------------------------------
            If TypeOf Me.Parent Is FloatingToolbarCaptionAreaUIElement Then
                ' For a floating caption, a fixed set of flags is removed from the request before
                ' the tool resolves its appearance, so this element leaves those properties
                ' unresolved.
                requestedProps = requestedProps And Not CType(&H114008000L, AppearancePropFlags)
            End If
            ' --------------------------------------------------------------------------------

            Me.Toolbar.QuickCustomizeTool.ResolveAppearance(appearance, requestedProps, selected, False)

            ' --------------------------------------------------------------------------------
            If TypeOf Me.Parent Is FloatingToolbarCaptionAreaUIElement AndAlso (False = Me.ToolbarsManager.IsXpOr2003OrVS2005Style _
                OrElse (False = selected AndAlso False = Me.Toolbar.QuickCustomizeTool.IsOpen)) Then
                ' In a floating caption, the tool's colors are cleared and their flags set again
                ' unless the style is XP, 2003 or VS2005 and the button is selected or open. Only
                ' an active or open button there shows the tool's own colors.
                requestedProps = requestedProps Or AppearancePropFlags.BackColor Or AppearancePropFlags.ForeColor
                appearance.BackColor = Color.Empty
                appearance.ForeColor = Color.Empty
            End If
            ' --------------------------------------------------------------------------------
        End Sub

#End Region ' InitAppearance

#Region "OnDoubleClick"

        ''' <summary>
        ''' Called when the element is double clicked. Does nothing.
        ''' </summary>
        Protected Overrides Sub OnDoubleClick(ByVal adjustableArea As Boolean)
        End Sub

#End Region ' OnDoubleClick

#Region "OnMouseEnter"

        ''' <summary>
        ''' Called when the mouse enters this element
        ''' </summary>
        Protected Overrides Sub OnMouseEnter()
            ' While customizing or editing a tool, entering the element shows no tooltip, sets no
            ' active tool and drops nothing down.
            If (Me.ToolbarsManager.Customizing OrElse
                Me.ToolbarsManager.ToolBeingEdited IsNot Nothing) Then
                Return
            End If

            ' If the popup is open, don't re-display tooltips.
            '
            If False = Me.Toolbar.QuickCustomizeTool.IsOpen Then
                Me.Toolbar.QuickCustomizeTool.DisplayToolTip()
            End If

            MyBase.OnMouseEnter()

            If Me.ActiveBorders Then
                Me.ToolbarsManager.InternalSetActiveTool(Me.Toolbar.QuickCustomizeTool, True, True)
            End If

            ' Drop down the popup on mouse enter if the capture is on this toolbar.
            '
            If Me.Toolbar.Equals(Me.ToolbarsManager.ToolbarWithCapture) Then
                ' This is held False while other submenus close, so closing them does not release
                ' this toolbar's capture. Finally restores it even if a close throws.
                Me.ToolbarsManager.AllowToolbarCaptureRelease = False

                Try
                    Me.Toolbar.CancelPendingSubmenuDropDowns()
                    Me.Toolbar.CloseOpenSubmenuTools(Me.Toolbar.QuickCustomizeTool)
                Finally
                    Me.ToolbarsManager.AllowToolbarCaptureRelease = True
                End Try

                If Me.Toolbar.AutoDropDownMode Then
                    If Me.Toolbar.QuickCustomizeTool IsNot Nothing AndAlso
                        Me.Toolbar.QuickCustomizeTool.IsMenuAgentCreated Then
                        ' A closeup scheduled earlier is cancelled before dropping down, so it
                        ' cannot close the popup about to open. The agent is checked first so it
                        ' is not touched before it exists.
                        Me.ToolbarsManager.DropdownCloseupManager.CancelPendingCloseup(Me.Toolbar.QuickCustomizeTool.MenuAgent)
                    End If

                    ' The hover-driven drop down is delayed; a click drops down at once (delay
                    ' False).
                    Me.DropDownPopupMenu(True, False)
                End If
            End If
            ' --------------------------------------------------------------------------------------------------------

            If Me.ActiveBorders Then
                Me.Invalidate(True)
            End If
        End Sub

#End Region ' OnMouseEnter

#Region "OnMouseHover"

        ''' <summary>
        ''' Called when the mouse hovers this element
        ''' </summary>
        Protected Overrides Sub OnMouseHover()
            ' While the toolbar has the capture, fake mouse enter/leave notifications
            ' are sent, so don't display tooltips then.
            '
            If Me.Toolbar Is Me.ToolbarsManager.ToolbarWithCapture Then
                ' No tooltip is shown while this toolbar holds the capture.
                Return
            End If

            ' Immediate tooltip mode stays on until OnMouseLeave turns it off.
            Me.ToolbarsManager.ImmediateToolTipDisplayMode = True
            Me.Toolbar.QuickCustomizeTool.DisplayToolTip()
        End Sub

#End Region ' OnMouseHover

#Region "OnMouseLeave"

        ''' <summary>
        ''' Called when the mouse leaves this element
        ''' </summary>
        Protected Overrides Sub OnMouseLeave()
            ' When customizing the element should be non-active.
            '
            If Me.ToolbarsManager Is Nothing OrElse Me.ToolbarsManager.Customizing Then
                ' While customizing, leaving does not hide tooltips or deactivate the tool.
                Return
            End If

            Me.Toolbar.QuickCustomizeTool.HideToolTip()
            Me.ToolbarsManager.ImmediateToolTipDisplayMode = False

            MyBase.OnMouseLeave()

            If Me.ActiveBorders Then
                ' The active tool is cleared only if it is still this tool, so a tool that became
                ' active meanwhile is kept.
                If Me.ToolbarsManager.ActiveTool Is Me.Toolbar.QuickCustomizeTool Then
                    Me.ToolbarsManager.InternalSetActiveTool(Me.Toolbar.QuickCustomizeTool, False, False)
                End If
                Me.Invalidate(True)
            End If
        End Sub

#End Region ' OnMouseLeave

#Region "OnMouseDown"

        ''' <summary>
        ''' Called when the left mouse button has been pressed over the element
        ''' </summary>
        ''' <param name="e">Contains the event data.</param>
        ''' <param name="adjustableArea">If adjustable area exists for the object this parameter is set to true when the object's resize area is clicked, false otherwise. None of the objects currently support a resizing area.</param>
        ''' <param name="captureMouseForElement">A reference to a UIElement derived object that can be set so as to capture the mouse so that subsequent mouse messages are routed to this object.</param>
        ''' <returns>True if the message has been handled and should not be passed on to the underlying control, and false if the message should be passed on to the control.</returns>
        Protected Overrides Function OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal adjustableArea As Boolean,
            ByRef captureMouseForElement As UIElement) As Boolean
            ' don't do a thing if we are customizing
            If Me.ToolbarsManager.Customizing Then
                Return True
            End If

            ' BR15682
            ' Clicking the button while the popup is open closes it up, so the
            ' button acts as a toggle button.
            '
            ' ----------------------------------------------------------------------------
            If (e.Button And System.Windows.Forms.MouseButtons.Left) = System.Windows.Forms.MouseButtons.Left Then
                If Me.Toolbar.QuickCustomizeTool.IsOpen Then
                    ' The popup was already open at press time. It is remembered so OnMouseUp
                    ' closes it, making the button a toggle; it is not dropped down again.
                    Me.popupAlreadyOpen = True
                Else
                    Me.DropDownPopupMenu(False, False)
                    Dim dockArea As UltraToolbarsDockArea = TryCast(Me.Control, UltraToolbarsDockArea)
                    If dockArea IsNot Nothing Then
                        ' The dock area ignores the click that follows this press, so the press
                        ' that opened the popup is not acted on a second time.
                        dockArea.IgnoreNextMouseClick = True
                    End If
                End If
                ' Capturing the mouse routes the matching mouse up here even when the button is
                ' released elsewhere.
                captureMouseForElement = Me
                Return True
            End If

            ' Any non-left press clears the flag, so a later mouse up does not close the popup.
            Me.popupAlreadyOpen = False

            ' ----------------------------------------------------------------------------
            Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
        End Function

#End Region ' OnMouseDown

#Region "OnMouseUp"

        ''' <summary>
        ''' Called when the mouse button has been released after having been previously pressed.
        ''' </summary>
        ''' <param name="e">Contains the event data.</param>
        ''' <returns>True if the message has been handled and should not be passed on to the underlying control, and false if the message should be passed on to the control.</returns>
        Protected Overrides Function OnMouseUp(ByVal e As MouseEventArgs) As Boolean
            If Me.ToolbarsManager.Customizing Then Return True

            ' BR15682
            ' When the popup is already opened, we close up the popup.
            '
            ' --------------------------------------------------------------------
            If Me.popupAlreadyOpen Then
                ' The flag is consumed by exactly one mouse up.
                Me.popupAlreadyOpen = False

                Dim mousePoint As Point = New Point(e.X, e.Y)

                ' Both values are in control coordinates. Releasing outside the button leaves the
                ' popup open.
                If Me.Rect.Contains(mousePoint) Then
                    ' The picker menu is closed before the drop down itself.
                    Me.Toolbar.QuickCustomizeTool.CloseToolbarPickerMenu()
                    Me.Toolbar.QuickCustomizeTool.MenuAgent.CloseDropDown(False)
                End If
            End If

            Return MyBase.OnMouseUp(e)
        End Function

#End Region

#Region "Region"

        ' Supports office 2003 style so the pie is carved out for the corners.
        '
        ''' <summary>
        ''' Region is the area taken up by this element defined as a System.Drawing.Region.
        ''' </summary>
        Public Overrides ReadOnly Property Region As Region
            Get
                If Me.ToolbarsManager.MSColors IsNot Nothing AndAlso
                    DockedPosition.Floating <> Me.Toolbar.DockedPosition Then
                    ' This carves the corner notch that DrawBackColor shades. Example: a
                    ' horizontal Rect of (0,0,20,24) excludes columns 0 and 1 for rows 1 through
                    ' 22. The condition must stay identical to ClipSelf and DrawBackColor, or the
                    ' notch and the shading drift apart.
                    Dim elementRect As Rectangle = Me.Rect
                    Dim resultRegion As Region = MyBase.Region

                    If Me.IsVertical Then
                        resultRegion.Exclude(New Rectangle(elementRect.Left + 1, elementRect.Top, elementRect.Width - 2, 2))
                    Else
                        resultRegion.Exclude(New Rectangle(elementRect.Left, elementRect.Top + 1, 2, elementRect.Height - 2))
                    End If

                    Return resultRegion
                End If

                Return MyBase.Region
            End Get
        End Property

#End Region ' Region

#Region "WantsMouseHoverNotification"

        ''' <summary>
        ''' Returns true if the element wants mouse hover notifications.
        ''' </summary>
        Protected Overrides ReadOnly Property WantsMouseHoverNotification As Boolean
            Get
                ' There are no hover notifications, and so no hover tooltips, while customizing.
                If Me.ToolbarsManager Is Nothing OrElse Me.ToolbarsManager.Customizing Then
                    Return False
                End If
                Return True
            End Get
        End Property

#End Region ' WantsMouseHoverNotification

#Region "PositionChildElements"

        ''' <summary>
        ''' Resizes and positions any child elements.
        ''' </summary>
        Protected Overrides Sub PositionChildElements()
            Dim rectRect As Rectangle = Me.Rect
            Dim arrowBounds As Rectangle = New Rectangle(0, 0, 0, 0)
            Dim chevronBounds As Rectangle = New Rectangle(0, 0, 0, 0)

            ' Clear all of our children first
            '
            Me.ChildElements.Clear()

            ' In 2003 office style, we need to use the combined arrow-custom toolbar
            ' button bitmap.
            '
            ' --------------------------------------------------------------------------------
            '
            Dim quickCustomizeElement As ImageUIElementBase

            If Me.ToolbarsManager.MSColors IsNot Nothing AndAlso DockedPosition.Floating <> Me.Toolbar.DockedPosition Then
                quickCustomizeElement = Me.QuickCustomize2003Element
            Else
                quickCustomizeElement = Me.ArrowElement
            End If

            ' Only one of the two images is used: the combined 2003 bitmap when MSColors is set
            ' and the toolbar is docked, otherwise the plain arrow.
            arrowBounds.Size = quickCustomizeElement.Image.Size

            If Me.IsVertical Then
                ' For office 2003 style, use custom coordinates since we are adding extra padding.
                '
                ' -------------------------------------------------------------------------------
                If Me.ToolbarsManager.MSColors IsNot Nothing AndAlso DockedPosition.Floating <> Me.Toolbar.DockedPosition Then
                    If Me.QuickCustomizeTool.UseLargeImagesOnToolbarResolved Then
                        ' The arrow is right aligned 3 pixels in and centred vertically, plus 1
                        ' (large images) or 2 (small). Integer division rounds down. Example: Top
                        ' 0, Height 24, image 16 gives Y = (24 - 16) \ 2 + 1 = 5.
                        arrowBounds.Offset(rectRect.Right - arrowBounds.Width - 3,
                            rectRect.Top + (rectRect.Height - arrowBounds.Height) \ 2 + 1)
                    Else
                        ' BR02473
                        arrowBounds.Offset(rectRect.Right - arrowBounds.Width - 3,
                            rectRect.Top + (rectRect.Height - arrowBounds.Height) \ 2 + 2)
                    End If
                Else
                    arrowBounds.Offset(rectRect.Left + 5,
                        rectRect.Top + (rectRect.Height - arrowBounds.Height) \ 2
                        )
                End If
                ' -------------------------------------------------------------------------------
            Else
                ' For office 2003 style, use custom coordinates since we are adding extra padding.
                '
                ' -------------------------------------------------------------------------------
                If Me.ToolbarsManager.MSColors IsNot Nothing AndAlso DockedPosition.Floating <> Me.Toolbar.DockedPosition Then
                    If Me.QuickCustomizeTool.UseLargeImagesOnToolbarResolved Then
                        arrowBounds.Offset(rectRect.Left + (rectRect.Width - arrowBounds.Width) \ 2 + 1,
                            rectRect.Bottom - (5 + arrowBounds.Height))
                    Else
                        ' BR02473
                        arrowBounds.Offset(rectRect.Left + (rectRect.Width - arrowBounds.Width) \ 2 + 2, rectRect.Bottom - (3 + arrowBounds.Height))
                    End If
                Else
                    arrowBounds.Offset(rectRect.Left + (rectRect.Width - arrowBounds.Width) \ 2,
                        rectRect.Bottom - (5 + arrowBounds.Height))
                End If
                ' -------------------------------------------------------------------------------

                If Me.ToolbarsManager.IsXpOr2003OrVS2005Style AndAlso DockedPosition.Floating = Me.Toolbar.DockedPosition Then
                    ' Floating toolbars in XP, 2003 or VS2005 style raise the arrow one more
                    ' pixel.
                    arrowBounds.Offset(0, -1)
                End If
            End If

            quickCustomizeElement.Rect = arrowBounds
            Me.ChildElements.Add(quickCustomizeElement)

            ' The chevron is added only when tools have been bumped; otherwise the arrow is the
            ' only child.
            If Me.Toolbar.ToolsHaveBeenBumped Then
                Dim activeElement As ImageUIElementBase = Nothing

                If Me.ToolbarsManager.MSColors IsNot Nothing AndAlso DockedPosition.Floating <> Me.Toolbar.DockedPosition Then
                    activeElement = Me.QuickCustomizeBumped2003Element
                Else
                    activeElement = Me.ChevronElement
                End If

                chevronBounds.Size = activeElement.Image.Size

                If Me.IsVertical Then
                    If Me.ToolbarsManager.MSColors IsNot Nothing AndAlso DockedPosition.Floating <> Me.Toolbar.DockedPosition Then
                        If Me.QuickCustomizeTool.UseLargeImagesOnToolbarResolved Then
                            chevronBounds.Offset(rectRect.Left + 5, rectRect.Top + (rectRect.Height - chevronBounds.Height) \ 2 + 1)
                        Else
                            ' rectRect.Left + 3 looks better.
                            chevronBounds.Offset(rectRect.Left + 3, rectRect.Top + (rectRect.Height - chevronBounds.Height) \ 2 + 1)
                        End If
                    Else
                        chevronBounds.Offset(rectRect.Right - (chevronBounds.Width + 5),
                                             rectRect.Top + (rectRect.Height + 1 - chevronBounds.Height) \ 2)
                    End If
                Else
                    ' BR02473
                    If Me.ToolbarsManager.MSColors IsNot Nothing AndAlso DockedPosition.Floating <> Me.Toolbar.DockedPosition Then
                        If Me.QuickCustomizeTool.UseLargeImagesOnToolbarResolved Then
                            chevronBounds.Offset(rectRect.Left + (rectRect.Width - chevronBounds.Width) \ 2 + 1,
                                rectRect.Top + 5)
                        Else
                            chevronBounds.Offset(rectRect.Left + (rectRect.Width - chevronBounds.Width) \ 2 + 1,
                                rectRect.Top + 3)
                        End If
                    Else
                        ' Adding 1 before halving rounds the centring right. Example: Width 12,
                        ' chevron 5 gives (12 + 1 - 5) \ 2 = 4 instead of 3.
                        chevronBounds.Offset(rectRect.Left + (rectRect.Width + 1 - chevronBounds.Width) \ 2,
                            rectRect.Top + 5)

                        ' UWT705
                        ' Apply a one pixel offset in office 2003 style look.
                        '
                        If Me.ToolbarsManager.MSColors IsNot Nothing Then
                            If Me.QuickCustomizeTool.UseLargeImagesOnToolbarResolved Then
                                chevronBounds.Offset(1, 0)
                            Else
                                chevronBounds.Offset(1, -2)
                            End If
                        End If
                    End If
                End If

                activeElement.Rect = chevronBounds
                Me.ChildElements.Add(activeElement)
            End If

            ' After layout moves the element, the open popup's exclusion rectangle, shadows and
            ' contents are synced to the new screen position.
            If Me.QuickCustomizeTool.IsOpen Then
                Dim ctrl As Control = Me.Control
                If ctrl Is Nothing OrElse ctrl.IsDisposed OrElse ctrl.Disposing Then
                    ' Children are already positioned at this point; only the popup sync is
                    ' skipped when the control is gone.
                    Return
                End If

                Me.QuickCustomizeTool.MenuAgent.ExclusionRect = ctrl.RectangleToScreen(Me.Rect)
                Me.QuickCustomizeTool.MenuAgent.PositionSupplementalShadows()
                Me.QuickCustomizeTool.MenuAgent.PopupControl.ControlElement.DirtyChildElements()
                Me.QuickCustomizeTool.MenuAgent.PopupControl.Refresh()
            End If
        End Sub

#End Region ' PositionChildElements

#Region "Toolbar"

        ''' <summary>
        ''' Returns the associated Toolbar of type <see cref="UltraToolbar"/>. Returns null if there is no toolbar.
        ''' </summary>
        Public ReadOnly Property Toolbar As UltraToolbar
            Get
                ' This is not cached; it follows PrimaryContext, so InitializeElement retargets it
                ' at once.
                Return Me.QuickCustomizeTool.Toolbar
            End Get
        End Property

#End Region ' Toolbar

#Region "ToolbarsManager"

        ''' <summary>
        ''' ToolbarsManager owner of this element
        ''' </summary>
        ''' <value>UltraToolbarsManager that contains this element</value>
        Public ReadOnly Property ToolbarsManager As UltraToolbarsManager
            Get
                Return Me.Toolbar.ToolbarsManager
            End Get
        End Property

#End Region ' ToolbarsManager

#Region "ActiveBorders"

        ''' <summary>
        ''' Property: Returns true if borders should be drawn as though <see cref="QuickCustomizeToolUIElement"/> is active.
        ''' </summary>
        Protected Friend Overridable ReadOnly Property ActiveBorders As Boolean
            Get
                ' do nothing if we are moving it around
                If Me.ToolbarsManager.ToolBeingEdited IsNot Nothing Then
                    Return False
                End If

                ' Borders can go active when this toolbar holds the capture or no toolbar does.
                ' When another toolbar holds it, or a tool is being edited, they cannot.
                If Me.ToolbarsManager.ToolbarWithCapture Is Me.Toolbar Then
                    Return True
                End If

                If Me.ToolbarsManager.ToolbarWithCapture Is Nothing Then
                    Return True
                End If

                Return False
            End Get
        End Property

#End Region ' ActiveBorders

#Region "ArrowElement"

        Friend ReadOnly Property ArrowElement As ArrowUIElement
            Get
                Dim orientation As ArrowUIElement.ArrowOrientation

                ' Orientation is recomputed on every read, so the arrow follows a toolbar that
                ' changes between horizontal and vertical.
                If Me.IsVertical Then
                    orientation = ArrowUIElement.ArrowOrientation.Left
                Else
                    orientation = ArrowUIElement.ArrowOrientation.Down
                End If

                Dim arrowSize As ArrowUIElement.ArrowSize = Me.QuickCustomizeTool.ArrowSize

                If Me._arrowElement Is Nothing Then
                    Me._arrowElement = New ArrowUIElement(Me, Me.Toolbar.ToolbarsManager,
                        orientation, arrowSize)
                Else
                    Me._arrowElement.Initialize(orientation, arrowSize)
                End If

                Return Me._arrowElement
            End Get
        End Property

#End Region ' ArrowElement

#Region "ChevronElement"

        Friend ReadOnly Property ChevronElement As ChevronUIElement
            Get
                If Me._chevronElement Is Nothing Then
                    ' The bitmap is fetched only when the element is created. InitializeElement
                    ' clears the cache so the next read fetches it again.
                    Me._chevronElement = New ChevronUIElement(Me, Me.ToolbarsManager.GetChevronBitmap(True, Me.IsVertical))
                End If

                Return Me._chevronElement
            End Get
        End Property

#End Region ' ChevronElement

#Region "IsVertical"

        Friend ReadOnly Property IsVertical As Boolean
            Get
                Return Me.Toolbar.IsVertical
            End Get
        End Property

#End Region ' IsVertical

        ' Support for office 2003 style drop down.
        '
#Region "QuickCustomize2003Element"

        Friend ReadOnly Property QuickCustomize2003Element As ImageUIElementBase
            Get
                If Me._quickCustomize2003Element Is Nothing Then
                    Me._quickCustomize2003Element = New QuickCustomize2003UIElement(Me, Me.Toolbar)
                Else
                    Me._quickCustomize2003Element.Initialize(Me.Toolbar)
                End If

                Return Me._quickCustomize2003Element
            End Get
        End Property

#End Region ' QuickCustomize2003Element

        ' Support for office 2003 style drop down.
        '
#Region "QuickCustomizeBumped2003Element"

        Friend ReadOnly Property QuickCustomizeBumped2003Element As ImageUIElementBase
            Get
                If Me._quickCustomizeBumped2003Element Is Nothing Then
                    Me._quickCustomizeBumped2003Element = New QuickCustomizeBumped2003UIElement(Me, Me.Toolbar)
                Else
                    Me._quickCustomizeBumped2003Element.Initialize(Me.Toolbar)
                End If

                Return Me._quickCustomizeBumped2003Element
            End Get
        End Property

#End Region ' QuickCustomizeBumped2003Element

#Region "QuickCustomizeTool"

        Friend ReadOnly Property QuickCustomizeTool As QuickCustomizeTool
            Get
                ' UWT1195
                '
                Return TryCast(Me.PrimaryContext, QuickCustomizeTool)
            End Get
        End Property

#End Region ' QuickCustomizeTool

        ' UWT1195
        '
        Friend Sub InitializeElement(ByVal toolbar As UltraToolbar)
            ' This retargets a reused element at another toolbar. The arrow and chevron caches are
            ' dropped; the 2003 elements pick up the toolbar on their next read.
            Me.PrimaryContext = toolbar.QuickCustomizeTool
            Me._chevronElement = Nothing
            Me._arrowElement = Nothing
        End Sub

#Region "DropDownPopupMenu"

        ''' <summary>
        ''' Displays a popup menu for the <see cref="QuickCustomizeTool"/>.
        ''' </summary>
        Private Sub DropDownPopupMenu(ByVal delay As Boolean, ByVal closeIfAlreadyOpen As Boolean)
            Dim ctrl As Control = Me.Control

            If ctrl Is Nothing OrElse ctrl.IsDisposed OrElse ctrl.Disposing Then
                Return
            End If

            ' Pass in the screen coordinates of the element as the drop down region.
            '
            Dim rectScreen As Rectangle = ctrl.RectangleToScreen(Me.Rect)

            Dim ddPos As DropDownPosition = CType(If(Me.IsVertical, 1, 0), DropDownPosition)
            Dim ptDropDown As Point
            ' Calculate the drop down position based on the quick customize tool's dock location.
            '
            If Me.IsVertical Then
                ' Vertical toolbars anchor the popup at the element's top-left corner; horizontal
                ' toolbars anchor it at the bottom-right corner.
                ptDropDown = Me.Control.PointToScreen(New Point(Me.Rect.X, Me.Rect.Top))
            Else
                ptDropDown = Me.Control.PointToScreen(New Point(Me.Rect.Right, Me.Rect.Bottom))
            End If

            ' Drop-down animation is disabled only for horizontal toolbars.
            Dim fDisableAnimation As Boolean = If(Me.IsVertical, False, True)

            ' The element's screen rectangle is passed as the drop down region.
            Me.Toolbar.QuickCustomizeTool.DropDown(Me.Control, ptDropDown, rectScreen,
                ddPos, delay, closeIfAlreadyOpen, fDisableAnimation, True, Nothing)
        End Sub

#End Region ' DropDownPopupMenu
    End Class

#End Region ' QuickCustomizeToolUIElement Class

#Region "ResetToolbarMenuItem Class"

    ''' <summary>
    ''' This is the menu entry that restores a toolbar to its default state. It shows
    ''' ResetToolbarLiteral as its text.
    ''' </summary>
    Friend Class ResetToolbarMenuItem
        Inherits SpecialCommandMenuItemBase

#Region "Member Vars"

        Private _toolbar As UltraToolbar

#End Region ' Member Vars

#Region "Constructor"

        Friend Sub New(ByVal toolbar As UltraToolbar, ByVal menuAgent As MenuAgentBase)
            MyBase.New(menuAgent)
            Me._toolbar = toolbar
        End Sub

#End Region ' Constructor

#Region "Base Class Overrides"

#Region "GetMenuUIElement"

        Protected Overrides Function GetMenuUIElement(ByVal parentElement As UIElement, ByVal previousElement As UIElement) As UIElement
            Dim el As ResetToolbarUIElement = Nothing
            ' The previous element is reused only if it is exactly a ResetToolbarUIElement, not a
            ' subclass, and has the same parent. Either way the element is initialized with this
            ' item.
            If previousElement IsNot Nothing AndAlso previousElement.GetType() Is GetType(ResetToolbarUIElement) AndAlso
                previousElement.Parent Is parentElement Then
                el = TryCast(previousElement, ResetToolbarUIElement)
            End If

            If el Is Nothing Then
                el = New ResetToolbarUIElement(parentElement, Me)
            End If

            el.InitializeElement(Me)
            Return el
        End Function

#End Region ' GetMenuUIElement

#Region "GetMenuUIElementType"

        ''' <summary>
        ''' Return the type for the menu item ui element.
        ''' </summary>
        ''' <returns></returns>
        Protected Friend Overrides Function GetMenuUIElementType() As Type
            Return GetType(ResetToolbarUIElement)
        End Function

#End Region ' GetMenuUIElementType

#Region "IsFirstInGroup"

        ''' <summary>
        ''' Indicates if the item is first in a group.
        ''' </summary>
        Protected Friend Overrides ReadOnly Property IsFirstInGroup As Boolean
            ' ensure the tool always starts a group when the customize toolbar is preceeded by other
            ' items in the menu.
            '
            Get
                ' This always starts a new group, so a separator precedes it when other items come
                ' first.
                Return True
            End Get
        End Property

#End Region ' IsFirstInGroup

#Region "IsSameMenuItem"

        Friend Overrides Function IsSameMenuItem(ByVal menuItem As MenuItemBase) As Boolean
            Dim resetTbMenuItem As ResetToolbarMenuItem = TryCast(menuItem, ResetToolbarMenuItem)

            ' Two reset items are the same when they refer to the same toolbar instance.
            Return (resetTbMenuItem IsNot Nothing AndAlso resetTbMenuItem._toolbar Is Me._toolbar)
        End Function

#End Region ' IsSameMenuItem

#Region "OnClick"

        Protected Friend Overrides Sub OnClick()
            ' Clicking restores the toolbar's default state.
            Me._toolbar.ResetState()
        End Sub

#End Region ' OnClick

#Region "Text"

        ''' <summary>
        ''' Returns the text for this item.
        ''' </summary>
        Protected Friend Overrides ReadOnly Property Text As String
            Get
                Return Me.ToolbarsManager.ResetToolbarLiteral
            End Get
        End Property

#End Region ' Text

#End Region ' Base Class Overrides

#Region "Properties"

        Friend ReadOnly Property Toolbar As UltraToolbar
            Get
                Return Me._toolbar
            End Get
        End Property

#End Region ' Properties
    End Class

#End Region ' ResetToolbarMenuItem Class

#Region "ResetToolbarUIElement Class"

    ''' <summary>
    ''' Element used to represent the reset toolbar menu item
    ''' </summary>
    Public Class ResetToolbarUIElement
        Inherits SpecialCommandMenuItemUIElement

#Region "Constructor"

        Friend Sub New(ByVal parent As UIElement, ByVal menuItem As MenuItemBase)
            MyBase.New(parent, menuItem)
        End Sub

#End Region ' Constructor

    End Class

#End Region ' ResetToolbarUIElement Class

End Namespace
