' Lays out, draws and handles input for the caption strip of a dockable pane. Each layout pass
' rebuilds the children: in Office2003 style a grab handle goes in first, then up to five caption
' buttons. Each of these cuts its slice off a single working rectangle passed by reference, and
' the image-and-text element fills whatever is left. Existing button and grab-handle elements are
' pulled from the previous child collection and reused rather than recreated. Mouse handlers
' activate the pane, offer left-button presses to the dock manager's drag manager, and keep a
' left-button flag that OnDoubleClick requires before toggling the docked state.
Imports System.Drawing
Imports System.Windows.Forms

Namespace Infragistics.Win.UltraWinDock


	Public Class PaneCaptionUIElement
		Inherits Infragistics.Win.UIElement

		Sub New(ByVal parent As Infragistics.Win.UIElement)
			MyBase.New(parent)
		End Sub

		''' <summary>
		''' Finds the pane through the element's context chain; it is Nothing when no
		''' DockablePaneBase context is found, which most members check before using it.
		''' </summary>
		Private ReadOnly Property Pane() As DockablePaneBase
			Get
				Return TryCast(GetContext(GetType(DockablePaneBase), True), DockablePaneBase)
			End Get
		End Property

		Public Overrides ReadOnly Property BorderStyle() As Infragistics.Win.UIElementBorderStyle
			Get
				Dim pane As DockablePaneBase = Me.Pane
				' The border style comes from the pane's resolved settings; Solid is used only
				' when no pane is in context.
				If Not pane Is Nothing Then Return pane.SettingsResolved.BorderStyleCaption

				Return Infragistics.Win.UIElementBorderStyle.Solid
			End Get
		End Property

		Private _imageAndTextElement As Infragistics.Win.ImageAndTextUIElementEx = Nothing
		''' <summary>
		''' The text area element is created on first access and kept for the life of this caption,
		''' so each layout pass re-adds the same instance.
		''' </summary>
		Protected Friend ReadOnly Property ImageAndTextElement() As Infragistics.Win.ImageAndTextUIElementEx
			Get
				If Me._imageAndTextElement Is Nothing Then
					Me._imageAndTextElement = New PaneCaptionTextAreaUIElement(Me)
				End If

				Return Me._imageAndTextElement
			End Get
		End Property

		Private ReadOnly Property DockManager() As UltraDockManager
			Get
				Return TryCast(Me.ControlElement.UltraControl, UltraDockManager)
			End Get
		End Property

		''' <summary>
		''' Children are clipped to the area inside the borders so buttons and text cannot paint
		''' over the caption border.
		''' </summary>
		Protected Overrides ReadOnly Property ClipRectChildren() As Rectangle
			Get
				Return Me.RectInsideBorders
			End Get
		End Property

		Protected Overrides ReadOnly Property ClipChildren() As Boolean
			Get
				Return True
			End Get
		End Property

		Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)

			Dim pane As DockablePaneBase = Me.Pane
			If Not pane Is Nothing Then
				' The pane's text is copied only when the two strings compare unequal, so the text
				' element is not reassigned on every appearance resolve.
				If String.Compare(pane.Text, Me.ImageAndTextElement.Text) <> 0 Then Me.ImageAndTextElement.Text = pane.Text

				pane.SettingsResolved.ResolveCaptionAppearance(appearance, requestedProps)
			End If

			MyBase.InitAppearance(appearance, requestedProps)
		End Sub

		Protected Overrides Sub PositionChildElements()
			' The previous children are kept so AddButton and AddGrabHandle can extract and reuse
			' them; clearing the field drops anything not added again below, so a pane without a
			' manager ends with no children.
			Dim oldElements As Infragistics.Win.UIElementsCollection = Me.ChildElements
			Me.childElementsCollection = Nothing

			Dim pane As DockablePaneBase = Me.Pane

			If Nothing Is pane OrElse Nothing Is pane.Manager Then Return

			' Start with a rect equal to the inside bounds of the caption.
			Dim workRect As Rectangle = Me.RectInsideBorders

			Dim location As Infragistics.Win.Location = pane.CaptionLocation

			' add the close btn
			Dim isOffice2003Style As Boolean = pane.Manager.CaptionStyleResolved = Infragistics.Win.UltraWinDock.CaptionStyle.Office2003

			' Fix grab handle for office 2003 style
			If isOffice2003Style Then
				' The grab handle is laid out before any button so it claims the left end of a
				' horizontal caption, or the bottom of a vertical one.
				Me.AddGrabHandle(pane, workRect, oldElements)
			End If

			' Call order sets button order: each button takes the next slot from the aligned edge,
			' so Close sits outermost and Menu innermost beside the text.
			Me.AddButton(PaneButton.Close, pane, location, workRect, oldElements)
			Me.AddButton(PaneButton.Pin, pane, location, workRect, oldElements)
			Me.AddButton(PaneButton.Maximize, pane, location, workRect, oldElements)
			Me.AddButton(PaneButton.Minimize, pane, location, workRect, oldElements)
			Me.AddButton(PaneButton.Menu, pane, location, workRect, oldElements)

			' position the text
			If workRect.Width <= 0 OrElse workRect.Height <= 0 Then Return

			Me.ImageAndTextElement.ScaledImageSize = pane.Manager.ImageSizeCaptionResolved
			Me.ImageAndTextElement.ScaleImage = pane.Manager.ScaleImages

			' Only the four alignment flags are requested, so this resolve fills just those fields
			' and leaves the rest of the caption appearance to InitAppearance.
			If True Then
				Dim appearance As New Infragistics.Win.AppearanceData
				Dim requestedProps As Infragistics.Win.AppearancePropFlags = _
						Infragistics.Win.AppearancePropFlags.TextHAlign _
						Or Infragistics.Win.AppearancePropFlags.TextVAlign _
						Or Infragistics.Win.AppearancePropFlags.ImageHAlign _
						Or Infragistics.Win.AppearancePropFlags.ImageVAlign
				pane.SettingsResolved.ResolveCaptionAppearance(appearance, requestedProps)

				Me.ImageAndTextElement.ImageHAlign = appearance.ImageHAlign
				Me.ImageAndTextElement.ImageVAlign = appearance.ImageVAlign
				Me.ImageAndTextElement.TextHAlign = appearance.TextHAlign
				Me.ImageAndTextElement.TextVAlign = appearance.TextVAlign
			End If

			' The text area receives all the space the grab handle and buttons left over.
			Me.ImageAndTextElement.Rect = workRect

			Me.ChildElements.Add(Me.ImageAndTextElement)

		End Sub

		Private Shared ReadOnly MAX_BUTTON_SIZE As Integer = 17
		''' <summary>
		''' Places one caption button and shrinks workRect by the button size plus 2 pixels of
		''' spacing along the caption's long axis. It returns without change when the pane hides the
		''' button, when no room is left, or when the computed size is zero or less.
		''' </summary>
		Private Sub AddButton(ByVal btn As Infragistics.Win.PaneButton, ByVal pane As DockablePaneBase, ByVal location As Infragistics.Win.Location, ByRef workRect As Rectangle, ByVal oldElements As Infragistics.Win.UIElementsCollection)

			' see if we should show the button
			If Not pane.ShowButton(btn) Then Return

			' make sure we have roomm
			If workRect.Width <= 0 OrElse workRect.Height <= 0 Then Return

			' determine if we are dealing with a vertical pane
			Dim verticalPane As Boolean = location = Location.Left OrElse location = Location.Right

			' get the max size allowed for a button dim
			Dim btnDim As Integer = If(verticalPane, workRect.Width, workRect.Height)

			' Office2003 Style captions
			Dim manager As UltraDockManager = pane.Manager
			' The button dimension is the caption's cross size: the width of a vertical caption,
			' the height of a horizontal one.
			Dim office2003Style As Boolean = manager IsNot Nothing AndAlso manager.CaptionStyleResolved = CaptionStyle.Office2003
			' The 17 pixel cap applies only when the cross size is at least 19. Otherwise the
			' button takes the full cross size less one, e.g. a cross size of 18 gives 17 and a
			' cross size of 14 gives 13.
			If office2003Style AndAlso btnDim >= PaneCaptionUIElement.MAX_BUTTON_SIZE + 2 Then
				btnDim = PaneCaptionUIElement.MAX_BUTTON_SIZE
			Else
				btnDim -= 1
			End If

			Debug.Assert(btnDim > 0, "No room!!")

			If btnDim <= 0 Then Return

			Dim sz As New Size(btnDim, btnDim)

			Dim pt As System.Drawing.Point

			If verticalPane Then
				If pane.Manager.CaptionButtonAlignment = CaptionButtonAlignment.Near Then
					pt = New Point(workRect.Left + 1, workRect.Bottom - (btnDim + 2))
					workRect.Height -= btnDim + 2
				Else
					pt = New Point(workRect.Left + 1, workRect.Top + 2)
					workRect.Height -= btnDim + 2
					workRect.Y += btnDim + 2
				End If
			Else
				' Example for a horizontal caption with workRect (0,0,100,18) in a non-Office2003
				' style, giving btnDim 17. Near alignment puts the button at (2,1) and moves
				' workRect to X 19, width 81. Far alignment puts it at (81,1) and leaves X at 0
				' with width 81.
				If pane.Manager.CaptionButtonAlignment = CaptionButtonAlignment.Near Then
					pt = New Point(workRect.Left + 2, workRect.Top + 1)
					workRect.X += btnDim + 2
					workRect.Width -= btnDim + 2
				Else
					pt = New Point(workRect.Right - (btnDim + 2), workRect.Top + 1)
					workRect.Width -= btnDim + 2
				End If
			End If

			' Office2003 buttons are centred across the caption by half the leftover cross size.
			' For example, a height of 24 caps btnDim at 17 and adds (24-17)\2 = 3 pixels on top
			' of the 1-pixel inset.
			If office2003Style Then
				Dim rectInsideBorders As Rectangle = Me.RectInsideBorders
				If verticalPane Then
					pt.Offset((workRect.Width - btnDim) \ 2, 0)
				Else
					pt.Offset(0, (workRect.Height - btnDim) \ 2)
				End If
			End If

			Dim button As PaneCaptionButtonUIElement = Nothing
			' An existing button element is reused when one is available; Reset clears its prior
			' state before the button kind and bounds are assigned again.
			button = TryCast(Infragistics.Win.UIElement.ExtractExistingElement(oldElements, GetType(PaneCaptionButtonUIElement), True), PaneCaptionButtonUIElement)

			If button Is Nothing Then
				button = New PaneCaptionButtonUIElement(Me)
			Else
				button.Reset()
			End If

			button.PaneButton = btn
			button.Rect = New Rectangle(pt, sz)

			Me.ChildElements.Add(button)


		End Sub

		''' <summary>
		''' In Office2003 style only, reserves PREFERRED_WIDTH pixels along the long axis for the
		''' grab handle. In a vertical caption it sits at the bottom, one pixel up, and workRect
		''' loses that height. In a horizontal one it sits at the left and workRect moves right past
		''' it.
		''' </summary>
		Private Sub AddGrabHandle(ByVal pane As DockablePaneBase, ByRef workRect As Rectangle, ByVal oldElements As Infragistics.Win.UIElementsCollection)
			If pane Is Nothing Then Return

			' Office2003 Style captions
			Dim manager As UltraDockManager = pane.Manager
			If manager Is Nothing OrElse manager.CaptionStyleResolved <> CaptionStyle.Office2003 Then Return

			Dim location As Infragistics.Win.Location = pane.CaptionLocation

			Dim verticalPane As Boolean = location = Location.Left OrElse location = Location.Right

			Dim rectInsideBorders As Rectangle = Me.RectInsideBorders

			Dim captionArea As PaneCaptionGrabHandleUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(PaneCaptionGrabHandleUIElement), True), PaneCaptionGrabHandleUIElement)

			If captionArea Is Nothing Then
				captionArea = New PaneCaptionGrabHandleUIElement(Me, pane)
			Else
				captionArea.Initialize(pane)
			End If
			Dim width As Integer = PaneCaptionGrabHandleUIElement.PREFERRED_WIDTH
			If verticalPane Then
				Dim handleSize As New Size(workRect.Width, width)
				Dim handleLocation As New Point(workRect.Location.X, workRect.Bottom - width - 1)

				captionArea.Rect = New Rectangle(handleLocation, handleSize)
				workRect.Height -= handleSize.Height
			Else
				Dim handleSize As New Size(width, workRect.Height)
				Dim handleLocation As New Point(workRect.Location.X, workRect.Location.Y)

				captionArea.Rect = New Rectangle(handleLocation, handleSize)
				workRect.X += handleSize.Width
				workRect.Width -= handleSize.Width
			End If

			Me.ChildElements.Add(captionArea)
		End Sub


		Protected Overrides Function OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
			Dim pane As DockablePaneBase = Me.Pane
			If Not pane Is Nothing Then
				' Any mouse button activates the pane before the button is tested.
				pane.Activate()

				' A bit test, so the flag is set whenever the left button is among the pressed
				' buttons.
				If 0 <> ((CInt(e.Button) And CInt(System.Windows.Forms.MouseButtons.Left))) Then
					Me.leftButtonDown = True

					' If we aren't unpinned then process the mouse down to see if we have
					' something to drag.
					If Not pane.IsUnpinned AndAlso Me.DockManager.DragManager.ProcessMouseDown(Me, e) Then Return True
				Else
					Me.leftButtonDown = False
				End If
			End If


			' Base handling runs whenever the drag manager did not claim the press.
			Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
		End Function

		''' <summary>
		''' Whether the last mouse-down on this caption included the left button; OnDoubleClick
		''' toggles docking only when it is set.
		''' </summary>
		Private leftButtonDown As Boolean = False

		Protected Overrides Function OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
			' The flag is cleared only by a left-button release, after it was set.
			If Me.leftButtonDown And 0 <> (CInt(e.Button) And CInt(System.Windows.Forms.MouseButtons.Left)) Then
				Me.leftButtonDown = False
			End If

			Return MyBase.OnMouseUp(e)
		End Function

		Protected Overrides Sub OnCaptureAborted()
			MyBase.OnCaptureAborted()
		End Sub

		Protected Overrides Function DrawTheme(ByRef drawParams As UIElementDrawParams) As Boolean


			Dim pane As DockablePaneBase = Me.Pane
			Dim rect As Rectangle = Me.Rect

			' If this caption buttons belong to a floating pane, then make the caption
			' extend into the borders if the form's border style is none or fixed single.
			If Me.DockManager.IsFloatingDockAreaCaption(pane) Then
				' A floating caption is inflated by the frame border on every side, then loses one
				' border height, so its bottom edge stays put. For example, a 4x4 border turns
				' (10,10,100,20) into (6,6,108,24), which still ends at 30.
				Dim borderSize As Size = System.Windows.Forms.SystemInformation.FrameBorderSize

				rect.Inflate(borderSize)
				rect.Height -= borderSize.Height ' Fixes redraw problems
			End If

			' The themed caption state is Disabled when the element is disabled, otherwise Active
			' or Inactive according to the pane.
			Dim state As ThemedWindow.WindowEnabledState
			If Not Me.Enabled Then
				state = ThemedWindow.WindowEnabledState.Disabled
			ElseIf pane.IsActive Then
				state = ThemedWindow.WindowEnabledState.Active
			Else
				state = ThemedWindow.WindowEnabledState.Inactive
			End If

			Return XPThemes.Window.DrawWindowCaption(True, ThemedWindow.WindowState.Normal, state, drawParams, rect, drawParams.InvalidRect)

		End Function

		Protected Overrides Sub OnClick()
			MyBase.OnClick()

			' force the pane to be active
			Dim pane As DockablePaneBase = Me.Pane

			' When Activate reports true, the children are marked dirty so they are positioned and
			' drawn again.
			If Not pane Is Nothing AndAlso pane.Activate() Then
				Me.DirtyChildElements()
			End If

		End Sub

		Protected Overrides Sub OnDoubleClick(ByVal adjustableArea As Boolean)

			' toggle the pane's state if it is floating (unpinned) or should toggle 
			' for the current pane or group style
			Dim pane As DockablePaneBase = Me.Pane
			' Double-clicks are ignored for unpinned panes and when the last press was not a
			' left-button press.
			If Me.leftButtonDown AndAlso Not pane Is Nothing AndAlso Not pane.IsUnpinned Then
				Dim group As DockableGroupPane = pane.Parent
				' The style is taken from the parent group when there is one, else from the pane
				' itself.
				Dim paneStyle As ChildPaneStyle = If(group IsNot Nothing, group.ChildPaneStyle, pane.PaneStyle)

				' In a tab group or sliding group, the whole group toggles, governed by the
				' group's double-click action; otherwise the pane toggles itself, governed by its
				' own setting.
				If (Not group Is Nothing AndAlso paneStyle = ChildPaneStyle.TabGroup) OrElse paneStyle = ChildPaneStyle.SlidingGroup Then
					If group.SettingsResolved.DoubleClickAction = PaneDoubleClickAction.ToggleDockedState Then group.ToggleDockState()
				Else
					If pane.SettingsResolved.DoubleClickAction = PaneDoubleClickAction.ToggleDockedState Then pane.ToggleDockState()
				End If
			End If

			MyBase.OnDoubleClick(adjustableArea)
		End Sub

		''' <summary>
		''' After the children are drawn, the VC6 style adds 3D lines beside the text. This is
		''' skipped under themes, for floating dock area captions, and for every other caption
		''' style.
		''' </summary>
		Protected Overrides Sub DrawChildElements(ByRef drawParams As UIElementDrawParams)
			MyBase.DrawChildElements(drawParams)

			Dim manager As UltraDockManager = Me.DockManager

			If Not manager Is Nothing AndAlso Not Me.Pane Is Nothing Then
				If drawParams.UsesThemes Then
					Return
				End If

				If manager.IsFloatingDockAreaCaption(Me.Pane) Then
					Return
				End If

				' Only the VC6 caption style draws the lines
				Select Case manager.CaptionStyleResolved
					' The empty VC6 case falls through to the line drawing below; every other
					' style returns.
					Case CaptionStyle.VC6
					Case Else
						Return
				End Select

				' draw the VC6 3D lines

				Dim color As Color = drawParams.GetAlphaBlendColor(drawParams.AppearanceData.BorderColor3DBase)
				Dim vertical As Boolean = Me.Pane.HasVerticalCaption
				Dim rect As Rectangle = Me.ImageAndTextElement.Rect

				If vertical Then
					' The text area is shrunk by 2 pixels at each end of its long axis so the
					' lines stop short of the neighbouring elements.
					rect.Inflate(0, -2)
				Else
					rect.Inflate(-2, 0)
				End If

				Utilities.DrawVC6Lines(drawParams.Graphics, rect, color, vertical)
			End If

		End Sub

	End Class

End Namespace
