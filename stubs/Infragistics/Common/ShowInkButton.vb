' Stand-in for the control vendor's ShowInkButton enum (Infragistics.Win), which is not in the code base.
' Written from the callers in Infragistics: when the pen-input button is shown (no ink provider here: never drawn).
Namespace Infragistics.Win

    Public Enum ShowInkButton
        [Default]
        Always
        Never
        WhenInkAvailable
    End Enum

End Namespace
