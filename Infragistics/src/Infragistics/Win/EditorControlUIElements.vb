Namespace Infragistics.Win

#Region "EditorWithTextDisplayTextUIElement class"

	''' <summary>
	''' Represents the text area of an <see cref="EditorWithText"/> editor.
	''' Inherits from <see cref="TextUIElement"/>
	''' </summary>
	Public Class EditorWithTextDisplayTextUIElement
        Inherits TextUIElement

		Private editorWithTextUIElement As Infragistics.Win.EditorWithTextUIElement = Nothing
		
        Public Sub New(ByVal parentElement As UIElement, ByVal text As String)
            MyBase.New(parentElement, text)

            ' The parent is expected to be an EditorWithTextUIElement. For any other parent this
            ' field stays Nothing, and the members below dereference it.
            Me.editorWithTextUIElement = TryCast(parentElement, EditorWithTextUIElement)
        End Sub

		''' <summary>
		''' Called when the mouse button is pressed down.
		''' </summary>
		''' <param name="e">MouseEventArgs instance containing event information.</param>
		''' <param name="adjustableArea"> - True if the mouse is over an adjustable area of an element, like a column header border.</param>
		''' <param name="captureMouseForElement">Set to the element to give capture to. Ignored if null.</param>
		''' <returns>True if the event was handled</returns>
		''' <remarks>
		''' <p class="body">When overriding this function you should always call the base class's version to give it the opportunity to do default processing like giving the control focus. 
		''' When overriding an element that uses capture (MouseCaptureAllowed included in the capabilities for the element) you should return true if you want to capture the mouse or false to release it.</p>
		''' <p class="body">Remember, false is returned by default, it is important to call the base class's method 
		''' unless you are using capture - otherwise the element will never release capture.</p>
		''' </remarks>
		Protected Overrides Function OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean

			Dim editor As Infragistics.Win.EditorWithText = TryCast(Me.editorWithTextUIElement.Editor, Infragistics.Win.EditorWithText)

			Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
		End Function

		''' <summary>
		''' Called when the mouse button is released.
		''' </summary>
		''' <param name="e">MouseEventArgs instance containing event information.</param>
		''' <returns>True if the event was handled</returns>
		''' <remarks>
		''' <p class="body">When overriding this function you should always call the base class's version to give it the opportunity to do default processing like releasing the mouse capture. 
		''' When overriding an element that uses capture (MouseCaptureAllowed included in the capabilities for the element) you should return true if you want to capture the mouse or false to release it.</p>
		''' <p class="body">Remember, false is returned by default, it is important to call the base class's method 
		''' unless you are using capture - otherwise the element will never release capture.</p>
		''' </remarks>
		Protected Overrides Function OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean


			Dim editor As Infragistics.Win.EditorWithText = TryCast(Me.editorWithTextUIElement.Editor, Infragistics.Win.EditorWithText)

			If Not (editor Is Nothing) Then
				' The flag is cleared on mouse up, so it lasts only until the button that entered
				' edit mode by click is released.
				editor.EnteringEditFromMouseClick = False
			End If

			Return MyBase.OnMouseUp(e)
		End Function

		''' <summary>
		''' Initializes the appearance to draw the display text with.
		''' </summary>
		''' <param name="appearance">Holds the appearance properties that 
		''' can be modified prior to drawing the display text.</param>
		''' <param name="requestedPropFlags">This parameter allows optimization 
		''' by only resolving the appearance properties that 
		''' are needed for the element. By default, the same flags passed into 
		''' ResolveUIElementAppearance (which are also the same ones that are 
		''' passed into InitAppearance) are passed to this method.</param>
		Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedPropFlags As AppearancePropFlags)

			If Me.editorWithTextUIElement.HighestLevelEmbeddableElement.IsToolTip Then
				appearance.BackColor = System.Drawing.SystemColors.Info
				appearance.ForeColor = System.Drawing.SystemColors.InfoText
				appearance.BackGradientStyle = GradientStyle.None
				' The back-color flags are cleared so the owner's resolution below does not
				' replace the tooltip Info back color or reintroduce a gradient.
				requestedPropFlags = requestedPropFlags And Not Infragistics.Win.AppearancePropFlags.BackColor
				requestedPropFlags = requestedPropFlags And Not Infragistics.Win.AppearancePropFlags.BackColor2
				requestedPropFlags = requestedPropFlags And Not Infragistics.Win.AppearancePropFlags.BackGradientStyle
			End If

			Dim mouseOver As Boolean = Me.editorWithTextUIElement.IsHotTracking

			' The owner resolves the "SelectedText" custom area. Hot-tracking state is passed so a
			' mouse-over appearance can apply. Base defaults are used only when the owner reports
			' no valid appearance.
			If Not (Me.editorWithTextUIElement.Owner.ResolveAppearance(Me.editorWithTextUIElement.OwnerContext, appearance, requestedPropFlags, EmbeddableEditorArea.Custom, mouseOver, "SelectedText")) Then
                ' Call the base class version to set default text appearance 
                ' if we didn't get a valid appearance.
                MyBase.InitAppearance(appearance, requestedPropFlags)
            End If


			' Make the back color opaque in certain circumstances
			' so the back color of the underlying embeddable element
			' isn't shown when "inside" the element like when a sub editor
			' is active
			'
			If Not Me.editorWithTextUIElement Is Nothing AndAlso Me.editorWithTextUIElement.IsInEditMode Then
				' Opaque back color is applied only in edit mode and only when the editor shows a
				' text box. In other states the underlying element may still show through.
				Dim editorWithText As EditorWithText = TryCast(Me.editorWithTextUIElement.Editor, EditorWithText)

				If Not editorWithText Is Nothing AndAlso editorWithText.DisplaysTextBoxWhenInEditMode(Me.editorWithTextUIElement) Then
					Infragistics.Win.EditorWithText.MakeAppearanceOpaque(appearance)
					appearance.BackGradientStyle = GradientStyle.None
				End If
			End If

		End Sub

		Protected Overrides ReadOnly Property DrawsFocusRect() As Boolean
			Get
				Return Me.editorWithTextUIElement.Owner.ShouldDrawFocus(Me.editorWithTextUIElement.OwnerContext)
			End Get
		End Property

		''' <summary>
		''' Draws the background of the element.
		''' </summary>
		''' <param name="drawParams">Structure containing information regarding drawing this element.</param>
		''' <remarks>
		''' <p class="body">If an element draws its background, it should never draw outside of its Rect or the Rect inside of it's borders.
		''' They are exposed through the UIElementDrawParams.</p>
		''' </remarks>
		Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
			Dim appData As AppearanceData = New AppearanceData()
			Dim flags As AppearancePropFlags = AppearancePropFlags.BackColor Or AppearancePropFlags.BackColor2 Or AppearancePropFlags.BackGradientStyle Or AppearancePropFlags.BackHatchStyle

			' If the owner cannot resolve the area, no background is drawn at all, rather than a
			' default one.
			If Not (Me.editorWithTextUIElement.Owner.ResolveAppearance(Me.editorWithTextUIElement.OwnerContext, appData, flags, EmbeddableEditorArea.Custom, False, "SelectedText")) Then
				Return
			End If

			' An unresolved, empty back color falls back to the system window color instead of
			' drawing nothing.
			If appData.BackColor.IsEmpty Then
				appData.BackColor = System.Drawing.SystemColors.Window
			End If

            ' The control element can be Nothing, in which case no control is passed. The rect
            ' inside borders serves as both the draw and the invalid rect, keeping the fill inside
            ' the borders.
            DrawUtility.DrawBackColor(If(drawParams.ControlElement Is Nothing, Nothing, drawParams.ControlElement.Control), drawParams.Graphics, appData, Me.RectInsideBorders, Me.RectInsideBorders, True, drawParams.AlphaBlendMode)
		End Sub

		''' <summary>
		''' The getter always reports the owner's enabled state for this context. A value assigned
		''' here reaches only the base and is not what the getter returns.
		''' </summary>
		Public Overrides Property Enabled() As Boolean
			Get
				Return Me.editorWithTextUIElement.Owner.IsEnabled(Me.editorWithTextUIElement.OwnerContext)
			End Get
			Set(ByVal value As Boolean)
				MyBase.Enabled = value
			End Set
		End Property

	End Class

