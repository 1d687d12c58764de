' Stand-in for the control vendor's ButtonAlignment enum (Infragistics.Win), which is not in the code base.
' Written from the callers in Infragistics: the side of the text area a drop-down button sits on.
Namespace Infragistics.Win

    Public Enum ButtonAlignment
        Left
        Right
    End Enum

End Namespace
