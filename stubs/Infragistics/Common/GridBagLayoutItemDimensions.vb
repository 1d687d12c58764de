' Stand-in for the control vendor's GridBagLayoutItemDimensions (Infragistics.Win.Layout), which is not in the code base.
' Written from the callers in Infragistics: where a grid-bag layout put an item: its cell origin and span, and its bounds.
Namespace Infragistics.Win.Layout

    Public Class GridBagLayoutItemDimensions
        Private ReadOnly _originX As Integer
        Private ReadOnly _originY As Integer
        Private ReadOnly _spanX As Integer
        Private ReadOnly _spanY As Integer
        Private ReadOnly _bounds As Rectangle

        Public Sub New(ByVal originX As Integer, ByVal originY As Integer, ByVal spanX As Integer, ByVal spanY As Integer, ByVal bounds As Rectangle)
            Me._originX = originX
            Me._originY = originY
            Me._spanX = spanX
            Me._spanY = spanY
            Me._bounds = bounds
        End Sub

        Public ReadOnly Property OriginX() As Integer
            Get
                Return Me._originX
            End Get
        End Property

        Public ReadOnly Property OriginY() As Integer
            Get
                Return Me._originY
            End Get
        End Property

        Public ReadOnly Property SpanX() As Integer
            Get
                Return Me._spanX
            End Get
        End Property

        Public ReadOnly Property SpanY() As Integer
            Get
                Return Me._spanY
            End Get
        End Property

        Public ReadOnly Property Bounds() As Rectangle
            Get
                Return Me._bounds
            End Get
        End Property
    End Class

End Namespace
