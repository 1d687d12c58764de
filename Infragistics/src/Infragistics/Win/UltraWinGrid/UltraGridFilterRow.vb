' Keeps each column's pending filter-row entry on that column's ColumnFilter object rather than on
' the cells: an operand and an operator value, each with a flag saying it changed since the last
' apply. GetCellValue and GetOperatorValue show a pending entry when there is one, and otherwise
' derive what to show from the conditions already applied. ApplyFilters turns the pending entries
' into a cloned filter holding at most one condition. It raises a cancellable
' BeforeRowFilterChanged event, copies the clone into the original, re-filters the rows, raises
' AfterRowFilterChanged and then adjusts the scroll region. Row height comes either from the
' tallest ideal filter cell or, under row layout, from a private grid-bag manager that is rebuilt
' whenever the band's layout cache version changes, with each column replaced by a CellLayoutItem
' bound to this row.
#Region "Imports"
Imports System.Drawing
Imports Infragistics.Win
Imports Infragistics.Win.Layout
#End Region

Namespace Infragistics.Win.UltraWinGrid
#Region "UltraGridFilterRow"

    ''' <summary>
    ''' A special row derived from <see cref="UltraGridSpecialRowBase"/> that allows users
    ''' to filter out rows within a band.
    ''' </summary>
    Public Class UltraGridFilterRow
        Inherits UltraGridSpecialRowBase

#Region "Private Variables"
        ' When the row is using row layout, cache the manager for the row layout.
        Private filterRowLayoutManager As LayoutManagerBase = Nothing
        ''' <summary>
        ''' Holds the band's RowLayoutCacheVersion from the last time filterRowLayoutManager was
        ''' built; GetFilterRowLayoutManager rebuilds the manager whenever the two differ.
        ''' </summary>
        Private verifiedRowLayoutVersion As Integer = -1
        ''' <summary>
        ''' Only meaningful after GetFilterRowLayoutManager has run, which is why BaseHeight calls
        ''' that method before reading this field.
        ''' </summary>
        Private cachedRowLayoutPreferredHeight As Integer = -1
#End Region

#Region "Constructor"

        ''' <summary>
        ''' Contructor
        ''' </summary>
        ''' <param name="parentCollection"></param>
        Friend Sub New(ByVal parentCollection As RowsCollection)
            ' The base class takes the band from this same collection, so the row's band and its
            ' parent collection always agree.
            MyBase.New(parentCollection)
        End Sub

#End Region

#Region "Non-Shared Methods"

#Region "FilterOperations"

