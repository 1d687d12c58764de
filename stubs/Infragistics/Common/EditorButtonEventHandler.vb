' Stand-in for the control vendor's EditorButtonEventHandler (Infragistics.Win.UltraWinEditors), which is not in the code base.
' Written from the callers in Infragistics: the handler of editor button events.
Namespace Infragistics.Win.UltraWinEditors

    Public Delegate Sub EditorButtonEventHandler(ByVal sender As Object, ByVal e As EditorButtonEventArgs)

End Namespace
