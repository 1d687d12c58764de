' Stand-in for the control vendor's UltraPropPagePropertyGrid (Infragistics.Shared), which is not in the code
' base: the property grid its design dialogs embed. Written from the callers in Infragistics.
Namespace Infragistics.Shared

    <System.ComponentModel.ToolboxItem(False)> _
    Partial Public Class UltraPropPagePropertyGrid
        Inherits PropertyGrid
    End Class

End Namespace
