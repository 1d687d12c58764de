' Paints the grab strip at the top of a popup menu and turns a left-button drag on it into a drag
' of the menu agent's TearawayTool, run by the toolbars manager. The look depends on the manager's
' Style: Office2000 gets no grip and no border, OfficeXP gets horizontal lines, and other styles
' get a row of dots. DrawAsActive drives the highlight colours, border and grip, and reads the
' mouseInElement flag that the mouse enter and leave handlers keep. The manager and menu agent are
' both reached through the hosting control, which must be a PopupControlBase. The tooltip is shown
' only in the manager's immediate mode, which a hover turns on.
Imports System.Drawing
Imports System.Windows.Forms

Namespace Infragistics.Win.UltraWinToolbars

#Region "PopupMenuTearawayStripUIElement"

    Public Class PopupMenuTearawayStripUIElement
        Inherits UIElement

#Region "Member Variables"

        ''' <summary>
        ''' Set in OnMouseEnter and cleared in OnMouseLeave; DrawAsActive reads it to decide the
        ''' hover highlight.
        ''' </summary>
        Private mouseInElement As Boolean = False
        ''' <summary>
        ''' Stops DisplayToolTip from showing the tooltip again on every mouse move, and lets
        ''' HideToolTip hide only a tooltip this element showed.
        ''' </summary>
        Private toolTipDisplayed As Boolean = False

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        ''' <param name="parent">The parent element.</param>
        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub
#End Region

#Region "BorderStyle Property"

        ''' <summary>
        ''' Returns the border style for the element
        ''' </summary>
        Public Overrides ReadOnly Property BorderStyle() As Infragistics.Win.UIElementBorderStyle
            Get
                ' Office2000 strips get no border; DrawBorders also draws its own rectangle only
                ' while the strip is active.
                Select Case Me.ToolbarsManager.Style
                    Case Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2000
                        Return Infragistics.Win.UIElementBorderStyle.None

                    Case Else
                        Return Infragistics.Win.UIElementBorderStyle.Solid

                End Select
            End Get
        End Property
#End Region

#Region "Cursor Property"

        ''' <summary>
        ''' Returns the cursor to use when the mouse is over the element.
        ''' </summary>
        Public Overrides ReadOnly Property Cursor() As System.Windows.Forms.Cursor
            Get
                ' While customizing, the strip keeps the base cursor so it does not offer a drag;
                ' otherwise SizeAll signals that the menu can be dragged off.
                If Me.ToolbarsManager.Customizing = True Then
                    Return MyBase.Cursor
                End If

                Return Cursors.SizeAll

            End Get
        End Property
#End Region

#Region "DrawAsActive Property"

        ''' <summary>
        ''' Indicates if the element should be drawn in the active state
        ''' </summary>
        Protected Friend Overridable ReadOnly Property DrawAsActive() As Boolean
            Get
                ' A drag in progress wins over everything else, so the strip stays highlighted
                ' even in edit mode or while customizing.
                If Me.ToolbarsManager.IsTearawayBeingDragged(Me.MenuAgent.TearawayTool) = True Then
                    Return True
                Else

                    If Me.ToolbarsManager.IsInEditMode = True Then
                        Return False
                    End If

                    ' Without a drag, the strip is highlighted only while the mouse is over it and
                    ' the manager is not customizing.
                    Return Me.mouseInElement AndAlso Me.ToolbarsManager.Customizing = False
                End If
            End Get
        End Property
#End Region

#Region "MenuAgent Property"

        Friend ReadOnly Property MenuAgent As MenuAgentBase
            Get
                Return Me.PopupControl.MenuAgent
            End Get
        End Property
#End Region

#Region "PopupControl Property"

        Friend ReadOnly Property PopupControl As PopupControlBase
            Get
                ' MenuAgent and ToolbarsManager both go through this cast, so they depend on the
                ' element being hosted on a PopupControlBase.
                Return TryCast(Me.Control, PopupControlBase)
            End Get
        End Property
#End Region

#Region "ToolbarsManager Property"

        Friend ReadOnly Property ToolbarsManager As UltraToolbarsManager
            Get
                Return Me.PopupControl.ToolbarsManager
            End Get
        End Property
#End Region

