' Lets the user edit a column's ColumnFilter as rows of operator and operand pairs in an embedded
' single-band grid, joined by an And or Or choice. InitializeDialog stores the column, rows and
' filter, binds an ArrayList of FilterConditionRow objects through PopulateGrid, and configures
' the grid's columns and value lists. InternalShowDialog then shows the form modally and, on OK,
' writes the rows back through GetColumnFilters. Grid events funnel into UpdateConditionLabelText,
' which rebuilds the preview text and the enabled state of the buttons and radio buttons. The
' operand drop-down is refilled each time it opens, based on the row's operator, and reuses cell
' values cached once per InitializeDialog call. Option Compare Text makes string comparisons,
' including the Like test in ValidateInput, case-insensitive.
Option Compare Text

#Region "Using directives"
Imports System
Imports System.Drawing
Imports System.Collections
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Infragistics.Win

Imports Infragistics.Win.UltraWinEditors

#End Region

#Region "CustomRowFiltersDialog class."

Namespace Infragistics.Win.UltraWinGrid
    ''' <summary>
    ''' Dialog used to define custom row filter conditions for a grid column.
    ''' </summary>
    Partial Public Class CustomRowFiltersDialog
        Inherits System.Windows.Forms.Form

#Region "Private Vars"

        ''' <summary>
        ''' Regex sample operands, built on first use by AddRegexExamples and kept for the dialog's
        ''' lifetime, so the same instances are added again each time the drop-down is refilled.
        ''' </summary>
        Private regexExamples As ArrayList = Nothing
        Private rowSelectorImage As Image = Nothing
        ''' <summary>
        ''' Grid that opened the dialog; it is used only to find the parent form for ShowDialog.
        ''' </summary>
        Private ownerGrid As UltraGridBase = Nothing
        ''' <summary>
        ''' Backing field for Grid, created on first access.
        ''' </summary>
        Private innerGrid As UltraGrid = Nothing
        ''' <summary>
        ''' Operator choices, fetched once from the first column passed to InitializeDialog and
        ''' reused afterwards.
        ''' </summary>
        Private operatorsValueList As ValueList = Nothing
        ''' <summary>
        ''' Single list instance held by the Operand column; GetOperandsValueLists empties it before
        ''' every refill.
        ''' </summary>
        Private operandsValueList As ValueList = Nothing
        ''' <summary>
        ''' True unless OK was the last button clicked. The Closing handler validates input only
        ''' when this is False, so Cancel and the close box skip validation.
        ''' </summary>
        Private cancellingDialog As Boolean = True
        Private internalColumn As UltraGridColumn = Nothing
        ''' <summary>
        ''' Rows handed to InitializeDialog. They are passed as the source of operand cell values
        ''' unless the band's filter mode covers all rows in the band, in which case Nothing is
        ''' passed instead.
        ''' </summary>
        Private rows As RowsCollection = Nothing
        Private components As System.ComponentModel.Container = Nothing

        ''' <summary>
        ''' Operand items from both loader passes, cached per InitializeDialog call (which resets
        ''' them to Nothing) so reopening the drop-down does not reload cell values. The first set
        ''' is shown while Shift is held.
        ''' </summary>
        Private cachedAllCellValues As ValueListItem() = Nothing
        Private cachedFilteredInCellValues As ValueListItem() = Nothing

        ''' <summary>
        ''' Filter being edited; GetColumnFilters writes it back only when the dialog closes with
        ''' OK.
        ''' </summary>
        Private columnFilter As ColumnFilter = Nothing

#End Region

#Region "Constructor"

        Public Sub New(ownerGrid As UltraGridBase)

            MyBase.New()
            Me.ownerGrid = ownerGrid

            ' This call is required by the Win Form Designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            Me.addConditionButton.Text = SR.GetString("FilterDialogAddConditionButtonText")
            Me.cancelDialogButton.Text = SR.GetString("FilterDialogCancelButtonText")
            Me.okButton.Text = SR.GetString("FilterDialogOkButtonText")
            Me.orRadioButton.Text = SR.GetString("FilterDialogOrRadioText")
            Me.andRadioButton.Text = SR.GetString("FilterDialogAndRadioText")
            Me.deleteButton.Text = SR.GetString("FilterDialogDeleteButtonText")

            ' The form stays hidden until InternalShowDialog shows it modally. This is skipped in
            ' the designer, so the form remains visible there.
            If (Not Me.DesignMode) Then
                MyBase.Hide()
            End If
        End Sub

#End Region

#Region "Grid"

        Private Sub RowFilterCustomDialog_Load(ByVal sender As Object, ByVal e As EventArgs)


        End Sub




        ''' <summary>
        ''' Creates the embedded grid on first access, docks it in gridPanel as a vertical
        ''' single-band view and wires the dialog's event handlers. Later calls return the same
        ''' instance, so each handler is attached once.
        ''' </summary>
        Public ReadOnly Property Grid() As UltraGrid
            Get

                If innerGrid Is Nothing Then

                    ' We need a Grid
                    '
                    innerGrid = New UltraGrid()

                    Me.gridPanel.Controls.Add(innerGrid)

                    Me.innerGrid.Dock = DockStyle.Fill
                    Me.innerGrid.DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.Vertical
                    Me.innerGrid.DisplayLayout.ViewStyle = ViewStyle.SingleBand

                    ' Make the grid visible
                    '
                    Me.innerGrid.Visible = True


                    ' Tab Index
                    '
                    Me.innerGrid.TabIndex = 1

                    ' These handlers keep the preview label, the Delete button and the operand
                    ' drop-down in step with edits, row inserts, deletes and selection changes.
                    AddHandler innerGrid.AfterRowInsert, AddressOf Me.OnGrid_AfterRowInsert
                    AddHandler innerGrid.AfterRowsDeleted, AddressOf Me.OnGrid_AfterRowsDeleted
                    AddHandler innerGrid.BeforeSelectChange, AddressOf Me.OnGrid_BeforeSelectChange
                    AddHandler innerGrid.BeforeRowsDeleted, AddressOf Me.OnGrid_BeforeRowsDeleted
                    AddHandler innerGrid.CellListSelect, AddressOf Me.OnGrid_CellListSelect
                    AddHandler innerGrid.AfterRowUpdate, AddressOf Me.OnGrid_AfterRowUpdate
                    AddHandler innerGrid.BeforeCellListDropDown, AddressOf Me.OnGrid_BeforeCellDropDownList
                    AddHandler innerGrid.CellChange, AddressOf Me.OnGrid_OnCellChange
                    AddHandler innerGrid.AfterSelectChange, AddressOf Me.OnGrid_AfterSelectChange

                End If

                Return innerGrid
            End Get
        End Property

#Region "OnGrid_AfterSelectChange"
        Private Sub OnGrid_AfterSelectChange(ByVal sender As Object, ByVal e As AfterSelectChangeEventArgs)
            Me.RefreshDeleteButtonEnabled()
        End Sub
#End Region

#Region "RefreshDeleteButtonEnabled"
        ''' <summary>
        ''' Enables Delete when at least one selected row is still valid, stopping at the first such
        ''' row. With no selection the loop never runs and the button is disabled.
        ''' </summary>
        Private Sub RefreshDeleteButtonEnabled()
            Dim atLeastOneRowIsValid As Boolean = False

            If Me.Grid IsNot Nothing Then
                Dim index As Integer = 0
                While Not atLeastOneRowIsValid AndAlso index < Me.Grid.Selected.Rows.Count
                    atLeastOneRowIsValid = Me.Grid.Selected.Rows(index).IsStillValid
                    index = index + 1
                End While
            End If

            Me.deleteButton.Enabled = atLeastOneRowIsValid
        End Sub
#End Region

        Private Sub OnGrid_BeforeRowUpdate(Sender As Object, e As CancelableRowEventArgs)

        End Sub 'OnGrid_BeforeRowUpdate

        ''' <summary>
        ''' Returns a cell's data value. For the active cell under edit it prefers the editor's
        ''' uncommitted value, so the preview follows keystrokes before the row is updated. A string
        ''' is then mapped through the column's value list: first as display text to its data value,
        ''' then, if no text matches, as a data value whose index is looked up. For example, the
        ''' text shown for Equals maps back to FilterComparisionOperator.Equals. When the lookups
        ''' yield Nothing, the string is returned unchanged.
        ''' </summary>
        Private Function GetCellValue(ByVal cell As UltraGridCell) As Object

            Dim v As Object = cell.Value

            If cell Is Me.Grid.ActiveCell AndAlso cell.IsInEditMode AndAlso cell.DataChanged Then
                ' Any exception from reading the editor value is swallowed, and the committed cell
                ' value is used instead.
                Try
                    Dim val As Object = cell.Column.Editor.Value
                    v = val
                Catch
                End Try
            End If

            If TypeOf v Is String AndAlso cell.Column.ValueList IsNot Nothing Then
                Dim index As Integer = -1
                Dim value As Object = cell.Column.ValueList.GetValue(CStr(v), index)
                If index < 0 Then
                    cell.Column.ValueList.GetText(v, index)
                    If index >= 0 Then
                        value = cell.Column.ValueList.GetValue(index)
                    End If
                End If
                If value IsNot Nothing Then
                    v = value
                End If
            End If

            Return v
        End Function

        ''' <summary>
        ''' Linear search by reference identity (Is), so only the very same object instance counts
        ''' as a match. Returns Nothing for a null or empty list.
        ''' </summary>
        Private Function FindValueListItem(ByVal valueList As ValueList, ByVal dataValue As Object) As ValueListItem

            If valueList IsNot Nothing AndAlso valueList.ValueListItems IsNot Nothing AndAlso valueList.ValueListItems.Count > 0 Then

                Dim i As Integer
                For i = 0 To valueList.ValueListItems.Count - 1
                    If dataValue Is valueList.ValueListItems(i).DataValue Then
                        Return valueList.ValueListItems(i)
                    End If
                Next
            End If
            Return Nothing
        End Function

        'Add any columns to the operand dropdown, not including the column under construction.
        Private Sub AddColumnOperands(ByVal valueList As ValueList)

            ' Offers each visible column of the filtered column's band, other than the filtered
            ' column itself, as an operand, so a condition can compare against another column.
            ' Hidden columns are skipped.
            If Me.internalColumn IsNot Nothing AndAlso Me.internalColumn.Band IsNot Nothing AndAlso Me.internalColumn.Band.Columns IsNot Nothing Then

                Dim i As Integer
                For i = 0 To Me.internalColumn.Band.Columns.Count - 1

                    Dim column As UltraGridColumn = Me.internalColumn.Band.Columns(i)
                    If column IsNot Me.internalColumn AndAlso Not column.Hidden AndAlso FindValueListItem(valueList, New ColumnValueListDataValue(column)) Is Nothing Then
                        valueList.ValueListItems.Add(New ColumnValueListDataValue(column))
                        valueList.BumpContentsVersion()
                    End If
                Next
            End If

        End Sub

        ''' <summary>
        ''' Builds the regex sample operands once, wrapping each pattern as a Regex
        ''' SpecialOperandClass. It then appends any sample not already in the list, using the
        ''' item's ToString as its display text.
        ''' </summary>
        Private Sub AddRegexExamples(ByVal valueList As ValueList)
            If Me.regexExamples Is Nothing Then
                Me.regexExamples = New ArrayList()
                Dim operandItems() As String = New String() {"^[A-Z]", "^[a-z]", "^[0-9]", "^[A-Za-z]", "^[^A-Za-z]", "^[^0-9]+$", "^[A-Za-z0-9][A-Za-z0-9_]*$"}
                Dim i As Integer
                For i = 0 To operandItems.Length - 1
                    regexExamples.Add(New SpecialOperandClass(SpecialOperandClass.SpecialOperandType.Regex, operandItems(i)))
                Next
            End If
            Dim j As Integer
            For j = 0 To regexExamples.Count - 1
                Dim item As Object = regexExamples(j)
                If FindValueListItem(valueList, item) Is Nothing Then
                    valueList.ValueListItems.Add(item, item.ToString())
                    valueList.BumpContentsVersion()
                End If
            Next
        End Sub

        ''' <summary>
        ''' While the user types into an Operand cell, enables Add Condition once the editor text is
        ''' non-empty and differs from the blanks item's text. The preview is refreshed on every
        ''' cell change, whatever the column.
        ''' </summary>
        Private Sub OnGrid_OnCellChange(ByVal sender As Object, ByVal e As CellEventArgs)
            If (e.Cell IsNot Nothing) Then
                If ("Operand".Equals(e.Cell.Column.Key)) Then
                    If (e.Cell.IsInEditMode) Then
                        Dim g As UltraGrid = TryCast(e.Cell.Layout.Grid, UltraGrid)
                        If (g IsNot Nothing) Then
                            Dim e1 As EmbeddableEditorBase = e.Cell.Column.Editor
                            If (e1 IsNot Nothing AndAlso e1.IsInEditMode) Then
                                Dim s As String = Nothing
                                Try
                                    ' CurrentEditText can throw; a failure leaves s as Nothing, so
                                    ' the button state is left alone.
                                    s = e1.CurrentEditText
                                Catch
                                End Try
                                If (s IsNot Nothing AndAlso s.Length > 0 AndAlso Not String.Equals(BlanksClass.Value.ToString(), s) AndAlso Not addConditionButton.Enabled) Then
                                    addConditionButton.Enabled = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            UpdateConditionLabelText()
        End Sub


        ''' <summary>
        ''' Rebuilds the operand list just before an Operand drop-down opens, choosing flags from
        ''' the operator in the same row. Equals and NotEquals set every flag except
        ''' hasWildcardItem. LessThan and LessThanOrEqualTo set only columns and cell values.
        ''' GreaterThan adds DBNull and special operands to those, and GreaterThanOrEqualTo adds
        ''' special operands. Match and DoesNotMatch set only the wildcard flag. Any other or
        ''' missing operator leaves every flag False, so the list ends up empty.
        ''' </summary>
        Private Sub OnGrid_BeforeCellDropDownList(ByVal sender As Object, ByVal e As CancelableCellEventArgs)
            Dim operandColumn As UltraGridColumn = Grid.DisplayLayout.Bands(0).Columns("Operand")
            Dim operatorColumn As UltraGridColumn = Grid.DisplayLayout.Bands(0).Columns("Operator")

            If e IsNot Nothing AndAlso e.Cell IsNot Nothing AndAlso "Operand".Equals(e.Cell.Column.Key) Then
                ' GetCellValue is used so that an operator picked but not yet committed still
                ' drives the list.
                Dim valueOfOperator As Object = GetCellValue(e.Cell.Row.Cells("Operator"))

                Dim valueList As ValueList = TryCast(e.Cell.Column.ValueList, ValueList)
                ' Without a ValueList on the Operand column there is nothing to fill.
                If valueList Is Nothing Then
                    Return
                End If

                Dim hasSpecialOperandsItem As Boolean = False
                Dim hasWildcardItem As Boolean = False
                Dim hasEmptyTextItem As Boolean = False
                Dim hasDBNullItem As Boolean = False
                Dim hasColumnsItem As Boolean = False
                Dim hasCellValuesItem As Boolean = False

                If TypeOf valueOfOperator Is FilterComparisionOperator AndAlso [Enum].IsDefined(GetType(FilterComparisionOperator), valueOfOperator) Then

                    Dim currentOperator As FilterComparisionOperator = CType(valueOfOperator, FilterComparisionOperator)
                    Select Case currentOperator
                        Case FilterComparisionOperator.Equals
                            hasEmptyTextItem = True
                            hasSpecialOperandsItem = True
                            hasDBNullItem = True
                            hasColumnsItem = True
                            hasCellValuesItem = True
                        Case FilterComparisionOperator.NotEquals
                            hasEmptyTextItem = True
                            hasSpecialOperandsItem = True
                            hasDBNullItem = True
                            hasColumnsItem = True
                            hasCellValuesItem = True
                        Case FilterComparisionOperator.LessThan, FilterComparisionOperator.LessThanOrEqualTo
                            hasColumnsItem = True
                            hasCellValuesItem = True
                        Case FilterComparisionOperator.GreaterThan
                            hasColumnsItem = True
                            hasDBNullItem = True
                            hasSpecialOperandsItem = True
                            hasCellValuesItem = True
                        Case FilterComparisionOperator.GreaterThanOrEqualTo
                            hasSpecialOperandsItem = True
                            hasColumnsItem = True
                            hasCellValuesItem = True
                        Case FilterComparisionOperator.Match, FilterComparisionOperator.DoesNotMatch
                            hasWildcardItem = True
                    End Select
                End If
                ' The blanks operand may sit in only one row: if any other row already holds a
                ' BlanksClass operand, the flag passed in the first position is cleared before the
                ' list is built.
                If hasEmptyTextItem Then
                    Dim index As Integer
                    For index = 0 To Grid.Rows.Count - 1
                        If e.Cell.Row IsNot Grid.Rows(index) AndAlso TypeOf Grid.Rows(index).Cells("Operand").Value Is BlanksClass Then
                            hasEmptyTextItem = False
                            Exit For
                        End If
                    Next
                End If

                ' The six flags are matched to PopulateOperandsValueList's parameters by position;
                ' each position's effect is described there.
                PopulateOperandsValueList(hasEmptyTextItem, hasSpecialOperandsItem, hasDBNullItem, hasColumnsItem, hasWildcardItem, hasCellValuesItem)
            End If

        End Sub

#End Region

        ''' <summary>
        ''' Empties the shared operand list and refills it. The first three flags insert the blanks,
        ''' empty-string and DBNull markers; hasColumns appends sibling columns, hasRegExExamples
        ''' appends regex samples, and hasCellValues appends cached cell values. Each marker is
        ''' inserted at index 0 in turn, so the final order is blanks, DBNull, empty string,
        ''' followed by the appended sections.
        ''' </summary>
        Private Sub PopulateOperandsValueList(hasBlanksItem As Boolean, hasEmptyTextItem As Boolean, hasDBNullItem As Boolean, hasColumns As Boolean, hasRegExExamples As Boolean, hasCellValues As Boolean)
            Dim valueList As ValueList = GetOperandsValueLists()

            If hasCellValues Then
                ' Cell values are loaded at most once per InitializeDialog call. Both arrays must
                ' exist; otherwise both passes run again.
                If cachedAllCellValues Is Nothing OrElse cachedFilteredInCellValues Is Nothing Then
                    If Me.internalColumn IsNot Nothing AndAlso Me.internalColumn.Band IsNot Nothing Then

                        Dim band As UltraGridBand = Me.internalColumn.Band

                        ' In the first pass the loader is called with its fourth argument True,
                        ' and its items are copied into cachedAllCellValues. The second pass uses
                        ' False and fills cachedFilteredInCellValues. The list is cleared after
                        ' each pass, so the markers and sections added below start from an empty
                        ' list.
                        Me.internalColumn.Band.LoadFilterValueListHelper(valueList, If(band.RowFilterModeResolved = RowFilterMode.AllRowsInBand, Nothing, Me.rows), Me.internalColumn, True, True)

                        ' Remember these items, so we don't have to fetch them every time
                        Dim list As ValueListItemsCollection = valueList.ValueListItems
                        ' An upper bound of Count - 1 gives exactly Count slots. With zero loaded
                        ' items this is a valid empty array, which both the copy loop and the
                        ' later append handle.
                        cachedAllCellValues = New ValueListItem(list.Count - 1) {}
                        Dim i As Integer = 0
                        While i < list.Count
                            cachedAllCellValues(i) = list(i)
                            i += 1
                        End While
                        valueList.ValueListItems.Clear()

                        Me.internalColumn.Band.LoadFilterValueListHelper(valueList, If(band.RowFilterModeResolved = RowFilterMode.AllRowsInBand, Nothing, Me.rows), Me.internalColumn, False, True)
                        ' Remember these items, so we don't have to fetch them every time
                        list = valueList.ValueListItems
                        cachedFilteredInCellValues = New ValueListItem(list.Count - 1) {}
                        Dim k As Integer = 0
                        While k < list.Count
                            cachedFilteredInCellValues(k) = list(k)
                            k += 1
                        End While
                        valueList.ValueListItems.Clear()
                    End If
                End If
            End If

            If hasEmptyTextItem Then
                valueList.ValueListItems.Insert(0, EmptyStringClass.Value, EmptyStringClass.Value.ToString())
            End If
            If hasDBNullItem Then
                valueList.ValueListItems.Insert(0, DBNullClass.Value, DBNullClass.Value.ToString())
            End If
            If hasBlanksItem Then
                valueList.ValueListItems.Insert(0, BlanksClass.Value, BlanksClass.Value.ToString())
            End If

            If hasColumns Then
                AddColumnOperands(valueList)
            End If

            If hasRegExExamples Then
                AddRegexExamples(valueList)
            End If

            If hasCellValues Then
                Dim listItems As ValueListItemsCollection = valueList.ValueListItems
                Dim itemsToAdd() As Object
                ' Holding Shift alone, with no other modifier, while the drop-down opens shows the
                ' first-pass set; otherwise the second-pass set is shown.
                If (Keys.Shift = Control.ModifierKeys) Then
                    itemsToAdd = cachedAllCellValues
                Else
                    itemsToAdd = cachedFilteredInCellValues
                End If
                ' The arrays can still be Nothing here when the column or its band was missing; in
                ' that case no cell values are added.
                If (itemsToAdd IsNot Nothing) Then
                    Dim m As Integer = 0
                    While m < itemsToAdd.Length
                        listItems.Add(itemsToAdd(m))
                        m += 1
                    End While
                End If
            End If

        End Sub

        ''' <summary>
        ''' Suppresses the grid's deletion prompt, so selected condition rows are removed without
        ''' asking.
        ''' </summary>
        Private Sub OnGrid_BeforeRowsDeleted(ByVal sender As Object, ByVal e As BeforeRowsDeletedEventArgs)
            e.DisplayPromptMsg = False
        End Sub

#Region "OnGrid_BeforeSelectChange"
        ''' <summary>
        ''' Header clicks are set to select, but any new selection that includes columns is
        ''' cancelled, so whole columns never become selected.
        ''' </summary>
        Private Sub OnGrid_BeforeSelectChange(ByVal sender As Object, ByVal e As BeforeSelectChangeEventArgs)

            If Not e Is Nothing AndAlso Not e.NewSelections.Columns Is Nothing _
                AndAlso e.NewSelections.Columns.Count > 0 Then

                e.Cancel = True
            End If

        End Sub
#End Region

#Region "UpdateConditionLabelText"
        ''' <summary>
        ''' Recomputes all state that depends on the conditions: the preview text, OK, Add
        ''' Condition, the And/Or radio buttons, and finally Delete. It runs after edits, list
        ''' picks, row updates, inserts and deletes, And/Or changes, and once before the dialog is
        ''' shown.
        ''' </summary>
        Private Sub UpdateConditionLabelText()

            Dim labelText As String = ""

            If Not internalColumn Is Nothing Then

                If Me.Grid.Rows.Count > 0 Then

                    Dim i As Integer
                    ' Each row with an operator contributes its FilterCondition text, joined by
                    ' the localized And or Or text; rows whose operator is Nothing, DBNull or an
                    ' empty string are skipped. For example, rows Equals 5 and GreaterThan 10 with
                    ' Or checked give the two condition texts separated by the Or text.
                    For i = 0 To Me.Grid.Rows.Count - 1

                        Dim row As UltraGridRow = Me.Grid.Rows(i)
                        Dim currentOperator As Object = Me.GetCellValue(row.Cells("Operator"))

                        If currentOperator Is Nothing OrElse TypeOf currentOperator Is DBNull Then
                            Continue For
                        End If
                        If TypeOf currentOperator Is String AndAlso CStr(currentOperator).Length = 0 Then
                            Continue For
                        End If

                        Dim currentOperand As Object = Me.GetCellValue(row.Cells("Operand"))

                        If labelText.Length > 0 Then
                            Dim index As Integer = If(Me.andRadioButton.Checked, CInt(FilterLogicalOperator.And), CInt(FilterLogicalOperator.Or))
                            labelText += " " + ColumnFilter.GetLogicalOperatorText(CType(index, FilterLogicalOperator)) + " "
                        End If
                        Dim stb As System.Text.StringBuilder = New System.Text.StringBuilder()
                        FilterCondition.ToString(Me.internalColumn, stb, True, currentOperator, currentOperand)
                        labelText += stb.ToString()
                    Next
                End If
            End If

            Me.conditionsLabel.Text = labelText
            ' OK needs at least one described condition. With no rows at all it is relabelled as
            ' the no-filters choice and enabled, and pressing it leaves the filter with no
            ' conditions.
            Me.okButton.Enabled = labelText.Length > 0

            If Me.Grid.Rows.Count <= 0 Then

                Me.okButton.Text = SR.GetString("FilterDialogOkButtonNoFiltersText")
                Me.okButton.Enabled = True
            Else
                Me.okButton.Text = SR.GetString("FilterDialogOkButtonText")

            End If


            ' A single condition has nothing to combine with, so the And/Or choice is disabled.
            If Me.Grid.Rows.Count <= 1 Then

                Me.andRadioButton.Enabled = False
                Me.orRadioButton.Enabled = False
                Me.addConditionButton.Enabled = True

                If Me.Grid.Rows.Count = 1 Then

                    Dim customOperandColumn As UltraGridColumn = Me.Grid.DisplayLayout.Bands(0).Columns("Operand")
                    Dim customOperatorColumn As UltraGridColumn = Me.Grid.DisplayLayout.Bands(0).Columns("Operator")

                    Dim currentOperator As Object = Me.GetCellValue(Me.Grid.Rows(0).Cells(customOperatorColumn))
                    Dim currentOperand As Object = Me.GetCellValue(Me.Grid.Rows(0).Cells(customOperandColumn))

                    If TypeOf currentOperator Is FilterComparisionOperator AndAlso [Enum].IsDefined(GetType(FilterComparisionOperator), currentOperator) Then

                        Dim comparisionOperator As FilterComparisionOperator = CType(currentOperator, FilterComparisionOperator)

                        ' A lone blanks operand is kept only with Equals or NotEquals; with any
                        ' other valid operator it is replaced by the DBNull marker.
                        ' GetColumnFilters expands blanks into three conditions (DBNull, empty
                        ' string, Nothing). Equals therefore switches the radio to Or, since the
                        ' value may equal any of them, and NotEquals switches to And, since it
                        ' must differ from all three.
                        If TypeOf currentOperand Is BlanksClass Then
                            If comparisionOperator <> FilterComparisionOperator.Equals AndAlso FilterComparisionOperator.NotEquals <> comparisionOperator Then
                                Me.Grid.Rows(0).Cells(customOperandColumn).Value = New DBNullClass
                            Else
                                Me.addConditionButton.Enabled = True

                                If FilterComparisionOperator.Equals = comparisionOperator Then
                                    Me.andRadioButton.Checked = False
                                    Me.orRadioButton.Checked = True
                                ElseIf FilterComparisionOperator.NotEquals = comparisionOperator Then
                                    Me.orRadioButton.Checked = False
                                    Me.andRadioButton.Checked = True
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                ' With several rows the And/Or choice is normally free. The first row holding a
                ' blanks operand disables it, and for Equals or NotEquals forces Or or And for the
                ' reason given above. The loop stops at that first blanks row.
                Me.addConditionButton.Enabled = True
                Me.andRadioButton.Enabled = True
                Me.orRadioButton.Enabled = True

                Dim i As Integer
                For i = 0 To Me.Grid.Rows.Count - 1

                    If TypeOf Me.Grid.Rows(i).Cells("Operand").Value Is BlanksClass Then
                        Me.andRadioButton.Enabled = False
                        Me.orRadioButton.Enabled = False
                        Dim currentOperator As Object = CType(Me.Grid.Rows(i).Cells("Operator").Value, FilterComparisionOperator)
                        If Not TypeOf currentOperator Is FilterComparisionOperator Then
                            Exit For
                        End If

                        If CType(currentOperator, FilterComparisionOperator) = FilterComparisionOperator.Equals Then
                            Me.orRadioButton.Checked = True
                            Exit For
                        ElseIf CType(currentOperator, FilterComparisionOperator) = FilterComparisionOperator.NotEquals Then
                            Me.andRadioButton.Checked = True
                            Exit For
                        End If
                        Exit For
                    End If
                Next
            End If

            ' Refresh the Delete-button's enabled state.
            Me.RefreshDeleteButtonEnabled()
        End Sub
#End Region

        ''' <summary>
        ''' Refreshes the preview as soon as an item is picked from a drop-down, before the cell
        ''' value is committed; GetCellValue reads the pending editor value.
        ''' </summary>
        Private Sub OnGrid_CellListSelect(ByVal sender As Object, ByVal e As CellEventArgs)
            If e.Cell.DataChanged Then
                If e.Cell.IsActiveCell AndAlso Not e.Cell.IsInEditMode Then

                End If
            End If
            UpdateConditionLabelText()
        End Sub


#Region "OnGrid_AfterRowUpdate"
        Private Sub OnGrid_AfterRowUpdate(ByVal sender As Object, ByVal e As RowEventArgs)
            UpdateConditionLabelText()
        End Sub
#End Region

        ''' <summary>
        ''' A change in the row count alters the OK text and whether And/Or is available, so the
        ''' whole state is recomputed.
        ''' </summary>
        Private Sub OnGrid_AfterRowInsert(ByVal sender As Object, ByVal e As RowEventArgs)
            UpdateConditionLabelText()
        End Sub

        Private Sub OnGrid_AfterRowsDeleted(ByVal sender As Object, ByVal e As EventArgs)
            UpdateConditionLabelText()
        End Sub

        ''' <summary>
        ''' Takes the operator choices from the filtered column's filter-operator editor owner on
        ''' first use. It requires internalColumn to be set, which InitializeDialog does before
        ''' calling this.
        ''' </summary>
        Private Function GetOperatorsValueList() As ValueList
            If Me.operatorsValueList Is Nothing Then
                Me.operatorsValueList = CType(Me.internalColumn.FilterOperatorEditorOwnerInfo.GetValueList(Nothing), ValueList)
            End If
            Return Me.operatorsValueList
        End Function

        ''' <summary>
        ''' Always returns the same list, emptied, so every caller starts a fresh fill. The Operand
        ''' column holds this instance, so clearing it also empties the drop-down until it is
        ''' refilled.
        ''' </summary>
        Private Function GetOperandsValueLists() As ValueList
            If Me.operandsValueList Is Nothing Then
                Me.operandsValueList = New ValueList()
            End If
            Me.operandsValueList.ValueListItems.Clear()
            Return Me.operandsValueList
        End Function

        ''' <summary>
        ''' Loads the filter's conditions into the grid's bound ArrayList, reusing the list already
        ''' bound so the grid keeps its band. It also sets the And/Or radio buttons from the
        ''' filter's logical operator.
        ''' </summary>
        Friend Sub PopulateGrid(ByVal columnFilter As ColumnFilter)
            Dim list As ArrayList = TryCast(Me.Grid.DataSource, ArrayList)
            If list Is Nothing Then
                list = New ArrayList()
            End If

            list.Clear()

            If columnFilter.LogicalOperator = FilterLogicalOperator.And Then
                Me.orRadioButton.Checked = False
                Me.andRadioButton.Checked = True
            Else
                Me.andRadioButton.Checked = False
                Me.orRadioButton.Checked = True
            End If

            ' Now we need to identify which condition is the "No Filters" count
            Dim spcialConditions() As Integer = New Integer() {-1, -1, -1}
            Dim index As Integer = 0
            While index < columnFilter.FilterConditions.Count
                Dim condition As FilterCondition = columnFilter.FilterConditions(index)

                If columnFilter.LogicalOperator = FilterLogicalOperator.And Then

                    If FilterComparisionOperator.NotEquals = condition.ComparisionOperator Then

                        If Nothing Is condition.CompareValue Then
                            spcialConditions(0) = index
                        ElseIf TypeOf condition.CompareValue Is DBNull Then
                            spcialConditions(1) = index
                        ElseIf 0 >= condition.CompareValue.ToString().Length Then
                            spcialConditions(2) = index
                        End If
                    End If
                Else
                    If FilterComparisionOperator.Equals = condition.ComparisionOperator Then

                        If Nothing Is condition.CompareValue Then
                            spcialConditions(0) = index
                        ElseIf TypeOf condition.CompareValue Is DBNull Then
                            spcialConditions(1) = index
                        ElseIf 0 >= condition.CompareValue.ToString().Length Then
                            spcialConditions(2) = index
                        End If
                    End If
                End If

                index = index + 1
            End While

            ' If we have all three required conditions, put the "No Filters Condition" at the top of the grid,
            '  so the grid text will reflect this special case
            If spcialConditions(0) >= 0 AndAlso spcialConditions(1) >= 0 AndAlso spcialConditions(2) >= 0 Then

                Dim firstRow As FilterConditionRow = New FilterConditionRow()

                firstRow.Operator = CType(If(FilterLogicalOperator.Or = columnFilter.LogicalOperator, 0, 1), FilterComparisionOperator)
                firstRow.Operand = New BlanksClass()

                list.Add(firstRow)
            Else
                spcialConditions(0) = -1
                spcialConditions(1) = -1
                spcialConditions(2) = -1
            End If

            index = 0
            While index < columnFilter.FilterConditions.Count

                ' We need to single out the condition which sets the "No Filters" option
                If Not [Array].IndexOf(spcialConditions, index) >= 0 Then

                    Dim condition As FilterCondition = columnFilter.FilterConditions(index)
                    Dim currentRow As FilterConditionRow = New FilterConditionRow()
                    currentRow.Operator = condition.ComparisionOperator
                    Dim operandValue As Object = condition.CompareValue

                    ' Empty strings and DBNull are wrapped in marker objects so they display
                    ' distinctly in the operand cell; GetColumnFilters unwraps them again.
                    If operandValue IsNot Nothing AndAlso TypeOf operandValue Is String AndAlso CStr(operandValue).Length = 0 Then
                        operandValue = New EmptyStringClass()
                    ElseIf operandValue IsNot Nothing AndAlso TypeOf operandValue Is DBNull Then
                        operandValue = New DBNullClass()
                    End If

                    currentRow.Operand = operandValue
                    list.Add(currentRow)
                End If
                index = index + 1
            End While

            ' An empty filter still gets one blank row to type into.
            If list.Count <= 0 Then
                list.Add(New FilterConditionRow())
            End If
            Me.Grid.DataSource = list

            ' An ArrayList raises no change notifications, so the display is refreshed explicitly
            ' after the list is refilled.
            If Me.Grid.Rows IsNot Nothing Then
                Me.Grid.Rows.Refresh(RefreshRow.RefreshDisplay, False)
            End If
        End Sub

        ''' <summary>
        ''' Reverses PopulateGrid. It clears the filter, then adds conditions for each row whose
        ''' operator is a defined FilterComparisionOperator. A blanks operand becomes three
        ''' conditions with the same operator, against DBNull, an empty string and Nothing. Regex
        ''' and wildcard special operands become their text, and the empty-string, DBNull and column
        ''' markers are unwrapped to "", DBNull.Value and the column itself. The logical operator is
        ''' taken from the radio buttons last.
        ''' </summary>
        Private Sub GetColumnFilters(ByVal columnFilter As ColumnFilter)
            Dim list As ArrayList = TryCast(Me.Grid.DataSource, ArrayList)
            columnFilter.ClearFilterConditions()
            If list IsNot Nothing AndAlso list.Count > 0 Then
                Dim i As Integer
                For i = 0 To list.Count - 1

                    Dim row As FilterConditionRow = CType(list(i), FilterConditionRow)
                    Dim currentOperator As Object = row.Operator
                    If TypeOf currentOperator Is FilterComparisionOperator AndAlso [Enum].IsDefined(GetType(FilterComparisionOperator), currentOperator) Then
                        Dim comparisionOperator As FilterComparisionOperator = CType(currentOperator, FilterComparisionOperator)
                        Dim operandValue As Object = row.Operand
                        If TypeOf operandValue Is BlanksClass Then
                            columnFilter.FilterConditions.Add(comparisionOperator, DBNull.Value)
                            columnFilter.FilterConditions.Add(comparisionOperator, "")
                            columnFilter.FilterConditions.Add(comparisionOperator, Nothing)
                        ElseIf TypeOf operandValue Is SpecialOperandClass Then
                            Dim specialOperand As SpecialOperandClass = CType(operandValue, SpecialOperandClass)
                            If specialOperand.OperandType = SpecialOperandClass.SpecialOperandType.Regex Then
                                columnFilter.FilterConditions.Add(comparisionOperator, specialOperand.ToString())
                            ElseIf SpecialOperandClass.SpecialOperandType.Wildcard = specialOperand.OperandType Then
                                columnFilter.FilterConditions.Add(comparisionOperator, specialOperand.ToString())
                            End If
                        Else
                            If TypeOf operandValue Is EmptyStringClass Then
                                operandValue = ""
                            ElseIf TypeOf operandValue Is DBNullClass Then
                                operandValue = DBNull.Value
                            ElseIf TypeOf operandValue Is ColumnValueListDataValue Then
                                operandValue = (CType(operandValue, ColumnValueListDataValue)).column
                            End If
                            columnFilter.FilterConditions.Add(comparisionOperator, operandValue)
                        End If
                    End If
                Next
            End If

            columnFilter.LogicalOperator = If(Me.andRadioButton.Checked, FilterLogicalOperator.And, FilterLogicalOperator.Or)
        End Sub

        ''' <summary>
        ''' Draws a normal push-button face into a bitmap compatible with the grid's graphics and
        ''' caches it. The size passed on the first call is kept for all later calls.
        ''' </summary>
        Private Function GetRowSelectorImage(ByVal width As Integer, ByVal height As Integer) As Image
            If Not Me.rowSelectorImage Is Nothing Then
                Return Me.rowSelectorImage
            End If

            ' The cached graphics object is released right after the bitmap is created; drawing
            ' uses a separate Graphics from the bitmap, which is disposed afterwards.
            Dim graphicsTemp As Graphics = DrawUtility.GetCachedGraphics(Me.Grid)
            Dim bitmapTemp As System.Drawing.Bitmap = New System.Drawing.Bitmap(width, height, graphicsTemp)
            DrawUtility.ReleaseCachedGraphics(graphicsTemp)

            graphicsTemp = Graphics.FromImage(bitmapTemp)
            ControlPaint.DrawButton(graphicsTemp, 0, 0, bitmapTemp.Size.Width, bitmapTemp.Size.Height, ButtonState.Normal)
            graphicsTemp.Dispose()

            Me.rowSelectorImage = bitmapTemp

            Return Me.rowSelectorImage
        End Function


        ''' <summary>
        ''' Prepares the dialog for one column. It returns False when the column is Nothing, has no
        ''' band, or is not among its band's columns; in that case only the cell-value caches have
        ''' been cleared.
        ''' </summary>
        Friend Function InitializeDialog(ByVal column As UltraGridColumn, ByVal columnFilter As ColumnFilter, ByVal rows As RowsCollection) As Boolean

            ' Cached cell values belong to the previous column, so both caches are dropped before
            ' anything else.
            Me.cachedFilteredInCellValues = Nothing
            Me.cachedAllCellValues = Nothing

            If column Is Nothing Then
                Return False
            End If

            If column.Band Is Nothing OrElse Not column.Band.Columns.Contains(column) Then
                Return False
            End If

            Me.internalColumn = column
            Me.rows = rows

            Dim label As String = ColumnValueListDataValue.GetCaptionAsSingleLine(column)
            Me.Text = SR.GetString("RowFilterDialogTitlePrefix") + " " + label

            ' A one-row placeholder list is bound first so the grid has a band with Operator and
            ' Operand columns. PopulateGrid then clears and refills this same list instance.
            Dim items As ArrayList = New ArrayList()
            Dim o As FilterConditionRow = New FilterConditionRow()
            items.Add(o)
            Me.Grid.DataSource = items

            PopulateGrid(columnFilter)


            ' Disabled for now; UpdateConditionLabelText sets the real state when the dialog is
            ' shown.
            Me.okButton.Enabled = False

            Me.Grid.Text = ""
            ' Cell edits are committed on each change or on focus loss, so the bound rows follow
            ' the user's input.
            Me.Grid.UpdateMode = UpdateMode.OnCellChangeOrLostFocus

            Grid.DisplayLayout.Override.AllowColSizing = AllowColSizing.None
            Grid.DisplayLayout.Override.HeaderClickAction = HeaderClickAction.Select
            Grid.DisplayLayout.CaptionAppearance.TextHAlign = Infragistics.Win.HAlign.Left
            Grid.DisplayLayout.Override.BorderStyleCell = UIElementBorderStyle.Inset
            Grid.DisplayLayout.Override.RowSpacingAfter = 2
            Grid.DisplayLayout.MaxColScrollRegions = 1
            Grid.DisplayLayout.MaxRowScrollRegions = 1

            ' These lookups by key rely on the columns generated from the bound FilterConditionRow
            ' objects.
            Grid.DisplayLayout.Bands(0).Columns("Operator").Header.Caption = SR.GetString("RowFilterDialogOperatorHeaderCaption")
            Grid.DisplayLayout.Bands(0).Columns("Operand").Header.Caption = SR.GetString("RowFilterDialogOperandHeaderCaption")
            Grid.DisplayLayout.Bands(0).Columns("Operator").ValueList = GetOperatorsValueList()
            Grid.DisplayLayout.Bands(0).Columns("Operator").Style = ColumnStyle.DropDownList
            Grid.DisplayLayout.Bands(0).Columns("Operator").ButtonDisplayStyle = ButtonDisplayStyle.Always
            Grid.DisplayLayout.Bands(0).Columns("Operand").ValueList = GetOperandsValueLists()
            ' The operand editor is a combo typed as Object, so a cell can hold markers, columns,
            ' special operands or plain values alike.
            Grid.DisplayLayout.Bands(0).Columns("Operand").Editor = New EditorWithCombo(New Infragistics.Win.UltraWinEditors.DefaultEditorOwner(New Infragistics.Win.UltraWinEditors.DefaultEditorOwnerSettings() With {.DataType = GetType(Object)}))
            Grid.DisplayLayout.Bands(0).Columns("Operand").ButtonDisplayStyle = ButtonDisplayStyle.Always
            Grid.DisplayLayout.Bands(0).Columns("Operand").NullText = "(DBNull)"
            Grid.DisplayLayout.AutoFitStyle = AutoFitStyle.ResizeAllColumns
            Grid.DisplayLayout.BorderStyle = UIElementBorderStyle.None
            Grid.DisplayLayout.BorderStyleCaption = UIElementBorderStyle.None
            Grid.DisplayLayout.Override.BorderStyleRow = UIElementBorderStyle.None
            Grid.DisplayLayout.Override.BorderStyleCell = UIElementBorderStyle.InsetSoft
            Grid.DisplayLayout.Override.BorderStyleHeader = UIElementBorderStyle.None
            Grid.DisplayLayout.Override.RowSizing = RowSizing.Fixed
            Grid.DisplayLayout.Override.RowSelectorAppearance.Image = GetRowSelectorImage((UltraGridBand.PRE_ROW_SELECTOR_WIDTH - 1), Grid.DisplayLayout.Bands(0).RowHeightResolved - 1)
            Grid.DisplayLayout.TabNavigation = TabNavigation.NextControlOnLastCell

            ' Stored only after setup has succeeded; InternalShowDialog writes the rows back into
            ' this object.
            Me.columnFilter = columnFilter

            Return True

        End Function

        ''' <summary>
        ''' Shows the dialog modally, owned by the owner grid's form when one can be found and
        ''' without an owner otherwise. On OK it ends any edit in progress and writes the rows into
        ''' the stored ColumnFilter; any other result leaves the filter untouched. An exception
        ''' anywhere in the sequence yields DialogResult.None.
        ''' </summary>
        Friend Function InternalShowDialog() As DialogResult
            Try
                Dim parent As IWin32Window = Nothing

                Try
                    If (Not ownerGrid Is Nothing) Then
                        parent = ownerGrid.FindForm()
                    End If
                Catch
                End Try

                ' Computes the initial OK, radio and button states before the form appears.
                UpdateConditionLabelText()

                Dim result As DialogResult
                If (Not parent Is Nothing) Then
                    result = MyBase.ShowDialog(parent)
                Else
                    result = MyBase.ShowDialog()
                End If

                ' The column reference is released once the dialog closes; GetColumnFilters does
                ' not use it.
                Me.internalColumn = Nothing

                If DialogResult.OK = result Then

                    Try
                        If (Me.Grid IsNot Nothing) Then
                            Dim cell As UltraGridCell = Me.Grid.ActiveCell
                            ' Ends an edit still in progress so its value is in the bound row
                            ' before the rows are read.
                            If (cell IsNot Nothing AndAlso cell.IsInEditMode) Then
                                cell.ExitEditMode(False, False)
                            End If
                        End If
                    Catch
                    End Try


                    GetColumnFilters(Me.columnFilter)
                End If

                Return result
            Catch
            End Try

            Return DialogResult.None
        End Function

#Region "addConditionButton_Click"

        ''' <summary>
        ''' Appends an empty condition row. An existing bound list is refreshed explicitly because
        ''' ArrayList raises no change notifications; if nothing is bound, a new list is bound.
        ''' </summary>
        Private Sub addConditionButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim list As ArrayList = TryCast(Me.Grid.DataSource, ArrayList)
            If list IsNot Nothing Then
                list.Add(New FilterConditionRow())
                Me.Grid.Rows.Refresh(RefreshRow.RefreshDisplay, False)
            Else
                list = New ArrayList()
                list.Add(New FilterConditionRow())
                Me.Grid.DataSource = list
            End If
        End Sub

#End Region

#Region "andRadioButton_CheckedChanged"

        ''' <summary>
        ''' Any And/Or change alters the joining word in the preview.
        ''' </summary>
        Private Sub andRadioButton_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
            UpdateConditionLabelText()
        End Sub

#End Region

#Region "ValidateInput"

        ''' <summary>
        ''' Checks every row before the dialog may close on OK. A Match operand must compile as a
        ''' .NET regular expression. A Like operand must work as a VB Like pattern against a fixed
        ''' sample string, compared case-insensitively under Option Compare Text. For the first
        ''' failing row, its operand cell is selected, an error box shows the operand and the
        ''' exception message, and False is returned.
        ''' </summary>
        Private Function ValidateInput() As Boolean

        'Make sure that the last edit value is committed to the data source
            Me.Grid.PerformAction(UltraGridAction.ExitEditMode, False, False)

            Dim list As ArrayList = TryCast(Me.Grid.DataSource, ArrayList)
            Dim i As Integer

            If list IsNot Nothing Then
                For i = 0 To list.Count - 1
                    Dim id As Object = list(i)

                    Dim row As FilterConditionRow = TryCast(id, FilterConditionRow)
                    If row IsNot Nothing Then
                        Dim currentOperator As Object = row.Operator

                        ' Rows whose operator is not a FilterComparisionOperator are not checked;
                        ' GetColumnFilters later skips them too.
                        If TypeOf currentOperator Is FilterComparisionOperator Then
                            Dim comparisionOperator As FilterComparisionOperator = CType(currentOperator, FilterComparisionOperator)

                            Dim currentOperand As String

                            If FilterComparisionOperator.Match = comparisionOperator Then

                                currentOperand = If(row.Operand IsNot Nothing, row.Operand.ToString(), "")
                                Try
                                    Dim testRegex As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex(row.Operand.ToString())
                                Catch regexException As Exception
                                    Me.Grid.ClearSelectedCells()
                                    Me.Grid.Rows(i).Cells("Operand").Selected = True
                                    System.Windows.Forms.MessageBox.Show(Me, SR.GetString("RowFilterRegexError", currentOperand) + Chr(10) + regexException.Message, SR.GetString("RowFilterRegexErrorCaption"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Return False
                                End Try
                            End If

                            If FilterComparisionOperator.Like = comparisionOperator Then

                                currentOperand = If(row.Operand IsNot Nothing, row.Operand.ToString(), "")
                                Try
                                    Dim isLike As Boolean = "testString" Like row.Operand.ToString()
                                Catch regexException As Exception
                                    Me.Grid.ClearSelectedCells()
                                    Me.Grid.Rows(i).Cells("Operand").Selected = True
                                    System.Windows.Forms.MessageBox.Show(Me, SR.GetString("RowFilterPatternError", currentOperand) + Chr(10) + regexException.Message, SR.GetString("RowFilterPatternCaption"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Return False
                                End Try
                            End If
                        End If
                    End If
                Next
            End If

            Return True
        End Function

#End Region

        ''' <summary>
        ''' Runs on every close attempt, but validation applies only after OK. On failure,
        ''' cancellingDialog is set back to True and the close is cancelled, so the user must click
        ''' OK again to validate once more.
        ''' </summary>
        Private Sub CustomRowFiltersDialog_Closing(ByVal sender As Object, ByVal e As CancelEventArgs)
            If Not cancellingDialog AndAlso Not ValidateInput() Then
                cancellingDialog = True
                e.Cancel = True
            End If
        End Sub
        Private Sub okButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            cancellingDialog = False
        End Sub

        Private Sub cancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            cancellingDialog = True
        End Sub

        ''' <summary>
        ''' Removes the selected condition rows without a prompt and clears the selection; the
        ''' rows-deleted handler then refreshes the preview.
        ''' </summary>
        Private Sub deleteButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            Me.Grid.DeleteSelectedRows(False)
            Me.Grid.ClearSelectedRows()
            Me.RefreshDeleteButtonEnabled()
        End Sub

    End Class

End Namespace
#End Region
