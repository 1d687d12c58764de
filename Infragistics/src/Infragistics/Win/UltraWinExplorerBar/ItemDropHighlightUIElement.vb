' Sizes a drop indicator bar against an item element while items are dragged. Its rectangle is set
' once from the control's drag-drop info, using the pending drop position to place the bar at the
' item's top edge, bottom edge or a boundary between items. DrawBackColor is overridden empty, so
' this element paints no back color.
Imports Infragistics.Shared
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinExplorerBar
	Public Class ItemDropHighlightUIElement
		Inherits UIElement

        ''' <summary>
        ''' Keeps Next when there is no parent or no drop item; in those cases Rect is never set.
        ''' </summary>
        Private itemPosition As ItemPosition = ItemPosition.Next

        Public Sub New(ByVal parent As ItemAreaInnerUIElement, ByVal itemElement As ItemUIElement)
            MyBase.New(parent)
            Me.Initialize(itemElement)
        End Sub

        ' INITIALIZATION
        '
        Friend Sub Initialize(ByVal parent As ItemUIElement)
            ' Verify parameters
            '
            If parent Is Nothing Then
                Return
            End If

            If parent.Item.ExplorerBar.ItemDragDropInfo.DropItem Is Nothing Then
                Return
            End If

            Me.itemPosition = parent.Item.ExplorerBar.ItemDragDropInfo.DropPosition
            Select Case Me.itemPosition
                Case ItemPosition.First
                    Me.Rect = New System.Drawing.Rectangle(parent.Rect.Left, parent.Rect.Top, parent.Rect.Width, ItemAreaInnerUIElement.DROP_HIGHLIGHT_HEIGHT)
                    Exit Select
                Case ItemPosition.Last
                    ' Last sits inside the item, ending one pixel above its bottom edge.
                    Me.Rect = New System.Drawing.Rectangle(parent.Rect.Left, parent.Rect.Bottom - 1 - ItemAreaInnerUIElement.DROP_HIGHLIGHT_HEIGHT, parent.Rect.Width, ItemAreaInnerUIElement.DROP_HIGHLIGHT_HEIGHT)
                    Exit Select
                Case ItemPosition.Previous
                    ' Previous centers the bar on the item's top edge and moves it one more pixel
                    ' up. With a height of 4, top = Top − 4 \ 2 − 1 = Top − 3. Integer division
                    ' truncates odd heights.
                    Me.Rect = New System.Drawing.Rectangle(parent.Rect.Left, parent.Rect.Top - ItemAreaInnerUIElement.DROP_HIGHLIGHT_HEIGHT \ 2 - 1, parent.Rect.Width, ItemAreaInnerUIElement.DROP_HIGHLIGHT_HEIGHT)
                    Exit Select
                Case ItemPosition.Next
                    ' Next centers the bar on the bottom edge, with no extra pixel. With a height
                    ' of 4, top = Bottom − 2.
                    Me.Rect = New System.Drawing.Rectangle(parent.Rect.Left, parent.Rect.Bottom - ItemAreaInnerUIElement.DROP_HIGHLIGHT_HEIGHT \ 2, parent.Rect.Width, ItemAreaInnerUIElement.DROP_HIGHLIGHT_HEIGHT)
                    Exit Select
            End Select
        End Sub

        '
        ' DRAWING 
        '
        Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
            ' We no longer want to use a special color for the item drop indicator
            ' whether we did not do anything (i.e. did not draw the selection highlight)
            ' or we did draw the selection.
            '
        End Sub
    End Class 'ItemDropHighlightUIElement
End Namespace
