' Lets a grid column copy its settings from another column or clone itself, choose the embeddable
' editor used for its cells, and act as an item in the row-layout engine. Editor reads follow a
' fixed order: an explicitly assigned editor, then a cached editor, then the editor of an attached
' editor control, then a default picked from style, formula, value list, mask and data type.
' DirtyDefaultEditor invalidates that cache through a dirty flag and version counters whenever the
' editor, the editor control or the copied settings change. An editor control can be held by
' reference or by a name that is looked up once on the grid's form. The layout members read the
' column's RowLayoutColumnInfo, created on first use, and shrink or shift the cell by the label
' span when labels share the layout area with cells. Cell display style is resolved from the cell,
' the column, the band override and the layout override in turn, and the column-level result is
' cached per layout version.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.CalcEngine
Imports Infragistics.Win.Layout

Namespace Infragistics.Win.UltraWinGrid
    Partial Public Class UltraGridColumn
        Inherits KeyedSubObjectBase
        Implements System.Runtime.Serialization.ISerializable, IValueListsCollectionProvider, ILayoutItem, IGridBagConstraint, IEditType, IFormulaProvider

#Region "Infragistics Internal Methods"

#Region "Private/Friend Code"

        ''' <summary>
        ''' Copies a source column's settings into this column. CopyState moves the scalar settings
        ''' first; this method then restores the bound state where needed and copies width, format,
        ''' formula, appearances, header, value list, mask, editor, constraint and row-layout info.
        ''' propCat is passed on to the header copy, and here it gates only the value-list copy.
        ''' Editor caches are invalidated at the end so the copied editor settings are used on the
        ''' next read.
        ''' </summary>
        Friend Sub InitializeFrom(ByVal source As UltraGridColumn, ByVal propCat As PropertyCategories)
            ' Save the data type so it can be restored after the state has been copied.
            '
            Dim dt As Type = Me._dataType

            ' Both flags are captured before CopyState because CopyState overwrites _bound and
            ' _cachedIsChaptered from the source. The display, print and export branch below and
            ' the data-type restore both depend on these saved values.
            Dim tmpBound As Boolean = Me._bound
            Dim tmpCachedIsChaptered As Boolean = Me._cachedIsChaptered
            Me.CopyState(source)

            ' When we are cloning the columns into summary rows or print or export 
            ' columns in display layout, don't copy the bound state.
            '
            If Not Nothing Is Me.Band AndAlso Not Nothing Is Me.Band.Layout Then
                ' In these three layout kinds the column keeps its own bound and chaptered flags.
                ' In any other layout, or with no band or layout, the source's flags set by
                ' CopyState stay.
                If Me.Band.Layout.IsDisplayLayout OrElse Me.Band.Layout.IsPrintLayout OrElse Me.Band.Layout.IsExportLayout Then
                    Me._bound = tmpBound
                    Me._cachedIsChaptered = tmpCachedIsChaptered
                End If
            End If

            ' Copying the state overwrites the data type. If the column was bound,
            ' restore its own data type.
            '
            If tmpBound Then
                ' tmpBound holds the flag from before the copy, so the data type is restored even
                ' when the source column was unbound.
                Me._dataType = dt
            End If


            ' The stored width is read from the source field rather than from the Width property,
            ' together with the HasWidthSet flag.
            Me._hasWidthSet = source.HasWidthSet
            Me._width = source._width

            ' Always copy the relative origin.
            Me._relativeOrigin = source.RelativeOrigin
            ' Format is assigned through its property, while formatInfo below is assigned straight
            ' to the field.
            Me.Format = source._format

            ' Copy the formatInfo too.
            '
            Me._formatInfo = source.formatInfo

            ' Copy the Formula property.
            '
            Me.Formula = source.Formula
            Me._formulaErrorValue = source.formulaErrorValue

            ' synchronizedWidth is cleared rather than copied, so none of the source's value for
            ' it carries over.
            Me.synchronizedWidth = 0

            ' Copy the appearances.
            '
            If Not source._cellAppearanceHolder Is Nothing AndAlso source._cellAppearanceHolder.HasAppearance Then
                ' The CellAppearance property is read before the holder field is dereferenced
                ' without a null check. Each block below follows the same pattern: copy the
                ' source's appearance when it has one, otherwise reset this column's appearance if
                ' it has one, and leave both alone when neither has one.
                Dim app As AppearanceBase = Me.CellAppearance
                Me._cellAppearanceHolder.InitializeFrom(source._cellAppearanceHolder)
            ElseIf Not Me._cellAppearanceHolder Is Nothing AndAlso Me._cellAppearanceHolder.HasAppearance Then
                Me._cellAppearanceHolder.Reset()
            End If

            If Not source._cellButtonAppearanceHolder Is Nothing AndAlso source._cellButtonAppearanceHolder.HasAppearance Then
                Dim app As AppearanceBase = Me.CellButtonAppearance
                Me._cellButtonAppearanceHolder.InitializeFrom(source._cellButtonAppearanceHolder)
            ElseIf Not Me._cellButtonAppearanceHolder Is Nothing AndAlso Me._cellButtonAppearanceHolder.HasAppearance Then
                Me._cellButtonAppearanceHolder.Reset()
            End If

            If Not source._maskLiteralsAppearanceHolder Is Nothing AndAlso source._maskLiteralsAppearanceHolder.HasAppearance Then
                Dim app As AppearanceBase = Me.MaskLiteralsAppearance
                Me._maskLiteralsAppearanceHolder.InitializeFrom(source._maskLiteralsAppearanceHolder)
            ElseIf Not Me._maskLiteralsAppearanceHolder Is Nothing AndAlso Me._maskLiteralsAppearanceHolder.HasAppearance Then
                Me._maskLiteralsAppearanceHolder.Reset()
            End If

            If Not source._formulaErrorAppearanceHolder Is Nothing AndAlso source._formulaErrorAppearanceHolder.HasAppearance Then
                Dim app As AppearanceBase = Me.FormulaErrorAppearance
                Me._formulaErrorAppearanceHolder.InitializeFrom(source._formulaErrorAppearanceHolder)
            ElseIf Not Me._formulaErrorAppearanceHolder Is Nothing AndAlso Me._formulaErrorAppearanceHolder.HasAppearance Then
                Me._formulaErrorAppearanceHolder.Reset()
            End If

            If Not source._mergedCellAppearanceHolder Is Nothing AndAlso source._mergedCellAppearanceHolder.HasAppearance Then
                Dim app As AppearanceBase = Me.MergedCellAppearance
                Me._mergedCellAppearanceHolder.InitializeFrom(source._mergedCellAppearanceHolder)
            ElseIf Not Me._mergedCellAppearanceHolder Is Nothing AndAlso Me._mergedCellAppearanceHolder.HasAppearance Then
                Me._mergedCellAppearanceHolder.Reset()
            End If

            If Not source._filterCellAppearanceHolder Is Nothing AndAlso source._filterCellAppearanceHolder.HasAppearance Then
                Dim app As AppearanceBase = Me.FilterCellAppearance
                Me._filterCellAppearanceHolder.InitializeFrom(source._filterCellAppearanceHolder)
            ElseIf Not Me._filterCellAppearanceHolder Is Nothing AndAlso Me._filterCellAppearanceHolder.HasAppearance Then
                Me._filterCellAppearanceHolder.Reset()
            End If
            If Not source._filterOperatorAppearanceHolder Is Nothing AndAlso source._filterOperatorAppearanceHolder.HasAppearance Then
                Dim app As AppearanceBase = Me.FilterOperatorAppearance
                Me._filterOperatorAppearanceHolder.InitializeFrom(source._filterOperatorAppearanceHolder)
            ElseIf Not Me._filterOperatorAppearanceHolder Is Nothing AndAlso Me._filterOperatorAppearanceHolder.HasAppearance Then
                Me._filterOperatorAppearanceHolder.Reset()
            End If

            ' The header copy receives propCat, so which header settings move depends on the
            ' requested categories.
            Me.Header.InitializeFrom(source.Header, propCat)


            ' The value list is touched only when propCat includes the ValueLists flag. Without
            ' that flag this column keeps whatever value list it already had.
            If (propCat And PropertyCategories.ValueLists) <> 0 Then
                ' When the source has no resolved list, only its pending id and control name are
                ' copied and the list object is cleared, so this column carries the same
                ' unresolved reference.
                If source.ValueList Is Nothing Then
                    _valueListId = source._valueListId
                    _valueListControlName = source._valueListControlName
                    Me.ValueList = Nothing
                ElseIf TypeOf source.ValueList Is UltraDropDown Then
                    ' Drop-down and combo controls are shared by reference and are never cloned.
                    Me.ValueList = source.ValueList
                ElseIf TypeOf source.ValueList Is UltraCombo Then
                    Me.ValueList = source.ValueList
                ElseIf TypeOf source.ValueList Is ValueList Then
                    ' A plain ValueList is cloned when its InternalID is 0, when this column has
                    ' no band or layout, or when the layout's ValueLists collection does not
                    ' contain it. Otherwise both columns share the same instance.
                    Dim vl As ValueList = DirectCast(source.ValueList, ValueList)

                    ' If the source vl has an id and is part of a layout then clone by reference.
                    '
                    If vl.InternalID = 0 OrElse Me._band Is Nothing OrElse Me._band.Layout Is Nothing OrElse Not Me._band.Layout.ValueLists.Contains(vl) Then
                        Try
                            ' The copy is made by serializing and deserializing the list with the
                            ' grid's Binder, which gives this column its own instance.
                            Me.ValueList = DirectCast(DisposableObject.CloneSerializableObject(vl, New Infragistics.Win.UltraWinGrid.Serialization.Binder()), ValueList)
                        Catch
                            ' If the serialization clone throws, the column falls back to sharing
                            ' the source's list.
                            Me.ValueList = vl
                        End Try
                    Else
                        Me.ValueList = vl
                    End If
                End If
            End If

            ' The mask string is taken from the source's MaskInput and the cached parsed mask is
            ' cleared next. The next use of the mask is then parsed from the new string rather
            ' than taken from a stale parse.
            Me._maskInputString = source.MaskInput
            Me.ClearCachedParsedMask()

            ' Tag is copied only when the source would serialize it; otherwise this column's
            ' existing tag is left as it was.
            If source.ShouldSerializeTag() Then
                Me.tagValue = source.Tag
            End If

            ' Copy the embeddable editor
            '
            Me._embeddableEditor = source._embeddableEditor

            ' Copy the editor control reference
            '
            Me.InternalSetEditorControl(source._editorControl)

            ' Copy the editor control name
            '
            Me._editorControlName = source._editorControlName

            Me._defaultAddRowCellValue = source._defaultAddRowCellValue

            Me._useEditorMaskSettings = source.useEditorMaskSettings

            ' Copy the constraint object
            '
            Me.Constraint.InitializeFrom(source.Constraint, False)

            Me.xsdSuppliedConstraints = source.xsdSuppliedConstraints

            ' Force a rebuild of the defaultEditor in the column
            '
            Me._defaultEditorDirtyFlag = True

            ' Bump the editor version so that cached editors get verified again.
            '
            Me.verifyEditorVersionNumber += 1

            ' Row-layout info is copied into this column's own instance, which the
            ' RowLayoutColumnInfo getter creates on demand. When the source has none, an existing
            ' instance here is reset rather than discarded.
            If Not source._rowLayoutColumnInfo Is Nothing Then
                Me.RowLayoutColumnInfo.InitializeFrom(source._rowLayoutColumnInfo)
            ElseIf Not Me._rowLayoutColumnInfo Is Nothing Then
                Me._rowLayoutColumnInfo.Reset()
            End If
        End Sub

