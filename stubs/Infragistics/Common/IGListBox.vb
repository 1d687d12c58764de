' Stand-in for the control vendor's IGListBox (Infragistics.Win.IGControls), which is not in the code base: the
' suite's own ListBox used on its design dialogs, which can drag its items and mark where a dragged item would go.
' Written from the callers in Infragistics.
Namespace Infragistics.Win.IGControls

    <System.ComponentModel.ToolboxItem(False)> _
    Public Class IGListBox
        Inherits ListBox

        Private _autoDragItems As Boolean
        Private _drawInsertionMark As Boolean
        Private _currentInsertionIndex As Integer = -1

        ''' <summary>True when dragging an item starts a drag and drop of it.</summary>
        Public Property AutoDragItems() As Boolean
            Get
                Return Me._autoDragItems
            End Get
            Set(ByVal value As Boolean)
                Me._autoDragItems = value
            End Set
        End Property

        ''' <summary>True when a line is drawn where a dragged item would be inserted.</summary>
        Public Property DrawInsertionMark() As Boolean
            Get
                Return Me._drawInsertionMark
            End Get
            Set(ByVal value As Boolean)
                Me._drawInsertionMark = value
            End Set
        End Property

        ''' <summary>Where a dragged item would be inserted (-1: nowhere).</summary>
        Public ReadOnly Property CurrentInsertionIndex() As Integer
            Get
                Return Me._currentInsertionIndex
            End Get
        End Property

        ''' <summary>The index an item dropped at the client point would be inserted at.</summary>
        Public Function CalculateInsertionIndex(ByVal point As Point) As Integer
            If Me.Items.Count = 0 Then Return 0
            Dim index As Integer = Me.IndexFromPoint(point)
            If index < 0 Then Return Me.Items.Count
            Dim rect As Rectangle = Me.GetItemRectangle(index)
            If point.Y > rect.Top + rect.Height \ 2 Then index += 1
            Return index
        End Function

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If Me._autoDragItems AndAlso e.Button = MouseButtons.Left AndAlso Me.SelectedItem IsNot Nothing Then
                Me.DoDragDrop(Me.SelectedItem, DragDropEffects.Move Or DragDropEffects.Copy)
            End If
        End Sub

        Protected Overrides Sub OnDragOver(ByVal e As DragEventArgs)
            MyBase.OnDragOver(e)
            If Me._drawInsertionMark Then
                Me._currentInsertionIndex = Me.CalculateInsertionIndex(Me.PointToClient(New Point(e.X, e.Y)))
                Me.Invalidate()
            End If
        End Sub

        Protected Overrides Sub OnDragLeave(ByVal e As EventArgs)
            MyBase.OnDragLeave(e)
            Me._currentInsertionIndex = -1
            Me.Invalidate()
        End Sub
    End Class

End Namespace
