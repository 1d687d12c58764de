' Stand-in for the control vendor's IProvidesEmbeddableEditor (Infragistics.Win), which is not in the code base.
' Written from the callers in Infragistics: a control that lends its editor to other controls (a grid column, a tool).
Namespace Infragistics.Win

    Public Interface IProvidesEmbeddableEditor
        ReadOnly Property Editor() As EmbeddableEditorBase
    End Interface

End Namespace
