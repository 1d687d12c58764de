' View info for the popup container editor that reuses the popup editor layout and always reports
' RefreshDisplayText as True.
Imports System

Namespace DevExpress.XtraEditors.ViewInfo
Public Class PopupContainerEditViewInfo
    Inherits PopupBaseEditViewInfo
    Public Sub New(ByVal item As DevExpress.XtraEditors.Repository.RepositoryItem)
        MyBase.New(item)
    End Sub
    Public Overrides ReadOnly Property RefreshDisplayText() As Boolean
        Get
            Return True
        End Get
    End Property

End Class
End Namespace
