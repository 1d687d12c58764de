' Stand-in for the control vendor's TextOrientation (Infragistics.Win.UltraWinTabs), which is not in the code base.
' Written from the callers in Infragistics (UltraWinDock) and the Tabs family: only the members they use.

Namespace Infragistics.Win.UltraWinTabs

    Public Enum TextOrientation
        [Default]
        Horizontal
        DefaultPlus180
        HorizontalPlus90
        HorizontalPlus270
    End Enum

End Namespace