#End Region 'Private/Friend Code

#End Region 'Infragistics Internal Methods

#Region "Private/Internal Code - Clone and Initialize column"

        ''' <summary>
        ''' Makes a shallow copy of this column that remembers its origin. A column that already
        ''' holds clone data is itself a clone, and cloning it throws. MemberwiseClone shares every
        ''' reference field with the original, so the fields that must belong to the new column are
        ''' replaced next.
        ''' </summary>
        Friend Function Clone() As Object
            If Not Me._cloneData Is Nothing Then
                Throw New InvalidOperationException(SR.GetString("LE_InvalidOperationException_101"))
            End If

            ' Use the MemberwiseClone method which performs a shallow copy.
            '
            Dim newColumn As UltraGridColumn = CType(Me.MemberwiseClone(), UltraGridColumn)
            ' Cleared so that the EditorOwnerInfo getter builds a new owner info tied to the
            ' clone, instead of sharing the one built for the original column.
            newColumn._editorOwnerInfo = Nothing

            ' The header gets its own copy and is pointed at the new column; a shared header would
            ' still refer to the original column.
            newColumn._header = Me.Header.Clone()
            newColumn._header.InitColumn(newColumn)

            ' The clone data snapshots the original's width, visible position, group and level at
            ' cloning time. Its presence is also what makes a later Clone call on the copy throw.
            newColumn._cloneData = New ColumnCloneData()
            newColumn.CloneData.clonedFromCol = Me
            newColumn.CloneData.width = Me.Width
            newColumn.CloneData.visiblePosition = Me.Header.VisiblePosition
            newColumn.CloneData.group = Me.Group
            newColumn.CloneData.level = Me.Level

            Return newColumn
        End Function


        ''' <summary>
        ''' Copies scalar settings from the source, mostly by direct field assignment, which
        ''' bypasses any logic in the property setters. CharacterCasing and LockedWidth go through
        ''' their properties, and Level raises its own notification only when it changes. It also
        ''' overwrites _bound and _cachedIsChaptered, which InitializeFrom saves beforehand.
        ''' </summary>
        Private Sub CopyState(ByVal source As UltraGridColumn)
            Me.minWidth = source.minWidth
            Me._maxWidth = source._maxWidth

            ' Notify when the level changes.
            '
            If (Me._level <> source.Level) Then
                Me._level = source.Level
                Me.NotifyPropChange(PropertyIds.Level)
            End If
            Me._colSpan = source.ColSpan

            Me._promptChar = source.PromptChar
            Me._padChar = source.PadChar

            ' The data type set here may be replaced again by InitializeFrom when this column was
            ' bound before the copy.
            Me._dataType = source.DataType


            Me._style = source.Style
            Me._autoSizeEdit = source.AutoSizeEdit

            Me._activation = source.CellActivation
            Me.CharacterCasing = source.CharacterCasing

            Me._maskClipMode = source.MaskClipMode
            Me._maskDataMode = source.MaskDataMode
            Me._maskDisplayMode = source.MaskDisplayMode

            Me._nullable = source.Nullable

            ' Copy the sort indicator without resorting the rows.
            '
            Me.InternalSetSortIndicator(source.SortIndicator)

            Me._tabStop = source.TabStop
            Me._cellMultiLine = source.CellMultiLine
            Me._buttonDisplayStyle = source.ButtonDisplayStyle
            Me._autoEdit = source.AutoEdit

            Me._proportionalResize = source.ProportionalResize

            Me._hidden = source._hidden

            Me._hiddenWhenGroupBy = source.HiddenWhenGroupBy
            Me.LockedWidth = source.LockedWidth

            Me._vertScrollBar = source.VertScrollBar

            ' Both flags are taken from the source here; InitializeFrom decides afterwards whether
            ' to restore this column's own values.
            Me._bound = source.IsBound
            Me._cachedIsChaptered = source._cachedIsChaptered


            ' The group-by hierarchy version is bumped only when the group-by flag actually
            ' differs and the column belongs to a band. The bump happens before the flag is
            ' changed on the next line.
            If Me._isGroupByColumn <> source._isGroupByColumn AndAlso Not Me.Band Is Nothing Then
                ' Bump the group-by versions of all the bands.
                '
                Me.BumpGroupByHierarchyVersion()
            End If

            Me.InternalSetIsGroupByColumn(source._isGroupByColumn)
            Me._allowGroupBy = source._allowGroupBy

            ' Copy the evaluators and comparers.
            ' 
            Me._groupByEvaluator = source.groupByEvaluator
            ' Evaluators and comparers are copied by reference, so both columns share the same
            ' instances.
            Me._comparer = source._comparer
            Me._groupByComparer = source.groupByComparer
            Me._nullText = source.nullText

            Me._allowRowFiltering = source._allowRowFiltering

            Me._allowRowSummaries = source._allowRowSummaries

            Me._autoSizeMode = source._autoSizeMode

            Me._cellDisplayStyle = source._cellDisplayStyle

            Me.showInkButton = source.showInkButton

            Me.showCalculatingText = source.showCalculatingText

            Me._mergedCellContentArea = source.mergedCellContentArea

            Me._mergedCellEvaluator = source.mergedCellEvaluator
            Me._mergedCellStyle = source.mergedCellStyle
            Me._mergedCellEvaluationType = source.mergedCellEvaluationType

            Me._supportDataErrorInfo = source.supportDataErrorInfo

            Me._filterEvaluationTrigger = source.filterEvaluationTrigger
            Me._filterOperandStyle = source.filterOperandStyle
            Me._filterOperatorDefaultValue = source.filterOperatorDefaultValue
            Me._filterOperatorDropDownItems = source.filterOperatorDropDownItems
            Me._filterOperatorLocation = source.filterOperatorLocation
            Me._filterComparisonType = source.filterComparisonType

            Me.groupByMode = source.groupByMode

            Me.sortComparisonType = source.sortComparisonType
        End Sub

