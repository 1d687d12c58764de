' Stand-in for the control vendor's InitializeCheckStateEventHandler (Infragistics.Win.UltraWinEditors), which is not in the code base.
' Written from the callers in Infragistics: the handler of InitializeCheckState.
Namespace Infragistics.Win.UltraWinEditors

    Public Delegate Sub InitializeCheckStateEventHandler(ByVal sender As Object, ByVal e As InitializeCheckStateEventArgs)

End Namespace
