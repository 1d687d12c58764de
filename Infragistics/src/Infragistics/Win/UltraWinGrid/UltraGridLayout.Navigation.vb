Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinGrid
    Partial Public Class UltraGridLayout
        Inherits Infragistics.Shared.KeyedSubObjectBase
        Implements ICloneable, ISelectionStrategyProvider, ISerializable, IImageListProvider, ISupportPresets

#Region "Member Variables"
        Private _colScrollRegions As ColScrollRegionsCollection
        Private _rowScrollRegions As RowScrollRegionsCollection

        ' SSP 6/9/06 BR13219
        ' 

        ' SSP 7/8/04 
        ' Added GettingFirstCell method to invoke all events while getting first
        ' cell.
        '
        Private _gettingFirstCell As Boolean

        Private _togglingByKybd As Boolean

#End Region ' Member Variables

#Region "GetAboveBelowCell"

        ' SSP 3/22/02
        ' Made it internal instead.
        '
        Friend Function GetAboveBelowCell(ByVal down As Boolean, ByVal currentRow As UltraGridRow, _
            ByVal currentCell As UltraGridCell, _
            ByVal shiftKeyDown As Boolean, ByVal ctlKeyDown As Boolean, _
            ByVal spanBands As Boolean, ByVal spanRows As Boolean, ByVal spanParents As Boolean, _
            ByVal [select] As Boolean) As UltraGridCell
            ' SSP 11/29/01
            ' Added a new select parameter to GetAboveBelowCell method. When this
            ' parameter is true, select events are fired while navigating. When
            ' activating a cell or row, there doesn't seem to be any need to fire
            ' select events.
            '
            Dim currentCell_ As UltraGridCell = Nothing

            Dim row As UltraGridRow = Nothing

            Dim navType As NavigateType
            If down Then
                navType = NavigateType.Below
            Else
                navType = NavigateType.Above
            End If

            ' SSP 6/9/06 BR13219
            ' Added snaking code.
            '
            If Not currentRow Is Nothing AndAlso currentRow.IsCard Then
                ' Moving down and up in card should always result in snaking
                '
                Me.snaking = True

            ElseIf Not ctlKeyDown OrElse Not shiftKeyDown Then
                Me.snaking = False
            End If

            'Navigation for row layout cell up and down
            If currentCell Is Nothing OrElse currentCell.Band.UseRowLayoutResolved Then
                ' SSP 5/17/05 BR03808
                ' If currentCell is null then no navigation will take place.
                '
                If currentCell Is Nothing Then
                    Return Nothing
                End If

                Dim row_ As UltraGridRow = currentRow
                If row_ Is Nothing Then
                    row_ = currentCell.Row
                End If

                While Not row_ Is Nothing

                    Dim cols As HeadersCollection = currentCell.Band.LayoutOrderedVisibleColumnHeadersVertical

                    If cols Is Nothing Then
                        Return Nothing
                    End If

                    Dim firstCellInRow As Boolean = False
                    Dim goingUp As Boolean = NavigateType.Above = navType
                    Dim i As Integer = If(goingUp, cols.Count - 1, 0)

                    ' Columns are walked in vertical layout order, from the end when going up. The
                    ' nearest cell in that direction is therefore met first.
                    While If(goingUp, i >= 0, i < cols.Count)

                        Dim column As UltraGridColumn = cols(i).GetFirstVisibleCol(False)

                        If Not column Is Nothing Then

                            'while shift is pressed - first navigate through all cells in the row
                            'until we get to the last cell in the row - that's when we can move up/down to another row

                            If firstCellInRow OrElse row_ IsNot currentCell.Row Then

                                If Not column Is Nothing Then

                                    ' When shift-selecting inside the starting row, a cell is
                                    ' taken only if it lies strictly above (going up) or below
                                    ' (going down) the current cell. Cells on the same level are
                                    ' skipped, so the selection keeps moving across rows.
                                    If [select] AndAlso shiftKeyDown AndAlso row_ Is currentCell.Row Then

                                        If (goingUp AndAlso column.RowLayoutColumnInfo.OriginYResolved < currentCell.Column.RowLayoutColumnInfo.OriginYResolved) OrElse _
                                            (Not goingUp AndAlso column.RowLayoutColumnInfo.OriginYResolved > currentCell.Column.RowLayoutColumnInfo.OriginYResolved) Then
                                            GoTo TakeCell
                                        Else
                                            GoTo CheckNextColumn
                                        End If

                                    End If

                                    ' SSP 3/6/02 UWG1131
                                    ' If cell is shift selected, need to check the origin x of the cells.
                                    '
                                    If [select] AndAlso shiftKeyDown Then

                                        ' When shift-selecting, cells to the right (going up) or
                                        ' to the left (going down) of the current cell's OriginX
                                        ' are skipped. This keeps the selection on the same side
                                        ' of the layout.
                                        If (goingUp AndAlso column.RowLayoutColumnInfo.OriginXResolved > currentCell.Column.RowLayoutColumnInfo.OriginXResolved) _
                                                OrElse _
                                            (Not goingUp AndAlso column.RowLayoutColumnInfo.OriginXResolved < currentCell.Column.RowLayoutColumnInfo.OriginXResolved) Then
                                            GoTo CheckNextColumn
                                        End If
                                    End If