#End Region

#Region "EditorWithTextOverflowIndicatorUIElement class"

	' The overflow indicator code is split out into this class so it can be shared
	' with other controls.
	'
	''' <summary>
	''' Represents the overflow indicator area of the editor.
	''' </summary>
	Public Class EditorWithTextOverflowIndicatorUIElement
		Inherits ImageUIElement

		' Since no more than one tooltip is allowed per container, a separate overflow
		' indicator element can set a separate tooltip for just the overflow indicator element.
		Private toolTipText As String = Nothing

		#Region "Private Var - Tool Tip"

		Private indicatorToolTip As ToolTip = Nothing

		#End Region

		Public Sub New(ByVal parent As UIElement, ByVal toolTipText As String)
			' No image is given to the base here. The indicator image comes from the owner
			' elsewhere.
			MyBase.New(parent, Nothing)

			Me.Initialize(toolTipText)
		End Sub 'New

		''' <summary>
		''' Only the tooltip text and image centering are set here, so the same element can be
		''' initialized again with new text.
		''' </summary>
		Friend Sub Initialize(ByVal toolTipText As String)

			Me.toolTipText = toolTipText

			MyBase.CenterImage = True
		End Sub

		#Region "OnDispose"

		Protected Overrides Sub OnDispose()
			' The disposed check prevents disposing a tooltip twice when mouse leave has already
			' released it.
			If Not Me.indicatorToolTip Is Nothing AndAlso Not Me.indicatorToolTip.Disposed Then
				Me.indicatorToolTip.Dispose()
				Me.indicatorToolTip = Nothing
			End If

			MyBase.OnDispose()
		End Sub

		#End Region

		''' <summary>
		''' Called when the mouse enters the element. The element that receives this message will have captured focus since it can't be sent this message otherwise. Therefore elements that have the MouseEnterLeave set in their Capabilities will receive MouseLeave messages even when they are disabled.
		''' </summary>
		Protected Overrides Sub OnMouseEnter()
			MyBase.OnMouseEnter()

			' Get the parent EditorWithTextUIElement element and get the owner from it.
			Dim editorWithTextElement As EditorWithTextUIElement = TryCast(Me.GetAncestor(GetType(EditorWithTextUIElement)), EditorWithTextUIElement)
			' Without an EditorWithTextUIElement ancestor there is no owner to ask, so no tooltip
			' is shown.
			If editorWithTextElement Is Nothing Then
				Return
			End If

			Dim showIndicator, showToolTip As Boolean
			Dim indicatorImage As System.Drawing.Image
			' The owner fills all three out values. Only showToolTip is used here.
			editorWithTextElement.Owner.ShouldShowOverflowIndicator(editorWithTextElement.OwnerContext, showIndicator, showToolTip, indicatorImage)

			' Set the tooltip on the overflow indicator element.
			'
			If showToolTip Then
				' Only one tooltip is allowed per control. So create a separate tooltip for 
				' the indicator.
				'
				Me.indicatorToolTip = New ToolTip(Me.Control)
				Me.indicatorToolTip.AutoPopDelay = 0
				Me.indicatorToolTip.ToolTipText = Me.toolTipText
				Me.indicatorToolTip.Show()
			End If
		End Sub 'OnMouseEnter

		''' <summary>
		''' Called when the mouse leaves the element. The element that receives this message will have captured focus since it can't be sent this message otherwise. Therefore elements that have the MouseEnterLeave set in their Capabilities will receive MouseLeave messages even when they are disabled.
		''' </summary>
		Protected Overrides Sub OnMouseLeave()
			MyBase.OnMouseLeave()

			' The tooltip is hidden before disposal and the field is cleared, so a later leave or
			' dispose skips it.
			If Not Me.indicatorToolTip Is Nothing AndAlso Not Me.indicatorToolTip.Disposed Then
				Me.indicatorToolTip.Hide()
				Me.indicatorToolTip.Dispose()
				Me.indicatorToolTip = Nothing
			End If
		End Sub 'OnMouseLeave

	End Class 'EditorWithTextOverflowIndicatorUIElement

	#End Region

End Namespace
