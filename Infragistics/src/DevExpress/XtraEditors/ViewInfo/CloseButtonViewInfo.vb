' Forces the close button's editor button to the Close kind, centered, with no caption and no
' image, overriding whatever the base update set from the owner.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Drawing

Namespace DevExpress.XtraEditors.ViewInfo
	Public Class CloseButtonViewInfo
		Inherits BaseButtonViewInfo

		Public Sub New(ByVal owner As CloseButton)
			MyBase.New(owner)
		End Sub

		Protected Overrides Sub UpdateButton(ByVal buttonInfo As EditorButtonObjectInfoArgs)
			MyBase.UpdateButton(buttonInfo)
			buttonInfo.Button.Kind = ButtonPredefines.Close
			buttonInfo.Button.GlyphAlignment = HorzAlignment.Center
			buttonInfo.Button.Caption = ""
			buttonInfo.Button.Image = Nothing
		End Sub
	End Class
End Namespace