TakeCell:
                                    'we didn't hit one of our GOTOs - this is the next cell to navigate to

                                    ' SSP 5/22/09 - NAS9.2 Field Chooser
                                    ' Instead of accessing Cell directly off the Row object, use the Cells collection.
                                    '
                                    currentCell_ = row_.Cells(column)

                                    ' MRS 3/4/2009 - TFS14526
                                    ' Ensure that the cell is navigatable before returning it.
                                    ' ----------------------------------------------------------
                                    Dim selectionStrategy As ISelectionStrategy = If(Not Me._grid Is Nothing, CType(Me._grid, ISelectionManager).GetSelectionStrategy(currentCell_), Nothing)
                                    ' With no grid or no selection strategy, any found cell is
                                    ' taken. Otherwise a cell the strategy refuses is skipped and
                                    ' the search goes on.
                                    If selectionStrategy Is Nothing OrElse selectionStrategy.CanItemBeNavigatedTo(currentCell_, shiftKeyDown, ctlKeyDown) Then
                                        Return currentCell_
                                    End If
                                    ' ----------------------------------------------------------

                                End If

                            ElseIf column Is currentCell.Column Then
                                'we are in the row we're on now and in the column
                                'we are on now - every cell after this one is processed
                                firstCellInRow = True

                            End If

                        End If

CheckNextColumn:
                        i += If(goingUp, -1, 1)

                    End While

                    ' Once the row's columns are used up, the search goes on in the next visible
                    ' row. It ends with Nothing when no row remains.
                    row_ = Me.GetRelatedVisibleRow(row_, navType, spanBands, spanParents, False)

                End While

                Return Nothing

            End If

            'if the row is a card, then we need to loop thru up card siblings till we find a good one. 
            'At that point there is no snaking.

            If Not currentRow Is Nothing AndAlso currentRow.IsCard Then

                Do

                    'first try the cell in the current card.
                    currentCell_ = Me.GetNextCell(down, currentRow, currentCell, shiftKeyDown, ctlKeyDown, _
                                                  False, False, False, [select], False)

                    If Not currentCell_ Is Nothing Then
                        Return currentCell_
                    End If

                    row = Me.GetRelatedVisibleRow(currentRow, navType, spanBands, spanParents, False)

                    If Not row Is Nothing Then

                        'now try the next card.
                        currentRow = row

                        Dim column_ As UltraGridColumn
                        ' Entering the next card, moving down lands on its first visible column
                        ' and moving up on its last. When there is no visible column, the card's
                        ' first cell is used.
                        If down Then
                            column_ = currentRow.Band.GetFirstVisibleCol(Me.ActiveColScrollRegion, False)
                        Else
                            column_ = currentRow.Band.GetLastVisibleCol(Me.ActiveColScrollRegion, False)
                        End If
                        If Not column_ Is Nothing Then
                            currentCell_ = currentRow.Cells(column_)
                        Else
                            currentCell_ = currentRow.Cells(0)
                        End If

                        ' Disabled or non-navigable cells do not end the loop. The next pass tries
                        ' within the new card and then moves on to the card after it.
                        If Not currentCell_ Is Nothing AndAlso Not currentCell_.IsDisabled AndAlso CType(Me._grid, ISelectionManager).GetSelectionStrategy(currentCell_).CanItemBeNavigatedTo(currentCell_, shiftKeyDown, ctlKeyDown) Then
                            Exit Do
                        End If

                    Else
                        currentCell_ = Nothing
                        Exit Do
                    End If

                Loop While Not currentCell_ Is Nothing

            Else

                Do

                    row = Me.GetRelatedVisibleRow(currentRow, navType, spanBands, spanParents, False)

                    If Not row Is Nothing Then
                        ' SSP 6/16/05 BR04446
                        ' When navigating to the pivot row, need to suppress snaking.
                        ' 
                        If Me._grid.ActiveRowScrollRegion.GetPivotItem() Is Nothing OrElse row Is Me._grid.ActiveRowScrollRegion.GetPivotItem().GetRow() Then
                            Me.snaking = False
                        End If

                        currentRow = row

                        ' Outside cards, the column is kept and only the row changes. Rows whose
                        ' cell in this column is disabled or refused are skipped.
                        currentCell_ = currentRow.Cells(currentCell.Column)

                        If Not currentCell_ Is Nothing AndAlso Not currentCell_.IsDisabled AndAlso CType(Me._grid, ISelectionManager).GetSelectionStrategy(currentCell_).CanItemBeNavigatedTo(currentCell_, shiftKeyDown, ctlKeyDown) Then
                            Exit Do
                        End If

                    Else
                        currentCell_ = Nothing
                        Exit Do
                    End If

                Loop While Not currentCell_ Is Nothing

            End If

            Return currentCell_
        End Function

#End Region 'GetAboveBelowCell

#Region "GetNextRow"

        ' SSP 2/26/02
        ' Added the parameters for spanning bands and parents.
        '
        Friend Function GetNextRow( _
                            ByVal navType As NavigateType, _
                            ByVal currentRow As UltraGridRow, _
                            ByVal shiftKeyDown As Boolean, _
                            ByVal ctlKeyDown As Boolean, _
                            ByVal spanBands As Boolean, _
                            ByVal spanParents As Boolean, _
                            ByVal [select] As Boolean _
                          ) As UltraGridRow
            Dim row As UltraGridRow = Nothing

            Do 'continue until we find a row that can be navigated to

                '	get the next row using the navigation type passed in
                row = Me.GetRelatedVisibleRow(currentRow, navType, spanBands, spanParents, False)

                If Not row Is Nothing Then
                    ' SSP 6/9/06 BR13219
                    ' Added snaking logic.
                    '
                    If Not currentRow Is Nothing AndAlso currentRow.IsCard Then
                        Me.snaking = True

                    ElseIf Me._grid.ActiveRowScrollRegion.GetPivotItem() Is Nothing OrElse row Is Me._grid.ActiveRowScrollRegion.GetPivotItem().GetRow() Then
                        Me.snaking = False

                    ElseIf currentRow Is Me._grid.ActiveRowScrollRegion.GetPivotItem().GetRow() Then
                        Me.snaking = True
                    End If

                    currentRow = row
                End If

                ' SSP 2/7/05 BR02167
                ' If a row is disabled then we should not select it. 
                '
            Loop While Not row Is Nothing AndAlso (currentRow.IsDisabled OrElse _
                Not CType(Me._grid, ISelectionManager).GetSelectionStrategy(row).CanItemBeNavigatedTo(currentRow, shiftKeyDown, ctlKeyDown))

            Return row
        End Function
