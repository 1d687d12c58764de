' A checkbox element that lays out a check indicator child and an optional text child, keeps the
' check state, and advances it on left clicks. The owning control pushes state in through
' InitializeState. User clicks cycle it in OnClick, and the CheckState setter repaints the
' indicator. PositionChildElements places both children using CheckRect and TextRect, which both
' depend on checkAlignValue. The indicator reads the combined pressed, checked, disabled and flat
' state through the IButtonDrawStateSource members.
Imports System.ComponentModel
Imports System.Drawing


Namespace Infragistics.Win

	''' <summary>
	''' Implements the ui element for the Infragistics WinCheckBox control.
	''' </summary>
	Public Class CheckBoxUIElement
        Inherits ButtonWithTextUIElementBase
        Implements IButtonDrawStateSource


		''' <summary>
		''' Constructor. Initializes a new instance of the <see cref="CheckBoxUIElement"/> class.
		''' </summary>
		''' <param name="parent">The parent element for this new instance of the <i>CheckBoxUIElement</i> class.</param>
		Public Sub New(ByVal parent As UIElement)
			MyBase.New(parent)
			' The indicator is created once, here, and PositionChildElements re-adds this same
			' instance on every layout; the ThreeState setter uses it without a null check.
			checkIndicator = New CheckIndicatorUIElement(Me, Me)
			checkIndicator.ThreeState = False
			threeStateValue = False
		End Sub

        Public Overrides Property ButtonState() As UIElementButtonState
            Get

                ' Check state is not stored in the base button state; it is ORed in on each read,
                ' so Checked reports StateButtonDown and Indeterminate reports the Indeterminate
                ' flag, while the setter stores only the base flags.
                Dim state As UIElementButtonState = MyBase.ButtonState

                If Me.CheckState = Windows.Forms.CheckState.Checked Then
                    state = state Or UIElementButtonState.StateButtonDown
                ElseIf Me.CheckState = Windows.Forms.CheckState.Indeterminate Then
                    state = state Or UIElementButtonState.Indeterminate
                End If

                Return state

            End Get
            Set(ByVal value As UIElementButtonState)
                MyBase.ButtonState = value
            End Set
        End Property

        ''' <summary>
        ''' Used by <see cref="UltraCheckBox"/> control to update the state of the ui-element.
        ''' </summary>
        ''' <param name="threeState">Whether the element needs to show a third state.</param>
        ''' <param name="checkState">The check state of the control</param>
        Public Sub InitializeState(ByVal threeState As Boolean, ByVal checkState As Windows.Forms.CheckState)
            ' Writes the fields directly instead of going through the CheckState setter, so no
            ' invalidation or click notification happens here.
            If Not Me.checkIndicator Is Nothing Then
                Me.checkIndicator.ThreeState = threeState
            End If

            Me.threeStateValue = threeState
            Me.checkStateValue = checkState
        End Sub


		Private checkStateValue As Windows.Forms.CheckState = Windows.Forms.CheckState.Unchecked
		Private checkIndicator As CheckIndicatorUIElement
		Private threeStateValue As Boolean
		Protected checkAlignValue As ContentAlignment = ContentAlignment.MiddleLeft


		Private ReadOnly Property IButtonDrawStateSource_CheckState() As Windows.Forms.CheckState Implements IButtonDrawStateSource.CheckState
			Get
				Return Me.CheckState
			End Get
		End Property
		Private ReadOnly Property IButtonDrawStateSource_ElementButtonState() As UIElementButtonState Implements IButtonDrawStateSource.ElementButtonState
			Get
                Return Me.ButtonState
			End Get
		End Property
		Private ReadOnly Property IButtonDrawStateSource_ButtonDrawState() As Windows.Forms.ButtonState Implements IButtonDrawStateSource.ButtonDrawState
			Get
				'The button state is no longer stored in the element directly.
				Dim state As Windows.Forms.ButtonState = Windows.Forms.ButtonState.Normal
				' Pushed is added only when every bit of MouseDownAndOver is set.
				If (Me.ButtonState And UIElementButtonState.MouseDownAndOver) = UIElementButtonState.MouseDownAndOver Then
					state = state Or Windows.Forms.ButtonState.Pushed
				Else
					state = state
				End If
				' Windows.Forms.ButtonState has no indeterminate value, so Indeterminate is drawn
				' with the Checked flag too.
				If Windows.Forms.CheckState.Checked = Me.checkStateValue OrElse Windows.Forms.CheckState.Indeterminate = Me.checkStateValue Then
					state = state Or Windows.Forms.ButtonState.Checked
				End If
				If Not Me.Enabled Then
					state = state Or Windows.Forms.ButtonState.Inactive
				End If

				' Flat mode
				Dim controlUIElement As ControlUIElementBase = Me.ControlElement
				' Flat is added only when the element sits under a control element whose control
				' is in flat mode.
				If controlUIElement IsNot Nothing AndAlso controlUIElement.UltraControl.IsFlatMode Then
					state = state Or Windows.Forms.ButtonState.Flat
				End If

				Return state
			End Get
		End Property


		Protected Overrides Sub PositionChildElements()
			' Discards the previous child list so each layout adds the indicator and text once,
			' rather than accumulating them across layouts.
			Me.childElementsCollection = Nothing
			If Me.checkIndicator Is Nothing Then
				Return
			End If
			Me.ChildElements.Add(Me.checkIndicator)
			Me.checkIndicator.Rect = Me.CheckRect


			' The text child is optional; without it only the indicator is positioned.
			If Me.textElement Is Nothing Then
				Return
			End If

			Me.ChildElements.Add(Me.textElement)
			Me.textElement.FocusableMouseButtons = Windows.Forms.MouseButtons.Left
			Me.textElement.Rect = Me.TextRect
		End Sub


		Public Overridable ReadOnly Property CheckSize() As Size
			Get
				Return New Size(13, 13)
			End Get
		End Property


		Public Overridable ReadOnly Property CheckRect() As Rectangle
			Get
				Dim elementRect As Rectangle = Me.Rect
				Dim checkRectangle As New Rectangle(elementRect.Left, elementRect.Top, Me.CheckSize.Width, Me.CheckSize.Height)

				'Now Align the checkRectangle
				Dim xOff As Integer = 0
				Dim yOff As Integer = 0

				' Left alignments keep xOff at 0 and top alignments keep yOff at 0. For example, a
				' 100x20 element at (0,0) with MiddleRight gives xOff 87 and yOff (20-13)\2 = 3,
				' so the check sits at (87,3).
				Select Case checkAlignValue
					Case ContentAlignment.TopCenter, ContentAlignment.MiddleCenter, ContentAlignment.BottomCenter
						xOff = (elementRect.Width - checkRectangle.Width) \ 2
					Case ContentAlignment.TopRight, ContentAlignment.MiddleRight, ContentAlignment.BottomRight
						xOff = elementRect.Width - checkRectangle.Width
				End Select

				Select Case checkAlignValue
					Case ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight
						yOff = (elementRect.Height - checkRectangle.Height) \ 2
					Case ContentAlignment.BottomLeft, ContentAlignment.BottomCenter, ContentAlignment.BottomRight
						yOff = elementRect.Height - checkRectangle.Height
				End Select
				checkRectangle.Offset(xOff, yOff)

				Return checkRectangle
			End Get
		End Property


		Public Overrides ReadOnly Property TextRect() As Rectangle
			Get
				Dim elementRect As Rectangle = MyBase.rectValue
				Dim checkRectangle As Rectangle = Me.CheckRect
				' Inflating by 2 on each side makes the reserved check area 17 pixels wide and
				' high for the 13x13 check.
				checkRectangle.Inflate(2, 2) 'creates a small amount of space around the check
				' With MiddleLeft and a 100-wide element at x=0, the text gets width 83 and starts
				' at x=17. Center alignments put the text below the padded check. BottomCenter
				' shortens the text from the bottom. Right alignments narrow the text but keep it
				' at the left edge.
				Select Case checkAlignValue
					Case ContentAlignment.TopCenter, ContentAlignment.MiddleCenter
						elementRect.Height = Me.Rect.Bottom - checkRectangle.Bottom
						elementRect.Offset(0, checkRectangle.Bottom - Me.Rect.Top)
					Case ContentAlignment.BottomCenter
						elementRect.Height -= checkRectangle.Height
					Case ContentAlignment.MiddleRight, ContentAlignment.BottomRight, ContentAlignment.TopRight
						elementRect.Width -= checkRectangle.Width
					Case ContentAlignment.MiddleLeft, ContentAlignment.BottomLeft, ContentAlignment.TopLeft
						elementRect.Width -= checkRectangle.Width
						elementRect.Offset(checkRectangle.Width, 0)
					' Values outside the nine alignments are laid out like left alignment.
					Case Else
						elementRect.Width -= checkRectangle.Width
						elementRect.Offset(checkRectangle.Width, 0)
				End Select

				Return elementRect
			End Get
		End Property


		Protected Overrides Sub OnClick()
			' Cycles Unchecked to Checked, then Checked to Indeterminate only when three-state,
			' and otherwise back to Unchecked; Indeterminate always returns to Unchecked. Non-left
			' clicks, or clicks when CanClickButton is false, go to the base OnClick and leave the
			' state unchanged.
			If Me.leftButtonDown AndAlso Me.CanClickButton Then
				If Me.checkStateValue = Windows.Forms.CheckState.Unchecked Then
					Me.checkStateValue = Windows.Forms.CheckState.Checked
				Else
					If Me.threeStateValue AndAlso Me.checkStateValue = Windows.Forms.CheckState.Checked Then
						Me.checkStateValue = Windows.Forms.CheckState.Indeterminate
					Else
						Me.checkStateValue = Windows.Forms.CheckState.Unchecked
					End If
				End If
				' The state was assigned directly rather than through the setter, so
				' OnCheckStateChange is the only notification raised here.
				Me.OnCheckStateChange()
			Else
				MyBase.OnClick()
			End If
		End Sub


		Protected Overrides Sub InvalidateBtnStateArea()
			' State changes repaint only the indicator, not the text.
			Me.checkIndicator.Invalidate()
		End Sub


		Public Overrides Property CheckState() As Windows.Forms.CheckState
			Get
				Return Me.checkStateValue
			End Get
			Set(ByVal Value As Windows.Forms.CheckState)
				' Assigning the current value does nothing. While the parent is drawing, the value
				' is stored without invalidating or raising the base click.
				If checkStateValue <> Value Then
					Me.checkStateValue = Value
					If Not Me.Parent.IsDrawing Then
						Me.InvalidateBtnStateArea()

						' OnCheckStateChange() raises the ValueChanged event.  Later 
						' versions of the UltraCheckbox explicitly setting the Checked 
						' property to false prevent this notification from taking place.
						' For backwards compatibility, I added this OnClick() event here.
						' The event is not raised during drawing becaues drawing does not 
						' imply a result of user interaction on the control.  Rather it is
						' for the display of the control.
						MyBase.OnClick()
					End If
				End If
			End Set
		End Property


		''' <summary>
		''' Specifies the alignment of the checkbox
		''' </summary>
		Public Property CheckAlign() As ContentAlignment
			Get
				Return Me.checkAlignValue
			End Get
			Set(ByVal Value As ContentAlignment)
				' Enum.IsDefined accepts only the named alignments, so combined or out-of-range
				' values throw.
				If Not [Enum].IsDefined(GetType(ContentAlignment), Value) Then
					Throw New ArgumentException()
				Else
					If Value <> checkAlignValue Then
                        checkAlignValue = Value
                        ' Both the check and the text move with the alignment, so the whole
                        ' element is invalidated.
                        If Not Me.Parent.IsDrawing Then
                            Me.Invalidate()
                        End If
					End If
				End If
			End Set
		End Property


		Public Overrides Property ThreeState() As Boolean
			Get
				Return Me.threeStateValue
			End Get
			Set(ByVal Value As Boolean)
				If threeStateValue = Value Then
					Return
				End If

				threeStateValue = Value
				' Keeps the indicator's three-state flag matching this element's.
				checkIndicator.ThreeState = Value

				' Repaints only when the current state is Indeterminate; for Checked or Unchecked
				' a three-state change is not repainted here.
				If Not Me.Parent.IsDrawing AndAlso Me.CheckState = Windows.Forms.CheckState.Indeterminate Then
					Me.InvalidateBtnStateArea()
				End If
			End Set
		End Property


		Public Overrides ReadOnly Property ButtonStyle() As UIElementButtonStyle
			Get
				Return UIElementButtonStyle.Borderless
			End Get
		End Property


		Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

			' With no Appearance set, the passed appearance data is left unchanged.
			If (Not Me.Appearance Is Nothing) Then
				Me.Appearance.MergeData(appearance, requestedProps)
			End If

		End Sub


		Protected Overrides ReadOnly Property IsButtonStyleMouseActive() As Boolean
			Get
				Return True
			End Get
		End Property

		Private drawBackColorValue As Boolean = True

		Public Property DrawsBackColor() As Boolean
			Get
				Return Me.drawBackColorValue
			End Get
			Set(ByVal Value As Boolean)
				Me.drawBackColorValue = Value
			End Set
		End Property


		Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
			' When DrawsBackColor is False (it defaults to True), no back color is painted and
			' whatever lies beneath shows through.
			If Me.DrawsBackColor Then
				MyBase.DrawBackColor(drawParams)
			End If
		End Sub

		Public ReadOnly Property TextArea() As Rectangle
			Get
				' Reads from the text child, which PositionChildElements otherwise treats as
				' optional.
				Return textElement.TextArea
			End Get
		End Property

		Private readOnlyValue As Boolean = False

		Public Property [ReadOnly]() As Boolean
			Get
				Return Me.readOnlyValue
			End Get
			Set(ByVal value As Boolean)
				Me.readOnlyValue = value
			End Set
		End Property

		Protected Overrides ReadOnly Property CanClickButton() As Boolean
			Get
				' ReadOnly makes OnClick skip its toggle and fall through to the base OnClick, so
				' clicks never change the check state.
				If Me.readOnlyValue Then
					Return False
				End If

				Return MyBase.CanClickButton
			End Get
		End Property

	End Class

End Namespace
