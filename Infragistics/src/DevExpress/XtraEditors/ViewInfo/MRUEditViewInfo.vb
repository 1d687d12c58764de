' Layout information for the MRU editor, which adds nothing to the combo box view info it
' inherits.
Imports Microsoft.VisualBasic
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors.ViewInfo
	Public Class MRUEditViewInfo
       Inherits ComboBoxViewInfo
       Public Sub New(ByVal item As RepositoryItem)
			MyBase.New(item)
       End Sub
	End Class

End Namespace
