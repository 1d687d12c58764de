Imports System.ComponentModel
Imports System.Globalization
Imports System.Runtime.Serialization
Imports System.Text
Imports System.Text.RegularExpressions

Imports Infragistics
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization

Namespace Infragistics.Win.UltraWinGrid

    #Region "UltraGridFilterCell Class"

    ''' <summary>
    ''' A class used to represent a cell in a FilterRow.
    ''' </summary>
    Public Class UltraGridFilterCell
        Inherits UltraGridCell

        #Region "Private Data Members"

        ' Used when displaying the filter cell's operator editor
        '
        Private lastHookedOperatorEditor As EmbeddableEditorBase = Nothing

        Friend operandsDropDownLoaded As Boolean = False

        ' The column filter at the start of editing
        Private initialCellValue As ColumnFilter = Nothing

        #End Region

        #Region "Constructor"

        ''' <summary>
        ''' Creates a new instance of the UltraGridFilterCell class
        ''' </summary>
        ''' <param name="cells">The <see cref="CellsCollection"/> containing the cell.</param>
        ''' <param name="column">The <see cref="UltraGridColumn"/> to which the cell belongs.</param>
        Friend Sub New(ByVal cells As CellsCollection, ByVal column As UltraGridColumn)
            MyBase.New(cells, column)
        End Sub

        #End Region

        #Region "Internal Properties"

        Friend ReadOnly Property FilterRow() As UltraGridFilterRow
            Get
                ' CType on a class type throws if the owning row is not an UltraGridFilterRow, so
                ' every member that goes through FilterRow assumes this cell sits in a filter row.
                Return CType(Me.Row, UltraGridFilterRow)
            End Get
        End Property

        #End Region

        #Region "Public Instance Methods"

        Public Sub ApplyFilters()
            ' Delegates to the filter row and limits the work to this cell's column;
            ' OnActiveStateChanged calls this when the cell loses activation under a leave-cell
            ' trigger.
            Me.FilterRow.ApplyFilters(Me.Column, True)
        End Sub

        #End Region

        #Region "Public Instance Properties"

        ' Uses the GetCellValue method instead of the base class's Value
        ' property so no extra GetValue event is raised.
        '
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public Overrides Property Value() As Object
            Get
                Return Me.Row.GetCellValue(Me.Column)
            End Get

            Set(ByVal Value As Object)
                ' Writes through SetCellValue to match the getter, so reads and writes both go to
                ' the row's storage for this column.
                Me.Row.SetCellValue(Me.Column, Value)
            End Set
        End Property

        ' The cell is hidden if the FilterOperandStyle resolves to None.
        '
        Public Overrides Property Hidden() As Boolean
            Get
                ' A None operand style wins over any explicit setting: the cell reports hidden
                ' even when the base value is False, and a stored Hidden value only shows once the
                ' style changes.
                If FilterOperandStyle.None = Me.Column.FilterOperandStyleResolved Then
                    Return True
                End If

                ' When the operand style is anything other than None, the value set through the
                ' setter below decides.
                Return MyBase.Hidden
            End Get
            Set(ByVal value As Boolean)
                MyBase.Hidden = value
            End Set
        End Property

        ' The cell is disabled if the Column's filter operand style is disabled
        '
        Friend Overrides ReadOnly Property ActivationResolved() As Activation
            Get
                ' This tests the resolved FilterOperandStyle, as Hidden does.
                If Infragistics.Win.UltraWinGrid.FilterOperandStyle.Disabled = Me.Column.FilterOperandStyleResolved Then
                    ' The Disabled check comes before the base resolution, so a disabled operand
                    ' style overrides whatever activation the base class would resolve.
                    Return [Activation].Disabled
                End If

                Return MyBase.ActivationResolved
            End Get
        End Property

        #End Region ' Public Instance Properties

        #Region "Internal Properties"

        Friend ReadOnly Property DroppedDownValueList() As IValueList
            Get
                ' Looks for an open list in two places, first the cell's own operand list and then
                ' the operator editor's list, and returns Nothing when neither is dropped down.
                Dim valueList As IValueList = Me.ValueListResolved

                If valueList IsNot Nothing AndAlso valueList.IsDroppedDown Then
                    Return valueList
                End If

                ' The operator list comes from the column's operator editor owner info, keyed by
                ' this cell, not from the cell's own resolved value list.
                valueList = Me.Column.FilterOperatorEditorOwnerInfo.GetValueList(Me)

                If Not (valueList Is Nothing) AndAlso valueList.IsDroppedDown Then
                    Return valueList
                End If

                Return Nothing
            End Get
        End Property

        ' Always returns Nothing
        '
        Friend Overrides ReadOnly Property NullableResolved() As Nullable
            Get
                ' The bracketed [Nothing] names a member of the Nullable enumeration, not the
                ' Visual Basic null literal, so callers always get a defined setting.
                Return Nullable.[Nothing]
            End Get
        End Property

        #End Region ' Internal Properties

        #Region "Base Class Overrides"

        ' Called by the operator editor's ValueChanged event so that the
        ' ValueChange event fires for a cell with a FilterOperatorEditor.
        '
        Friend Overrides Sub CellChangeHelper(ByVal sender As Object, ByVal ev As System.EventArgs)
            ' Everything is skipped outside edit mode, so value changes raised while not editing
            ' neither mark the data changed nor apply filters.
            If Me.IsInEditMode Then

                Dim operatorEditor As EmbeddableEditorBase = Me.Column.FilterOperatorEditor

                ' The operator editor's value is pushed into the filter row first, and only while
                ' that editor is editing and valid, so a filter applied further down uses the
                ' newly chosen operator together with the operand.
                If operatorEditor IsNot Nothing AndAlso operatorEditor.IsInEditMode AndAlso operatorEditor.IsValid Then
                    Me.FilterRow.SetOperatorValue(Me.Column, operatorEditor.Value)
                End If

                MyBase.CellChangeHelper(sender, ev)

                ' Marks the cell's data as changed once the base handler has run.
                Me.SetDataChanged(True)

                Dim evaluationTrigger As FilterEvaluationTrigger = Me.Column.FilterEvaluationTriggerResolved

                ' applyFilter starts True only when the column's trigger is OnCellValueChange;
                ' with OnLeaveCell, for example, it starts False and filtering waits until the
                ' cell is deactivated.
                Dim applyFilter As Boolean = (FilterEvaluationTrigger.OnCellValueChange = evaluationTrigger)
                ' Get the editor before applying the filters since that may cause a row invalidation,
                ' which would dispose the embeddable editors in the cells before CommitEditValue is called.
                '
                Dim editor As EmbeddableEditorBase = Me.EditorResolved

                ' The helper gets the proposed decision and its return value replaces it, so
                ' whatever it returns decides whether filtering happens now.
                applyFilter = Me.FilterRow.FireFilterCellValueChangedHelper(Me.Column, applyFilter)

                If applyFilter Then
                    ' Asks the commit to keep the cell in edit mode so the user can go on typing
                    ' after the filter is applied.
                    Dim forceRemainInEditMode As Boolean = True
                    ' Filters are applied only when the editor captured above is still editing and
                    ' the commit succeeds; a failed commit leaves the rows as they were.
                    If editor IsNot Nothing AndAlso editor.IsInEditMode AndAlso Me.CommitEditValue(forceRemainInEditMode, False, True) Then
                        ' This call goes through the filter row without naming a column, unlike
                        ' ApplyFilters on this cell.
                        FilterRow.ApplyFilters(False)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Overridden. Called after the cell has entered edit mode.
        ''' </summary>
        Friend Overrides Sub OnAfterCellEnterEditMode()
            ' call the base class' method
            MyBase.OnAfterCellEnterEditMode()

            ' Keep track of the ColumnFilter at the start of editing so we can restore it if the edit is reverted.
            Dim columnFilter As ColumnFilter = Me.FilterRow.GetColumnFilter(Me.Column)
            ' A clone is stored rather than the live object because the live ColumnFilter changes
            ' while the user edits; when the column has no filter the snapshot is Nothing and no
            ' restore happens on exit.
            Me.initialCellValue = If(columnFilter IsNot Nothing, columnFilter.Clone(), Nothing)

            Dim ui As UIElement = Me.GetUIElement(False)
            ' If the column is sized to zero there may be no UI elements for it.
            ui = If((Not ui Is Nothing), ui.GetDescendant(GetType(FilterOperatorUIElement)), Nothing)

            ' The child of the FilterOperatorUIElement may be recreated, so find the embeddable element each time.
            ui = If((Not ui Is Nothing), CellUIElementBase.FindEmbeddableUIElement(ui.ChildElements, False), Nothing)
            ' TryCast gives Nothing when no embeddable child was found, and the operator editor is
            ' then not put into edit mode.
            Dim embeddableOperatorUIElement As EmbeddableUIElementBase = TryCast(ui, EmbeddableUIElementBase)
            Dim editor As EmbeddableEditorBase = Me.Column.FilterOperatorEditor

            ' If the filter cell's UIElement contains a FilterOperatorUIElement,
            ' put the operator editor into edit mode
            '
            If Not (embeddableOperatorUIElement) Is Nothing AndAlso _
                (Not editor Is Nothing) AndAlso _
                editor Is embeddableOperatorUIElement.Editor AndAlso _
                Not embeddableOperatorUIElement.Disposed Then

                ' Ignore the FilterRow.SetOperatorValue since that can 
                ' cause potential problems when it tries to re-apply the filters.
                '
                Dim ownerInfo As GridEmbeddableEditorOwnerInfoBase = Me.Column.FilterOperatorEditorOwnerInfo
                ' The flag stays raised only while EnterEditMode runs, so the owner info skips its
                ' before-enter handling for this call; the Finally block lowers it even if
                ' EnterEditMode throws.
                ownerInfo.dontHandleOnBeforeEnterEditMode = True

                Try
                    editor.EnterEditMode(embeddableOperatorUIElement)
                Finally
                    ' Handlers are attached only if edit mode was really entered, since they are
                    ' removed again from the editor's AfterExitEditMode event.
                    If editor.IsInEditMode Then
                        ' Hook the events of the operator editor
                        Me.HookOperatorEditor(editor)
                    End If

                    ownerInfo.dontHandleOnBeforeEnterEditMode = False
                End Try
            End If

        End Sub

        ''' <summary>
        ''' Overridden. Called after the cell has exited edit mode.
        ''' </summary>
        Friend Overrides Sub OnAfterCellExitEditMode()
            ' call the base class' method
            MyBase.OnAfterCellExitEditMode()

            ' The operator editor is taken out of edit mode together with the cell, so it never
            ' stays editing after the operand editor has closed.
            Dim operatorEditor As EmbeddableEditorBase = Me.Column.FilterOperatorEditor

            If (Not operatorEditor Is Nothing) AndAlso operatorEditor.IsInEditMode Then
                operatorEditor.ExitEditMode(True, True)
            End If

            ' If the edit is being cancelled, restore the initial column filter.
            If Not Me.initialCellValue Is Nothing Then

                ' Only a cancelled edit restores the snapshot; a committed edit keeps the new
                ' filter. InitializeFrom copies into the existing ColumnFilter instead of
                ' replacing it, so the filter row keeps the same object.
                If Me.Layout.CancellingEditOperationFlag Then
                    Dim columnFilter As ColumnFilter = Me.FilterRow.GetColumnFilter(Me.Column)

                    If Not columnFilter Is Nothing Then
                        columnFilter.InitializeFrom(Me.initialCellValue)
                    End If
                End If

                ' The snapshot is cleared in both cases, so a later exit cannot restore a stale
                ' filter.
                Me.initialCellValue = Nothing
            End If

            Dim grid As UltraGridBase = Me.Layout.Grid

            ' clear the list values when we exit edit mode because
            ' we are going to recreate them when we enter edit mode
            '
            If grid.HasFilterDropDown Then
                ' HasFilterDropDown is checked first, so the drop-down is only touched when it
                ' exists.
                grid.FilterDropDown.ValueListItems.Clear()
            End If

        End Sub

        #End Region

        #Region "Operator Editor Handling"

        ' Used when displaying the filter cell's operator editor
        '
        Friend Sub HookOperatorEditor(ByVal editor As EmbeddableEditorBase)
            ' Only one editor reference is kept, and UnhookOperatorEditor removes handlers from
            ' that one alone, so hooking a second editor should be preceded by unhooking the
            ' first.
            Me.lastHookedOperatorEditor = editor
            AddHandler Me.lastHookedOperatorEditor.AfterExitEditMode, AddressOf Me.OnOperatorEditorAfterExitEditMode
            ' ValueChanged is routed into CellChangeHelper, and that is how choosing a new
            ' operator can trigger filtering.
            AddHandler Me.lastHookedOperatorEditor.ValueChanged, AddressOf Me.CellChangeHelper

            ' Hook the close up event of the operator editor
            AddHandler Me.lastHookedOperatorEditor.AfterCloseUp, AddressOf Me.OnOperatorDropDownClosUp