#End Region 'Private/Internal Code - Clone and Initialize column

        ' Finds the dropdown with the specified name on the grid's form.
        ' 
        Private Function FindDropDownFromName(ByVal ctrlName As String) As UltraDropDown
            ' Returns Nothing when no drop-down with that name exists, and also when any step
            ' throws, for example when the column has no band, layout, grid or owning form.
            Dim currentDropDown As UltraDropDown = Nothing
            Try
                Dim ownerForm As Form = Me._band.Layout.Grid.FindForm()
                currentDropDown = Me.SearchForDropDownWithName(ownerForm.Controls, ctrlName)
            Catch

            End Try

            Return currentDropDown
        End Function

        ''' <summary>
        ''' Depth-first search of a control tree. A control that is an UltraDropDown with an exactly
        ''' equal name is returned at once; otherwise its children are searched when it has any, and
        ''' the loop stops at the first match found below. A null collection returns Nothing.
        ''' </summary>
        Private Function SearchForDropDownWithName(ByVal controls As Control.ControlCollection, ByVal name As String) As UltraDropDown
            If Nothing Is controls Then Return Nothing

            Dim ddTemp As UltraDropDown = Nothing

            Dim ctrl As Control
            For Each ctrl In controls
                If (TypeOf ctrl Is UltraDropDown) _
                    AndAlso ctrl.Name.Equals(name) _
                Then
                    Return CType(ctrl, UltraDropDown)

                ElseIf ctrl.Controls.Count > 0 Then
                    ' ddTemp holds only the latest child search result, which is Nothing unless
                    ' that search found a match. The value returned after the loop is therefore
                    ' either the match or Nothing.
                    ddTemp = Me.SearchForDropDownWithName(ctrl.Controls, name)

                    If Not Nothing Is ddTemp Then
                        Exit For
                    End If
                End If
            Next ctrl

            Return ddTemp
        End Function

#Region "UnboundRelativePosition"

        ' Relative position of an unbound column among the unbound columns.
        ' 
        Friend ReadOnly Property UnboundRelativePosition() As Integer
            Get
                ' Bound columns report -1.
                If Me.IsBound Then
                    Return -1
                Else
                    ' Without a band, the last computed position is returned unchanged.
                    If Nothing Is Me._band Then
                        Return Me._unboundRelativePosition
                    End If

                    ' The position is the column index minus the number of bound columns in the
                    ' band; for example, index 5 in a band with 3 bound columns gives 2. The
                    ' result is stored so it can still be returned if the column later has no
                    ' band.
                    Me._unboundRelativePosition = Me.Index - Me._band.Columns.BoundColumnsCount

                    Return Me._unboundRelativePosition
                End If
            End Get
        End Property

#End Region 'UnboundRelativePosition

#Region "EditorOwnerInfo"

        ''' <summary>
        ''' Created on first access and tied to this column. Clone clears the field so that a copy
        ''' builds its own.
        ''' </summary>
        Friend ReadOnly Property EditorOwnerInfo() As EmbeddableEditorOwnerInfo
            Get
                If Me._editorOwnerInfo Is Nothing Then
                    Me._editorOwnerInfo = New EmbeddableEditorOwnerInfo(Me)
                End If
                Return Me._editorOwnerInfo
            End Get
        End Property

#End Region 'EditorOwnerInfo

#Region "GetDefaultEditorWithCombo"

        ''' <summary>
        ''' The other default editors are read from the layout, but the combo editor is a separate
        ''' instance owned by this column and created once, on first request.
        ''' </summary>
        Friend Function GetDefaultEditorWithCombo() As EditorWithCombo
            If Nothing Is Me._defaultEditorWithCombo Then
                Me._defaultEditorWithCombo = New EditorWithCombo()
            End If
            Return Me._defaultEditorWithCombo
        End Function

#End Region 'GetDefaultEditorWithCombo

#Region "GetDefaultEditor"

        ' If the row is supplied, its value list is used when resolving the editor.
        ' 
        Friend Function GetDefaultEditor(ByVal row As UltraGridRow) As EmbeddableEditorBase
            ' Picks the editor from the resolved style first. When the style gives none, a formula
            ' decides, then a value list, then a mask, then the data type, in that order.
            Dim columnType As Type = Me.DataType

            Dim resolvedStyle As ColumnStyle = Me.GetStyleResolved(row)

            ' A resolved Edit style is treated as Default when the column's own style is Default,
            ' so the data type can still pick the editor. For example, a Boolean column with no
            ' style of its own gets CheckEditor instead of the text editor.
            If ColumnStyle.Default = Me._style AndAlso ColumnStyle.Edit = resolvedStyle Then
                resolvedStyle = ColumnStyle.Default
            End If

            Dim resolvedEditor As EmbeddableEditorBase = Nothing

            Select Case resolvedStyle
                ' Styles not listed in this Select leave resolvedEditor as Nothing, the same as
                ' Default, and are handled by the logic below.
                Case ColumnStyle.Edit, ColumnStyle.EditButton
                    ' If we have a mask, use it, but not if it's multiline
                    If Me.HasMask AndAlso Not Me.IsCellMultiLine Then
                        resolvedEditor = Me.Layout.EditorWithMask
                    Else
                        resolvedEditor = Me.Layout.EditorWithText
                    End If
                    Exit Select
                Case ColumnStyle.TriStateCheckBox
                    resolvedEditor = Me.Layout.CheckEditorTriState
                    Exit Select
                Case ColumnStyle.CheckBox
                    resolvedEditor = Me.Layout.CheckEditor
                    Exit Select
                Case ColumnStyle.DropDownCalendar
                    resolvedEditor = Me.Layout.DateTimeEditor
                    Exit Select
                Case ColumnStyle.Default
                    ' Do nothing
                    Exit Select
            End Select

            If Not Nothing Is resolvedEditor Then
                Return resolvedEditor
            End If

            ' A column with an active formula always edits as text unless an explicit style has
            ' already chosen an editor, ahead of any value list, mask or data type.
            If Me.HasActiveFormula Then
                Return Me.Layout.EditorWithText
            End If

            ' When a row is given, its resolved value list is used; otherwise the column's own
            ' list is used.
            If Not Nothing Is Me.GetValueList(row) Then
                resolvedEditor = Me.GetDefaultEditorWithCombo()

            ElseIf Me.HasMask AndAlso Not Me.IsCellMultiLine Then
                resolvedEditor = Me.Layout.EditorWithMask

            ElseIf GetType(System.String) Is columnType Then
                resolvedEditor = Me.Layout.EditorWithText

            ElseIf GetType(System.Boolean) Is columnType Then
                resolvedEditor = Me.Layout.CheckEditor

            ElseIf GetType(System.DateTime) Is columnType Then
                resolvedEditor = Me.Layout.DateTimeEditor

            ElseIf GetType(System.Drawing.Color) Is columnType Then
                resolvedEditor = Me.Layout.ColorPickerEditor
            ElseIf GetType(System.Drawing.Image) Is columnType OrElse columnType.IsSubclassOf(GetType(System.Drawing.Image)) Then
                ' Image columns use the image renderer.
                '
                Return Me.Layout.ImageRenderer
            Else
                ' For all other data types display them in the editor with text.
                '
                resolvedEditor = Me.Layout.EditorWithText
            End If

            Return resolvedEditor
        End Function

#End Region 'GetDefaultEditor

#Region "DirtyDefaultEditor"

        ''' <summary>
        ''' Marks the cached default editor stale. The dirty flag makes the Editor getter resolve
        ''' again, and the version bump lets code holding cached editors notice the change. When a
        ''' layout exists, the layout's cell child element cache version is bumped and its grid
        ''' element is dirtied as well.
        ''' </summary>
        Friend Sub DirtyDefaultEditor()
            Me._defaultEditorDirtyFlag = True
            Me.verifyEditorVersionNumber += 1


            ' Release the reference to the last editor.
            '
            Me._lastEmbeddableEditor = Nothing

            If Not Nothing Is Me.Layout Then
                Me.Layout.BumpCellChildElementsCacheVersion()

                ' Dirty the layout.
                '
                Me.Layout.DirtyGridElement()
            End If
        End Sub

#End Region 'DirtyDefaultEditor

#Region "IsEditorAppropriate"

        ''' <summary>
        ''' Decides whether an editor can render this column's data type.
        ''' </summary>
        Friend Function IsEditorAppropriate(ByVal editor As EmbeddableEditorBase) As Boolean
            ' With no band or layout there is nothing to check against, so any editor, including
            ' Nothing, is accepted.
            If Nothing Is Me.Band OrElse Nothing Is Me.Band.Layout Then
                Return True
            End If

            If Not Nothing Is editor Then
                Dim columnType As Type = Me.DataType
                ' For an Object-typed column, the editor's default owner is asked for a more
                ' specific type, and the column type is used again if the owner returns Nothing.
                ' For example, an editor whose owner reports Integer is checked against Integer
                ' rather than Object.
                If GetType(System.Object) Is columnType AndAlso editor.DefaultOwner IsNot Nothing Then
                    columnType = editor.DefaultOwner.GetDataType(Nothing)
                    If Nothing Is columnType Then
                        columnType = Me.DataType
                    End If
                End If

                If editor.CanRenderType(columnType) Then
                    Return True
                End If
            End If

            ' A null editor ends up here and is rejected once a band and layout exist.
            Return False
        End Function

