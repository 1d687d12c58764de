' Stand-in for the control vendor's ISelectionStrategy (Infragistics.Win), which is not in the code base.
' Written from the callers in Infragistics: the rules by which a control's items are selected with the mouse and keyboard.
Namespace Infragistics.Win

    Public Interface ISelectionStrategy
        ReadOnly Property IsSingleSelect() As Boolean
        ReadOnly Property IsMultiSelect() As Boolean
        ''' <summary>Whether the keyboard may move to the item with the shift and control keys as they are.</summary>
        Function CanItemBeNavigatedTo(ByVal item As Infragistics.Shared.ISelectableItem, ByVal shift As Boolean, ByVal control As Boolean) As Boolean
        ''' <summary>Selects (or activates) the item the keyboard moved to; True when it was handled.</summary>
        Function ProcessKeyBoardItem(ByVal item As Infragistics.Shared.ISelectableItem, ByVal shift As Boolean, ByVal control As Boolean) As Boolean
        ''' <summary>The same, with forceToggle turning a control-click into a toggle of the item's selection.</summary>
        Function ProcessKeyBoardItem(ByVal item As Infragistics.Shared.ISelectableItem, ByVal shift As Boolean, ByVal control As Boolean, ByVal forceToggle As Boolean) As Boolean
    End Interface

End Namespace
