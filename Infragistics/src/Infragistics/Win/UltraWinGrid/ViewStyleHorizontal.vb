Imports System.Drawing
Imports System.Windows.Forms

Namespace Infragistics.Win.UltraWinGrid

#Region "ViewStyleHorizontal Class"

    ''' <summary>
    ''' Derived from the ViewStyleBase class. Implements the actual layout for the
    ''' horizontal view style.
    ''' </summary>
    Friend Class ViewStyleHorizontal
        Inherits ViewStyleMultiBase

#Region "Constructor"

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        ''' <param name="layout">
        ''' The layout object that owns this style object.
        ''' </param>
        Friend Sub New(ByVal layout As UltraGridLayout)
            MyBase.New(layout)
        End Sub 'New


#End Region ' Constructor

#Region "Extended Properties"

#Region "HasMultiRowTiers"

        ''' <summary>
        ''' In this style, rows of a parent and its child bands sit side by side, so one tier can
        ''' hold several rows.
        ''' </summary>
        Friend Overrides ReadOnly Property HasMultiRowTiers() As Boolean
            Get
                Return True
            End Get
        End Property

#End Region ' HasMultiRowTiers

#End Region ' Extended Properties

#Region "Overrides"

#Region "FitColumnsToWidth"

        ''' <summary>
        ''' Scales column widths so the widest chain of bands fills the grid's client width. Does
        ''' nothing unless AutoFitAllColumns is set and the grid control has been created and has a
        ''' non-empty client area.
        ''' </summary>
        Friend Overrides Sub FitColumnsToWidth()
            If Not Me.Layout.AutoFitAllColumns Then
                Return
            End If

            ' Use the Grid's client rect instead of grid element's rect for consistency with the scrollbars.
            '
            If Me.Layout.Grid Is Nothing OrElse Not Me.Layout.Grid.Created Then
                Return
            End If

            Dim rect As Rectangle = Me.Layout.Grid.ClientRectangle

            If rect.IsEmpty Then
                Return
            End If

            ' Room is always reserved for the vertical scroll bar, whether or not it is showing.
            ' For example Right 800, scroll bar 17 and border 2 give 781.
            Dim presentationWidth As Integer = rect.Right - SystemInformation.VerticalScrollBarWidth - Me.Layout.GetBorderThickness(Me.Layout.BorderStyleResolved)

            If presentationWidth <= 0 Then
                Return
            End If

            ' Create an array to store data on the max band extent per level
            ' Also get the last visible level and last visible level with data rows
            Dim bandExtents() As Integer = New Integer(Me.Layout.Bands.Count - 1) {}
            Dim newWidth As Integer = 0
            Dim lastVisibleLevel As Integer = -1
            Dim lastVisibleLevelWithRows As Integer = -1

            ' loop through the bands that are visible and getting data for the array, and last visible members
            Dim i As Integer
            For i = 0 To Me.Layout.Bands.Count - 1

                Dim band As UltraGridBand = Me.Layout.Bands(i)
                If Not band.HiddenResolved Then
                    Dim level As Integer = band.HierarchicalLevel

                    lastVisibleLevel = Math.Max(level, lastVisibleLevel)
                    ' Card view bands still raise lastVisibleLevel, but they add no width of their
                    ' own.
                    If Not band.CardView Then

                        lastVisibleLevelWithRows = Math.Max(level, lastVisibleLevelWithRows)

                        ' The extent of the band is the extent of it's pre-row region.
                        ' The extent of the layout is the sum of the origin and extent of last band.
                        '
                        newWidth = Math.Max(newWidth, band.GetOrigin(BandOrigin.PreRowArea) + band.GetExtent(BandOrigin.PreRowArea))

                        ' store the max extent of each band
                        bandExtents(level) = Math.Max(bandExtents(level), band.GetExtent(BandOrigin.PreRowArea))
                    End If
                End If
            Next

            ' if there are no rows to apply to the layout then return
            If lastVisibleLevelWithRows < 0 Then
                Return
            End If

            ' if we have more levels of child rows
            If lastVisibleLevel > lastVisibleLevelWithRows Then

                ' if we do, increate the length accordingly, estimating the average
                ' band width based on the widths of the levels we have rows for.
                ' loop thru the levels that we show rows for and add up the extents
                '
                Dim totalWidth As Integer = 0
                Dim j As Integer
                For j = 0 To lastVisibleLevelWithRows
                    totalWidth += bandExtents(j)
                Next j

                ' get the average width in layout levels for band.
                '
                Dim averageLevelWidth As Integer = totalWidth \ (lastVisibleLevelWithRows + 1)

                newWidth += averageLevelWidth * (lastVisibleLevel - lastVisibleLevelWithRows)
            End If

            ' if the width hasn't changed then make no changes
            '
            If newWidth = presentationWidth Then
                Return
            End If

            ' get a ratio with which to adjust the band
            ' origin and extent of the bands
            '
            Dim ratio As Double = CDbl(presentationWidth) / CDbl(newWidth)

            For k As Integer = 0 To Me.Layout.Bands.Count - 1

                Dim band As UltraGridBand = Me.Layout.Bands(k)

                If Not band.HiddenResolved AndAlso Not band.CardView Then
                    Dim level As Integer = band.HierarchicalLevel
                    Dim bandWidth As Integer

                    ' The deepest level takes the full width, so integer truncation never leaves a
                    ' gap at the right edge.
                    If level = lastVisibleLevel Then
                        ' just set the band width to the presentation width
                        bandWidth = presentationWidth
                    Else
                        ' loop thru the levels from the first thru this level
                        ' and add up the extents
                        Dim totalWidth As Integer = 0

                        Dim j As Integer
                        For j = 0 To level
                            totalWidth += bandExtents(j)
                        Next j

                        ' Other bands get the scaled total of the level extents up to and
                        ' including their own level. With the numbers above, level 0 gets
                        ' Fix(0.781 * 200) = 156 and level 1 gets Fix(0.781 * 500) = 390.
                        bandWidth = CInt(Fix(ratio * CDbl(totalWidth)))
                    End If

                    ' adjust the band's column widths
                    '
                    band.FitColumnsToWidth(bandWidth)

                    ' reset the origins for this band and descendants
                    band.ResetBandOrigins(True)

                End If
            Next
        End Sub 'FitColumnsToWidth