#Region "DrawBorders"

        Protected Overrides Sub DrawBorders(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
            ' An inactive strip draws no outline and relies on its background colour alone.
            If Me.DrawAsActive = False Then
                Exit Sub
            End If

            Dim appearance As New AppearanceData

            Dim requestedProps As AppearancePropFlags = AppearancePropFlags.BorderColor

            ' The overridden InitAppearance picks the border colour from the style and the active
            ' state.
            Me.InitAppearance(appearance, requestedProps)

            Dim pen As Pen = drawParams.GetPen(Infragistics.Win.DrawCache.PenType.Solid, appearance.BorderColor)

            Dim bounds As Rectangle = Me.Rect
            ' DrawRectangle covers Width+1 by Height+1 pixels, so each side is shrunk by one to
            ' keep the right and bottom edges inside the element; a 100x8 rect then spans x to
            ' x+99.
            bounds.Width -= 1
            bounds.Height -= 1

            drawParams.Graphics.DrawRectangle(pen, bounds)
        End Sub
#End Region

#Region "DrawForeground"

        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            ' Office2000 draws no grip at all.
            Select Case Me.ToolbarsManager.Style
                Case ToolbarStyle.Office2000
                    Return

                Case ToolbarStyle.OfficeXP
                    Me.DrawForegroundOfficeXP(drawParams)

                Case Else
                    Me.DrawForegroundOffice2003(drawParams)
            End Select
        End Sub

        Private Sub DrawForegroundOfficeXP(ByVal drawParams As UIElementDrawParams)
            Dim bounds As Rectangle = Me.Rect
            ' The grip is 32 pixels wide, or half the strip's width when the strip is narrower
            ' than that; a 20-pixel strip gives width 10 and left = X+5.
            Dim width As Integer = 32

            If width > bounds.Width Then
                width = bounds.Width \ 2
            End If

            Dim left As Integer = bounds.X + ((bounds.Width - width) \ 2)
            Dim top As Integer = 0

            If Me.DrawAsActive = True Then
                top = bounds.Y + 2

                ' Active: two ControlText lines at Y+2 and Y+4. Inactive: three ControlDark lines
                ' at Y, Y+2 and Y+4.
                For lineTop As Integer = 0 To 2 Step 2
                    drawParams.Graphics.DrawLine( _
                        drawParams.GetPen(Infragistics.Win.DrawCache.PenType.Solid, System.Drawing.SystemColors.ControlText), _
                        New Point(left, top + lineTop), _
                        New Point(left + width, top + lineTop))
                Next

            Else
                top = bounds.Y

                For lineTop As Integer = 0 To 4 Step 2
                    drawParams.Graphics.DrawLine( _
                        drawParams.GetPen(Infragistics.Win.DrawCache.PenType.ControlDark, System.Drawing.SystemColors.ControlDark), _
                        New Point(left, top + lineTop), _
                        New Point(left + width, top + lineTop))
                Next
            End If
        End Sub

        Private Sub DrawForegroundOffice2003(ByVal drawParams As UIElementDrawParams)
            Dim bounds As Rectangle = Me.Rect

            Dim boxOuterColor As System.Drawing.Brush

            ' The dark dot colour comes from the manager's colour table when it has one, otherwise
            ' from the default Office2003 table.
            If Me.ToolbarsManager.MSColors IsNot Nothing Then
                boxOuterColor = Utilities.CreateSolidBrush(Me.ToolbarsManager.MSColors.GrabHandleDarkSquare)
            Else
                boxOuterColor = Utilities.CreateSolidBrush(Office2003ColorTable.Colors.GrabHandleDarkSquare)
            End If

            Dim boxInnerColor As System.Drawing.Brush = System.Drawing.Brushes.White

            ' The grip is 72 pixels wide, or half the strip's width when the strip is narrower.
            Const width As Integer = 72

            Dim actualWidth As Integer = width
            If actualWidth > bounds.Width Then
                actualWidth = bounds.Width \ 2
            End If

            Dim left As Integer = (bounds.X + (bounds.Width - actualWidth) \ 2)
            Dim top As Integer = bounds.Y + 2

            ' Each dot takes 4 pixels, so (actualWidth+1)\4 dots are drawn; 72 gives 18 dots. The
            ' white square is offset by one and the dark square is painted over it, leaving a
            ' white L on the dot's lower right.
            For count As Integer = 0 To ((actualWidth + 1) \ 4) - 1
                drawParams.Graphics.FillRectangle(boxInnerColor, left + 1, top + 1, 2, 2)
                drawParams.Graphics.FillRectangle(boxOuterColor, left, top, 2, 2)

                left += 4
            Next

            ' Only the brush created above is disposed; the White brush comes from the shared
            ' Brushes class.
            boxOuterColor.Dispose()

        End Sub
#End Region

#Region "DisplayToolTip"
        Private Sub DisplayToolTip()
            ' Shows the tooltip once, and only in immediate mode, which OnMouseHover turns on;
            ' later mouse moves then do nothing here.
            If (Not Me.toolTipDisplayed) AndAlso Me.ToolbarsManager.ImmediateToolTipDisplayMode Then
                Me.ToolbarsManager.DisplayToolTip(SR.GetString("TearawayToolTip"))

                Me.toolTipDisplayed = True
            End If
        End Sub
#End Region

#Region "HideToolTip"
        Private Sub HideToolTip()
            If Me.toolTipDisplayed Then
                Me.ToolbarsManager.HideToolTip()

                Me.toolTipDisplayed = False
            End If

            ' Immediate mode is cleared even when no tooltip was shown, so showing it again needs
            ' a new hover.
            Me.ToolbarsManager.ImmediateToolTipDisplayMode = False
        End Sub
#End Region

#Region "InitAppearance"

        Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)
            ' The background is chosen by style and by active state; the same DrawAsActive test
            ' also drives the border and the grip.
            Select Case Me.ToolbarsManager.Style
                Case ToolbarStyle.OfficeXP
                    If Me.DrawAsActive = True Then
                        appearance.BackColor = Infragistics.[Shared].XPItemColor.HighlightMouseOver
                    Else
                        ' A menu hosting controls gets a darkened Control colour instead of the XP
                        ' icon-area colour.
                        If Me.MenuAgent.IsControlContainer Then
                            appearance.BackColor = UltraToolbarsManager.DarkenColor(System.Drawing.SystemColors.Control, 20)
                        Else
                            appearance.BackColor = Infragistics.[Shared].XPItemColor.MenuIconArea
                        End If
                    End If

                Case Else
                    If Not (Me.ToolbarsManager.MSColors Is Nothing) Then
                        If Me.DrawAsActive Then
                            appearance.BackColor = Me.ToolbarsManager.MSColors.HighlightPopupMenuItem
                        Else
                            appearance.BackColor = Me.ToolbarsManager.MSColors.TearawayStrip
                        End If
                    ElseIf Me.DrawAsActive Then
                        appearance.BackColor = System.Drawing.SystemColors.Highlight
                    Else
                        appearance.BackColor = UltraToolbarsManager.DarkenColor(System.Drawing.SystemColors.Control, 20)
                    End If
            End Select

            ' The parent can't provide this one because the default in itemBase is white.
            requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
            ' The foreground is always the manager's default fore colour.
            appearance.ForeColor = Me.ToolbarsManager.DefaultForeColor

            ' The parent can't provide this one because the default in itemBase is black.
            requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
            ' XP active uses the XP highlight border and other active styles use the colour
            ' table's tool border when one exists; anything else falls back to the default fore
            ' colour.
            If Me.DrawAsActive AndAlso Me.ToolbarsManager.Style = ToolbarStyle.OfficeXP Then
                appearance.BorderColor = Infragistics.[Shared].XPItemColor.HighlightBorder
            ElseIf Me.DrawAsActive AndAlso _
                (Not Me.ToolbarsManager.MSColors Is Nothing) Then
                appearance.BorderColor = Me.ToolbarsManager.MSColors.ToolBorder
            Else
                appearance.BorderColor = Me.ToolbarsManager.DefaultForeColor
            End If
            ' The image flag is cleared so no image is resolved from the parent; GetImageElement
            ' supplies none either.
            requestedProps = requestedProps And Not AppearancePropFlags.Image

        End Sub

