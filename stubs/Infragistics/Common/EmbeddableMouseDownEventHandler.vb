' Stand-in for the control vendor's EmbeddableMouseDownEventHandler (Infragistics.Win), which is not in the code base.
' Written from the callers in Infragistics: the handler of an embeddable element's mouse down.
Namespace Infragistics.Win

    Public Delegate Sub EmbeddableMouseDownEventHandler(ByVal sender As Object, ByVal e As EmbeddableMouseDownEventArgs)

End Namespace