#End Region 'GetNextRow

#Region "GetFirstCellInRow"

        Friend Function GetFirstCellInRow(ByVal first As Boolean, _
                              ByVal activeRow As UltraGridRow, _
                              ByVal activeCell As UltraGridCell, _
                              ByVal shiftKeyDown As Boolean, _
                              ByVal ctlKeyDown As Boolean) As UltraGridCell
            ' SSP 4/3/03 UWG2168
            ' Added shiftKeyDown and ctlKeyDown params which we need for shift
            ' selection and multi-selection determination.
            '
            Dim currentCell As UltraGridCell = Nothing
            Dim navType As NavigateType
            Dim next_ As Boolean

            'match the passed boolean with the type of navigation to do
            If first Then
                navType = NavigateType.First
                next_ = True
            Else
                navType = NavigateType.Last
                next_ = False
            End If

            Dim col As UltraGridColumn = Nothing
            ' The first or last visible column of the active row's band is the starting point. It
            ' then moves inward while cells are disabled or refused.
            col = activeRow.Band.GetRelatedVisibleCol(activeCell.Column, navType, False)

            If Not col Is Nothing Then
                currentCell = activeRow.Cells(col)

                ' SSP 2/12/02
                ' Hidden cells should not be navigated to.
                While Not currentCell Is Nothing AndAlso _
                    ((currentCell.IsDisabled OrElse _
                        Not CType(Me._grid, ISelectionManager).GetSelectionStrategy(currentCell).CanItemBeNavigatedTo(currentCell, shiftKeyDown, ctlKeyDown)) AndAlso _
                        Not currentCell Is activeCell)
                    currentCell = Me.GetNextCell(next_, activeRow, currentCell, shiftKeyDown, ctlKeyDown, False, False, False)
                End While
            End If

            'return the cell found
            Return currentCell

        End Function
#End Region 'GetFirstCellInRow

#Region "GetFirstCellInBand"
        Friend Function GetFirstCellInBand(ByVal first As Boolean, _
                              ByVal activeRow As UltraGridRow, _
                              ByVal activeCell As UltraGridCell, _
                              ByVal shiftKeyDown As Boolean, _
                              ByVal ctlKeyDown As Boolean) As UltraGridCell
            ' SSP 4/3/03 UWG2168
            ' Added shiftKeyDown and ctlKeyDown params which we need for shift
            ' selection and multi-selection determination.
            '
            Dim currentCell As UltraGridCell = Nothing
            Dim row As UltraGridRow = Nothing

            ' spanParents is False, so only siblings under the same parent are considered. Special
            ' rows such as filter rows are included.
            Dim spanParents As Boolean = False

            Dim haveSibling As Boolean = False
            If first Then
                ' SSP 2/7/05 - NAS 5.2 Filter Row/Extension of MultiCellOps to Row/Colu
                ' Added HasPrevSibling and HasNextSibling to UltraGridRow.
                '
                haveSibling = activeRow.HasPrevSibling(spanParents, IncludeRowTypes.SpecialRows)

                If haveSibling Then
                    row = activeRow.GetSibling(SiblingRow.First, spanParents, False, IncludeRowTypes.SpecialRows)
                Else
                    row = activeRow
                End If
            Else
                ' SSP 2/7/05 - NAS 5.2 Filter Row/Extension of MultiCellOps to Row/Colu
                ' Added HasPrevSibling and HasNextSibling to UltraGridRow.
                '
                haveSibling = activeRow.HasNextSibling(spanParents, IncludeRowTypes.SpecialRows)

                If haveSibling Then
                    row = activeRow.GetSibling(SiblingRow.Last, spanParents, False, IncludeRowTypes.SpecialRows)
                Else
                    row = activeRow
                End If
            End If

            ' The column of the active cell is kept, so this lands on the same column in the
            ' band's first or last row.
            currentCell = row.Cells(activeCell.Column)

            While Not currentCell Is Nothing AndAlso ((currentCell.IsDisabled OrElse _
                Not CType(Me._grid, ISelectionManager).GetSelectionStrategy(currentCell).CanItemBeNavigatedTo(currentCell, shiftKeyDown, ctlKeyDown)) AndAlso _
                Not currentCell Is activeCell)

                currentCell = Me.GetNextCell(first, row, currentCell, shiftKeyDown, ctlKeyDown, False, False, False)

            End While

            Return currentCell
        End Function
#End Region 'GetFirstCellInBand

