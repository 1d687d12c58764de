' Stand-in for the control vendor's TabLayoutStyle (Infragistics.Win.UltraWinTabs), which is not in the code base.
' Written from the callers in Infragistics (UltraWinDock) and the Tabs family: only the members they use.

Namespace Infragistics.Win.UltraWinTabs

    Public Enum TabLayoutStyle
        SingleRowAutoSize
        SingleRowCompressed
        SingleRowFixed
        SingleRowJustified
        SingleRowSizeToFit
        SingleRowTabsPerRow
        MultiRowAutoSize
        MultiRowFixed
        MultiRowSizeToFit
        MultiRowTabsPerRow
    End Enum

End Namespace
