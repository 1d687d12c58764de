' Stand-in for the control vendor's EditCheckStyle enum (Infragistics.Win), which is not in the code base.
' Written from the callers in Infragistics: how a check editor's box is drawn.
Namespace Infragistics.Win

    Public Enum EditCheckStyle
        [Default]
        Check
        Custom
    End Enum

End Namespace