#Region "GetFirstCellInGrid"

        Friend Function GetFirstCellInGrid(ByVal first As Boolean, ByVal activeCell As UltraGridCell) As UltraGridCell
            Dim currentCell As UltraGridCell = Nothing

            Dim row As UltraGridRow = Nothing
            Dim column As UltraGridColumn

            ' The first row is the grid's first row, not one found from the active row.
            If first Then
                ' MRS 4/24/2007 - BR22200
                ' We want the first row, not what the active row is.
                row = Me._grid.GetRow(ChildRow.First)

                column = row.Band.GetFirstVisibleCol(Nothing, False)
            Else
                Dim viewStyle As ViewStyleBase = Me._viewStyleImpl
                ' With no view style, the last row cannot be found, so the result is Nothing.
                If Nothing Is viewStyle Then
                    Return Nothing
                End If

                row = viewStyle.LastRow
                column = row.Band.GetLastVisibleCol(Nothing, False)
            End If

            ' Not going to let the first cell in grid be a cell
            ' in a group by row.
            '
            While TypeOf row Is UltraGridGroupByRow
                If first Then
                    row = row.GetNextVisibleRow()
                Else
                    row = row.GetPrevVisibleRow()
                End If
            End While

            If row Is Nothing Then
                Return Nothing
            End If

            currentCell = row.Cells(column)

            While Not currentCell Is Nothing AndAlso ((currentCell.IsDisabled OrElse _
                Not CType(Me._grid, ISelectionManager).GetSelectionStrategy(currentCell).CanItemBeNavigatedTo(currentCell, False, False)) AndAlso _
                Not currentCell Is activeCell)

                currentCell = Me.GetNextCell(first, row, currentCell, False, False, False, False, False)

            End While

            Return currentCell
        End Function
#End Region 'GetFirstCellInGrid

#Region "GetFirstRowInBand"
        Friend Function GetFirstRowInBand(ByVal first As Boolean, _
                              ByVal activeRow As UltraGridRow, _
                              ByVal shiftKeyDown As Boolean, _
                              ByVal ctlKeyDown As Boolean) As UltraGridRow

            ' SSP 4/3/03 UWG2168
            ' Added shiftKeyDown and ctlKeyDown params which we need for shift
            ' selection and multi-selection determination.
            '
            Dim row As UltraGridRow = Nothing

            Dim spanParents As Boolean = False
            Dim haveSibling As Boolean = False
            Dim navType As NavigateType

            ' From the first row the search for an acceptable row runs forward. From the last row
            ' it runs backward.
            If first Then
                navType = NavigateType.Next

                ' SSP 2/7/05 - NAS 5.2 Filter Row/Extension of MultiCellOps to Row/Colu
                ' Added HasPrevSibling and HasNextSibling to UltraGridRow.
                '
                haveSibling = activeRow.HasPrevSibling(spanParents, IncludeRowTypes.SpecialRows)

                If haveSibling Then
                    row = activeRow.GetSibling(SiblingRow.First, spanParents, False, IncludeRowTypes.SpecialRows)
                Else
                    row = activeRow
                End If
            Else
                navType = NavigateType.Prev

                ' SSP 2/7/05 - NAS 5.2 Filter Row/Extension of MultiCellOps to Row/Colu
                ' Added HasPrevSibling and HasNextSibling to UltraGridRow.
                '
                haveSibling = activeRow.HasNextSibling(spanParents, IncludeRowTypes.SpecialRows)

                If haveSibling Then
                    row = activeRow.GetSibling(SiblingRow.Last, spanParents, False, IncludeRowTypes.SpecialRows)
                Else
                    row = activeRow
                End If
            End If

            ' Stopping at activeRow keeps the search from walking past the starting row when
            ' nothing better qualifies.
            While Not row Is Nothing AndAlso ((row.IsDisabled OrElse _
                Not CType(Me._grid, ISelectionManager).GetSelectionStrategy(row).CanItemBeNavigatedTo(row, shiftKeyDown, ctlKeyDown)) AndAlso _
                Not row Is activeRow)
                ' SSP 4/3/03 UWG2168
                ' Added shiftKeyDown and ctlKeyDown params.
                row = Me.GetNextRow(navType, row, shiftKeyDown, ctlKeyDown, False, False, False)

            End While

            Return row

        End Function
#End Region 'GetFirstRowInBand

#Region "GetFirstOrLastRowInGrid"
        Friend Function GetFirstOrLastRowInGrid(ByVal first As Boolean) As UltraGridRow
            ' SSP 10/26/04
            ' Added the function for fixing navigation after a row has been deleted.
            '
            Dim row As UltraGridRow = Nothing

            ' The first row uses the grid's top-level rows. The last row uses the view style's
            ' last row, which can lie in a child band.
            If first Then
                row = Me._grid.Rows.GetFirstVisibleRow()
            Else
                Dim viewStyle As ViewStyleBase = Me._viewStyleImpl
                If Nothing Is viewStyle Then
                    Return Nothing
                End If

                row = viewStyle.LastRow
            End If

            Return row
        End Function
#End Region 'GetFirstOrLastRowInGrid

