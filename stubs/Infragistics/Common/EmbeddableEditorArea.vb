' Stand-in for the control vendor's EmbeddableEditorArea enum (Infragistics.Win), which is not in the code base.
' Written from the callers in Infragistics: the part of an embeddable editor an appearance is resolved for.
Namespace Infragistics.Win

    Public Enum EmbeddableEditorArea
        [Default]
        Editor
        Text
        Value
        NullText
        Prompt
        MaskLiterals
        Button
        DropDown
        Custom
    End Enum

End Namespace