#If INFRAGISTICS_EDITORS Then
            ' Only button-based editors expose EditorButtonClick; for any other editor TryCast
            ' gives Nothing and no button handler is added.
            Dim buttonBase As Infragistics.Win.UltraWinEditors.EmbeddableEditorButtonBase = TryCast(Me.lastHookedOperatorEditor, Infragistics.Win.UltraWinEditors.EmbeddableEditorButtonBase)

            If buttonBase IsNot Nothing Then
                AddHandler buttonBase.EditorButtonClick, AddressOf Me.OnOperatorEditorButtonClicked
            End If
#End If
        End Sub

        Friend Sub UnhookOperatorEditor()
            ' A second call does nothing, because the field is set to Nothing at the end of the
            ' first.
            If Not Me.lastHookedOperatorEditor Is Nothing Then
                RemoveHandler Me.lastHookedOperatorEditor.AfterExitEditMode, AddressOf Me.OnOperatorEditorAfterExitEditMode
                RemoveHandler Me.lastHookedOperatorEditor.ValueChanged, AddressOf Me.CellChangeHelper

                ' Unhook the close up event of the operator editor
                RemoveHandler Me.lastHookedOperatorEditor.AfterCloseUp, AddressOf Me.OnOperatorDropDownClosUp

#If INFRAGISTICS_EDITORS Then
                ' Repeats the TryCast from HookOperatorEditor so the button handler removed is the
                ' same one that was added.
                Dim buttonBase As Infragistics.Win.UltraWinEditors.EmbeddableEditorButtonBase = TryCast(Me.lastHookedOperatorEditor, Infragistics.Win.UltraWinEditors.EmbeddableEditorButtonBase)

                If buttonBase IsNot Nothing Then
                    RemoveHandler buttonBase.EditorButtonClick, AddressOf Me.OnOperatorEditorButtonClicked
                End If