#End Region ' FitColumnsToWidth

#Region "RecreateHeaderList"

        ' NOTE: in the horizontal view style, we won't do more than is
        ' necessary so we can optimize for speed
        '
        Friend Overrides Function RecreateHeaderList(ByVal csr As ColScrollRegion) As Boolean

            ' first clear the list
            ' 
            csr.VisibleHeaders.InternalClear()

            ' if the layout is empty or we don't have
            ' any columns to display then just return
            ' 
            If csr.Layout.Bands.Count < 1 Then
                Return False
            End If

            Dim rangeAdded As Boolean = False
            Dim presentationWidth As Integer = csr.Extent
            Dim scrollPosition As Integer = csr.Position
            Dim origin As Integer
            Dim extent As Integer

            ' When the csr has exclusive items, the headers are scrolled with the
            ' data area, the same way as without fixed headers.
            '
            If csr.Layout.UseFixedHeaders AndAlso Not csr.HasExclusiveItems Then

                For i As Integer = 0 To csr.Layout.Bands.Count - 1
                    Dim band As UltraGridBand = csr.Layout.Bands(i)

                    If Not band.HiddenResolved Then
                        Dim startBandOrigin As Integer = scrollPosition


                        UltraGridBand.GetBandOriginExtent_HorizontalViewStyle(band, csr, startBandOrigin, origin, extent)

                        rangeAdded = Me.AddBandHeaders(csr, band) OrElse rangeAdded
                    End If
                Next
            Else
                For i As Integer = 0 To csr.Layout.Bands.Count - 1
                    Dim band As UltraGridBand = csr.Layout.Bands(i)
                    origin = csr.GetBandOrigin(band)
                    extent = csr.GetBandExtent(band)

                    ' Only bands that end left of the scroll position are skipped. Unlike the
                    ' vertical style, there is no right-hand cut-off.
                    If Not band.HiddenResolved AndAlso origin + extent >= scrollPosition Then
                        ' rangeAdded stays on the right of OrElse so that AddBandHeaders runs for
                        ' every band.
                        rangeAdded = Me.AddBandHeaders(csr, band) OrElse rangeAdded
                    End If
                Next
            End If

            ' Call the AfterHeaderListCreated event of the csr
            ' to allow them to set the indexes and metrics of the
            ' exclusive items.
            '
            OnAfterHeaderListCreated(csr)

            Return rangeAdded
        End Function 'RecreateHeaderList

#End Region 'RecreateHeaderList

#Region "OrientVisibleRow"

