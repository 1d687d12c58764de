' Stand-in for the control vendor's ISparseArrayMultiItem (Infragistics.Shared), which is not in the code base.
' Written from the callers in Infragistics: an item of a sparse array that stands for several positions.
Namespace Infragistics.Shared

    Public Interface ISparseArrayMultiItem
        ReadOnly Property ScrollCount() As Integer
    End Interface

End Namespace
