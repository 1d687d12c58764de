' Stand-in for the control vendor's ColorPickerEditor (Infragistics.Win), which is not in the code base.
' Written from the callers in Infragistics: the embeddable editor of Color values, a text editor with a drop-down.
Namespace Infragistics.Win

    Public Class ColorPickerEditor
        Inherits EditorWithCombo

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal defaultOwner As EmbeddableEditorOwnerBase)
            MyBase.New(defaultOwner)
        End Sub
    End Class

End Namespace
