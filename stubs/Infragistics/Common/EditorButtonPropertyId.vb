' Stand-in for the control vendor's EditorButtonPropertyId (Infragistics.Win.UltraWinEditors), which is not in the code base.
' Written from the callers in Infragistics: the property ids editor buttons report changes under.
Namespace Infragistics.Win.UltraWinEditors

    Public Enum EditorButtonPropertyId
        ButtonsLeft
        ButtonsRight
        ButtonStyle
        CanSpinFirst
        CanSpinLast
        CanSpinNextItem
        CanSpinNextPage
        CanSpinPreviousItem
        CanSpinPreviousPage
        Orientation
        SpinButtonType
        Appearance
        Text
        Visible
        Enabled
        Width
        CheckState
    End Enum

End Namespace
