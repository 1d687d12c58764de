' Stand-in for the control vendor's UltraGrid (Infragistics.Win.UltraWinGrid), which is not in the code base: the grid
' control on UltraGridBase, with its selection (rows and cells), the row actions (delete the selected rows, update the
' active row), the key actions (moving the active row and cell) and the wheel, the grid events (fired by id through
' FireEvent), and its print helper. Written from the callers in Infragistics' UltraWinGrid folder; only the members they use.
Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinGrid

    Public Class UltraGrid
        Inherits UltraGridBase

        Private _selected As Selected
        Private _updateMode As UpdateMode = UpdateMode.OnRowChangeOrLostFocus

        Public Sub New()
        End Sub

        ''' <summary>The selected rows and cells.</summary>
        <Browsable(False)> _
        Public ReadOnly Property Selected() As Selected
            Get
                If Me._selected Is Nothing Then Me._selected = New Selected()
                Return Me._selected
            End Get
        End Property

        <DefaultValue(UpdateMode.OnRowChangeOrLostFocus)> _
        Public Property UpdateMode() As UpdateMode
            Get
                Return Me._updateMode
            End Get
            Set(ByVal value As UpdateMode)
                Me._updateMode = value
            End Set
        End Property

        Public Sub ClearSelectedRows()
            For Each row As UltraGridRow In Me.Selected.Rows.ToArray()
                row.Selected = False
            Next
            Me.Selected.Rows.Clear()
        End Sub

        Public Sub ClearSelectedCells()
            For Each cell As UltraGridCell In Me.Selected.Cells.ToArray()
                cell.Selected = False
            Next
            Me.Selected.Cells.Clear()
        End Sub

        Public Sub ClearAllSelected()
            Me.ClearSelectedRows()
            Me.ClearSelectedCells()
        End Sub

        ''' <summary>Deletes the selected rows from the data source (after BeforeRowsDeleted, which may cancel).</summary>
        Public Function DeleteSelectedRows(ByVal displayPrompt As Boolean) As Boolean
            Dim rows As UltraGridRow() = Me.Selected.Rows.ToArray()
            If rows.Length = 0 Then Return False
            Dim e As New BeforeRowsDeletedEventArgs(rows, displayPrompt)
            Me.FireEvent(GridEventIds.BeforeRowsDeleted, e)
            If e.Cancel Then Return False
            Me.ClearActiveRow()
            Dim lists As New List(Of IList)()
            For Each row As UltraGridRow In rows
                Dim list As IList = TryCast(If(row.ParentCollection Is Nothing, Nothing, row.ParentCollection.Band.List), IList)
                If list IsNot Nothing AndAlso row.ListObject IsNot Nothing Then list.Remove(row.ListObject)
            Next
            Me.Selected.Rows.Clear()
            Me.Rows.DirtyRows()
            Me.FireEvent(GridEventIds.AfterRowsDeleted, EventArgs.Empty)
            Return True
        End Function

        Public Function DeleteSelectedRows() As Boolean
            Return Me.DeleteSelectedRows(True)
        End Function

        ''' <summary>Ends the edit of the active row, writing it to the data source.</summary>
        Public Sub UpdateData()
            If Me.ActiveCell IsNot Nothing AndAlso Me.ActiveCell.IsInEditMode Then Me.ActiveCell.ExitEditMode()
            If Me.ActiveRow IsNot Nothing Then Me.ActiveRow.Update()
        End Sub

        Friend ReadOnly Property ActiveCellInternal() As UltraGridCell
            Get
                Return Me.ActiveCell
            End Get
        End Property

        Friend ReadOnly Property HasFocus() As Boolean
            Get
                Return Me.ContainsFocus
            End Get
        End Property

        ''' <summary>Performs a keyboard action of the grid (moving the active row, leaving edit mode); False when it
        ''' could not be performed.</summary>
        Public Function PerformAction(ByVal action As UltraGridAction, ByVal shiftKeyDown As Boolean, ByVal ctlKeyDown As Boolean) As Boolean
            Dim row As UltraGridRow = Me.ActiveRow
            Dim cell As UltraGridCell = Me.ActiveCell
            Select Case action
                Case UltraGridAction.NextCell, UltraGridAction.NextCellByTab, UltraGridAction.NextCellInBand, UltraGridAction.PrevCell, UltraGridAction.PrevCellByTab, UltraGridAction.PrevCellInBand
                    If cell Is Nothing Then Return False
                    Dim forward As Boolean = action = UltraGridAction.NextCell OrElse action = UltraGridAction.NextCellByTab OrElse action = UltraGridAction.NextCellInBand
                    ' Past the row's last (first) cell: the first (last) cell of the next (previous) row.
                    Dim target As UltraGridCell = Me.DisplayLayout.GetNextCell(forward, cell.Row, cell, False, False, False, False, False)
                    Dim otherRow As UltraGridRow = If(forward, cell.Row.GetNextVisibleRow(), cell.Row.GetPrevVisibleRow())
                    If target Is Nothing AndAlso otherRow IsNot Nothing Then target = Me.DisplayLayout.GetNextCell(forward, otherRow, Nothing, False, False, False, False, False)
                    If target Is Nothing Then Return False
                    Me.ActiveCell = target
                Case UltraGridAction.AboveCell, UltraGridAction.BelowCell, UltraGridAction.PageUpCell, UltraGridAction.PageDownCell, UltraGridAction.PageUpRow, UltraGridAction.PageDownRow
                    If row Is Nothing Then Return False
                    Dim down As Boolean = action = UltraGridAction.BelowCell OrElse action = UltraGridAction.PageDownCell OrElse action = UltraGridAction.PageDownRow
                    ' A row, or a page: the rows the active row scroll region shows but one.
                    Dim count As Integer = 1
                    If action <> UltraGridAction.AboveCell AndAlso action <> UltraGridAction.BelowCell Then count = Math.Max(1, Me.ActiveRowScrollRegion.VisibleRows.Count - 1)
                    Dim target As UltraGridRow = RowScrollRegion.StepVisibleRows(row, count, down)
                    If target Is row Then Return False
                    If cell IsNot Nothing Then Me.ActiveCell = target.Cells(cell.Column) Else Me.ActiveRow = target
                Case UltraGridAction.FirstCellInGrid, UltraGridAction.LastCellInGrid
                    Dim first As Boolean = action = UltraGridAction.FirstCellInGrid
                    Dim target As UltraGridRow = If(first, Me.Rows.GetFirstVisibleRow(), Me.Rows.GetLastVisibleRow())
                    If target Is Nothing Then Return False
                    Me.ActiveCell = Me.DisplayLayout.GetNextCell(first, target, Nothing, False, False, False, False, False)
                Case UltraGridAction.ExitEditMode
                    Return Me.ActiveCell Is Nothing OrElse Me.ActiveCell.ExitEditMode()
                Case UltraGridAction.UndoCell
                    ' The cell leaves edit mode with the value it had.
                    Return cell IsNot Nothing AndAlso cell.ExitEditMode(True, False)
                Case UltraGridAction.ToggleEditMode
                    If cell Is Nothing Then Return False
                    Return If(cell.IsInEditMode, cell.ExitEditMode(), cell.EnterEditMode())
                Case UltraGridAction.EnterEditModeAndDropdown
                    Return cell IsNot Nothing AndAlso cell.EnterEditMode() AndAlso cell.EditorResolved.DropDown()
                Case UltraGridAction.ToggleDropdown
                    If cell Is Nothing Then Return False
                    If Not cell.EditorResolved.IsDroppedDown Then Return cell.EditorResolved.DropDown()
                    cell.EditorResolved.CloseUp()
                Case UltraGridAction.CommitRow, UltraGridAction.UndoRow
                    Me.UpdateData()
                    Return True
                Case UltraGridAction.FirstRowInGrid, UltraGridAction.FirstRowInBand
                    Me.ActiveRow = Me.Rows.GetFirstVisibleRow()
                Case UltraGridAction.LastRowInGrid, UltraGridAction.LastRowInBand
                    Me.ActiveRow = Me.Rows.GetLastVisibleRow()
                Case UltraGridAction.NextRow, UltraGridAction.BelowRow, UltraGridAction.NextRowByTab
                    If row Is Nothing Then Return False
                    Dim [next] As UltraGridRow = row.GetNextVisibleRow()
                    If [next] Is Nothing Then Return False
                    Me.ActiveRow = [next]
                Case UltraGridAction.PrevRow, UltraGridAction.AboveRow, UltraGridAction.PrevRowByTab
                    If row Is Nothing Then Return False
                    Dim prev As UltraGridRow = row.GetPrevVisibleRow()
                    If prev Is Nothing Then Return False
                    Me.ActiveRow = prev
                Case UltraGridAction.ExpandRow
                    If row Is Nothing Then Return False
                    row.Expanded = True
                Case UltraGridAction.CollapseRow
                    If row Is Nothing Then Return False
                    row.Expanded = False
                Case UltraGridAction.DeleteRows
                    Return Me.DeleteSelectedRows()
                Case Else
                    Return False
            End Select
            If Me.ActiveRow IsNot Nothing AndAlso Me.ActiveRowScrollRegion IsNot Nothing Then Me.ActiveRowScrollRegion.ScrollRowIntoView(Me.ActiveRow)
            Return True
        End Function

        Public Function PerformAction(ByVal action As UltraGridAction) As Boolean
            Return Me.PerformAction(action, False, False)
        End Function

        Private _keyActionMappings As GridKeyActionMappings

        ''' <summary>The keys the grid maps to its actions, in the states they apply in.</summary>
        <Browsable(False)> _
        Public ReadOnly Property KeyActionMappings() As GridKeyActionMappings
            Get
                If Me._keyActionMappings Is Nothing Then Me._keyActionMappings = New GridKeyActionMappings()
                Return Me._keyActionMappings
            End Get
        End Property

        Protected Friend Overrides Function GetKeyActionMappings() As KeyActionMappingsBase
            Return Me.KeyActionMappings
        End Function

        Protected Friend Overrides Function PerformKeyAction(ByVal actionCode As [Enum], ByVal shiftKeyDown As Boolean, ByVal ctlKeyDown As Boolean) As Boolean
            Return Me.PerformAction(CType(actionCode, UltraGridAction), shiftKeyDown, ctlKeyDown)
        End Function

        ''' <summary>The state the key mappings are matched against: the active row (first or last?), the active cell (first or
        ''' last of its row?, with a drop down?) and whether it is being edited (its drop down down?).</summary>
        <Browsable(False)> _
        Public ReadOnly Property CurrentState() As UltraGridState
            Get
                Dim state As UltraGridState = 0
                Dim row As UltraGridRow = Me.ActiveRow
                If row IsNot Nothing Then
                    state = state Or UltraGridState.Row
                    If row.GetPrevVisibleRow() Is Nothing Then state = state Or UltraGridState.FirstRowInGrid
                    If row.GetNextVisibleRow() Is Nothing Then state = state Or UltraGridState.LastRowInGrid
                End If
                Dim cell As UltraGridCell = Me.ActiveCell
                If cell IsNot Nothing Then
                    state = state Or UltraGridState.Cell
                    If Me.DisplayLayout.GetNextCell(False, cell.Row, cell, False, False, False, False, False) Is Nothing Then state = state Or UltraGridState.CellFirst
                    If Me.DisplayLayout.GetNextCell(True, cell.Row, cell, False, False, False, False, False) Is Nothing Then state = state Or UltraGridState.CellLast
                    If cell.IsInEditMode Then state = state Or UltraGridState.InEdit
                    If cell.EditorResolved IsNot Nothing AndAlso cell.EditorResolved.SupportsDropDown Then state = state Or UltraGridState.HasDropdown
                    If cell.IsInEditMode AndAlso cell.EditorResolved.IsDroppedDown Then state = state Or UltraGridState.IsDroppedDown
                End If
                Return state
            End Get
        End Property

        Protected Friend Overrides Function GetCurrentState() As Long
            Return CLng(Me.CurrentState)
        End Function

        ''' <summary>A key the grid maps in its state is an input key, as the combo's mapped keys are: it stays the grid's
        ''' even where its action can't be done (Down on the last row).</summary>
        Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            Return Me.KeyActionMappings.IsKeyMapped(keyData, CLng(Me.CurrentState)) OrElse MyBase.IsInputKey(keyData)
        End Function

        ''' <summary>A key the grid maps in its state (Tab and the arrows too, also from the editor of the cell being edited)
        ''' performs its action instead of moving the focus.</summary>
        Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
            Dim mapped As Boolean = Me.KeyActionMappings.IsKeyMapped(keyData, CLng(Me.CurrentState))
            Dim e As New KeyEventArgs(keyData)
            Me.GridElement.ProcessKeyDown(Me, e)
            Return e.Handled OrElse mapped OrElse MyBase.ProcessDialogKey(keyData)
        End Function

        ''' <summary>A press on the grid focuses it (a cell it puts in edit mode then gives the focus to its editor).</summary>
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            If Not Me.ContainsFocus Then Me.Focus()
            MyBase.OnMouseDown(e)
        End Sub

        ''' <summary>The wheel scrolls the rows of the active row scroll region as its scroll bar's arrows do.</summary>
        Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            Dim rsr As RowScrollRegion = Me.ActiveRowScrollRegion
            If rsr Is Nothing OrElse Not rsr.WillScrollbarBeShown() Then Return
            For i As Integer = 1 To (Math.Abs(e.Delta) \ 120) * SystemInformation.MouseWheelScrollLines
                rsr.ScrollBarInfo.PerformAction(If(e.Delta < 0, Infragistics.Win.UltraWinScrollBar.ScrollBarAction.SmallIncrement, Infragistics.Win.UltraWinScrollBar.ScrollBarAction.SmallDecrement))
            Next
        End Sub

        ''' <summary>Makes the row at the currency manager's position the active row.</summary>
        Private _syncWithCurrencyManager As Boolean = True

        ''' <summary>True (the default) when the grid's active row follows the binding's current position and back.</summary>
        <System.ComponentModel.DefaultValue(True)> _
        Public Property SyncWithCurrencyManager() As Boolean
            Get
                Return Me._syncWithCurrencyManager
            End Get
            Set(ByVal value As Boolean)
                Me._syncWithCurrencyManager = value
            End Set
        End Property

        Friend Sub SyncActiveRowWithCurrencyManager()
            Dim cm As CurrencyManager = TryCast(Me.BindingManager, CurrencyManager)
            If cm Is Nothing OrElse cm.Position < 0 Then Return
            Dim row As UltraGridRow = Me.Rows.GetRowWithListIndex(cm.Position)
            If row IsNot Nothing AndAlso row IsNot Me.ActiveRow Then Me.ActiveRow = row
        End Sub

        ''' <summary>Reports a data error through the Error event; True when a handler cancelled it.</summary>
        Friend Function InternalHandleDataError(ByVal info As DataErrorInfo) As Boolean
            Dim e As New ErrorEventArgs(info)
            Me.FireEvent(GridEventIds.Error, e)
            Return e.Cancel
        End Function

        Private _toolTip As ToolTip

        Friend ReadOnly Property TooltipTool() As ToolTip
            Get
                If Me._toolTip Is Nothing Then Me._toolTip = New ToolTip(Me)
                Return Me._toolTip
            End Get
        End Property

        Friend ReadOnly Property HasTooltipTool() As Boolean
            Get
                Return Me._toolTip IsNot Nothing
            End Get
        End Property

        Public Event InitializeRowsCollection As InitializeRowsCollectionEventHandler
        Public Event AfterCardsScroll As AfterCardsScrollEventHandler
        Public Event AfterRowLayoutItemResized As AfterRowLayoutItemResizedEventHandler
        Public Event BeforeRowLayoutItemResized As BeforeRowLayoutItemResizedEventHandler
        Public Event AfterRowsDeleted As EventHandler
        Public Event BeforeRowsDeleted As BeforeRowsDeletedEventHandler
        Public Event DoubleClickRow As DoubleClickRowEventHandler
        Public Event [Error] As ErrorEventHandler
        Public Event SummaryValueChanged As SummaryValueChangedEventHandler
        Public Event AfterSelectChange As AfterSelectChangeEventHandler
        Public Event BeforeSelectChange As BeforeSelectChangeEventHandler
        Public Event AfterSortChange As BandEventHandler
        Public Event BeforeSortChange As BeforeSortChangeEventHandler
        Public Event AfterRowFilterChanged As AfterRowFilterChangedEventHandler
        Public Event BeforeRowFilterChanged As BeforeRowFilterChangedEventHandler
        Public Event FilterRow As FilterRowEventHandler
        Public Event CellChange As CellEventHandler
        Public Event CellListSelect As CellEventHandler
        Public Event BeforeCellListDropDown As CancelableCellEventHandler
        Public Event AfterCellUpdate As CellEventHandler
        Public Event BeforeCellUpdate As CancelableCellEventHandler
        Public Event AfterRowUpdate As RowEventHandler
        Public Event BeforeRowUpdate As CancelableRowEventHandler
        Public Event AfterRowInsert As RowEventHandler

        ''' <summary>Raises the grid event of the id with the arguments.</summary>
        Friend Sub FireEvent(ByVal id As GridEventIds, ByVal e As EventArgs)
            Me.BeginEvent(id)
            Try
                Select Case id
                    Case GridEventIds.InitializeRowsCollection
                        RaiseEvent InitializeRowsCollection(Me, DirectCast(e, InitializeRowsCollectionEventArgs))
                    Case GridEventIds.AfterCardsScroll
                        RaiseEvent AfterCardsScroll(Me, DirectCast(e, AfterCardsScrollEventArgs))
                    Case GridEventIds.AfterRowLayoutItemResized
                        RaiseEvent AfterRowLayoutItemResized(Me, DirectCast(e, AfterRowLayoutItemResizedEventArgs))
                    Case GridEventIds.BeforeRowLayoutItemResized
                        RaiseEvent BeforeRowLayoutItemResized(Me, DirectCast(e, BeforeRowLayoutItemResizedEventArgs))
                    Case GridEventIds.AfterRowsDeleted
                        RaiseEvent AfterRowsDeleted(Me, e)
                    Case GridEventIds.BeforeRowsDeleted
                        RaiseEvent BeforeRowsDeleted(Me, DirectCast(e, BeforeRowsDeletedEventArgs))
                    Case GridEventIds.DoubleClickRow
                        RaiseEvent DoubleClickRow(Me, DirectCast(e, DoubleClickRowEventArgs))
                    Case GridEventIds.Error
                        RaiseEvent [Error](Me, DirectCast(e, ErrorEventArgs))
                    Case GridEventIds.SummaryValueChanged
                        RaiseEvent SummaryValueChanged(Me, DirectCast(e, SummaryValueChangedEventArgs))
                    Case GridEventIds.AfterSelectChange
                        RaiseEvent AfterSelectChange(Me, DirectCast(e, AfterSelectChangeEventArgs))
                    Case GridEventIds.BeforeSelectChange
                        RaiseEvent BeforeSelectChange(Me, DirectCast(e, BeforeSelectChangeEventArgs))
                    Case GridEventIds.AfterSortChange
                        RaiseEvent AfterSortChange(Me, DirectCast(e, BandEventArgs))
                    Case GridEventIds.BeforeSortChange
                        RaiseEvent BeforeSortChange(Me, DirectCast(e, BeforeSortChangeEventArgs))
                    Case GridEventIds.AfterRowFilterChanged
                        RaiseEvent AfterRowFilterChanged(Me, DirectCast(e, AfterRowFilterChangedEventArgs))
                    Case GridEventIds.BeforeRowFilterChanged
                        RaiseEvent BeforeRowFilterChanged(Me, DirectCast(e, BeforeRowFilterChangedEventArgs))
                    Case GridEventIds.FilterRow
                        RaiseEvent FilterRow(Me, DirectCast(e, FilterRowEventArgs))
                    Case GridEventIds.CellChange
                        RaiseEvent CellChange(Me, DirectCast(e, CellEventArgs))
                    Case GridEventIds.CellListSelect
                        RaiseEvent CellListSelect(Me, DirectCast(e, CellEventArgs))
                    Case GridEventIds.BeforeCellListDropDown
                        RaiseEvent BeforeCellListDropDown(Me, DirectCast(e, CancelableCellEventArgs))
                    Case GridEventIds.AfterCellUpdate
                        RaiseEvent AfterCellUpdate(Me, DirectCast(e, CellEventArgs))
                    Case GridEventIds.BeforeCellUpdate
                        RaiseEvent BeforeCellUpdate(Me, DirectCast(e, CancelableCellEventArgs))
                    Case GridEventIds.AfterRowUpdate
                        RaiseEvent AfterRowUpdate(Me, DirectCast(e, RowEventArgs))
                    Case GridEventIds.BeforeRowUpdate
                        RaiseEvent BeforeRowUpdate(Me, DirectCast(e, CancelableRowEventArgs))
                    Case GridEventIds.AfterRowInsert
                        RaiseEvent AfterRowInsert(Me, DirectCast(e, RowEventArgs))
                    Case GridEventIds.InitializeLayout
                        Me.FireInitializeLayout(DirectCast(e, InitializeLayoutEventArgs))
                    Case GridEventIds.InitializeRow
                        Me.FireInitializeRow(DirectCast(e, InitializeRowEventArgs))
                End Select
            Finally
                Me.EndEvent(id)
            End Try
        End Sub

    End Class

End Namespace
