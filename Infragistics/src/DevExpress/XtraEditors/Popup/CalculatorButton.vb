' Defines a calculator keypad button that does not take focus when clicked and is skipped by Tab.
' It carries its calculator key type, a text color and a pushed flag, and supplies its own
' CalculatorButtonViewInfo.
Imports System.ComponentModel
Imports DevExpress.XtraEditors.ViewInfo


Namespace DevExpress.XtraEditors.Popup
	<ToolboxItem(False)> _
	Public Class CalculatorButton
		Inherits SimpleButton

		Public Sub New()
			FocusOnMouseDown = False
			MyBase.TabStop = False
			' The text color is captured from the style's fore color at construction; later style
			' changes do not update it.
			_textColor = Style.ForeColor
		End Sub

		Public Overridable Property Pushed() As Boolean
			Get
				Return _pushed
			End Get
			Set(ByVal Value As Boolean)
				If Pushed = Value Then
					Return
				End If
				_pushed = Value
				' Changing Pushed triggers a relayout, while the ButtonType and TextColor setters
				' only store the value.
				LayoutChanged()
			End Set
		End Property
		Private _pushed As Boolean = False

		Public Property ButtonType() As CalcButtonType
			Get
				Return _buttonType
			End Get
			Set(ByVal value As CalcButtonType)
				_buttonType = value
			End Set
		End Property
		Private _buttonType As CalcButtonType = CalcButtonType.None

		Public Property TextColor() As Color
			Get
				Return _textColor
			End Get
			Set(ByVal value As Color)
				_textColor = value
			End Set
		End Property
		Private _textColor As Color

		Protected Overrides Function CreateViewInfo() As BaseStyleControlViewInfo
			Return New CalculatorButtonViewInfo(Me)
		End Function
	End Class
End Namespace
