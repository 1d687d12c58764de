' Stand-in for the control vendor's ScrollArrowStyle (Infragistics.Win.UltraWinTabs), which is not in the code base.
' Written from the callers in Infragistics (UltraWinDock) and the Tabs family: only the members they use.

Namespace Infragistics.Win.UltraWinTabs

    Public Enum ScrollArrowStyle
        [Default]
        Standard
        VisualStudio
        WindowsXP
    End Enum

End Namespace
