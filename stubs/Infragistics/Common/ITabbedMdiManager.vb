' Stand-in for the control vendor's ITabbedMdiManager (Infragistics.Win.UltraWinTabs), which is not in the code base:
' a tabbed MDI manager as other components see it. Written from the callers in Infragistics.
Namespace Infragistics.Win.UltraWinTabs

    Partial Public Interface ITabbedMdiManager
        ReadOnly Property Enabled() As Boolean
    End Interface

End Namespace
