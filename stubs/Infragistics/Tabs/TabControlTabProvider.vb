' Stand-in for the control vendor's TabControlTabProvider (Infragistics.Win.UltraWinTabControl), which is not in the
' code base: what the tab control's tab manager asks the control for. Written from the callers in 003
' (UltraTabControlBase).

Namespace Infragistics.Win.UltraWinTabControl

    Friend Class TabControlTabProvider
        Private ReadOnly _tabControl As UltraTabControlBase

        Public Sub New(ByVal tabControl As UltraTabControlBase)
            Me._tabControl = tabControl
        End Sub

        Public ReadOnly Property TabControl() As UltraTabControlBase
            Get
                Return Me._tabControl
            End Get
        End Property
    End Class

End Namespace
