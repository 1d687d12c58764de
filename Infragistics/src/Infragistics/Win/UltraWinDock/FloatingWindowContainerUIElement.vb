' Draws the frame of a floating dock window, hit-tests its border, and lets the user resize the
' window by dragging that border. GetAdjustableAreaFromPoint maps a point to a BorderEdge, and
' both the cursor lookup and the adjustable-area test rely on that mapping. A left press on the
' border starts a resize in a FormResizeData created on first use, with size limits taken from the
' DockAreaPane. While this element holds mouse capture, moves are passed on in screen coordinates.
' Releasing the mouse commits the resize, while losing capture or a disposed control cancels it.
' Border widths come from the system frame border size, and DrawTheme paints themed frame pieces
' and a caption within them.
Imports System.Windows.Forms
Imports System.Drawing

Namespace Infragistics.Win.UltraWinDock

    ''' <summary>
    ''' UIElement for the FloatingWindowContainer.
    ''' </summary>
    Public Class FloatingWindowContainerUIElement
        Inherits ControlUIElementBase

#Region "Member Vars"

        ''' <summary>
        ''' Kept for the life of the element so that one resize session, from mouse down through
        ''' moves to mouse up, always works on the same state.
        ''' </summary>
        Private m_resizeData As FormResizeData = Nothing

#End Region

#Region "Constructor"

        Public Sub New(ByVal floatingWindow As FloatingWindowContainer, ByVal manager As UltraDockManager)
            MyBase.New(floatingWindow, manager)
        End Sub

#End Region

#Region "Properties"

        Public ReadOnly Property DockAreaPane() As DockAreaPane
            Get
                ' The control passed to the constructor is a FloatingWindowContainer, so the cast
                ' holds. The pane it returns can be Nothing, which is why callers test it.
                Return DirectCast(Control, FloatingWindowContainer).DockAreaPane
            End Get
        End Property

        Public Overrides ReadOnly Property Adjustable() As Boolean
            Get
                Dim pane As DockAreaPane = Me.DockAreaPane
                ' Only an explicit True counts. A resolved value of Default or False makes the
                ' whole border non-adjustable, so no resize cursor appears and no resize starts.
                Return pane IsNot Nothing AndAlso pane.SettingsResolved.AllowResize = DefaultableBoolean.True
            End Get
        End Property

        Public Overrides ReadOnly Property RectInsideBorders() As Rectangle
            Get
                ' Content is laid out in the form's display rectangle rather than in Rect reduced
                ' by GetBorderWidths.
                Return Control.DisplayRectangle
            End Get
        End Property

        Private ReadOnly Property ResizeData() As FormResizeData
            Get
                If m_resizeData Is Nothing Then
                    ' FormResizeData needs a Form, so this cast assumes the floating container is
                    ' a Form.
                    m_resizeData = New FormResizeData(DirectCast(Control, Form))
                End If

                Return m_resizeData
            End Get
        End Property

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Return UIElementBorderStyle.Raised
            End Get
        End Property

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' A point counts as on an edge when it lies within the system frame border size of that
        ''' edge. A point on the top or bottom edge but away from the corners gets a wider corner
        ''' zone, widened by the tool-window caption button width; the same applies vertically on
        ''' the left and right edges. For example, with bounds starting at X=0, a border width of 4
        ''' and a button width of 16, the point (10, 0) is on top but not left (10 &gt; 4). After
        ''' widening it is left (10 &lt;= 20), so the result is TopLeft.
        ''' </summary>
        Private Function GetAdjustableAreaFromPoint(ByVal pt As Point) As BorderEdge
            If Not Adjustable Then
                Return BorderEdge.None
            End If

            Dim borderSize As Size = SystemInformation.FrameBorderSize
            Dim bounds As Rectangle = Rect

            Dim onTop As Boolean = pt.Y <= bounds.Y + borderSize.Height
            Dim onBottom As Boolean = pt.Y >= bounds.Bottom - borderSize.Height
            Dim onLeft As Boolean = pt.X <= bounds.X + borderSize.Width
            Dim onRight As Boolean = pt.X >= bounds.Right - borderSize.Height

            If onBottom OrElse onTop Then
                If Not onLeft AndAlso Not onRight Then
                    Dim buttonSize As Size = SystemInformation.ToolWindowCaptionButtonSize
                    onLeft = pt.X <= bounds.X + borderSize.Width + buttonSize.Width
                    onRight = pt.X >= bounds.Right - borderSize.Height - buttonSize.Width
                End If
            ElseIf onLeft OrElse onRight Then
                If Not onTop AndAlso Not onBottom Then
                    Dim buttonSize As Size = SystemInformation.ToolWindowCaptionButtonSize
                    onTop = pt.Y <= bounds.Y + borderSize.Height + buttonSize.Height
                    onBottom = pt.Y >= bounds.Bottom - borderSize.Height - buttonSize.Height
                End If
            End If

            ' Corners are tested before plain edges, so a point flagged on two edges resolves to
            ' the diagonal.
            If onTop Then
                If onLeft Then
                    Return BorderEdge.TopLeft
                End If
                If onRight Then
                    Return BorderEdge.TopRight
                End If
                Return BorderEdge.Top
            End If

            If onBottom Then
                If onLeft Then
                    Return BorderEdge.BottomLeft
                End If
                If onRight Then
                    Return BorderEdge.BottomRight
                End If
                Return BorderEdge.Bottom
            End If

            If onLeft Then
                Return BorderEdge.Left
            End If

            If onRight Then
                Return BorderEdge.Right
            End If

            Return BorderEdge.None
        End Function

#End Region

#Region "Overrides"

        ''' <summary>
        ''' Returns Nothing away from the border. Opposite corners share one diagonal cursor, and
        ''' opposite edges share one straight cursor.
        ''' </summary>
        Public Overrides Function GetAdjustableCursor(ByVal point As Point) As Cursor
            If Not Adjustable Then
                Return Nothing
            End If

            Dim edge As BorderEdge = GetAdjustableAreaFromPoint(point)

            Select Case edge
                Case BorderEdge.Top, BorderEdge.Bottom
                    Return Cursors.SizeNS
                Case BorderEdge.TopLeft, BorderEdge.BottomRight
                    Return Cursors.SizeNWSE
                Case BorderEdge.TopRight, BorderEdge.BottomLeft
                    Return Cursors.SizeNESW
                Case BorderEdge.Left, BorderEdge.Right
                    Return Cursors.SizeWE
                Case Else
                    Return Nothing
            End Select
        End Function

        Public Overrides Function PointInAdjustableArea(ByVal point As Point) As Boolean
            If Not Adjustable Then
                Return False
            End If

            Return GetAdjustableAreaFromPoint(point) <> BorderEdge.None
        End Function

        Protected Overrides Sub DrawBorders(ByRef drawParams As UIElementDrawParams)
            MyBase.DrawBorders(drawParams)
        End Sub

        ''' <summary>
        ''' Both the style and the sides arguments are ignored. Left and right use the frame border
        ''' width, and top and bottom use the frame border height.
        ''' </summary>
        Public Overrides Function GetBorderWidths(ByVal style As UIElementBorderStyle, ByVal sides As Border3DSide) As UIElementBorderWidths
            Dim widths As UIElementBorderWidths
            Dim frameSize As Size = SystemInformation.FrameBorderSize

            widths.Right = frameSize.Width
            widths.Left = widths.Right
            widths.Bottom = frameSize.Height
            widths.Top = widths.Bottom

            Return widths
        End Function

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            ' Fills in BorderColor only when it was requested and not already set. Focus picks the
            ' active or inactive border colour.
            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor) AndAlso _
                (requestedProps And AppearancePropFlags.BorderColor) = AppearancePropFlags.BorderColor Then

                If Control.Focused Then
                    appearance.BorderColor = SystemColors.ActiveBorder
                Else
                    appearance.BorderColor = SystemColors.InactiveBorder
                End If

                ' Clears the flag so that the base class does not resolve BorderColor again and
                ' overwrite the value chosen here.
                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
            End If

            MyBase.InitAppearance(appearance, requestedProps)
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            ' Capture exists only after OnMouseDown set captureMouseForElement, so ordinary
            ' hovering never reaches ResizeData. FormResizeData works in screen points, so the
            ' client point is converted first.
            If Control IsNot Nothing AndAlso Not Control.IsDisposed AndAlso Not Control.Disposing AndAlso HasCapture Then
                ResizeData.ProcessMouseMove(Control.PointToScreen(New Point(e.X, e.Y)))
            End If

            MyBase.OnMouseMove(e)
        End Sub

        Protected Overrides Function OnMouseUp(ByVal e As MouseEventArgs) As Boolean
            ' With the control gone the resize is canceled, which restores the original bounds.
            ' Otherwise it is committed at the release point. EndResize does nothing when no
            ' resize was started, so plain clicks pass through harmlessly.
            If Control Is Nothing OrElse Control.IsDisposed OrElse Control.Disposing Then
                ResizeData.EndResize(Point.Empty, True)
            Else
                ResizeData.EndResize(Control.PointToScreen(New Point(e.X, e.Y)), False)
            End If

            Return MyBase.OnMouseUp(e)
        End Function

        Protected Overrides Sub OnCaptureAborted()
            ' Losing capture in the middle of a drag cancels the resize, which restores the bounds
            ' saved when it started.
            ResizeData.EndResize(Point.Empty, True)
            MyBase.OnCaptureAborted()
        End Sub

        Protected Overrides Function OnMouseDown(ByVal e As MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            ' Only a left-button press inside the adjustable area can start a resize. Every other
            ' press falls through to the base handling.
            If Not adjustableArea OrElse (e.Button And MouseButtons.Left) <> MouseButtons.Left Then
                Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
            End If

            If Control Is Nothing OrElse Control.IsDisposed OrElse Control.Disposing Then
                Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
            End If

            Dim pt As New Point(e.X, e.Y)
            Dim edge As BorderEdge = GetAdjustableAreaFromPoint(pt)
            Dim pane As DockAreaPane = Me.DockAreaPane

            ' The pane's minimum and maximum are sizes of the client area, so the frame thickness
            ' is added to turn them into whole-window sizes. A value of zero or less means no
            ' limit: the minimum stays as it is, and the maximum becomes the system maximum track
            ' size. For example, a 208x158 window with a 200x150 display rectangle has an 8x8
            ' border, so a pane minimum width of 100 becomes 108.
            If pane IsNot Nothing AndAlso pane.SettingsResolved.AllowResize <> DefaultableBoolean.False Then
                Dim minSize As Size = pane.MinimumSizeResolved
                Dim maxSize As Size = pane.MaximumSizeResolved
                Dim borderSize As New Size(Control.Size.Width - Control.DisplayRectangle.Width, Control.Size.Height - Control.DisplayRectangle.Height)

                If minSize.Width > 0 Then
                    minSize.Width += borderSize.Width
                End If

                If minSize.Height > 0 Then
                    minSize.Height += borderSize.Height
                End If

                If maxSize.Width > 0 Then
                    maxSize.Width += borderSize.Width
                Else
                    maxSize.Width = SystemInformation.MaxWindowTrackSize.Width
                End If

                If maxSize.Height > 0 Then
                    maxSize.Height += borderSize.Height
                Else
                    maxSize.Height = SystemInformation.MaxWindowTrackSize.Height
                End If

                ' StartResize returns False when the edge is None. In that case the press goes to
                ' the base class. On success the element requests capture and reports the press as
                ' handled.
                If ResizeData.StartResize(Control.PointToScreen(pt), edge, minSize, maxSize) Then
                    captureMouseForElement = Me
                    Return True
                End If
            End If

            Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
        End Function

        Protected Overrides Function DrawTheme(ByRef drawParams As UIElementDrawParams) As Boolean
            ' Reports whether the pane is active, which selects the active or inactive look for
            ' every frame part and for the caption.
            Dim floatingWindow As FloatingWindowContainer = DirectCast(Control, FloatingWindowContainer)
            Dim isActive As Boolean = floatingWindow.DockAreaPane IsNot Nothing AndAlso floatingWindow.DockAreaPane.IsActive

            Dim frameRect As Rectangle = Rect
            Dim borders As UIElementBorderWidths = GetBorderWidths(BorderStyle, Border3DSide.All)

            ' Left frame
            frameRect.Width = borders.Left
            Dim drawn As Boolean = XPThemes.Window.DrawWindowFrame(True, ThemedWindow.FramePart.Left, isActive, drawParams, frameRect, drawParams.InvalidRect)

            ' When the left frame cannot be drawn themed, the method returns False before drawing
            ' any other part. The results for the right and bottom frames are not checked.
            If Not drawn Then
                Return False
            End If

            ' Right frame
            frameRect = Rect
            frameRect.X = frameRect.Right - borders.Right
            frameRect.Width = borders.Right
            XPThemes.Window.DrawWindowFrame(True, ThemedWindow.FramePart.Right, isActive, drawParams, frameRect, drawParams.InvalidRect)

            ' Bottom frame
            frameRect = Rect
            frameRect.Y = frameRect.Bottom - borders.Bottom
            frameRect.Height = borders.Bottom
            XPThemes.Window.DrawWindowFrame(True, ThemedWindow.FramePart.Bottom, isActive, drawParams, frameRect, drawParams.InvalidRect)

            ' Caption
            frameRect = Rect
            ' The caption fills a strip at the top, as tall as the top border. Disabled takes
            ' precedence over Active when the enabled state is chosen.
            frameRect.Height = borders.Top

            Dim enabledState As ThemedWindow.WindowEnabledState

            If Not Enabled Then
                enabledState = ThemedWindow.WindowEnabledState.Disabled
            ElseIf isActive Then
                enabledState = ThemedWindow.WindowEnabledState.Active
            Else
                enabledState = ThemedWindow.WindowEnabledState.Inactive
            End If

            XPThemes.Window.DrawWindowCaption(True, ThemedWindow.WindowState.Normal, enabledState, drawParams, frameRect, drawParams.InvalidRect)

            Return True
        End Function

#End Region

    End Class

End Namespace