#Region "ApplyFilters"

        ''' <summary>
        ''' Every filter-row read and write goes through this collection, so the row's pending
        ''' operand and operator state lives on the active column filters of its parent rows
        ''' collection.
        ''' </summary>
        Friend ReadOnly Property ColumnFilters() As ColumnFiltersCollection
            Get
                Return Me.ParentCollection.ActiveColumnFiltersForceAllocation
            End Get
        End Property

        ''' <summary>
        ''' Applies any filters specified in the filter row.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">Sets the current filter criteria of the cells in the FilterRow into the <see cref="ColumnFilter"/> object. The grid automatically calls the FilterRow.ApplyFilters method when you press enter in a filter cell, if the ColumnFilter object's <b>FilterEvaluationTrigger</b> is set to OnEnterKeyOrLeaveRow, or OnCellValueChange depending on the FilterEvaluationTrigger setting of the ColumnFilter object.</p>
        ''' </remarks>
        Public Sub ApplyFilters()
            ' The public entry point always commits an editor that is in edit mode, so text typed
            ' but not yet committed is included in the filter.
            ApplyFilters(True)
        End Sub

        ''' <summary>
        ''' Used to apply any filters specified in the filter row.
        ''' </summary>
        ''' <param name="commitEditValues">Whether editors in edit mode should be committed into the underlying cell values.</param>
        Friend Sub ApplyFilters(ByVal commitEditValues As Boolean)
            ' Applies column by column; columns without a column filter return early in the
            ' per-column overload, so the loop is harmless for them.
            Dim c As UltraGridColumn

            For Each c In Me.Band.Columns
                Me.ApplyFilters(c, commitEditValues)
            Next c
        End Sub

        ''' <summary>
        ''' Used to apply the filters specified in the filter row for the given column.
        ''' </summary>
        ''' <param name="column">UltraGridColumn</param>
        Friend Sub ApplyFilters(ByVal column As UltraGridColumn, ByVal commitEditValues As Boolean)
            ' If the cell of this column is in edit mode, commit its edit value first.
            '
            If commitEditValues Then
                Dim activeCell As UltraGridCell = column.Layout.ActiveCell
                ' The commit only happens when the active cell belongs to this row and to this
                ' column; editors in other rows or columns are left alone.
                If Not activeCell Is Nothing AndAlso activeCell.IsInEditMode AndAlso activeCell.Row Is Me AndAlso activeCell.Column Is column Then
                    Dim alsoExitRow As Boolean = True
                    activeCell.CommitEditValue(alsoExitRow, True)
                End If
            End If

            Dim filters As ColumnFiltersCollection = Me.ColumnFilters
            ' HasColumnFilter is checked before indexing, so a column that has no filter is
            ' skipped instead of being indexed.
            Dim origColumnFilter As ColumnFilter = If(filters.HasColumnFilter(column), filters(column), Nothing)
            If Nothing Is origColumnFilter Then Return

            ' When neither the operand nor the operator changed since the last apply there is
            ' nothing to do, so repeated calls raise no events and do not re-filter.
            If origColumnFilter.filterOperandModifiedSinceLastApply OrElse origColumnFilter.filterOperatorModifiedSinceLastApply Then
                Dim operatorVal As Object = Me.GetOperatorValue(column)
                Dim operandVal As Object = Me.GetCellValue(column)

                ' The clone is the object that goes into BeforeRowFilterChangedEventArgs, so a
                ' handler that cancels leaves the original filter untouched.
                Dim newColumnFilter As ColumnFilter = origColumnFilter.Clone()
                ' Whatever conditions the filter held before are replaced by at most one condition
                ' built from the filter row's operator and operand.
                newColumnFilter.FilterConditions.Clear()

                ' A Nothing or DBNull operand adds no condition, so applying it removes all
                ' filtering on this column.
                If Not operandVal Is Nothing AndAlso Not System.DBNull.Value Is operandVal Then
                    Dim fco As FilterComparisionOperator = Me.GetComparisionOperatorFromOperatorValue(column, operatorVal)

                    Dim operandStr As String = operandVal.ToString()
                    ' The special Blanks and NonBlanks texts become condition sentinels, and only
                    ' Equals or NotEquals make sense with them; for example GreaterThan with
                    ' Blanks becomes Equals BlankCellValue.
                    If UltraGridBand.FilterBlanks = operandStr OrElse UltraGridBand.FilterNonBlanks = operandStr Then
                        operandVal = If(UltraGridBand.FilterBlanks = operandStr, FilterCondition.BlankCellValue, FilterCondition.NonBlankCellValue)
                        If FilterComparisionOperator.Equals <> fco AndAlso FilterComparisionOperator.NotEquals <> fco Then
                            fco = FilterComparisionOperator.Equals
                            ' The displayed operator is changed to match the forced Equals. This
                            ' marks the operator as modified, but the flag is cleared again below
                            ' if the apply succeeds.
                            Me.SetOperatorValue(column, fco)
                        End If
                    End If

                    newColumnFilter.FilterConditions.Add(fco, operandVal)
                End If

                ' The helper returns False when a BeforeRowFilterChanged handler cancels. In that
                ' case the pending values and the modified flags are kept, so the cell stays dirty
                ' and a later apply tries again.
                Dim cancelFilterOp As Boolean = Not ApplyNewFiltersHelper(origColumnFilter, newColumnFilter, Me)
                If Not cancelFilterOp Then
                    ' Clearing the pending operand lets GetCellValue fall back to showing the
                    ' condition that was just applied.
                    origColumnFilter.filterRowOperandValue = Nothing
                    origColumnFilter.filterOperandModifiedSinceLastApply = False
                    origColumnFilter.filterOperatorModifiedSinceLastApply = False

                    ' Update data changed state of all the cells in this filter row based on
                    ' whether a column filter has been modified after last apply filters operation.
                    Me.UpdateRowDataChangedHelper()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Shared so that code without a filter row can apply a prepared filter: filterRow may be
        ''' Nothing, and then only the scroll-into-view step is skipped. Returns False only on
        ''' cancel.
        ''' </summary>
        Friend Shared Function ApplyNewFiltersHelper(ByVal origColumnFilter As ColumnFilter, ByVal newColumnFilter As ColumnFilter, ByVal filterRow As UltraGridFilterRow) As Boolean
            Dim column As UltraGridColumn = origColumnFilter.Column
            Dim ownerBand As UltraGridBand = column.Band
            Dim gridLayout As UltraGridLayout = If(Not ownerBand Is Nothing, ownerBand.Layout, Nothing)
            ' Each link is checked for Nothing. Without a grid no events fire and no rows are
            ' re-filtered, but the new conditions are still copied into the original filter.
            Dim grid As UltraGridBase = If(Not gridLayout Is Nothing, gridLayout.Grid, Nothing)

            Dim e As New BeforeRowFilterChangedEventArgs(newColumnFilter)
            If Not grid Is Nothing Then
                grid.FireCommonEvent(CommonEventIds.BeforeRowFilterChanged, e)
            End If

            ' A cancelled change returns before InitializeFrom, so the original filter keeps its
            ' old conditions.
            If e.Cancel Then
                Return False
            End If

            ' The new conditions are copied into the existing filter object rather than swapping
            ' in the clone, so everything that holds the original filter sees the change.
            origColumnFilter.InitializeFrom(newColumnFilter)

            If Not grid Is Nothing Then
                ' The event handler may have changed ProcessMode, and that choice is honoured when
                ' sorting and filtering the rows of the column's band.
                grid.Rows.EnsureSortedAndFilteredHelper(e.ProcessMode, column.Band)

                grid.FireCommonEvent(CommonEventIds.AfterRowFilterChanged, New AfterRowFilterChangedEventArgs(column, origColumnFilter))

                ' When scrolling to fill, make sure that filtering out rows doesn't leave
                ' empty space below the last row.
                '
                Dim scrollRegion As RowScrollRegion = gridLayout.ActiveRowScrollRegion
                ' The adjustment is skipped when ScrollBounds is ScrollToLastItem or when no rows
                ' remain visible.
                If Not scrollRegion Is Nothing AndAlso gridLayout.Rows.VisibleRowCount > 0 AndAlso gridLayout.ScrollBounds <> ScrollBounds.ScrollToLastItem Then
                    ' The original first row is saved so it can be restored if scrolling to the
                    ' top turns out to be wrong.
                    Dim origFirstRow As UltraGridRow = scrollRegion.FirstRow
                    scrollRegion.SetDestroyVisibleRows()
                    scrollRegion.RegenerateVisibleRows()
                    ' When the last row is visible but the first is not, space may sit empty below
                    ' the rows, for example after 50 rows filter down to 3 while the grid was
                    ' scrolled down. In that case the region is re-anchored at the first visible
                    ' row.
                    If scrollRegion.IsLastScrollableRowVisible() AndAlso Not scrollRegion.IsFirstScrollableRowVisible() Then
                        scrollRegion.FirstRow = gridLayout.Rows.GetFirstVisibleRow()
                        scrollRegion.SetDestroyVisibleRows()
                        scrollRegion.RegenerateVisibleRows(False)
                        ' If the last row drops out of view after re-anchoring, the rows overfill
                        ' the region, so the original first row is put back.
                        If Not scrollRegion.IsLastScrollableRowVisible() Then
                            scrollRegion.FirstRow = origFirstRow
                            scrollRegion.SetDestroyVisibleRows()
                        End If
                    End If
                End If

                ' If filter row has been scrolled out of view then scroll it into view.
                '
                If Not filterRow Is Nothing AndAlso Not scrollRegion Is Nothing Then
                    ' Filtering can scroll the filter row out of the region, so it is brought back
                    ' into view so the user can keep editing the filter.
                    scrollRegion.ScrollRowIntoView(filterRow, False, True)
                End If
            End If

            Return True
        End Function

        ''' <summary>
        ''' Clears the dirty flag on each allocated cell whose column has nothing pending. The row's
        ''' own flag is cleared only when no column is still pending. For example, with columns A
        ''' applied and B still modified, A's cell is cleared but the row stays dirty.
        ''' </summary>
        Private Sub UpdateRowDataChangedHelper()
            Dim atLeastOneColumnFilterReadyToEvaluate As Boolean = False
            For Each col As UltraGridColumn In Me.Band.Columns
                Dim filter As ColumnFilter = Me.GetColumnFilterIfAllocated(col)
                If Not filter Is Nothing Then
                    If filter.filterOperandModifiedSinceLastApply OrElse filter.filterOperatorModifiedSinceLastApply Then
                        atLeastOneColumnFilterReadyToEvaluate = True
                        Continue For
                    End If
                End If

                ' The filters of this column have been applied, so its cell is no
                ' longer dirty.
                ' 
                Dim cell As UltraGridCell = Me.GetCellIfAllocated(col)
                ' Only cells that already exist are touched, so this pass creates no cells.
                If Not cell Is Nothing Then
                    cell.SetDataChanged(False)
                End If
            Next col

            If Not atLeastOneColumnFilterReadyToEvaluate Then
                Me.SetDataChanged(False)
            End If
        End Sub