#Region "GetRelatedVisibleRow"
        Friend Function GetRelatedVisibleRow(ByVal row As UltraGridRow, _
                            ByVal navType As NavigateType, _
                            ByVal spanBands As Boolean, _
                            ByVal spanParents As Boolean, _
                            ByVal includeNonActivateable As Boolean _
                            ) As UltraGridRow

            Dim newrow As UltraGridRow = Nothing

            ' SSP 4/16/02 UWG1073
            ' If the row is a card, then select the card based on the 
            ' navigation. If neither parents nor bands are to be spanned
            ' and there is no related card, then there is nothing to navigate to.
            '
            If row.IsCard Then
                newrow = row.ParentCollection.GetRelatedVisibleCard(row, navType, includeNonActivateable)

                If Not newrow Is Nothing Then
                    Return newrow
                End If

                If Not spanParents AndAlso Not spanBands Then
                    Return Nothing
                End If

            End If

            Dim viewStyle As ViewStyleBase = Me._viewStyleImpl
            If viewStyle Is Nothing Then
                Return Nothing
            End If

            ' SSP 5/9/05 - NAS 5.2 Extension of MultiCellOps
            ' Switch the navigation type for single row tiered view-style.
            '
            If navType = NavigateType.Above OrElse navType = NavigateType.Below Then
                If Not viewStyle.HasMultiRowTiers Then
                    ' In a view style without multi-row tiers, above and below mean the same as
                    ' previous and next.
                    navType = If(navType = NavigateType.Above, NavigateType.Prev, NavigateType.Next)
                End If
            End If

            ' SSP 11/16/05 BR07425
            ' Changed the code in the while block below to support spanBands parameter.
            '
            While True
                Select Case navType
                    Case NavigateType.Above

                        Dim haveSibling As Boolean = False

                        ' loop thru previous siblings until an UNHIDDEN one is found
                        haveSibling = row.HasPrevSibling(spanBands, False, IncludeRowTypes.SpecialRows)
                        If haveSibling Then
                            newrow = row.GetSibling(SiblingRow.Previous, spanBands, False, IncludeRowTypes.SpecialRows)
                        ElseIf spanParents Then
                            ' If there was no prev sibling, but span parents is true, get the 
                            ' nearest prev cross parent sibling.
                            '
                            Dim ancestor As UltraGridRow = Nothing
                            ancestor = row.GetCrossParentSibling(True, spanBands)
                            If Not ancestor Is Nothing Then
                                newrow = ancestor
                            End If
                        End If

                    Case NavigateType.Below
                        Dim haveSibling As Boolean = False

                        ' loop thru next siblings until an UNHIDDEN one is found
                        haveSibling = row.HasNextSibling(spanBands, False, IncludeRowTypes.SpecialRows)
                        If haveSibling Then
                            newrow = row.GetSibling(SiblingRow.Next, spanBands, False, IncludeRowTypes.SpecialRows)
                        ElseIf spanParents Then
                            ' SSP 2/24/04 UWG3050
                            ' Compare the below code with the code in the NavigateType.Above case above.
                            '
                            Dim ancestor As UltraGridRow = Nothing
                            ancestor = row.GetCrossParentSibling(False, spanBands)
                            If Not ancestor Is Nothing Then
                                newrow = ancestor
                            End If
                        End If

                    Case NavigateType.Next
                        ' If spanBands is true then go to the first child row if
                        ' parents are also spanned and the row is expanded.
                        '
                        If spanBands Then
                            ' With both spanBands and spanParents, an expanded row's first child
                            ' comes before its next sibling.
                            If spanParents AndAlso row.IsExpanded Then
                                newrow = row.GetChild(ChildRow.First, Nothing, IncludeRowTypes.SpecialRows)
                            End If
                        End If

                        ' If child row could not be found then get the siblings
                        If newrow Is Nothing Then
                            Dim haveSibling As Boolean = False

                            ' loop thru next siblings until an UNHIDDEN one is found
                            haveSibling = row.HasNextSibling(spanBands, False, IncludeRowTypes.SpecialRows)

                            If haveSibling Then
                                newrow = row.GetSibling(SiblingRow.Next, spanBands, False, IncludeRowTypes.SpecialRows)
                            ElseIf spanParents Then

                                ' SSP 11/16/05 BR07425
                                ' If span bands is true then traverse all the parents up and get the first 
                                ' next sibling that we can find. Otherwise get the cross parent sibling.
                                '
                                If spanBands Then
                                    Dim ancestor As UltraGridRow
                                    ancestor = row.ParentRow

                                    While Not ancestor Is Nothing
                                        newrow = ancestor.GetSibling(SiblingRow.Next, spanBands, False, IncludeRowTypes.SpecialRows)
                                        If Not newrow Is Nothing Then
                                            Exit While
                                        End If

                                        ancestor = ancestor.ParentRow
                                    End While
                                Else
                                    Dim ancestor As UltraGridRow = Nothing
                                    ancestor = row.GetCrossParentSibling(False, spanBands)
                                    If Not ancestor Is Nothing Then
                                        newrow = ancestor
                                    End If
                                End If
                            End If
                        End If

                    Case NavigateType.Prev
                        ' SSP 2/7/05 - NAS 5.2 Filter Row/Extension of MultiCellOps to Row/Colu
                        ' Added HasPrevSibling and HasNextSibling to UltraGridRow.
                        '
                        Dim haveSibling As Boolean = False
                        haveSibling = row.HasPrevSibling(spanBands, False, IncludeRowTypes.SpecialRows)

                        If haveSibling Then
                            Dim prevSiblingRow As UltraGridRow = Nothing
                            prevSiblingRow = row.GetSibling(SiblingRow.Previous, spanBands, False, IncludeRowTypes.SpecialRows)

                            ' SSP 12/9/03 UWG2773
                            ' If spanBands is true and the previous sibling is expanded, find its
                            ' last descendant and assign it to newRow otherwise assign the sibling
                            ' row to newRow.
                            '
                            ' --------------------------------------------------------------
                            If spanBands AndAlso Not prevSiblingRow Is Nothing Then
                                If prevSiblingRow.IsExpanded Then
                                    newrow = viewStyle.GetLastDescendantRow(prevSiblingRow)
                                End If
                                If newrow Is Nothing Then
                                    newrow = prevSiblingRow
                                End If
                            Else
                                newrow = prevSiblingRow
                            End If
                            ' --------------------------------------------------------------

                        ElseIf Not spanBands Then
                            ' SSP 10/17/03
                            ' This code should only be executed when span bands is false. If span bands
                            ' is true and there were no prev rows then the code below moves from 
                            ' this band straight up to it's parent row.
                            '
                            If spanParents Then
                                Dim ancestor As UltraGridRow = Nothing
                                ancestor = row.GetCrossParentSibling(True, spanBands)
                                If Not ancestor Is Nothing Then
                                    newrow = ancestor
                                End If
                            End If
                        End If

                        ' in this case navigate to the parent
                        If spanBands AndAlso newrow Is Nothing Then
                            newrow = row.ParentRow
                        End If

                    Case NavigateType.First
                        ' MRS 4/24/2007 - BR22200
                        ' We want the first row, not what the active row is.
                        newrow = Me._grid.GetRow(ChildRow.First)

                    Case NavigateType.Last

                        Dim lastRow As UltraGridRow = Nothing
                        lastRow = Me._grid.GetRow(ChildRow.Last)
                        If Not lastRow Is Nothing Then
                            ' SSP 12/19/05 BR07830
                            '
                            ' ------------------------------------------------------------------------------------------------------
                            newrow = viewStyle.GetLastDescendantRow(lastRow)
                            If newrow Is Nothing Then
                                newrow = lastRow
                            End If
                            ' ------------------------------------------------------------------------------------------------------
                        End If

                End Select

                ' Hidden rows are never returned. Navigation goes on from the hidden row in the
                ' same direction.
                If newrow Is Nothing OrElse Not newrow.HiddenResolved Then
                    Exit While
                End If

                ' The row found is hidden, so continue navigating from it.
                row = newrow
                newrow = Nothing

                ' First and Last become Next and Prev, so a hidden first or last row is followed
                ' by the nearest visible one inward.
                If NavigateType.First = navType Then
                    navType = NavigateType.Next
                ElseIf NavigateType.Last = navType Then
                    navType = NavigateType.Prev
                End If
            End While

            Return newrow
        End Function