#Region "OrientVisibleRowForward"

        ''' <summary>
        ''' Records the row's band for its level when that level has no band yet. Empty levels above
        ''' it are then filled from the band's parent chain, stopping at the first level that is
        ''' already set. For example a first row at level 2 fills levels 2, 1 and 0 with the band,
        ''' its parent and its grandparent.
        ''' </summary>
        Protected Sub SetContextHeaderArray(ByRef context As VisibleRowFetchRowContext, ByVal visibleRow As VisibleRow)
            ' Capture the header band in the header band array if no header band
            ' has been captured for this particular level
            '
            Dim level As Integer = visibleRow.Band.HierarchicalLevel

            If context.headerBands(level) Is Nothing Then
                context.headerBands(level) = visibleRow.Band
                While level > 0 AndAlso context.headerBands(level - 1) Is Nothing
                    level -= 1
                    context.headerBands(level) = context.headerBands(level + 1).ParentBand
                End While
            End If
        End Sub

        ''' <summary>
        ''' Scrolling down, a child row is placed beside its parent on the same tier. Other rows
        ''' start a new tier below.
        ''' </summary>
        Protected Overrides Sub OrientVisibleRowForward(ByRef context As VisibleRowFetchRowContext, ByVal visibleRow As VisibleRow)
            visibleRow.HasHeader = False
            visibleRow.PostRowSpacing = 0

            If context.lastRowInserted Is Nothing Then
                Dim origTop As Integer = visibleRow.GetTop()

                visibleRow.Tier = 0
                ' The first row is placed below the fixed header area.
                visibleRow.SetTop(Me.GetFixedHeaderHeight(True) + context.rowScrollRegion.ScrollOffset)

                visibleRow.SpecialFlags = Me.CalculateRowSpecialFlags(visibleRow, context.lastRowInserted)

                ' The row's visible ancestors move by the same amount, so they keep lining up with
                ' it.
                Dim yDiff As Integer = visibleRow.GetTop() - origTop
                Dim visRow As VisibleRow = visibleRow.ParentVisibleRow
                While visRow IsNot Nothing AndAlso yDiff <> 0
                    visRow.SetTop(visRow.GetTop() + yDiff)
                    visRow = visRow.ParentVisibleRow
                End While

                SetContextHeaderArray(context, visibleRow)

                Return
            End If

            Dim tier As Integer = context.lastRowInserted.Tier
            Dim sameTier As Boolean = False
            Dim spaceAdded As Boolean = False
            Dim onSameLevel As Boolean = False
            Dim row As UltraGridRow = visibleRow.Row
            Dim lastRow As UltraGridRow = context.lastRowInserted.Row

            If row.Band Is lastRow.Band Then
                ' if the rows are on the same band then we're on the same tier
                ' because we'd already have created a header
                '
                sameTier = True
                ' OrigTop and the total height with True are used so that rows of one band stack
                ' directly.
                visibleRow.SetTop(context.lastRowInserted.OrigTop + context.lastRowInserted.GetTotalHeight(True))
            Else
                ' if the current row's band has siblings then we have to draw a header
                ' NOTE: not all situations where have sibling bands will result
                ' in header rows getting drawn. But if there are no sibling bands
                ' then no header rows will get drawn.
                '
                onSameLevel = row.Band.HasSiblingBands

                ' In row layout functionality, we can have multiple bands on the same level.
                If Not onSameLevel Then
                    For bandIndex As Integer = 0 To Me.Layout.Bands.Count - 1
                        Dim band As UltraGridBand = Me.Layout.Bands(bandIndex)

                        If Not band.HiddenResolved Then
                            If Not ((band Is row.Band) OrElse band.HierarchicalLevel <> row.Band.HierarchicalLevel) Then
                                onSameLevel = True
                                Exit For
                            End If

                            If Not ((band Is row.Band) OrElse band.HierarchicalLevel >= row.Band.HierarchicalLevel OrElse row.Band.IsDescendantOfBand(band)) Then
                                onSameLevel = True
                                Exit For
                            End If
                        End If
                    Next
                End If

                ' if the visible row's parent is the last added row then
                ' it needs to be on the the same tier
                '
                If visibleRow.ParentVisibleRow Is context.lastRowInserted Then
                    sameTier = False
                    ' A child row starts level with its parent row, on the parent's tier.
                    visibleRow.SetTop(visibleRow.ParentVisibleRow.OrigTop)
                Else
                    sameTier = True
                    spaceAdded = True

                    ' if they dont actually have the same parent then we have to do an
                    ' indepth calculation to get the bottom of the greatest common parent
                    '
                    Dim commonParent As UltraGridRow = row.GetCommonParent(lastRow)
                    ' The new tier starts below the lowest of the last row and its visible
                    ' ancestors, up to but not including the common parent. This keeps it clear of
                    ' taller parent rows.
                    Dim yPos As Integer = context.lastRowInserted.GetTop() + context.lastRowInserted.GetTotalHeight(True)
                    Dim visRow As VisibleRow = context.lastRowInserted.ParentVisibleRow

                    ' set space added to false if the rows are the same tier and
                    ' if this row's band comes after the prior one's band
                    '
                    If visRow IsNot Nothing AndAlso visRow.Tier = context.lastRowInserted.Tier AndAlso context.lastRowInserted.Band.HierarchicalLevel < visibleRow.Band.HierarchicalLevel Then
                        spaceAdded = False
                    End If

                    While visRow IsNot Nothing AndAlso commonParent IsNot visRow.Row
                        yPos = Math.Max(yPos, visRow.GetTop() + visRow.GetTotalHeight(False))

                        visRow = visRow.ParentVisibleRow
                    End While

                    visibleRow.SetTop(yPos + If(spaceAdded, Me.Layout.InterBandSpacing, 0))

                    ' We need to add space before this row when it moves down to a new parent.
                    spaceAdded = True
                End If
            End If

            ' The tier only advances when a new row line starts. A child beside its parent keeps
            ' the parent's tier.
            If sameTier Then
                tier += 1
            End If

            visibleRow.Tier = tier
            ' The spacing is stored on the prior row, as in the vertical style. It is
            ' InterBandSpacing only when a new tier starts under a different parent, and 0 for
            ' same-band and child rows.
            context.lastRowInserted.PostRowSpacing = If(spaceAdded, Me.Layout.InterBandSpacing, 0)
            Dim setHeader As Boolean = False

            ' The extra pixel keeps a row sitting right under the fixed header area from getting
            ' its own header.
            If onSameLevel AndAlso visibleRow.OrigTop > Me.GetFixedHeaderHeight(False) + 1 Then
                Dim level As Integer = visibleRow.Band.HierarchicalLevel

                ' The first time a level is reached, it is seeded with the first visible band at
                ' that level that fits the current branch.
                If context.headerBands(level) Is Nothing Then
                    For i As Integer = 0 To Me.Layout.Bands.Count - 1
                        Dim band As UltraGridBand = Me.Layout.Bands(i)

                        If Not band.HiddenResolved AndAlso band.HierarchicalLevel = level Then
                            ' Only use this band if it descends from the last visible band
                            ' on the previous level that is still in play.
                            If level > 0 Then
                                Dim lastVisibleBandOnPreviousLevel As UltraGridBand = Nothing

                                ' Looks for the nearest earlier visible row one level up that is
                                ' not an ancestor of this row. The search starts at the row's own
                                ' level and moves to shallower levels.
                                For levelCounter As Integer = level To 0 Step -1

                                    For rowIndex As Integer = 0 To context.rowScrollRegion.VisibleRows.Count - 1

                                        Dim visibleRowOnPreviousLevel As VisibleRow = context.rowScrollRegion.VisibleRows(rowIndex)

                                        ' Exit For only leaves the rowIndex loop. The levelCounter
                                        ' loop goes on with the next shallower level.
                                        If visibleRowOnPreviousLevel Is visibleRow Then
                                            ' If we get to this visible row, we know that the object we are processing
                                            ' is on a different branch than the rest of the objects, so we can exit the loops.
                                            Exit For
                                        End If

                                        If row.IsDescendantOf(visibleRowOnPreviousLevel.Row) = False AndAlso visibleRowOnPreviousLevel.Row.Band.HierarchicalLevel = levelCounter - 1 Then
                                            lastVisibleBandOnPreviousLevel = visibleRowOnPreviousLevel.Row.Band
                                            Exit For
                                        End If
                                    Next

                                    If lastVisibleBandOnPreviousLevel IsNot Nothing Then
                                        Exit For
                                    End If
                                Next


                                If lastVisibleBandOnPreviousLevel IsNot Nothing AndAlso band.IsDescendantOfBand(lastVisibleBandOnPreviousLevel) = False Then
                                    Continue For
                                End If
                            End If

                            context.headerBands(level) = band
                            Exit For
                        End If
                    Next
                End If

                ' A header is drawn only when this band differs from the band last recorded for
                ' the level. Recording it keeps the following rows of the same band from repeating
                ' the header.
                If context.headerBands(level) IsNot visibleRow.Band Then
                    context.headerBands(level) = visibleRow.Band
                    setHeader = True
                End If
            ElseIf tier = 0 Then
                ' Rows on the first tier without headers still record their band chain, so later
                ' rows compare against it.
                SetContextHeaderArray(context, visibleRow)
            End If

            If visibleRow Is Me.lastVisibleRowHadHeaders Then
                setHeader = True
            End If

            visibleRow.HasHeader = setHeader
            visibleRow.SpecialFlags = Me.CalculateRowSpecialFlags(visibleRow, context.lastRowInserted)

            If context.lastRowInserted IsNot Nothing Then
                Me.AlignTopsOfSameTierRows(visibleRow)
            End If

            Me.SetNextCrossBandSibling(context, visibleRow)
        End Sub

