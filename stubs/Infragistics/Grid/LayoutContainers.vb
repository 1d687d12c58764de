' Stand-in for the control vendor's grid classes LayoutContainerCalcSize, LayoutContainerCardCellArea,
' LayoutContainerCardLabelArea, LayoutContainerCellArea, LayoutContainerHeaderArea (Infragistics.Win.UltraWinGrid),
' which are not in the code base. Written from the callers in Infragistics' UltraWinGrid folder; only the members they use.
' Each is the ILayoutContainer a band's grid-bag (row-layout) managers lay their items out in: it gives the
' rectangle of the area. The vendor's header-area container also creates the header elements as items are
' positioned; here PositionItem records nothing, so row-layout headers are placed from the cached item dimensions.
Imports System.Drawing
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.Layout

Namespace Infragistics.Win.UltraWinGrid

    ''' <summary>Shared part of the containers: the band and the rectangle of the area.</summary>
    Public MustInherit Class LayoutContainerAreaBase
        Implements ILayoutContainer

        Protected band As UltraGridBand
        Protected rect As Rectangle

        Friend Sub Initialize(ByVal band As UltraGridBand, ByVal rect As Rectangle)
            Me.band = band
            Me.rect = rect
        End Sub

        Public Overridable Function GetBounds(ByVal containerContext As Object) As Rectangle Implements ILayoutContainer.GetBounds
            Return Me.rect
        End Function

        Public Overridable Sub PositionItem(ByVal item As ILayoutItem, ByVal itemBounds As Rectangle, ByVal containerContext As Object) Implements ILayoutContainer.PositionItem
        End Sub
    End Class

    ''' <summary>A container of a given size, used only to calculate the sizes of the items.</summary>
    Public Class LayoutContainerCalcSize
        Inherits LayoutContainerAreaBase

        Public Sub New()
        End Sub

        Public Sub New(ByVal size As Size)
            Me.rect = New Rectangle(Point.Empty, size)
        End Sub

        Friend Sub Initialize()
            Me.rect = Rectangle.Empty
        End Sub

        Friend Sub Initialize(ByVal size As Size)
            Me.rect = New Rectangle(Point.Empty, size)
        End Sub
    End Class

    Public Class LayoutContainerCardCellArea
        Inherits LayoutContainerAreaBase

        Friend Shared Function CreateEmpty() As LayoutContainerCardCellArea
            Return New LayoutContainerCardCellArea()
        End Function
    End Class

    Public Class LayoutContainerCardLabelArea
        Inherits LayoutContainerAreaBase

        Friend Shared Function CreateEmpty() As LayoutContainerCardLabelArea
            Return New LayoutContainerCardLabelArea()
        End Function
    End Class

    Public Class LayoutContainerCellArea
        Inherits LayoutContainerAreaBase

        Friend Shared Function CreateEmpty() As LayoutContainerCellArea
            Return New LayoutContainerCellArea()
        End Function
    End Class

    Public Class LayoutContainerHeaderArea
        Inherits LayoutContainerAreaBase

        Private headersElement As UIElement
        Private oldElements As UIElementsCollection

        Friend Shared Function CreateEmpty() As LayoutContainerHeaderArea
            Return New LayoutContainerHeaderArea()
        End Function

        Friend Overloads Sub Initialize(ByVal band As UltraGridBand, ByVal rect As Rectangle, ByVal headersElement As UIElement, ByVal oldElements As UIElementsCollection)
            Me.Initialize(band, rect)
            Me.headersElement = headersElement
            Me.oldElements = oldElements
        End Sub
    End Class

    ''' <summary>Container helpers: the area of a band's headers inside its borders.</summary>
    Friend NotInheritable Class LayoutContainerHelper
        Private Sub New()
        End Sub

        Friend Shared Function GetContainerRectHelper(ByVal band As UltraGridBand, ByVal rect As Rectangle, ByVal outerBorderStyle As UIElementBorderStyle, ByVal itemBorderStyle As UIElementBorderStyle) As Rectangle
            Return rect
        End Function
    End Class

End Namespace
