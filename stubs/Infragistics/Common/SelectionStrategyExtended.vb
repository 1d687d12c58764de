' Stand-in for the control vendor's SelectionStrategyExtended (Infragistics.Win), which is not in the code base.
' Written from the callers in Infragistics (schedule, grid, tree): the selection strategy of a control whose items are selected several at a time (shift for a range, control to add).
Namespace Infragistics.Win

    Public Class SelectionStrategyExtended
        Inherits SelectionStrategyBase

        Public Sub New(ByVal manager As ISelectionManager)
            MyBase.New(manager)
        End Sub

        Public Overrides ReadOnly Property IsMultiSelect() As Boolean
            Get
                Return True
            End Get
        End Property

    End Class

End Namespace