#End Region

#Region "OnMouseEnter"
        Protected Overrides Sub OnMouseEnter()
            ' Call the base before setting the locally referenced variables
            MyBase.OnMouseEnter()
            ' Set before DrawAsActive is read below, so the hover highlight applies right away.
            Me.mouseInElement = True

            If Not Me.MenuAgent Is Nothing Then
                ' Entering the strip closes any open submenus and clears pending dropdown or
                ' closeup requests, as moving onto another menu item would.
                Me.MenuAgent.CloseOpenSubmenuTools(Nothing, False)
            End If

            If Not Me.ToolbarsManager Is Nothing Then
                Me.ToolbarsManager.DropdownCloseupManager.ClearPendingRequests()
            End If

            ' When highlighted, the strip takes over from menu items: no tool stays active, items
            ' are marked inactive, and the parent is repainted.
            If Me.DrawAsActive Then
                Me.ToolbarsManager.InternalSetActiveTool(Nothing, False, False)

                Me.MenuAgent.MenuItemsActivated = False

                Me.DisplayToolTip()

                Me.Parent.Invalidate(False)

            End If

            ' Make sure we dirty our child elements so they can paint
            ' their mouse in states etc correctly.
            '
            Me.DirtyChildElements()
        End Sub
#End Region

#Region "OnMouseHover"
        Protected Overrides Sub OnMouseHover()
            ' A hover turns on immediate mode, so the DisplayToolTip call can now show the
            ' tooltip.
            Me.ToolbarsManager.ImmediateToolTipDisplayMode = True
            Me.DisplayToolTip()
        End Sub
