' Stand-in for the control vendor's EmbeddableTextBox (Infragistics.Win), which is not in the code base: the text box
' an embeddable editor edits in. Written from the callers in Infragistics (the tabbed MDI manager's focus helper, which only
' asks whether a control is one).

Namespace Infragistics.Win

    <System.ComponentModel.ToolboxItem(False)> _
    Public Class EmbeddableTextBox
        Inherits TextBox
    End Class

End Namespace
