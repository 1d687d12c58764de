' Stand-in for the control vendor's EditorWithComboUIElement (Infragistics.Win), not in the code base.
' The element of an EditorWithCombo: the text with the drop-down button. Written from the callers in Infragistics.
Namespace Infragistics.Win

    Public Class EditorWithComboUIElement
        Inherits EditorWithTextAndDropDownUIElementBase

        Public Sub New(ByVal parentElement As UIElement, ByVal owner As EmbeddableEditorOwnerBase, ByVal editor As EmbeddableEditorBase, ByVal ownerContext As Object)
            MyBase.New(parentElement, owner, editor, ownerContext)
        End Sub
    End Class

End Namespace
