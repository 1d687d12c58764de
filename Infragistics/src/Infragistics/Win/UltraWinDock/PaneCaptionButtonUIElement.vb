' Implements one button in a dock pane caption: close, minimize, maximize, pin or menu. The owning
' pane is found through the element context and the dock manager through the control element;
' members check both for Nothing before use. PositionChildElements lays out one lazily created
' CaptionButtonImageUIElement, sized from the manager's button image. DrawTheme draws themed
' system, pin or hand-drawn menu glyphs instead. A click runs a cancelable Before event, the
' pane's action and an After event, while hover and leave show and hide a tooltip worded from the
' button and pane state.
Imports Infragistics.Win.Layout

Namespace Infragistics.Win.UltraWinDock
	Public Class PaneCaptionButtonUIElement
		Inherits ButtonUIElementBase

		#Region "Private Vars"

		''' <summary>
		''' Which caption action this button stands for; it defaults to Close.
		''' </summary>
		Private paneButtonValue As PaneButton = PaneButton.Close
		''' <summary>
		''' Created on first use by ImageElement and then reused across layouts.
		''' </summary>
		Private imageElementValue As ImageUIElementBase = Nothing

		#End Region 'Private Vars

		#Region "Constructor"

		Public Sub New(ByVal parent As UIElement)
			MyBase.New(parent)
		End Sub

		#End Region 'Constructor

		#Region "Private Properties"

		''' <summary>
		''' Nearest DockablePaneBase in the element context; Nothing when the button is not inside a
		''' pane.
		''' </summary>
		Private ReadOnly Property Pane() As DockablePaneBase
			Get
				Return TryCast(Me.GetContext(GetType(DockablePaneBase), True), DockablePaneBase)
			End Get
		End Property

		''' <summary>
		''' A new value also becomes the PrimaryContext and triggers a repaint unless painting is in
		''' progress; setting the same value does nothing.
		''' </summary>
		Friend Property PaneButton() As PaneButton
			Get
				Return Me.paneButtonValue
			End Get

			Set(ByVal value As PaneButton)
				If Me.paneButtonValue = value Then
					Return
				End If

				Me.paneButtonValue = value

				Me.PrimaryContext = value

				If Not Me.IsDrawing Then
					Me.Invalidate()
				End If
			End Set
		End Property

		Private ReadOnly Property UltraDockManager() As UltraDockManager
			Get
				Return TryCast(Me.ControlElement.UltraControl, UltraDockManager)
			End Get
		End Property

		''' <summary>
		''' Uses the manager's resolved caption button style, and falls back to the base style when
		''' there is no manager.
		''' </summary>
		Public Overrides ReadOnly Property ButtonStyle() As Infragistics.Win.UIElementButtonStyle
			Get
				Dim manager As UltraDockManager = Me.UltraDockManager

				If manager IsNot Nothing Then
					Return manager.CaptionButtonStyleResolved
				End If

				Return MyBase.ButtonStyle

			End Get
		End Property

		#End Region 'Private Properties

		#Region "Base Class Implemenations"

		Protected Overrides ReadOnly Property WantsMouseHoverNotification() As Boolean
			Get
				Return True
			End Get
		End Property

		''' <summary>
		''' True only when the base element is enabled and a pane exists that reports this button as
		''' enabled. The setter changes only the base flag.
		''' </summary>
		Public Overrides Property Enabled() As Boolean
			Get
				If Not MyBase.Enabled Then
					Return False
				End If

				Dim dockPane As DockablePaneBase = Me.Pane

				Return (dockPane IsNot Nothing AndAlso dockPane.IsButtonEnabled(Me.PaneButton))

			End Get
			Set(ByVal Value As Boolean)
				MyBase.Enabled = Value
			End Set
		End Property

		Private ReadOnly Property ImageElement() As ImageUIElementBase
			Get
				If Me.imageElementValue Is Nothing Then
					imageElementValue = New CaptionButtonImageUIElement(Me)
				End If
				Return imageElementValue
			End Get
		End Property

		Public ReadOnly Property PaneButtonType() As PaneButton
			Get
				Return Me.paneButtonValue
			End Get
		End Property

		#End Region 'Base Class Implemenations

		#Region "Drawing Methods"


		''' <summary>
		''' Draws the element using a theme.
		''' </summary>
		''' <param name="drawParams">A UIElementDrawParams structure that contains parameters about how an element should be drawn</param>
		''' <returns>If true then the element was drawn using a theme. If false then the element wasn't drawn and the parent element
		''' should look at the theme to see if it can render it.</returns>
		Protected Overrides Function DrawTheme(ByRef drawParams As UIElementDrawParams) As Boolean
			' Pin has its own themed glyph. The other buttons map to window system buttons:
			' Minimize and Maximize show Restore when the pane is already in that state, and Close
			' and Menu both map to Close.
			If Me.PaneButton <> PaneButton.Pin Then
				Dim buttonType As ThemedWindow.SystemButtonType

				Select Case Me.PaneButton
					Case PaneButton.Minimize
						If Me.Pane IsNot Nothing AndAlso Me.Pane.Minimized Then
							buttonType = ThemedWindow.SystemButtonType.Restore
						Else
							buttonType = ThemedWindow.SystemButtonType.Minimize
						End If
					Case PaneButton.Maximize
						If Me.Pane IsNot Nothing AndAlso Me.Pane.Maximized Then
							buttonType = ThemedWindow.SystemButtonType.Restore
						Else
							buttonType = ThemedWindow.SystemButtonType.Maximize
						End If
					Case Else
						buttonType = ThemedWindow.SystemButtonType.Close
				End Select

				Dim rect As Rectangle = Me.Rect

				' A docked pane with the Visual Studio 2005 caption style draws a fixed 13x13
				' glyph. It is centered horizontally for top, bottom or default captions and
				' vertically for left or right ones, and stays at the button's top-left on the
				' other axis.
				If Not Me.Pane Is Nothing AndAlso Not Me.UltraDockManager Is Nothing AndAlso _
				   Me.Pane.DockedState = DockedState.Docked AndAlso Me.UltraDockManager.CaptionStyleResolved = CaptionStyle.VisualStudio2005 Then
					rect = New Rectangle(Me.Rect.Location, New Size(13, 13))

					Select Case Me.Pane.CaptionLocation
						Case Location.Default, Location.Bottom, Location.Top
							Infragistics.Win.DrawUtility.AdjustHAlign(HAlign.Center, rect, Me.Rect)
						Case Location.Left, Location.Right
							Infragistics.Win.DrawUtility.AdjustVAlign(VAlign.Middle, rect, Me.Rect)
					End Select
				End If

				' Menu buttons are painted by hand within the full button rectangle, so the system
				' button type and the 13x13 rectangle above go unused for them.
				If Me.PaneButton = PaneButton.Menu Then
					Return Me.DrawThemedMenuButton(drawParams)
				Else
					Return XPThemes.Window.DrawButton(buttonType, _
					   Me.ButtonState, _
					   False, _
					   drawParams, _
					   rect, _
					   drawParams.InvalidRect)
				End If
			Else
				' The first argument is True unless a pane exists and is unpinned.
				Return XPThemes.Explorer.DrawPinButton(Not (Me.Pane IsNot Nothing AndAlso Me.Pane.IsUnpinned), ButtonState, drawParams, Me.Rect, drawParams.InvalidRect, True)
			End If
		End Function

		''' <summary>
		''' Draws a filled, outlined downward triangle inside the button and returns True. It
		''' returns False if any step throws, and DrawTheme passes that on as not drawn.
		''' </summary>
		Private Function DrawThemedMenuButton(ByRef drawParams As UIElementDrawParams) As Boolean

			Try
				Dim buttonRect As Rectangle = Me.Rect
				' Example for a 15x15 button: a third is 5, so the rectangle moves to (X+2, Y+1),
				' then shrinks by 4 per side to 7x7 at (X+6, Y+5). The triangle runs from the top
				' corners down to a 2-pixel-wide tip at row Y+11.
				Dim hWidth As Integer = buttonRect.Width \ 3
				Dim hHeight As Integer = buttonRect.Height \ 3

				buttonRect.Location = New Point(buttonRect.X + hWidth \ 2, buttonRect.Y + 1)
				buttonRect.Inflate(-hWidth + 1, -hHeight + 1)

				Dim points() As System.Drawing.Point = {buttonRect.Location, _
				                              New Point(buttonRect.Left + buttonRect.Width \ 2, buttonRect.Bottom - 1), _
				                              New Point(buttonRect.Left + buttonRect.Width \ 2 + 1, buttonRect.Bottom - 1), _
				                              New Point(buttonRect.Right, buttonRect.Top), _
				                              New Point(buttonRect.Right - 1, buttonRect.Top), _
				                              buttonRect.Location}

				Dim foreColor As Color = Color.Empty

				' The fill follows the button state: a darkened inactive caption color when
				' inactive, the hot-tracking color on hover and a lighter version of it when
				' pressed. Any other state uses the ControlDark theme color with its brightness
				' raised by 20 percent.
				Select Case Me.ButtonState
					Case UIElementButtonState.Inactive
						foreColor = XPThemes.Window.GetThemeSystemColor(SystemColor.InactiveCaption)
						foreColor = DrawUtility.Dark(foreColor)
					Case UIElementButtonState.MouseDownAndOver
						foreColor = VisualStudio2005ColorTable.Colors.ToolboxItemHotTrackingBackColor
						foreColor = DrawUtility.Light(foreColor)
					Case UIElementButtonState.MouseOver
						foreColor = VisualStudio2005ColorTable.Colors.ToolboxItemHotTrackingBackColor
					Case Else
						foreColor = XPThemes.Window.GetThemeSystemColor(SystemColor.ControlDark)
						foreColor = XPItemColor.ColorFromHLS(foreColor.GetHue(), foreColor.GetBrightness() * 1.2F, foreColor.GetSaturation())
				End Select

				' The brush is disposed in Finally even if drawing throws; the outline uses the
				' shared black pen, which is not disposed here.
				Dim fillBrush As Brush = drawParams.CreateSolidBrush(foreColor)

				Try
					drawParams.Graphics.FillPolygon(fillBrush, points)
					drawParams.Graphics.DrawLines(Pens.Black, points)
				Finally
					If fillBrush IsNot Nothing Then
						fillBrush.Dispose()
					End If
				End Try

				Return True
			Catch
				Return False
			End Try

		End Function

		''' <summary>
		''' The tooltip is shown before the base hover handling runs.
		''' </summary>
		Protected Overrides Sub OnMouseHover()
			Dim manager As UltraDockManager = Me.UltraDockManager

			If manager IsNot Nothing Then
				manager.ShowToolTip(Me, Me.ToolTipText, True)
			End If

			MyBase.OnMouseHover()
		End Sub

		''' <summary>
		''' The wording depends on pane state: Minimize and Maximize offer a restore once already
		''' applied, and Pin offers pin or unpin from the current state. The text is empty without a
		''' pane or for any other button.
		''' </summary>
		Private ReadOnly Property ToolTipText() As String
			Get
				Dim dockablePane As DockablePaneBase = Me.Pane

				If dockablePane Is Nothing Then
					Return String.Empty
				End If

				Select Case Me.PaneButton
					Case PaneButton.Close
						Return SR.GetString("PaneButtonToolTipClose")
					Case PaneButton.Minimize
						If dockablePane.Minimized Then
							Return SR.GetString("PaneButtonToolTipRestoreUp")
						Else
							Return SR.GetString("PaneButtonToolTipMinimize")
						End If
					Case PaneButton.Maximize
						If dockablePane.Maximized Then
							Return SR.GetString("PaneButtonToolTipRestoreDown")
						Else
							Return SR.GetString("PaneButtonToolTipMaximize")
						End If
					Case PaneButton.Pin
						If dockablePane.IsUnpinned Then
							Return SR.GetString("PaneButtonToolTipPin")
						Else
							Return SR.GetString("PaneButtonToolTipUnpin")
						End If
					Case PaneButton.Menu
						Return SR.GetString("PaneButtonToolTipMenu")
					Case Else
						Return String.Empty
				End Select
			End Get
		End Property

		''' <summary>
		''' Handles a click only when the left button went down and the button is enabled; anything
		''' else goes to the base.
		''' </summary>
		Protected Overrides Sub OnClick()
			If Me.leftButtonDown AndAlso Me.Enabled Then
				Dim dockPane As DockablePaneBase = Me.Pane

				If dockPane Is Nothing OrElse dockPane.Manager Is Nothing Then
					Return

				End If

				Dim manager As UltraDockManager = dockPane.Manager

				Dim cancelableEventArgs As New CancelablePaneButtonEventArgs(dockPane, Me.PaneButton)
				' Handlers may cancel the click, or dispose the pane or manager while the event
				' runs. Any of these stops both the action and the After event.
				manager.FireEvent(DockManagerEventIds.BeforePaneButtonClick, cancelableEventArgs)
				If cancelableEventArgs.Cancel OrElse dockPane.Disposed OrElse manager.IsDisposing Then
					Return
				End If

				dockPane.ProcessButtonClick(Me.PaneButton, Me)

				Dim eventArgs As New PaneButtonEventArgs(dockPane, Me.PaneButton)
				manager.FireEvent(DockManagerEventIds.AfterPaneButtonClick, eventArgs)

			Else
				MyBase.OnClick()
			End If
		End Sub

		''' <summary>
		''' The children are rebuilt from scratch on each layout, so no image child stays when the
		''' manager or the image is missing.
		''' </summary>
		Protected Overrides Sub PositionChildElements()
			Me.ChildElements.Clear()

			Dim manager As UltraDockManager = Me.UltraDockManager

			If manager IsNot Nothing Then
				Dim bm As Image = manager.GetPaneButtonImage(Me.PaneButton, Me.Pane)

				If bm IsNot Nothing Then
					' The button images may have different dimensions
					Dim rectInsideButtonBorders As Rectangle = Me.RectInsideButtonBorders
					Dim imgSize As Size = bm.Size

					' The image is clipped to the inner area and then made square at its smaller
					' side. Example: a 16x16 image in a 14x12 area becomes 14x12, then 12x12,
					' centered in the area.
					If imgSize.Width > rectInsideButtonBorders.Width Then imgSize.Width = rectInsideButtonBorders.Width
					If imgSize.Height > rectInsideButtonBorders.Height Then imgSize.Height = rectInsideButtonBorders.Height
					If imgSize.Width > imgSize.Height Then
						imgSize.Width = imgSize.Height
					Else
						imgSize.Height = imgSize.Width
					End If

					Dim imgRect As Rectangle = New Rectangle(rectInsideButtonBorders.Location, imgSize)
					DrawUtility.AdjustHAlign(HAlign.Center, imgRect, rectInsideButtonBorders)
					DrawUtility.AdjustVAlign(VAlign.Middle, imgRect, rectInsideButtonBorders)
					Me.ImageElement.Rect = imgRect
					Me.ChildElements.Add(Me.ImageElement)
				End If
			End If

		End Sub

		#End Region 'Drawing Methods

		#Region "Internal Methods"

		''' <summary>
		''' Image source for the child image element; it is the same lookup PositionChildElements
		''' uses to decide whether to add that child.
		''' </summary>
		Friend Function GetImage() As Image
			Dim manager As UltraDockManager = TryCast(Me.ControlElement.UltraControl, UltraDockManager)

			If manager IsNot Nothing Then
				Return manager.GetPaneButtonImage(Me.PaneButton, Me.Pane)
			End If

			Return Nothing
		End Function

		''' <summary>
		''' Resets the visual button state only while this element does not hold mouse capture.
		''' </summary>
		Friend Sub Reset()
			If Not Me.HasCapture Then
				Me.ResetButtonState()
			End If

		End Sub

		#End Region 'Internal Methods

		#Region "Methods"

		Protected Overrides Sub OnMouseLeave()
			Dim manager As UltraDockManager = Me.UltraDockManager

			If manager IsNot Nothing Then
				manager.HideToolTip()
			End If

			MyBase.OnMouseLeave()
		End Sub


		''' <summary>
		''' Fills some appearance values itself before the base resolves the rest. Each value is set
		''' only if it is requested and not already set, and its flag is then cleared from
		''' requestedProps so the base does not resolve it again.
		''' </summary>
		Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)
			' Docked panes with the Visual Studio 2005 caption style get a fully opaque themed
			' element.
			If Me.Pane IsNot Nothing AndAlso Not Me.UltraDockManager Is Nothing AndAlso _
				Me.Pane.DockedState = DockedState.Docked AndAlso Me.UltraDockManager.CaptionStyleResolved = CaptionStyle.VisualStudio2005 AndAlso _
				(requestedProps And AppearancePropFlags.ThemedElementAlpha) = AppearancePropFlags.ThemedElementAlpha AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.ThemedElementAlpha) Then

				appearance.ThemedElementAlpha = Alpha.Opaque
				requestedProps = requestedProps And Not AppearancePropFlags.ThemedElementAlpha
			End If

			' With the Office 2003 toolbar button style and no hover or press, the idle button
			' gets transparent back and border colors. Its fore color depends on the caption
			' style.
			If Me.UltraDockManager IsNot Nothing AndAlso _
			   Me.UltraDockManager.CaptionButtonStyleResolved = UIElementButtonStyle.Office2003ToolbarButton AndAlso _
			   Not Me.IsMouseDown AndAlso _
			   Not Me.IsMouseOver Then

				If (requestedProps And AppearancePropFlags.BackColor) = AppearancePropFlags.BackColor AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
					appearance.BackColor = Color.Transparent
					requestedProps = requestedProps And Not AppearancePropFlags.BackColor
				End If

				If (requestedProps And AppearancePropFlags.BackColor2) = AppearancePropFlags.BackColor2 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor2) Then
					appearance.BackColor2 = Color.Transparent
					requestedProps = requestedProps And Not AppearancePropFlags.BackColor2
				End If

				If (requestedProps And AppearancePropFlags.ForeColor) = AppearancePropFlags.ForeColor AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
					If Me.UltraDockManager.CaptionStyleResolved = CaptionStyle.Office2003 Then
						appearance.ForeColor = SystemColors.WindowText
					Else
						appearance.ForeColor = Office2003ColorTable.Colors.FloatingToolbarCaptionText
					End If
					requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
				End If

				If (requestedProps And AppearancePropFlags.BorderColor) = AppearancePropFlags.BorderColor AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor) Then
					appearance.BorderColor = Color.Transparent
					requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
				End If
			End If

			MyBase.InitAppearance(appearance, requestedProps)
		End Sub

		''' <summary>
		''' Activates the pane before the base press handling runs.
		''' </summary>
		Protected Overrides Function OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
			Dim dockPane As DockablePaneBase = Me.Pane

			If Not dockPane Is Nothing Then
				dockPane.Activate()
			End If

			Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
		End Function

		''' <summary>
		''' Defaults come from the manager's caption button appearance. The base is not called, so
		''' without a manager nothing is resolved here.
		''' </summary>
		Protected Overrides Sub InitializeDefaultAppearance(ByRef appearanceData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			If Me.UltraDockManager IsNot Nothing Then
				Me.UltraDockManager.ResolveCaptionButtonAppearance(appearanceData, requestedProps)
			End If
		End Sub

		#End Region 'Methods
	End Class
End Namespace