#End Region

#Region "GetComparisionOperatorFromOperatorValue"

        ''' <summary>
        ''' Custom cannot be applied as a single condition, so it resolves to the column's default
        ''' filter operator. This is the case for the Custom value GetOperatorValue reports when
        ''' there are several conditions.
        ''' </summary>
        Friend Function GetComparisionOperatorFromOperatorValue(ByVal column As UltraGridColumn, ByVal operatorValue As Object) As FilterComparisionOperator
            Dim retVal As FilterComparisionOperator = FilterCondition.GetFilterComparisonOperator(operatorValue)
            If FilterComparisionOperator.Custom = retVal Then
                retVal = column.Layout.GetAssociatedFilterComparisionOperator(column.FilterOperatorDefaultValueResolved)
            End If

            Return retVal
        End Function

        ''' <summary>
        ''' Gives the operator as an enum with Custom already resolved, using the same rules
        ''' ApplyFilters uses.
        ''' </summary>
        Friend Function GetOperatorValueAsEnum(ByVal column As UltraGridColumn) As FilterComparisionOperator
            Return Me.GetComparisionOperatorFromOperatorValue(column, Me.GetOperatorValue(column))
        End Function

#End Region

#Region "Clear Button & Operator Button"

        ''' <summary>
        ''' Indexes the collection directly. The setters use it because they always need a filter
        ''' object to store pending values on.
        ''' </summary>
        Friend Function GetColumnFilter(ByVal column As UltraGridColumn) As ColumnFilter
            Return Me.ColumnFilters(column)
        End Function
        ''' <summary>
        ''' Returns Nothing for a column that has no filter, so the read paths (operand, operator,
        ''' tooltip, active state) can answer without indexing one.
        ''' </summary>
        Friend Function GetColumnFilterIfAllocated(ByVal column As UltraGridColumn) As ColumnFilter
            Dim filters As ColumnFiltersCollection = Me.ColumnFilters
            If Not filters.HasColumnFilter(column) Then
                Return Nothing
            End If

            Return filters(column)
        End Function

#Region "IsOperandEditable"

        ''' <summary>
        ''' Only the Disabled and None styles block editing; this decides cell activation, while
        ''' Hidden looks at None alone.
        ''' </summary>
        Friend Function IsOperandEditable(ByVal column As UltraGridColumn) As Boolean
            Dim fos As FilterOperandStyle = column.FilterOperandStyleResolved
            Return FilterOperandStyle.Disabled <> fos AndAlso FilterOperandStyle.None <> fos
        End Function

#End Region

#Region "GetOperatorValueListItem, GetCurrentOperatorImage"

        ''' <summary>
        ''' GetText reports the item's position through selectedIndex. If it leaves an index outside
        ''' the list, for example -1, Nothing is returned instead of throwing.
        ''' </summary>
        Friend Function GetOperatorValueListItem(ByVal filterComparisonOperator As FilterComparisionOperator) As ValueListItem
            Dim selectedIndex As Integer = -1
            Dim vl As ValueList = Me.Layout.FilterOperatorValueListAll
            DirectCast(vl, IValueList).GetText(filterComparisonOperator, selectedIndex)
            Dim selectedItem As ValueListItem = If(selectedIndex >= 0 AndAlso selectedIndex < vl.ValueListItems.Count, vl.ValueListItems(selectedIndex), Nothing)

            Return selectedItem
        End Function

        ''' <summary>
        ''' Retrieves, for the specified column, the image used for the current operator value.
        ''' </summary>
        ''' <param name="column"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function GetCurrentOperatorImage(ByVal column As UltraGridColumn) As Object
            Dim myValue As Object = Me.GetOperatorValue(column)
            Dim myImage As Object = Nothing

            ' Only enum operator values have an image; any other operator value type gives
            ' Nothing.
            If TypeOf (myValue) Is FilterComparisionOperator Then
                Dim comparisionOperatorValue As FilterComparisionOperator = CType(myValue, FilterComparisionOperator)
                Dim vli As ValueListItem = Me.GetOperatorValueListItem(comparisionOperatorValue)
                If Not vli Is Nothing Then
                    myImage = vli.Appearance.Image
                End If
            End If

            Return myImage
        End Function

#End Region

#Region "GetOperatorValue, SetOperatorValue"

        ' If the filter row's operator doesn't reflect the filter conditions in the column filter 
        ' then update the filter row's operator since users can't set the column filter's filter 
        ' condition's comparison operator from the editor. For this they have to use the filter
        ' dropdown.
        '
        Friend Function GetOperatorValue(ByVal column As UltraGridColumn) As Object
            ' A pending operator wins. Otherwise the operator is derived from the applied
            ' conditions: none gives the stored operator when it is a non-Custom enum, else the
            ' column's default; one gives that condition's operator, for example GreaterThan; two
            ' or more give Custom.
            Dim filter As ColumnFilter = Me.GetColumnFilterIfAllocated(column)

            Dim retVal As Object = If(Not filter Is Nothing, filter.filterRowOperatorValue, Nothing)
            If Nothing Is filter OrElse Not filter.filterOperatorModifiedSinceLastApply Then
                Dim conds As FilterConditionsCollection = If(Not filter Is Nothing, filter.FilterConditions, Nothing)
                If Nothing Is conds OrElse conds.Count = 0 Then
                    ' With no conditions left, the operator the user last chose stays visible,
                    ' because ApplyFilters clears the pending operand but never
                    ' filterRowOperatorValue.
                    retVal = If(TypeOf retVal Is FilterComparisionOperator AndAlso FilterComparisionOperator.Custom <> DirectCast(retVal, FilterComparisionOperator), _
                       retVal, column.Layout.GetAssociatedFilterComparisionOperator(column.FilterOperatorDefaultValueResolved))
                ElseIf 1 = conds.Count Then

                    retVal = conds(0).ComparisionOperator

                Else
                    retVal = FilterComparisionOperator.Custom

                End If
            End If

            Return retVal
        End Function

        ''' <summary>
        ''' Only records the operator as pending and marks the cell dirty; nothing is filtered until
        ''' ApplyFilters runs for the column.
        ''' </summary>
        Friend Sub SetOperatorValue(ByVal column As UltraGridColumn, ByVal val As Object)

            Dim filter As ColumnFilter = Me.GetColumnFilter(column)
            filter.filterRowOperatorValue = val
            filter.filterOperatorModifiedSinceLastApply = True

            Me.Cells(column).SetDataChanged(True)
            Me.InvalidateCellAllRegions(column, True, True)

            ' If the cell is in edit mode, check to see if the operator editor 
            ' is in edit mode. If it is then update the editor's value.
            Dim cell As UltraGridCell = Me.GetCellIfAllocated(column)
            ' Keeps an open operator editor showing the new value, for example when ApplyFilters
            ' forces Equals for a Blanks operand while the cell is being edited.
            If Not cell Is Nothing AndAlso cell.IsInEditMode AndAlso column.FilterOperatorEditor.IsInEditMode Then
                column.FilterOperatorEditor.Value = val
            End If
        End Sub

#End Region

#Region "GetIdealClearButtonSize, GetIdealOperatorButtonSize"

        Friend Function GetIdealClearButtonSize() As Size
            ' Square button whose side is the larger of the system vertical scroll bar width and
            ' 18 pixels, so a 17-pixel scroll bar gives 18 by 18 and a 22-pixel one gives 22 by
            ' 22.
            Dim dimension As System.Int32 = Math.Max(System.Windows.Forms.SystemInformation.VerticalScrollBarWidth, 18)

            Return New Size(dimension, dimension)
        End Function

        Friend Function GetIdealOperatorButtonSize() As Size
            Dim dimension As Integer = Math.Max(System.Windows.Forms.SystemInformation.VerticalScrollBarWidth, 18)

            Return New Size(dimension, dimension)
        End Function

#End Region

#Region "GetIdealOperandCellHeight, GetIdealOpearatorCellHeight"

        ''' <summary>
        ''' Font height of the operator appearance plus padding on both sides, with a floor of 18; a
        ''' 13-pixel font with padding 1 gives 15, which is raised to 18.
        ''' </summary>
        Friend Function GetIdealOpearatorCellHeight(ByVal column As UltraGridColumn) As Integer
            Dim metricsBasedHeight As Integer = Me.Band.GetBLOverrideAppearanceFontHeight(UltraGridOverride.OverrideAppearanceIndex.FilterOperatorAppearance)
            Return Math.Max(18, metricsBasedHeight + 2 * Me.BandInternal.CellPaddingResolved)
        End Function

        ''' <summary>
        ''' Taking the larger of the normal and active font heights keeps the height the same
        ''' whether or not the row is active; unlike the operator cell there is no 18-pixel floor.
        ''' </summary>
        Friend Function GetIdealOperandCellHeight(ByVal column As UltraGridColumn) As Integer
            ' We should use the max of the active and non-active appearances.
            Dim metricsBasedHeight As Integer = Math.Max(Me.Band.GetBLOverrideAppearanceFontHeight(UltraGridOverride.OverrideAppearanceIndex.FilterRowAppearance), _
                Me.Band.GetBLOverrideAppearanceFontHeight(UltraGridOverride.OverrideAppearanceIndex.FilterRowAppearanceActive))

            Return metricsBasedHeight + 2 * Me.BandInternal.CellPaddingResolved
        End Function

        ''' <summary>
        ''' With AboveOperand the operator cell is stacked on the operand, so 15 plus 18 gives 33.
        ''' With WithOperand the operator button sits beside it and only raises the height to the
        ''' button's height. Other locations add nothing. A clear button inside the cell can also
        ''' raise the height.
        ''' </summary>
        Friend Function GetIdealFilterCellHeight(ByVal column As UltraGridColumn) As Integer
            Dim opCellHeight As Integer = Me.GetIdealOperandCellHeight(column)

            Dim operatorLoc As FilterOperatorLocation = column.FilterOperatorLocationResolved
            If FilterOperatorLocation.AboveOperand = operatorLoc Then
                opCellHeight = opCellHeight + Me.GetIdealOpearatorCellHeight(column)
            ElseIf FilterOperatorLocation.WithOperand = operatorLoc Then
                opCellHeight = Math.Max(opCellHeight, Me.GetIdealOperatorButtonSize().Height)
            End If

            Dim clearButtonLoc As FilterClearButtonLocation = Me.BandInternal.FilterClearButtonLocationResolved
            If FilterClearButtonLocation.Cell = clearButtonLoc OrElse FilterClearButtonLocation.RowAndCell = clearButtonLoc Then
                opCellHeight = Math.Max(opCellHeight, Me.GetIdealClearButtonSize().Height)
            End If

            Return opCellHeight
        End Function

#End Region

        ''' <summary>
        ''' Raises FilterCellValueChanged and returns whatever ApplyNewFilter the handler leaves.
        ''' With no grid, the caller's proposed value is returned unchanged.
        ''' </summary>
        Friend Function FireFilterCellValueChangedHelper(ByVal column As UltraGridColumn, ByVal applyNewFilters As Boolean) As Boolean
            Dim grid As UltraGridBase = Me.Layout.Grid
            If Not grid Is Nothing Then
                Dim filterCell As UltraGridFilterCell = CType(Me.Cells(column), UltraGridFilterCell)
                Dim eventArgs As New FilterCellValueChangedEventArgs(filterCell, applyNewFilters)

                grid.FireCommonEvent(CommonEventIds.FilterCellValueChanged, eventArgs, True)
                applyNewFilters = eventArgs.ApplyNewFilter
            End If

            Return applyNewFilters
        End Function

        Friend Sub ClearFilterButtonClickedHelper(ByVal column As UltraGridColumn, ByVal applyNewFilters As Boolean)
            ' Read before the value is cleared, so the check below can tell whether there was
            ' anything to clear.
            Dim curVal As Object = Me.GetCellValue(column)
            Dim myCell As UltraGridCell = Me.GetCellIfAllocated(column)
            Dim editingCellInRow As Boolean = Not myCell Is Nothing AndAlso myCell.IsInEditMode

            ' Clearing stores Nothing as the pending operand, which ApplyFilters treats as
            ' removing the column's conditions.
            Me.SetCellValue(column, Nothing)

            ' An already empty cell raises no event. A cell in edit mode is only cleared, with the
            ' change left pending, so no event fires and nothing is applied here.
            If Not (curVal Is Nothing OrElse curVal Is System.DBNull.Value) AndAlso Not editingCellInRow Then
                applyNewFilters = Me.FireFilterCellValueChangedHelper(column, applyNewFilters)
                If applyNewFilters Then
                    ' Applied without committing editors, since the editor's value was just
                    ' replaced by the clear.
                    Me.ApplyFilters(column, False)
                End If
            End If
        End Sub

        ' Clears the filter of the given column, or the filters of all columns when
        ' no column is given.
        ' 
        Friend Sub OnFilterClearButtonClicked(ByVal column As UltraGridColumn)
            ' With a column only that column is cleared, and it is applied at once only when its
            ' trigger is OnCellValueChange. Without a column every filter is cleared and then
            ' applied in one pass. Both paths first require that edit mode can be ended, unless
            ' this row's cell for the column is the one being edited.
            If Not column Is Nothing Then
                Dim cell As UltraGridCell = Me.GetCellIfAllocated(column)
                Dim editingCellInRow As Boolean = Not cell Is Nothing AndAlso cell.IsInEditMode

                ' If we are able to commit the edit value of the cell in edit then continue with the 
                ' operation.
                '
                If editingCellInRow OrElse Me.Layout.ExitEditModeHelper() Then
                    Me.ClearFilterButtonClickedHelper(column, FilterEvaluationTrigger.OnCellValueChange = column.FilterEvaluationTriggerResolved)
                End If
            Else
                If Me.Layout.ExitEditModeHelper() Then
                    Dim filters As ColumnFiltersCollection = Me.ColumnFilters
                    ' Walks filters by position and skips positions that have no filter. Each
                    ' clear passes False, so the single ApplyFilters call afterwards applies all
                    ' columns together.
                    For j As Integer = 0 To filters.Count - 1
                        Dim filter As ColumnFilter = If(filters.HasColumnFilter(j), filters(j), Nothing)
                        If Not filter Is Nothing Then
                            Me.ClearFilterButtonClickedHelper(filter.Column, False)
                        End If
                    Next j

                    Me.ApplyFilters()
                End If
            End If
        End Sub

        Friend Function GetCellTooltip(ByVal column As UltraGridColumn) As String
            Dim operandVal As Object = Me.GetCellValue(column)
            ' An empty operand gives no tooltip.
            If Not operandVal Is Nothing AndAlso Not System.DBNull.Value Is operandVal Then
                ' The custom text means several conditions are applied, so the tooltip describes
                ' the whole column filter.
                If Not operandVal Is Nothing AndAlso operandVal.ToString() = UltraGridBand.FilterCustomText Then
                    Return Me.GetColumnFilter(column).ToString()
                Else
                    ' A single condition is described from the current operator and operand, which
                    ' can be pending values not yet applied.
                    Dim comparisonOperator As FilterComparisionOperator = Me.GetComparisionOperatorFromOperatorValue(column, Me.GetOperatorValue(column))
                    Dim sb As New System.Text.StringBuilder()
                    FilterCondition.ToString(column, sb, False, comparisonOperator, operandVal)
                    Return sb.ToString()
                End If
            End If

            Return Nothing
        End Function


        ''' <summary>
        ''' Returns true if the column filter of the given column has any filter conditions.
        ''' </summary>
        ''' <param name="column">The column to check.</param>
        ''' <returns>True if there are active filters, false otherwise.</returns>
        Friend Function HasActiveFilters( _
          ByVal column As UltraGridColumn _
        ) As Boolean
            ' A column without a filter has no active filters.
            Dim cf As ColumnFilter = Me.GetColumnFilterIfAllocated(column)
            Return Not cf Is Nothing AndAlso cf.HasFilterConditions
        End Function

        Friend Function IsFilterCellInputValid(ByVal column As UltraGridColumn, ByVal operandVal As Object, ByRef errorMessage As String) As Boolean
            errorMessage = Nothing

            ' Only the Match operator is checked; any other operator, or a non-enum operator
            ' value, always counts as valid.
            Dim val As Object = Me.GetOperatorValue(column)
            If TypeOf val Is FilterComparisionOperator Then
                Dim comparisonOperator As FilterComparisionOperator = CType(val, FilterComparisionOperator)
                If FilterComparisionOperator.Match = comparisonOperator Then
                    ' Simply check the search pattern
                    '
                    Try
                        ' The validator reports a bad pattern by throwing, and its message is
                        ' handed back through errorMessage.
                        FilterCondition.ValidateSearchPattern(comparisonOperator, operandVal)
                    Catch ex As System.Exception
                        errorMessage = ex.Message
                        Return False
                    End Try
                End If
            End If

            Return True
        End Function

        Friend ReadOnly Property RowSelectorHasClearButton() As Boolean
            Get
                Dim clearButtonLocation As FilterClearButtonLocation = _
                    Me.BandInternal.FilterClearButtonLocationResolved
                ' The row selector has a clear button for Row and RowAndCell; cells have one for
                ' Cell and RowAndCell, so RowAndCell puts a button in both places.
                Return FilterClearButtonLocation.Row = clearButtonLocation OrElse _
                        FilterClearButtonLocation.RowAndCell = clearButtonLocation
            End Get
        End Property

