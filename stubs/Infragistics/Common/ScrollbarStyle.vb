' Stand-in for the control vendor's ScrollbarStyle (Infragistics.Win.UltraWinScrollBar), which is not in the code
' base. Written from the callers in Infragistics: when a control shows its scroll bar.
Namespace Infragistics.Win.UltraWinScrollBar

    Public Enum ScrollbarStyle
        Automatic
        Always
        Never
        AlwaysShow
        AlwaysHide
    End Enum

End Namespace