#Region "AlignTopsOfSameTierRows"

        ' Aligns the tops of the row and its ancestors on the same tier, so that
        ' when any one of the siblings is resized, they all get resized.
        '
        Protected Sub AlignTopsOfSameTierRows(ByVal visibleRow As VisibleRow)
            ' Only worry about previous rows once we get past the first row in group of
            ' sibling rows, or sibling bands.
            '
            If visibleRow.HasPrevSibling OrElse visibleRow.Row.HasSiblingInPrevSiblingBand(True) Then
                Return
            End If

            Dim currentTier As Integer = visibleRow.Tier

            ' Get the top from the original layout so that when scrolling down, top of
            ' the row we removed is preserved and to keep the implementation consistent
            ' in both directions.
            '
            Dim top As Integer = visibleRow.GetTopOfRow(False)

            ' Keeps track of whether any ancestor was taken into account. If so then
            ' the row's height is reset so that it can accomodate the new top.
            '
            Dim resized As Boolean = False

            ' Stop when the row's Tier is different or when we encounter the first
            ' row that has the previous sibling or a previous sibling band.
            '
            Dim ancestor As VisibleRow = visibleRow.ParentVisibleRow
            ' The common top is the lowest top among the row and its same-tier ancestors. For
            ' example a row at 40 and a parent at 46 are both set to 46.
            While ancestor IsNot Nothing AndAlso ancestor.Tier = currentTier
                ' If any of the ancestors got resized therefore their top and bottom 
                ' may have changed then include that in the top calculation.
                ' 
                resized = True


                ' Use GetTopOfRow to make sure that we exclude the pre row spacing.
                '
                top = Math.Max(top, ancestor.GetTopOfRow(False))

                ' If the row or band has a previous sibling row or band then we know that
                ' the group of rows at the current level is complete. For example with
                ' following data structure, if we are asked to align the tops of all the
                ' OrderDetails row tops, the loop below will find row 10 and its ancestors
                ' and their tops will all be aligned. Row 11's parent is row 10 which has
                ' prev sibling and therefore we will have stopped. Only the tops of the
                ' first group of bands or rows and their ancestors should be aligned.
                ' 
                ' Orders {
                '    Order10246row10 {
                '       OrderDetailsrow10 { data columns }
                '    }
                '    Order10246row11 {
                '       Shippers { data columns }
                '       OrderDetailsrow11 { data columns }
                '    }
                '    Order10247row12 {
                '       OrderDetailsrow12 { data columns }
                '    }
                ' }
                '
                If ancestor.Row.HasPrevSibling(True, IncludeRowTypes.SpecialRows) OrElse ancestor.Row.HasSiblingInPrevSiblingBand(True) Then
                    Exit While
                End If

                ancestor = ancestor.ParentVisibleRow
            End While

            visibleRow.SetTopOfRow(top, False)

            ' Use SetTopOfRow to make sure that we exclude the pre row spacing.
            '
            ancestor = visibleRow.ParentVisibleRow
            While ancestor IsNot Nothing AndAlso ancestor.Tier = currentTier
                ancestor.SetTopOfRow(top, False)

                ' If the row or band has a previous sibling row or band then we know that
                ' the group of rows at the current level is complete. Special rows are
                ' taken into account too.
                ' 
                If ancestor.Row.HasPrevSibling(False, True, IncludeRowTypes.SpecialRows) OrElse ancestor.Row.HasSiblingInPrevSiblingBand(True) Then
                    Exit While
                End If

                ancestor = ancestor.ParentVisibleRow
            End While


            ' A new top can change the row's height, so it is recalculated from BaseHeight
            ' whenever an ancestor took part.
            If resized Then
                ' Force the row to recalculate its height as it may have changed 
                ' because its top changed.
                ' 
                visibleRow.Row.SetHeight(visibleRow.Row.BaseHeight, False)


            End If
        End Sub

