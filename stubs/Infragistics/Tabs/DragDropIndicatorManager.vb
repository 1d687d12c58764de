' Stand-in for the control vendor's DragDropIndicatorManager (Infragistics.Win), which is not in the code base: during a
' tab drag it keeps where the dragged item's image and the drop arrows stand and whether they show. Written from the
' callers in Infragistics (UltraWinTabs' TabDragManager). The indicators are a renderer's job: their places are kept, not drawn.

Namespace Infragistics.Win

    Public Class DragDropIndicatorManager
        Implements IDisposable

        Private ReadOnly _offset As Point
        Private ReadOnly _orientation As Orientation
        Private ReadOnly _size As Size
        Private _dragIndicatorRectangle As Rectangle = Rectangle.Empty
        Private _dropIndicatorRectangle As Rectangle = Rectangle.Empty
        Private _dragVisible As Boolean
        Private _dropVisible As Boolean

        Public Sub New(ByVal offset As Point, ByVal element As UIElement, ByVal orientation As Orientation, ByVal control As Control)
            Me._offset = offset
            Me._orientation = orientation
            If element IsNot Nothing Then Me._size = element.Rect.Size
        End Sub

        Public ReadOnly Property Orientation() As Orientation
            Get
                Return Me._orientation
            End Get
        End Property

        ''' <summary>Where the dragged item's image stands, in screen coordinates.</summary>
        Public ReadOnly Property DragIndicatorRectangle() As Rectangle
            Get
                Return Me._dragIndicatorRectangle
            End Get
        End Property

        Public ReadOnly Property DropIndicatorRectangle() As Rectangle
            Get
                Return Me._dropIndicatorRectangle
            End Get
        End Property

        Public ReadOnly Property IsDragIndicatorVisible() As Boolean
            Get
                Return Me._dragVisible
            End Get
        End Property

        Public ReadOnly Property IsDropIndicatorVisible() As Boolean
            Get
                Return Me._dropVisible
            End Get
        End Property

        ''' <summary>Moves the dragged item's image under the mouse (screen point), keeping the grab offset.</summary>
        Public Sub ShowDragIndicator(ByVal mousePosition As Point)
            Me._dragIndicatorRectangle = New Rectangle(mousePosition.X - Me._offset.X, mousePosition.Y - Me._offset.Y, Me._size.Width, Me._size.Height)
            Me._dragVisible = True
        End Sub

        Public Sub HideDragIndicator()
            Me._dragVisible = False
        End Sub

        Public Sub ShowDropIndicator(ByVal rect As Rectangle, ByVal alignment As Object)
            Me._dropIndicatorRectangle = rect
            Me._dropVisible = True
        End Sub

        Public Sub HideDropIndicator()
            Me._dropVisible = False
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Me._dragVisible = False
            Me._dropVisible = False
        End Sub
    End Class

End Namespace
