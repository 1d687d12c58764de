' Models a run of vertically adjacent cells in one column that share a value, and the UI element
' that draws that run as a single cell. MergedCell holds the start row, end row and owning
' MergedCellCollection, and works out membership and validity from the rows' visible indexes.
' MergedCellUIElement is first given its vertical extent by Initialize, and its RowElements are
' filled after that. VerifyChildElements then calls PositionSelf, which finds each row's cell
' element, links it back to this element, and computes the rect, clip rect and border sides.
' Drawing reads the cached active, edit-mode and selection state from that pass, and paints
' partially selected runs in two clipped passes.
Imports System.Collections
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid.UltraWinGridUtils
Imports Infragistics.Win.Layout
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Design
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinGrid


    Partial Friend Class MergedCell

        Friend Enum State
            [Activation]
            [Deleted]
            [EnterEditMode]
            [ExitEditMode]
            [Expanded]
            [Hidden]
            [Invalidate]
            [Inserted]
            [Selection]
            [Value]
        End Enum

        '+
        '------  c'tor
        '-
        Friend Sub New(ByVal startRow As UltraGridRow, _
                       ByVal endRow As UltraGridRow, _
                       ByVal mergedCellColl As MergedCellCollection)

            ' All three arguments are required; a null in any of them throws before any field is
            ' set.
            If startRow Is Nothing OrElse _
               endRow Is Nothing OrElse _
               mergedCellColl Is Nothing Then
                Throw New ArgumentNullException
            End If

            ' Comparison operators share one precedence level and bind left to right, so this
            ' reads (Is) = False: it throws when the two rows belong to different row collections.
            If startRow.ParentCollection Is endRow.ParentCollection = False Then
                Throw New ArgumentException
            End If

            Me._startRow = startRow
            Me._endRow = endRow
            Me.mergedCellColl = mergedCellColl

        End Sub

#Region "Implementation"

        '+
        '------  Column
        '-
        Friend ReadOnly Property Column() As UltraGridColumn
            Get
                Return mergedCellColl.Column
            End Get
        End Property


        '+
        '------  Band
        '-
        Friend ReadOnly Property Band() As UltraGridBand
            Get
                ' Band comes from the start row; the constructor guarantees that both rows share
                ' one parent collection.
                Return StartRow.BandInternal
            End Get
        End Property

        '+
        '------  StartRow
        '-
        Friend ReadOnly Property StartRow() As UltraGridRow
            Get
                Return _startRow
            End Get
        End Property

        '+
        '------  ParentCollection
        '-
        Friend ReadOnly Property ParentCollection() As MergedCellCollection
            Get
                Return mergedCellColl
            End Get
        End Property

        '+
        '------  EndRow
        '-
        Friend ReadOnly Property EndRow() As UltraGridRow
            Get
                Return _endRow
            End Get
        End Property


        '+
        '------  Rows
        '-
        Friend ReadOnly Property Rows() As RowsCollection
            Get
                ' Rows and MergedCellCache are both reached through the owning collection's cache;
                ' nothing is stored on this object.
                Return MergedCellCache.Rows
            End Get
        End Property

        '+
        '------  MergedCellCache
        '-
        Private ReadOnly Property MergedCellCache() As MergedCellCache
            Get
                Return mergedCellColl.MergedCellCache
            End Get
        End Property

        '+
        '------  IsValid
        '-
        Friend ReadOnly Property IsValid() As Boolean
            Get
                ' Valid means the start row is visible (non-negative index) and lies strictly
                ' before the end row, so a valid run always spans at least two visible rows.
                Dim startVC As Integer = StartRow.VisibleIndex
                Dim endVC As Integer = EndRow.VisibleIndex
                Return (0 <= startVC) AndAlso (startVC < endVC)
            End Get
        End Property

        '+
        '------  CellCount
        '-
        Private ReadOnly Property CellCount() As Integer
            Get
                If Not Me.IsValid Then
                    Return -1
                End If

                ' Counts both ends inclusively; for example, start index 3 and end index 5 give 1
                ' + 5 - 3 = 3 cells, and an invalid run gives -1.
                Return (1 + EndRow.VisibleIndex - StartRow.VisibleIndex)
            End Get
        End Property

        '+
        '------  Height
        '-
        Friend ReadOnly Property Height() As Integer
            Get
                ' Height is the span between the first and last entries of the height matrix, and
                ' is -1 when no matrix is available after EnsureHeightMatrixCalculated runs.
                Me.EnsureHeightMatrixCalculated()

                If heightMatrix Is Nothing Then
                    Return -1
                End If

                Return (heightMatrix(heightMatrix.Length() - 1) - heightMatrix(0))
            End Get
        End Property

        '+
        '------  ContainsCell
        '-
        Friend Function ContainsCell(ByVal cell As UltraGridCell) As Boolean
            Return Me.ContainsCell(cell.Row)
        End Function

        '+
        '------  ContainsCell
        '-
        Friend Function ContainsCell(ByVal row As UltraGridRow) As Boolean
            Dim vc As Integer = row.VisibleIndex
            ' A negative visible index is rejected outright, and the range check is inclusive at
            ' both ends, so the start and end rows themselves count as members.
            Return (0 <= vc) AndAlso (StartRow.VisibleIndex <= vc) AndAlso (vc <= EndRow.VisibleIndex)
        End Function

        '+
        '------  GetCells
        '-
        Friend Function GetCells() As UltraGridCell()
            ' Returns Nothing rather than a partial array when the run is invalid or any visible
            ' index in the range has no row.
            If Not Me.IsValid Then
                Return Nothing
            End If

            Dim startVC As Integer = StartRow.VisibleIndex
            Dim endVC As Integer = EndRow.VisibleIndex

            Dim list As New ArrayList()
            ' Walks the visible indexes in order, so cells(0) belongs to StartRow and the last
            ' entry belongs to EndRow.
            For i As Integer = startVC To endVC
                Dim row As UltraGridRow = Rows.GetRowAtVisibleIndex(i)

                If row Is Nothing Then
                    Return Nothing
                End If

                list.Add(row.Cells(Column))
            Next

            Dim cells As UltraGridCell() = DirectCast(list.ToArray(GetType(UltraGridCell)), UltraGridCell())

            ' A single cell is not treated as a merge, so anything shorter than two cells yields
            ' Nothing.
            If cells.Length >= 2 Then
                Return cells
            Else
                Return Nothing
            End If
        End Function

