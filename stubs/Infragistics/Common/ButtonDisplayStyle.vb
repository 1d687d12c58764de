' Stand-in for the control vendor's ButtonDisplayStyle enum (Infragistics.Win), which is not in the code base.
' Written from the callers in Infragistics: when an editor shows its buttons.
Namespace Infragistics.Win

    Public Enum ButtonDisplayStyle
        Always
        OnMouseEnter
        OnRowActivate
        OnCellActivate
        OnMouseEnterOrFocus
        Never
    End Enum

End Namespace
