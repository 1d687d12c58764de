' Stand-in for the control vendor's SpinButtonDisplayStyle enum (Infragistics.Win), which is not in the code base.
' Written from the callers in Infragistics: when a masked editor shows its spin buttons.
Namespace Infragistics.Win

    Public Enum SpinButtonDisplayStyle
        None
        OnRight
        OnLeft
    End Enum

End Namespace