#End Region 'IsEditorAppropriate

#Region "Editor Property"

        ''' <summary>
        ''' The getter resolves in this order: an explicitly assigned editor, the cached editor
        ''' while it is not dirty, the EditorControl's editor when it suits the data type, and
        ''' finally GetDefaultEditor. The setter validates the value, takes this column's active
        ''' cell out of edit mode when the effective editor changes, and dirties the cache.
        ''' </summary>
        <Browsable(False) _
        , DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property Editor() As Infragistics.Win.EmbeddableEditorBase
            Get
                ' We already know about this editor so just return it
                If Not (Me._embeddableEditor Is Nothing) Then
                    Return Me._embeddableEditor
                End If

                ' Must be a default editor, with or without an editorControl
                If (Not Nothing Is Me._lastEmbeddableEditor) AndAlso Not Me._defaultEditorDirtyFlag Then
                    Return Me._lastEmbeddableEditor
                End If

                ' Do we have an editorControl?
                Dim controlEditor As IProvidesEmbeddableEditor = TryCast(Me.EditorControl, IProvidesEmbeddableEditor)

                ' Use it if it's an editorControl/editor that's provided AND appropriate!
                If (Not controlEditor Is Nothing) AndAlso Me.IsEditorAppropriate(controlEditor.Editor) Then
                    Me._lastEmbeddableEditor = controlEditor.Editor
                Else
                    ' Pass null row because we don't have any row context here.
                    ' 
                    Me._lastEmbeddableEditor = Me.GetDefaultEditor(Nothing)
                End If
                ' Clearing the flag here means later reads return _lastEmbeddableEditor until
                ' DirtyDefaultEditor runs again.
                Me._defaultEditorDirtyFlag = False

                Return Me._lastEmbeddableEditor
            End Get
            Set(ByVal Value As Infragistics.Win.EmbeddableEditorBase)
                ' Assigning the editor that is already set does nothing, and edit mode is not
                ' exited.
                If Not Me._embeddableEditor Is Value Then
                    ' Make sure the editor is appropriate!
                    If (Not Nothing Is Value) AndAlso (Not Me.IsEditorAppropriate(Value)) Then
                        Throw New ArgumentException(SR.GetString("LER_Exception_336", Value.GetType().Name), SR.GetString("LER_Exception_337"))
                    End If

                    ' Exit edit mode if this call is going to change the editor.
                    '
                    Dim currentEditor As EmbeddableEditorBase = If(Nothing Is Me.Layout, Nothing, Me.Editor)
                    ' Edit mode is kept only when the effective editor stays the same: either the
                    ' new value is already the current editor, or Nothing is assigned and the
                    ' current editor is already the one GetDefaultEditor returns.
                    Dim exitEditMode As Boolean = True
                    If Not Nothing Is Value AndAlso currentEditor Is Value Then
                        exitEditMode = False
                    End If
                    If Nothing Is Value AndAlso Not Nothing Is Me.Layout AndAlso currentEditor Is Me.GetDefaultEditor(Nothing) Then
                        exitEditMode = False
                    End If
                    Dim grid As UltraGrid = If(Nothing Is Me.Layout, Nothing, TryCast(Me.Layout.Grid, UltraGrid))
                    If exitEditMode AndAlso Not Nothing Is grid Then
                        Dim cell As UltraGridCell = grid.ActiveCell
                        ' Only an active cell of this column that is in edit mode is taken out of
                        ' it, and this happens before the new editor is stored.
                        If Not Nothing Is cell AndAlso cell.IsInEditMode AndAlso cell.Column Is Me Then
                            cell.ExitEditMode(False, True)
                        End If
                    End If

                    ' Hold a reference to the editor
                    Me._embeddableEditor = Value

                    ' Dirty the cached default editor
                    Me.DirtyDefaultEditor()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Goes through the setter, so clearing runs the same validation, edit-mode and
        ''' cache-dirtying steps.
        ''' </summary>
        Friend Sub ResetEditor()
            Me.Editor = Nothing
        End Sub

