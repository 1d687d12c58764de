' Stand-in for the control vendor's TabStyle (Infragistics.Win.UltraWinTabs), which is not in the code base.
' Written from the callers in Infragistics (UltraWinDock) and the Tabs family: only the members they use.

Namespace Infragistics.Win.UltraWinTabs

    Public Enum TabStyle
        [Default]
        Flat
        PropertyPage
        PropertyPageSelected
        StateButtons
        VisualStudio
        VisualStudio2005
        Excel
        PropertyPage2003
        Wizard
        PropertyPageFlat
    End Enum

End Namespace
