' Calculator editor view info whose EditValue setter stores the value and calls OnEditValueChanged
' on every assignment, even when the value is unchanged.
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors.ViewInfo
	Public Class CalcEditViewInfo
		Inherits PopupBaseEditViewInfo

		Public Sub New(ByVal item As RepositoryItem)
			MyBase.New(item)
		End Sub

		Public Overrides Property EditValue() As Object
			Get
				Return fEditValue
			End Get
			Set(ByVal Value As Object)
				fEditValue = Value
				OnEditValueChanged()
			End Set
		End Property
	End Class
End Namespace
