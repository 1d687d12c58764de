' Stand-in for the control vendor's grid element classes CellUIElementBase, RowCellAreaUIElementBase,
' RowCellAreaUIElement, DataAreaUIElement, GroupByBoxUIElement, UltraGridUIElement, HeaderUIElementBase,
' HeaderUIElement and RowPromptUIElement (Infragistics.Win.UltraWinGrid), which are not in the code base.
' Written from the callers in 003's UltraWinGrid folder; only the members they use.
Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinGrid

    ''' <summary>The element of a cell: the column it shows, in the row of its context.</summary>
    Public MustInherit Class CellUIElementBase
        Inherits Infragistics.Win.UIElement

        Private _column As UltraGridColumn

        Protected Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

        Protected Sub New(ByVal parent As UIElement, ByVal column As UltraGridColumn)
            MyBase.New(parent)
            Me._column = column
        End Sub

        Public Property Column() As UltraGridColumn
            Get
                Return Me._column
            End Get
            Friend Set(ByVal value As UltraGridColumn)
                Me._column = value
            End Set
        End Property

        Friend Overridable Sub PositionChildElementsHelper(ByVal column As UltraGridColumn, ByVal row As UltraGridRow, ByVal rsr As RowScrollRegion, ByVal csr As ColScrollRegion)
            Me._column = column
        End Sub

        ''' <summary>The element of the cell's editor among the elements, searching into them when recursive.</summary>
        Friend Shared Function FindEmbeddableUIElement(ByVal elements As UIElementsCollection, ByVal recursive As Boolean) As EmbeddableUIElementBase
            If elements Is Nothing Then Return Nothing
            For Each element As UIElement In elements
                If TypeOf element Is EmbeddableUIElementBase Then Return DirectCast(element, EmbeddableUIElementBase)
            Next
            If recursive Then
                For Each element As UIElement In elements
                    Dim found As UIElement = element.GetDescendant(GetType(EmbeddableUIElementBase))
                    If found IsNot Nothing Then Return DirectCast(found, EmbeddableUIElementBase)
                Next
            End If
            Return Nothing
        End Function

        Friend Function FindEmbeddableUIElement(ByVal recursive As Boolean) As EmbeddableUIElementBase
            Return FindEmbeddableUIElement(Me.ChildElements, recursive)
        End Function

        Public Overridable Function SupportsUpDownAdjustmentsFromPoint(ByVal point As Point) As Boolean
            Return False
        End Function

        Public Overridable ReadOnly Property IsElementDrawn() As Boolean
            Get
                Return True
            End Get
        End Property
        ''' <summary>The row of the cell (the row context of the element or its ancestors).</summary>
        Public ReadOnly Property Row() As UltraGridRow
            Get
                Return TryCast(Me.GetContext(GetType(UltraGridRow), True), UltraGridRow)
            End Get
        End Property

        ''' <summary>The cell of the row in the column.</summary>
        Public ReadOnly Property Cell() As UltraGridCell
            Get
                Dim r As UltraGridRow = Me.Row
                Return If(r Is Nothing OrElse Me._column Is Nothing, Nothing, r.Cells(Me._column))
            End Get
        End Property

        Friend ReadOnly Property HasCell() As Boolean
            Get
                Dim r As UltraGridRow = Me.Row
                Return r IsNot Nothing AndAlso r.HasCell(Me._column)
            End Get
        End Property

        ''' <summary>The area of the row's cells that holds the cell.</summary>
        Friend ReadOnly Property RowCellAreaElement() As RowCellAreaUIElementBase
            Get
                Return TryCast(Me.GetAncestor(GetType(RowCellAreaUIElementBase)), RowCellAreaUIElementBase)
            End Get
        End Property

        Friend cellDisplayStyle As CellDisplayStyle
        Friend embeddableEditorLastUsed As EmbeddableEditorBase

    End Class

    ''' <summary>The area of a row that holds its cells.</summary>
    Public MustInherit Class RowCellAreaUIElementBase
        Inherits Infragistics.Win.UIElement

        Protected Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

        Protected Overridable Function CreateCellUIElement(ByVal oldElems As UIElementsCollection) As CellUIElementBase
            Dim existing As CellUIElement = TryCast(UIElement.ExtractExistingElement(oldElems, GetType(CellUIElement), True), CellUIElement)
            If existing IsNot Nothing Then Return existing
            Return New CellUIElement(Me)
        End Function
        Friend usingFixedHeaders As Boolean
        Friend mergeableCellBordersBetweenRows As Boolean

    End Class

    Public Class RowCellAreaUIElement
        Inherits RowCellAreaUIElementBase

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class

    ''' <summary>The area of the grid that shows the rows and headers of its scroll regions.</summary>
    Public Class DataAreaUIElement
        Inherits Infragistics.Win.UIElement

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub
        Friend dontUseUseScrollWindow As Boolean

    End Class

    ''' <summary>The element of the group-by box above the rows.</summary>
    Public Class GroupByBoxUIElement
        Inherits Infragistics.Win.UIElement

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class

    ''' <summary>The main element of an UltraGrid.</summary>
    Public Class UltraGridUIElement
        Inherits Infragistics.Win.ControlUIElementBase

        Public Sub New(ByVal grid As UltraGridBase)
            MyBase.New(grid, grid)
        End Sub

        Public ReadOnly Property Grid() As UltraGridBase
            Get
                Return DirectCast(Me.Control, UltraGridBase)
            End Get
        End Property

        ''' <summary>The element of the grid's data area.</summary>
        Friend ReadOnly Property DataAreaElement() As DataAreaUIElement
            Get
                Return TryCast(Me.GetDescendant(GetType(DataAreaUIElement)), DataAreaUIElement)
            End Get
        End Property
    End Class

    ''' <summary>The element of a header (column, group or band header, row selector).</summary>
    Public MustInherit Class HeaderUIElementBase
        Inherits Infragistics.Win.AdjustableUIElement

        Protected Sub New(ByVal parent As UIElement)
            MyBase.New(parent, True, False)
        End Sub

        Protected Sub New(ByVal parent As UIElement, ByVal supportsLeftRightAdjustments As Boolean, ByVal supportsUpDownAdjustments As Boolean)
            MyBase.New(parent, supportsLeftRightAdjustments, supportsUpDownAdjustments)
        End Sub

        Protected Overridable ReadOnly Property ActiveThemeMouseTracking() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overridable ReadOnly Property HeaderState() As UIElementButtonState
            Get
                Return UIElementButtonState.Normal
            End Get
        End Property

        Protected Overridable ReadOnly Property HeaderStyle() As HeaderStyle
            Get
                Return HeaderStyle.Default
            End Get
        End Property

        Protected Overridable ReadOnly Property RequiresSeparator() As Boolean
            Get
                Return False
            End Get
        End Property
    End Class

    Public Class HeaderUIElement
        Inherits HeaderUIElementBase

        Private _header As HeaderBase
        Private _clipSelfRegion As Region

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

        Public Sub New(ByVal parent As UIElement, ByVal header As HeaderBase)
            MyBase.New(parent)
            Me.InitializeHeader(header)
        End Sub

        ''' <summary>The header the element shows.</summary>
        Public ReadOnly Property Header() As HeaderBase
            Get
                Return Me._header
            End Get
        End Property

        Friend Sub InitializeHeader(ByVal header As HeaderBase)
            Me._header = header
            Me.PrimaryContext = header
        End Sub

        ''' <summary>Clips the element's own drawing to the region (Nothing: no clip).</summary>
        Friend Sub InternalSetClipSelfRegion(ByVal region As Region)
            Me._clipSelfRegion = region
        End Sub
    End Class

    Public Class RowPromptUIElement
        Inherits Infragistics.Win.UIElement

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class

End Namespace