#End Region 'GetRelatedVisibleRow

#Region "SupportFunctions"

#Region "DeleteSelectedRows"
        Friend Sub DeleteSelectedRows(ByVal checkAllowDeleteProp As Boolean)
            DeleteSelectedRows(checkAllowDeleteProp, True)
        End Sub

        Friend Sub DeleteSelectedRows(ByVal checkAllowDeleteProp As Boolean, ByVal displayPrompt As Boolean)
            Dim gridControl As Infragistics.Win.UltraWinGrid.UltraGrid = TryCast(Me.Grid, Infragistics.Win.UltraWinGrid.UltraGrid)
            If gridControl Is Nothing Then
                ' Deleting needs the full UltraGrid control for its selection, events and message
                ' box. Any other grid type throws.
                Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_180"))
            End If

            Dim selection As Selected = gridControl.Selected
            If selection Is Nothing Then Exit Sub

            Dim selectedRows As SelectedRowsCollection = selection.Rows
            If selectedRows Is Nothing OrElse selectedRows.Count < 1 Then Exit Sub

            'dont let groupByrows get deleted
            If TypeOf selectedRows(0) Is UltraGridGroupByRow Then Exit Sub

            'verify the first row in a band collection that its allowdelete property is true
            'good enough as all rows will belong to the same band (groupby is the exception)
            If checkAllowDeleteProp Then
                ' AllowDelete is read from the first row's band only, because all selected rows
                ' are taken to belong to that band.
                If selectedRows(0) Is Nothing OrElse Not selectedRows(0).Band.AllowDelete Then Exit Sub
            End If

            InternalDeleteRowsHelper(selectedRows, displayPrompt)
        End Sub

        Friend Sub InternalDeleteRowsHelper(ByVal Rows As SelectedRowsCollection, ByVal displayPrompt As Boolean)
            If Rows.Count < 1 Then Exit Sub

            Dim i As Integer

            Dim gridControl As Infragistics.Win.UltraWinGrid.UltraGrid = TryCast(Me.Grid, Infragistics.Win.UltraWinGrid.UltraGrid)
            If gridControl Is Nothing Then Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_180"))

            'build array of rows to be deleted
            Dim rowsToDelete() As UltraGridRow
            ' The selected rows are copied into an array first. This array is what
            ' BeforeRowsDeleted receives and what the band's MinRows is read from.
            ReDim rowsToDelete(Rows.Count - 1)
            For i = 0 To Rows.Count - 1
                rowsToDelete(i) = Rows(i)
            Next

            ' AS 5/10/04 - .NET 1.1 Fixes
            Dim arr As New ArrayList(rowsToDelete.Length)

            ' Null entries are left out here, so the sort, the minimum-rows check and the delete
            ' loop never see a null row.
            For i = 0 To rowsToDelete.Length - 1
                If Not rowsToDelete(i) Is Nothing Then
                    arr.Add(rowsToDelete(i))
                End If
            Next

            ' SSP 10/26/04 BR00220
            ' Sort the array so the rows are deleted in order of their list indexes.
            '
            arr.Sort(New ListIndexComparer())

            ' SSP 2/4/05 BR02022
            ' Check to see if we are violating any minimum rows constraint.
            ' 
            Dim minRowsForBand As Integer = Me.GetMinRowsForBand(rowsToDelete)
            ' A violation is reported only through the grid's Error event. BeforeRowsDeleted is
            ' not fired, no prompt is shown and no row is deleted.
            If Me.MinRowsConstraintWillBeViolatedIfTheseRowsAreDeleted(arr, minRowsForBand) Then
                Dim grid2 As UltraGrid = TryCast(Me.Grid, UltraGrid)
                If Not grid2 Is Nothing Then
                    Dim msg As String = SR.GetString("LE_UltraGridLayout_MinRowsViolation", minRowsForBand)
                    Dim errorInfo As New DataErrorInfo(Nothing, Nothing, Nothing, _
                        Nothing, DataErrorSource.RowDelete, msg)
                    Dim args As ErrorEventArgs = New ErrorEventArgs(errorInfo)
                    grid2.FireEvent(GridEventIds.Error, args)
                    Return
                End If
            End If

            ' SSP 10/22/03 - UWG2004 UWG2006 UWG2010
            ' Add the event.
            ' -----------------------------------------------------------------------
            Dim e As New BeforeRowsDeletedEventArgs(rowsToDelete, displayPrompt)
            ' Handlers may cancel the delete or change DisplayPromptMsg. The prompt below follows
            ' the event args, not the displayPrompt parameter.
            gridControl.FireEvent(GridEventIds.BeforeRowsDeleted, e)
            If e.Cancel Then
                Return
            End If
            ' -----------------------------------------------------------------------

            'prompt the user
            Dim msgPrompt As String
            If e.DisplayPromptMsg Then
                If Rows.Count > 1 Then
                    msgPrompt = SR.GetString("DeleteMultipleRowsPrompt", Rows.Count)
                Else
                    msgPrompt = SR.GetString("DeleteSingleRowPrompt")
                End If

                Dim result As System.Windows.Forms.DialogResult = System.Windows.Forms.MessageBox.Show( _
                    msgPrompt, SR.GetString("DeleteRowsMessageTitle"), System.Windows.Forms.MessageBoxButtons.YesNo, _
                    System.Windows.Forms.MessageBoxIcon.Question)

                ' Any answer other than Yes, including closing the box, leaves every row in place.
                If result <> System.Windows.Forms.DialogResult.Yes Then
                    Return
                End If
            End If

            ' arr is sorted by list index, so walking it from the end deletes the higher indexes
            ' first. A removal then cannot shift the index of a row still waiting to be deleted.
            For i = arr.Count - 1 To 0 Step -1
                Dim row As UltraGridRow = DirectCast(arr(i), UltraGridRow)

                ' A failed delete is passed to the grid's data error handling and the loop goes on
                ' with the remaining rows. One bad row does not stop the others.
                Try
                    row.DeleteHelper()
                Catch e2 As Exception
                    Dim errorInfo As New DataErrorInfo(e2, Nothing, _
                        DirectCast(arr(i), UltraGridRow), Nothing, _
                        DataErrorSource.RowDelete, _
                        SR.GetString("DataErrorDeleteRowUnableToDelete", e2.Message))

                    Dim grid2 As UltraGrid = TryCast(Me.Grid, UltraGrid)
                    If Not grid2 Is Nothing Then
                        grid2.InternalHandleDataError(errorInfo)
                    End If
                End Try
            Next

            ' Runs whether or not some deletes failed, so the selection is always cleared and
            ' AfterRowsDeleted always fires once the rows have been tried.
            gridControl.ClearAllSelected()

            gridControl.FireEvent(GridEventIds.AfterRowsDeleted, Nothing)

            Me.RowScrollRegions.DirtyAllVisibleRows(False)

            ' SSP 1/21/05 BR02031
            ' Redraw the grid since the selected rows might have changed.
            ' 
            Me.DirtyGridElement()

        End Sub

        ' SSP 2/4/05 BR02022
        ' This function is called to determine if the minimum rows for band will be violated
        ' if the specified rows were deleted. rowsToDelete array can contain nulls and 
        ' non-sibling rows.
        '
        Private Function MinRowsConstraintWillBeViolatedIfTheseRowsAreDeleted( _
            ByVal rowsToDelete As ArrayList, _
            ByVal minRowsForBand As Integer) As Boolean

            Dim fromRowsCollection As RowsCollection = Nothing
            Dim row As UltraGridRow = Nothing
            Dim numRowsToBeDeleted As Integer = 0
            Dim rowCount As Integer = 0

            For i As Integer = 0 To rowsToDelete.Count - 1
                row = TryCast(rowsToDelete(i), UltraGridRow)

                If Not row Is Nothing Then
                    ' The total is taken once per top-level rows collection, from
                    ' UnSortedActualRows, so the count covers every row in that collection.
                    If fromRowsCollection Is Nothing Then
                        fromRowsCollection = row.ParentCollection.TopLevelRowsCollection
                        rowCount = fromRowsCollection.UnSortedActualRows.Count
                    End If

                    If fromRowsCollection Is row.ParentCollection.TopLevelRowsCollection Then
                        numRowsToBeDeleted += 1

                        ' With 5 rows in the collection and a band MinRows of 3, the third row
                        ' counted gives 5 - 3 = 2, which is below 3, so the whole delete is
                        ' refused.
                        Dim newCount As Integer = rowCount - numRowsToBeDeleted
                        If newCount < minRowsForBand Then
                            Return True
                        End If
                    Else
                        ' The row belongs to a different collection. Start counting
                        ' again for that collection with the same row.
                        fromRowsCollection = Nothing
                        numRowsToBeDeleted = 0

                        ' Stepping i back makes the next pass look at this same row again, now as
                        ' the first row of its own collection, so the count restarts from that
                        ' collection's row count. This works only because rows of one collection
                        ' lie together in the list.
                        i -= 1
                    End If
                End If
            Next

            Return False
        End Function 'MinRowsConstraintWillBeViolatedIfTheseRowsAreDeleted

        ' SSP 2/4/05 BR02022
        ' This function gets the minimum rows for band from the rows in the specified
        ' rowArray.
        '
        Private Function GetMinRowsForBand(ByVal rowArray() As UltraGridRow) As Integer
            For i As Integer = 0 To rowArray.Length - 1
                If Not rowArray(i) Is Nothing Then
                    Return rowArray(i).Band.MinRows
                End If
            Next

            ' When every entry is null, -1 is returned; the minimum-rows check then counts no rows
            ' and reports no violation.
            Return -1
        End Function 'GetMinRowsForBand