#End Region ' Clear Button & Operator Button

#Region "Filter Row Cell Overrides"

        Friend Overrides Function GetResolvedCellActivation(ByVal column As UltraGridColumn) As Activation

            ' Operand styles Disabled and None make the cell inactive instead of read-only.
            If Me.IsOperandEditable(column) Then
                Return Activation.AllowEdit
            Else
                Return Activation.Disabled
            End If
        End Function

        Public Overrides Function GetCellValue(ByVal column As UltraGridColumn) As Object

            Dim filter As ColumnFilter = Me.GetColumnFilterIfAllocated(column)

            ' Any pending operand wins. Nothing with the modified flag set, as after a clear, is
            ' returned as Nothing, while a column with no applied condition gives DBNull.
            ' ApplyFilters treats both as empty.
            Dim retVal As Object = If(Not filter Is Nothing, filter.filterRowOperandValue, Nothing)
            If Nothing Is retVal Then
                If Nothing Is filter OrElse Not filter.filterOperandModifiedSinceLastApply Then
                    Dim conds As FilterConditionsCollection = If(Not filter Is Nothing, filter.FilterConditions, Nothing)
                    If Nothing Is conds OrElse conds.Count = 0 Then
                        retVal = System.DBNull.Value
                    ElseIf 1 = conds.Count Then

                        ' A single applied condition shows its compare value, so the cell reflects
                        ' a filter that was set somewhere other than this row.
                        retVal = conds(0).CompareValue

                    Else

                        ' Multiple conditions are shown as the custom text.
                        '
                        retVal = UltraGridBand.FilterCustomText

                    End If
                End If
            End If

            Return retVal
        End Function

        Friend Overrides Sub SetCellValue(ByVal column As UltraGridColumn, ByVal val As Object, ByVal suppressErrorMessagePrompt As Boolean)
            ' Unlike the base class, which ignores writes, the value is kept as a pending operand
            ' on the column filter; suppressErrorMessagePrompt is not used here.
            Dim filter As ColumnFilter = Me.GetColumnFilter(column)

            filter.filterRowOperandValue = val
            filter.filterOperandModifiedSinceLastApply = True

            Me.Cells(column).SetDataChanged(True)
            Me.InvalidateCellAllRegions(column, True, True)

            ' If the cell is in edit mode, check to see if the operand editor 
            ' is in edit mode. If it is then update the editor's value.
            '
            Dim cell As UltraGridCell = Me.GetCellIfAllocated(column)
            ' The editor is not written to while the cell is committing its own edit value.
            If Not cell Is Nothing AndAlso Not cell.InCommitEditValue AndAlso cell.IsInEditMode AndAlso column.FilterOperandEditor.IsInEditMode Then
                column.FilterOperandEditor.Value = val
            End If
        End Sub

