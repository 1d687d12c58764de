Option Strict On


Imports System.Drawing.Design
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports Infragistics.Win
Imports System.Drawing
Imports System.Collections
Imports System.Windows.Forms
Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinToolbars

Namespace Infragistics.Win.UltraWinToolbars

	' PopupToolUIElement
	''' <summary>
	''' <para class="body">A user interface element derived from <see cref="T:Infragistics.Win.UltraWinToolbars.ToolUIElement"></see> that is used to draw the any tool derived from <see cref="T:Infragistics.Win.UltraWinToolbars.PopupToolBase"></see></para>
	''' </summary>
	''' <seealso cref="ToolUIElement"/>
	''' <seealso cref="PopupToolBase"/>
    Public Class PopupToolUIElement
        Inherits ToolUIElement
        Implements IPopupElement

        Friend Sub New(ByVal parent As UIElement, ByVal popupTool As ToolBase)
            MyBase.New(parent, popupTool)
            If Not popupTool.OwnerIsToolbarInternal Then
            End If
        End Sub

        Public Overrides ReadOnly Property BorderSides() As Border3DSide
            Get
                ' All sides are drawn when there is no manager or this tool is being customized.
                ' Otherwise SystemMenuTool has no sides.
                If Me.ToolbarsManager Is Nothing OrElse Me.ToolbarsManager.CustomizingTool(Me.Tool) Then
                    Return Border3DSide.All
                Else
                    ' Don't draw the border for the system menu tool.
                    '
                    If TypeOf Me.Tool Is SystemMenuTool Then
                        ' Zero is the empty flag set, meaning no border sides.
                        Return CType(0, System.Windows.Forms.Border3DSide)
                    End If

                    Return MyBase.BorderSides
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                ' SystemMenuTool has no border even while its menu is open. For other tools an
                ' open menu overrides the base style.
                If TypeOf Me.Tool Is SystemMenuTool Then
                    Return UIElementBorderStyle.None
                Else
                    Dim popup As PopupToolBase = Me.Tool.PopupTool
                    If Not popup Is Nothing AndAlso popup.IsOpen Then

                        ' If we for in XP style (or Office2003) style, instead of drawing the button
                        ' with an inset, draw it with a solid border and solid background.
                        '
                        If Me.Tool.ToolbarsManager.IsXpOr2003OrVS2005Style Then
                            Return UIElementBorderStyle.Solid
                        Else
                            Return UIElementBorderStyle.InsetSoft
                        End If

                    End If
                End If
                Return MyBase.BorderStyle
            End Get
        End Property

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If Not Me.ToolbarsManager Is Nothing Then
                If Me.PopupTool.DropDownArrowStyleResolved = DropDownArrowStyle.SegmentedStateButton Then
                    ' The tool resolves its own appearance here. The last argument is False, where
                    ' PositionChildElements passes the pressed state. Nothing is resolved when
                    ' there is no manager.
                    Me.Tool.ResolveAppearance(appearance, requestedProps, Me.Tool.DrawAsActive, False)
                Else
                    MyBase.InitAppearance(appearance, requestedProps)
                End If
            End If
        End Sub

        Protected Overrides Sub OnAfterDraw(ByRef drawParams As UIElementDrawParams)
            If Me.ToolbarsManager Is Nothing Then Return

            If Me.ToolbarsManager.CustomizingTool(Me.Tool) Then
                Me.ToolbarsManager.DrawToolSelectionRect(Me, drawParams, Me.Tool)
            End If

            ' Added insertion point for tool drag and drop
            '
            If Me.ToolbarsManager.ShouldDisplayInsertionPoint(Me.Tool, Me) Then
                UltraToolbarsManager.DrawToolDragInsertionPoint( _
                    Not Me.Tool.IsVertical, Me.ToolbarsManager.DrawInsertionPointAtFarEnd, _
                    Me, drawParams)
            End If
        End Sub

        Protected Overrides Sub OnClick()
            Me.DoClickProcessing()
        End Sub

        Protected Overrides Sub OnDoubleClick(ByVal adjustableArea As Boolean)
            MyBase.OnDoubleClick(adjustableArea)

            Me.DoClickProcessing()
        End Sub

        ''' <summary>
        ''' Set by OnMouseDown and cleared each time DoClickProcessing gets past its guards. A click
        ''' with no press since the last processed one counts as the tail of a double click.
        ''' </summary>
        Private mouseDownSinceLastClick As Boolean = False
        ''' <summary>
        ''' Set when a left press opens a toolbar-owned menu, so DoClickProcessing does not close
        ''' that menu on the same press's mouse up or click.
        ''' </summary>
        Private ignoreNextClick As Boolean = False
        Private lastClickProcessedTime As DateTime = DateTime.MinValue

        Protected Overrides Function OnMouseDown(ByVal e As MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            Me.ToolbarsManager.LeftButtonDownOnMenuItem = (e.Button And MouseButtons.Left) = MouseButtons.Left
            Me.mouseDownSinceLastClick = True

			' Fixed a problem in which the popup doesn't get displayed if a mouse
			' down was done over a combo or a popup tool.
			'
			If Me.ToolbarsManager.Customizing Then
				Return True
			End If

            If (e.Button And MouseButtons.Left) = MouseButtons.Left AndAlso Not Me.PopupTool Is Nothing Then


                If Me.PopupTool.IsOpen Then
                    Me.PopupTool.ClosePopup()
                Else
                    If Not Me.ToolbarsManager.ActiveTool Is Me.Tool Then
                        Me.ToolbarsManager.InternalSetActiveTool(Me.Tool, True, True, True)
                    End If

                    ' InternalSetActiveTool may leave another tool active. The menu drops down
                    ' only if this tool really became active.
                    If Me.ToolbarsManager.ActiveTool Is Me.Tool Then
                        Me.DropDownPopupMenu(False, True, True)

                        ' If the popup menu tool is owned by the toolbar than for auto dropdown
                        ' mode make sure to set this flag on the dockarea that will cause it
                        ' to ignore the next mouse click. Otherwise the popup menu bounces.
                        ' 
                        If Me.Tool.OwnerIsToolbarInternal Then
                            ' The cast throws if a toolbar-owned tool's element is hosted on
                            ' anything other than an UltraToolbarsDockArea.
                            CType(Me.Control, UltraToolbarsDockArea).IgnoreNextMouseClick = True
                            Me.ignoreNextClick = True
                        End If
                    End If
                End If
            End If

            ' AndAlso short-circuits, so the base handler runs only for right-button presses. Left
            ' presses return False here after the open or close above.
            Return (e.Button And MouseButtons.Right) = MouseButtons.Right AndAlso MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)

        End Function

        Protected Overrides Sub OnMouseHover()
            If Not Me.Tool Is Nothing AndAlso Me.Tool.ShouldDisplayToolTip Then

				' Set this flag to let the toolbar know that we are displaying the
				' tooltip as a result of mouse hover as opposed to pressing F1 on the
				' tool
				'
				Me.ToolbarsManager.ImmediateToolTipDisplayMode = True

                Me.Tool.DisplayToolTip()
            End If
        End Sub

        Protected Overrides Sub OnMouseLeave()
            ' While customizing, this returns before the base handler runs.
            If Me.ToolbarsManager Is Nothing OrElse Me.ToolbarsManager.Customizing Then
                Return
            End If

            Me.Tool.HideToolTip()

			Me.ToolbarsManager.ImmediateToolTipDisplayMode = False

			MyBase.OnMouseLeave()
        End Sub

        Protected Overrides Sub OnMouseEnter()
			If Me.ToolbarsManager.Customizing OrElse Not Nothing Is Me.ToolbarsManager.ToolBeingEdited Then
				Return
			End If

            If Me.Tool.OwnerIsToolbarInternal AndAlso _
				Me.Tool.OwningToolbarInternal.Equals(Me.ToolbarsManager.ToolbarWithCapture) Then
				' Capture release is blocked while sibling menus close, so that closing them does
				' not end the toolbar's capture. The Finally block restores it even if a close
				' throws.
				Me.ToolbarsManager.AllowToolbarCaptureRelease = False

                Dim hasSubmenuBeenClosed As Boolean = False
                Try
                    Me.Tool.OwningToolbarInternal.CancelPendingSubmenuDropDowns()

                    If Not Nothing Is Me.Tool.OwningToolbarInternal.QuickCustomizeTool AndAlso Me.Tool.OwningToolbarInternal.QuickCustomizeTool.IsOpen Then
                        Me.Tool.OwningToolbarInternal.QuickCustomizeTool.MenuAgent.CloseDropDown(True)
                        hasSubmenuBeenClosed = True
                    Else
                        Me.Tool.OwningToolbarInternal.CloseOpenSubmenuTools(Me.Tool)
                    End If
                Finally
                    Me.ToolbarsManager.AllowToolbarCaptureRelease = True
                End Try

                If Me.Tool.OwningToolbarInternal.AutoDropDownMode Then
                    ' If the submenu popup is open, make sure to cancel the popup in the dropdown
                    ' closeup manager's popup queue before auto-dropping down the menu on mouse enter
                    '
                    If Not Nothing Is Me.PopupTool AndAlso Me.PopupTool.IsMenuAgentCreated Then
                        ' Before auto-dropping, this tool's own pending closeup is cancelled, so a
                        ' closeup that is still queued does not shut the menu that is about to
                        ' open.
                        Me.ToolbarsManager.DropdownCloseupManager.CancelPendingCloseup(Me.PopupTool.MenuAgent)
                    End If

                    ' hasSubmenuBeenClosed tells whether there was a submenu open for a sibling
                    ' popup tool. If there's one open, we don't need to perform animation because
                    ' we are just replacing one submenu with another
                    Me.DropDownPopupMenu(hasSubmenuBeenClosed, False, True)
                End If
            End If

			MyBase.OnMouseEnter()
		End Sub

		Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
			If Me.ToolbarsManager.Customizing Then
				Return
			End If

			If Not Me.Tool Is Nothing Then
				Me.Tool.DisplayToolTip()
			End If

			MyBase.OnMouseMove(e)
		End Sub

		Protected Overrides Function OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
			' A release outside this element's rectangle skips click processing but still reaches
			' the base handler.
			If Me.Rect.Contains(New Point(e.X, e.Y)) Then
				Me.DoClickProcessing()
			End If
			Return MyBase.OnMouseUp(e)
		End Function

        Protected Overrides ReadOnly Property WantsMouseHoverNotification() As Boolean
            Get

				' No hover notifications arrive while customizing, so no hover tooltips appear.
				If Me.ToolbarsManager Is Nothing OrElse Me.ToolbarsManager.Customizing Then
					Return False
				End If

                Return Not Me.PopupTool Is Nothing AndAlso Me.PopupTool.ShouldDisplayToolTip
            End Get
        End Property

		Private Sub ShowDropdown(ByVal delay As Boolean) Implements IPopupElement.ShowDropdown
			' autocloseDropdown is False while customizing.
			Me.DropDownPopupMenu(delay, True, Not Me.ToolbarsManager.Customizing)
		End Sub

		''' <summary>
		''' Arranges the child elements.
		''' </summary>
		Protected Overrides Sub PositionChildElements()
			' If there is no popup tool resolved, return.
			'
			If Me.PopupTool Is Nothing Then Return

			Dim displayDropDownArrow As Boolean = Me.PopupTool.DisplayDropDownArrow
			Dim displayDropdownArrowSeparately As Boolean = displayDropDownArrow AndAlso Me.PopupTool.DisplayDropDownArrowSegmented

			' Get the border.
			'
			Dim border As Rectangle = If((Me.Tool.DrawAsActive OrElse displayDropdownArrowSeparately OrElse Me.Tool.PopupTool.IsOpen), Me.Rect, Me.RectInsideBorders)

			Dim textRect As Rectangle = Rectangle.Empty
			Dim arrowRect As Rectangle = Rectangle.Empty
			Dim buttonElementRect As Rectangle = Rectangle.Empty
			Dim dropArrowButtonRect As Rectangle = Rectangle.Empty

			' When the dropdown arrow is displayed on the right hand side in a segmented 
			' button, we need to reduce the width of the main area.
			'
			Dim arrowSize As Size = Size.Empty
		
			
			' Existing children are set aside and the collection is reset. Elements are reused by
			' type through ExtractExistingElement, and any element not extracted is not re-added
			' below.
			Dim existingChildElements As UIElementsCollection = Me.ChildElements
			Me.childElementsCollection = Nothing
			Dim textElement As TextUIElement = Nothing
			Dim arrowElement As ArrowUIElement = Nothing
			Dim toolElement As ButtonToolUIElement = Nothing
			Dim dropArrowButtonElement As PopupToolDropDownButtonUIElement = Nothing

			Dim vertical As Boolean = Me.Tool.IsVertical

			' Create and position an image/text element instance.
            If Not displayDropdownArrowSeparately AndAlso Not Me.Tool.InstanceDisplaysImage AndAlso Me.PopupTool.InstanceDisplaysText Then

                textElement = DirectCast(UIElement.ExtractExistingElement(existingChildElements, GetType(TextUIElement), True), TextUIElement)

                If textElement Is Nothing Then
                    textElement = New TextUIElement(Me, Me.Tool.CaptionResolved)
                Else
                    textElement.Text = Me.Tool.CaptionResolved
                End If

                textElement.HotkeyPrefix = HotkeyPrefix.Show
                textElement.Vertical = vertical

                ' Position the text element at the origin of the main area.
                ' When the dropdown arrow is displayed together with the text,
                ' we need to reduce the width of the main area.
                '
                If displayDropDownArrow Then

                    Dim arrowOrient As ArrowUIElement.ArrowOrientation
                    If vertical Then
                        arrowOrient = ArrowUIElement.ArrowOrientation.Left
                    Else
                        arrowOrient = ArrowUIElement.ArrowOrientation.Down
                    End If

                    arrowElement = DirectCast(UIElement.ExtractExistingElement(existingChildElements, GetType(ArrowUIElement), True), ArrowUIElement)

                    If arrowElement Is Nothing Then
                        arrowElement = New ArrowUIElement(Me, Me.ToolbarsManager, arrowOrient, Me.PopupTool.ArrowSize)
                    Else
                        arrowElement.Initialize(arrowOrient, Me.PopupTool.ArrowSize)
                    End If

                    ' Always calculate the arrow rect using the image size because the drop down 
                    ' arrow is always present for combo tools.
                    '
                    arrowSize = arrowElement.Image.Size

                    If vertical Then
                        ' Reduce the height of the toolElement to make space for arrow element.
                        textRect = border
                        textRect.Height -= arrowSize.Width

                        ' Calculate the position of the arrow.
                        arrowRect = border
                        arrowRect.Width = arrowSize.Width
                        arrowRect.Height = arrowSize.Height
                        ' In vertical mode the text height shrinks by the arrow's width and the
                        ' arrow is centred horizontally, mirroring the horizontal case.
                        arrowRect.Y += textRect.Height - 2 * ToolBase.DEFAULT_IMAGE_PADDING - 1
                        arrowRect.X += (border.Width - arrowRect.Width) \ 2
                    Else
                        ' Reduce the width of the toolElement to make space for arrow element.
                        textRect = border
                        textRect.Width -= arrowSize.Width

                        ' Calculate the position of the arrow.
                        arrowRect = border
                        arrowRect.Height = arrowSize.Height
                        arrowRect.Width = arrowSize.Width
                        ' The arrow starts 2*DEFAULT_IMAGE_PADDING+1 pixels inside the right edge
                        ' of textRect, so it overlaps the end of the text area. Example: with
                        ' border width 60 and an arrow 5 wide, textRect is 55 wide and the arrow X
                        ' is 55-2P-1; with height 22 and an arrow 3 high, Y is (22-3)\2 = 9.
                        arrowRect.X += textRect.Width - 2 * ToolBase.DEFAULT_IMAGE_PADDING - 1
                        arrowRect.Y += (border.Height - arrowRect.Height) \ 2
                    End If

                Else
                    textRect = border
                End If

            Else ' Create and position the image/text Element instance.

                Dim toolDepressed As Boolean = Me.Tool.IsPressed

                toolElement = DirectCast(UIElement.ExtractExistingElement(existingChildElements, GetType(ButtonToolUIElement), True), ButtonToolUIElement)

                If toolElement Is Nothing Then
                    toolElement = New ButtonToolUIElement(Me, Me.Tool, UIElementButtonType.PushButton)
                Else
                    ' UIElement instance may be kept around when the scrollable toolbar area
                    ' gets scrolled out of view but the mouse movements may still occur on
                    ' the UI element. That can happen if the mouse is left hovering over the
                    ' button rather then leaving the buttons area and thus clicking the buttons
                    ' quickly multiple times.
                    '
                    If toolElement.IsMouseDownAndOver Then
                        toolDepressed = True
                    End If

                    toolElement.InitializeElement(Me.Tool)
                    toolElement.ButtonType = UIElementButtonType.PushButton
                End If


				' The SystemMenuTool is always displayed with the Borderless style.
				'
				If TypeOf Me.Tool Is SystemMenuTool Then
					toolElement.Style = UIElementButtonStyle.Borderless
				End If

				' A segmented state button becomes a toggle showing Checked. Any other style is a
				' push button that is always unchecked.
				If Me.PopupTool.DropDownArrowStyleResolved = DropDownArrowStyle.SegmentedStateButton Then
					toolElement.InitializeCheckState(Me.PopupTool.Checked)
					toolElement.ButtonType = UIElementButtonType.Toggle
				Else
					toolElement.InitializeCheckState(False)
					toolElement.ButtonType = UIElementButtonType.PushButton
				End If

				' First assume that we will need to display the part of the popup as the button.
				'
				buttonElementRect = border

				If displayDropDownArrow Then
					' Create and position a dropdown arrow border UIElement instance.
					dropArrowButtonElement = DirectCast(UIElement.ExtractExistingElement(existingChildElements, GetType(PopupToolDropDownButtonUIElement), True), PopupToolDropDownButtonUIElement)

					If dropArrowButtonElement Is Nothing Then
						dropArrowButtonElement = New PopupToolDropDownButtonUIElement(Me, Me.Tool)
					Else
						dropArrowButtonElement.InitializeElement(Me.Tool)
					End If

					' Get the size of the dropdown arrow.
					'
					Dim dropdownArrowBitmap As Bitmap = DirectCast(Me.ToolbarsManager.GetArrowBitmap(ArrowUIElement.ArrowOrientation.Down, Me.PopupTool.ArrowSize), Bitmap)
					arrowSize = dropdownArrowBitmap.Size

					dropArrowButtonRect = border
					dropArrowButtonRect.Width = arrowSize.Width + 2 * ToolBase.DEFAULT_IMAGE_PADDING
					' Example: with border X=0 and width 80, an arrow 7 wide and padding P, the
					' segment is 7+2P wide at X=80-(7+2P), and the button keeps width 80-(7+2P).
					dropArrowButtonRect.X = border.Right - dropArrowButtonRect.Width

					' Reduce the width of the button element to leave space for the arrow.
					'
					buttonElementRect.Width -= dropArrowButtonRect.Width

					' In Office XP style there is a one pixel space between the arrow button and 
					' the button. So we have to increase the width of the button element by one.
					'
					If Me.ToolbarsManager.IsXpOr2003OrVS2005Style Then
						' After this step the button rectangle reaches one pixel into the arrow
						' segment's rectangle.
						buttonElementRect.Width += 1
					End If
				End If

				' Initialize the button.
				'
                toolElement.UseTextPlacement = Me.Tool.InstanceDisplaysText
                If Me.Tool.InstanceDisplaysText Then
                    toolElement.Text = Me.Tool.CaptionResolved
                    toolElement.TextPlacement = Me.Tool.OwningToolbarInternal.SettingsResolved.CaptionPlacementResolved
                    toolElement.HotkeyPrefix = HotkeyPrefix.Show
                    toolElement.Vertical = vertical
                    toolElement.ImageAndTextElement.TranslateAlignments = toolElement.Vertical
                Else
                    toolElement.Text = Nothing
                End If

                ' The image is cleared first so that a reused element does not keep an old image
                ' when none resolves below.
                toolElement.Image = Nothing

                If Me.Tool.InstanceDisplaysImage Then

                    Dim appr As AppearanceData = New AppearanceData()
                    Dim apprFlags As AppearancePropFlags = _
                        AppearancePropFlags.Image _
                        Or AppearancePropFlags.ImageHAlign _
                        Or AppearancePropFlags.ImageVAlign
                    Dim toolImage As Image = Nothing

                    ' Only image and alignment are resolved. Passing the pressed state lets
                    ' pressed-state images apply, including for an element still held down after
                    ' scrolling.
                    Me.Tool.ResolveAppearance(appr, apprFlags, Me.Tool.DrawAsActive, toolDepressed)

                    If Not appr.Image Is Nothing Then
                        toolImage = appr.GetImage(Me.Tool.ImageList)
                    End If

					' If the Instance image is null lets use the Default image
					If toolImage Is Nothing AndAlso Me.Tool.InstanceDisplaysText = False Then
						toolImage = Me.Tool.DefaultImage
					End If

					If Not toolImage Is Nothing Then
						toolElement.Image = toolImage
                        If TypeOf Me.Tool Is SystemMenuTool Then
                            ' SystemMenuTool images get no padding and no scaling. Other tools
                            ' scale to ImageSizeToolbarResolved only when ShouldScaleImage says
                            ' so.
                            toolElement.ImagePadding = Size.Empty
                        Else
                            toolElement.ImagePadding = New Size(ToolBase.DEFAULT_IMAGE_PADDING, ToolBase.DEFAULT_IMAGE_PADDING)
                        End If

						If TypeOf Me.Tool Is SystemMenuTool Then
							toolElement.ScaleImage = Infragistics.Win.ScaleImage.Never
						Else
							toolElement.ScaledImageSize = Me.Tool.ImageSizeToolbarResolved
							toolElement.ScaleImage = If(Me.ToolbarsManager.ShouldScaleImage(toolImage.Size, toolElement.ScaledImageSize), ScaleImage.Always, ScaleImage.Never)
						End If

						' System menu tool is not a menu item so don't reserve the shadow space.
						' This was causing a system menu icon to be shifted to the right slightly.
						'
						toolElement.ReserveShadowSpace = Not (TypeOf Me.Tool Is SystemMenuTool)

                        ' The shadow is drawn only in the Office2000 style and only while the menu
                        ' is open or the tool is active. It never applies to SystemMenuTool
                        ' because no shadow space is reserved for it.
                        toolElement.ShadowImage = toolElement.ReserveShadowSpace AndAlso ToolbarsManager.Style = ToolbarStyle.Office2000 AndAlso (Me.PopupTool.IsOpen OrElse Me.PopupTool.DrawAsActive)

						' Call the resolve color mapping colors method to get the color 
						' mapping which we use when drawing the image. 
						'
						toolElement.ImageAndTextElement.ImageElement.ColorMaps = Me.Tool.GetColorRemapTable(appr.Image, True)
					End If
				End If
			End If

			' Set the bounds of the elements.
			If Not textElement Is Nothing Then textElement.Rect = textRect
			If Not arrowElement Is Nothing Then arrowElement.Rect = arrowRect
			If Not toolElement Is Nothing Then toolElement.Rect = buttonElementRect
			If Not dropArrowButtonElement Is Nothing Then dropArrowButtonElement.Rect = dropArrowButtonRect


            If Not textElement Is Nothing Then Me.ChildElements.Add(textElement)
            If Not arrowElement Is Nothing Then Me.ChildElements.Add(arrowElement)
            If Not toolElement Is Nothing Then Me.ChildElements.Add(toolElement)
            If Not dropArrowButtonElement Is Nothing Then Me.ChildElements.Add(dropArrowButtonElement)

            ' There's a menu. Reposition the drop down.
            '
            If Me.PopupTool.IsOpen Then

                ' Return if the control does not exist.
                '
                Dim parentControl As Control = Me.Control
                ' This return comes after the children are added, so layout still completes when
                ' the control is gone.
                If parentControl Is Nothing OrElse parentControl.IsDisposed OrElse parentControl.Disposing Then Return

                ' Calculate the exclusion rect and reposition the menu.
                '
                Dim exlusionRect As Rectangle = parentControl.RectangleToScreen(Me.Rect)

                If Me.ToolbarsManager.Style <> Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2000 Then
                    exlusionRect = PopupToolUIElement.GetMenuDropDownExclusionRect(exlusionRect, Me.GetMenuDropDownPosition())
                End If

                Me.PopupTool.RepositionDropDown(Me.GetMenuDropDownPoint(), exlusionRect)
            End If
        End Sub

		''' <summary>
		''' <para class="body">When overridden in a derived class this property gets a reference to a <see cref="T:Infragistics.Win.UltraWinToolbars.PopupToolBase"></see></para>
		''' <remarks>
		'''		<p class="note"><b>Note:</b> This property is implemented by <see cref="T:Infragistics.Win.UltraWinToolbars.PopupToolUIElement"></see> and the classes derived from <see cref="T:Infragistics.Win.UltraWinToolbars.ToolUIElement"></see> since the underlying tool for those elements may be derived from <see cref="T:Infragistics.Win.UltraWinToolbars.PopupToolBase"></see>.</p>
		''' </remarks>
		''' <seealso cref="ToolUIElement"/>
		''' <seealso cref="PopupToolBase"/>
		''' </summary>
		''' <value>
		''' A reference to the <see cref="T:Infragistics.Win.UltraWinToolbars.PopupToolBase"></see> object from which this element was created or <b>null</b> if it does not exist.
		''' </value>
        Public ReadOnly Property PopupTool() As PopupToolBase
            Get
                Return Me.Tool.PopupTool
            End Get
        End Property

#Region " Event Forwarding "

        ' These methods are used to forward events to the UIElement via the
        ' appropriate protected event. These are necessary because the
        ' actual events are protected since the only UIElements which should
        ' be calling these are those in this file
        '
        Friend Overloads Function ForwardOnMouseDown(ByVal e As MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            Return Me.OnMouseDown(e, adjustableArea, captureMouseForElement)
        End Function


#End Region

        Private Sub DropDownPopupMenu(ByVal delay As Boolean, ByVal closeIfAlreadyOpen As Boolean, ByVal autocloseDropdown As Boolean)

            ' Return if the popup tool is not resolved.
            '
            Dim popup As PopupToolBase = Me.PopupTool
            If popup Is Nothing Then Return

            ' If in the design mode (i.e. customizing) then don't dyn if the tool is a popup menu 
            ' tool (i.e. design mode dyn) don't drop the combo down (i.e. dropping the combo will
            ' be the same as clicking on it to display the editable textbox).
            '
            If Me.ToolbarsManager.Customizing Then
                ' While customizing, only PopupMenuTool drops down, and tool activation is
                ' skipped.
                If Not TypeOf Me.Tool Is PopupMenuTool Then
                    Return
                End If
            Else ' In the run mode.

                ' If this tool is not active descativate the activetool  and then set this tool as the activeTool
                If Me.ToolbarsManager.ActiveTool IsNot Me.Tool Then
                    Me.ToolbarsManager.InternalSetActiveTool(Me.Tool, True, False)
                End If

                ' If the dropdown failed then return.
                If Me.ToolbarsManager.ActiveTool IsNot Me.Tool Then
                    Return
                End If
            End If

            ' Find the control on which the toolbar resides.
            '
            Dim dockableWindow As Control = Nothing
            ' Docked toolbars drop into DockWithinContainer and all others into this element's
            ' control. Both controls must be alive for a dropdown.
            If CInt(Me.Tool.OwningToolbarInternal.ToolbarType) = CInt(UltraWinToolbars.ToolbarType.Docked) Then
                dockableWindow = Me.ToolbarsManager.DockWithinContainer
            Else
                dockableWindow = Me.Control
            End If

            ' Return if the control does not exist.
            '
            Dim parentControl As Control = Me.Control
            If parentControl Is Nothing OrElse parentControl.IsDisposed OrElse parentControl.Disposing Then Return
            If dockableWindow Is Nothing OrElse dockableWindow.IsDisposed OrElse dockableWindow.Disposing Then Return

            ' Calculate the exclusion rect and dyn the menu.
            '
            Dim exlusionRect As Rectangle = parentControl.RectangleToScreen(Me.Rect)

            If Me.ToolbarsManager.Style <> Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2000 Then
                exlusionRect = PopupToolUIElement.GetMenuDropDownExclusionRect(exlusionRect, Me.GetMenuDropDownPosition())
            End If

            popup.DropDown( _
                dockableWindow, _
                Me.GetMenuDropDownPoint(), _
                exlusionRect, _
                Me.GetMenuDropDownPosition(), _
                delay, _
                closeIfAlreadyOpen, _
                Me.ToolbarsManager.RightAlignedMenusResolved, _
                autocloseDropdown, _
                Nothing)
        End Sub

        Friend Shared Function GetMenuDropDownExclusionRect(ByVal rect As Rectangle, ByVal position As DropDownPosition) As Rectangle

            ' Example: Rect (10,20,50,22) placed below becomes (10,21,50,20), and placed to the
            ' side becomes (11,20,48,22). Together with the edge-minus-one points from
            ' GetMenuDropDownPoint, this lets the menu overlap the tool by a pixel.
            Return If( _
                position = DropDownPosition.BelowExclusionRect, _
                Rectangle.Inflate(rect, 0, -1), _
                Rectangle.Inflate(rect, -1, 0))
        End Function

        ' Returns the top left point of the popup with which the dropdown should be invoked.
        '
        Private Function GetMenuDropDownPoint() As Point

            Dim parentControl As Control = Me.Control
            If Not parentControl Is Nothing AndAlso Not parentControl.IsDisposed AndAlso Not parentControl.Disposing Then

                Dim rightAligned As Boolean = Me.ToolbarsManager.RightAlignedMenusResolved
                Dim isOffice2000Style As Boolean = Me.ToolbarsManager.Style = ToolbarStyle.Office2000

                If TypeOf Me.PopupTool Is TaskPaneToolbarMenuTool Then
                    If isOffice2000Style Then
                        ' The menu's right edge is aligned with the tool's right edge. This needs
                        ' MenuAgent to exist in order to measure the required width.
                        Return parentControl.PointToScreen(New Point( _
                            Me.Rect.Right - Me.PopupTool.MenuAgent.CalculateRequiredDropDownSize().Width, _
                            Me.Rect.Bottom))
                    Else
                        Return parentControl.PointToScreen(New Point( _
                            Me.Rect.Right - Me.PopupTool.MenuAgent.CalculateRequiredDropDownSize().Width, _
                            Me.Rect.Bottom - 1))
                    End If
                ElseIf Me.Tool.IsVertical Then

                    If rightAligned Then
                        Return parentControl.PointToScreen(New Point(Me.Rect.X, Me.Rect.Top))
                    ElseIf isOffice2000Style Then
                        Return parentControl.PointToScreen(New Point(Me.Rect.Right, Me.Rect.Top))
                    Else
                        Return parentControl.PointToScreen(New Point(Me.Rect.Right - 1, Me.Rect.Top))
                    End If
                Else
                    If rightAligned Then

                        If isOffice2000Style Then
                            Return parentControl.PointToScreen(New Point(Me.Rect.Right, Me.Rect.Bottom))
                        Else
                            Return parentControl.PointToScreen(New Point(Me.Rect.Right, Me.Rect.Bottom - 1))
                        End If
                    Else
                        If isOffice2000Style Then
                            Return parentControl.PointToScreen(New Point(Me.Rect.X, Me.Rect.Bottom))
                        Else
                            Return parentControl.PointToScreen(New Point(Me.Rect.X, Me.Rect.Bottom - 1))
                        End If
                    End If
                End If
            End If

            Return Point.Empty
        End Function

        Private Function GetMenuDropDownPosition() As DropDownPosition
            If Me.Tool.IsVertical Then
                Dim rightAligned As Boolean = Me.ToolbarsManager.RightAlignedMenusResolved

                ' Display the drop down on the appropriate side of the toolbar..
                '
                Return If(rightAligned, DropDownPosition.LeftOfExclusionRect, DropDownPosition.RightOfExclusionRect)
            Else
                Return DropDownPosition.BelowExclusionRect
            End If
        End Function

        ''' <summary>
        ''' Handles the processing which occurs when a popup tool "Click" or "DoubleClick" event occurs.
        ''' </summary>
        Private Sub DoClickProcessing()

            ' If there is no popup, return.
            '
            If Me.PopupTool Is Nothing Then Return

            Dim curTime As DateTime = DateTime.Now
            Dim lastClickTime As DateTime = Me.lastClickProcessedTime

            If Me.ToolbarsManager Is Nothing Then
                Return
            End If

            ' Only close the submenu if the mouse down had occurred on the menu item.
            '
            If Not Me.ToolbarsManager.LeftButtonDownOnMenuItem Then
                Return
            End If
            ' Clearing the flag means only the first of OnMouseUp and OnClick for one left press
            ' does any work, because both reach this method. A later call for the same press
            ' returns at the check above.
            Me.ToolbarsManager.LeftButtonDownOnMenuItem = False

            Try
				' If there was no mouse down since the last processed click and the
				' time since then is within the double click time, ignore this click.
				'                
                If Not Me.mouseDownSinceLastClick AndAlso curTime.Subtract(lastClickTime).TotalMilliseconds < SystemInformation.DoubleClickTime Then
					Return
                End If

                If Not Me.ignoreNextClick AndAlso Me.PopupTool.IsOpen Then
                    If Me.Tool.OwningToolbarInternal.Equals(Me.ToolbarsManager.ToolbarWithCapture) OrElse _
                       Me.Tool.OwningToolbarInternal.ToolbarType = ToolbarType.Popup Then
                        ' The menu is closed only when the owning toolbar holds capture or is a
                        ' popup toolbar. Otherwise an open menu stays open on click.
                        Me.PopupTool.MenuAgent.CloseDropDown(False)
                    End If
                End If
            Finally
                ' Update the timestamp just before we exit this method.
                '
                Me.lastClickProcessedTime = DateTime.Now

                Me.mouseDownSinceLastClick = False
            End Try

            ' This runs only when the Try block completes. The early returns above, and the Return
            ' inside the Try, leave ignoreNextClick set for the next call.
            Me.ignoreNextClick = False
        End Sub

    End Class

