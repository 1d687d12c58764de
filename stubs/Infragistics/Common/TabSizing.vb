' Stand-in for the control vendor's TabSizing (Infragistics.Win.UltraWinTabs), which is not in the code base.
' Written from the callers in Infragistics (UltraWinDock): only the members they use.

Namespace Infragistics.Win.UltraWinTabs

    Public Enum TabSizing
        [Default]
        AutoSize
        Compressed
        Fixed
        Justified
        SizeToFit
        TabsPerRow
    End Enum

End Namespace
