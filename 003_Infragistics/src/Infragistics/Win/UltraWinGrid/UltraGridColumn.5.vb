Imports System
Imports System.Collections
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Runtime.Serialization

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGridColumn
        Inherits KeyedSubObjectBase

#Region "Methods"

#Region "Deserialization Constructor"

        ''' <summary>
        ''' Rebuilds a column from a saved layout. Every field first gets its default, then only the
        ''' entries found in the stored data are applied. Setting names that are not recognised fall
        ''' through the Select Case and are ignored, so a layout with extra entries still loads.
        ''' </summary>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)

            MyBase.New()

            ' Set flags and values to initial values.
            '
            Me.Reset()

            ' Cleared after Reset, so the column is not attached to any band while it is rebuilt,
            ' whatever Reset leaves here.
            Me.band = Nothing

            ' Entries are applied in stored order. Where two names feed the same setting (FieldLen
            ' and MaxLength, MinDate and MinValue, MaxDate and MaxValue, Case and CharacterCasing,
            ' DataType and DataType2), the entry read last wins.
            Dim enumerator As SerializationInfoEnumerator = info.GetEnumerator

            While enumerator.MoveNext

                Dim entry As SerializationEntry = enumerator.Current

                Select Case entry.Name

                    Case "SortIndicator"
                        ' Most entries pass the current value as the fallback. An entry that
                        ' cannot be read then keeps the value Reset gave it, not a zero or
                        ' Nothing.
                        Me.sortIndicator = CType(Utils.DeserializeProperty(entry, GetType(SortIndicator), Me.sortIndicator), SortIndicator)
                    Case "CellAppearanceHolder"
                        ' Appearance holders fall back to Nothing, not the current holder, so an
                        ' unreadable entry leaves no appearance holder at all.
                        Me.cellAppearanceHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    Case "CellButtonAppearanceHolder"
                        Me.cellButtonAppearanceHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    Case "Format"
                        Me.format = CType(Utils.DeserializeProperty(entry, GetType(System.String), Me.format), System.String)
                    Case "CellActivation"
                        ' Assigned through the property rather than the field, so any logic in the
                        ' setter also runs during load.
                        Me.CellActivation = CType(Utils.DeserializeProperty(entry, GetType(Activation), Me.CellActivation), Activation)
                    Case "AutoEdit"
                        Me.AutoEdit = CType(Utils.DeserializeProperty(entry, GetType(Boolean), Me.AutoEdit), Boolean)
                    Case "AutoSizeEdit"
                        Me.AutoSizeEdit = CType(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me.AutoSizeEdit), DefaultableBoolean)
                    Case "ButtonDisplayStyle"
                        Me.ButtonDisplayStyle = CType(Utils.DeserializeProperty(entry, GetType(ButtonDisplayStyle), Me.ButtonDisplayStyle), ButtonDisplayStyle)
                    ' Older name for the casing setting. The current casing is turned into a Case
                    ' value to act as the fallback, and the result is turned back, so only
                    ' characterCasing is ever stored.
                    Case "Case"
                        Dim newCase As [Case] = CType(Utils.DeserializeProperty(entry, GetType([Case]), GridUtils.CharacterCasingToCase(Me.characterCasing)), [Case])
                        Me.characterCasing = GridUtils.CaseToCharacterCasing(newCase)
                    Case "CharacterCasing"
                        Me.characterCasing = CType(Utils.DeserializeProperty(entry, GetType(CharacterCasing), Me.characterCasing), CharacterCasing)
                    Case "CellMultiLine"
                        Me.CellMultiLine = CType(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me.CellMultiLine), DefaultableBoolean)
                    Case "ColSpan"
                        ' Read as a 16-bit value, so only spans within the Int16 range load
                        ' through this entry.
                        Me.ColSpan = CType(Utils.DeserializeProperty(entry, GetType(System.Int16), Me.ColSpan), Short)
                    Case "DataType"
                        ' Stored as a type name string. A missing or unreadable entry yields
                        ' Nothing and leaves dataType unchanged.
                        Dim dataTypeString As String = CStr(Utils.DeserializeProperty(entry, GetType(String), Nothing))
                        If dataTypeString IsNot Nothing Then
                            ' IsBound is read at this point in the enumeration, so it reflects
                            ' only the entries applied so far. A stored type is applied only to a
                            ' column that is not bound at that moment.
                            If Not Me.IsBound Then
                                ' Backward compatibility - if the type isn't found directly, then
                                ' map the known System.Drawing types by their names.
                                '
                                Me.dataType = Type.GetType(dataTypeString)
                                ' Type.GetType with a name that has no assembly qualifier only
                                ' looks in the calling assembly and mscorlib. The System.Drawing
                                ' types are therefore matched by name. Any other unresolved name
                                ' leaves dataType as Nothing.
                                If Me.dataType Is Nothing Then

                                    If dataTypeString = "System.Drawing.Color" Then
                                        Me.dataType = GetType(System.Drawing.Color)
                                    ElseIf dataTypeString = "System.Drawing.Image" Then
                                        Me.dataType = GetType(System.Drawing.Image)
                                    ElseIf dataTypeString = "System.Drawing.Bitmap" Then
                                        Me.dataType = GetType(System.Drawing.Bitmap)
                                    End If
                                End If
                            End If

                        End If
                    Case "DataType2"
                        ' Holds a Type object instead of a name. Nothing is ignored, so a failed
                        ' read keeps whatever DataType set.
                        Dim dataType2 As Type = CType(Utils.DeserializeProperty(entry, GetType(System.Type), Me.dataType), Type)
                        If dataType2 IsNot Nothing Then
                            If Not Me.IsBound Then
                                Me.dataType = dataType2
                            End If
                        End If
                    ' Older name for MaxLength; both set the same property.
                    Case "FieldLen"
                        Me.MaxLength = CType(Utils.DeserializeProperty(entry, GetType(System.Int32), Me.MaxLength), Integer)
                    Case "MaxLength"
                        Me.MaxLength = CType(Utils.DeserializeProperty(entry, GetType(System.Int32), Me.MaxLength), Integer)
                    Case "Header"
                        Me.header = CType(Utils.DeserializeProperty(entry, GetType(ColumnHeader), Nothing), ColumnHeader)
                    Case "Hidden"
                        Me.Hidden = CType(Utils.DeserializeProperty(entry, GetType(Boolean), Me.Hidden), Boolean)
                    Case "HiddenWhenGroupBy"
                        Me.HiddenWhenGroupBy = CType(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me.HiddenWhenGroupBy), DefaultableBoolean)
                    Case "Key"
                        Me.Key = CType(Utils.DeserializeProperty(entry, GetType(System.String), Me.Key), System.String)
                    Case "Level"
                        Me.level = CType(Utils.DeserializeProperty(entry, GetType(System.Int32), Me.level), Integer)
                    Case "LockedWidth"
                        Me.LockedWidth = CType(Utils.DeserializeProperty(entry, GetType(Boolean), Me.LockedWidth), Boolean)
                    Case "MaskClipMode"
                        Me.MaskClipMode = CType(Utils.DeserializeProperty(entry, GetType(Infragistics.Win.UltraWinMaskedEdit.MaskMode), Me.MaskClipMode), UltraWinMaskedEdit.MaskMode)
                    Case "MaskDataMode"
                        Me.MaskDataMode = CType(Utils.DeserializeProperty(entry, GetType(Infragistics.Win.UltraWinMaskedEdit.MaskMode), Me.MaskDataMode), UltraWinMaskedEdit.MaskMode)
                    Case "MaskDisplayMode"
                        Me.MaskDisplayMode = CType(Utils.DeserializeProperty(entry, GetType(Infragistics.Win.UltraWinMaskedEdit.MaskMode), Me.MaskDisplayMode), UltraWinMaskedEdit.MaskMode)
                    Case "MaskInput"
                        Me.MaskInput = CType(Utils.DeserializeProperty(entry, GetType(System.String), Me.MaskInput), System.String)
                    ' Older name for MaxValue, stored as an object of any type.
                    Case "MaxDate"
                        Me.MaxValue = Utils.DeserializeObjectProperty(entry)
                    Case "MinWidth"
                        Me.MinWidth = CType(Utils.DeserializeProperty(entry, GetType(System.Int32), Me.MinWidth), Integer)
                    Case "MaxWidth"
                        Me.MaxWidth = CType(Utils.DeserializeProperty(entry, GetType(System.Int32), Me.MaxWidth), Integer)
                    ' Older name for MinValue.
                    Case "MinDate"
                        Me.MinValue = Utils.DeserializeObjectProperty(entry)
                    Case "Nullable"
                        Me.Nullable = CType(Utils.DeserializeProperty(entry, GetType(Nullable), Me.Nullable), Nullable)
                    Case "PromptChar"
                        Me.PromptChar = CType(Utils.DeserializeProperty(entry, GetType(System.Char), Me.PromptChar), System.Char)
                    Case "PadChar"
                        Me.PadChar = CType(Utils.DeserializeProperty(entry, GetType(System.Char), Me.PadChar), System.Char)
                    Case "ProportionalResize"
                        Me.ProportionalResize = CType(Utils.DeserializeProperty(entry, GetType(Boolean), Me.ProportionalResize), Boolean)
                    Case "Style"
                        Me.Style = CType(Utils.DeserializeProperty(entry, GetType(ColumnStyle), Me.Style), ColumnStyle)
                    Case "TabStop"
                        Me.tabStop = CType(Utils.DeserializeProperty(entry, GetType(Boolean), Me.tabStop), Boolean)
                    ' The tag has its own name constant and reader, because its stored form is
                    ' handled by DeserializeTag rather than a typed read.
                    Case TagSerializationName
                        Me.DeserializeTag(entry)
                    Case "ValueList"
                        Me.ValueList = CType(Utils.DeserializeProperty(entry, GetType(ValueList), Nothing), ValueList)
                    ' Only the control's name is restored here, not the control itself.
                    Case "ValueListControl"
                        Me.valueListControlName = CType(Utils.DeserializeProperty(entry, GetType(System.String), Me.valueListControlName), System.String)
                    ' Kept as an id alongside ValueList, not as a reference.
                    Case "ValueListId"
                        Me.valueListId = CType(Utils.DeserializeProperty(entry, GetType(System.Int32), Me.valueListId), Integer)
                    Case "VertScrollBar"
                        Me.VertScrollBar = CType(Utils.DeserializeProperty(entry, GetType(Boolean), Me.VertScrollBar), Boolean)
                    Case "Width"
                        Me.Width = CType(Utils.DeserializeProperty(entry, GetType(System.Int32), Me.Width), Integer)
                    Case "AllowGroupBy"
                        Me.allowGroupBy = CType(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me.allowGroupBy), DefaultableBoolean)
                    Case "UnboundRelativePosition"
                        Me.unboundRelativePosition = CType(Utils.DeserializeProperty(entry, GetType(System.Int32), Me.unboundRelativePosition), Integer)
                    ' Sets the bound flag directly. DataType and DataType2 entries read before
                    ' this one do not see it.
                    Case "IsBound"
                        Me.bound = CType(Utils.DeserializeProperty(entry, GetType(Boolean), Me.bound), Boolean)
                    ' The misspelling is the stored entry name. Correcting it would stop existing
                    ' layouts from restoring the mask literals appearance.
                    Case "MaskListeralsAppearanceHolder"
                        Me.maskLiteralsAppearanceHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    Case "MinValue"
                        Me.MinValue = Utils.DeserializeObjectProperty(entry)
                    Case "MaxValue"
                        Me.MaxValue = Utils.DeserializeObjectProperty(entry)
                    Case "AllowRowFiltering"
                        Me.allowRowFiltering = CType(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me.allowRowFiltering), DefaultableBoolean)
                    Case "AllowRowSummaries"
                        Me.allowRowSummaries = CType(Utils.DeserializeProperty(entry, GetType(AllowRowSummaries), Me.allowRowSummaries), AllowRowSummaries)
                    Case "EditorControlName"
                        Me.editorControlName = CType(Utils.DeserializeProperty(entry, GetType(String), Me.editorControlName), String)
                    Case "RowLayoutColumnInfo"

                        Me.rowLayoutColumnInfo = CType(Utils.DeserializeProperty(entry, GetType(RowLayoutColumnInfo), Nothing), RowLayoutColumnInfo)

                    Case "AutoSizeMode"
                        Me.autoSizeMode = CType(Utils.DeserializeProperty(entry, GetType(ColumnAutoSizeMode), Me.autoSizeMode), ColumnAutoSizeMode)
                    Case "NullText"
                        Me.nullText = CType(Utils.DeserializeProperty(entry, GetType(String), Me.nullText), String)
                    Case "CellDisplayStyle"
                        Me.cellDisplayStyle = CType(Utils.DeserializeProperty(entry, GetType(CellDisplayStyle), Me.cellDisplayStyle), CellDisplayStyle)
                    ' The stored name differs from the field it sets, defaultAddRowCellValue.
                    Case "DefaultCellValue"
                        ' Read as an untyped object, so the value keeps whatever type it was saved
                        ' with.
                        Me.defaultAddRowCellValue = Utils.DeserializeObjectProperty(entry)
                    Case "UseEditorMaskSettings"
                        Me.useEditorMaskSettings = CType(Utils.DeserializeProperty(entry, GetType(Boolean), Me.useEditorMaskSettings), Boolean)
                    Case "ShowInkButton"
                        ' Falls back to the backing field but assigns through the property.
                        Me.ShowInkButton = CType(Utils.DeserializeProperty(entry, GetType(ShowInkButton), Me._showInkButton), ShowInkButton)
                    Case "ShowCalculatingText"
                        Me.ShowCalculatingText = CType(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._showCalculatingText), DefaultableBoolean)
                    Case "FormulaErrorAppearance"
                        Me.formulaErrorAppearanceHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    Case "Formula"
                        ' Assigned through the property, so any setter logic for the formula runs
                        ' while other entries may not yet be applied.
                        Me.Formula = CType(Utils.DeserializeProperty(entry, GetType(String), Me.Formula), String)
                    Case "FormulaErrorValue"
                        ' Untyped object; no type check is made against the column's data type
                        ' here.
                        Me.formulaErrorValue = Utils.DeserializeObjectProperty(entry)
                    Case "MergedCellContentArea"
                        Me.mergedCellContentArea = CType(Utils.DeserializeProperty(entry, GetType(MergedCellContentArea), Me.mergedCellContentArea), MergedCellContentArea)
                    Case "MergedCellStyle"
                        Me.mergedCellStyle = CType(Utils.DeserializeProperty(entry, GetType(MergedCellStyle), Me.mergedCellStyle), MergedCellStyle)
                    Case "MergedCellEvaluationType"
                        Me.mergedCellEvaluationType = CType(Utils.DeserializeProperty(entry, GetType(MergedCellEvaluationType), Me.mergedCellEvaluationType), MergedCellEvaluationType)
                    Case "MergedCellAppearance"
                        Me.mergedCellAppearanceHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)

                    Case "SupportDataErrorInfo"
                        Me.supportDataErrorInfo = CType(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me.supportDataErrorInfo), DefaultableBoolean)

                    Case "FilterEvaluationTrigger"
                        Me.filterEvaluationTrigger = CType(Utils.DeserializeProperty(entry, GetType(FilterEvaluationTrigger), Me.filterEvaluationTrigger), FilterEvaluationTrigger)
                    Case "FilterOperandStyle"
                        Me.filterOperandStyle = CType(Utils.DeserializeProperty(entry, GetType(FilterOperandStyle), Me.filterOperandStyle), FilterOperandStyle)
                    Case "FilterOperatorDefaultValue"
                        Me.filterOperatorDefaultValue = CType(Utils.DeserializeProperty(entry, GetType(FilterOperatorDefaultValue), Me.filterOperatorDefaultValue), FilterOperatorDefaultValue)
                    Case "FilterOperatorDropDownItems"
                        Me.filterOperatorDropDownItems = CType(Utils.DeserializeProperty(entry, GetType(FilterOperatorDropDownItems), Me.filterOperatorDropDownItems), FilterOperatorDropDownItems)
                    Case "FilterOperatorLocation"
                        Me.filterOperatorLocation = CType(Utils.DeserializeProperty(entry, GetType(FilterOperatorLocation), Me.filterOperatorLocation), FilterOperatorLocation)
                    Case "FilterCellAppearance"
                        Me.filterCellAppearanceHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    Case "FilterOperatorAppearance"
                        Me.filterOperatorAppearanceHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    Case "FilterComparisonType"
                        Me.filterComparisonType = CType(Utils.DeserializeProperty(entry, GetType(FilterComparisonType), Me.filterComparisonType), FilterComparisonType)
                    Case "MinLength"
                        ' Unlike the other entries, the fallback is the fixed -1, not the current
                        ' MinLength.
                        Me.MinLength = CType(Utils.DeserializeProperty(entry, GetType(System.Int32), -1), Integer)
                    Case "MaxValueExclusive"
                        Me.MaxValueExclusive = Utils.DeserializeObjectProperty(entry)
                    Case "MinValueExclusive"
                        Me.MinValueExclusive = Utils.DeserializeObjectProperty(entry)

                    Case "RegexPattern"
                        ' TryCast turns a stored value that is not a string into Nothing, where
                        ' CType would throw.
                        Me.RegexPattern = TryCast(Utils.DeserializeProperty(entry, GetType(System.String), Nothing), System.String)

                    Case "XsdSuppliedConstraints"
                        ' DirectCast needs the stored value to already be an XsdConstraintFlags;
                        ' no conversion is attempted.
                        Me.XsdSuppliedConstraints = DirectCast(Utils.DeserializeProperty(entry, GetType(XsdConstraintFlags), Me._xsdSuppliedConstraints), XsdConstraintFlags)

                    Case "GroupByMode"
                        Me.GroupByMode = CType(Utils.DeserializeProperty(entry, GetType(GroupByMode), Me._groupByMode), GroupByMode)

                    Case "SortComparisonType"
                        Me.SortComparisonType = CType(Utils.DeserializeProperty(entry, GetType(SortComparisonType), Me._sortComparisonType), SortComparisonType)
                End Select
            End While

        End Sub

#End Region ' Deserialization Constructor

#End Region ' Methods

#Region "Private Vars"

        ' Private data members...
        '
        Protected propertyDescriptor As PropertyDescriptor = Nothing

        ''' <summary>
        ''' Display order within the band; 0 is the first column.
        ''' </summary>
        Friend index As Integer = 0               ' Determines how columns are displayed (0 is first)...
        Private _width As Integer = 0             ' # of characters wide
        ''' <summary>
        ''' Tells an explicitly set width apart from the default 0 in _width.
        ''' </summary>
        Private hasWidthSet As Boolean = False    ' used to check whether width has explicitly been set by the user
        Private level As Integer = 0              ' Level in band structure
        Private comparer As ColumnComparer = Nothing
        Private groupByEvaluator As Object = Nothing

        Private format As String = Nothing        ' .NET format string
        Private formatInfo As IFormatInfo = Nothing

        ' Activation is initialized to AllowEdit.
        '
        Private activation As Activation = Activation.AllowEdit

        Private characterCasing As CharacterCasing = CharacterCasing.Normal

        ''' <summary>
        ''' String unless the stored data or binding says otherwise.
        ''' </summary>
        Private dataType As Type = GetType(System.String)

        ''' <summary>
        ''' All three mask modes start as Raw.
        ''' </summary>
        Private _maskClipMode As UltraWinMaskedEdit.MaskMode = UltraWinMaskedEdit.MaskMode.Raw ' Determines whether the literal characters in the Mask property are stored in the Text/Value property.
        Private _maskDataMode As UltraWinMaskedEdit.MaskMode = UltraWinMaskedEdit.MaskMode.Raw ' Determines the value returned by the Text property and how characters entered into the edit box are interpreted.
        Private _maskDisplayMode As UltraWinMaskedEdit.MaskMode = UltraWinMaskedEdit.MaskMode.Raw ' Determines whether literal characters appear in the Value property.

        Private parsedMask As MaskInfo = Nothing

        Private tabStop As Boolean = True
        Private sortIndicator As SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.None
        Private isGroupByColumn As Boolean = False

        Private tempIsGroupByColumn As Boolean = False

        ' Version of the group-by hierarchy.
        '
        Private groupByHierarchyVersion As Integer = 0

        Private allowGroupBy As DefaultableBoolean = DefaultableBoolean.Default

        ''' <summary>
        ''' Default prompt character for masked input.
        ''' </summary>
        Private _promptChar As Char = "_"c
        Private _padChar As Char = " "c       ' Character used to pad part of a masked field that the user has not filled in.

        ' Min and max width of the column when the columns are resized via the proportional
        ' resize or fixed resize.

        ''' <summary>
        ''' Starts at 1, so a new column spans a single column position.
        ''' </summary>
        Private _colSpan As Integer = 1            ' Horizontal (column) span
        'Helper fields for drag rearrange
        Private widthDuringDrag As Integer = 0
        Private relativeOrigin As Integer = 0
        ' Tracks if width was explicitly set by the user thru the designer or programatically.
        '

        ''' <summary>
        ''' Set by the IsBound entry when a layout is loaded.
        ''' </summary>
        Private bound As Boolean = False                ' True if bound to a DataSource.
        Private firstItemInLevel As Boolean = False     ' Set to true only for an item in the column collection which is the first visible column in that level
        Private lastItemInLevel As Boolean = False      ' Set to true only for an item in the column collection which is the last visible column in that level

        ' Collections

        Private maskLiteralsAppearanceHolder As AppearanceHolder = Nothing

        Private group As UltraGridGroup = Nothing
        Private header As ColumnHeader = Nothing

        ' Column Syncronization
        ' 
        Private prevLinkedColumn As UltraGridColumn = Nothing
        Private nextLinkedColumn As UltraGridColumn = Nothing
        Private isSynchronized As Boolean = False       ' True if the column's scrollbar and other attributes are maintained with another column.
        Private synchronizedWidth As Integer = 0        ' Width if another column is syncronized with this one (with ProportionalResize).

        Private valueListId As Integer = 0

        Private unboundRelativePosition As Integer = 0           ' For unbound columns

        ''' <summary>
        ''' -1 means not sorted; 0 and up is the position among the sort columns.
        ''' </summary>
        Private sortIndex As Integer = -1               '-1 indicates the column is not being sorted on.
        Private groupId As Integer = 0                  'this is the id generated by the columnrow collection when a column is assigned to a group
        ''' <summary>
        ''' -1 means the column is in no group.
        ''' </summary>
        Private indexInGroup As Integer = -1            'this is the index of the column you can use with this.Group.Columns

        Private cachedCardLabelSize As System.Drawing.Size = System.Drawing.Size.Empty

        Private cachedCellWidthDefault As Integer = 0

        Private nullText As String = Nothing

        ' Default filter row cell allow row filtering.
        ' 
        Private allowRowFiltering As DefaultableBoolean = DefaultableBoolean.Default

        Private allowRowSummaries As AllowRowSummaries = Infragistics.Win.UltraWinGrid.AllowRowSummaries.Default

        Private editorOwnerInfo As _EditorOwnerInfo = Nothing
        Private embeddableEditor As EmbeddableEditorBase = Nothing
        Private editorControl As Control = Nothing
        Private lastEmbeddableEditor As EmbeddableEditorBase = Nothing
        Private defaultEditorWithCombo As EmbeddableEditorBase = Nothing
        ''' <summary>
        ''' Starts True, so the default editor is built on first use rather than here.
        ''' </summary>
        Private defaultEditorDirtyFlag As Boolean = True
        Private verifyEditorVersionNumber As Integer = 0

        ' Name of the column's editor control.
        '
        Private editorControlName As String = Nothing

        Private cellChildElementsCacheVersion As Int32 = 0

        Private rowLayoutColumnInfo As RowLayoutColumnInfo = Nothing

        ' Cache whether an image cell exists, instead of iterating 
        ' the rows collection all the time
        ' 
        Private shouldCheckForImageCellValue As Boolean = True

        Private cachedIsChaptered As Boolean = False

        Private useEditorMaskSettings As Boolean = False

        ' Formulas
        Private formulaHolder As FormulaHolder = Nothing
        Private formulaErrorValue As Object = Nothing
        Private formulaErrorAppearanceHolder As AppearanceHolder = Nothing

        ' GroupBy Row Extras
        Private groupByComparer As GroupByColumnComparer = Nothing

        Private inValueListSet As Boolean = False

        ' Merged Cell
        Private mergedCellAppearanceHolder As AppearanceHolder = Nothing
        Private mergedCellStyle As MergedCellStyle = Infragistics.Win.UltraWinGrid.MergedCellStyle.Default
        Private mergedCellEvaluationType As MergedCellEvaluationType = Infragistics.Win.UltraWinGrid.MergedCellEvaluationType.Default
        Private mergedCellContentArea As MergedCellContentArea = Infragistics.Win.UltraWinGrid.MergedCellContentArea.Default
        Private mergedCellEvaluator As IMergedCellEvaluator = Nothing

        Private supportDataErrorInfo As DefaultableBoolean = DefaultableBoolean.Default

        ' Filtering
        Private filterEvaluationTrigger As FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.Default
        Private filterOperandStyle As FilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.Default
        Private filterOperatorDefaultValue As FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Default
        Private filterOperatorDropDownItems As FilterOperatorDropDownItems = Infragistics.Win.UltraWinGrid.FilterOperatorDropDownItems.Default
        Private filterOperatorLocation As FilterOperatorLocation = Infragistics.Win.UltraWinGrid.FilterOperatorLocation.Default
        Private filterCellAppearanceHolder As AppearanceHolder = Nothing
        Private filterOperatorAppearanceHolder As AppearanceHolder = Nothing

        ' For the filter embeddable editors we use a specialized editor owner info
        ' that does not return value based owner settings, format settings etc...
        ' 
        Private filterOperandEditorOwnerInfo As EmbeddableEditorOwnerWithGridColumnInfo = Nothing
        Private filterOperatorEditorOwnerInfo As EmbeddableEditorOwnerWithGridColumnInfo = Nothing

        ' Caching defaults
        Private cachedDefaultFilterOperatorDefaultValue As FilterOperatorDefaultValue? = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Default
        Private cachedDefaultFilterOperatorDropDownItems As FilterOperatorDropDownItems? = Infragistics.Win.UltraWinGrid.FilterOperatorDropDownItems.Default
        Private cachedDefaultFilterOperandStyle As FilterOperandStyle? = Infragistics.Win.UltraWinGrid.FilterOperandStyle.Default
        Private cachedDefaultFilterOperatorLocation As FilterOperatorLocation? = Infragistics.Win.UltraWinGrid.FilterOperatorLocation.Default

        Private filterComparisonType As FilterComparisonType = Infragistics.Win.UltraWinGrid.FilterComparisonType.Default

        ' Version number of the FilterConditions collection.
        ' 
        Private verifiedFilterRowCacheVersion As Integer = -1

        ' Utility fields for caching values calculated by GetDataColumn.
        ' 

        Private valueConstraint As ValueConstraint = Nothing

        ''' <summary>
        ''' 0 means no XSD constraint flags are set.
        ''' </summary>
        Private _xsdSuppliedConstraints As XsdConstraintFlags = 0

        Private verifiedColumnHeaderHeightVersionNumber As Int32 = 0

        ' Enhanced Column Sorting

        ' Cached elements' appearances.
        ' 
        ' --------------------------------------------------------------------------------------------
        Private cellAppearanceCacheSequence As Int32 = 0
        ''' <summary>
        ''' Sequence numbers for the two appearance caches.
        ''' </summary>
        Private selectedCellAppearanceCacheSequence As Int32 = 0
        Private cellAppearanceCache As CellAppearanceCacheEntry = Nothing
        Private selectedCellAppearanceCache As SelectedCellAppearanceCacheEntry = Nothing
        ' --------------------------------------------------------------------------------------------

        Private verifiedGrandVersion_CellDisplayStyle As Int32 = 0
        Private cachedColumnCellDisplayStyle As CellDisplayStyle = Infragistics.Win.UltraWinGrid.CellDisplayStyle.Default

#End Region 'Private Vars

    End Class

End Namespace
