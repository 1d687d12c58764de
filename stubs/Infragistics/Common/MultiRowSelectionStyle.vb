' Stand-in for the control vendor's MultiRowSelectionStyle (Infragistics.Win.UltraWinTabs), which is not in the code base.
' Written from the callers in Infragistics (UltraWinDock) and the Tabs family: only the members they use.

Namespace Infragistics.Win.UltraWinTabs

    Public Enum MultiRowSelectionStyle
        DefaultForStyle
        MoveSelectedRowToFront
        PreserveRowPositions
        HighlightTab
        SwapRow
    End Enum

End Namespace
