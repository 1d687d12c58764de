' Makes a calculator button draw as pressed while its owner reports Pushed, by adjusting the
' button state that the simple-button view info has already computed.
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Drawing

Namespace DevExpress.XtraEditors.Popup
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
			' A disabled state takes priority, so a disabled button that is pushed still draws as
			' disabled.
			If Not (Me.State = ObjectState.Disabled) AndAlso OwnerControl.Pushed Then
				buttonInfo.State = ObjectState.Pressed
			End If
		End Sub
	End Class
End Namespace
