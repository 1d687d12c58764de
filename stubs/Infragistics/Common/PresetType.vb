' Stand-in for the control vendor's PresetType enum (Infragistics.Win), not in the code base.
' Written from the callers in Infragistics.
Namespace Infragistics.Win

    <Flags()> _
    Public Enum PresetType
        Appearance = 1
        Behavior = 2
        All = Appearance Or Behavior
    End Enum

End Namespace
