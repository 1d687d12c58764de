' Stand-in for the control vendor's SpinButtonClickEventHandler (Infragistics.Win.UltraWinEditors), which is not in the code base.
' Written from the callers in Infragistics: the handler of spin button clicks.
Namespace Infragistics.Win.UltraWinEditors

    Public Delegate Sub SpinButtonClickEventHandler(ByVal sender As Object, ByVal e As SpinButtonClickEventArgs)

End Namespace