#End Region ' AlignTopsOfSameTierRows

#End Region 'OrientVisibleRowForward

#Region "OrientVisibleRowBackward"

        ''' <summary>
        ''' Scrolling up, rows arrive bottom first. Their tops are set relative to the row inserted
        ''' before them, which lies below.
        ''' </summary>
        Protected Overrides Sub OrientVisibleRowBackward(ByRef context As VisibleRowFetchRowContext, ByVal visibleRow As VisibleRow)
            visibleRow.HasHeader = False
            visibleRow.PostRowSpacing = 0

            ' first row is the lowest in the grid...
            ' 
            If context.lastRowInserted Is Nothing Then
                ' Tiers count down from 5000 while scrolling up, so they stay distinct from the
                ' tiers counted up from 0.
                visibleRow.Tier = 5000
                visibleRow.SetTop(context.regionHeight - visibleRow.GetTotalHeight())

                ' Since this method is only called when scrolling up, we don't need 
                ' to check if the visibleRow is the last row or the first row.
                '
                If Me.GetFixedHeaderHeight(False) >= visibleRow.OrigTop + context.rowScrollRegion.ScrollOffset Then
                    visibleRow.SetTop(Me.GetFixedHeaderHeight() + context.rowScrollRegion.ScrollOffset)
                End If

                Return
            End If

            Dim tier As Integer = context.lastRowInserted.Tier
            Dim sameTier As Boolean = False
            Dim spaceAdded As Boolean = False
            Dim onSameLevel As Boolean = False
            Dim row As UltraGridRow = visibleRow.Row
            ' Use lastRowInserted.Row since if the last visible rows are group-by
            ' rows, they will be for the same band even though the rows in reality
            ' may not belong to the same band.
            '
            Dim lastRow As UltraGridRow = context.lastRowInserted.Row

            ' if the rows are on the same band then we're on the same tier
            ' because we'd already have created a header
            '
            If row.Band Is lastRow.Band Then
                sameTier = True
                visibleRow.SetTop(context.lastRowInserted.GetTop() - visibleRow.GetTotalHeight())

                ' Use GetFixedHeaderHeight instead of having hardcoded 0.
                '
                If Me.GetFixedHeaderHeight(False) >= visibleRow.GetTop() + context.rowScrollRegion.ScrollOffset Then
                    visibleRow.SetTop(Me.GetFixedHeaderHeight() + context.rowScrollRegion.ScrollOffset)
                End If
            Else
                ' if the current row's band has siblings then we have to draw a header
                ' NOTE: not all situations where have sibling bands will result
                ' in header rows getting drawn. But if there are no sibling bands
                ' then no header rows will get drawn.
                '
                onSameLevel = lastRow.Band.HasSiblingBands

                ' if the visible row's parent is the last added row then
                ' it needs to be on the the same tier
                '
                If context.lastRowInserted.ParentVisibleRow Is visibleRow Then
                    sameTier = False
                    visibleRow.SetTop(context.lastRowInserted.GetTop())
                Else
                    sameTier = True
                    spaceAdded = True
                    visibleRow.SetTop(context.lastRowInserted.GetTop() - visibleRow.GetTotalHeight())

                    ' Use GetFixedHeaderHeight instead of having hardcoded 0.
                    '
                    If Me.GetFixedHeaderHeight(False) >= visibleRow.GetTop() + context.rowScrollRegion.ScrollOffset Then
                        visibleRow.SetTop(Me.GetFixedHeaderHeight() + context.rowScrollRegion.ScrollOffset)
                    End If

                    ' if they dont actually have the same parent then we have to do an
                    ' indepth calculation to get the bottom of the greatest common parent
                    '
                    Dim commonParent As UltraGridRow = lastRow.GetCommonParent(row)
                    Dim yPos As Integer = visibleRow.GetTop() + visibleRow.GetTotalHeight()
                    Dim visRow As VisibleRow = visibleRow.ParentVisibleRow

                    While visRow IsNot Nothing
                        If commonParent Is visRow.Row Then
                            Exit While
                        End If

                        yPos = Math.Max(yPos, visRow.GetTop() + visRow.GetTotalHeight())

                        visRow = visRow.ParentVisibleRow
                    End While

                    ' The row below is moved down past the lowest of this row and its ancestors,
                    ' up to the common parent, plus InterBandSpacing.
                    context.lastRowInserted.SetTop(yPos + Me.Layout.InterBandSpacing)
                End If
            End If

            If sameTier Then
                tier -= 1
            End If

            visibleRow.Tier = tier
            ' Set the post row spacing on the visible row that is being currently 
            ' inserted to take into account the last row insertion. This is similar to 
            ' how we handle the forward incremental scrolling (See OrientVisibleRowForward).
            '
            visibleRow.PostRowSpacing = If(spaceAdded, Me.Layout.InterBandSpacing, 0)
            ' set header to true if the last band was expanded and the band
            ' of the added row is a parent
            '
            ' Use the GetFixedHeaderHeight method to take into account OutlookGroupBy
            ' group-by row style.
            '
            context.lastRowInserted.HasHeader = onSameLevel AndAlso context.lastRowInserted.GetTop() > Me.GetFixedHeaderHeight(False) + 1

            If context.lastRowInserted IsNot Nothing Then
                ' The row below is aligned now, after this row and its ancestors have their tops.
                Me.AlignTopsOfSameTierRows(context.lastRowInserted)
            End If
        End Sub

