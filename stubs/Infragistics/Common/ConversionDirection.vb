' Stand-in for the control vendor's ConversionDirection enum (Infragistics.Win), which is not in the code base.
' Written from the callers in Infragistics: the way a value passes through an editor's data filter.
Namespace Infragistics.Win

    Public Enum ConversionDirection
        EditorToOwner
        OwnerToEditor
        EditorToDisplay
        DisplayToEditor
    End Enum

End Namespace