#End Region 'Editor Property

#Region "EditorControl Property"

        ''' <summary>
        ''' The getter resolves a pending control name once. The setter accepts only controls that
        ''' provide an embeddable editor and, outside grid initialization, whose editor suits the
        ''' column's data type.
        ''' </summary>
        <TypeConverter(GetType(Infragistics.Win.UltraWinGrid.Design.ColumnEditorControlReferenceConverter)) _
        , LocalizedDescription("LD_UltraGridColumnTypeConverter_P_EditorControl")> _
        Public Property EditorControl() As System.Windows.Forms.Control
            Get

                ' Do we need to find it
                If Nothing Is Me._editorControl AndAlso Not Nothing Is Me._editorControlName Then
                    ' If in design mode, then return null.
                    If Me.IsInDesigner Then
                        ' In the designer the name is left pending and Nothing is returned, so the
                        ' lookup is tried again on a later read outside the designer.
                        Return Nothing
                    End If

                    Dim ctrl As Control = Me.FindEditorControlOnForm(Me._editorControlName, Nothing)
                    ' A control found by name is accepted only when it provides an editor suited
                    ' to the column's data type; otherwise _editorControl stays Nothing.
                    If TypeOf ctrl Is IProvidesEmbeddableEditor AndAlso Me.IsEditorAppropriate(DirectCast(ctrl, IProvidesEmbeddableEditor).Editor) Then
                        Me.InternalSetEditorControl(ctrl)
                    End If

                    ' The name is cleared whether or not a control was found, so the search runs
                    ' at most once per assigned name.
                    Me._editorControlName = Nothing
                End If

                Return Me._editorControl
            End Get
            Set(ByVal Value As System.Windows.Forms.Control)
                If Not Me._editorControl Is Value Then
                    ' Make sure it's valid!
                    If (Not Nothing Is Value) AndAlso (Not TypeOf Value Is IProvidesEmbeddableEditor) Then
                        Throw New ArgumentException(SR.GetString("LE_ArgumentException_316"), SR.GetString("LE_ArgumentException_317"))
                    End If

                    ' Check to see if the EditorControl's editor is compatible with this column.
                    '
                    If Not Nothing Is Me.Layout AndAlso Not Nothing Is Me.Layout.Grid AndAlso Not Me.Layout.Grid.Initializing Then
                        ' The compatibility check runs only when a layout and grid exist and the
                        ' grid is not initializing. A control assigned during initialization is
                        ' accepted without it.
                        Dim editorOwner As IProvidesEmbeddableEditor = TryCast(Value, IProvidesEmbeddableEditor)

                        If Not Nothing Is editorOwner Then
                            Dim ownerEditor As EmbeddableEditorBase = editorOwner.Editor
                            If Not Me.IsEditorAppropriate(ownerEditor) Then
                                Throw New ArgumentException(SR.GetString("LER_Exception_338", editorOwner.GetType().Name), SR.GetString("LER_ArguementException_317"))
                            End If
                        End If
                    End If

                    ' Hold a reference to the control
                    Me.InternalSetEditorControl(Value)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Moves the Disposed subscription from the old control to the new one, so only the current
        ''' control can clear itself. It then dirties the default editor, because the editor control
        ''' takes part in resolving Editor.
        ''' </summary>
        Private Sub InternalSetEditorControl(ByVal control As Control)
            ' If an editor control gets disposed, then it sets the editorControl to null.
            '
            If Not Me._editorControl Is Nothing Then
                RemoveHandler Me._editorControl.Disposed, AddressOf Me.OnEditorControlDisposed
            End If

            Me._editorControl = control

            If Not Me._editorControl Is Nothing Then
                AddHandler Me._editorControl.Disposed, AddressOf Me.OnEditorControlDisposed
            End If


            ' Dirty the default editor, etc
            Me.DirtyDefaultEditor()
        End Sub

        ' If an editor control gets disposed, then it sets the editorControl to null.
        '
        Private Sub OnEditorControlDisposed(ByVal sender As Object, ByVal e As EventArgs)
            Me.ResetEditorControl()
        End Sub

        ''' <summary>
        ''' Depth-first search for a control that provides an embeddable editor and has exactly the
        ''' given name. The first call passes Nothing and starts from the form that owns the grid,
        ''' and recursive calls pass each control's children. Any exception ends the search with
        ''' Nothing.
        ''' </summary>
        Private Function FindEditorControlOnForm(ByVal name As String, ByVal controls As Control.ControlCollection) As Control
            Try

                Dim ownerForm As Form
                If Nothing Is controls Then
                    ownerForm = If((Not Nothing Is Me._band AndAlso Not Nothing Is Me._band.Layout AndAlso Not Nothing Is Me._band.Layout.Grid), Me._band.Layout.Grid.FindForm(), Nothing)

                    If Not Nothing Is ownerForm Then
                        controls = ownerForm.Controls
                    End If
                End If

                If Not Nothing Is controls Then

                    For Each ctrl As Control In controls
                        ' Unlike the drop-down search, every non-matching control is searched
                        ' recursively, including controls with no children, which simply return
                        ' Nothing.
                        If TypeOf ctrl Is IProvidesEmbeddableEditor AndAlso ctrl.Name.Equals(name) Then
                            Return ctrl
                        Else
                            Dim child As Control = Me.FindEditorControlOnForm(name, ctrl.Controls)
                            If Not Nothing Is child Then
                                Return child
                            End If
                        End If
                    Next ctrl
                End If
            Catch
            End Try

            Return Nothing
        End Function

        Protected Function ShouldSerializeEditorControl() As Boolean
            ' Only a resolved control counts here; a name still pending in _editorControlName does
            ' not make this return True.
            Return Not (Nothing Is Me._editorControl)
        End Function

        ' Reset method
        '
        Protected Sub ResetEditorControl()
            Me.InternalSetEditorControl(Nothing)
        End Sub