#End Region 'OrientVisibleRowBackward

#End Region 'OrientVisibleRow

#Region "AdjustDescendantBandOrigins"

        ''' <summary>
        ''' Shifts every visible band after the given band in Bands order that has it anywhere in
        ''' its parent chain. Bands listed before it and hidden bands are never shifted.
        ''' </summary>
        Friend Overrides Sub AdjustDescendantBandOrigins(ByVal band As UltraGridBand, ByVal adjustment As Integer)


            Dim getChild As Boolean = False
            For i As Integer = 0 To Me.Layout.Bands.Count - 1
                If Not Me.Layout.Bands(i).HiddenResolved Then
                    ' we want to adjust all child bands of this band
                    '
                    If Me.Layout.Bands(i) Is band Then
                        ' found it, the bands that follow may be its descendants
                        '
                        getChild = True

                    ElseIf getChild Then
                        Dim parentBand As UltraGridBand = Me.Layout.Bands(i).ParentBand

                        While parentBand IsNot Nothing

                            If band Is parentBand Then
                                Me.Layout.Bands(i).AdjustOrigin(adjustment)
                                Exit While
                            End If

                            parentBand = parentBand.ParentBand
                        End While
                    End If
                End If
            Next
        End Sub

#End Region 'AdjustDescendantBandOrigins