#End Region

#End Region ' FilterOperations

#Region "UIElement Related Members"

        Friend Overrides ReadOnly Property BorderStyleResolved() As UIElementBorderStyle
            Get
                ' Filter rows take their border style from the band's filter row setting rather
                ' than the regular row setting.
                Return Me.BandInternal.BorderStyleFilterRowResolved
            End Get
        End Property


        Friend Overrides ReadOnly Property BorderStyleCellResolved() As UIElementBorderStyle
            Get
                Return Me.BandInternal.BorderStyleFilterCellResolved
            End Get
        End Property

        Public Overrides ReadOnly Property AutoPreviewHeight() As Integer
            Get
                ' Filter rows never show an auto preview area.
                Return 0
            End Get
        End Property

        '******************************************************************
        ' IsFilterRow
        '
        ' Return true to indicate that this row is a filter row.
        '******************************************************************
        Public Overrides ReadOnly Property IsFilterRow() As Boolean
            Get
                ' CellLayoutItem relies on this to cast the row to UltraGridFilterRow.
                Return True
            End Get
        End Property

        Friend Overrides Function CreateCell(ByVal column As UltraGridColumn) As UltraGridCell
            ' Every cell of this row is an UltraGridFilterCell; FireFilterCellValueChangedHelper
            ' casts on that basis.
            Return New UltraGridFilterCell(Me.Cells, column)
        End Function

        Friend Overrides Function IsUIElementCompatible(ByVal parent As UIElement, ByVal elem As UIElement) As Boolean
            ' Only a FilterRowUIElement can be reused for this row.
            Return TypeOf elem Is FilterRowUIElement
        End Function

        Friend Overrides Function HasSameContext(ByVal parent As UIElement, ByVal elem As UIElement) As Boolean
            Dim filterRowElem As FilterRowUIElement = TryCast(elem, FilterRowUIElement)
            ' An element is reused as is only when it already belongs to this row.
            Return Not filterRowElem Is Nothing AndAlso Me Is filterRowElem.contextRow
        End Function

        Friend Overrides ReadOnly Property RowSelectorExtentResolved() As Integer
            Get
                ' The adjustment is measured on an empty rectangle, so only the width change is
                ' added: with a 30-pixel selector and a 12-pixel group-by indent the result is 18.
                Dim rowSelExtent As Integer = Me.BandInternal.RowSelectorExtent

                Dim rectAdjust As New Rectangle
                AdjustUIElementRect(rectAdjust)

                rowSelExtent += rectAdjust.Width

                Return rowSelExtent
            End Get
        End Property

        Friend Overrides Sub AdjustUIElementRect(ByRef elemRect As Rectangle)

            ' Under group-by rows in a single-band view the row is indented like the group-by
            ' rows; the rectangle is moved right and narrowed by the same amount.
            If Me.ParentCollection.IsGroupByRows AndAlso Not Me.Layout.ViewStyleImpl.IsMultiBandDisplay Then

                Dim indent As Integer = Me.BandInternal.CalcGroupByRowIndent(Me.ParentCollection)

                elemRect.X = elemRect.X + indent
                elemRect.Width = elemRect.Width - indent


            End If
        End Sub

        Friend Overrides Function CreateRowUIElement(ByVal parent As UIElement) As UIElement
            ' Pairs with IsUIElementCompatible and InitializeUIElement, which expect this element
            ' type.
            Return New FilterRowUIElement(parent)
        End Function

        Friend Overrides Sub InitializeUIElement(ByVal elem As UIElement)
            Dim specElem As FilterRowUIElement = CType(elem, FilterRowUIElement)

            ' The cast assumes the element came from CreateRowUIElement.
            specElem.InitializeRow(Me)
        End Sub

        Friend Overrides Function GetEditorOwnerInfo(ByVal column As UltraGridColumn) As GridEmbeddableEditorOwnerInfoBase
            ' Filter cells use the column's operand editor owner info rather than the one used for
            ' data cells.
            Return column.FilterOperandEditorOwnerInfo
        End Function

        Friend Overrides Function GetEditorResolved(ByVal column As UltraGridColumn) As EmbeddableEditorBase
            Dim cell As UltraGridCell = Me.GetCellIfAllocated(column)
            ' An allocated cell decides its own editor; otherwise the column's operand editor is
            ' used.
            If Not cell Is Nothing Then
                Return cell.EditorResolved
            End If

            Return column.FilterOperandEditor
        End Function

        Friend Overrides Function GetValueListResolved(ByVal column As UltraGridColumn) As IValueList

            ' Tried in order: the cell's own list, the column's list when the operand style is
            ' UseColumnEditor, then the grid's filter drop-down, and finally Nothing when there is
            ' no grid.
            Dim cell As UltraGridCell = Me.GetCellIfAllocated(column)
            If Not cell Is Nothing AndAlso Not cell.ValueList Is Nothing Then
                Return cell.ValueList
            End If

            If FilterOperandStyle.UseColumnEditor = column.FilterOperandStyleResolved Then
                Return column.ValueList
            End If

            Dim grid As UltraGridBase = Me.Layout.Grid
            If Not grid Is Nothing Then
                Return grid.FilterDropDown
            End If

            Return Nothing
        End Function

        ' Check whether the row has been disposed. If the current active row gets removed,
        ' it gets disposed, and applying filters on a disposed row would result in an
        ' exception.
        '
        Friend Overrides Sub OnActiveStateChanged(ByVal activated As Boolean)
            MyBase.OnActiveStateChanged(activated)

            ' Deactivation applies pending entries for all columns once any column uses a
            ' leave-row trigger. Later calls in the loop find the modified flags already cleared
            ' after a successful apply.
            If Not activated AndAlso Not Me.Disposed Then
                For Each col As UltraGridColumn In Me.Band.Columns
                    Dim filterEvalTrigger As FilterEvaluationTrigger = col.FilterEvaluationTriggerResolved
                    If FilterEvaluationTrigger.OnLeaveRow = filterEvalTrigger OrElse FilterEvaluationTrigger.OnEnterKeyOrLeaveRow = filterEvalTrigger Then
                        Me.ApplyFilters()
                    End If
                Next col

            End If
        End Sub


        Friend Overrides ReadOnly Property FixedResolvedLocation() As FixedRowStyle
            Get
                ' The filter row is fixed at the top when the collection supports fixed rows, and
                ' uses default placement otherwise.
                Return If(Me.ParentCollection.SupportsFixedRows, FixedRowStyle.Top, FixedRowStyle.Default)
            End Get
        End Property


        Friend Overrides ReadOnly Property HasSpecialRowSeparatorBefore() As Boolean
            Get
                ' A filter row never draws a separator before itself, only possibly after.
                Return False
            End Get
        End Property

        '******************************************************************
        ' HasSpecialRowSeparatorAfter
        '
        ' Check the filter row flag of the band's resolved special row
        ' separator setting.
        '******************************************************************
        Friend Overrides ReadOnly Property HasSpecialRowSeparatorAfter() As Boolean
            Get
                ' Only this one flag in the resolved separator setting is tested; other flags set
                ' alongside it are ignored.
                Return (0 <> (4 And CInt(Me.BandInternal.GetSpecialRowSeparatorResolved(Me))))
            End Get
        End Property

        Friend Overrides ReadOnly Property RowSpacingBeforeResolvedBase() As Integer
            Get
                Dim retVal As Integer = Me.RowSpacingBefore

                ' A negative value means unset and falls back to the band's filter row default,
                ' while 0 is kept as an explicit zero spacing.
                If retVal < 0 Then
                    retVal = Me.BandInternal.FilterRowSpacingBeforeDefault
                End If

                Return retVal
            End Get
        End Property

        Friend Overrides ReadOnly Property RowSpacingAfterResolvedBase() As Integer
            Get
                Dim retVal As Integer = Me.RowSpacingAfter

                ' Same rule as the spacing before: negative means use the band's filter row
                ' default.
                If retVal < 0 Then
                    retVal = Me.BandInternal.FilterRowSpacingAfterDefault
                End If

                Return retVal
            End Get
        End Property

        ' Return true if all columns in the band have filterOperandStyle = None
        Public Overrides Property Hidden() As Boolean
            Get
                ' Hidden when the base says so, or when the band has at least one column and every
                ' column's operand style is None. A band with no columns leaves the row visible,
                ' and the loop stops at the first column whose style is not None.
                If MyBase.Hidden Then
                    Return True
                End If

                Dim cols As ColumnsCollection = Me.BandInternal.Columns
                Dim colCount As Integer = cols.Count
                Dim retValue As Boolean = colCount > 0

                For j As Integer = 0 To colCount - 1
                    If False = retValue Then
                        Exit For
                    End If

                    retValue = FilterOperandStyle.None = cols(j).FilterOperandStyleResolved
                Next j

                Return retValue
            End Get
            Set(ByVal Value As Boolean)
                ' The setter only writes the base flag, so the getter can still report True after
                ' False is assigned.
                MyBase.Hidden = Value
            End Set
        End Property

        Friend Overrides ReadOnly Property RowPromptResolved() As String
            Get
                Dim prompt As String = Me.BandInternal.FilterRowPromptResolved

                ' The prompt appears only when it is non-empty and HasFilters is False.
                If Not prompt Is Nothing AndAlso prompt.Length <> 0 AndAlso Not Me.HasFilters Then
                    Return prompt
                End If

                Return Nothing
            End Get
        End Property