#End Region 'EditorControl Property

#Region "IValueListsCollectionProvider Members"

        ''' <summary>
        ''' Returns the grid of the column's layout, or Nothing when the column has no band or
        ''' layout.
        ''' </summary>
        Private ReadOnly Property IValueListsCollectionProvider_Control() As System.Windows.Forms.Control Implements IValueListsCollectionProvider.Control
            Get
                If Nothing Is Me.Band OrElse Nothing Is Me.Band.Layout Then
                    Return Nothing
                End If

                Return Me.Band.Layout.Grid
            End Get
        End Property


        Private ReadOnly Property IValueListsCollectionProvider_ValueLists() As Infragistics.Win.ValueListsCollection Implements IValueListsCollectionProvider.ValueLists
            Get
                ' Returns Nothing when the layout reports no value lists, as well as when the band
                ' or layout is missing.
                If Nothing Is Me.Band OrElse Nothing Is Me.Band.Layout OrElse Not Me.Band.Layout.HasValueLists Then
                    Return Nothing
                End If

                Return Me.Band.Layout.ValueLists
            End Get
        End Property

#End Region

#Region "CellChildElementsCacheVersion"

        Friend ReadOnly Property CellChildElementsCacheVersion() As Integer
            Get
                ' The result is the sum of this column's counter and the layout's counter, so
                ' bumping either one raises the result by one. Requires a band with a layout,
                ' since both are dereferenced.
                Return Me._cellChildElementsCacheVersion + Me._band.Layout.CellChildElementsCacheVersion
            End Get
        End Property


        Friend Sub BumpCellChildElementsCacheVersion()
            Me._cellChildElementsCacheVersion += 1
        End Sub

#End Region 'CellChildElementsCacheVersion

        ''' <summary>
        ''' Returns only the explicitly assigned editor, or Nothing when none is set, without the
        ''' fallback resolution that the Editor getter performs.
        ''' </summary>
        Friend ReadOnly Property InternalEditor() As EmbeddableEditorBase
            Get
                Return Me._embeddableEditor
            End Get
        End Property


#Region "AutoSizeMode Property"

        ''' <summary>
        ''' Gets or sets a value that determines how the column adjusts its width when it is auto-sized.
        ''' </summary>
        Public Property AutoSizeMode() As ColumnAutoSizeMode
            Get
                Return Me._autoSizeMode
            End Get
            Set(ByVal Value As ColumnAutoSizeMode)
                ' Assigning the current value does nothing. A new value must be a defined
                ' ColumnAutoSizeMode, or InvalidEnumArgumentException is thrown before anything
                ' changes.
                If Me._autoSizeMode <> Value Then
                    If Not System.Enum.IsDefined(GetType(ColumnAutoSizeMode), Value) Then
                        Throw New InvalidEnumArgumentException("AutoSizeMode", CInt(Value), GetType(ColumnAutoSizeMode))
                    End If

                    Me._autoSizeMode = Value

                    Me.NotifyPropChange(PropertyIds.ColumnAutoSizeMode)
                End If
            End Set
        End Property

        Public Sub ResetAutoSizeMode()
            Me.AutoSizeMode = ColumnAutoSizeMode.Default
        End Sub

        Protected Function ShouldSerializeAutoSizeMode() As Boolean
            Return ColumnAutoSizeMode.Default <> Me.AutoSizeMode
        End Function

        ''' <summary>
        ''' Returns resolved AutoSizeMode.
        ''' </summary>
        Friend ReadOnly Property AutoSizeModeResolved() As ColumnAutoSizeMode
            Get
                ' A header that disallows sizing forces None. Otherwise a non-default column value
                ' wins, and a Default value defers to the band's resolved mode.
                If Not Me.Header.AllowSizing Then
                    Return ColumnAutoSizeMode.None
                Else
                    If Me.ShouldSerializeAutoSizeMode() Then
                        Return Me.AutoSizeMode
                    Else
                        Return Me.Band.ColumnAutoSizeModeResolved
                    End If
                End If
            End Get
        End Property

#End Region 'AutoSizeMode Property

#Region "RowLayoutColumnInfo Property"

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property RowLayoutColumnInfo() As RowLayoutColumnInfo
            Get
                ' Created lazily as a ColumnLayoutInfo, with its change event hooked to the
                ' column's sub-object handler so that changes inside it are reported through the
                ' column. Every member below that reads this property therefore creates the object
                ' if it is absent; HasRowLayoutColumnInfo checks without creating it.
                If Nothing Is Me._rowLayoutColumnInfo Then
                    Me._rowLayoutColumnInfo = New ColumnLayoutInfo(Me)
                    AddHandler Me._rowLayoutColumnInfo.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Return Me._rowLayoutColumnInfo
            End Get
        End Property

        Friend ReadOnly Property HasRowLayoutColumnInfo() As Boolean
            Get
                Return Not (Nothing Is Me._rowLayoutColumnInfo)
            End Get
        End Property


        Protected Function ShouldSerializeRowLayoutColumnInfo() As Boolean
            ' True only when the object exists and its own ShouldSerialize also returns True.
            Return Not Nothing Is Me._rowLayoutColumnInfo AndAlso Me._rowLayoutColumnInfo.ShouldSerialize()
        End Function

        Public Sub ResetRowLayoutColumnInfo()
            If Not Nothing Is Me._rowLayoutColumnInfo Then
                Me._rowLayoutColumnInfo.Reset()
            End If
        End Sub

#End Region 'RowLayoutColumnInfo Property

#Region "ILayoutItem Implementation"

        <Browsable(False) _
        , DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsVisibleInLayout() As Boolean
            Get
                ' Use the column's Hidden property, otherwise we would get into an infinite
                ' loop between the row layout's hidden property and this property.
                '
                Return Not Me.Hidden
            End Get
        End Property

