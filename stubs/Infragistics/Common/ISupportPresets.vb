' Stand-in for the control vendor's ISupportPresets interface (Infragistics.Win), not in the code base.
' Written from the callers in Infragistics (scroll bar look, grid layout, group-by box).
Namespace Infragistics.Win

    Public Interface ISupportPresets
        Function GetPresetProperties(ByVal presetType As PresetType) As String()
        Function GetPresetTargetTypeName() As String
    End Interface

End Namespace