#Region "AdjustBandOrigin"

        ''' <summary>
        ''' A child band starts at its parent's right edge, for example parent origin 0 and extent
        ''' 150 give 150. This holds only when the parent is priorBand or one of its ancestors.
        ''' Otherwise the origin stays 0.
        ''' </summary>
        Friend Overrides Sub AdjustBandOrigin(ByVal band As UltraGridBand, ByVal priorBand As UltraGridBand, ByRef origin As Integer)

            origin = 0

            While priorBand IsNot Nothing
                ' find the corresponding band in the prior's ancestors
                ' 
                If priorBand Is band.ParentBand Then
                    ' OK, we found the band...set the origin to that of the parent band plus parent's extent
                    origin = band.ParentBand.GetOrigin() + band.ParentBand.GetExtent()
                    Return
                End If

                ' go up one level
                '
                priorBand = priorBand.ParentBand
            End While
        End Sub

#End Region 'AdjustBandOrigin

#Region "AdjustExclusiveMetrics"

        Friend Overrides Sub AdjustExclusiveMetrics(ByVal csr As ColScrollRegion, ByVal header As HeaderBase, ByVal priorHeader As HeaderBase)
            ' all exclusive headers should be placed at the left side of the row selectors
            ' or in the case of not showing row selectors, at the left border of the band
            '
            Dim extent As Integer

            If priorHeader IsNot Nothing Then
                ' The band preceeding this band's band's parent is not same as the prior header's
                ' band
                '
                If header.Band IsNot priorHeader.Band AndAlso header.Band.ParentBand IsNot priorHeader.Band Then
                    ' place it to the right of the parent band's pre row region
                    '
                    extent = csr.GetBandOrigin(header.Band.ParentBand) + csr.GetBandExtent(header.Band.ParentBand)
                Else
                    ' otherwise, it is just to the right of the prior header
                    '
                    extent = priorHeader.Origin + priorHeader.Extent
                End If
            Else
                ' The first header always starts at 0.
                extent = 0
            End If

            Me.SetExclusiveMetrics(header, extent)
        End Sub

#End Region 'AdjustExclusiveMetrics

#Region "GetFixedHeaderBands"

        ''' <summary>
        ''' Fills headerBands by hierarchical level and sets headerBandCount to the number of levels
        ''' filled. The array must have room for the deepest level.
        ''' </summary>
        Friend Overrides Sub GetFixedHeaderBands(ByVal visibleRows As VisibleRowsCollection, ByVal headerBands() As UltraGridBand, ByRef headerBandCount As Integer)


            headerBandCount = 0

            If Me.Layout.Bands.Count < 1 Then
                Return
            End If

            ' Loop over the rows of the first tier and use the last of them to
            ' determine the bands that should get fixed headers.
            '
            Dim level As Integer = 0
            ' Uses the last row of the first tier, stopping at a card area. That row lies deepest
            ' in the side-by-side group.
            Dim firstVisRow As VisibleRow = If(visibleRows.Count > 0, visibleRows(0), Nothing)
            Dim firstBand As UltraGridBand = Nothing
            If firstVisRow IsNot Nothing Then
                Dim tier As Integer = firstVisRow.Tier

                For i As Integer = 0 To visibleRows.Count - 1
                    If visibleRows(i).IsCardArea OrElse visibleRows(i).Tier <> tier Then
                        Exit For
                    End If
                    firstVisRow = visibleRows(i)
                Next
            End If

            If firstVisRow IsNot Nothing Then
                Dim row As UltraGridRow = firstVisRow.Row
                firstBand = row.Band
                level = row.Band.HierarchicalLevel
                ' One header band per level, from the row's band up its parent rows. For example a
                ' row at level 2 fills levels 2, 1 and 0.
                headerBandCount = level + 1

                ' Work backward from the particular row grabbing the header bands
                '
                While row IsNot Nothing
                    headerBands(level) = row.Band
                    level = level - 1
                    row = row.ParentRow
                End While
            End If

            ' If there were no visible rows then set the count to 1 and use the
            ' first band as the first header band for the lack of anything else to show.
            '
            If headerBandCount < 1 Then
                headerBandCount = 1
                level = 0
                headerBands(level) = Me.Layout.Bands(0)
            Else
                level = headerBandCount - 1
            End If

            ' Now loop over all the bands and add the headers bands of the bands that 
            ' don't have the row but need to show headers because they have some sib-
            ' ling band descendant.
            '
            Dim maxLevel As Integer = level

            If maxLevel + 1 < Me.Layout.Bands.Count Then
                For i As Integer = 0 To Me.Layout.Bands.Count - 1
                    Dim band As UltraGridBand = Me.Layout.Bands(i)

                    If Not band.HiddenResolved AndAlso Not band.CardView Then
                        Dim hLevel As Integer

                        ' A band whose parent is the deepest recorded header band extends the
                        ' chain by one level. A child listed after its parent can therefore extend
                        ' it again in the same pass.
                        If band.ParentBand Is headerBands(level) Then
                            level = level + 1
                            headerBands(level) = band
                            headerBandCount += 1

                            hLevel = level
                        Else
                            hLevel = band.HierarchicalLevel
                        End If

                        maxLevel = Math.Max(maxLevel, hLevel)
                    End If

                Next
            End If

            ' A second pass fills levels that are still empty with descendants of the first row's
            ' band. A band must descend from the header band one level up, if there is one. With
            ' no rows, every visible band is a candidate.
            If maxLevel >= headerBandCount Then
                ' Now loop over all the bands again and go through all descendants
                ' of the first visible band.
                '
                For i As Integer = 0 To Me.Layout.Bands.Count - 1
                    Dim band As UltraGridBand = Me.Layout.Bands(i)

                    If Not band.HiddenResolved Then
                        ' If firstBand is null then there are no rows. In that case the
                        ' header area of the bands is still displayed.
                        '
                        If firstBand Is Nothing OrElse band.IsDescendantOfBand(firstBand) Then
                            Dim hLevel As Integer = band.HierarchicalLevel

                            If hLevel > 0 AndAlso headerBands(hLevel - 1) IsNot Nothing AndAlso Not band.IsDescendantOfBand(headerBands(hLevel - 1)) Then
                                ' If the band is not a descendant of header band of the prior level
                                ' then don't add it.
                            ElseIf headerBands(hLevel) Is Nothing Then
                                ' If there is no header band of this band's at this level then add
                                ' this band.
                                '
                                headerBands(hLevel) = band
                                headerBandCount += 1
                            End If
                        End If
                    End If
                Next
            End If
        End Sub

#End Region ' GetFixedHeaderBands

#Region "SupportsFixedRows"

        ''' <summary>
        ''' Returns whether the view style can support fixed rows. Fixed rows are
        ''' currently not supported in horizontal view style.
        ''' </summary>
        Friend Overrides ReadOnly Property SupportsFixedRows() As Boolean
            Get
                Return False
            End Get
        End Property

#End Region ' SupportsFixedRows

#End Region 'Overrides

    End Class 'ViewStyleHorizontal

#End Region 'ViewStyleHorizontal Class

    ''' <summary>
    ''' A structure, so it is copied when passed ByVal. Changes reach the caller only through ByRef.
    ''' </summary>
    Friend Structure ScrollRowsContext
        ' The type of scrolling 
        Friend scrollType As System.Windows.Forms.ScrollEventType
        ' The RowScrollRegion being scrolled
        Friend rowScrollRegion As RowScrollRegion
        ' The trackpos for thumbtrack and thumbposition
        Friend scrollTrackPos As Integer
        ' The values of System.Windows.Forms.ScrollBar.Minimum and
        ' System.Windows.Forms.ScrollBar.Maximum from before the
        ' scroll values were updated.
        '
        Friend scrollMin, scrollMax As Integer
        '
        ' A rect to be scrolled
        Friend scrollRect As Rectangle
        ' A rect to be Invalidated
        Friend invalidRect As Rectangle
        ' The delta in pixels by which the ScrollRect should be scrolled 
        Friend scrollDelta As Integer
        ' Flag specifying whether the InvalidRect should be invalidated
        Friend invalidate As Boolean
        ' Flag specifying whether the scroll should be called regardless
        ' of DoEvents.
        '
        Friend forceScroll As Boolean
        ' A copy of the VisibleRows to save time. 	
        Private _visibleRows As VisibleRowsCollection

        Friend invalidRect2 As Rectangle

        ''' <summary>
        ''' scrollRect and invalidRect both start as the whole region, and invalidRect2 starts
        ''' empty.
        ''' </summary>
        Friend Sub New(ByVal scrollType As System.Windows.Forms.ScrollEventType, ByVal rowScrollRegion As RowScrollRegion, ByVal scrollTrackPos As Integer, ByVal scrollMin As Integer, ByVal scrollMax As Integer, ByVal regionRect As Rectangle)
            Me.scrollType = scrollType
            Me.rowScrollRegion = rowScrollRegion
            Me.scrollTrackPos = scrollTrackPos
            Me.scrollMin = scrollMin
            Me.scrollMax = scrollMax
            Me.scrollRect = regionRect
            Me.invalidRect = regionRect
            Me.scrollDelta = 0
            Me.invalidate = False
            Me.forceScroll = False

            ' The collection is read once here and reused through VisibleRows.
            Me._visibleRows = Me.rowScrollRegion.VisibleRows

            Me.invalidRect2 = Rectangle.Empty
        End Sub

        Friend ReadOnly Property VisibleRows() As VisibleRowsCollection
            Get
                Return Me._visibleRows
            End Get
        End Property
    End Structure

    ' context object used internally to optimize and simplify
    ' row orientation process
    Public Structure VisibleRowFetchRowContext

        ' the row scroll region we will be filling with stuff
        Friend rowScrollRegion As RowScrollRegion

        ' cache the scroll direction in the context
        Friend fetchBackward As Boolean

        ' caching the length in the context structure simplifies the
        ' code and saves repetition and extra method calls
        Friend regionHeight As Integer

        ''' <summary>
        ''' -1 means no tier has been added yet.
        ''' </summary>
        Friend lastTierAdded As Integer

        Friend tiersAdded As Integer

        Friend maxTiersToAdd As Integer

        Friend lastRowInserted As VisibleRow

        Friend insertBefore As VisibleRow
        Friend insertAfter As VisibleRow

        Friend beginAtRow As UltraGridRow
        Friend beginAtVisibleRow As VisibleRow

        ' Cache the headerbands array
        Friend headerBands() As UltraGridBand

        ' A hash table that maps an UltraGridRow to a VisibleRow that is its
        ' topmost parent.
        ' 
        Private _parentVisibleRowMap As System.Collections.Hashtable
        ' A local reference to the visible rows collection instead of
        ' getting it everytime.
        '
        Private _visibleRows As VisibleRowsCollection

        Friend Sub New(ByVal rowScrollRegion As RowScrollRegion)
            Me.New(rowScrollRegion, False)
        End Sub

        ''' <summary>
        ''' The Orient methods take this structure ByRef, so updates to lastRowInserted persist
        ''' between rows.
        ''' </summary>
        Friend Sub New(ByVal rowScrollRegion As RowScrollRegion, ByVal fetchBackward As Boolean)
            Me.rowScrollRegion = rowScrollRegion
            Me.regionHeight = rowScrollRegion.Extent
            Me.fetchBackward = fetchBackward
            Me.maxTiersToAdd = 0

            Me.lastTierAdded = -1
            Me.tiersAdded = 0

            Me.lastRowInserted = Nothing

            Me.insertBefore = Nothing
            Me.insertAfter = Nothing

            Me.beginAtRow = Nothing
            Me.beginAtVisibleRow = Nothing

            ' layout.MaxBandDepth value needed here
            Me.headerBands = New UltraGridBand((If(rowScrollRegion.Layout IsNot Nothing, rowScrollRegion.Layout.MaxBandDepthEnforced, UltraGridBand.MAX_BAND_DEPTH)) - 1) {}

            Me._visibleRows = Me.rowScrollRegion.VisibleRows
            Me._parentVisibleRowMap = Nothing
        End Sub

        ''' <summary>
        ''' Created on first use. Because this is a structure, the new table is stored only in the
        ''' instance the getter runs on, and copies made earlier do not see it.
        ''' </summary>
        Friend ReadOnly Property ParentVisibleRowMap() As System.Collections.Hashtable
            Get
                If Me._parentVisibleRowMap Is Nothing Then
                    Me._parentVisibleRowMap = New System.Collections.Hashtable()
                End If

                Return Me._parentVisibleRowMap
            End Get
        End Property

        Friend ReadOnly Property VisibleRows() As VisibleRowsCollection
            Get
                Return Me._visibleRows
            End Get
        End Property
    End Structure
End Namespace