#Region "BaseHeight"

        Friend Overrides ReadOnly Property BaseHeight() As Integer
            Get
                Dim h As Integer = 0

                ' Row layout heights come from the preferred size of the filter row's own layout
                ' manager; otherwise the height is the tallest ideal filter cell across all of the
                ' band's columns.
                If Me.BandInternal.UseRowLayoutResolved Then
                    ' Verifying the layout manager also updates the cached preferred height.
                    ' 
                    Me.GetFilterRowLayoutManager()
                    ' Only current because the call just above refreshes it when the band's layout
                    ' cache changed.
                    h = cachedRowLayoutPreferredHeight
                Else
                    ' Use ideal filter cell height instead of operand metric based height as they
                    ' can be different when operator goes above or below the operand.
                    '
                    For i As Integer = 0 To Me.BandInternal.Columns.Count - 1
                        h = Math.Max(h, Me.GetIdealFilterCellHeight(Me.BandInternal.Columns(i)))
                    Next i
                End If

                ' Borders are added top and bottom, so an ideal height of 18 with 1-pixel borders
                ' gives 20; the result is never less than the base height.
                h += 2 * Me.Layout.GetBorderThickness(Me.BorderStyleResolved)

                h = Math.Max(h, MyBase.BaseHeight)

                Return h
            End Get
        End Property

