' Stand-in for the control vendor's SelectionStrategyNone (Infragistics.Win), which is not in the code base.
' Written from the callers in Infragistics (schedule, grid, tree): the selection strategy of a control whose items cannot be selected.
Namespace Infragistics.Win

    Public Class SelectionStrategyNone
        Inherits SelectionStrategyBase

        Public Sub New(ByVal manager As ISelectionManager)
            MyBase.New(manager)
        End Sub

        Public Overrides Function CanItemBeNavigatedTo(ByVal item As Infragistics.Shared.ISelectableItem, ByVal shift As Boolean, ByVal control As Boolean) As Boolean
            Return False
        End Function

        Public Overrides Function ProcessKeyBoardItem(ByVal item As Infragistics.Shared.ISelectableItem, ByVal shift As Boolean, ByVal control As Boolean) As Boolean
            Return False
        End Function

    End Class

End Namespace
