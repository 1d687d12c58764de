#Region "Imports"

Imports System
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Soap

Imports System.Windows.Forms
Imports System.Drawing

Imports Infragistics.Shared
Imports Infragistics.Win.Layout

#End Region ' Imports

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGridBand
        Inherits KeyedSubObjectBase
        Implements ISerializable, ISelectionStrategyProvider


#Region "Private Variables"


#Region "Variables Associated with ColScrollRegions - REFACTOR"

#End Region ' Variables Associated with ColScrollRegions - REFACTOR

#Region "Row Layout Containers (for preserving intermediate layout state)"

        ''' <summary>
        ''' These containers are reused across layouts and re-initialized each time.
        ''' </summary>
        Private _layoutContainerCellArea As LayoutContainerCellArea = Nothing
        Private _layoutContainerHeaderArea As LayoutContainerHeaderArea = Nothing

#End Region ' Row Layout Containers (for preserving intermediate layout state)


#End Region 'Private Variables


#Region "Constrained Row Layout Methods (Col Span and Row Span)"

        Friend Sub VerifyRowLayoutCache()
            ' The cache is rebuilt only when RowLayoutCacheVersion has moved on since the last
            ' rebuild.
            If Me.verifiedRowLayoutCacheVersion = Me.RowLayoutCacheVersion Then
                Return
            End If

            ' This guards against re-entry. Layout calls below can read properties that call back
            ' into this method.
            If Me.inVerifyRowLayoutCache Then
                Return
            End If

            ' This is set while ResizeLayoutItem and AutoResizeLayoutItem change preferred sizes
            ' item by item. Rebuilding mid-loop would recalculate from half-updated sizes.
            If Me.dontVerifyRowLayoutCache Then
                Return
            End If

            Me.inVerifyRowLayoutCache = True

            ' The version is recorded before the work. A re-entrant call therefore sees it as
            ' current, and an exception inside the Try is not retried until the version changes
            ' again.
            Me.verifiedRowLayoutCacheVersion = Me.RowLayoutCacheVersion

            ' Summary layout managers cached for the previous version are dropped so they get
            ' rebuilt against the new layout.
            Me.cachedSummaryLayoutManagers = Nothing
            Me.cachedSummaryLayoutManagerSizes = Nothing

            Dim container As LayoutContainerCalcSize = Me.GetCachedLayoutContainerCalcSize()

            container.Initialize()

            Try
                ' Get the array of visible columns
                Dim columnHeadersInSeparateLayoutArea As Boolean = Me.AreColumnHeadersInSeparateLayoutArea

                Dim layoutVisibleColumns As UltraGridColumn() = Me.GetLayoutVisibleColumns()

                ' Sort the columns by their VisiblePosition so they get laid out left
                ' to right and appear down the rows the user expects (first row gets columns
                ' with lowest VisiblePositions, second row gets next set of those columns etc...).
                '
                Utilities.SortMerge(layoutVisibleColumns, New ColumnVisiblePositionComparer())

                ' First verify the band's GridBagLayoutManager cache & calculate the minumum and preferred size
                ' of the layout metrics
                '
                If Me.gridBagLayoutManagerHelper Is Nothing Then
                    Me.gridBagLayoutManagerHelper = Me.CreateGridBagLayoutManager()
                End If

                ' The managers are reused across rebuilds, so items must be cleared first.
                ' Otherwise columns would be added again on every verification.
                Me.gridBagLayoutManagerHelper.LayoutItems.Clear()

                Dim i As Integer = 0
                For i = 0 To layoutVisibleColumns.Length - 1
                    Dim column As UltraGridColumn = layoutVisibleColumns(i)

                    ' We need to add column's RowLayoutColumnInfo and not the column itself. 
                    ' Otherwise the row sizing headers won't get properly calculated. The RowLayoutColumnInfo
                    ' is the container for the calculatd rects.
                    '
                    ' Need to pass the RowLayoutColumnInfo as both the item and the container, since it is a 
                    ' container itself in many cases. Also need to cache the bounds it returns.
                    Me.gridBagLayoutManagerHelper.LayoutItems.Add(column.RowLayoutColumnInfo, column.RowLayoutColumnInfo)
                Next

                ' These dimensions from the helper manager are used only to find the right-most
                ' column below.
                Me.layoutItemDimensions = Me.gridBagLayoutManagerHelper.GetLayoutItemDimensions(container, Nothing)

                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' Now add all the layout items (columns, group headers etc...)
                ' from the layout visible columns to their respective layout managers
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                '	change the weightXDefault of the columns to 0 
                '	before doing rowLayoutColumnInfo.WeightX to determine if
                '	any column's rowLayoutColumnInfo.WeightX is > 0. This is 
                '	needed since the weightXDefault is set to 1 if 
                '	Layout.AutoFitExtendLastColumn is true.
                '
                For i = 0 To layoutVisibleColumns.Length - 1
                    ' This resets a weight of 1 given on an earlier pass. Without it, a column
                    ' that is no longer last would keep stretching.
                    layoutVisibleColumns(i).RowLayoutColumnInfo.WeightXDefault = 0
                Next

                If Me.Layout.AutoFitExtendLastColumn AndAlso Not Me.CardView Then
                    '	Determine the column that is farthest to the right
                    '
                    Dim lastColumnInfo As RowLayoutColumnInfo = Nothing
                    Dim hasWeightX As Boolean = False
                    Dim layoutItemDims As GridBagLayoutItemDimensionsCollection = Me.layoutItemDimensions

                    i = 0
                    ' The scan stops at the first column with WeightX above 0. In that case no
                    ' column gets the extra weight, and lastColumnInfo is not used.
                    Do While Not hasWeightX AndAlso i < layoutVisibleColumns.Length
                        Dim colInfo As RowLayoutColumnInfo = layoutVisibleColumns(i).RowLayoutColumnInfo

                        '	if the column is hidden there will be no layoutItemDims
                        '	for the column
                        '
                        If layoutItemDims.Exists(colInfo) Then
                            ' Other columns may have same originX, so find the column
                            ' farthest to the right.
                            ' 
                            If lastColumnInfo Is Nothing Then
                                lastColumnInfo = colInfo
                            ElseIf layoutItemDims(colInfo).OriginX > layoutItemDims(lastColumnInfo).OriginX Then
                                lastColumnInfo = colInfo
                            End If

                            '	remember if the column has a weight of > 0
                            '
                            hasWeightX = colInfo.WeightX > 0
                        End If

                        i += 1
                    Loop

                    ' Set the weight of this column to 1 so it will extend to
                    ' the right edge of the Cell Area
                    '
                    '	use the dflt value so a designed value won't be affected
                    '
                    If Not hasWeightX AndAlso lastColumnInfo IsNot Nothing Then
                        lastColumnInfo.WeightXDefault = 1
                    End If
                End If

                If Me.gridBagRowLayoutManager Is Nothing Then
                    Me.gridBagRowLayoutManager = Me.CreateGridBagLayoutManager()
                End If

                Me.gridBagRowLayoutManager.LayoutItems.Clear()

                If Me.gridBagHeaderLayoutManager Is Nothing Then
                    Me.gridBagHeaderLayoutManager = Me.CreateGridBagLayoutManager()
                End If

                Me.gridBagHeaderLayoutManager.LayoutItems.Clear()

                ' Only add summary layout manager if there are summaries and the
                ' view style is not card view. There are no summary area in the
                ' card view.
                '
                If Me.HasSummaries AndAlso Not Me.CardView Then
                    ' Don't create a summary layout manager if there are no summaries
                    ' as we can save some processing time with this.
                    '
                    If Me.gridBagSummaryLayoutManager Is Nothing Then
                        Me.gridBagSummaryLayoutManager = Me.CreateGridBagLayoutManager()
                    End If

                    Me.gridBagSummaryLayoutManager.LayoutItems.Clear()
                Else
                    If Me.gridBagSummaryLayoutManager IsNot Nothing Then
                        Me.gridBagSummaryLayoutManager.LayoutItems.Clear()
                    End If

                    ' Nothing here is what the later summary checks test to skip summary items
                    ' entirely.
                    Me.gridBagSummaryLayoutManager = Nothing
                End If

                If columnHeadersInSeparateLayoutArea Then
                    For i = 0 To layoutVisibleColumns.Length - 1
                        Dim column As UltraGridColumn = layoutVisibleColumns(i)
                        ' Cells, headers and summaries go into three separate managers. Summary
                        ' items are keyed by their column.
                        Me.gridBagRowLayoutManager.LayoutItems.Add(column, column)
                        Me.gridBagHeaderLayoutManager.LayoutItems.Add(column.Header, column.Header)

                        If Me.gridBagSummaryLayoutManager IsNot Nothing Then
                            Me.gridBagSummaryLayoutManager.LayoutItems.Add(New SummaryLayoutItem(column), column)
                        End If
                    Next

                    ' Make sure the column cell widths the column headers' widths are the
                    ' same. This is done so that when column header area is resized, we
                    ' can display the headers and cells vertically aligned with each other.
                    '
                    Dim cellColWidths As Integer() = Me.gridBagRowLayoutManager.ColumnWidths
                    Dim headerColWidths As Integer() = Me.gridBagHeaderLayoutManager.ColumnWidths
                    Dim cellRowHeights As Integer() = Me.gridBagRowLayoutManager.RowHeights
                    Dim headerRowHeights As Integer() = Me.gridBagHeaderLayoutManager.RowHeights

                    ' If any of the four arrays is Nothing, the widths are left unaligned.
                    If cellColWidths IsNot Nothing AndAlso cellRowHeights IsNot Nothing AndAlso headerColWidths IsNot Nothing AndAlso headerRowHeights IsNot Nothing Then
                        Dim cellWidths As Integer() = Nothing
                        Dim headerWidths As Integer() = Nothing
                        If Me.CardView Then
                            ' In card view, the card area cells are layed out in rows and not cols,
                            ' so set the heights to be equal instead.
                            '
                            cellWidths = cellRowHeights
                            headerWidths = headerRowHeights
                        Else
                            cellWidths = cellColWidths
                            headerWidths = headerColWidths
                        End If

                        ' Only indices present in both arrays are aligned. Each pair takes the
                        ' larger value, so a cell width of 80 and a header width of 100 both
                        ' become 100.
                        Dim maxIdx As Integer = System.Math.Min(cellWidths.Length, headerWidths.Length)
                        For j As Integer = 0 To maxIdx - 1
                            headerWidths(j) = System.Math.Max(cellWidths(j), headerWidths(j))
                            cellWidths(j) = headerWidths(j)
                        Next
                    End If
                Else
                    For i = 0 To layoutVisibleColumns.Length - 1
                        Dim column As UltraGridColumn = layoutVisibleColumns(i)
                        Dim headerLocation As LabelPosition = column.RowLayoutColumnInfo.LabelPositionResolved

                        ' Insertion order follows the label's side. For LabelOnly, Left and Top
                        ' the header is added before the cell, and for Right and Bottom after it.
                        ' LabelOnly adds no cell, and any other position adds only the cell.
                        If LabelPosition.LabelOnly = headerLocation OrElse LabelPosition.Left = headerLocation OrElse LabelPosition.Top = headerLocation Then
                            Me.gridBagRowLayoutManager.LayoutItems.Add(column.Header, column.Header)

                            If Me.gridBagSummaryLayoutManager IsNot Nothing Then
                                ' With headers inside the row area, the summary manager gets the
                                ' same headers. This keeps its items in step with the row manager.
                                Me.gridBagSummaryLayoutManager.LayoutItems.Add(column.Header, column.Header)
                            End If
                        End If

                        If LabelPosition.LabelOnly <> headerLocation Then
                            Me.gridBagRowLayoutManager.LayoutItems.Add(column, column)

                            If Me.gridBagSummaryLayoutManager IsNot Nothing Then
                                Me.gridBagSummaryLayoutManager.LayoutItems.Add(New SummaryLayoutItem(column), column)
                            End If
                        End If

                        If LabelPosition.Right = headerLocation OrElse LabelPosition.Bottom = headerLocation Then
                            Me.gridBagRowLayoutManager.LayoutItems.Add(column.Header, column.Header)

                            If Me.gridBagSummaryLayoutManager IsNot Nothing Then
                                Me.gridBagSummaryLayoutManager.LayoutItems.Add(column.Header, column.Header)
                            End If
                        End If
                    Next
                End If

                Me._preferredRowLayoutSize = Me.gridBagRowLayoutManager.CalculatePreferredSize(container, Nothing)
                ' When headers share the row area, both header sizes are Size.Empty.
                Me._preferredHeaderLayoutSize = If(columnHeadersInSeparateLayoutArea, Me.gridBagHeaderLayoutManager.CalculatePreferredSize(container, Nothing), Size.Empty)
                Me._minimumRowLayoutSize = Me.gridBagRowLayoutManager.CalculateMinimumSize(container, Nothing)
                Me._minimumHeaderLayoutSize = If(columnHeadersInSeparateLayoutArea, Me.gridBagHeaderLayoutManager.CalculateMinimumSize(container, Nothing), Size.Empty)

                ' Before calculating the summary layout manager, copy the column widths from the row layout
                ' manager to the summary layout manager. The reason we are doing it here is ony because
                ' the GridBagLayoutManager's CalculateFinalRowHeightsAndColumnWidths method modifies the
                ' column widths for several things. As such, if we calculate the column widths prior to
                ' the final pass over row layout manager, these calculation will get wiped out.
                '
                If Me.gridBagSummaryLayoutManager IsNot Nothing Then
                    ' Copy only the column widths. Rest of the stuff is not used. We don't even
                    ' calculate the rects for summaries layout manager. We instead reuse the
                    ' rows' cell area rects.
                    '
                    Dim cellWidths As Integer() = Me.gridBagRowLayoutManager.ColumnWidths
                    Dim cellHeights As Integer() = Me.gridBagRowLayoutManager.RowHeights
                    Dim summaryWidths As Integer() = Me.gridBagSummaryLayoutManager.ColumnWidths
                    Dim summaryHeights As Integer() = Me.gridBagSummaryLayoutManager.RowHeights

                    Dim k As Integer
                    ' Only the column widths are copied, and only up to the shorter array's
                    ' length.
                    For k = System.Math.Min(cellWidths.Length, summaryWidths.Length) - 1 To 0 Step -1
                        summaryWidths(k) = cellWidths(k)
                    Next
                End If

                ' This must run after the preferred sizes above are set, because it lays out
                ' rectangles of those sizes.
                Me.CalcLayoutHelper()
            Finally
                ' The re-entry flag is cleared even when a calculation throws.
                Me.inVerifyRowLayoutCache = False
            End Try
        End Sub

        Friend Function GetExtentLayout() As Integer
            Return Me.GetExtentLayout(False, BandOrigin.RowSelector)
        End Function

        Friend Function GetExtentLayout(ByVal minimum As Boolean, ByVal origin As BandOrigin) As Integer
            ' The minimum extent takes the wider of the row and header minimums. The preferred
            ' extent uses only the row width.
            Dim extent As Integer = If(minimum,
                System.Math.Max(Me._minimumRowLayoutSize.Width, Me._minimumHeaderLayoutSize.Width),
                Me._preferredRowLayoutSize.Width)

            If BandOrigin.RowCellArea = origin Then
                Return extent
            End If

            Dim rowSelectorExtent As Integer = Me.RowSelectorExtent

            Dim linesCanBeMerged1 As Boolean = Me.Layout.CanMergeAdjacentBorders(Me.BorderStyleRowResolved)
            Dim linesCanBeMerged2 As Boolean = Me.Layout.CanMergeAdjacentBorders(Me.BorderStyleCellResolved)

            If rowSelectorExtent > 0 AndAlso linesCanBeMerged1 Then
                ' When row borders can merge, the row selector and the row share one border line,
                ' so one pixel is removed.
                extent -= 1
            End If

            If Not linesCanBeMerged1 OrElse Not linesCanBeMerged2 OrElse Me.CellSpacingResolved > 0 Then
                extent += 2 * Me.Layout.GetBorderThickness(Me.BorderStyleRowResolved)
            End If

            ' Example: preferred width 300, row selector 20, mergeable row borders, non-mergeable
            ' cell borders and thickness 1 give 300 - 1 + 2 + 20 = 321.
            extent += rowSelectorExtent

            If BandOrigin.RowSelector = origin Then
                Return extent
            End If

            ' Only the default (non RowSelector, non RowCellArea) origins include
            ' PreRowAreaExtent.
            extent += Me.PreRowAreaExtent

            Return extent
        End Function

        Private Sub CalcLayoutHelper()
            Dim cellAreaContainer As LayoutContainerCellArea
            Dim cardCellAreaContainer As LayoutContainerCardCellArea

            ' Both dimension caches are cleared first, so a failed layout leaves them Nothing
            ' rather than stale.
            Me._layoutItemDimensionsCellArea = Nothing

            ' Clear cache in case calc below fails
            '
            Me._layoutItemDimensionsHeaderArea = Nothing

            If Me.CardView Then
                If Me.AreColumnHeadersInSeparateLayoutArea Then
                    ' In card view, labels are laid out at CardLabelWidthResolved and cells at
                    ' CardWidthResolved, not at the band extent.
                    Dim cardLabelAreaRect As System.Drawing.Rectangle = New System.Drawing.Rectangle(0, 0, Me.CardLabelWidthResolved, Me._preferredHeaderLayoutSize.Height)

                    Dim cardLabelAreaContainer As LayoutContainerCardLabelArea = Me.GetCachedLayoutContainerCardLabelArea()

                    cardLabelAreaContainer.Initialize(Me, cardLabelAreaRect)

                    Me.HeaderLayoutManager.LayoutContainer(cardLabelAreaContainer, Nothing)

                    Me._layoutItemDimensionsHeaderArea = Me.gridBagHeaderLayoutManager.GetLayoutItemDimensions(cardLabelAreaContainer, Nothing)
                End If

                Dim cardAreaRect As System.Drawing.Rectangle = New System.Drawing.Rectangle(0, 0, Me.CardWidthResolved, Me._preferredRowLayoutSize.Height)

                cardCellAreaContainer = Me.GetCachedLayoutContainerCardCellArea()

                cardCellAreaContainer.Initialize(Me, cardAreaRect)

                Me.RowLayoutManager.LayoutContainer(cardCellAreaContainer, Nothing)

                Me._layoutItemDimensionsCellArea = Me.gridBagRowLayoutManager.GetLayoutItemDimensions(cardCellAreaContainer, Nothing)
            Else
                ' In row view, this width is the cell area alone, as measured from the
                ' RowCellArea origin.
                Dim totalExtentLayout As Integer = Me.GetExtentLayout(False, BandOrigin.RowCellArea)

                ' Layout the header area into its container and get the GridBagLayoutItemDimensionsCollection that
                ' contains the bounds of each of its elements
                ' 
                If Me.AreColumnHeadersInSeparateLayoutArea Then
                    Dim headerAreaRect As System.Drawing.Rectangle = New System.Drawing.Rectangle(0, 0, totalExtentLayout, Me._preferredHeaderLayoutSize.Height)

                    Dim headerAreaContainer As LayoutContainerHeaderArea = Me.GetCachedLayoutContainerHeaderArea()

                    headerAreaContainer.Initialize(Me, headerAreaRect)

                    Me.HeaderLayoutManager.LayoutContainer(headerAreaContainer, Nothing)

                    Me._layoutItemDimensionsHeaderArea = Me.gridBagHeaderLayoutManager.GetLayoutItemDimensions(headerAreaContainer, Nothing)
                End If

                Dim cellAreaRect As System.Drawing.Rectangle = New System.Drawing.Rectangle(0, 0, totalExtentLayout, Me._preferredRowLayoutSize.Height)

                cellAreaContainer = Me.GetCachedLayoutContainerCellArea()

                cellAreaContainer.Initialize(Me, cellAreaRect)

                ' Layout the cell area into its container and get the GridBagLayoutItemDimensionsCollection that
                ' contains the bounds of each of its elements
                ' 
                Me.RowLayoutManager.LayoutContainer(cellAreaContainer, Nothing)

                ' cache the bounds information from the row layout manager
                '
                Me._layoutItemDimensionsCellArea = Me.gridBagRowLayoutManager.GetLayoutItemDimensions(cellAreaContainer, Nothing)
            End If

            Dim layoutVisibleColumns As UltraGridColumn() = Me.GetLayoutVisibleColumns()

            ' The collections are created once and then cleared and refilled on every rebuild.
            If Me._layoutOrderedVisibleColumnHeaders Is Nothing Then
                Me._layoutOrderedVisibleColumnHeaders = New HeadersCollection(layoutVisibleColumns.Length)
            End If

            If Me._layoutOrderedVisibleColumnHeadersVertical Is Nothing Then
                Me._layoutOrderedVisibleColumnHeadersVertical = New HeadersCollection(layoutVisibleColumns.Length)
            End If

            Me._layoutOrderedVisibleColumnHeaders.InternalClear()
            Me._layoutOrderedVisibleColumnHeadersVertical.InternalClear()

            ' The True ordering fills the horizontal header collection. The False ordering fills
            ' the Vertical one.
            Utilities.SortMerge(layoutVisibleColumns, New UltraGridBand.LayoutColumnPositionComparer(True))

            For layoutColIndex As Integer = 0 To layoutVisibleColumns.Length - 1
                Me._layoutOrderedVisibleColumnHeaders.InternalAdd(layoutVisibleColumns(layoutColIndex).Header)
            Next

            Utilities.SortMerge(layoutVisibleColumns, New UltraGridBand.LayoutColumnPositionComparer(False))

            For layoutColIndex As Integer = 0 To layoutVisibleColumns.Length - 1
                Me._layoutOrderedVisibleColumnHeadersVertical.InternalAdd(layoutVisibleColumns(layoutColIndex).Header)
            Next

            ' Need to verify if some columns whose origiginal RowLayoutColumnInfos span the entire height of the layout
            ' At this point we are resetting any RLCI's that changed in the layout
            '
            For i As Integer = 0 To Me.Columns.Count - 1
                Dim column As UltraGridColumn = Me.Columns(i)
                If column.HasRowLayoutColumnInfo Then
                    column.RowLayoutColumnInfo.InternalSetSpansEntireLayoutHeight(False)
                End If
            Next

            ' Now veriyf the RLCI for each column that does have one
            '
            For layoutColIndex As Integer = 0 To layoutVisibleColumns.Length - 1
                Dim ci As RowLayoutColumnInfo = layoutVisibleColumns(layoutColIndex).RowLayoutColumnInfo
                Dim lastRow As Integer = Me._layoutItemDimensionsCellArea.RowDims.Length - 1

                ' A column is flagged when SpanYResolved equals RowDims.Length - 1. For example,
                ' with 3 layout rows, a span of 2 is flagged.
                ci.InternalSetSpansEntireLayoutHeight(ci.SpanYResolved = lastRow)
            Next
        End Sub

        Friend ReadOnly Property LayoutOrderedVisibleColumnHeaders() As HeadersCollection
            Get
                ' This is verified before returning, so callers get headers ordered for the
                ' current layout version.
                Me.VerifyRowLayoutCache()
                Return Me._layoutOrderedVisibleColumnHeaders
            End Get
        End Property

        Friend ReadOnly Property LayoutOrderedVisibleColumnHeadersVertical() As HeadersCollection
            Get
                Me.VerifyRowLayoutCache()
                Return Me._layoutOrderedVisibleColumnHeadersVertical
            End Get
        End Property

        Friend Function GetLayoutRowHeight() As Integer
            ' make sure the cache is valid
            '
            Me.VerifyRowLayoutCache()

            Dim rowHeight As Integer = Me._preferredRowLayoutSize.Height

            ' Add the upper and lower borders if cells have individual borders
            ' or there is cell spacing.
            '
            If Me.CellSpacingResolved > 0 OrElse Not Me.Layout.CanMergeAdjacentBorders(Me.BorderStyleRowResolved, Me.BorderStyleCellResolved) Then
                rowHeight += 2 * Me.Layout.GetBorderThickness(Me.BorderStyleRowResolved)
            End If

            Return rowHeight
        End Function

        Friend Shared Function ArrSum(ByVal arr As Double(), ByVal startIndex As Integer, ByVal len As Integer) As Double
            Dim sum As Double = 0

            Dim i As Integer = startIndex
            ' Summing stops at the array end or after len items, and a Nothing array sums to 0.
            ' For example, ArrSum({5, 7, 9}, 1, 5) is 16.
            While arr IsNot Nothing AndAlso i < arr.Length AndAlso i < startIndex + len
                sum += arr(i)
                i += 1
            End While

            Return sum
        End Function

        Friend Shared Function ArrSum(ByVal arr As Integer()) As Integer
            Return ArrSum(arr, 0, arr.Length)
        End Function

        Friend Shared Function ArrSum(ByVal arr As Integer(), ByVal startIndex As Integer, ByVal len As Integer) As Integer
            Dim sum As Integer = 0

            Dim i As Integer = startIndex
            While arr IsNot Nothing AndAlso i < arr.Length AndAlso i < startIndex + len
                sum += arr(i)
                i += 1
            End While

            Return sum
        End Function

        Friend Sub GetLayoutResizeItems(
            ByVal resizeItem As Infragistics.Win.Layout.ILayoutItem,
            ByVal containerSize As System.Drawing.Size,
            ByRef gridBagLM As GridBagLayoutManager,
            ByRef preferredLayoutSize As System.Drawing.Size,
            ByRef preferredItemDims As GridBagLayoutItemDimensionsCollection,
            ByRef actualItemDims As GridBagLayoutItemDimensionsCollection)

            ' Outputs are reset first, so an early return leaves Nothing and Size.Empty.
            preferredLayoutSize = Size.Empty
            gridBagLM = Nothing
            preferredItemDims = Nothing
            actualItemDims = Nothing

            ' Allow for row sizing.
            '
            If Not (TypeOf resizeItem Is ColumnHeader) AndAlso Not (TypeOf resizeItem Is UltraGridColumn) Then
                Return
            End If

            ' If we are in card view, then if the header is the row sizing area header
            ' then it should have the row heights and the cell area width but not cell
            ' area height.
            '
            If TypeOf resizeItem Is ColumnHeader AndAlso Me.AreColumnHeadersInSeparateLayoutArea Then
                gridBagLM = Me.gridBagHeaderLayoutManager
                preferredItemDims = Me._layoutItemDimensionsHeaderArea
                actualItemDims = preferredItemDims
                preferredLayoutSize = Me._preferredHeaderLayoutSize
            Else
                gridBagLM = Me.gridBagRowLayoutManager
                preferredItemDims = Me._layoutItemDimensionsCellArea
                actualItemDims = preferredItemDims
                preferredLayoutSize = Me._preferredRowLayoutSize
            End If

            ' A container size of 0 on either axis falls back to the preferred layout size.
            If containerSize.Width = 0 Then
                containerSize.Width = preferredLayoutSize.Width
            End If
            If containerSize.Height = 0 Then
                containerSize.Height = preferredLayoutSize.Height
            End If

            ' When resizing a layout item which requires containerSize, pass in the specified
            ' container size in when calculating the layout item dimensions.
            '
            If System.Math.Abs(containerSize.Width - preferredLayoutSize.Width) > 10 OrElse
                System.Math.Abs(containerSize.Height - preferredLayoutSize.Height) > 10 Then
                actualItemDims = gridBagLM.GetLayoutItemDimensions(New LayoutContainerCalcSize(containerSize), Nothing)
            End If
        End Sub

        Private Function GetLayoutItemMaxSize(ByVal item As Infragistics.Win.Layout.ILayoutItem) As System.Drawing.Size
            Dim maxSize As System.Drawing.Size = New System.Drawing.Size(0, 0)

            If TypeOf item Is ColumnHeader Then
                maxSize = DirectCast(item, ColumnHeader).MaximumSize
            ElseIf TypeOf item Is UltraGridColumn Then
                maxSize = DirectCast(item, UltraGridColumn).MaximumSize
            End If

            Return maxSize
        End Function

        Friend Sub GetLayoutItemResizeRange(ByVal resizeItem As Infragistics.Win.Layout.ILayoutItem, ByVal containerSize As System.Drawing.Size, ByRef minWidth As Integer, ByRef maxWidth As Integer, ByRef minHeight As Integer, ByRef maxHeight As Integer)
            minWidth = resizeItem.MinimumSize.Width
            maxWidth = 0
            minHeight = resizeItem.MinimumSize.Height
            maxHeight = 0

            Dim preferredItemDims As GridBagLayoutItemDimensionsCollection = Nothing
            Dim actualItemDims As GridBagLayoutItemDimensionsCollection = Nothing
            Dim gridBagLM As GridBagLayoutManager = Nothing
            Dim preferred As System.Drawing.Size = Size.Empty
            Me.GetLayoutResizeItems(resizeItem, containerSize, gridBagLM, preferred, preferredItemDims, actualItemDims)
            If gridBagLM Is Nothing OrElse preferredItemDims Is Nothing OrElse actualItemDims Is Nothing OrElse
                Not actualItemDims.Exists(resizeItem) Then
                Return
            End If

            Dim actualDims As GridBagLayoutItemDimensionsCollection = actualItemDims
            Dim layoutItemDim As GridBagLayoutItemDimensions = actualDims(resizeItem)

            Dim x As Integer = layoutItemDim.OriginX
            Dim w As Integer = layoutItemDim.SpanX
            Dim y As Integer = layoutItemDim.OriginY
            ' The ranges below are worked out as right and bottom edges in container coordinates.
            ' For example, an item with left 100 and minimum width 20 starts with minR 120. If
            ' another item sharing the same right edge has left 150 and minimum width 30, minR
            ' becomes 180. With no insets, the returned minWidth is then 80.
            Dim h As Integer = layoutItemDim.SpanY

            ' Start off with the min size of the layout item itself.
            '
            Dim minR As Integer = layoutItemDim.Bounds.Left + resizeItem.MinimumSize.Width
            Dim minB As Integer = layoutItemDim.Bounds.Top + resizeItem.MinimumSize.Height

            Dim max As System.Drawing.Size = Me.GetLayoutItemMaxSize(resizeItem)

            ' Add support for MaxSize.
            '
            Dim maxR As Integer = If(max.Width > 0, layoutItemDim.Bounds.Left + max.Width, Integer.MaxValue)
            Dim maxB As Integer = If(max.Height > 0, layoutItemDim.Bounds.Top + max.Height, Integer.MaxValue)

            For columnScrollIndex As Integer = 0 To gridBagLM.LayoutItems.Count - 1
                Dim item As Infragistics.Win.Layout.ILayoutItem = gridBagLM.LayoutItems(columnScrollIndex)

                Dim ldim As GridBagLayoutItemDimensions = If(actualDims.Exists(item), actualDims(item), Nothing)
                If ldim Is Nothing Then
                    Continue For
                End If

                Dim oX As Integer = ldim.OriginX
                Dim sX As Integer = ldim.SpanX
                Dim oY As Integer = ldim.OriginY
                Dim sY As Integer = ldim.SpanY
                Dim insets As Infragistics.Win.Layout.Insets = RowLayoutColumnInfo.GetItemInsetsHelper(item)
                Dim itemMaxSize As System.Drawing.Size = Me.GetLayoutItemMaxSize(item)

                ' Items whose right edge matches the resize item's right edge move together with
                ' it. That includes the resize item itself, so each one's own minimum and maximum
                ' caps the drag.
                If oX + sX = x + w Then
                    minR = System.Math.Max(minR, ldim.Bounds.Left + item.MinimumSize.Width + insets.Right)

                    ' Add support for MaxSize.
                    '
                    If itemMaxSize.Width > 0 Then
                        maxR = System.Math.Min(maxR, ldim.Bounds.Left + itemMaxSize.Width + insets.Right)
                    End If
                ElseIf oX + sX < x + w AndAlso oX + sX > x Then
                    minR = System.Math.Max(minR, ldim.Bounds.Right + insets.Right)
                End If

                If oY + sY = y + h Then
                    minB = System.Math.Max(minB, ldim.Bounds.Top + item.MinimumSize.Height + insets.Bottom)

                    ' Add support for MaxSize.
                    '
                    If itemMaxSize.Height > 0 Then
                        maxB = System.Math.Min(maxB, ldim.Bounds.Top + itemMaxSize.Height + insets.Bottom)
                    End If
                ElseIf oY + sY < y + h AndAlso oY + sY > y Then
                    minB = System.Math.Max(minB, ldim.Bounds.Bottom + insets.Bottom)
                End If
            Next

            Dim resizeItemInsets As Infragistics.Win.Layout.Insets = RowLayoutColumnInfo.GetItemInsetsHelper(resizeItem)

            ' Results are turned back into sizes by taking away the left/top edge and the resize
            ' item's own inset. Minimums never go below 0.
            minWidth = System.Math.Max(0, minR - layoutItemDim.Bounds.Left - resizeItemInsets.Right)
            minHeight = System.Math.Max(0, minB - layoutItemDim.Bounds.Top - resizeItemInsets.Bottom)

            ' Add support for MaxSize.
            '
            If Integer.MaxValue <> maxR Then
                maxWidth = maxR - layoutItemDim.Bounds.Left - resizeItemInsets.Right
            End If

            ' Add support for MaxSize.
            '
            If Integer.MaxValue <> maxB Then
                maxHeight = maxB - layoutItemDim.Bounds.Top - resizeItemInsets.Bottom
            End If
        End Sub

        Friend Function GetLayoutItemPreferredSize(ByVal item As Infragistics.Win.Layout.ILayoutItem) As System.Drawing.Size
            Return item.PreferredSize
        End Function

        Friend Sub SetLayoutItemPreferredSize(ByVal item As Infragistics.Win.Layout.ILayoutItem, ByVal itemSize As System.Drawing.Size, ByVal modifyWidth As Boolean, ByVal modifyHeight As Boolean)
            Dim column As UltraGridColumn = Nothing
            If TypeOf item Is ColumnHeader Then
                column = DirectCast(item, ColumnHeader).Column

                ' Allow row sizing.
                '
                ' The GetPreferredSize function ignores the preferred label height/width and
                ' the passed in size so we need set the preferred label size. Note that we
                ' need to set the width and height to the passed in size instead of the current
                ' preferred size so user's setting of the preferred size get impacted.
                '
                If Not modifyWidth Then
                    itemSize.Width = column.RowLayoutColumnInfo.PreferredLabelSize.Width
                End If
                If Not modifyHeight Then
                    itemSize.Height = column.RowLayoutColumnInfo.PreferredLabelSize.Height
                End If
                column.RowLayoutColumnInfo.PreferredLabelSize = itemSize

                ' Adjust the preferred cell size. Basically restrict the cell size such that
                ' it is less than or equal to the label size on the dimension that was resized.
                '
                If Me.AreColumnHeadersInSeparateLayoutArea Then
                    Dim cz As System.Drawing.Size = column.RowLayoutColumnInfo.PreferredCellSize
                    If Me.CardView Then
                        If modifyHeight AndAlso cz.Height > itemSize.Height Then
                            cz.Height = itemSize.Height
                        End If
                    Else
                        If modifyWidth AndAlso cz.Width > itemSize.Width Then
                            cz.Width = itemSize.Width
                        End If
                    End If
                    column.RowLayoutColumnInfo.PreferredCellSize = cz
                End If
            Else
                ' Anything that is not a ColumnHeader is cast to UltraGridColumn, so other item
                ' types throw InvalidCastException.
                column = DirectCast(item, UltraGridColumn)

                ' Allow row sizing.
                '
                ' The GetPreferredSize function ignores the preferred cell height/width and
                ' the passed in size so we need set the preferred cell size. Note that we
                ' need to set the width and height to the passed in size instead of the current
                ' preferred size so user's setting of the preferred size get impacted.
                '
                If Not modifyWidth Then
                    itemSize.Width = column.RowLayoutColumnInfo.PreferredCellSize.Width
                End If
                If Not modifyHeight Then
                    itemSize.Height = column.RowLayoutColumnInfo.PreferredCellSize.Height
                End If
                column.RowLayoutColumnInfo.PreferredCellSize = itemSize

                ' Adjust the preferred label size. Basically restrict the header size such that
                ' it is less than or equal to the cell size on the dimension that was resized.
                '
                If Me.AreColumnHeadersInSeparateLayoutArea Then
                    Dim hz As System.Drawing.Size = column.RowLayoutColumnInfo.PreferredLabelSize
                    If Me.CardView Then
                        If modifyHeight AndAlso hz.Height > itemSize.Height Then
                            hz.Height = itemSize.Height
                        End If
                    Else
                        If modifyWidth AndAlso hz.Width > itemSize.Width Then
                            hz.Width = itemSize.Width
                        End If
                    End If
                    column.RowLayoutColumnInfo.PreferredLabelSize = hz
                End If
            End If
        End Sub

        Friend Sub ResizeLayoutItem(ByVal resizeItem As Infragistics.Win.Layout.ILayoutItem, ByVal containerSize As System.Drawing.Size, ByVal delta As System.Drawing.Point)
            ' Exit if the resizing delta is 0 because there is nothing more we need to do.
            '
            If 0 = delta.X AndAlso 0 = delta.Y Then
                Return
            End If

            Dim deltaW As Integer = delta.X
            Dim deltaH As Integer = delta.Y

            Dim preferredItemDims As GridBagLayoutItemDimensionsCollection = Nothing
            Dim actualItemDims As GridBagLayoutItemDimensionsCollection = Nothing
            Dim gridBagLM As GridBagLayoutManager = Nothing
            Dim preferred As System.Drawing.Size = Size.Empty
            Me.GetLayoutResizeItems(resizeItem, containerSize, gridBagLM, preferred,
                preferredItemDims, actualItemDims)
            If gridBagLM Is Nothing OrElse preferredItemDims Is Nothing OrElse actualItemDims Is Nothing OrElse
                Not actualItemDims.Exists(resizeItem) Then
                Return
            End If

            Dim actualDims As GridBagLayoutItemDimensionsCollection = actualItemDims
            Dim layoutItemDim As GridBagLayoutItemDimensions = actualDims(resizeItem)

            Dim itemLeft As Integer = layoutItemDim.OriginX
            Dim itemWidth As Integer = layoutItemDim.SpanX
            Dim itemTop As Integer = layoutItemDim.OriginY
            Dim itemHeight As Integer = layoutItemDim.SpanY

            Dim grid As UltraGrid = TryCast(Me.Layout.Grid, UltraGrid)
            ' The Before and After resize events fire only when the owning grid is an UltraGrid.
            ' Other UltraGridBase grids resize without them.
            If grid IsNot Nothing Then
                Dim originalSize As System.Drawing.Size = System.Drawing.Size.Empty
                If TypeOf resizeItem Is UltraGridColumn Then
                    originalSize = DirectCast(resizeItem, UltraGridColumn).CellSizeResolved
                ElseIf TypeOf resizeItem Is HeaderBase Then
                    originalSize = DirectCast(resizeItem, HeaderBase).SizeResolved
                End If

                Dim newSize As System.Drawing.Size = New System.Drawing.Size(originalSize.Width + deltaW, originalSize.Height + deltaH)

                Dim e As BeforeRowLayoutItemResizedEventArgs = New BeforeRowLayoutItemResizedEventArgs(
                    resizeItem, originalSize, newSize)

                grid.FireEvent(GridEventIds.BeforeRowLayoutItemResized, e)

                ' Cancelling leaves every preferred size untouched, and AfterRowLayoutItemResized
                ' is not fired.
                If e.Cancel Then
                    Return
                End If

                ' Sizing event allows developers to control sizing.
                ' 
                If e.NewSize <> newSize Then
                    deltaW = e.NewSize.Width - originalSize.Width
                    deltaH = e.NewSize.Height - originalSize.Height
                End If
            End If

            ' Optimization. To avoid flicker.
            ' 
            Dim gridBase As UltraGridBase = Me.Layout.Grid
            ' The prior value is saved and put back in Finally rather than reset to False, so an
            ' outer caller's suppression survives.
            Dim oldDesignerChangeNotificationsDisabled As Boolean = gridBase IsNot Nothing AndAlso gridBase.DesignerChangeNotificationsDisabled
            If gridBase IsNot Nothing Then
                gridBase.DesignerChangeNotificationsDisabled = True
            End If

            '	changes in the loop below can put the band out of sync
            '	so prevent verification of the row layout cache
            Me.dontVerifyRowLayoutCache = True

            Try
                For i As Integer = 0 To gridBagLM.LayoutItems.Count - 1
                    Dim item As Infragistics.Win.Layout.ILayoutItem = gridBagLM.LayoutItems(i)

                    Dim ldim As GridBagLayoutItemDimensions = If(actualDims.Exists(item), actualDims(item), Nothing)
                    If ldim Is Nothing Then
                        Continue For
                    End If

                    Dim oX As Integer = ldim.OriginX
                    Dim sX As Integer = ldim.SpanX
                    Dim oY As Integer = ldim.OriginY
                    Dim sY As Integer = ldim.SpanY

                    ' Keep track of the width change of the spanning layout items.
                    ' This is scaled change in width / height of the resize column.
                    ' Scaling is done to make sure all the columns get the same change.
                    '
                    Dim widthIncrementScaleFactor As Single = 1.0F
                    Dim heightIncrementScaleFactor As Single = 1.0F
                    Dim originalCurrentItemWidth As Integer = preferredItemDims(item).Bounds.Width
                    Dim originalCurrentItemHeight As Integer = preferredItemDims(item).Bounds.Height
                    Dim originalItemWidth As Integer = ldim.Bounds.Width
                    Dim originalItemHeight As Integer = ldim.Bounds.Height

                    If originalCurrentItemWidth <> originalItemWidth Then
                        widthIncrementScaleFactor = CSng(originalCurrentItemWidth) / CSng(originalItemWidth)
                    End If

                    If originalCurrentItemHeight <> originalItemHeight Then
                        heightIncrementScaleFactor = CSng(originalCurrentItemHeight) / CSng(originalItemHeight)
                    End If

                    ' We need to grow the OX = itemLeft + itemWidth spanning layout items as well.
                    '
                    If ((0 <> deltaW) AndAlso (oX + sX = itemLeft + itemWidth)) OrElse
                        ((0 <> deltaH) AndAlso (oY + sY = itemTop + itemHeight)) Then
                        Dim preferredItemSize As System.Drawing.Size = Me.GetLayoutItemPreferredSize(item)
                        Dim minSize As System.Drawing.Size = item.MinimumSize
                        Dim modifyWidth As Boolean = False
                        Dim modifyHeight As Boolean = False

                        If 0 <> deltaW AndAlso oX + sX = itemLeft + itemWidth Then
                            ' When shrinking, the size is only ever lowered, and when growing it
                            ' is only ever raised. A preferred size already past the target is
                            ' kept.
                            If deltaW < 0 Then
                                preferredItemSize.Width = System.Math.Min(preferredItemSize.Width, CInt(Fix(originalCurrentItemWidth + deltaW * widthIncrementScaleFactor)))
                            Else
                                preferredItemSize.Width = System.Math.Max(preferredItemSize.Width, CInt(Fix(originalCurrentItemWidth + deltaW * widthIncrementScaleFactor)))
                            End If

                            ' Whatever the delta, the result is never allowed below the item's
                            ' MinimumSize.
                            If preferredItemSize.Width < minSize.Width Then
                                preferredItemSize.Width = minSize.Width
                            End If
                            modifyWidth = True
                        End If

                        If 0 <> deltaH AndAlso oY + sY = itemTop + itemHeight Then
                            If deltaH < 0 Then
                                preferredItemSize.Height = System.Math.Min(preferredItemSize.Height, CInt(Fix(originalCurrentItemHeight + deltaH * heightIncrementScaleFactor)))
                            Else
                                preferredItemSize.Height = System.Math.Max(preferredItemSize.Height, CInt(Fix(originalCurrentItemHeight + deltaH * heightIncrementScaleFactor)))
                            End If

                            If preferredItemSize.Height < minSize.Height Then
                                preferredItemSize.Height = minSize.Height
                            End If
                            modifyHeight = True
                        End If

                        Me.SetLayoutItemPreferredSize(item, preferredItemSize, modifyWidth, modifyHeight)
                    End If
                Next
            Finally
                ' This is cleared even when a resize throws. Otherwise the cache would never
                ' rebuild again.
                Me.dontVerifyRowLayoutCache = False
                If gridBase IsNot Nothing Then
                    gridBase.DesignerChangeNotificationsDisabled = oldDesignerChangeNotificationsDisabled
                End If
            End Try

            If grid IsNot Nothing Then
                grid.FireEvent(GridEventIds.AfterRowLayoutItemResized, New AfterRowLayoutItemResizedEventArgs(resizeItem))
            End If
        End Sub

        Friend Sub AutoResizeLayoutItem(ByVal autoResizeItem As Infragistics.Win.Layout.ILayoutItem, ByVal rowsContext As RowsCollection)
            ' sanity check
            If autoResizeItem Is Nothing OrElse Not autoResizeItem.IsVisible Then
                Return
            End If

            Dim autoSizeColumn As UltraGridColumn = Nothing
            If TypeOf autoResizeItem Is UltraGridColumn Then
                autoSizeColumn = DirectCast(autoResizeItem, UltraGridColumn)
            ElseIf TypeOf autoResizeItem Is ColumnHeader Then
                autoSizeColumn = DirectCast(autoResizeItem, ColumnHeader).Column
            End If

            If autoSizeColumn Is Nothing Then
                Return
            End If

            ' make sure the cache is valid
            Me.VerifyRowLayoutCache()

            ' Optimization. To avoid flicker.
            ' 
            Dim gridBase As UltraGridBase = Me.Layout.Grid
            Dim oldDesignerChangeNotificationsDisabled As Boolean = gridBase IsNot Nothing AndAlso gridBase.DesignerChangeNotificationsDisabled
            If gridBase IsNot Nothing Then
                gridBase.DesignerChangeNotificationsDisabled = True
            End If

            '	changes in the loop below can put the band out of sync
            '	so prevent verification of the row layout cache
            Me.dontVerifyRowLayoutCache = True

            Try
                ' Pass 0 sizes cells and pass 1 sizes headers. The header pass runs only when
                ' headers have their own area.
                For cellHeaderIndex As Integer = 0 To 1
                    Dim isHeader As Boolean = 1 = cellHeaderIndex

                    If isHeader AndAlso Not Me.AreColumnHeadersInSeparateLayoutArea Then
                        Continue For
                    End If

                    Dim layoutManager As LayoutManagerBase = Nothing
                    Dim dims As Infragistics.Win.Layout.GridBagLayoutItemDimensionsCollection = Nothing

                    If isHeader Then
                        layoutManager = Me.HeaderLayoutManager
                        dims = Me._layoutItemDimensionsHeaderArea
                    Else
                        layoutManager = Me.RowLayoutManager
                        dims = Me._layoutItemDimensionsCellArea
                    End If

                    If dims Is Nothing Then
                        Continue For
                    End If

                    Dim itemTmp As Infragistics.Win.Layout.ILayoutItem
                    ' With separate areas, each pass uses the column's cell or header, whichever
                    ' one was passed in. Otherwise the passed item is used as is in the single
                    ' pass.
                    If Me.AreColumnHeadersInSeparateLayoutArea Then
                        If isHeader Then
                            itemTmp = autoSizeColumn.Header
                        Else
                            itemTmp = autoSizeColumn
                        End If
                    Else
                        itemTmp = autoResizeItem
                    End If

                    If Not dims.Exists(itemTmp) Then
                        Continue For
                    End If

                    For columnScrollIndex As Integer = 0 To layoutManager.LayoutItems.Count - 1
                        Dim ldimItem As Infragistics.Win.Layout.ILayoutItem = layoutManager.LayoutItems(columnScrollIndex)

                        ' Only visible items whose right edge matches the target's are autosized,
                        ' so a stacked column keeps one width.
                        If ldimItem Is Nothing OrElse Not dims.Exists(ldimItem) OrElse Not ldimItem.IsVisible OrElse
                            (dims(itemTmp).OriginX + dims(itemTmp).SpanX <> dims(ldimItem).OriginX + dims(ldimItem).SpanX) Then
                            Continue For
                        End If

                        Dim column As UltraGridColumn = If(TypeOf ldimItem Is UltraGridColumn, DirectCast(ldimItem, UltraGridColumn),
                            If(TypeOf ldimItem Is ColumnHeader, DirectCast(ldimItem, ColumnHeader).Column, Nothing))

                        If column Is Nothing Then
                            Continue For
                        End If

                        Dim isCell As Boolean = TypeOf ldimItem Is UltraGridColumn
                        Dim isLabel As Boolean = TypeOf ldimItem Is ColumnHeader

                        Dim calculatedWidth As Integer = -1
                        ' The mode always comes from the column being autosized, not from each
                        ' matched column.
                        Dim resolvedAutoSizeMode As ColumnAutoSizeMode = autoSizeColumn.AutoSizeModeResolved

                        ' SiblingRowsOnly without a rowsContext is handled by the final branch,
                        ' the same as any other mode that is not None.
                        If ColumnAutoSizeMode.SiblingRowsOnly = resolvedAutoSizeMode AndAlso rowsContext IsNot Nothing Then
                            calculatedWidth = column.PerformAutoResizeHelper(rowsContext, 0, False, isLabel, isCell)
                        ElseIf ColumnAutoSizeMode.AllRowsInBand = resolvedAutoSizeMode Then
                            calculatedWidth = column.PerformAutoResizeHelper(Nothing, 0, False, isLabel, isCell)
                        ElseIf ColumnAutoSizeMode.None <> resolvedAutoSizeMode Then
                            calculatedWidth = column.PerformAutoResizeHelper(Nothing, -1, False, isLabel, isCell)
                        End If

                        ' A result of 0 or less leaves the sizes unchanged. Only the width is
                        ' replaced and the height is kept.
                        If calculatedWidth > 0 Then
                            If TypeOf ldimItem Is ColumnHeader Then
                                column.RowLayoutColumnInfo.PreferredLabelSize = New System.Drawing.Size(calculatedWidth, column.RowLayoutColumnInfo.PreferredLabelSize.Height)
                            ElseIf TypeOf ldimItem Is UltraGridColumn Then
                                column.RowLayoutColumnInfo.PreferredCellSize = New System.Drawing.Size(calculatedWidth, column.RowLayoutColumnInfo.PreferredCellSize.Height)
                            End If
                        End If
                    Next
                Next
            Finally
                ' This is cleared even on exception, so later reads can rebuild the cache.
                Me.dontVerifyRowLayoutCache = False
                If gridBase IsNot Nothing Then
                    gridBase.DesignerChangeNotificationsDisabled = oldDesignerChangeNotificationsDisabled
                End If
            End Try
        End Sub

        Friend Function CreateGridBagLayoutManager() As Infragistics.Win.Layout.GridBagLayoutManager
            Dim layoutManager As Infragistics.Win.Layout.GridBagLayoutManager = New Infragistics.Win.Layout.GridBagLayoutManager()

            ' Every band manager is made here with the same settings, so the cell, header and
            ' summary grids size alike.
            layoutManager.ExpandToFitWidth = True
            layoutManager.ExpandToFitHeight = True
            layoutManager.LayoutMode = Infragistics.Win.Layout.GridBagLayoutMode.LeftToRight

            Return layoutManager
        End Function

        Friend Function GetCachedLayoutContainerCellArea() As LayoutContainerCellArea
            ' Get the cached copy of the row layout container as needed
            '
            If Me._layoutContainerCellArea Is Nothing Then
                ' The container is created once and reused. Callers must call Initialize before
                ' each layout.
                Me._layoutContainerCellArea = LayoutContainerCellArea.CreateEmpty()
            End If

            Return Me._layoutContainerCellArea
        End Function

        Friend Function GetCachedLayoutContainerHeaderArea() As LayoutContainerHeaderArea
            ' Get the cached copy of the header layout container as needed
            '
            If Me._layoutContainerHeaderArea Is Nothing Then
                Me._layoutContainerHeaderArea = LayoutContainerHeaderArea.CreateEmpty()
            End If

            Return Me._layoutContainerHeaderArea
        End Function

#End Region ' Constrained Row Layout Methods (Col Span and Row Span)

    End Class
End Namespace
