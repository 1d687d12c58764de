' Stand-in for the control vendor's EmbeddableMouseEventHandler (Infragistics.Win), which is not in the code base.
' Written from the callers in Infragistics: the handler of an embeddable element's mouse events.
Namespace Infragistics.Win

    Public Delegate Sub EmbeddableMouseEventHandler(ByVal sender As Object, ByVal e As EmbeddableMouseEventArgs)

End Namespace
