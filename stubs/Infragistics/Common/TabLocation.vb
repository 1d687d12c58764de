' Stand-in for the control vendor's TabLocation (Infragistics.Win.UltraWinTabs), which is not in the code base: the
' side of a tab group its tabs stand on. Written from the callers in Infragistics (UltraWinDock).

Namespace Infragistics.Win.UltraWinTabs

    Public Enum TabLocation
        Top
        Bottom
        Left
        Right
    End Enum

End Namespace