#End Region

#Region "OnMouseLeave"
        Protected Overrides Sub OnMouseLeave()
            ' Call the base before setting the locally referenced variables
            MyBase.OnMouseLeave()

            ' Turn off flag.
            Me.mouseInElement = False

            ' Leaving hides any tooltip and turns immediate mode off.
            Me.HideToolTip()

            ' Dirty the element to run the mouse out logic...
            '
            Me.DirtyChildElements()
        End Sub
#End Region

#Region "OnMouseDown"

        Protected Overrides Function OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As Infragistics.Win.UIElement) As Boolean

            ' Only the left button starts a drag, and only when not customizing or when in design
            ' mode.
            If (e.Button And System.Windows.Forms.MouseButtons.Left) = System.Windows.Forms.MouseButtons.Left Then

                If Me.ToolbarsManager.Customizing = False OrElse Me.ToolbarsManager.IsDesignMode = True Then

                    Dim popup As System.Windows.Forms.Control = Me.PopupControl
                    ' A missing or disposing popup ends handling without capturing the mouse.
                    If popup Is Nothing OrElse popup.IsDisposed OrElse popup.Disposing = True Then
                        Return False
                    End If

                    ' Capturing the mouse sends later moves and the button-up here even after the
                    ' pointer leaves the strip; OnMouseMove checks this capture.
                    captureMouseForElement = Me
                    Me.HideToolTip()

                    Me.Parent.Invalidate(False)

                    Dim mousePos As Point = System.Windows.Forms.Control.MousePosition
                    mousePos = Me.PopupControl.PointToClient(mousePos)

                    ' The rectangle spans the popup's full width and 32 pixels centred on the
                    ' pointer's Y; with the pointer at client Y 5 and a 150-wide popup it is (0,
                    ' -11, 150, 32), then converted to screen coordinates for the manager.
                    Dim constrainRect As New Rectangle(0, mousePos.Y - 16, Me.PopupControl.Width, 32)

                    Me.ToolbarsManager.OnDragTearawayBegin(Me.MenuAgent.TearawayTool, mousePos, Me.PopupControl.RectangleToScreen(constrainRect))

                    Return True
                End If
            End If

            Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)

        End Function
#End Region

#Region "OnMouseMove"
        Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
            ' While dragging, moves are forwarded only as long as this element still holds the
            ' capture; losing the capture ends the drag.
            If Me.ToolbarsManager.IsTearawayBeingDragged(Me.MenuAgent.TearawayTool) Then
                If Me.PopupControl.ControlElement.ElementWithMouseCapture Is Me Then
                    Me.ToolbarsManager.OnDragTearawayMove()
                Else
                    Me.ToolbarsManager.OnDragTearawayEnd()
                End If
            Else
                ' When not dragging, this only shows the tooltip if a hover has already turned on
                ' immediate mode.
                Me.DisplayToolTip()
                MyBase.OnMouseMove(e)
            End If
        End Sub
#End Region

#Region "OnMouseUp"

        Protected Overrides Function OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
            ' Releasing any button ends a drag in progress before the base handling runs.
            If Me.ToolbarsManager.IsTearawayBeingDragged(Me.MenuAgent.TearawayTool) Then
                Me.ToolbarsManager.OnDragTearawayEnd()
            End If

            Return MyBase.OnMouseUp(e)
        End Function

#End Region

#Region "WantsMouseHoverNotification"

        Protected Overrides ReadOnly Property WantsMouseHoverNotification As Boolean
            Get
                ' Needed so that OnMouseHover is called and the tooltip can switch into immediate
                ' mode.
                Return True
            End Get
        End Property
#End Region

#Region "GetImageElement"

        Protected Friend Overridable Function GetImageElement(ByVal oldElements As UIElementsCollection, ByVal rectParent As Rectangle) As ImageUIElementBase
            ' The strip supplies no image element.
            Return Nothing
        End Function
#End Region

#Region "PositionChildElements"

        ''' <summary>
        ''' No child elements are created; the grip is painted directly in DrawForeground.
        ''' </summary>
        Protected Overrides Sub PositionChildElements()
        End Sub
#End Region

    End Class
#End Region

End Namespace