#Region "GetUIElement(), GetTopRelativeTo()"

        '+
        '------  GetUIElement
        '-
        Friend Function GetUIElement(ByVal rsr As RowScrollRegion, _
                ByVal csr As ColScrollRegion) As UIElement

            ' This skips the element-tree search when the row collection cannot be on screen.
            If Rows.IsPotentiallyVisibleOnScreen() = False Then
                Return Nothing
            End If

            Dim elem As UIElement = Me.Rows.Layout.DataAreaElement

            If elem Is Nothing Then
                Return Nothing
            End If

            ' The search passes this merged cell together with both scroll regions as contexts, so
            ' it finds only the element for this run within that pair of regions.
            Return elem.GetDescendant(GetType(MergedCellUIElement), New Object() {Me, rsr, csr})
        End Function

        '+
        '------  GetTopRelativeTo 
        '-
        Friend Function GetTopRelativeTo(ByVal row As UltraGridRow) As Integer
            Me.EnsureHeightMatrixCalculated()

            If Not heightMatrix Is Nothing Then
                Dim svc As Integer = StartRow.VisibleIndex
                Dim vc As Integer = row.VisibleIndex
                ' i is the row's offset within the run; for example, start index 4 and row index 6
                ' give i = 2, which must be below the matrix length minus one.
                Dim i As Integer = vc - svc
                If 0 <= i AndAlso i < heightMatrix.Length() - 1 Then
                    If i = 0 Then
                        Return heightMatrix(0)
                    Else
                        Return (heightMatrix(0) - heightMatrix(i))
                    End If
                End If
            End If

            ' Integer.MinValue is the sentinel for a row outside the run or a missing matrix, and
            ' callers must test for it.
            Return Integer.MinValue
        End Function

#End Region ' GetUIElement(), GetTopRelativeTo()

#Region "InvalidateItem..."

        '+
        '------  InvalidateItemAllRegions
        '-
        Friend Sub InvalidateItemAllRegions(ByVal dirtyDataAreaElem As Boolean)
            ' Invalidation goes through the cache; nothing happens when the collection has no
            ' cache.
            If Not Me.MergedCellCache Is Nothing Then
                Me.MergedCellCache.InvalidateItemAllRegions(Me, dirtyDataAreaElem)
            End If
        End Sub

        '+
        '------  ResolveAppearance
        '-
        Friend Sub ResolveAppearance(ByRef appData As AppearanceData, _
                                     ByRef flags As AppearancePropFlags)
            Me.ResolveAppearance(appData, flags, False)
        End Sub

        '+
        '------  ResolveAppearance
        '-
        Friend Sub ResolveAppearance(ByRef appData As AppearanceData, _
                                     ByRef flags As AppearancePropFlags, _
                                     ByVal forceSelected As Boolean)
            ' Appearance is always resolved through the start row, whichever row of the run is
            ' being drawn.
            StartRow.ResolveMergedCellAppearance(Me.Column, appData, flags, forceSelected)
        End Sub

#End Region ' InvalidateItem...

#End Region ' Implementation

