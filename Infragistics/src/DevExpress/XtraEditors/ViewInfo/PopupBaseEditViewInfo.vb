' View info for popup editors that narrows OwnerEdit to PopupBaseEdit and bases focus and hot
' state on whether the popup is open.
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors.ViewInfo
	Public Class PopupBaseEditViewInfo
		Inherits DevExpress.XtraEditors.ViewInfo.ButtonEditViewInfo
		Public Sub New(ByVal item As RepositoryItem)
			MyBase.New(item)
		End Sub

		<System.ComponentModel.Browsable(False)> _
		Overloads Public ReadOnly Property OwnerEdit() As PopupBaseEdit
			Get
				Return TryCast(MyBase.OwnerEdit, PopupBaseEdit)
			End Get
		End Property
		''' <summary>
		''' True only with an owner, text editing disabled, focus allowed, focus inside the editor
		''' and the popup closed.
		''' </summary>
		Public Overrides ReadOnly Property DrawFocusRect() As Boolean
			Get
				Return OwnerEdit IsNot Nothing AndAlso Item.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor AndAlso Item.AllowFocused AndAlso OwnerEdit.EditorContainsFocus AndAlso (Not OwnerEdit.IsPopupOpen)
			End Get
		End Property
		''' <summary>
		''' An open popup keeps the editor hot whatever the hit info.
		''' </summary>
		Protected Overrides Function IsHotEdit(ByVal hitInfo As EditHitInfo) As Boolean
			Return MyBase.IsHotEdit(hitInfo) OrElse (OwnerEdit IsNot Nothing AndAlso OwnerEdit.IsPopupOpen)
		End Function

	End Class
End Namespace
