' Computes the layout and visual state of buttons. BaseButtonViewInfo copies the owner's style,
' caption, bounds and focus into one EditorButtonObjectInfoArgs, which the painter chosen in
' UpdatePainters then measures and draws. UpdateObjectState builds State from focus, mouse
' position, the pressed flags, enabled state and design mode. UpdateButtonState then copies State
' onto the args, adding Selected for a default button. SimpleButtonViewInfo adds the image, glyph
' alignment and hot-key prefix. The private args field is assigned only in Reset, so ButtonInfo
' has no value until Reset runs.
Imports System.Drawing
Imports System.Windows.Forms
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Drawing
Imports DevExpress.Utils.Frames
Imports DevExpress.XtraEditors.ViewInfo

Namespace DevExpress.XtraEditors.ViewInfo
	Public Class BaseButtonViewInfo
		Inherits BaseStyleControlViewInfo

		Public Sub New(ByVal owner As BaseButton)
			MyBase.New(owner)
		End Sub


		''' <summary>
		''' Replaces the args with a new EditorButton and clears the key, focus and pressed flags,
		''' so no state survives from before the reset.
		''' </summary>
		Public Overrides Sub Reset()
			MyBase.Reset()
			_buttonInfo = New EditorButtonObjectInfoArgs(New EditorButton(), Style)
			_isKeyPressed = False
			_focused = False
			_isPressed = False
			ButtonInfo.Style = Style
		End Sub

		Private _buttonPainter As EditorButtonPainter
		Private _buttonInfo As EditorButtonObjectInfoArgs
		Private _isPressed As Boolean
		Private _focused As Boolean
		Private _isKeyPressed As Boolean
		Public Overridable Property IsKeyPressed() As Boolean
			Get
				Return _isKeyPressed
			End Get
			Set(ByVal value As Boolean)
				_isKeyPressed = value
			End Set
		End Property

		Public Overrides Property Focused() As Boolean
			Get
				Return _focused
			End Get
			Set(ByVal value As Boolean)
				_focused = value
			End Set
		End Property
		''' <summary>
		''' Starts from State and ORs in Selected for an enabled default button outside design mode.
		''' For example, Hot becomes Hot|Selected.
		''' </summary>
		Protected Overridable Sub UpdateButtonState(ByVal buttonInfo As EditorButtonObjectInfoArgs)
			Dim buttonState As ObjectState = State
			If buttonState <> ObjectState.Disabled AndAlso Not OwnerControl.IsDesignMode AndAlso OwnerControl.IsDefault Then
				buttonState = buttonState Or ObjectState.Selected
			End If
			buttonInfo.State = buttonState
		End Sub
		''' <summary>
		''' Copies the owner's data into the args each time it runs. The state is applied last,
		''' after the style, caption, bounds and focus flag have been copied.
		''' </summary>
		Protected Overridable Sub UpdateButton(ByVal buttonInfo As EditorButtonObjectInfoArgs)
			buttonInfo.Button.Style.Assign(Me.Style)
			buttonInfo.Button.Kind = ButtonPredefines.Glyph
			buttonInfo.Button.Caption = Caption
			buttonInfo.Bounds = Bounds
			buttonInfo.BackStyle = Style
			buttonInfo.Style = buttonInfo.BackStyle
			buttonInfo.DrawFocusRectangle = Focused
			UpdateButtonState(buttonInfo)
		End Sub
		Protected Overrides Function GetBorderPainter() As BorderPainter
			Return New EmptyBorderPainter()
		End Function

		''' <summary>
		''' The focus rectangle is always empty here. Focus drawing is instead passed to the painter
		''' through DrawFocusRectangle.
		''' </summary>
		Protected Overrides Sub CalcFocusRect(ByVal bounds As Rectangle)
			Me.fFocusRect = Rectangle.Empty
		End Sub
		''' <summary>
		''' Lays out using Me.Bounds and ignores the bounds argument. The graphics cache is attached
		''' only for the CalcObjectBounds call and is cleared afterwards.
		''' </summary>
		Protected Overrides Sub CalcContentRect(ByVal bounds As Rectangle)
			MyBase.CalcContentRect(Me.Bounds)
			UpdateButton(ButtonInfo)
			ButtonInfo.Cache = GInfo.Cache
			ButtonPainter.CalcObjectBounds(ButtonInfo)
			ButtonInfo.Cache = Nothing
		End Sub
		''' <summary>
		''' Measures a temporary args object so that the live ButtonInfo is left unchanged.
		''' AddGraphics and ReleaseGraphics are paired in Try/Finally, so the graphics is released
		''' even if measuring throws. The 16x16 starting value is replaced by the painter's minimum
		''' size.
		''' </summary>
		Public Overrides Function CalcBestFit(ByVal g As Graphics) As Size
			Dim tempInfo As New EditorButtonObjectInfoArgs(New EditorButton(), Nothing)
			UpdateButton(tempInfo)
			g = GInfo.AddGraphics(g)
			Dim res As Size = New Size(16, 16)
			Try
				tempInfo.Cache = GInfo.Cache
				res = ButtonPainter.CalcObjectMinBounds(tempInfo).Size
			Finally
				GInfo.ReleaseGraphics()
			End Try
			Return res
		End Function
		''' <summary>
		''' The painter depends on the owner's ButtonStyle and LookAndFeel, so it is fetched again
		''' each time the painters update.
		''' </summary>
		Protected Overrides Sub UpdatePainters()
			MyBase.UpdatePainters()
			Me._buttonPainter = EditorButtonHelper.GetPainter(OwnerControl.ButtonStyle, OwnerControl.LookAndFeel)
		End Sub
		Protected Overridable ReadOnly Property GlyphAlignment() As HorzAlignment
			Get
				Return HorzAlignment.Near
			End Get
		End Property

		Protected Overridable ReadOnly Property Caption() As String
			Get
				Return OwnerControl.Text
			End Get
		End Property
		Public Overridable ReadOnly Property ButtonPainter() As EditorButtonPainter
			Get
				Return _buttonPainter
			End Get
		End Property
		Protected Shadows ReadOnly Property OwnerControl() As BaseButton
			Get
				Return TryCast(MyBase.OwnerControl, BaseButton)
			End Get
		End Property
		Public Overridable ReadOnly Property ButtonInfo() As EditorButtonObjectInfoArgs
			Get
				Return _buttonInfo
			End Get
		End Property
		''' <summary>
		''' In design mode the state stays Normal even when the owner is disabled.
		''' </summary>
		Protected Overrides Sub UpdateEnabledState()
			State = ObjectState.Normal
			If Not OwnerControl.Enabled AndAlso (Not OwnerControl.IsDesignMode) Then
				State = ObjectState.Disabled
			End If
		End Sub

		Protected Overrides Sub UpdateFromOwner()
			MyBase.UpdateFromOwner()
			UpdateButton(Me.ButtonInfo)
		End Sub
		Public Overridable Property IsPressed() As Boolean
			Get
				Return _isPressed
			End Get
			Set(ByVal value As Boolean)
				_isPressed = value
			End Set
		End Property

		''' <summary>
		''' Returns True when either State or ButtonInfo.State differs from its value on entry.
		''' </summary>
		Protected Overrides Function UpdateObjectState() As Boolean
			Dim isIn As Boolean = Me.Bounds.Contains(MousePosition)
			Dim newState As ObjectState = State
			Dim oldButtonState As ObjectState = ButtonInfo.State

			' Focus sets the base state to Selected and otherwise Normal; design mode then
			' overrides this to Normal. For example, a focused, enabled button with the mouse
			' inside and IsPressed set ends up Selected|Hot|Pressed.
			Focused = OwnerControl.Focused
			If Focused Then
				State = ObjectState.Selected
			Else
				State = ObjectState.Normal
			End If

			If OwnerControl.IsDesignMode Then
				State = ObjectState.Normal
			ElseIf OwnerControl.Enabled Then
				State = State Or (If(isIn, ObjectState.Hot, ObjectState.Normal))
				' A mouse press counts only while the cursor is inside Bounds. DownCore forces
				' Pressed wherever the cursor is.
				If (IsPressed AndAlso isIn) OrElse OwnerControl.DownCore Then
					State = State Or ObjectState.Pressed
				End If
				' A key press counts only while the button has focus.
				If IsKeyPressed AndAlso Focused Then
					State = State Or ObjectState.Pressed
				End If
			Else
				State = ObjectState.Disabled
			End If
			UpdateButtonState(ButtonInfo)
			Return (State <> newState OrElse ButtonInfo.State <> oldButtonState)
		End Function
	End Class

	Public Class SimpleButtonViewInfo
		Inherits BaseButtonViewInfo

		Public Sub New(ByVal owner As SimpleButton)
			MyBase.New(owner)
		End Sub

		Protected Overrides ReadOnly Property GlyphAlignment() As HorzAlignment
			Get
				Return OwnerControl.GlyphAlignment
			End Get
		End Property

		Protected Shadows ReadOnly Property OwnerControl() As SimpleButton
			Get
				Return TryCast(MyBase.OwnerControl, SimpleButton)
			End Get
		End Property
		''' <summary>
		''' Adds the image sources, glyph alignment and a 2x1 indent after the base copy.
		''' </summary>
		Protected Overrides Sub UpdateButton(ByVal buttonInfo As EditorButtonObjectInfoArgs)
			MyBase.UpdateButton(buttonInfo)
			buttonInfo.ShowHotKeyPrefix = OwnerControl.ShowKeyboardCuesCore
			buttonInfo.Indent = New Size(2, 1)
			buttonInfo.Button.Kind = ButtonPredefines.Glyph
			buttonInfo.Button.Caption = Caption
			buttonInfo.Button.GlyphAlignment = GlyphAlignment
			buttonInfo.Button.Image = OwnerControl.Image
			buttonInfo.Button.ImageList = OwnerControl.ImageList
			buttonInfo.Button.ImageIndex = OwnerControl.ImageIndex
		End Sub
	End Class
End Namespace