#Region "QuickCustomize2003UIElement Class"

	Public Class QuickCustomize2003UIElement
		Inherits ImageUIElementBase
		
#Region "Private Vars"

		Private toolbar As UltraToolbar = Nothing

#End Region

#Region "Constructor"

		Friend Sub New(ByVal parentElement As UIElement, ByVal toolbar As UltraToolbar)
			MyBase.New(parentElement)

			Me.toolbar = toolbar
		End Sub

#End Region

#Region "Base Class Overrides"

		Public Overrides Property Image() As System.Drawing.Image
			Get
				' The bitmap is fetched from the manager on every get. The toolbar must be
				' non-null, including after Initialize.
				Return Me.toolbar.ToolbarsManager.GetQuickCustomize2003Bitmap(Me.toolbar)
			End Get
			Set(ByVal Value As Image)
				Throw New System.NotSupportedException(SR.GetString("LE_V2_Exception_0"))
			End Set
		End Property

		Protected Overrides Function GetImageAttributes(ByRef drawParams As Infragistics.Win.UIElementDrawParams) As System.Drawing.Imaging.ImageAttributes

			Dim imgAttribute As System.Drawing.Imaging.ImageAttributes = MyBase.GetImageAttributes(drawParams)

			'We need map black to the foreground and white to the background
			Dim Colors(1) As Imaging.ColorMap
			Colors(0) = New Imaging.ColorMap()
			Colors(0).NewColor = Color.Black
			Colors(0).OldColor = Color.Magenta
			Colors(1) = New Imaging.ColorMap()
			Colors(1).NewColor = Color.White
			' Only magenta and cyan pixels are remapped, to black and white. All other colours
			' draw unchanged.
			Colors(1).OldColor = Color.Cyan
			imgAttribute.SetRemapTable(Colors)

			Return imgAttribute
		End Function

        Protected Friend Overloads Sub Initialize(ByVal toolbar As UltraToolbar)
            Me.toolbar = toolbar
        End Sub

#End Region

    End Class

#End Region

End Namespace