#Region "Data"

        ''' <summary>
        ''' These three are set only in the constructor and never reassigned.
        ''' </summary>
        Private mergedCellColl As MergedCellCollection = Nothing
        Private _startRow As UltraGridRow = Nothing
        Private _endRow As UltraGridRow = Nothing

#Region "Height Matrix"

        Private verifiedCachedHeightVersion As Integer = -1

        '+
        '------  heightMatrix
        '-
        Private heightMatrix As Integer() = Nothing

#End Region ' Height Matrix

#End Region ' Data

    End Class


    '+
    ' class MergedCellUIElement 
    '	(in Namespace Infragistics.Win.UltraWinGrid)
    '-
    Public Class MergedCellUIElement
        Inherits AdjustableUIElement

        '+
        '------  c'tor
        '-
        Friend Sub New(ByVal parent As UIElement)
            ' This constructor only builds the base element; Initialize must run before the
            ' element can position or draw.
            MyBase.New(parent, False, False)
        End Sub

        '+
        '------  c'tor
        '-
        Public Sub New(ByVal parent As UIElement, ByVal row As UltraGridRow, ByVal column As UltraGridColumn)
            MyBase.New(parent, True, True)

            ' The column looks up the run that contains the row, and the element is given a zero
            ' top and height until a later Initialize supplies real values.
            Dim mergedCell As MergedCell = column.GetMergedCell(row)

            If mergedCell Is Nothing Then
                Throw New InvalidOperationException("Cell designated by the specified row and column is " + _
                                                    "not merged with any other cell.")
            End If

            Me.Initialize(mergedCell, 0, 0)
        End Sub

#Region "Row"

        '+
        '------  Row
        '-
        Public ReadOnly Property Row() As UltraGridRow
            Get
                ' The element reports the run's start row as its row, so Cell and GetContext
                ' resolve to the top cell of the run.
                Return Me.MergedCell.StartRow
            End Get
        End Property

#End Region ' Row

        '+
        '------  Column
        '-
        Public ReadOnly Property Column() As UltraGridColumn
            Get
                Return Me.MergedCell.Column
            End Get
        End Property

#Region "Cell"

        '+
        '------  Cell
        '-
        Public ReadOnly Property Cell() As UltraGridCell
            Get
                ' Both parts come from MergedCell, which casts PrimaryContext; this check covers a
                ' run that has no row or no column.
                If Me.Row Is Nothing OrElse _
                   Me.Column Is Nothing Then
                    Return Nothing
                End If

                Return Me.Row.Cells(Me.Column)
            End Get
        End Property

#End Region ' Cell

        '+
        '------  MergedCell
        '-
        Friend ReadOnly Property MergedCell() As MergedCell
            Get
                ' PrimaryContext holds the MergedCell that Initialize assigned.
                Return DirectCast(Me.PrimaryContext, MergedCell)
            End Get
        End Property

        '+
        '------  RowElements
        '-
        Friend ReadOnly Property RowElements() As ArrayList
            Get
                ' Created lazily; the private field stays Nothing until first use, and several
                ' methods test the field directly to avoid allocating.
                If Me._rowElements Is Nothing Then
                    Me._rowElements = New ArrayList()
                End If

                Return Me._rowElements
            End Get
        End Property

        '+
        '------  CellElements
        '-
        Friend ReadOnly Property CellElements() As ArrayList
            Get
                If Me._cellElements Is Nothing Then
                    Me._cellElements = New ArrayList()
                End If

                Return Me._cellElements
            End Get
        End Property

#Region "Initialize"

        '+
        '------  Initialize
        '-
        Friend Sub Initialize(ByVal mergedCell As MergedCell, _
                              ByVal top As Integer, _
                              ByVal height As Integer)
            ' Initialize resets the element for a new or repeated layout pass: it stores the
            ' vertical extent, marks the children dirty and clears cached row and cell lists.
            If mergedCell Is Nothing Then
                Throw New ArgumentNullException("mergedCell")
            End If

            Me.elemTop = top
            Me.elemHeight = height

            ' Decrementing moves the verified version away from the column version it last
            ' matched, so the next PositionSelf takes the full Rect path instead of the Offset
            ' shortcut.
            If Me.childElementsCollectionDirty OrElse _
                Me.PrimaryContext Is mergedCell = False Then
                Me.verifiedCellChildElementsCacheVersion -= 1
            End If

            Me.childElementsCollectionDirty = True
            Me.PrimaryContext = mergedCell

            ' This clears RowElements, so the row elements the run spans must be added after
            ' Initialize and before the next VerifyChildElements.
            Me.ResetCachedInfo()
        End Sub

#End Region ' Initialize


        '+
        '------  ResetCellElemsList
        '-
        Private Sub ResetCellElemsList()
            ' Resets the cached active, edit-mode and selection state that InitCellElemsList
            ' rebuilds.
            Me.activeCellElem = Nothing
            Me.activeRowElem = Nothing
            Me.selectedCellsCount = 0
            Me.isActiveCellElemInEditMode = False

            If Not Me._cellElements Is Nothing Then
                Dim count As Integer = Me._cellElements.Count()

                Dim i As Integer
                For i = 0 To count - 1
                    Dim cellElem As CellUIElement = DirectCast(Me._cellElements(i), CellUIElement)

                    ' Only cell elements still linked to this element are unlinked, so a cell that
                    ' another merged element has since claimed keeps its link.
                    If Me Is cellElem.MergedCellElement Then
                        cellElem.SetMergedCellElement(Nothing)
                    End If
                Next i

                Me._cellElements.Clear()
            End If
        End Sub

        '+
        '------  InitCellElemsList
        '-
        Private Sub InitCellElemsList()
            ' Rebuilds the cell element list from RowElements in row order and recaches active,
            ' edit-mode and selection state.
            Me.ResetCellElemsList()

            Dim mergedCell As MergedCell = Me.MergedCell
            Dim column As UltraGridColumn = mergedCell.Column
            Dim layout As UltraGridLayout = column.Band.Layout
            Dim activeCell As UltraGridCell = layout.ActiveCellInternal
            Dim activeRow As UltraGridRow = layout.ActiveRowInternal

            ' The collection shares a guessed child index for the column's cell element across
            ' rows, because sibling rows usually lay out their cells in the same order.
            Dim likelyCellElemIndex As Integer = mergedCell.ParentCollection.likelyCellElementIndex

            For i As Integer = 0 To Me.RowElements.Count() - 1
                Dim rowCellAreaElem As RowCellAreaUIElement = _
                    DirectCast((DirectCast(Me._rowElements(i), RowUIElementBase)).GetDescendant(GetType(RowCellAreaUIElement)), RowCellAreaUIElement)

                If Not rowCellAreaElem Is Nothing Then

                    ' First quickly get the cell elem at the likelyCellElemIndex
                    '
                    Dim cellElem As CellUIElement = Nothing

                    Dim children As UIElementsCollection = rowCellAreaElem.ChildElements

                    ' Fast path: the child at the guessed index is used only when it is a
                    ' CellUIElement for this column.
                    If likelyCellElemIndex >= 0 AndAlso likelyCellElemIndex < children.Count Then
                        Dim tmpCellElem As CellUIElement = TryCast(children(likelyCellElemIndex), CellUIElement)

                        If Not tmpCellElem Is Nothing AndAlso tmpCellElem.Column Is column Then
                            cellElem = tmpCellElem
                        End If
                    End If

                    ' Slow path: searches the row cell area by column and records the position
                    ' found as the new guess for the following rows.
                    If cellElem Is Nothing Then
                        cellElem = DirectCast(rowCellAreaElem.GetDescendant(GetType(CellUIElement), column), CellUIElement)

                        If Not cellElem Is Nothing Then
                            likelyCellElemIndex = children.IndexOf(cellElem)
                        End If
                    End If

                    If Not cellElem Is Nothing Then
                        ' Linking each cell element back to this element lets the cell defer its
                        ' drawing to the merged element.
                        cellElem.SetMergedCellElement(Me)
                        Me.CellElements.Add(cellElem)

                        Dim row As UltraGridRow = rowCellAreaElem.Row

                        If Not row Is Nothing Then
                            Dim cell As UltraGridCell = row.GetCellIfAllocated(column)

                            If row Is activeRow Then
                                Me.activeRowElem = rowCellAreaElem
                            End If

                            If Not cell Is Nothing AndAlso cell Is activeCell Then
                                Me.activeCellElem = cellElem
                                Me.isActiveCellElemInEditMode = _
                                    cell.IsInEditMode AndAlso _
                                    LayoutUtility.IsElementInActiveScrollRegion(Me.activeCellElem)

                                ' An active cell in edit mode is unlinked so it draws its own
                                ' editor, and CreateRegion cuts its rect out of this element.
                                If Me.isActiveCellElemInEditMode Then
                                    cellElem.SetMergedCellElement(Nothing)
                                End If
                            End If

                            ' A cell counts as selected when either its row or the cell itself is
                            ' selected; GetCellIfAllocated avoids creating cell objects just to
                            ' test this.
                            If row.Selected OrElse _
                                (Not cell Is Nothing AndAlso cell.Selected) Then
                                Me.selectedCellsCount += 1
                            End If
                        End If
                    End If
                End If
            Next i

            ' The updated guess is written back for the next merged element in this column.
            mergedCell.ParentCollection.likelyCellElementIndex = likelyCellElemIndex

            ' Resolve appearance and initialize cached app data.
            '
            Dim flags As AppearancePropFlags = AppearancePropFlags.AllRender

            Me.cachedAppData = New AppearanceData

            ' forceSelected is true only when every linked cell is selected; for example, 3 of 3
            ' selected forces the selected appearance, while 2 of 3 leaves partial selection to
            ' CalculateSelectedRegion. With no cell elements the comparison is 0 = 0, which is
            ' also true.
            mergedCell.ResolveAppearance(Me.cachedAppData, flags, Me.selectedCellsCount = Me.CellElements.Count())
        End Sub

        '+
        '------  ResetCachedInfo
        '-
        Private Sub ResetCachedInfo()
            ' Called from Initialize, so every new pass starts with empty row and cell lists.
            If Not Me._rowElements Is Nothing Then
                Me._rowElements.Clear()
            End If

            Me.ResetCellElemsList()
        End Sub

        '+
        '------  OnEmbeddableElementMouseDown
        '-
        ' Handles entering edit mode when a checkbox is clicked.
        Friend Sub OnEmbeddableElementMouseDown(ByVal sender As Object, ByVal e As EmbeddableMouseDownEventArgs)
            Dim cellElem As CellUIElement = Nothing
            Dim cellEmbeddableElem As EmbeddableUIElementBase = Nothing

            ' Mouse coordinates are tested against cell element rects in the same coordinate
            ' space.
            Dim point As New Point(e.MouseArgs.X, e.MouseArgs.Y)

            ' Only an enabled, writable checkbox that is not already editing passes this test; all
            ' other clicks return here.
            If Not Me.ShouldMannuallyEnterEditMode(point) Then
                Return
            End If

            cellElem = Me.GetCellElemFromPoint(point)
            cellEmbeddableElem = If(cellElem IsNot Nothing, cellElem.FindEmbeddableUIElement(False), Nothing)

            ' Automatically enter edit mode when click on the checkbox.
            If cellEmbeddableElem IsNot Nothing AndAlso _
                cellEmbeddableElem.Editor IsNot Nothing Then

                ' The editor is entered directly on the embeddable element inside the clicked cell
                ' element, not on this merged element's own embeddable.
                cellEmbeddableElem.Editor.EnterEditMode(cellEmbeddableElem)

            End If
        End Sub

#Region "ResolveAppearance"

        '+
        '------  ResolveAppearance
        '-
        Friend Sub ResolveAppearance(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            ' Merge copies only the requested properties from the appearance that
            ' InitCellElemsList cached; DrawChildElements swaps that cache temporarily.
            AppearanceData.Merge(appData, Me.cachedAppData, requestedProps)

        End Sub

#End Region ' ResolveAppearance

        '+
        '------  ExcludeHorizBorders
        '-
        Private Shared Sub ExcludeHorizBorders(ByRef mergedCellClipRect As Rectangle, _
                                               ByVal firstRowElem As RowUIElementBase, _
                                               ByVal lastRowElem As RowUIElementBase)
            ' Shrinks the clip by one pixel at each end that lies exactly on a row boundary,
            ' keeping the row's border line out of the merged cell. For example, clip Y = 100 and
            ' height 60 with first row top 100 and last row bottom 160 become Y = 101 and height
            ' 58.
            If Not firstRowElem Is Nothing Then
                If mergedCellClipRect.Y = firstRowElem.Rect.Y Then
                    mergedCellClipRect.Y += 1
                    mergedCellClipRect.Height -= 1
                End If
            End If

            If Not lastRowElem Is Nothing Then
                If mergedCellClipRect.Bottom = lastRowElem.Rect.Bottom Then
                    mergedCellClipRect.Height -= 1
                End If
            End If

        End Sub

#Region "PositionSelf"

        '+
        '------  PositionSelf
        '-
        Private Function PositionSelf() As Boolean
            ' Lays out the element from its linked cell elements: the horizontal extent comes from
            ' the first cell, and the vertical extent comes from the top and height given to
            ' Initialize.
            Dim column As UltraGridColumn = Me.Column
            Dim band As UltraGridBand = column.Band

            Dim firstRowElem As RowUIElementBase = Nothing
            Dim lastRowElem As RowUIElementBase = Nothing

            Dim firstCellElem As CellUIElement = Nothing
            Dim lastCellElem As CellUIElement = Nothing

            ' This must run first, because the first and last cell and row elements below come
            ' from the lists it rebuilds.
            Me.InitCellElemsList()

            If Me.RowElements.Count > 0 Then
                firstRowElem = DirectCast(Me._rowElements(0), RowUIElementBase)
                lastRowElem = DirectCast(Me._rowElements(Me._rowElements.Count - 1), RowUIElementBase)
            End If

            If Me.CellElements.Count > 0 Then
                firstCellElem = DirectCast(Me._cellElements(0), CellUIElement)

                lastCellElem = DirectCast(Me._cellElements(Me._cellElements.Count - 1), CellUIElement)
            End If

            ' Layout needs at least one linked cell and the row elements; otherwise the code falls
            ' through to dispose the element and return False.
            If Not firstCellElem Is Nothing AndAlso _
               Not firstRowElem Is Nothing AndAlso _
               Not lastRowElem Is Nothing Then

                Me._borderStyle = firstCellElem.BorderStyle

                ' Compute rect.
                '
                Dim rect As Rectangle = firstCellElem.Rect

                ' Only X and Width come from the first cell; the vertical span is the whole run as
                ' supplied to Initialize.
                rect.Y = Me.elemTop
                rect.Height = Me.elemHeight
                Dim oldRect As Rectangle = Me.Rect

                ' Shortcut: with the same size, an unchanged column cache version and a content
                ' area other than VisibleRect, the element is only moved, so the existing children
                ' stay valid and the dirty flag is cleared.
                If oldRect.Size = rect.Size AndAlso _
                    Me.verifiedCellChildElementsCacheVersion = column.CellChildElementsCacheVersion AndAlso _
                    column.MergedCellContentAreaResolved <> MergedCellContentArea.VisibleRect Then

                    Me.Offset(rect.X - oldRect.X, rect.Y - oldRect.Y, True)
                    Me.childElementsCollectionDirty = False

                Else
                    ' Full path: records the column version now matched and assigns Rect, leaving
                    ' the children dirty so they are rebuilt.
                    Me.verifiedCellChildElementsCacheVersion = column.CellChildElementsCacheVersion
                    Me.Rect = rect
                End If

                ' Don't use the cell's clipRect when calc our own because the clipRect
                ' of the cell already excludes the header rectangle. Make the clipRect as  
                ' large as it can be and have it just clipped by the rows and cell areas.
                '
                Dim clipRect As Rectangle = rect

                ' Clips the top to the first row's top; for example, rect Y = 80 and height 100
                ' with the first row at 90 become Y = 90 and height 90.
                Dim topY As Integer = Math.Max(clipRect.Y, firstRowElem.Rect.Y)

                clipRect.Height += clipRect.Y - topY
                clipRect.Y = topY

                Dim clipY As Integer

                ' A single row is clipped by its full Rect bottom, while several rows use the last
                ' row's ClipRect bottom, which may already be cut by the scroll region.
                If firstRowElem Is lastRowElem Then
                    clipY = lastRowElem.Rect.Bottom
                Else
                    clipY = lastRowElem.ClipRect.Bottom
                End If

                ' The clip can only shrink here, never grow past the element's own rect.
                clipRect.Height = Math.Min(clipRect.Height, clipY - clipRect.Y)

                ' Use the first cell's clip rect to clip.
                '
                Dim firstCellClipSelfRect As Rectangle = firstCellElem.ClipSelfRect

                ' The first cell's ClipSelfRect carries the horizontal clipping, for example
                ' behind fixed columns; an empty one leaves the element's own X and Width.
                If Not firstCellClipSelfRect.IsEmpty Then
                    clipRect.X = firstCellClipSelfRect.X
                    clipRect.Width = firstCellClipSelfRect.Width
                End If

                ' Get the parent row cell area elem to get certain info from there.
                '
                Dim rowCellAreaElem As RowCellAreaUIElementBase = firstCellElem.RowCellAreaElement

                ' With fixed headers the clip's left edge is pushed right to the row cell area's
                ' inner edge when it starts left of it.
                If rowCellAreaElem.usingFixedHeaders Then
                    Dim nudgeX As Integer = rowCellAreaElem.RectInsideBorders.X - clipRect.X

                    If nudgeX > 0 Then
                        clipRect.X = clipRect.X + nudgeX
                        clipRect.Width -= nudgeX
                    End If
                End If

                Me._borderSides = Border3DSide.All

                If Not rowCellAreaElem Is Nothing Then
                    Dim layout As UltraGridLayout = band.Layout

                    ' With mergeable borders the element drops the sides it shares with the row
                    ' cell area so that lines are not drawn twice.
                    If layout.CanMergeAdjacentBorders(rowCellAreaElem.BorderStyle, Me._borderStyle) Then

                        If band.UseRowLayoutResolved = False Then
                            Dim rowCellAreaRect As Rectangle = rowCellAreaElem.Rect

                            ' A cell starting one pixel inside the row cell area shares the area's
                            ' left border line.
                            If rect.X = rowCellAreaRect.X + 1 Then
                                ' left border
                                '
                                Me._borderSides = Me._borderSides And Not Border3DSide.Left
                            End If

                            ' The same one-pixel rule applies at the right edge, measured on the
                            ' clip rect.
                            If clipRect.Right + 1 = rowCellAreaRect.Right Then
                                ' right border
                                '
                                Me._borderSides = Me._borderSides And Not Border3DSide.Right
                            End If

                            ExcludeHorizBorders(clipRect, firstRowElem, lastRowElem)
                        Else
                            ' In row layout mode only the first row's top line is excluded, and
                            ' only when that row's top border overlaps the headers.
                            If firstRowElem.topBorderOverlappedWithHeaders Then
                                ' Only the top border of the first row is excluded from the
                                ' merged cell clipping region here.
                                ExcludeHorizBorders(clipRect, firstRowElem, Nothing)
                            End If
                        End If

                    ElseIf Not band.UseRowLayoutResolved AndAlso _
                        rowCellAreaElem.mergeableCellBordersBetweenRows Then
                        ' Exclude the top border.
                        '
                        Me._borderSides = Me._borderSides And Not Border3DSide.Top
                    ElseIf UIElementBorderStyle.None = Me._borderStyle AndAlso _
                        UIElementBorderStyle.None <> rowCellAreaElem.BorderStyle Then
                        ExcludeHorizBorders(clipRect, firstRowElem, lastRowElem)
                    End If

                End If

                ' An empty _clipSelfRect means no extra clipping; ClipSelf, Contains, Offset,
                ' CreateRegion and IntersectInvalidRect all test it that way.
                Me._clipSelfRect = If(rect <> clipRect, clipRect, Rectangle.Empty)

                Return True
            End If

            ' Without cells or rows the element cannot be laid out, so it disposes itself and
            ' VerifyChildElements skips base verification.
            If Not Me.Disposed Then
                Me.Dispose()
            End If

            Return False
        End Function

        '+
        '------  GetCellRectHelper
        '-
        Private Function GetCellRectHelper(ByVal cellElem As CellUIElement, _
                                          ByVal includeEntireRowHeight As Boolean) As Rectangle

            ' Returns a cell's rect for selection painting, padded to cover border gaps that the
            ' merged element would otherwise leave unpainted.
            Dim rect As Rectangle = cellElem.Rect
            Dim rowCellAreaRect As Rectangle = cellElem.RowCellAreaElement.Rect

            Dim sides As Border3DSide = cellElem.BorderSides

            If Not includeEntireRowHeight Then

                ' A borderless top that sits exactly one pixel below the row cell area is grown up
                ' by one; for example, cell Y = 21 with area Y = 20 gives Y = 20 and a height one
                ' larger.
                If ((CInt(sides) And Border3DSide.Top) = 0) AndAlso rect.Y - 1 = rowCellAreaRect.Y Then
                    rect.Y -= 1
                    rect.Height += 1
                End If

                ' The bottom follows the same rule, growing by one pixel into the row cell area's
                ' last line.
                If ((CInt(sides) And Border3DSide.Bottom) = 0) AndAlso rect.Bottom + 1 = rowCellAreaRect.Bottom Then
                    rect.Height += 1
                End If

            Else

                ' For a selected row the highlight takes the whole row cell area height instead.
                rect.Y = rowCellAreaRect.Y
                rect.Height = rowCellAreaRect.Height
            End If

            Return rect
        End Function

        '+
        '------  CreateRegion
        '-
        Private Function CreateRegion(ByVal forceCreation As Boolean) As Region
            ' Calculate the merged cell element clip region.
            ' 
            Dim clipRegion As Region = If(Me._clipSelfRect.IsEmpty = False, New Region(Me._clipSelfRect), MyBase.Region)

            ' An active cell in edit mode forces a region to exist, because the editor's rect must
            ' be cut out of it.
            If Not Me.activeCellElem Is Nothing AndAlso Me.isActiveCellElemInEditMode Then
                ' If there is a cell in edit mode, exclude that cell's rect from the
                ' clip region because it is no longer drawn as part of the merged cell.
                '
                If clipRegion Is Nothing Then
                    clipRegion = New Region(Me.ClipRect)
                End If

                Dim cellRect As Rectangle = Me.GetCellRectHelper(Me.activeCellElem, False)

                clipRegion.Exclude(cellRect)

            ElseIf clipRegion Is Nothing AndAlso forceCreation Then
                clipRegion = New Region(Me.ClipRect)
            End If

            ' With no clip rect, no cell in edit mode and forceCreation False, this may return
            ' whatever the base Region gives, including Nothing.
            Return clipRegion
        End Function

        '+
        '------  GetFocusRectHelper
        '-
        Private Function GetFocusRectHelper() As Rectangle
            Dim elem As UIElement = Nothing

            ' The active cell's rect gets the focus unless it is editing, in which case the editor
            ' shows its own focus and none is drawn here.
            If Not Me.activeCellElem Is Nothing Then
                elem = If(Me.isActiveCellElemInEditMode = False, Me.activeCellElem, Nothing)
            ElseIf Not Me.activeRowElem Is Nothing Then
                Dim band As UltraGridBand = If(Not Me.MergedCell Is Nothing, Me.MergedCell.Band, Nothing)

                If Not band Is Nothing AndAlso _
                   Not band.Layout Is Nothing Then

                    ' A row focus rect is drawn only when the layout has no active cell at all.
                    elem = If(band.Layout.ActiveCell Is Nothing, Me.activeRowElem, Nothing)
                End If
            End If

            ' Focus is shown only while this element is in the active scroll region; otherwise an
            ' empty rect means no focus.
            If Not elem Is Nothing AndAlso LayoutUtility.IsElementInActiveScrollRegion(Me) Then
                Return elem.RectInsideBorders
            End If

            Return Rectangle.Empty
        End Function

        '+
        '------  GetCellElemFromPoint
        '-
        Private Function GetCellElemFromPoint(ByVal point As Point) As CellUIElement
            If Not Me._cellElements Is Nothing Then

                Dim i As Integer

                ' Scans in row order and returns the first cell element whose rect contains the
                ' point, or Nothing.
                For i = 0 To _cellElements.Count - 1
                    Dim cellElem As CellUIElement = DirectCast(_cellElements(i), CellUIElement)

                    If cellElem IsNot Nothing AndAlso _
                        cellElem.Rect.Contains(point) Then
                        Return cellElem
                    End If
                Next
            End If

            Return Nothing

        End Function

        '+
        '------  ShouldMannuallyEnterEditMode
        '-	
        Private Function ShouldMannuallyEnterEditMode(ByVal point As Point) As Boolean
            ' Shared by WantsInputNotification and OnEmbeddableElementMouseDown, so both apply the
            ' same checkbox test.
            Dim cellElem As CellUIElement = GetCellElemFromPoint(point)
            Dim cellEmbeddableElem As EmbeddableUIElementBase = If(cellElem IsNot Nothing, cellElem.FindEmbeddableUIElement(False), Nothing)

            ' Only enter edit mode for a checkbox whose cell is enabled and not read-only.
            Return cellEmbeddableElem IsNot Nothing AndAlso _
                    TypeOf cellEmbeddableElem.Editor Is CheckEditor AndAlso _
                    cellEmbeddableElem.Owner IsNot Nothing AndAlso _
                    Not cellEmbeddableElem.IsInEditMode AndAlso _
                    Not cellEmbeddableElem.Owner.IsReadOnly(cellEmbeddableElem.OwnerContext) AndAlso _
                    cellEmbeddableElem.Owner.IsEnabled(cellEmbeddableElem.OwnerContext)
        End Function

        '+
        '------  CalculateSelectedRegion
        '-
        Private Function CalculateSelectedRegion() As Region
            Dim selectedRegion As Region = Nothing

            ' A region is built only for partial selection; with none or all cells selected it
            ' returns Nothing and drawing takes one pass, since the all-selected case is already
            ' handled by the appearance cached in InitCellElemsList.
            If Me.selectedCellsCount > 0 AndAlso _
                Me.selectedCellsCount < Me._cellElements.Count() Then
                Dim column As UltraGridColumn = Me.Column

                selectedRegion = New Region(Rectangle.Empty)

                Dim i As Integer

                For i = 0 To Me._cellElements.Count - 1
                    Dim cellElem As CellUIElement = DirectCast(Me._cellElements(i), CellUIElement)

                    Dim row As UltraGridRow = cellElem.Row
                    Dim cell As UltraGridCell = If(row IsNot Nothing, row.GetCellIfAllocated(column), Nothing)

                    ' A selected cell highlights only its padded cell rect.
                    If Not cell Is Nothing AndAlso cell.Selected Then
                        selectedRegion.Union(Me.GetCellRectHelper(DirectCast(Me._cellElements(i), CellUIElement), False))

                    ElseIf Not row Is Nothing AndAlso row.Selected Then
                        ' A selected row without a selected cell highlights the full row height.
                        selectedRegion.Union(Me.GetCellRectHelper(DirectCast(Me._cellElements(i), CellUIElement), True))

                    End If
                Next i

            End If

            Return selectedRegion
        End Function

#End Region ' PositionSelf

#Region "Overrides"

        ''' <summary>
        ''' The band's resolved cell border style is used for painting; _borderStyle is used only
        ''' for the border merging checks in PositionSelf.
        ''' </summary>
        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Return Me.Column.Band.BorderStyleCellResolved
            End Get
        End Property

        Public Overrides ReadOnly Property BorderSides() As Border3DSide
            Get
                Return Me._borderSides
            End Get
        End Property

        ''' <summary>
        ''' Self-clipping is needed when PositionSelf set a clip rect or when an editing cell has to
        ''' be cut out.
        ''' </summary>
        Protected Overrides ReadOnly Property ClipSelf() As Boolean
            Get
                Return (Me._clipSelfRect.IsEmpty = False OrElse _
                        ((Not Me.activeCellElem Is Nothing) AndAlso Me.isActiveCellElemInEditMode))
            End Get
        End Property

        ''' <summary>
        ''' Region always yields a region, while ThemedElementRegion passes False and may yield
        ''' Nothing.
        ''' </summary>
        Public Overrides ReadOnly Property Region() As Region
            Get
                Return Me.CreateRegion(True)
            End Get
        End Property

        Public Overrides ReadOnly Property ThemedElementRegion() As Region
            Get
                Return Me.CreateRegion(False)
            End Get
        End Property

        ''' <summary>
        ''' Tied to GetFocusRectHelper, so DrawFocus and this flag agree on when a focus rect
        ''' exists.
        ''' </summary>
        Protected Overrides ReadOnly Property DrawsFocusRect() As Boolean
            Get
                Return Not Me.GetFocusRectHelper.IsEmpty
            End Get
        End Property

        ''' <summary>
        ''' The element's appearance is the one cached for the run, merged for the requested
        ''' properties only.
        ''' </summary>
        Protected Overrides Sub InitAppearance(ByRef appData As Infragistics.Win.AppearanceData, _
                                               ByRef requestedProps As Infragistics.Win.AppearancePropFlags)

            Me.ResolveAppearance(appData, requestedProps)
        End Sub

        ''' <summary>
        ''' Cell and row contexts are answered from the run's start row, so any cell of the run maps
        ''' to the top cell.
        ''' </summary>
        Public Overrides Function GetContext(ByVal type As Type, ByVal checkParentElementContexts As Boolean) As Object
            If GetType(UltraGridCell) Is type Then
                Return Me.Cell
            End If

            If GetType(UltraGridRow) Is type Then
                Return Me.Row
            End If

            Return MyBase.GetContext(type, checkParentElementContexts)
        End Function

        ''' <summary>
        ''' The element matches a search when every row or cell context given is merged with the
        ''' start row in this column; any other context, or a Nothing row, stops the loop.
        ''' </summary>
        Public Overrides Function GetDescendant(ByVal type As Type, ByVal contexts() As Object) As UIElement
            If Not contexts Is Nothing AndAlso _
                UIElement.IsContextOfType(Me, type) Then
                Dim found As Boolean = True

                Dim i As Integer = 0
                Do While found AndAlso i < contexts.Length
                    ' Cell contexts are reduced to their row, and any other type of context yields
                    ' Nothing, which fails the match.
                    Dim row As UltraGridRow = If(TypeOf contexts(i) Is UltraGridRow, DirectCast(contexts(i), UltraGridRow), If(TypeOf contexts(i) Is UltraGridCell, DirectCast(contexts(i), UltraGridCell).Row, Nothing))

                    found = Not row Is Nothing AndAlso _
                            Me.Column.AreCellsMerged(Me.Row, row)

                    i += 1
                Loop

                If found Then
                    Return Me
                End If
            End If

            Return MyBase.GetDescendant(type, contexts)
        End Function

        ''' <summary>
        ''' Clicks, double clicks and mouse down/up are declined unless the point is over an
        ''' editable checkbox; all other input types are accepted.
        ''' </summary>
        Protected Overrides Function WantsInputNotification( _
            ByVal inputType As UIElementInputType, ByVal point As Point) As Boolean

            If Me.ShouldMannuallyEnterEditMode(point) Then
                Return True
            End If

            Return UIElementInputType.MouseClick <> inputType AndAlso _
                   UIElementInputType.MouseDoubleClick <> inputType AndAlso _
                   UIElementInputType.MouseDownUp <> inputType

        End Function

        ''' <summary>
        ''' Hit testing follows the clip rect when there is one, so areas trimmed by row or header
        ''' clipping do not count as inside.
        ''' </summary>
        Public Overrides Function Contains(ByVal point As Point, _
            ByVal ignoreClipping As Boolean) As Boolean

            If Me._clipSelfRect.IsEmpty = False Then
                Return Me._clipSelfRect.Contains(point)
            End If

            Return MyBase.Contains(point, ignoreClipping)
        End Function

        ''' <summary>
        ''' The empty override means the base back color painting does not run for this element.
        ''' </summary>
        Protected Overrides Sub DrawBackColor(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
        End Sub

        ''' <summary>
        ''' With partial selection the children are drawn twice: first outside the selected region
        ''' with the normal appearance, then inside it with the selected appearance.
        ''' </summary>
        Protected Overrides Sub DrawChildElements(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
            Dim mergedCell As MergedCell = Me.MergedCell
            Dim selectedRegion As Region = If(Not mergedCell Is Nothing, Me.CalculateSelectedRegion(), Nothing)

            If selectedRegion Is Nothing Then
                MyBase.DrawChildElements(drawParams)
                Return
            End If

            ' The original clip is kept so the Finally block can restore it and then dispose it.
            Dim clip As Region = drawParams.Graphics.Clip

            Try
                drawParams.Graphics.ExcludeClip(selectedRegion)

                ' Draw elements who are currently not selected.
                '
                MyBase.DrawChildElements(drawParams)

                ' Draw the selected ones.
                '
                Dim tmpAppData As New AppearanceData
                Dim flags As AppearancePropFlags = AppearancePropFlags.BackColor Or _
                                                   AppearancePropFlags.ForeColor Or _
                                                   AppearancePropFlags.BackColorAlpha Or _
                                                   AppearancePropFlags.ForegroundAlpha Or _
                                                   AppearancePropFlags.ForeColorDisabled Or _
                                                   AppearancePropFlags.BackColorDisabled Or _
                                                   AppearancePropFlags.BackColor2 Or _
                                                   AppearancePropFlags.BackColorDisabled2 Or _
                                                   AppearancePropFlags.ThemedElementAlpha Or _
                                                   AppearancePropFlags.BackGradientAlignment

                ' The selected appearance is resolved only for the color and alpha properties in
                ' these flags.
                mergedCell.ResolveAppearance(tmpAppData, flags, True)

                ' Complement the flags.
                '
                flags = flags Xor CType(6239354876L, AppearancePropFlags)

                ' After the XOR, the flags passed here select which properties Merge copies into
                ' tmpAppData from the current draw appearance.
                AppearanceData.Merge(tmpAppData, drawParams.AppearanceData, flags)
                drawParams.AppearanceData = tmpAppData

                Dim saveAppData As AppearanceData = Me.cachedAppData

                ' The swap makes ResolveAppearance, and InitAppearance through it, return the
                ' selected colors during the second pass; the saved data is restored afterwards.
                Me.cachedAppData = tmpAppData

                ' The second pass is limited to the original clip or, when there is none, to the
                ' element's own region.
                If Not clip Is Nothing Then
                    selectedRegion.Intersect(clip)
                Else
                    Using elemRegion As Region = Me.CreateRegion(True)
                        selectedRegion.Intersect(elemRegion)
                    End Using
                End If

                drawParams.Graphics.Clip = selectedRegion

                MyBase.DrawChildElements(drawParams)

                Me.cachedAppData = saveAppData

            Finally
                drawParams.Graphics.Clip = clip
                clip.Dispose()
                selectedRegion.Dispose()
            End Try

        End Sub

        ''' <summary>
        ''' The empty override means the base background image painting does not run for this
        ''' element.
        ''' </summary>
        Protected Overrides Sub DrawImageBackground(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
        End Sub

        ''' <summary>
        ''' Invalidation is limited to the clipped area so that neighboring rows are not repainted.
        ''' </summary>
        Protected Overrides Function IntersectInvalidRect(ByVal invalidRect As Rectangle) As Rectangle
            If Me._clipSelfRect.IsEmpty = False Then
                Return Rectangle.Intersect(invalidRect, Me._clipSelfRect)
            End If

            Return MyBase.IntersectInvalidRect(invalidRect)
        End Function

        ''' <summary>
        ''' Positioning runs only when the children are dirty; the Offset shortcut in PositionSelf
        ''' clears that flag.
        ''' </summary>
        Protected Overrides Sub VerifyChildElements(ByVal controlElement As ControlUIElementBase, ByVal recursive As Boolean)
            If Me.childElementsCollectionDirty AndAlso _
                Me.PositionSelf() = False Then
                ' If PositionSelf returns false it means that the merged cell element can't be
                ' laid out, so just return from here.
                '
                Return
            End If

            MyBase.VerifyChildElements(controlElement, recursive)
        End Sub

        ' Only the embeddable element that displays the merged cell's value is
        ' positioned here.
        Protected Overrides Sub PositionChildElements()

            ' Get an embeddable
            Dim embeddableElement As EmbeddableUIElementBase = CellUIElementBase.FindEmbeddableUIElement(Me.childElementsCollection, True)
            ' The embeddable element found among the current children is passed to
            ' GetEmbeddableElement, which can reuse it instead of making a new one.
            Dim cacheColumn As UltraGridColumn = Me.Column
            Dim cacheRow As UltraGridRow = Me.Row
            Dim editor As EmbeddableEditorBase = cacheColumn.GetEditor(cacheRow)

            ' The cell value is read only when the column says it should be checked for images; an
            ' Image value is then drawn by the layout's image renderer if the column's editor is
            ' not one.
            Dim value As Object = If(cacheColumn.ShouldCheckForImageCellValue, cacheRow.GetCellValue(cacheColumn), Nothing)
            If TypeOf value Is Image AndAlso Not TypeOf editor Is EmbeddableImageRenderer Then
                editor = cacheRow.Layout.ImageRenderer
            End If

            embeddableElement = editor.GetEmbeddableElement(Me, cacheColumn.EditorOwnerInfo, Me, False, False, False, False, embeddableElement)

            Dim posInside As Rectangle = Me.RectInsideBorders

            ' VisibleRect limits the content to the visible part of the run; for example, an inner
            ' rect from Y 50 to 250 with a clip from 120 to 200 becomes Y = 120 and height 80.
            If Me.Column.MergedCellContentAreaResolved = Infragistics.Win.UltraWinGrid.MergedCellContentArea.VisibleRect Then
                If Not Me._clipSelfRect.IsEmpty Then
                    Dim top As Integer = Math.Max(posInside.Y, Me._clipSelfRect.Y)
                    Dim bottom As Integer = Math.Min(posInside.Bottom, Me._clipSelfRect.Bottom)
                    posInside.Y = top
                    posInside.Height = bottom - top
                End If

                ' Sets the data area's dontUseUseScrollWindow flag when content follows the
                ' visible rect.
                Dim dataArea As DataAreaUIElement = DirectCast(Me.GetAncestor(GetType(DataAreaUIElement)), DataAreaUIElement)
                If dataArea IsNot Nothing Then
                    dataArea.dontUseUseScrollWindow = True
                End If
            End If

            embeddableElement.Rect = posInside
            ' The child list is rebuilt so that it holds only the single embeddable element.
            Me.ChildElements.Clear()
            Me.ChildElements.Add(embeddableElement)

        End Sub

        ''' <summary>
        ''' Both this method and DrawsFocusRect use the same rect from GetFocusRectHelper.
        ''' </summary>
        Protected Overrides Sub DrawFocus(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
            Dim rect As Rectangle = Me.GetFocusRectHelper

            If rect.IsEmpty = False Then
                drawParams.DrawFocusRectangle(rect)
            End If

        End Sub

        ''' <summary>
        ''' The clip rect moves with the element, which keeps the Offset shortcut in PositionSelf
        ''' correct without recomputing the clip.
        ''' </summary>
        Public Overrides Sub Offset(ByVal deltaX As Integer, ByVal deltaY As Integer, ByVal recursive As Boolean)
            If Me._clipSelfRect.IsEmpty = False Then
                Me._clipSelfRect.Offset(deltaX, deltaY)
            End If

            MyBase.Offset(deltaX, deltaY, recursive)

        End Sub

#End Region ' Overrides

#Region "Data"

        ' List of rows (band row elements) that the cells are a part of.
        '
        Private _rowElements As ArrayList = Nothing

        ' List of individual cell elements that are part of the merged cell.
        '
        Private _cellElements As ArrayList = Nothing

        ' Cache of whether the active cell is merged and what the active cell element is
        ' that is merged.
        '
        Private activeCellElem As CellUIElement = Nothing
        ''' <summary>
        ''' Set only when the active row is one of the run's rows; GetFocusRectHelper uses it when
        ''' no cell is active.
        ''' </summary>
        Private activeRowElem As RowCellAreaUIElement = Nothing
        Private isActiveCellElemInEditMode As Boolean = False

        ' Cached count of the number of underlying cell elements that are selected.
        '
        Private selectedCellsCount As Integer = 0

        ''' <summary>
        ''' The vertical position and height passed to Initialize; PositionSelf uses them in place
        ''' of the first cell's vertical extent.
        ''' </summary>
        Private elemTop As Integer = 0
        Private elemHeight As Integer = 0

        ''' <summary>
        ''' The clip rect from PositionSelf, or empty when it equals the element's rect.
        ''' </summary>
        Private _clipSelfRect As Rectangle = Rectangle.Empty
        ''' <summary>
        ''' Copied from the first cell in PositionSelf and compared against the row cell area's
        ''' style for border merging.
        ''' </summary>
        Private _borderStyle As UIElementBorderStyle = UIElementBorderStyle.Default
        Private _borderSides As Border3DSide = Border3DSide.All

        ''' <summary>
        ''' Filled by InitCellElemsList and temporarily replaced during the second drawing pass of
        ''' DrawChildElements.
        ''' </summary>
        Private cachedAppData As AppearanceData = New AppearanceData()

        ' The column's CellChildElementsCacheVersion at the time the child
        ' elements of this element were last verified.
        '
        Private verifiedCellChildElementsCacheVersion As Integer = -1

#End Region ' Data

    End Class



End Namespace
