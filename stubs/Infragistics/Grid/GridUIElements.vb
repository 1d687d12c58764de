' Stand-in for the control vendor's grid element classes CellUIElementBase, RowCellAreaUIElementBase,
' RowCellAreaUIElement, DataAreaUIElement, GroupByBoxUIElement, UltraGridUIElement, HeaderUIElementBase,
' HeaderUIElement and RowPromptUIElement (Infragistics.Win.UltraWinGrid), which are not in the code base.
' Written from the callers in Infragistics' UltraWinGrid folder; only the members they use. The grid's element tree: the grid
' element holds the data area, the data area one intersection of a row and a column scroll region each (RegionIntersectionAndSmallElements.vb),
' which holds the band headers and a row element for each visible row (RowUIElement.vb); a row's cell area holds a cell
' element for each visible column, which lays itself out through the cell element of Infragistics.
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
            Me.Column = column
        End Sub

        ''' <summary>The column of the cell (also the element's context).</summary>
        Public Property Column() As UltraGridColumn
            Get
                Return Me._column
            End Get
            Friend Set(ByVal value As UltraGridColumn)
                Me._column = value
                Me.PrimaryContext = value
            End Set
        End Property

        Friend Overridable Sub PositionChildElementsHelper(ByVal column As UltraGridColumn, ByVal row As UltraGridRow, ByVal rsr As RowScrollRegion, ByVal csr As ColScrollRegion)
            Me.Column = column
        End Sub

        ''' <summary>Lays the cell's parts out for its column and row (PositionChildElementsHelper), in the scroll regions of the
        ''' intersection that holds it, with the column's resolved display style.</summary>
        Protected Overrides Sub PositionChildElements()
            Dim gridRow As UltraGridRow = Me.Row
            If gridRow Is Nothing OrElse Me._column Is Nothing Then Return
            Dim intersection As RowColRegionIntersectionUIElement = TryCast(Me.GetAncestor(GetType(RowColRegionIntersectionUIElement)), RowColRegionIntersectionUIElement)
            Dim rsr As RowScrollRegion = If(intersection Is Nothing, Nothing, intersection.RowScrollRegion)
            Dim csr As ColScrollRegion = If(intersection Is Nothing, Nothing, intersection.ColScrollRegion)
            Me.cellDisplayStyle = Me._column.GetCellDisplayStyleResolved(gridRow)
            Me.PositionChildElementsHelper(Me._column, gridRow, rsr, csr)
        End Sub

        ''' <summary>The cell's appearance: the column's cell appearance, then the band's and layout's (active, selected, cell
        ''' and row appearances); what is left comes from the highlight colours for the active or selected row, else the
        ''' window colours.</summary>
        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Dim gridRow As UltraGridRow = Me.Row
            If gridRow Is Nothing OrElse Me._column Is Nothing OrElse gridRow.Band Is Nothing Then
                MyBase.InitAppearance(appearance, requestedProps)
                Return
            End If
            Dim grid As UltraGridBase = gridRow.Layout.Grid
            Dim dropDown As UltraDropDownBase = TryCast(grid, UltraDropDownBase)
            Dim context As New ResolveAppearanceContext(GetType(UltraGridCell), requestedProps)
            If dropDown IsNot Nothing Then
                context.IsSelected = dropDown.SelectedRow Is gridRow
            ElseIf grid IsNot Nothing Then
                context.IsActiveRow = grid.ActiveRow Is gridRow
                context.IsActiveCell = grid.ActiveCell IsNot Nothing AndAlso grid.ActiveCell.Row Is gridRow AndAlso grid.ActiveCell.Column Is Me._column
                context.IsSelected = gridRow.Selected
            End If
            Me._column.ResolveAppearance(appearance, context)
            gridRow.Band.ResolveAppearance(appearance, context)
            If context.IsActiveRow OrElse context.IsSelected Then
                gridRow.Layout.ResolveColors(appearance, context, SystemColors.Highlight, SystemColors.WindowFrame, SystemColors.HighlightText, True)
            End If
            gridRow.Layout.ResolveColors(appearance, context, SystemColors.Window, SystemColors.ControlDark, SystemColors.WindowText, False)
            requestedProps = context.UnresolvedProps
        End Sub

        ''' <summary>The band's cell border style.</summary>
        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                If Me._column Is Nothing OrElse Me._column.Band Is Nothing Then Return UIElementBorderStyle.None
                Return Me._column.Band.BorderStyleCellResolved
            End Get
        End Property

        ''' <summary>A left click makes the cell the grid's active cell (a drop down's row its selected row).</summary>
        Protected Overrides Function OnMouseDown(ByVal e As MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            If e.Button <> MouseButtons.Left OrElse Me.Row Is Nothing OrElse Me._column Is Nothing Then Return False
            Return CellUIElementBase.ActivateCell(Me.Row, Me._column)
        End Function

        ''' <summary>Makes the row's cell of the column the active cell of its grid, or, in a drop down, picks the row and
        ''' closes the drop down. False when there is no grid or the cell may not be activated.</summary>
        Friend Shared Function ActivateCell(ByVal gridRow As UltraGridRow, ByVal column As UltraGridColumn) As Boolean
            Dim grid As UltraGridBase = If(gridRow.Layout Is Nothing, Nothing, gridRow.Layout.Grid)
            If grid Is Nothing Then Return False
            Dim dropDown As UltraDropDownBase = TryCast(grid, UltraDropDownBase)
            If dropDown IsNot Nothing Then
                dropDown.SelectedItemIndex = gridRow.Index
                dropDown.CloseUp()
                Return True
            End If
            Dim cell As UltraGridCell = gridRow.Cells(column)
            If cell.ActivationResolved = Activation.Disabled Then Return False
            grid.ActiveCell = cell
            Return grid.ActiveCell Is cell
        End Function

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

        ''' <summary>A cell element for each header of the row's band that the column scroll region shows, under the header
        ''' and as high as the area (reusing the element the column had; CreateCellUIElement makes the others).</summary>
        Protected Overrides Sub PositionChildElements()
            Dim gridRow As UltraGridRow = Me.Row
            Dim intersection As RowColRegionIntersectionUIElement = TryCast(Me.GetAncestor(GetType(RowColRegionIntersectionUIElement)), RowColRegionIntersectionUIElement)
            Dim oldElements As UIElementsCollection = Me.childElementsCollection
            Me.childElementsCollection = Nothing
            If gridRow IsNot Nothing AndAlso intersection IsNot Nothing AndAlso intersection.ColScrollRegion IsNot Nothing Then
                Dim band As UltraGridBand = gridRow.Band
                Dim csr As ColScrollRegion = intersection.ColScrollRegion
                Dim area As Rectangle = Me.Rect
                Dim merge As Boolean = band.Layout.CanMergeAdjacentBorders(band.BorderStyleCellResolved)
                Dim headers As VisibleHeadersCollection = csr.VisibleHeaders
                For i As Integer = 0 To headers.Count - 1
                    Dim column As UltraGridColumn = headers(i).Header.Column
                    If column Is Nothing OrElse column.Band IsNot band Then Continue For
                    Dim cellRect As New Rectangle(headers(i).Header.GetOnScreenOrigin(csr, False), area.Top, headers(i).Header.Extent - headers(i).Header.RowSelectorExtent, area.Height)
                    ' Adjacent borders are drawn as one line: each cell overlaps the one on its left by a pixel.
                    If merge AndAlso cellRect.Left > area.Left Then
                        cellRect.X -= 1
                        cellRect.Width += 1
                    End If
                    If Not cellRect.IntersectsWith(area) Then Continue For
                    Dim own As New UIElementsCollection(1)
                    If oldElements IsNot Nothing Then
                        For Each old As UIElement In oldElements
                            If TypeOf old Is CellUIElementBase AndAlso DirectCast(old, CellUIElementBase).Column Is column Then
                                own.Add(old)
                                Exit For
                            End If
                        Next
                        If own.Count > 0 Then oldElements.Remove(own(0))
                    End If
                    Dim cellElement As CellUIElementBase = Me.CreateCellUIElement(own)
                    If own.Count > 0 Then own.DisposeElements()
                    cellElement.Column = column
                    cellElement.Rect = cellRect
                    Me.ChildElements.Add(cellElement)
                Next
            End If
            If oldElements IsNot Nothing Then oldElements.DisposeElements()
        End Sub

        ''' <summary>The cell area paints no colour of its own: its cells do.</summary>
        Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
        End Sub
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

        ''' <summary>Shares the area out among the visible row scroll regions (down) and column scroll regions (across), and
        ''' puts an intersection element where each row region meets each column region.</summary>
        Protected Overrides Sub PositionChildElements()
            Dim grid As UltraGridBase = TryCast(Me.GetContext(GetType(UltraGridBase), True), UltraGridBase)
            Dim oldElements As UIElementsCollection = Me.childElementsCollection
            Me.childElementsCollection = Nothing
            If grid IsNot Nothing Then
                Dim layout As UltraGridLayout = grid.DisplayLayout
                Dim area As Rectangle = Me.RectInsideBorders
                ' A row scroll region with rows out of view has its scroll bar in a strip at the right, a column scroll region
                ' whose columns don't fit has its own in a strip under the rows; a second pass shares the area out again less
                ' the strips the first one found.
                Dim barWidth As Integer = 0
                Dim barHeight As Integer = 0
                For pass As Integer = 1 To 2
                    layout.RowScrollRegions.SplitLength(area.Height - barHeight, area.Top)
                    barWidth = 0
                    For i As Integer = 0 To layout.RowScrollRegions.Count - 1
                        If Not layout.RowScrollRegions(i).Hidden AndAlso layout.RowScrollRegions(i).WillScrollbarBeShown() Then barWidth = SystemInformation.VerticalScrollBarWidth
                    Next
                    layout.ColScrollRegions.SplitLength(area.Width - barWidth, area.Left)
                    barHeight = 0
                    For j As Integer = 0 To layout.ColScrollRegions.Count - 1
                        If Not layout.ColScrollRegions(j).Hidden AndAlso layout.ColScrollRegions(j).WillScrollbarBeShown() Then barHeight = SystemInformation.HorizontalScrollBarHeight
                    Next
                Next
                For j As Integer = 0 To layout.ColScrollRegions.Count - 1
                    Dim csr As ColScrollRegion = layout.ColScrollRegions(j)
                    If csr.Hidden Then Continue For
                    If csr.WillScrollbarBeShown() Then
                        csr.ScrollbarRect = New Rectangle(csr.Origin, area.Bottom - barHeight, csr.Extent, barHeight)
                        Dim bar As UltraWinScrollBar.ScrollBarUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(UltraWinScrollBar.ScrollBarUIElement), True, csr), UltraWinScrollBar.ScrollBarUIElement)
                        If bar Is Nothing Then bar = New UltraWinScrollBar.ScrollBarUIElement(Me, csr.ScrollBarInfo)
                        bar.PrimaryContext = csr
                        bar.ScrollBarInfo = csr.ScrollBarInfo
                        bar.Rect = csr.ScrollbarRect
                        Me.ChildElements.Add(bar)
                    Else
                        csr.ScrollbarRect = Rectangle.Empty
                    End If
                Next
                For i As Integer = 0 To layout.RowScrollRegions.Count - 1
                    Dim rsr As RowScrollRegion = layout.RowScrollRegions(i)
                    If rsr.Hidden Then Continue For
                    Dim bar As RowScrollbarUIElement = Nothing
                    If barWidth > 0 AndAlso rsr.WillScrollbarBeShown() Then
                        rsr.ScrollbarRect = New Rectangle(area.Right - barWidth, rsr.Origin, barWidth, rsr.Extent)
                        bar = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(RowScrollbarUIElement), True, rsr), RowScrollbarUIElement)
                        If bar Is Nothing Then bar = New RowScrollbarUIElement(Me, rsr.ScrollBarInfo)
                        bar.Initialize(rsr, rsr.ScrollBarInfo)
                        bar.Rect = rsr.ScrollbarRect
                        Me.ChildElements.Add(bar)
                    Else
                        rsr.ScrollbarRect = Rectangle.Empty
                    End If
                    For j As Integer = 0 To layout.ColScrollRegions.Count - 1
                        Dim csr As ColScrollRegion = layout.ColScrollRegions(j)
                        If csr.Hidden Then Continue For
                        Dim element As RowColRegionIntersectionUIElement = Nothing
                        If oldElements IsNot Nothing Then
                            For Each old As UIElement In oldElements
                                Dim candidate As RowColRegionIntersectionUIElement = TryCast(old, RowColRegionIntersectionUIElement)
                                If candidate IsNot Nothing AndAlso candidate.RowScrollRegion Is rsr AndAlso candidate.ColScrollRegion Is csr Then
                                    element = candidate
                                    Exit For
                                End If
                            Next
                            If element IsNot Nothing Then oldElements.Remove(element)
                        End If
                        If element Is Nothing Then element = New RowColRegionIntersectionUIElement(Me, rsr, csr)
                        element.Rect = New Rectangle(csr.Origin, rsr.Origin, csr.Extent, rsr.Extent)
                        Me.ChildElements.Add(element)
                    Next
                Next
            End If
            If oldElements IsNot Nothing Then oldElements.DisposeElements()
        End Sub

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
            MyBase.New(grid.ControlForGridDisplay, grid)
        End Sub

        Public ReadOnly Property Grid() As UltraGridBase
            Get
                Return DirectCast(Me.UltraControl, UltraGridBase)
            End Get
        End Property

        ''' <summary>The grid is the element's context (the rows' elements find their grid through it).</summary>
        Public Overrides Function GetContext(ByVal type As Type, ByVal checkParentElementContexts As Boolean) As Object
            If type.IsInstanceOfType(Me.Grid) Then Return Me.Grid
            Return MyBase.GetContext(type, checkParentElementContexts)
        End Function

        ''' <summary>The grid's key mappings, its state and its key actions.</summary>
        Protected Overrides ReadOnly Property KeyActionMappings() As KeyActionMappingsBase
            Get
                Return Me.Grid.GetKeyActionMappings()
            End Get
        End Property

        Protected Overrides ReadOnly Property CurrentState() As Long
            Get
                Return Me.Grid.GetCurrentState()
            End Get
        End Property

        Protected Overrides Function PerformKeyAction(ByVal actionCode As [Enum], ByVal shiftKeyDown As Boolean, ByVal ctlKeyDown As Boolean) As Boolean
            Return Me.Grid.PerformKeyAction(actionCode, shiftKeyDown, ctlKeyDown)
        End Function

        ''' <summary>The layout's border style.</summary>
        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Return Me.Grid.DisplayLayout.BorderStyleResolved
            End Get
        End Property

        ''' <summary>The layout's own appearance, then its defaults (the control colours).</summary>
        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Dim context As New ResolveAppearanceContext(GetType(UltraGridLayout), requestedProps)
            Me.Grid.DisplayLayout.ResolveAppearance(appearance, context)
            Me.Grid.DisplayLayout.ResolveColors(appearance, context, SystemColors.Control, SystemColors.WindowFrame, SystemColors.ControlText, False)
            requestedProps = context.UnresolvedProps
        End Sub

        ''' <summary>The data area takes the whole of the element inside its borders.</summary>
        Protected Overrides Sub PositionChildElements()
            Dim dataArea As DataAreaUIElement = TryCast(UIElement.ExtractExistingElement(Me.childElementsCollection, GetType(DataAreaUIElement), True), DataAreaUIElement)
            If Me.childElementsCollection IsNot Nothing Then Me.childElementsCollection.DisposeElements()
            Me.childElementsCollection = Nothing
            If dataArea Is Nothing Then dataArea = New DataAreaUIElement(Me)
            dataArea.Rect = Me.RectInsideBorders
            Me.ChildElements.Add(dataArea)
        End Sub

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

        ''' <summary>The band's header border style.</summary>
        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                If Me._header Is Nothing OrElse Me._header.Band Is Nothing Then Return UIElementBorderStyle.None
                Return Me._header.Band.BorderStyleHeaderResolved
            End Get
        End Property

        ''' <summary>A column header resolves through its column (its header appearance, the band's and layout's, the
        ''' control colours); other headers through the band.</summary>
        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If Me._header Is Nothing OrElse Me._header.Band Is Nothing Then
                MyBase.InitAppearance(appearance, requestedProps)
                Return
            End If
            Dim context As New ResolveAppearanceContext(GetType(HeaderBase), requestedProps)
            If Me._header.Column IsNot Nothing Then
                Me._header.Column.ResolveAppearance(appearance, context)
            Else
                Me._header.Band.ResolveAppearance(appearance, context)
                Me._header.Band.Layout.ResolveColors(appearance, context, SystemColors.Control, SystemColors.WindowFrame, SystemColors.ControlText, False)
            End If
            requestedProps = context.UnresolvedProps
        End Sub

        ''' <summary>A column header sorted by its column shows the sort indicator at its right.</summary>
        Protected Overrides Sub PositionChildElements()
            Dim indicator As SortIndicatorUIElement = TryCast(UIElement.ExtractExistingElement(Me.childElementsCollection, GetType(SortIndicatorUIElement), True), SortIndicatorUIElement)
            If Me.childElementsCollection IsNot Nothing Then Me.childElementsCollection.DisposeElements()
            Me.childElementsCollection = Nothing
            Dim column As UltraGridColumn = If(Me._header Is Nothing, Nothing, Me._header.Column)
            If column Is Nothing Then Return
            If column.SortIndicator <> SortIndicator.Ascending AndAlso column.SortIndicator <> SortIndicator.Descending Then Return
            Dim area As Rectangle = Me.RectInsideBorders
            If area.Width < 2 * SortIndicatorUIElement.SORTIND_WIDTH Then Return
            If indicator Is Nothing Then indicator = New SortIndicatorUIElement(Me, column.SortIndicator = SortIndicator.Ascending)
            indicator.InitAscending(column.SortIndicator = SortIndicator.Ascending)
            indicator.Rect = New Rectangle(area.Right - SortIndicatorUIElement.SORTIND_WIDTH - 2, area.Top, SortIndicatorUIElement.SORTIND_WIDTH, area.Height)
            Me.ChildElements.Add(indicator)
        End Sub

        ''' <summary>The caption, left of the sort indicator.</summary>
        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            If Me._header Is Nothing Then Return
            Dim textRect As Rectangle = Me.RectInsideBorders
            textRect.Inflate(-2, 0)
            If Me.HasChildElements AndAlso Me.ChildElements.Count > 0 Then textRect.Width = Math.Max(0, Me.ChildElements(0).Rect.Left - textRect.Left)
            drawParams.DrawString(textRect, Me._header.Caption, False, False)
        End Sub

        ''' <summary>A click on a column header sorts by its column when the band's header click action sorts: ascending
        ''' first, then the other way at each click. The other columns stop sorting, unless the action is SortMulti and Ctrl
        ''' is down (the column is then added to the sort).</summary>
        Protected Overrides Sub OnClick()
            Dim column As UltraGridColumn = If(Me._header Is Nothing, Nothing, Me._header.Column)
            If column Is Nothing OrElse column.Band Is Nothing Then Return
            Dim action As HeaderClickAction = column.Band.HeaderClickActionResolved
            If action <> HeaderClickAction.SortSingle AndAlso action <> HeaderClickAction.SortMulti Then Return
            If column.SortIndicator = SortIndicator.Disabled Then Return
            Dim indicator As SortIndicator = If(column.SortIndicator = SortIndicator.Ascending, SortIndicator.Descending, SortIndicator.Ascending)
            Dim addToSort As Boolean = action = HeaderClickAction.SortMulti AndAlso (Control.ModifierKeys And Keys.Control) = Keys.Control
            column.Band.SetSortedColumn(column, indicator, Not addToSort)
            column.Band.Layout.DirtyGridElement(True)
        End Sub

        ''' <summary>A column header's right border is dragged within its column's width range.</summary>
        Public Overrides Sub GetAdjustmentRange(ByVal point As Point, ByRef range As UIElementAdjustmentRangeParams)
            range = New UIElementAdjustmentRangeParams()
            Dim column As UltraGridColumn = If(Me._header Is Nothing, Nothing, Me._header.Column)
            If column Is Nothing Then Return
            Dim minWidth, maxWidth As Integer
            column.GetColumnWidthRange(True, False, minWidth, maxWidth)
            range.maxDeltaLeft = Math.Min(0, minWidth - column.Width)
            range.maxDeltaRight = If(maxWidth > minWidth, Math.Max(0, maxWidth - column.Width), Integer.MaxValue)
        End Sub

        ''' <summary>Dragging a column header's right border sets its column's width.</summary>
        Public Overrides Sub ApplyAdjustment(ByVal delta As Point)
            Dim column As UltraGridColumn = If(Me._header Is Nothing, Nothing, Me._header.Column)
            If column Is Nothing Then Return
            column.SetWidth(column.Width + delta.X, True, True, True, True, True)
            column.Band.Layout.DirtyGridElement(True)
        End Sub
    End Class

    Public Class RowPromptUIElement
        Inherits Infragistics.Win.UIElement

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class

End Namespace