#End Region 'DeleteSelectedRows

#Region "GetFormRect"

        Friend Function GetFormRect() As Rectangle
            Dim parentForm As System.Windows.Forms.Form = Nothing

            ' JJD 9/3/02 UWG1590
            ' Loads of exceptions were getting thrown when dtc drops the grid
            Try
                parentForm = Me.Grid.FindForm()
            Catch
            End Try

            If parentForm Is Nothing Then
                Return Me.ContainerRect
            End If

            Return GetExternalWindowRect(parentForm)
        End Function

        ' SSP 8/22/05
        ' Added a Form property to get the form the grid is on easily.
        '
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        Browsable(False)> _
        Friend ReadOnly Property Form() As System.Windows.Forms.Form
            Get
                If Me._grid Is Nothing Then
                    Return Nothing
                End If

                Try
                    Return Me.Grid.FindForm()
                Catch
                    Return Nothing
                End Try
            End Get
        End Property

        Friend Function GetExternalWindowRect(ByVal externalControl As System.Windows.Forms.Control) As Rectangle
            Dim pRect As Rectangle = Rectangle.Empty
            Dim fRect As Rectangle = Rectangle.Empty

            pRect = Me._grid.RectangleToScreen(Me._grid.ClientRectangle)

            ' With no external control, the grid's own screen rectangle is returned unchanged.
            If externalControl Is Nothing Then Return pRect

            fRect = externalControl.RectangleToScreen(externalControl.ClientRectangle)

            ' Make the control's rect relative to the grid's screen rect.
            fRect.X = fRect.X - pRect.X
            fRect.Y = fRect.Y - pRect.Y

            Return fRect
        End Function

        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Friend ReadOnly Property ContainerRect() As Rectangle
            Get
                ' Any failure measuring the grid's parent falls back to ClientRect.
                Try
                    ' SSP 12/17/02 UWG1870
                    Return Me.GetExternalWindowRect(Me.Grid.Parent)
                Catch
                    Return Me.ClientRect
                End Try
            End Get
        End Property

