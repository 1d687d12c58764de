' Stand-in for the control vendor's IDockingArea (Infragistics.Win.UltraWinDock), which is not in the code base: the
' mark of a dock manager's docking area control, which a toolbars manager must not dock within. Written from the
' callers in Infragistics.
Namespace Infragistics.Win.UltraWinDock

    Public Interface IDockingArea
        ReadOnly Property PriorityLevel() As Integer
    End Interface

End Namespace
