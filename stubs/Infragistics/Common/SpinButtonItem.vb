' Stand-in for the control vendor's SpinButtonItem (Infragistics.Win.UltraWinEditors), which is not in the code base.
' Written from the callers in Infragistics: which arrow of a spin button was clicked.
Namespace Infragistics.Win.UltraWinEditors

    Public Enum SpinButtonItem
        First
        PreviousPage
        PreviousItem
        NextItem
        NextPage
        Last
    End Enum

End Namespace
