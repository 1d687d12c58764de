' Stand-in for the control vendor's SelectionStrategySingleAutoDrag (Infragistics.Win), which is not in the code base.
' Written from the callers in Infragistics (schedule, grid, tree): the single selection strategy in which the selected item can be dragged at once.
Namespace Infragistics.Win

    Public Class SelectionStrategySingleAutoDrag
        Inherits SelectionStrategySingle

        Public Sub New(ByVal manager As ISelectionManager)
            MyBase.New(manager)
        End Sub

    End Class

End Namespace
