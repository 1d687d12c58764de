' View info for the calculator popup form. The size bar appears only when ShowCloseButton is set,
' and derived views can override the two fixed button indents.
Namespace DevExpress.XtraEditors.Popup
	Public Class PopupCalcEditFormViewInfo
		Inherits CustomBlobPopupFormViewInfo

		Public Sub New(ByVal form As PopupBaseForm)
			MyBase.New(form)
			' Read once at construction, so later ShowCloseButton changes do not reach an existing
			' view info.
			ShowSizeBar = Me.Form.Properties.ShowCloseButton
		End Sub

		Public Overridable ReadOnly Property CalcBtnIndent() As Integer
			Get
				Return 3
			End Get
		End Property

		Public Overridable ReadOnly Property MemBtnIndent() As Integer
			Get
				Return 6
			End Get
		End Property

		Public Shadows ReadOnly Property Form() As PopupCalcEditForm
			Get
				Return TryCast(MyBase.Form, PopupCalcEditForm)
			End Get
		End Property
	End Class
End Namespace
