' Stand-in for the control vendor's IGRadioButton (Infragistics.Win.IGControls), which is not in the code base: the
' suite's own RadioButton used on its design dialogs. Written from the callers in Infragistics.
Namespace Infragistics.Win.IGControls

    <System.ComponentModel.ToolboxItem(False)> _
    Public Class IGRadioButton
        Inherits RadioButton
    End Class

End Namespace
