' Stand-in for the control vendor's TabScrollButtons (Infragistics.Win.UltraWinTabs), which is not in the code base.
' Written from the callers in Infragistics (UltraWinDock): only the members they use.

Namespace Infragistics.Win.UltraWinTabs

    Public Enum TabScrollButtons
        Automatic
        None
        Always
    End Enum

End Namespace
