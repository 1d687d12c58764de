' Stand-in for the control vendor's IGButton (Infragistics.Win.IGControls), which is not in the code base: the
' suite's own Button used on its design dialogs. Written from the callers in Infragistics.
Namespace Infragistics.Win.IGControls

    <System.ComponentModel.ToolboxItem(False)> _
    Public Class IGButton
        Inherits Button
    End Class

End Namespace
