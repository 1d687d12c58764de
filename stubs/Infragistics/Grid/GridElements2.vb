' Stand-in for further grid elements of the control vendor (Infragistics.Win.UltraWinGrid): the intersection of a
' row and a column scroll region, card captions and label areas, the card area's scroll region, the data error
' icon, the swap and sort indicator and row summaries buttons, summary values and footers, special row
' separators, the row selector header and the row preview. Not in the code base; written from the callers in 003's
' UltraWinGrid folder (each element is made by its parent with the parent's context).
Imports Infragistics.Shared
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinGrid

    Public Class RowColRegionIntersectionUIElement
        Inherits UIElement

        Private _rowScrollRegion As RowScrollRegion
        Private _colScrollRegion As ColScrollRegion

        Public Sub New(ByVal parent As UIElement, ByVal rowScrollRegion As RowScrollRegion, ByVal colScrollRegion As ColScrollRegion)
            MyBase.New(parent)
            Me._rowScrollRegion = rowScrollRegion
            Me._colScrollRegion = colScrollRegion
        End Sub

        Public ReadOnly Property RowScrollRegion() As RowScrollRegion
            Get
                Return Me._rowScrollRegion
            End Get
        End Property

        Public ReadOnly Property ColScrollRegion() As ColScrollRegion
            Get
                Return Me._colScrollRegion
            End Get
        End Property
    End Class

    Public Class CardCaptionUIElement
        Inherits UIElement
        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class

    Public Class CardLabelAreaUIElement
        Inherits UIElement
        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class

    Public Class CardAreaScrollRegionUIElement
        Inherits UIElement
        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class

    Public Class DataErrorIconUIElement
        Inherits UIElement
        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class

    Public Class SwapButtonUIElement
        Inherits UIElement
        Friend Const SWAP_DROPDOWN_BUTTON_WIDTH As Integer = 13
        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class

    Public Class SortIndicatorUIElement
        Inherits UIElement
        Friend Const SORTIND_WIDTH As Integer = 12
        Private _ascending As Boolean

        Public Sub New(ByVal parent As UIElement, ByVal ascending As Boolean)
            MyBase.New(parent)
            Me._ascending = ascending
        End Sub

        Friend Sub InitAscending(ByVal ascending As Boolean)
            Me._ascending = ascending
        End Sub

        Public ReadOnly Property Ascending() As Boolean
            Get
                Return Me._ascending
            End Get
        End Property

        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            ' A small triangle: point up for ascending, down for descending.
            Dim r As Rectangle = Me.RectInsideBorders
            Dim cx As Integer = r.X + r.Width \ 2
            Dim cy As Integer = r.Y + r.Height \ 2
            Dim pts As Point() = If(Me._ascending, _
                New Point() {New Point(cx - 4, cy + 2), New Point(cx + 4, cy + 2), New Point(cx, cy - 3)}, _
                New Point() {New Point(cx - 4, cy - 2), New Point(cx + 4, cy - 2), New Point(cx, cy + 3)})
            Using b As New SolidBrush(SystemColors.ControlDark)
                drawParams.Graphics.FillPolygon(b, pts)
            End Using
        End Sub
    End Class

    Public Class RowSummariesButtonUIElement
        Inherits UIElement
        Friend Const ROW_SUMMARIES_BUTTON_WIDTH As Integer = 13
        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class

    Public Class SummaryValueUIElement
        Inherits UIElement
        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class

    Public Class SummaryFooterUIElement
        Inherits UIElement
        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class

    Public Class SummaryFooterCaptionUIElement
        Inherits UIElement
        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class

    Public Class SpecialRowSeparatorUIElement
        Inherits UIElement
        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class

    Public Class RowSelectorHeaderUIElement
        Inherits HeaderUIElementBase
        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent, False, False)
        End Sub
    End Class

    Public Class RowAutoPreviewUIElement
        Inherits UIElement
        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class

End Namespace
