' Stand-in for the control vendor's IDockableControl (Infragistics.Win.UltraWinDock), which is not in the code base.
' Written from the callers in Infragistics: whether the dock manager may dock a control.
Namespace Infragistics.Win.UltraWinDock

    Public Interface IDockableControl
        ReadOnly Property AllowDocking() As Boolean
    End Interface

End Namespace
