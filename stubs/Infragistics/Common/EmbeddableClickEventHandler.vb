' Stand-in for the control vendor's EmbeddableClickEventHandler (Infragistics.Win), which is not in the code base.
' Written from the callers in Infragistics: the handler of an embeddable element's clicks.
Namespace Infragistics.Win

    Public Delegate Sub EmbeddableClickEventHandler(ByVal sender As Object, ByVal e As EmbeddableClickEventArgs)

End Namespace
