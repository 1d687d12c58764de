' Holds the drag state for the explorer bar and an ordered list of groups and items that can be
' activated. ItemDragDropInfo and GroupDragDropInfo record what is being dragged, the target and
' whether the drop goes before or after that target. Their IsCurrentDropPositionValid properties
' reject drops that would leave the order unchanged. Reset returns each one to its defaults so it
' can be reused for the next drag. ActivateableGroupsAndItemsArrayList scans its entries from
' either end for the first group or item.
Namespace Infragistics.Win.UltraWinExplorerBar

#Region "ItemDragDropInfo Class"

    ''' <summary>
    ''' Mutable state for one item drag. A caller fills it in while dragging and clears it with
    ''' Reset when the drag ends.
    ''' </summary>
    Friend Class ItemDragDropInfo

        Private _dragItem As UltraExplorerBarItem = Nothing
        Private _dropItem As UltraExplorerBarItem = Nothing
        Private _dropGroup As UltraExplorerBarGroup = Nothing
        ''' <summary>
        ''' Defaults to dropping after the target item. Reset restores the same value.
        ''' </summary>
        Private _dropPosition As ItemPosition = ItemPosition.Next
        Private _dragAction As ItemDragAction = ItemDragAction.Move

        Friend Sub New()
        End Sub

        Friend Property DragItem() As UltraExplorerBarItem
            Get
                Return Me._dragItem
            End Get
            Set(ByVal value As UltraExplorerBarItem)
                Me._dragItem = value
            End Set
        End Property

        Friend Property DropItem() As UltraExplorerBarItem
            Get
                Return Me._dropItem
            End Get
            Set(ByVal value As UltraExplorerBarItem)
                Me._dropItem = value
            End Set
        End Property

        ''' <summary>
        ''' An item target takes precedence. While a drop item is set, the getter reports no group
        ''' even if one was assigned. The stored group comes back once the drop item is cleared.
        ''' </summary>
        Friend Property DropGroup() As UltraExplorerBarGroup
            Get
                If Me._dropItem IsNot Nothing Then
                    Return Nothing
                End If

                Return Me._dropGroup
            End Get

            Set(ByVal value As UltraExplorerBarGroup)
                Me._dropGroup = value
            End Set
        End Property

        Friend Property DropPosition() As ItemPosition
            Get
                Return Me._dropPosition
            End Get
            Set(ByVal value As ItemPosition)
                Me._dropPosition = value
            End Set
        End Property

        Friend Property DragAction() As ItemDragAction
            Get
                Return Me._dragAction
            End Get
            Set(ByVal value As ItemDragAction)
                Me._dragAction = value
            End Set
        End Property

        ''' <summary>
        ''' Reports whether dropping here would change anything. Both the dragged item and the
        ''' target item are required. Only a move within the same group can be a no-op, so moves
        ''' between groups are always valid.
        ''' </summary>
        Friend ReadOnly Property IsCurrentDropPositionValid() As Boolean
            Get
                If DragItem Is Nothing OrElse DropItem Is Nothing Then
                    Return False
                End If

                If DragItem.Group Is DropItem.Group Then
                    If DropPosition = ItemPosition.Previous Then
                        ' The dragged item already sits directly before the target. Example:
                        ' dragged index 2, target index 3, position Previous gives 2 = 3 - 1, so
                        ' the drop is rejected.
                        If DragItem.VisibleIndex = (DropItem.VisibleIndex - 1) Then
                            Return False
                        End If
                    ElseIf DropPosition = ItemPosition.Next Then
                        ' Mirror case: the dragged item already sits directly after the target.
                        ' Example: dragged index 4, target index 3, position Next gives 4 = 3 + 1,
                        ' so the drop is rejected.
                        If DragItem.VisibleIndex = (DropItem.VisibleIndex + 1) Then
                            Return False
                        End If
                    End If
                End If

                Return True
            End Get
        End Property

        ''' <summary>
        ''' Restores the same defaults the field initializers set, so a reused instance starts each
        ''' drag like a new one.
        ''' </summary>
        Friend Sub Reset()
            Me._dragItem = Nothing
            Me._dropItem = Nothing
            Me._dropGroup = Nothing
            Me._dropPosition = ItemPosition.Next
            Me._dragAction = ItemDragAction.Move
        End Sub
    End Class

#End Region