#Region "ILayoutItem.MinimumSize"

        Friend ReadOnly Property MinimumSize() As System.Drawing.Size
            Get
                ' Non-positive values in MinimumCellSize are treated as unset and filled in.
                ' Example: with MinimumCellSize (0, 0), MinWidthActual 30 and CardCellHeight 18,
                ' in card view with a separate header area and a label height of 24, the result is
                ' (30, 24).
                Dim cellSize As System.Drawing.Size = Me.RowLayoutColumnInfo.MinimumCellSize

                If cellSize.Width <= 0 Then
                    cellSize.Width = Me.MinWidthActual
                End If

                If cellSize.Height <= 0 Then
                    cellSize.Height = Me.CardCellHeight

                    ' Account for the column header's height when the column headers
                    ' are in a separate layout area in card view.
                    '
                    If Me.Band.CardView AndAlso Me.Band.AreColumnHeadersInSeparateLayoutArea Then
                        cellSize.Height = Math.Max(cellSize.Height, Me.CardLabelSize.Height)
                    End If
                End If

                Return cellSize
            End Get
        End Property

        Private ReadOnly Property ILayoutItem_MinimumSize() As Size Implements ILayoutItem.MinimumSize
            Get
                ' When only the label is shown, the cell part takes no space, so a zero size is
                ' reported to the layout engine.
                If LabelPosition.LabelOnly = Me.RowLayoutColumnInfo.LabelPositionResolved Then
                    Return New Size(0, 0)
                End If

                Return Me.MinimumSize
            End Get
        End Property

#End Region 'ILayoutItem.MinimumSize

        Friend ReadOnly Property MaximumSize() As System.Drawing.Size
            Get
                ' The maximum limits only the width; the height is left at 0.
                Return New Size(Me.MaxWidth, 0)
            End Get
        End Property

#Region "ILayoutItem.PreferredSize"

        Friend ReadOnly Property PreferredSize() As System.Drawing.Size
            Get
                ' Non-positive preferred values are filled in from Width and the card cell height,
                ' then raised to at least the explicit MinimumCellSize. Example: PreferredCellSize
                ' (0, 0), Width 80, MinimumCellSize (100, 0) and a card cell height of 18 give
                ' (100, 18).
                Dim cellSize As Size = Me.RowLayoutColumnInfo.PreferredCellSize

                ' Take into account the Width value when calculating preferred cell width.
                ' 
                If cellSize.Width <= 0 Then
                    cellSize.Width = Me.Width
                End If

                If cellSize.Height <= 0 Then
                    cellSize.Height = Me.CardCellHeight

                    ' Account for the column header's height when the column headers
                    ' are in a separate layout area in card view.
                    '
                    If Me.Band.CardView AndAlso Me.Band.AreColumnHeadersInSeparateLayoutArea Then
                        cellSize.Height = Math.Max(cellSize.Height, Me.CardLabelSize.Height)
                    End If
                End If

                ' The preferred size is never smaller than the minimum size.
                '
                Dim minSize As Size = Me.RowLayoutColumnInfo.MinimumCellSize
                cellSize.Width = Math.Max(cellSize.Width, minSize.Width)
                cellSize.Height = Math.Max(cellSize.Height, minSize.Height)

                Return cellSize
            End Get
        End Property

        Private ReadOnly Property ILayoutItem_PreferredSize() As Size Implements ILayoutItem.PreferredSize
            Get
                If LabelPosition.LabelOnly = Me.RowLayoutColumnInfo.LabelPositionResolved Then
                    Return New Size(0, 0)
                End If

                Return Me.PreferredSize
            End Get
        End Property

#End Region 'ILayoutItem.PreferredSize

#Region "ILayoutItem.IsVisible"

        Private ReadOnly Property ILayoutItem_IsVisible() As Boolean Implements ILayoutItem.IsVisible
            Get
                ' A hidden column is never visible to the layout.
                If Not Me.IsVisibleInLayout Then
                    Return False
                End If

                Dim info As RowLayoutColumnInfo = Me.RowLayoutColumnInfo
                ' When labels share the layout area with cells, a label that covers the whole span
                ' in its direction leaves no room for the cell, and the cell is then invisible.
                ' Example: with the label on the left, SpanX 2 and label span 2 leave 0, so the
                ' result is False; SpanX 3 leaves 1 and the cell stays visible.
                If Not Me.Band.AreColumnHeadersInSeparateLayoutArea AndAlso info.LabelSpanResolved > 0 Then
                    Select Case info.LabelPositionResolved
                        Case LabelPosition.Left, LabelPosition.Right
                            If info.SpanXResolved - info.LabelSpanResolved <= 0 Then
                                Return False
                            End If

                        Case LabelPosition.Top, LabelPosition.Bottom
                            If info.SpanYResolved - info.LabelSpanResolved <= 0 Then
                                Return False
                            End If
                    End Select
                End If

                Return True
            End Get
        End Property

#End Region 'ILayoutItem.IsVisible

#End Region 'ILayoutItem Implementation

#Region "IGridBagConstraint Members"

        Private ReadOnly Property IGridBagConstraint_Anchor() As AnchorType Implements IGridBagConstraint.Anchor
            Get
                Return AnchorType.Center
            End Get
        End Property


        ' The cell fills the space allocated to it.
        ' 
        Private ReadOnly Property IGridBagConstraint_Fill() As FillType Implements IGridBagConstraint.Fill
            Get
                Return FillType.Both
            End Get
        End Property


        Private ReadOnly Property IGridBagConstraint_Insets() As Insets Implements IGridBagConstraint.Insets
            Get
                Return Me.RowLayoutColumnInfo.CellInsets
            End Get
        End Property

        Private ReadOnly Property IGridBagConstraint_OriginX() As Integer Implements IGridBagConstraint.OriginX
            Get
                Dim info As RowLayoutColumnInfo = Me.RowLayoutColumnInfo

                ' A label on the left sits before the cell, so the cell's origin moves right by
                ' the label span; for example, origin 1 with label span 2 puts the cell at 3. A
                ' label on the right leaves the origin unchanged.
                If Not Me.Band.AreColumnHeadersInSeparateLayoutArea AndAlso LabelPosition.Left = info.LabelPositionResolved Then
                    Return info.OriginXResolved + info.LabelSpanResolved
                End If

                Return info.OriginXResolved
            End Get
        End Property


        Private ReadOnly Property IGridBagConstraint_OriginY() As Integer Implements IGridBagConstraint.OriginY
            Get
                Dim info As RowLayoutColumnInfo = Me.RowLayoutColumnInfo

                ' The same rule applies vertically: a top label pushes the cell down by the label
                ' span, while a bottom label does not move it.
                If Not Me.Band.AreColumnHeadersInSeparateLayoutArea AndAlso LabelPosition.Top = info.LabelPositionResolved Then
                    Return info.OriginYResolved + info.LabelSpanResolved
                End If


                Return info.OriginYResolved
            End Get
        End Property


        ' SpanX and SpanY subtract the spans of the labels.
        '
        Private ReadOnly Property IGridBagConstraint_SpanX() As Integer Implements IGridBagConstraint.SpanX
            Get
                Dim info As RowLayoutColumnInfo = Me.RowLayoutColumnInfo

                ' Left or right labels reduce the horizontal span; for example, SpanX 4 with label
                ' span 1 leaves 3. With a separate header area, the cell keeps the full span.
                If Not Me.Band.AreColumnHeadersInSeparateLayoutArea Then
                    If LabelPosition.Left = info.LabelPositionResolved OrElse LabelPosition.Right = info.LabelPositionResolved Then
                        Return info.SpanXResolved - info.LabelSpanResolved
                    End If
                End If

                Return info.SpanXResolved
            End Get
        End Property


        Private ReadOnly Property IGridBagConstraint_SpanY() As Integer Implements IGridBagConstraint.SpanY
            Get
                Dim info As RowLayoutColumnInfo = Me.RowLayoutColumnInfo

                ' Top or bottom labels reduce the vertical span in the same way; for example,
                ' SpanY 2 with label span 1 leaves 1.
                If Not Me.Band.AreColumnHeadersInSeparateLayoutArea Then
                    If LabelPosition.Top = info.LabelPositionResolved OrElse LabelPosition.Bottom = info.LabelPositionResolved Then
                        Return info.SpanYResolved - info.LabelSpanResolved
                    End If
                End If

                Return info.SpanYResolved
            End Get
        End Property


        Private ReadOnly Property IGridBagConstraint_WeightX() As Single Implements IGridBagConstraint.WeightX
            Get
                Return Me.RowLayoutColumnInfo.WeightX
            End Get
        End Property


        Private ReadOnly Property IGridBagConstraint_WeightY() As Single Implements IGridBagConstraint.WeightY
            Get
                Return Me.RowLayoutColumnInfo.WeightY
            End Get
        End Property


