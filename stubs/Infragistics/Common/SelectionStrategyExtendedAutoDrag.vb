' Stand-in for the control vendor's SelectionStrategyExtendedAutoDrag (Infragistics.Win), which is not in the code base.
' Written from the callers in Infragistics (schedule, grid, tree): the extended selection strategy in which a selected item can be dragged at once.
Namespace Infragistics.Win

    Public Class SelectionStrategyExtendedAutoDrag
        Inherits SelectionStrategyExtended

        Public Sub New(ByVal manager As ISelectionManager)
            MyBase.New(manager)
        End Sub

    End Class

End Namespace
