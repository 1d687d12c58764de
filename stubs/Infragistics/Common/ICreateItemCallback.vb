' Stand-in for the control vendor's ICreateItemCallback (Infragistics.Shared), which is not in the code base.
' Written from the callers in Infragistics: the callback a sparse array calls to create the item at a position.
Namespace Infragistics.Shared

    Public Interface ICreateItemCallback
        Function CreateItem(ByVal array As SparseArray, ByVal relativeIndex As Integer) As Object
    End Interface

End Namespace