#End Region 'IGridBagConstraint Members

#Region "CellSizeResolved Property"

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Public ReadOnly Property CellSizeResolved() As Size
            Get

                Dim parentBand As UltraGridBand = Me.Band
                ' A column outside any band reports an empty size.
                If Nothing Is parentBand Then
                    Return Size.Empty
                End If

                If parentBand.UseRowLayoutResolved Then
                    ' In row layout, the size comes from the cached cell rectangle of the
                    ' row-layout info.
                    Return Me.RowLayoutColumnInfo.CachedItemRectCell.Size
                Else
                    ' Without row layout, the height is the row height less spacing and padding on
                    ' both sides, for example 20 - 2 * (1 + 2) = 14, and the width is the column's
                    ' Width.
                    Dim height As Integer = parentBand.RowHeightResolved - 2 * (parentBand.CellSpacingResolved + parentBand.CellPaddingResolved)
                    Dim cellWidth As Integer = Me.Width
                    Return New Size(cellWidth, height)
                End If
            End Get
        End Property

#End Region 'CellSizeResolved Property

#Region "GetEditor"

        ' If a row is passed in, the editor is resolved through the row.
        '
        Friend Function GetEditor(ByVal row As UltraGridRow) As EmbeddableEditorBase
            ' Without a row, the column-level Editor is returned; with a row, the row resolves the
            ' editor for this column.
            If Nothing Is row Then
                Return Me.Editor
            Else
                Return row.GetEditorResolved(Me)
            End If
        End Function

        Friend Function GetValueList(ByVal row As UltraGridRow) As IValueList

            ' Follows the same pattern as GetEditor. GetDefaultEditor relies on this to choose the
            ' combo editor whenever a list is found.
            If Nothing Is row Then
                Return Me.ValueList
            Else
                Return row.GetValueListResolved(Me)
            End If
        End Function

#End Region 'GetEditor

#Region "CellDisplayStyle"

        Public Property CellDisplayStyle() As CellDisplayStyle
            Get
                Return Me._cellDisplayStyle
            End Get

            Set(ByVal Value As CellDisplayStyle)
                ' Assigning the current value does nothing, and an undefined CellDisplayStyle
                ' value throws before the field changes.
                If Me._cellDisplayStyle <> Value Then
                    If Not System.Enum.IsDefined(GetType(CellDisplayStyle), Value) Then
                        Throw New InvalidEnumArgumentException("CellDisplayStyle", CInt(Value), GetType(CellDisplayStyle))
                    End If

                    Me._cellDisplayStyle = Value

                    Me.NotifyPropChange(PropertyIds.CellDisplayStyle)
                End If
            End Set
        End Property

        Public Sub ResetCellDisplayStyle()
            Me.CellDisplayStyle = Infragistics.Win.UltraWinGrid.CellDisplayStyle.Default
        End Sub

        Protected Function ShouldSerializeCellDisplayStyle() As Boolean
            Return Infragistics.Win.UltraWinGrid.CellDisplayStyle.Default <> Me.CellDisplayStyle
        End Function

        ' These take the cell level CellDisplayStyle into account in addition to the
        ' column, band and layout levels.
        '
        Friend Function GetCellDisplayStyleResolved(ByVal row As UltraGridRow) As CellDisplayStyle
            ' The row must not be Nothing. A cell that was never allocated arrives as Nothing and
            ' falls through to the column-level resolution.
            Return Me.GetCellDisplayStyleResolved(row.GetCellIfAllocated(Me))
        End Function

        Friend Function GetCellDisplayStyleResolved(ByVal cell As UltraGridCell) As CellDisplayStyle
            ' A non-default cell setting wins and is never cached; only the column-level result
            ' below is cached.
            If (Not Nothing Is cell) AndAlso Not Infragistics.Win.UltraWinGrid.CellDisplayStyle.Default = cell.CellDisplayStyle Then
                Return cell.CellDisplayStyle
            Else
                ' The column-level result is cached until the layout's GrandVerifyVersion changes.
                ' The version is recorded before resolving, and each branch below stores its
                ' result in the cache before returning.
                If Me.Layout.GrandVerifyVersion = Me._verifiedGrandVersion_CellDisplayStyle Then
                    Return _cachedColumnCellDisplayStyle
                End If

                _verifiedGrandVersion_CellDisplayStyle = Me.Layout.GrandVerifyVersion

                ' Resolution order is the column value, then the band override, then the layout
                ' override, each used only when it is non-default or serialized, and FullEditing
                ' otherwise. Example: a Default column with an unset band override and a layout
                ' override set to a style resolves to the layout's style.
                If Not Infragistics.Win.UltraWinGrid.CellDisplayStyle.Default = Me._cellDisplayStyle Then
                    Me._cachedColumnCellDisplayStyle = Me._cellDisplayStyle
                    Return Me._cachedColumnCellDisplayStyle
                Else
                    Dim overrd As UltraGridOverride = If(Me._band.HasOverride, Me._band.Override, Nothing)
                    If Not Nothing Is overrd AndAlso overrd.ShouldSerializeCellDisplayStyle() Then
                        Me._cachedColumnCellDisplayStyle = overrd.CellDisplayStyle
                        Return Me._cachedColumnCellDisplayStyle
                    Else
                        overrd = If(Me._band.Layout.HasOverride, Me._band.Layout.Override, Nothing)
                        If Not Nothing Is overrd AndAlso overrd.ShouldSerializeCellDisplayStyle() Then
                            Me._cachedColumnCellDisplayStyle = overrd.CellDisplayStyle
                            Return Me._cachedColumnCellDisplayStyle
                        Else
                            Me._cachedColumnCellDisplayStyle = Infragistics.Win.UltraWinGrid.CellDisplayStyle.FullEditing
                            Return Me._cachedColumnCellDisplayStyle
                        End If
                    End If
                End If
            End If
        End Function

#End Region 'CellDisplayStyle

    End Class
End Namespace
