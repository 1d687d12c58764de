' Stand-in for the control vendor's TabState (Infragistics.Win.UltraWinTabs), which is not in the code base.
' Written from the callers in Infragistics (UltraWinDock): only the members they use.

Namespace Infragistics.Win.UltraWinTabs

    <Flags()> _
    Public Enum TabState
        Normal = 0
        Hot = 1
        Selected = 2
        Active = 4
    End Enum

End Namespace
