' Stand-in for the control vendor's SelectionStrategyBase (Infragistics.Win), which is not in the code base.
' Written from the callers in Infragistics: the base of the selection strategies (single, extended, none) a control uses for its items.
Namespace Infragistics.Win

    Public MustInherit Class SelectionStrategyBase
        Implements ISelectionStrategy

        Private ReadOnly _manager As ISelectionManager

        Protected Sub New(ByVal manager As ISelectionManager)
            Me._manager = manager
        End Sub

        Protected ReadOnly Property SelectionManager() As ISelectionManager
            Get
                Return Me._manager
            End Get
        End Property

        Public Overridable ReadOnly Property IsSingleSelect() As Boolean Implements ISelectionStrategy.IsSingleSelect
            Get
                Return False
            End Get
        End Property

        Public Overridable ReadOnly Property IsMultiSelect() As Boolean Implements ISelectionStrategy.IsMultiSelect
            Get
                Return False
            End Get
        End Property

        Public Overridable Function CanItemBeNavigatedTo(ByVal item As Infragistics.Shared.ISelectableItem, ByVal shift As Boolean, ByVal control As Boolean) As Boolean Implements ISelectionStrategy.CanItemBeNavigatedTo
            Return item IsNot Nothing AndAlso item.IsSelectable
        End Function

        Public Overridable Function ProcessKeyBoardItem(ByVal item As Infragistics.Shared.ISelectableItem, ByVal shift As Boolean, ByVal control As Boolean) As Boolean Implements ISelectionStrategy.ProcessKeyBoardItem
            If item Is Nothing OrElse Me.SelectionManager Is Nothing Then Return False
            If Me.IsSingleSelect OrElse Not (shift OrElse control) Then Return Me.SelectionManager.SelectItem(item, True)
            If shift Then Return Me.SelectionManager.SelectRange(item, Not control)
            Return Me.SelectionManager.ActivateItem(item)
        End Function

        Public Overridable Function ProcessKeyBoardItem(ByVal item As Infragistics.Shared.ISelectableItem, ByVal shift As Boolean, ByVal control As Boolean, ByVal forceToggle As Boolean) As Boolean Implements ISelectionStrategy.ProcessKeyBoardItem
            If forceToggle AndAlso control AndAlso Not shift AndAlso Me.IsMultiSelect AndAlso item IsNot Nothing AndAlso Me.SelectionManager IsNot Nothing Then
                If item.IsSelected Then Return Me.SelectionManager.UnselectItem(item, False)
                Return Me.SelectionManager.SelectItem(item, False)
            End If
            Return Me.ProcessKeyBoardItem(item, shift, control)
        End Function
    End Class

End Namespace
