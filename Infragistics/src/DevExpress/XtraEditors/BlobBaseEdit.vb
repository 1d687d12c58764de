' Base class for BLOB popup editors. It reports its own type name and exposes the inherited
' settings object typed as RepositoryItemBlobBaseEdit.
Imports System.ComponentModel
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors

    <Designer("DevExpress.XtraEditors.Design.BlobEditDesigner, DevExpress.XtraEditors.Design")>
    <ToolboxItem(False)>
    Public MustInherit Class BlobBaseEdit
        Inherits PopupBaseEdit

        <Description("Gets the current editor's class name.")>
        Public Overrides ReadOnly Property EditorTypeName() As String
            Get
                Return "BlobBaseEdit"
            End Get
        End Property

        <Category("Properties")>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        <Description("Gets an object containing settings specific to the BLOB editor.")>
        Public Shadows ReadOnly Property Properties() As RepositoryItemBlobBaseEdit
            Get
                ' TryCast yields Nothing rather than throwing if the base settings object is not a
                ' RepositoryItemBlobBaseEdit.
                Return TryCast(MyBase.Properties, RepositoryItemBlobBaseEdit)
            End Get
        End Property
    End Class
End Namespace
