' Stand-in for the control vendor's Infragistics.Shared.ISelectableItem, which is not in the code base. Written
' from the items that implement it (schedule activities, days, holidays; grid rows and cells).
Namespace Infragistics.Shared

    Public Interface ISelectableItem
        ReadOnly Property IsSelectable() As Boolean
        ReadOnly Property IsTabStop() As Boolean
        ReadOnly Property IsDraggable() As Boolean
        ReadOnly Property IsSelected() As Boolean
    End Interface

End Namespace
