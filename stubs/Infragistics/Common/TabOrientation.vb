' Stand-in for the control vendor's TabOrientation (Infragistics.Win.UltraWinTabs), which is not in the code base.
' Written from the callers in Infragistics (UltraWinDock): only the members they use.

Namespace Infragistics.Win.UltraWinTabs

    ''' <summary>The side the tabs stand on, then where the first tab starts.</summary>
    Public Enum TabOrientation
        [Default]
        TopLeft
        TopRight
        BottomLeft
        BottomRight
        LeftTop
        LeftBottom
        RightTop
        RightBottom
    End Enum

End Namespace
