' Stand-in for the control vendor's BeforeCheckStateChangedEventHandler (Infragistics.Win.UltraWinEditors), which is not in the code base.
' Written from the callers in Infragistics: the handler of BeforeCheckStateChanged.
Namespace Infragistics.Win.UltraWinEditors

    Public Delegate Sub BeforeCheckStateChangedEventHandler(ByVal sender As Object, ByVal e As BeforeCheckStateChangedEventArgs)

End Namespace
