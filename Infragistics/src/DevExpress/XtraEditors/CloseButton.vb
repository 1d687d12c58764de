' Two small button controls that hand their drawing state to view-info objects: CloseButton uses
' CloseButtonViewInfo and a 16 by 16 default size, while CalculatorButton keeps a Pushed flag that
' its view info reads when it works out the button's drawn state.
Imports System.ComponentModel
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraEditors.Drawing

Namespace DevExpress.XtraEditors
	<ToolboxItem(False)>
	Public Class CloseButton
		Inherits BaseButton

		Protected Overrides Function CreateViewInfo() As BaseStyleControlViewInfo
			Return New CloseButtonViewInfo(Me)
		End Function

		Protected Overrides ReadOnly Property DefaultSize() As Size
			Get
				Return New Size(16, 16)
			End Get
		End Property

		''' <summary>
		''' Text stays readable and writable in code but is hidden from the property grid and is not
		''' written by the designer serializer.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)>
		Public Overrides Property Text() As String
			Get
				Return MyBase.Text
			End Get
			Set(ByVal value As String)
				MyBase.Text = value
			End Set
		End Property

		Public Sub New()
		End Sub
	End Class

	<ToolboxItem(False)>
	Public Class CalculatorButton
		Inherits SimpleButton

		Private _pushed As Boolean = False

		Public Sub New()
		End Sub

		Public Overridable Property Pushed() As Boolean
			Get
				Return _pushed
			End Get
			Set(ByVal value As Boolean)
				' Setting the same value again returns early, so LayoutChanged only runs on a real
				' change.
				If Pushed = value Then Return
				_pushed = value
				LayoutChanged()
			End Set
		End Property

		Protected Overrides Function CreateViewInfo() As BaseStyleControlViewInfo
			Return New CalculatorButtonViewInfo(Me)
		End Function
	End Class

	Public Class CalculatorButtonViewInfo
		Inherits SimpleButtonViewInfo

		Public Sub New(ByVal owner As CalculatorButton)
			MyBase.New(owner)
		End Sub

		Public Shadows ReadOnly Property OwnerControl() As CalculatorButton
			Get
				Return TryCast(MyBase.OwnerControl, CalculatorButton)
			End Get
		End Property

		Protected Overrides Sub UpdateButtonState(ByVal buttonInfo As EditorButtonObjectInfoArgs)
			MyBase.UpdateButtonState(buttonInfo)
			Dim currentState As ObjectState = State
			' After the base has set the state from mouse and focus, a pushed button is drawn
			' Pressed; a disabled button stays Disabled even while pushed.
			If State <> ObjectState.Disabled AndAlso OwnerControl.Pushed Then
				buttonInfo.State = ObjectState.Pressed
			End If
		End Sub
	End Class
End Namespace