#End Region ' BaseHeight


        Friend Overrides ReadOnly Property LayoutManager() As LayoutManagerBase
            Get
                ' Returns the cached manager, rebuilding it first if the band's row layout cache
                ' version moved on.
                Return Me.GetFilterRowLayoutManager()

            End Get
        End Property


        ' Returns the layout manager of the filter row and caches the preferred height of the
        ' row layout.
        ' 
        Friend Function GetFilterRowLayoutManager() As LayoutManagerBase
            ' Cache the manager instance for the row layout so that the performance
            ' is not hindered.
            '
            Me.BandInternal.VerifyRowLayoutCache()

            ' The manager is rebuilt only when the band's cache version differs from the one
            ' recorded at the last build.
            If Me.verifiedRowLayoutVersion <> Me.BandInternal.RowLayoutCacheVersion Then
                ' A fresh manager is created even when the band has no source manager; it then
                ' stays empty apart from its calculated preferred size.
                Dim newLayoutManager As GridBagLayoutManager = Me.BandInternal.CreateGridBagLayoutManager()
                Me.filterRowLayoutManager = newLayoutManager

                Dim sourceLayoutManager As GridBagLayoutManager = DirectCast(Me.BandInternal.RowLayoutManager, GridBagLayoutManager)
                If Not sourceLayoutManager Is Nothing Then
                    For Each layoutItem As ILayoutItem In sourceLayoutManager.LayoutItems
                        ' Every item keeps its constraint from the band's manager, so filter cells
                        ' take the same grid positions as the data cells.
                        Dim constraint As Object = sourceLayoutManager.LayoutItems.GetConstraint(layoutItem)

                        If TypeOf layoutItem Is UltraGridColumn Then
                            ' Use the CellLayoutItem to represent the cell.
                            ' 
                            newLayoutManager.LayoutItems.Add(New CellLayoutItem(Me, DirectCast(layoutItem, UltraGridColumn)), constraint)
                        Else
                            ' Non-column items are shared with the band's manager, not copied.
                            newLayoutManager.LayoutItems.Add(layoutItem, constraint)
                        End If
                    Next layoutItem

                    Dim sourceWidths As Integer() = sourceLayoutManager.ColumnWidths
                    Dim targetWidths As Integer() = newLayoutManager.ColumnWidths
                    ' Copies only as many widths as the shorter array holds, so arrays of
                    ' different lengths do not overflow.
                    Array.Copy(sourceWidths, targetWidths, Math.Min(sourceWidths.Length, targetWidths.Length))
                End If

                Dim preferredSize As Size = newLayoutManager.CalculatePreferredSize(Me.BandInternal.GetCachedLayoutContainerCalcSize(), Nothing)
                ' The preferred height is computed against the band's cached container size and
                ' stored for BaseHeight.
                Me.cachedRowLayoutPreferredHeight = preferredSize.Height

                ' The version is recorded last, after the manager and the height are both updated.
                Me.verifiedRowLayoutVersion = Me.BandInternal.RowLayoutCacheVersion
            End If

            Return Me.filterRowLayoutManager
        End Function
