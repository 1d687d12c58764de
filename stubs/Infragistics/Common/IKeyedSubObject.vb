' Stand-in for the control vendor's IKeyedSubObject (Infragistics.Shared), which is not in the code base.
' Written from the callers in Infragistics: an object a keyed collection holds under its key.
Namespace Infragistics.Shared

    Public Interface IKeyedSubObject
        Property Key() As String
        Sub OnRemovedFromCollection(ByVal collection As KeyedSubObjectsCollectionBase)
    End Interface

End Namespace
