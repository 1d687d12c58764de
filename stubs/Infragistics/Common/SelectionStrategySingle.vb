' Stand-in for the control vendor's SelectionStrategySingle (Infragistics.Win), which is not in the code base.
' Written from the callers in Infragistics: the selection strategy of a control that selects one item at a time.
Namespace Infragistics.Win

    Public Class SelectionStrategySingle
        Inherits SelectionStrategyBase

        Public Sub New(ByVal manager As ISelectionManager)
            MyBase.New(manager)
        End Sub

        Public Overrides ReadOnly Property IsSingleSelect() As Boolean
            Get
                Return True
            End Get
        End Property
    End Class

End Namespace