#End Region 'GetFormRect

#Region "ActivateNextRegion/ActivatePreviousRegion"

        ' SSP 1/29/02
        ' Added ActivateNextRegion and ActivatePreviousRegion methods
        '
        Friend Sub ActivateNextRegion()
            Dim activeCol As ColScrollRegion = Me._grid.ActiveColScrollRegion
            Dim activeRow As RowScrollRegion = Me._grid.ActiveRowScrollRegion

            If activeCol Is Nothing OrElse activeRow Is Nothing OrElse Me._grid Is Nothing Then Return

            ' We get the next visible col scroll region first. If we don't find it then
            ' activate the next visible row scroll region and get the first col scroll region.
            '
            Dim nextCol As ColScrollRegion = Me._colScrollRegions.GetNextVisibleRegion(activeCol, False)

            ' Past the last column region, the next row region becomes active, floating ones
            ' included. The column region then wraps to the first one.
            If nextCol Is Nothing Then
                ' Activate the next visible row scroll region but include the
                ' floating row scroll regions.
                '
                Dim nextRow As RowScrollRegion = Me._rowScrollRegions.GetNextVisibleRegion(activeRow, True)
                If Not nextRow Is Nothing AndAlso Not nextRow Is activeRow Then
                    Me._grid.ActiveRowScrollRegion = nextRow
                End If

                nextCol = Me._colScrollRegions.GetNextVisibleRegion(Nothing, False)
            End If

            ' The region is assigned only when it differs, so the active region is not set to
            ' itself again.
            If Not nextCol Is Nothing AndAlso Not nextCol Is activeCol Then
                Me._grid.ActiveColScrollRegion = nextCol
            End If
        End Sub

        Friend Sub ActivatePreviousRegion()
            Dim activeCol As ColScrollRegion = Me._grid.ActiveColScrollRegion
            Dim activeRow As RowScrollRegion = Me._grid.ActiveRowScrollRegion

            If activeCol Is Nothing OrElse activeRow Is Nothing OrElse Me._grid Is Nothing Then Return

            ' We get the previous visible col scroll region first. If we don't find it then
            ' activate the previous visible row scroll region and get the last col scroll region.
            '
            Dim prevCol As ColScrollRegion = Me._colScrollRegions.GetPreviousVisibleRegion(activeCol, False)

            If prevCol Is Nothing Then
                ' Activate the previous visible row scroll region but include the
                ' floating row scroll regions.
                '
                Dim prevRow As RowScrollRegion = Me._rowScrollRegions.GetPreviousVisibleRegion(activeRow, True)
                If Not prevRow Is Nothing AndAlso Not prevRow Is activeRow Then
                    Me._grid.ActiveRowScrollRegion = prevRow
                End If

                ' GetPreviousVisibleRegion with Nothing gives the last visible column region, used
                ' to wrap around.
                prevCol = Me._colScrollRegions.GetPreviousVisibleRegion(Nothing, False)
            End If

            If Not prevCol Is Nothing AndAlso Not prevCol Is activeCol Then
                Me._grid.ActiveColScrollRegion = prevCol
            End If
        End Sub

#End Region 'ActivateNextRegion/ActivatePreviousRegion

#End Region  'SupportFunctions

#Region "GettingFirstCell / TogglingByKybd"

        ' SSP 8/13/04
        ' Made the property accessible internally.
        '
        Friend ReadOnly Property GettingFirstCell() As Boolean
            Get
                Return Me._gettingFirstCell
            End Get
        End Property

        Friend ReadOnly Property TogglingByKybd() As Boolean
            Get
                Return Me._togglingByKybd
            End Get
        End Property
#End Region ' GettingFirstCell / TogglingByKybd

    End Class
End Namespace