#End If

                Me.lastHookedOperatorEditor = Nothing
            End If
        End Sub

        Private Sub OnOperatorEditorButtonClicked(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinEditors.EditorButtonEventArgs)
            ' Acts on the last hooked operator editor rather than on the event's sender.
            Dim editor As EmbeddableEditorBase = Me.lastHookedOperatorEditor

            ' Drop down the operator editor's list when it is in edit mode
            '
            If editor IsNot Nothing AndAlso _
                Me.IsInEditMode AndAlso _
                editor.IsInEditMode AndAlso _
                editor.SupportsDropDown Then
                ' Opens the list only when the cell and the operator editor are both editing and
                ' the editor supports a drop-down; in any other state the click is ignored.
                editor.DropDown()
            End If
        End Sub

        Private Sub OnOperatorEditorAfterExitEditMode(ByVal sender As Object, ByVal e As EventArgs)
            ' Removes all handlers once the operator editor leaves edit mode, so the editor's
            ' events no longer point back at this cell.
            Me.UnhookOperatorEditor()
        End Sub

        ''' <summary>
        ''' The focus target is the cell's resolved operand editor, not the operator editor that
        ''' raised the close-up.
        ''' </summary>
        Private Sub OnOperatorDropDownClosUp(ByVal sender As Object, ByVal e As EventArgs)
            ' Resolve the editor just prior to using it
            '
            Dim editor As EmbeddableEditorBase = Me.EditorResolved
            ' Only try to set focus to the editor if we are in edit mode
            If Not editor Is Nothing AndAlso _
                Me.IsInEditMode AndAlso _
                editor.IsInEditMode Then

                ' If the user clicks on a 'drop down item', the close up is
                ' fired while the grid has the focus, so transfer the focus
                ' to the editor if the grid currently has it.
                '
                If _
                    Me.Layout.Grid.ContainsFocus _
                Then
                    ' Focus moves only if the grid contains focus, so focus that has gone to
                    ' another control is not taken back.
                    editor.Focus()
                End If
            End If

        End Sub

        ' Allows the user to select a condition that shows the Custom dialog
        ' used for Blanks, NonBlanks, and Custom conditions.

        Friend Sub OnOperandSelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Reacts only when the operand editor is editing, its text equals the band's
            ' custom-filter text and its list is still dropped down, that is while the Custom
            ' entry is being picked from the list.
            Dim editor As EmbeddableEditorBase = Me.EditorResolved

            If editor Is Nothing OrElse Not editor.IsInEditMode Then
                Return
            End If

            ' If the new value is 'Custom...', then show a filter dialog for the column.
            If ( _
                UltraGridBand.FilterCustomText = editor.CurrentEditText AndAlso _
                editor.SupportsDropDown AndAlso _
                editor.IsDroppedDown _
            ) Then
                ' Exit edit mode on the filter cell, abort the operation, thereby keeping the old value.
                Me.ExitEditMode(True, False)
                ' Only show the dialog if cell doesnt remain in edit mode
                If Not Me.IsInEditMode Then
                    ' Let the user create a custom filter condition.
                    Dim columnFilter As ColumnFilter = FilterRow.GetColumnFilter(Me.Column)

                    ' With no ColumnFilter for the column, no dialog is shown.
                    If Not columnFilter Is Nothing Then
                        ' The dialog edits a clone, so the live filter stays untouched until
                        ' ApplyNewFiltersHelper merges the result into it.
                        Dim newFilter As ColumnFilter = columnFilter.Clone()
                        ' The dialog is reached through the column header's row filter drop-down
                        ' owner and is given the row's parent collection.
                        Me.ColumnHeader.GetRowFilterDropDownOwner().ShowCustomFilterDialogHelper(newFilter, _
                                                                                 Me.Row.ParentCollection)

                        ' Add new filters to the existing Filters
                        UltraGridFilterRow.ApplyNewFiltersHelper(columnFilter, newFilter, Me.FilterRow)
                    End If
                End If
            End If
        End Sub

        ' Automatically apply the filters when the cell is deactivated
        '
        Friend Overrides Sub OnActiveStateChanged(ByVal activated As Boolean)
            ' call base class
            MyBase.OnActiveStateChanged(activated)

            ' Can't apply filters if we are disposing or disposed
            If activated OrElse Me.Disposed Then Return

            ' apply filters if the evaluation trigger is set to OnLeaveCell
            Dim evaluationTrigger As FilterEvaluationTrigger = Me.Column.FilterEvaluationTriggerResolved

            ' Both OnLeaveCell and OnEnterKeyOrLeaveCell apply filters on deactivation; under
            ' OnCellValueChange this path does nothing, and filtering happens in CellChangeHelper
            ' instead.
            If FilterEvaluationTrigger.OnLeaveCell = evaluationTrigger OrElse _
                FilterEvaluationTrigger.OnEnterKeyOrLeaveCell = evaluationTrigger Then

                Me.ApplyFilters()

            End If

        End Sub

        #End Region

    End Class

    #End Region ' UltraGridFilterCell Class

    #Region "FilterCondition Class"

    ''' <summary>
    ''' Represents a condition with an operator and a comparison value.
    ''' </summary>
    ''' <seealso cref="FilterConditionsCollection"></seealso>
    <Serializable()> _
    Public Class FilterCondition
        Inherits SubObjectBase
        Implements ISerializable, ICloneable

        #Region "Private Members"

        ''' <summary>
        ''' Operator and compare value are the only condition state written by GetObjectData
        ''' (besides Tag); the collection, column and caches start empty after deserialization.
        ''' </summary>
        Private _comparisionOperator As FilterComparisionOperator
        ''' <summary>
        ''' Set by Initialize when the condition joins a collection; stays Nothing for a condition
        ''' built with the public column constructor.
        ''' </summary>
        Private _parentCollection As FilterConditionsCollection = Nothing

        Private _compareValue As Object = Nothing

        ''' <summary>
        ''' One-entry cache for the Match operator: the compiled Regex is reused while the pattern
        ''' text and options stay the same, so one Regex serves every row. Clone and InitializeFrom
        ''' reset it.
        ''' </summary>
        Private cachedRegex As Regex = Nothing
        Private cachedRegexPattern As String = Nothing
        Private cachedRegexOptions As RegexOptions = Nothing
        ' Caching for the conversion of the compare value.
        Private lastConversionSuccessfull As Boolean = False
        ''' <summary>
        ''' The cache key is the reference of the last value tried plus the column type, and the
        ''' fields below hold the outcome; MeetsCriteria runs for every row, so one conversion
        ''' serves the whole pass.
        ''' </summary>
        Private lastAttemptedValueForConversion As Object = Nothing
        Private lastConvertedValue As Object = Nothing
        Private lastConversionDataType As Type = Nothing

        ''' <summary>
        ''' A column set here takes precedence over the parent collection's column in the Column
        ''' property.
        ''' </summary>
        Private _column As UltraGridColumn = Nothing

        #End Region

        #Region "Constructors"

        ''' <summary>
        ''' Used by FilterConditionsCollection.Add(operator, value): the collection, the operator
        ''' and, for Like or Match, the pattern are all checked before any field is set, so a bad
        ''' argument leaves no half-built condition.
        ''' </summary>
        Friend Sub New(ByVal parentCollection As FilterConditionsCollection, _
                   ByVal comparisionOperator As FilterComparisionOperator, _
                   ByVal compareValue As Object)

            If (parentCollection Is Nothing) Then
                Throw New System.ArgumentNullException(SR.GetString("LE_ArgumentNullException_43"), SR.GetString("LE_ArgumentNullException_328"))
            End If

            If (Not [Enum].IsDefined(GetType(FilterComparisionOperator), comparisionOperator)) Then
                Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString("LE_ArgumentException_129"), CInt(comparisionOperator), GetType(FilterComparisionOperator))
            End If

            ValidateSearchPattern(comparisionOperator, compareValue)

            Me._comparisionOperator = comparisionOperator
            Me._compareValue = compareValue

            ' Initialize also copies the collection's column into _column.
            Me.Initialize(parentCollection)
        End Sub

        ''' <summary>
        ''' Builds a condition tied directly to a column. If it is later passed to
        ''' FilterConditionsCollection.Add, Initialize replaces this column with the collection's
        ''' column.
        ''' </summary>
        Public Sub New(ByVal column As UltraGridColumn, ByVal comparisionOperator As FilterComparisionOperator, ByVal compareValue As Object)
            If (Not [Enum].IsDefined(GetType(FilterComparisionOperator), comparisionOperator)) Then
                Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString("LE_ArgumentException_129"), CInt(comparisionOperator), GetType(FilterComparisionOperator))
            End If

            If column Is Nothing Then
                Throw New ArgumentNullException("column")
            End If

            ValidateSearchPattern(comparisionOperator, compareValue)

            Me._comparisionOperator = comparisionOperator
            Me._compareValue = compareValue

            Me._column = column
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, _
            ByVal context As StreamingContext)

            ' Entries are read by name in any order and unknown names are ignored; a missing entry
            ' leaves the field default, Nothing for the compare value and the zero value for the
            ' operator.
            Dim enumerator As SerializationInfoEnumerator = info.GetEnumerator()
            Dim entry As SerializationEntry

            Do While (enumerator.MoveNext())
                entry = enumerator.Current
                Select Case entry.Name
                    Case "CompareValue"
                        ' The operator read here is not re-checked with Enum.IsDefined or
                        ' ValidateSearchPattern as the constructors do.
                        Me._compareValue = Utils.DeserializeObjectProperty(entry)
                        Exit Select

                    Case "ComparisionOperator"
                        Me._comparisionOperator = _
                            CType(Utils.DeserializeProperty(entry, GetType(FilterComparisionOperator), Me._comparisionOperator), FilterComparisionOperator)

                    Case TagSerializationName
                        Me.DeserializeTag(entry)
                        Exit Select
                End Select
            Loop
        End Sub

        #End Region

        #Region "MeetsCriteria"

        ''' <summary>
        ''' Returns True, meaning the row passes, whenever the condition cannot apply; otherwise
        ''' both sides are normalized to comparable forms before Evaluate.
        ''' </summary>
        Public Overridable Function MeetsCriteria(ByVal row As UltraGridRow) As Boolean

            ' Custom row filters are evaluated on the filter row itself.
            '
            If FilterComparisionOperator.Custom = Me.ComparisionOperator Then
                Return True
            End If

            Dim column As UltraGridColumn = Me.Column

            If column Is Nothing Then
                Return True
            End If

            ' Rows of a band other than the column's always pass, so a condition only filters rows
            ' of its own band.
            If column.Band IsNot row.Band Then
                Return True
            End If

            Dim value As Object = UltraGridBand.GetValueForFilterComparision(row, column)

            Dim filterCompareValue As Object = Me.CompareValue
            ' A column as compare value compares two cells of the same row: for a GreaterThan
            ' ColumnB condition on ColumnA, each row's A value is compared with that same row's B
            ' value.
            If Not filterCompareValue Is Nothing AndAlso TypeOf filterCompareValue Is UltraGridColumn Then
                filterCompareValue = UltraGridBand.GetValueForFilterComparision(row, DirectCast(filterCompareValue, UltraGridColumn))
            End If

            ' Only the equality and ordering operators get type normalization; text operators such
            ' as Like, Contains and StartsWith get the raw values and turn them into text inside
            ' Evaluate.
            Dim isCalculated As Boolean = False
            Select Case Me.ComparisionOperator
                Case FilterComparisionOperator.Equals, _
                     FilterComparisionOperator.NotEquals, _
                     FilterComparisionOperator.LessThan, _
                     FilterComparisionOperator.LessThanOrEqualTo, _
                     FilterComparisionOperator.GreaterThan, _
                     FilterComparisionOperator.GreaterThanOrEqualTo, _
                     FilterComparisionOperator.Custom

                    isCalculated = True
            End Select

            ' Convert the values so that they can be compared with each other.
            '
            If (isCalculated _
                    AndAlso BlankCellValue IsNot filterCompareValue _
                    AndAlso NonBlankCellValue IsNot filterCompareValue _
                ) Then

                ' The Blanks and NonBlanks markers are kept out of conversion because Evaluate
                ' recognizes them by reference, and converting them would lose that identity.
                Dim needsConversion As Boolean = True

                ' Editors that don't compare by value compare the text.
                ' 
                Dim dataValueEditor As EmbeddableEditorBase = column.GetEditor(row)
                ' Editors that do not compare by value make both sides text; a compare value of
                ' Integer 5 and a cell value of String "5" both become "5" and count as equal.
                If Not dataValueEditor Is Nothing AndAlso Not dataValueEditor.ComparesByValue(column.EditorOwnerInfo, Nothing) Then
                    If (filterCompareValue IsNot Nothing) AndAlso _
                         Not (TypeOf filterCompareValue Is DBNull) Then
                        filterCompareValue = filterCompareValue.ToString()
                    End If

                    If (value IsNot Nothing) AndAlso _
                         Not (TypeOf value Is DBNull) Then
                        value = value.ToString()
                    End If
                    needsConversion = False
                End If

                If (needsConversion) Then
                    ' No conversion is needed when either side is Nothing or DBNull, or when both
                    ' already share a type; two Integers, for example, go straight to Evaluate.
                    If filterCompareValue Is Nothing _
                            OrElse value Is Nothing _
                            OrElse TypeOf filterCompareValue Is DBNull _
                            OrElse TypeOf value Is DBNull _
                            OrElse filterCompareValue.GetType() Is value.GetType() Then

                        needsConversion = False
                    End If
                End If

                If (needsConversion) Then

                    ' If the compare value is not of the underlying data type of the column,
                    ' convert it into the target data type.
                    ' 
                    ' ----------------------------------------------------------------------------------
                    If Not filterCompareValue.GetType() Is column.DataType Then

                        ' Avoid trying to convert the value multiple times since this gets called
                        ' for each row in the band when filters are being applied.
                        If Me.lastConversionDataType Is column.DataType AndAlso Me.lastAttemptedValueForConversion Is filterCompareValue Then

                            ' On a cache hit the earlier result is reused; if that conversion
                            ' failed, the compare value stays unconverted, just as it did on the
                            ' first attempt.
                            If Me.lastConversionSuccessfull AndAlso Me.lastConvertedValue IsNot Nothing Then
                                filterCompareValue = Me.lastConvertedValue
                            End If
                        Else
                            ' Convert the filter value to the data type of the column.
                            '
                            Dim convertedFilterCompareValue As Object = column.ConvertValueToDataType(filterCompareValue)
                            ' The cache records the value before conversion and the column type,
                            ' so changing either one forces a fresh conversion.
                            Me.lastAttemptedValueForConversion = filterCompareValue
                            Me.lastConversionDataType = column.DataType
                            Me.lastConversionSuccessfull = convertedFilterCompareValue IsNot Nothing

                            If Not convertedFilterCompareValue Is Nothing Then
                                filterCompareValue = convertedFilterCompareValue
                            End If

                            ' After a failed conversion this holds the unconverted value, but it
                            ' is read only while lastConversionSuccessfull is True.
                            Me.lastConvertedValue = filterCompareValue
                        End If
                    End If
                    ' ----------------------------------------------------------------------------------

                    ' Do similar conversion with the cell value.
                    '
                    Dim convertedValue As Object
                    If Not value.GetType() Is column.DataType Then
                        ' The cell value changes from row to row, so it is converted each time
                        ' without caching; a Nothing result keeps the original value.
                        convertedValue = column.ConvertValueToDataType(value)
                        If Not convertedValue Is Nothing Then
                            value = convertedValue
                        End If
                    End If

                    ' If the types still differ, compare the values as strings.
                    ' 
                    ' ----------------------------------------------------------------------------------
                    If Not filterCompareValue.GetType() Is value.GetType() Then
                        ' Last resort is text: with an Integer column, a compare value "abc" fails
                        ' conversion and stays a String while a cell value 7 is already an
                        ' Integer, so both become the strings "abc" and "7" and are compared as
                        ' text.
                        filterCompareValue = filterCompareValue.ToString()
                        value = value.ToString()
                    End If
                    ' ----------------------------------------------------------------------------------
                End If
            End If

            ' The row's value goes first and the compare value second; the ordering operators
            ' depend on this order.
            Return Me.Evaluate(value, filterCompareValue)
        End Function

        #End Region ' MeetsCriteria

        #Region "Clone"

        Public Overridable Function Clone() As Object Implements ICloneable.Clone
            ' MemberwiseClone copies every field, including parent collection, column, the compare
            ' value reference and the conversion cache; only the regex cache is reset, so the
            ' clone compiles its own Regex.
            Dim tmp As FilterCondition = DirectCast(Me.MemberwiseClone(), FilterCondition)

            ' Reset the cached regular expression
            tmp.cachedRegex = Nothing
            tmp.cachedRegexPattern = Nothing

            Return tmp
        End Function

        #End Region 'Clone

        #Region "Public Instance Properties"

        Public Property ComparisionOperator() As FilterComparisionOperator
            Get
                Return Me._comparisionOperator
            End Get
            Set(ByVal value As FilterComparisionOperator)
                ' Assigning the current operator returns before validation and notification, so no
                ' property change is raised.
                If value = Me._comparisionOperator Then
                    Return
                End If

                If Not [Enum].IsDefined(GetType(FilterComparisionOperator), value) Then
                    Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString("LE_ArgumentException_104"), CInt(value), GetType(FilterComparisionOperator))
                End If

                Me._comparisionOperator = value

                Me.NotifyPropChange(PropertyIds.ComparisionOperator)
            End Set
        End Property

        Public Property CompareValue() As Object
            Get
                Return Me._compareValue
            End Get
            Set(ByVal value As Object)
                ' Setting the same value should not make the grid dirty.
                If value IsNot Me._compareValue Then
                    ' The check is by reference: two separately boxed but equal numbers count as
                    ' different and do raise a change.
                    Me._compareValue = value

                    Me.NotifyPropChange(PropertyIds.CompareValue)
                End If
            End Set
        End Property

        ' Returns the column passed to the constructor, or else the column of
        ' the parent collection. The collection is Nothing if the condition was
        ' created without one.
        '
        Public ReadOnly Property Column() As UltraGridColumn
            Get
                Return If((Me._column Is Nothing), If((Me.ParentCollection Is Nothing), Nothing, Me.ParentCollection.Column), Me._column)
            End Get
        End Property

        Public Shared ReadOnly Property BlankCellValue() As Object
            Get
                ' Evaluate and MeetsCriteria test this sentinel by reference with Is, so only this
                ' exact object acts as the Blanks test.
                Return BlanksClass.Value
            End Get
        End Property

        Public Shared ReadOnly Property NonBlankCellValue() As Object
            Get
                ' Like BlankCellValue, recognized only by reference; used as the compare value it
                ' turns Equals into a not-blank test.
                Return NonBlanksClass.Value
            End Get
        End Property

        #End Region ' Public Properties

        #Region "Internal Methods"

        ' Used from outside for the column header filter selection list.
        '
        Friend Shared Function GetFilterComparisonOperator(ByVal operatorValue As Object) As FilterComparisionOperator
            ' Any value that is not a FilterComparisionOperator is treated as Custom.
            Return If(TypeOf operatorValue Is FilterComparisionOperator, DirectCast(operatorValue, FilterComparisionOperator), FilterComparisionOperator.Custom)
        End Function

        Friend Overloads Sub ToString(ByVal sb As StringBuilder, ByVal includeColumnName As Boolean)

            Dim column As UltraGridColumn = Me.Column
            ' Formats with this condition's own column, operator and compare value through the
            ' shared overload.
            ToString(column, sb, includeColumnName, Me.ComparisionOperator, Me.CompareValue)
        End Sub

        ''' <summary>
        ''' Appends comparison details to a string builder using the specified comparison operator and compare value.
        ''' </summary>
        ''' <param name="column">The column.</param>
        ''' <param name="sb">The string builder.</param>
        ''' <param name="includeColumnName">Flag specifying if column name has to be appened.</param>
        ''' <param name="comparisonOperator">The comparison operator.</param>
        ''' <param name="compareValue">The compare value.</param>
        Friend Overloads Shared Sub ToString(ByVal column As UltraGridColumn, ByVal sb As StringBuilder, ByVal includeColumnName As Boolean, _
            ByVal comparisonOperator As Object, ByVal compareValue As Object)

            ' The column name is dropped when there is no column, whatever the caller asked.
            includeColumnName = includeColumnName AndAlso Not (column Is Nothing)

            Dim val As String

            ' Nothing, DBNull.Value and the DBNullClass marker all print as the DBNullClass text,
            ' and the EmptyStringClass marker prints as empty quotes.
            If compareValue Is Nothing OrElse _
                System.DBNull.Value Is compareValue OrElse _
                TypeOf compareValue Is DBNullClass Then

                val = DBNullClass.Value.ToString()

            ElseIf TypeOf compareValue Is EmptyStringClass Then

                val = String.Empty

            Else
                val = compareValue.ToString()
            End If

            ' The operator name of custom filters comes from the layout's
            ' GetFilterComparisonOperatorName.
            ' 
            Dim operatorName As String = GetOperatorName(column, GetFilterComparisonOperator(comparisonOperator))

            ' Output has the form: optional column text and a space, the operator name and a
            ' space, then the value in single quotes; Equals with 10 gives the Equals name
            ' followed by '10'.
            If includeColumnName Then
                sb.Append(ColumnValueListDataValue.ToString(column)).Append(" "c)
            End If

            sb.Append(operatorName).Append(" "c)

            sb.Append("'"c).Append(val).Append("'"c)
        End Sub

        #End Region ' Internal Methods

        #Region "Base Class Overrides"

        Public Overrides Function ToString() As String
            Dim sb As StringBuilder = New StringBuilder()
            ' Includes the column name when the condition has a column.
            Me.ToString(sb, True)
            Return sb.ToString()
        End Function ' ToString

        #End Region ' Base Class Overrides

        #Region "ISerializable Implementation"

        ' Implemented ISerializable so that object references in the row data
        ' are not serialized and deserialized multiple times.
        ' 
        Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
            ' Serialize the Tag property.
            ' 
            Me.SerializeTag(info)

            ' Only operator, compare value and Tag are written, and these names must match the
            ' cases of the deserialization constructor.
            Utils.SerializeProperty(info, "ComparisionOperator", Me.ComparisionOperator)
            Utils.SerializeObjectProperty(info, "CompareValue", Me.CompareValue)

        End Sub ' ISerializable.GetObjectData

        #End Region

        #Region "Private Properties"

        Private ReadOnly Property ParentCollection() As FilterConditionsCollection
            Get
                Return Me._parentCollection
            End Get
        End Property

        #End Region ' Private Properties

        #Region "Comparison Helpers"

        Friend Sub InitializeFrom(ByVal source As FilterCondition)
            ' Tag is copied only when the source has one to serialize, so an unset source Tag
            ' leaves this Tag unchanged.
            If source.ShouldSerializeTag() Then
                Me.tagValue = source.tagValue
            End If

            Me._comparisionOperator = source._comparisionOperator
            Me._compareValue = source._compareValue
            ' The regex cache is cleared so a Match with the copied pattern compiles afresh.
            Me.cachedRegex = Nothing
            Me.cachedRegexPattern = Nothing
        End Sub

        Private Function CompareValues(ByVal val1 As Object, ByVal val2 As Object) As Integer
            ' Ordering goes to the rows sort comparer with the column's case setting; the same
            ' comparison drives Equals, the ordering operators and InternalEquals.
            Return RowsCollection.RowsSortComparer.DefaultCompare(val1, val2, False, Me.IsCaseInsensitive)
        End Function

        Private ReadOnly Property IsCaseInsensitive() As Boolean
            Get
                Dim column As UltraGridColumn = Me.Column
                ' Case-insensitive when there is no column; otherwise only when the column's
                ' resolved comparison type is CaseInsensitive.
                Return column Is Nothing OrElse FilterComparisonType.CaseInsensitive = column.FilterComparisonTypeResolved
            End Get
        End Property

        Private Function ConvertToString(ByVal val As Object) As String
            Return Me.ConvertToString(val, False)
        End Function

        Private Function ConvertToString(ByVal val As Object, ByVal convertToLower As Boolean) As String
            Dim text As String = If(val IsNot Nothing, val.ToString(), Nothing)

            If convertToLower AndAlso text IsNot Nothing Then
                ' Lower-casing uses the current culture; EndsWith and Contains depend on it for
                ' case-insensitive matching, since they call String.EndsWith and IndexOf without a
                ' case option.
                text = text.ToLower(CultureInfo.CurrentCulture)
            End If

            Return text
        End Function

        Private Function Evaluate(ByVal val1 As Object, ByVal val2 As Object) As Boolean
            Return Me.Evaluate(Me.ComparisionOperator, val1, val2)
        End Function

        Private Function Evaluate(ByVal comparisonOperator As FilterComparisionOperator, ByVal val1 As Object, ByVal val2 As Object) As Boolean
            ' An operator with no case in the Select, such as Custom, leaves the result True.
            Dim result As Boolean = True

            Select Case comparisonOperator
                Case FilterComparisionOperator.Equals
                    ' Blank means Nothing, DBNull or a zero-length String; a cell holding ""
                    ' matches Blanks and fails NonBlanks, while one holding a single space counts
                    ' as non-blank.
                    If BlankCellValue Is val2 OrElse NonBlankCellValue Is val2 Then
                        Dim isBlank As Boolean = val1 Is Nothing OrElse _
                            System.DBNull.Value Is val1 OrElse _
                            (TypeOf val1 Is String AndAlso 0 = DirectCast(val1, String).Length)
                        result = If(BlankCellValue Is val2, isBlank, Not isBlank)
                    Else
                        ' Two Nothing values are equal without calling the comparer; in every
                        ' other case equality means a compare result of 0.
                        result = (val1 Is Nothing AndAlso val2 Is Nothing) OrElse 0 = Me.CompareValues(val1, val2)
                    End If

                Case FilterComparisionOperator.GreaterThan
                    ' The ordering operators read the sign of the comparer: for val1 = 3 and val2
                    ' = 5 the result is negative, so LessThan is True and GreaterThanOrEqualTo is
                    ' False.
                    result = Me.CompareValues(val1, val2) > 0

                Case FilterComparisionOperator.GreaterThanOrEqualTo
                    result = Me.CompareValues(val1, val2) >= 0

                Case FilterComparisionOperator.LessThan
                    result = Me.CompareValues(val1, val2) < 0

                Case FilterComparisionOperator.LessThanOrEqualTo
                    result = Me.CompareValues(val1, val2) <= 0

                Case FilterComparisionOperator.Like
                    Dim likeText As String = Me.ConvertToString(val1)
                    Dim likePattern As String = Me.ConvertToString(val2)
                    Try
                        ' Uses Visual Basic Like syntax; Text compare ignores case and Binary
                        ' respects it. Nothing on either side gives False, and any exception from
                        ' the pattern makes the row fail instead of propagating.
                        result = likeText IsNot Nothing AndAlso _
                            likePattern IsNot Nothing AndAlso _
                            Microsoft.VisualBasic.CompilerServices.StringType.StrLike(likeText, likePattern, If(Me.IsCaseInsensitive, CompareMethod.Text, CompareMethod.Binary))
                    Catch
                        result = False
                    End Try

                Case FilterComparisionOperator.Match
                    result = False
                    If val1 IsNot Nothing AndAlso val2 IsNot Nothing Then
                        ' A Regex object as compare value is used as is, with its own options;
                        ' only string patterns get ExplicitCapture and, when case-insensitive,
                        ' IgnoreCase.
                        Dim expression As Regex = TryCast(val2, Regex)

                        If expression Is Nothing Then
                            Dim pattern As String = Me.ConvertToString(val2)

                            If pattern IsNot Nothing Then
                                Dim options As RegexOptions = RegexOptions.ExplicitCapture

                                If Me.IsCaseInsensitive Then
                                    options = options Or RegexOptions.IgnoreCase
                                End If

                                ' A cache hit needs both the same pattern text and the same
                                ' options, so a change to the column's case setting rebuilds the
                                ' Regex.
                                If Me.cachedRegex IsNot Nothing AndAlso _
                                    Me.cachedRegexPattern = pattern AndAlso _
                                    Me.cachedRegexOptions = options Then
                                    expression = Me.cachedRegex
                                Else
                                    ' New Regex throws ArgumentException for an invalid pattern,
                                    ' and this case has no Try, unlike Like.
                                    expression = New Regex(pattern, options)
                                    Me.cachedRegex = expression
                                    Me.cachedRegexPattern = pattern
                                    Me.cachedRegexOptions = options
                                End If
                            End If
                        End If

                        If expression IsNot Nothing Then
                            Dim matchText As String = Me.ConvertToString(val1)
                            result = matchText IsNot Nothing AndAlso expression.IsMatch(matchText)
                        End If
                    End If

                Case FilterComparisionOperator.NotEquals
                    ' Each negated operator is the exact inverse of its positive form, so inputs
                    ' that make the positive form False make the negated one True; a Nothing cell
                    ' value fails Contains and therefore passes DoesNotContain.
                    result = Not Me.Evaluate(FilterComparisionOperator.Equals, val1, val2)

                Case FilterComparisionOperator.NotLike
                    result = Not Me.Evaluate(FilterComparisionOperator.Like, val1, val2)

                Case FilterComparisionOperator.DoesNotMatch
                    result = Not Me.Evaluate(FilterComparisionOperator.Match, val1, val2)

                Case FilterComparisionOperator.StartsWith
                    result = False
                    Dim startText As String = Me.ConvertToString(val1)
                    Dim startValue As String = Me.ConvertToString(val2)

                    ' Text shorter than the prefix fails at once ("ab" never starts with "abc");
                    ' otherwise String.Compare uses the current culture and the column's case
                    ' setting.
                    If startText IsNot Nothing AndAlso startValue IsNot Nothing AndAlso startText.Length >= startValue.Length Then
                        result = 0 = String.Compare(startText, 0, startValue, 0, startValue.Length, Me.IsCaseInsensitive, CultureInfo.CurrentCulture)
                    End If

                Case FilterComparisionOperator.DoesNotStartWith
                    result = Not Me.Evaluate(FilterComparisionOperator.StartsWith, val1, val2)

                Case FilterComparisionOperator.EndsWith
                    Dim endIgnoreCase As Boolean = Me.IsCaseInsensitive
                    Dim endText As String = Me.ConvertToString(val1, endIgnoreCase)
                    Dim endValue As String = Me.ConvertToString(val2, endIgnoreCase)
                    ' Both sides are lower-cased first when case-insensitive, so "Report.PDF" ends
                    ' with ".pdf".
                    result = endText IsNot Nothing AndAlso endValue IsNot Nothing AndAlso endText.EndsWith(endValue)

                Case FilterComparisionOperator.DoesNotEndWith
                    result = Not Me.Evaluate(FilterComparisionOperator.EndsWith, val1, val2)

                Case FilterComparisionOperator.Contains
                    Dim containsIgnoreCase As Boolean = Me.IsCaseInsensitive
                    Dim containsText As String = Me.ConvertToString(val1, containsIgnoreCase)
                    Dim containsValue As String = Me.ConvertToString(val2, containsIgnoreCase)
                    ' IndexOf of an empty string is 0, so an empty compare value matches every
                    ' text that is not Nothing.
                    result = containsText IsNot Nothing AndAlso containsValue IsNot Nothing AndAlso Not (containsText.IndexOf(containsValue) < 0)

                Case FilterComparisionOperator.DoesNotContain
                    result = Not Me.Evaluate(FilterComparisionOperator.Contains, val1, val2)
            End Select

            Return result
        End Function

        #End Region ' Comparison Helpers

        #Region "Other Internal Methods"

        Friend Sub Initialize(ByVal parentCollection As FilterConditionsCollection)
            ' Binds the condition to a collection and overwrites _column with that collection's
            ' column, or Nothing, so a column given to the public constructor does not survive
            ' being added.
            Me._parentCollection = parentCollection

            ' ----------------------------------------------------------------------------
            Me._column = If((Not Me._parentCollection Is Nothing), Me._parentCollection.Column, Nothing)
            ' ----------------------------------------------------------------------------
        End Sub

        ' Makes sure the compare value is a valid pattern for the Like and Match operators.
        ' 
        Friend Shared Sub ValidateSearchPattern(ByVal comparisonOperator As FilterComparisionOperator, ByVal compareValue As Object)
            ' Only Like and Match are checked; every other operator accepts any compare value.
            Select Case comparisonOperator
                Case FilterComparisionOperator.Like
                    ' If the compare value is not a valid pattern this throws an exception.
                    ' The test string is arbitrary, however it can not be an empty string.
                    '
                    Try
                        ' The match result is discarded; only whether StrLike throws matters.
                        Microsoft.VisualBasic.CompilerServices.StringType.StrLike("testString", compareValue.ToString(), CompareMethod.Text)
                    Catch
                        Throw New ArgumentException(SR.GetString("RowFilterPatternException", compareValue.ToString()))
                    End Try

                Case FilterComparisionOperator.Match
                    ' If the compare value is not a valid regular expression this throws an exception.
                    '
                    Try
                        Dim p As String = compareValue.ToString()
                        ' Compiles with default options only to test the syntax; the Regex is
                        ' thrown away, and Evaluate builds its own with the case options.
                        Dim reg As Regex = New Regex(p)
                    Catch
                        Throw New ArgumentException(SR.GetString("RowFilterRegexException", compareValue.ToString()))
                    End Try
            End Select
        End Sub

        ' Compares two FilterCondition objects without the object reference
        ' comparison of System.Object.Equals.
        '
        Friend Function InternalEquals(ByVal fc As FilterCondition) As Boolean
            ' Equality ignores Tag and uses the same comparer as Evaluate, so under a
            ' case-insensitive column the compare values "abc" and "ABC" count as equal.
            If Me.ComparisionOperator <> fc.ComparisionOperator Then
                Return False
            End If

            ' Also take into account the compare value.
            '
            If Me.CompareValues(Me.CompareValue, fc.CompareValue) <> 0 Then
                Return False
            End If

            ' The Tag property is not compared.
            '
            Return True
        End Function

        Private Shared Function GetOperatorName(ByVal column As UltraGridColumn, ByVal filterOperator As FilterComparisionOperator) As String
            ' Eight operators have fixed resource names; any other one is named by the layout when
            ' the column has one, and otherwise by the enum member's name.
            Select Case filterOperator
                Case FilterComparisionOperator.Equals
                    Return SR.GetString("RowFilterDropDown_Operator_Equals")
                Case FilterComparisionOperator.GreaterThan
                    Return SR.GetString("RowFilterDropDown_Operator_GreaterThan")
                Case FilterComparisionOperator.GreaterThanOrEqualTo
                    Return SR.GetString("RowFilterDropDown_Operator_GreaterThanOrEqualTo")
                Case FilterComparisionOperator.LessThan
                    Return SR.GetString("RowFilterDropDown_Operator_LessThan")
                Case FilterComparisionOperator.LessThanOrEqualTo
                    Return SR.GetString("RowFilterDropDown_Operator_LessThanOrEqualTo")
                Case FilterComparisionOperator.Like
                    Return SR.GetString("RowFilterDropDown_Operator_Like")
                Case FilterComparisionOperator.Match
                    Return SR.GetString("RowFilterDropDown_Operator_Match")
                Case FilterComparisionOperator.NotEquals
                    Return SR.GetString("RowFilterDropDown_Operator_NotEquals")
                Case Else
                    Return If((column IsNot Nothing AndAlso column.Layout IsNot Nothing), column.Layout.GetFilterComparisonOperatorName(filterOperator), filterOperator.ToString())
            End Select
        End Function

        #End Region ' Other Internal Methods

    End Class ' FilterCondition

    #End Region ' FilterCondition Class

    #Region "FilterConditionsCollection"

    ''' <summary>
    ''' A collection containing <see cref="FilterCondition"/> objects.
    ''' </summary>
    ''' <seealso cref="FilterCondition"></seealso>
    <Serializable()> _
    Public Class FilterConditionsCollection
        Inherits SubObjectsCollectionBase
        Implements ISerializable

        #Region "Private Members"

        ''' <summary>
        ''' The owning ColumnFilter; Column is read through it. After the deserialization
        ''' constructor it is Nothing.
        ''' </summary>
        Private _columnFilter As ColumnFilter = Nothing

        #End Region ' Private Members

        #Region "Constructor"

        Friend Sub New(ByVal columnFilter As ColumnFilter)
            If (columnFilter Is Nothing) Then
                Throw New System.ArgumentNullException(SR.GetString("LE_ArgumentNullException_130"), SR.GetString("LE_ArgumentNullException_329"))
            End If

            Me._columnFilter = columnFilter
        End Sub

        ' Deserialization constructor
        '
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            Dim enumerator As SerializationInfoEnumerator = info.GetEnumerator()
            Dim entry As SerializationEntry

            Do While (enumerator.MoveNext())
                entry = enumerator.Current
                ' Entries are recognized by object type, not by name: any entry holding a
                ' FilterCondition or a subclass becomes a condition, and only the other entries
                ' are checked for the Tag name.
                If entry.ObjectType Is GetType(FilterCondition) OrElse entry.ObjectType.IsSubclassOf(GetType(FilterCondition)) Then
                    Dim fc As FilterCondition = CType(Utils.DeserializeProperty(entry, GetType(FilterCondition), Nothing), FilterCondition)
                    If fc IsNot Nothing Then
                        ' Only InternalAdd runs here, so no Initialize call, no change handler and
                        ' no Add notification happens for deserialized conditions.
                        Me.InternalAdd(fc)
                    End If
                Else
                    Select Case entry.Name
                        Case TagSerializationName
                            Me.DeserializeTag(entry)
                    End Select
                End If
            Loop
        End Sub

        #End Region ' Constructors

        #Region "Private/Internal Properties"

        Friend ReadOnly Property ColumnFilter() As ColumnFilter
            Get
                Return Me._columnFilter
            End Get
        End Property

        Friend ReadOnly Property Column() As UltraGridColumn
            Get
                Return Me.ColumnFilter.Column
            End Get
        End Property

        #End Region ' Private/Internal Properties

        #Region "Public Properties"

        Protected Overrides ReadOnly Property InitialCapacity() As Integer
            Get
                ' Starts with room for two conditions.
                Return 2
            End Get
        End Property

        Public Overrides ReadOnly Property IsReadOnly() As Boolean
            Get
                ' Reports read-only, yet the typed Add, Remove and Clear methods of this class
                ' still change its contents.
                Return True
            End Get
        End Property

        #End Region ' Public Properties

        #Region "Base Class Overrides"

        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
            ' Any property change on a member condition is reported upward as one FilterConditions
            ' change; propChange is not passed along in this call.
            Me.NotifyPropChange(PropertyIds.FilterConditions)
        End Sub

        #End Region ' Base Class Overrides

        #Region "ISerializable Implementation"

        Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData

            ' Serialize the Tag property.
            '
            Me.SerializeTag(info)

            ' Serialize the filter conditions.
            ' 
            For i As Integer = 0 To Me.Count - 1
                ' Each condition is stored under its index as the entry name; the deserialization
                ' constructor ignores these names and picks conditions out by type.
                Utils.SerializeProperty(info, i.ToString(), Me(i))
            Next

        End Sub ' GetObjectData

        #End Region ' ISerializable Implementation

        #Region "Internal Methods"

        Friend Sub InitializeFrom(ByVal source As FilterConditionsCollection)
            If source.ShouldSerializeTag() Then
                Me.tagValue = source.tagValue
            End If

            ' Clears first, then adds clones, so the two collections never share condition
            ' objects; Add binds each clone to this collection.
            Me.Clear()

            For i As Integer = 0 To source.Count - 1
                Me.Add(DirectCast(source(i).Clone(), FilterCondition))
            Next
        End Sub

        #End Region ' Internal Methods

        #Region "Public Methods"

        Public Sub Add(ByVal filterCondition As FilterCondition)
            ' Initialize rebinds the condition to this collection and its column before it is
            ' stored, replacing any column or collection it had.
            filterCondition.Initialize(Me)
            Me.InternalAdd(filterCondition)
            Me.FilterConditionAdded(filterCondition)
        End Sub

        Public Function Add(ByVal comparisionOperator As FilterComparisionOperator, ByVal compareValue As Object) As FilterCondition
            ' The constructor already calls Initialize, so only storage and notification remain.
            Dim filterCondition As FilterCondition = New FilterCondition(Me, comparisionOperator, compareValue)
            Me.InternalAdd(filterCondition)
            Me.FilterConditionAdded(filterCondition)
            Return filterCondition
        End Function

        Private Sub FilterConditionAdded(ByVal filterCondition As FilterCondition)
            ' This handler is what lets OnSubObjectPropChanged pass the condition's changes
            ' upward, and Clear and Remove detach it again.
            AddHandler filterCondition.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            Me.NotifyPropChange(PropertyIds.Add)
        End Sub

        Public Sub Clear()
            ' An empty collection returns early and raises no Clear notification.
            If Me.Count <= 0 Then
                Return
            End If

            For i As Integer = 0 To Me.Count - 1
                Dim filterCondition As FilterCondition = Me(i)
                RemoveHandler filterCondition.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            Next

            ' Handlers are removed from every member before the storage is cleared, so cleared
            ' conditions no longer report into this collection.
            Me.InternalClear()

            Me.NotifyPropChange(PropertyIds.Clear)
        End Sub

        Public Sub RemoveAt(ByVal index As Integer)
            ' Resolves the index to its condition first, then removes by reference so the handler
            ' is detached.
            Me.Remove(Me(index))
        End Sub

        Public Sub Remove(ByVal filterCondition As FilterCondition)
            ' The handler is detached only for a member; InternalRemove and the Remove
            ' notification run in either case.
            If Me.Contains(filterCondition) Then
                RemoveHandler filterCondition.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            Me.InternalRemove(filterCondition)
            Me.NotifyPropChange(PropertyIds.Remove)
        End Sub

        Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As FilterCondition
            Get
                ' The DirectCast relies on every stored item being a FilterCondition, which holds
                ' for all the adds made by this class.
                Return DirectCast(MyBase.GetItem(index), FilterCondition)
            End Get
        End Property

        ' CopyTo is needed by clients like VBScript.
        '
        Public Overloads Sub CopyTo(ByVal array As FilterCondition(), ByVal index As Integer)
            MyBase.CopyTo(array, index)
        End Sub

        #End Region ' Public Methods

    End Class ' FilterConditionsCollection

    #End Region ' FilterConditionsCollection

End Namespace
