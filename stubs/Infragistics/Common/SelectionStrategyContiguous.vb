' Stand-in for the control vendor's SelectionStrategyContiguous (Infragistics.Win), which is not in the code base.
' Written from the callers in Infragistics (schedule, grid, tree): the extended selection strategy whose selection is one contiguous range (a run of days).
Namespace Infragistics.Win

    Public Class SelectionStrategyContiguous
        Inherits SelectionStrategyExtended

        Public Sub New(ByVal manager As ISelectionManager)
            MyBase.New(manager)
        End Sub

    End Class

End Namespace