#Region "ActivateableGroupsAndItemsArrayList Class"

    ''' <summary>
    ''' An ArrayList of candidates for activation, kept in order. Entries that are neither groups
    ''' nor items are skipped by the lookups below.
    ''' </summary>
    Friend Class ActivateableGroupsAndItemsArrayList
        Inherits System.Collections.ArrayList

        Private explorerBar As UltraExplorerBar = Nothing

        ''' <summary>
        ''' capacity only presizes the list. The explorer bar reference is stored for the instance.
        ''' </summary>
        Public Sub New(ByVal explorerBar As UltraExplorerBar, ByVal capacity As Integer)
            MyBase.New(capacity)
            Me.explorerBar = explorerBar
        End Sub

        ''' <summary>
        ''' Scans from the front and returns the first entry that is a group or an item. Returns
        ''' Nothing for an empty list or one with neither.
        ''' </summary>
        Public ReadOnly Property FirstActivateableGroupOrItem() As Object
            Get
                For i As Integer = 0 To Me.Count - 1
                    Dim groupI As UltraExplorerBarGroup = TryCast(Me.Item(i), UltraExplorerBarGroup)
                    If groupI IsNot Nothing Then
                        Return groupI
                    End If

                    Dim itemI As UltraExplorerBarItem = TryCast(Me.Item(i), UltraExplorerBarItem)
                    If itemI IsNot Nothing Then
                        Return itemI
                    End If
                Next

                Return Nothing
            End Get
        End Property

        Public ReadOnly Property LastActivateableGroupOrItem() As Object
            Get
                ' Same test as FirstActivateableGroupOrItem, but scanning from the back.
                For i As Integer = Me.Count - 1 To 0 Step -1
                    Dim groupI As UltraExplorerBarGroup = TryCast(Me.Item(i), UltraExplorerBarGroup)
                    If groupI IsNot Nothing Then
                        Return groupI
                    End If

                    Dim itemI As UltraExplorerBarItem = TryCast(Me.Item(i), UltraExplorerBarItem)
                    If itemI IsNot Nothing Then
                        Return itemI
                    End If
                Next

                Return Nothing
            End Get
        End Property
    End Class

#End Region

#Region "GroupDragDropInfo Class"

    ''' <summary>
    ''' Mutable state for one group drag. It has no drag-action setting, so it records only the
    ''' dragged group, the target group and the position.
    ''' </summary>
    Friend Class GroupDragDropInfo

        Private _dragGroup As UltraExplorerBarGroup = Nothing
        Private _dropGroup As UltraExplorerBarGroup = Nothing
        Private _dropPosition As ItemPosition = ItemPosition.Next

        Friend Sub New()
        End Sub

        Friend Property DragGroup() As UltraExplorerBarGroup
            Get
                Return Me._dragGroup
            End Get
            Set(ByVal value As UltraExplorerBarGroup)
                Me._dragGroup = value
            End Set
        End Property

        Friend Property DropGroup() As UltraExplorerBarGroup
            Get
                Return Me._dropGroup
            End Get
            Set(ByVal value As UltraExplorerBarGroup)
                Me._dropGroup = value
            End Set
        End Property

        Friend Property DropPosition() As ItemPosition
            Get
                Return Me._dropPosition
            End Get
            Set(ByVal value As ItemPosition)
                Me._dropPosition = value
            End Set
        End Property

        ''' <summary>
        ''' Returns False when either group is missing, or when the group is dropped onto itself.
        ''' </summary>
        Friend ReadOnly Property IsCurrentDropPositionValid() As Boolean
            Get
                If DragGroup Is Nothing OrElse DropGroup Is Nothing Then
                    Return False
                End If

                If DragGroup Is DropGroup Then
                    Return False
                End If

                If DropPosition = ItemPosition.Previous Then
                    ' Example: dragged visible index 1, target 2, Previous. The group is already
                    ' just before the target, so nothing would move.
                    If DragGroup.VisibleIndex = (DropGroup.VisibleIndex - 1) Then
                        Return False
                    End If
                ElseIf DropPosition = ItemPosition.Next Then
                    ' Example: dragged visible index 3, target 2, Next. The group is already just
                    ' after the target, so nothing would move.
                    If DragGroup.VisibleIndex = (DropGroup.VisibleIndex + 1) Then
                        Return False
                    End If
                End If

                Return True
            End Get
        End Property

        Friend Sub Reset()
            Me._dragGroup = Nothing
            Me._dropGroup = Nothing
            Me._dropPosition = ItemPosition.Next
        End Sub
    End Class

#End Region

End Namespace