#End Region ' UIElement Related Members

#End Region ' Non-Shared Methods

    End Class

#End Region ' UltraGridFilterRow

    ' Lightweight layout item that represents a cell of a row in a row layout. It reports
    ' the column's sizes, adjusted to the ideal filter cell height for filter rows.
    ' 
    ''' <summary>
    ''' Represent cell on a row within a band. It is a lightweight class.
    ''' </summary>
    Friend Class CellLayoutItem
        Implements ILayoutItem

        ''' <summary>
        ''' Set once in the constructor and never changed, so an item always describes the same row
        ''' and column.
        ''' </summary>
        Private cellRow As UltraGridRow = Nothing
        Private cellColumn As UltraGridColumn = Nothing

        Friend Sub New(ByVal row As UltraGridRow, ByVal column As UltraGridColumn)
            GridUtils.ValidateNull(row)
            GridUtils.ValidateNull(column)

            Me.cellRow = row
            Me.cellColumn = column
        End Sub

        Friend ReadOnly Property Row() As UltraGridRow
            Get
                Return Me.cellRow
            End Get
        End Property

        Friend ReadOnly Property Column() As UltraGridColumn
            Get
                Return Me.cellColumn
            End Get
        End Property

        Friend ReadOnly Property ColumnAsLayoutItem() As ILayoutItem
            Get
                ' The column's own ILayoutItem implementation supplies the sizes and visibility
                ' that this item reports.
                Return Me.cellColumn
            End Get
        End Property

        Public ReadOnly Property PreferredSize() As System.Drawing.Size Implements ILayoutItem.PreferredSize
            Get
                ' Starts from the column's preferred size. For a filter row the height is raised
                ' to the ideal filter cell height, so a column preferring 20 with an ideal height
                ' of 33 reports 33.
                Dim retVal As Size = Me.ColumnAsLayoutItem.PreferredSize

                If Me.cellRow.IsFilterRow Then
                    Dim filterRow As UltraGridFilterRow = DirectCast(Me.cellRow, UltraGridFilterRow)
                    retVal.Height = Math.Max(retVal.Height, filterRow.GetIdealFilterCellHeight(Me.cellColumn))
                End If

                Return retVal
            End Get
        End Property

        Public ReadOnly Property MinimumSize() As System.Drawing.Size Implements ILayoutItem.MinimumSize
            Get
                ' The minimum size is the column's, with no filter-row adjustment.
                Return Me.ColumnAsLayoutItem.MinimumSize
            End Get
        End Property

        Public ReadOnly Property IsVisible() As Boolean Implements ILayoutItem.IsVisible
            Get
                ' A cell shows in the layout exactly when its column does.
                Return Me.ColumnAsLayoutItem.IsVisible
            End Get
        End Property

    End Class

End Namespace ' Infragistics.Win.UltraWinGrid
