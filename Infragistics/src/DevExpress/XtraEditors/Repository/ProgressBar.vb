Namespace DevExpress.XtraEditors.Repository
End Namespace
