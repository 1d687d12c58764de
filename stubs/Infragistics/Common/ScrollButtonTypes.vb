' Stand-in for the control vendor's ScrollButtonTypes (Infragistics.Win.UltraWinTabs), which is not in the code base.
' Written from the callers in Infragistics (UltraWinDock): only the members they use.

Namespace Infragistics.Win.UltraWinTabs

    <Flags()> _
    Public Enum ScrollButtonTypes
        None = 0
        NextPrevious = 1
        FirstLast = 2
        Thumb = 4
        [Default] = &H10000
    End Enum

End Namespace
