' Stand-in for the control vendor's grid enums (Infragistics.Win.UltraWinGrid), which are not in the code base.
' Written from the callers in Infragistics' UltraWinGrid folder: the values they name.

Namespace Infragistics.Win.UltraWinGrid

    Public Enum Activation
        [AllowEdit]
        [ActivateOnly]
        [NoEdit]
        [Disabled]
    End Enum

    Public Enum AllowAddNew
        [Default]
        [Yes]
        [No]
        [TemplateOnBottom]
        [TemplateOnTop]
        [TemplateOnTopWithTabRepeat]
        [FixedAddRowOnTop]
        [FixedAddRowOnBottom]
    End Enum

    Public Enum AllowColMoving
        [Default]
        [NotAllowed]
        [WithinBand]
        [WithinGroup]
    End Enum

    Public Enum AllowColSizing
        [Default]
        [None]
        [Free]
        [Synchronized]
    End Enum

    Public Enum AllowColSwapping
        [Default]
        [NotAllowed]
        [WithinBand]
        [WithinGroup]
    End Enum

    Public Enum AllowGroupMoving
        [Default]
        [NotAllowed]
        [WithinBand]
    End Enum

    Public Enum AllowGroupSwapping
        [Default]
        [NotAllowed]
        [WithinBand]
    End Enum

    Public Enum AllowRowSummaries
        [Default]
        [False]
        [True]
    End Enum

    Public Enum AutoFitStyle
        [Default]
        [None]
        [ResizeAllColumns]
        [ExtendLastColumn]
    End Enum

    Public Enum BandOrigin
        [RowSelector]
        [RowCellArea]
        [PreRowArea]
    End Enum

    Public Enum ButtonDisplayStyle
        [OnMouseEnter]
        [Never]
        [Always]
        [OnRowActivate]
    End Enum

    ''' <summary>The scroll bars of the grid's scroll regions.</summary>
    Public Enum Scrollbars
        [Default]
        None
        Horizontal
        Vertical
        Both
        Automatic
    End Enum

    Public Enum CardScrollbars
        [None]
        [Horizontal]
    End Enum

    Public Enum CardStyle
        [StandardLabels]
        [MergedLabels]
        [Compressed]
        [VariableHeight]
    End Enum

    Public Enum CellClickAction
        [Default]
        [Edit]
        [RowSelect]
        [CellSelect]
        [EditAndSelectText]
    End Enum

    Public Enum CellDisplayStyle
        [Default]
        [PlainText]
        [FullEditorDisplay]
        [FullEditing]
    End Enum

    Public Enum ColumnAutoSizeMode
        [SiblingRowsOnly]
        [AllRowsInBand]
        [None]
        [Default]
    End Enum

    Public Enum ColumnClipMode
        [Default]
        [ExcludeHidden]
        [IncludeHidden]
    End Enum

    Public Enum ColumnSizingArea
        [Default]
        [HeadersOnly]
        [CellsOnly]
        [EntireColumn]
    End Enum

    Public Enum ComboEventIds
        [InitializeLayout]
        [AfterDropDown]
        [AfterCloseUp]
        [BeforeDropDown]
        [InitializeRow]
        [RowSelected]
        [ValueChanged]
        [ItemNotInList]
        [FilterRow]
        [AfterSortChange]
        [BeforeSortChange]
        [AfterColPosChanged]
        [BeforeColPosChanged]
        [BeforeRowFilterDropDown]
        [BeforeRowFilterChanged]
        [AfterRowFilterChanged]
        [BeforeCustomRowFilterDialog]
        [BeforeRowFilterDropDownPopulate]
        [InitializeEditorButtonCheckState]
        [EditorButtonClick]
        [BeforeEditorButtonDropDown]
        [AfterEditorButtonCloseUp]
        [EditorSpinButtonClick]
        [BeforeEditorButtonCheckStateChanged]
        [AfterEditorButtonCheckStateChanged]
        [FilterCellValueChanged]
        [InitializeRowsCollection]
        [MouseEnterElement]
        [MouseLeaveElement]
    End Enum

    Public Enum ComboSelectedItemChangeContext
        [Text]
        [SelectedIndex]
        [Value]
        [SelectedRow]
    End Enum

    Public Enum CommonEventIds
        [AfterSortChange]
        [BeforeSortChange]
        [FilterRow]
        [BeforeColPosChanged]
        [AfterColPosChanged]
        [BeforeRowFilterDropDown]
        [AfterRowFilterChanged]
        [BeforeRowFilterChanged]
        [BeforeCustomRowFilterDialog]
        [BeforeRowFilterDropDownPopulate]
        [FilterCellValueChanged]
        [InitializeRowsCollection]
    End Enum

    Public Enum DropDownEventIds
        [InitializeLayout]
        [BeforeDropDown]
        [AfterDropDown]
        [AfterCloseUp]
        [RowSelected]
        [FilterRow]
        [AfterSortChange]
        [BeforeSortChange]
        [AfterColPosChanged]
        [BeforeColPosChanged]
        [BeforeRowFilterDropDown]
        [BeforeRowFilterChanged]
        [AfterRowFilterChanged]
        [BeforeCustomRowFilterDialog]
        [BeforeRowFilterDropDownPopulate]
        [FilterCellValueChanged]
        [InitializeRowsCollection]
        [MouseEnterElement]
        [MouseLeaveElement]
        [InitializeRow]
    End Enum

    Public Enum FilterClearButtonLocation
        [Cell]
        [RowAndCell]
        [Row]
    End Enum

    Public Enum FilterComparisionOperator
        [Equals]
        [NotEquals]
        [Custom]
        [Match]
        [LessThan]
        [LessThanOrEqualTo]
        [GreaterThan]
        [GreaterThanOrEqualTo]
        [Like]
        [NotLike]
        [DoesNotMatch]
        [StartsWith]
        [DoesNotStartWith]
        [EndsWith]
        [DoesNotEndWith]
        [Contains]
        [DoesNotContain]
    End Enum

    Public Enum FilterComparisonType
        [Default]
        [CaseSensitive]
        [CaseInsensitive]
    End Enum

    Public Enum FilterEvaluationTrigger
        [Default]
        [OnCellValueChange]
        [OnLeaveRow]
        [OnEnterKeyOrLeaveRow]
        [OnLeaveCell]
        [OnEnterKeyOrLeaveCell]
    End Enum

    Public Enum FilterOperandStyle
        [Default]
        [Disabled]
        [DateTimePicker]
        [MaskedEdit]
        [UseColumnEditor]
        [Combo]
        [None]
        [DropDownList]
    End Enum

    <Flags()> _
    Public Enum FilterOperatorDropDownItems
        [Default] = 0
        [Equals] = 1
        [NotEquals] = 2
        [LessThan] = 4
        [LessThanOrEqualTo] = 8
        [GreaterThan] = 16
        [GreaterThanOrEqualTo] = 32
        [None] = 0
        [Like] = 64
        [Match] = 128
        [StartsWith] = 256
        [Contains] = 512
        [EndsWith] = 1024
        [DoesNotStartWith] = 2048
        [DoesNotContain] = 4096
        [DoesNotEndWith] = 8192
        [DoesNotMatch] = 16384
        [NotLike] = 32768
        [All] = 65535
    End Enum

    Public Enum FilterOperatorDefaultValue
        [Default]
        [Equals]
        [StartsWith]
    End Enum

    Public Enum FilterOperatorLocation
        [Default]
        [WithOperand]
        [Hidden]
        [AboveOperand]
    End Enum

    Public Enum FilterUIType
        [Default]
        [FilterRow]
        [HeaderIcons]
    End Enum

    Public Enum FixedRowIndicator
        [Default]
        [None]
        [Button]
    End Enum

    Public Enum FixedRowSortOrder
        [Default]
        [Sorted]
        [FixOrder]
    End Enum

    Public Enum FixedRowStyle
        [Top]
        [Default]
        [Bottom]
    End Enum

    Public Enum FormulaRowIndexSource
        [Default]
        [ListIndex]
        [RowIndex]
        [VisibleIndex]
    End Enum

    Public Enum GroupByBoxStyle
        [Full]
        [Compact]
    End Enum

    Public Enum GroupByMode
        [Default]
        [Value]
        [Text]
        [Date]
        [FirstCharacter]
    End Enum

    <Flags()> _
    Public Enum GroupByRowExpansionStyle
        [Default] = 0
        [ExpansionIndicatorAndDoubleClick] = 1
        [Disabled] = 2
    End Enum

    Public Enum GroupByRowInitialExpansionState
        [Default]
        [Collapsed]
        [Expanded]
    End Enum

    Public Enum GroupBySummaryDisplayStyle
        [Default]
        [Text]
        [SummaryCells]
    End Enum

    Public Enum HeaderClickAction
        [Default]
        [SortMulti]
        [ExternalSortSingle]
        [SortSingle]
        [ExternalSortMulti]
        [Select]
    End Enum

    <Flags()> _
    Public Enum IncludeRowTypes
        [DataRowsOnly] = 0
        [SpecialRows] = 1
    End Enum

    Public Enum LabelPosition
        [LabelOnly]
        [Left]
        [Top]
        [Right]
        [Bottom]
        [None]
        [Default]
    End Enum

    Public Enum LoadStyle
        [Default]
        [PreloadRows]
        [LoadOnDemand]
    End Enum

    Public Enum MergedCellContentArea
        [Default]
        [VisibleRect]
        [VirtualRect]
    End Enum

    Public Enum MergedCellEvaluationType
        [Default]
        [MergeSameValue]
        [MergeSameText]
    End Enum

    Public Enum MergedCellStyle
        [Default]
        [Never]
        [OnlyWhenSorted]
    End Enum

    Public Enum NavigateType
        [Above]
        [Below]
        [Bottommost]
        [First]
        [Last]
        [Next]
        [Prev]
        [Topmost]
    End Enum

    Public Enum NewBandLoadStyle
        [Hide]
        [Show]
    End Enum

    Public Enum NewColumnLoadStyle
        [Show]
        [Hide]
    End Enum

    Public Enum Nullable
        [Automatic]
        [Null]
        [EmptyString]
        [Nothing]
        [Disallow]
    End Enum

    <Flags()> _
    Public Enum PosChanged
        [Moved] = 1
        [Sized] = 2
        [Swapped] = 4
    End Enum

    <Flags()> _
    Public Enum PropertyCategories
        [General] = 1
        [Groups] = 2
        [SortedColumns] = 4
        [Bands] = 8
        [Summaries] = 16
        [ColumnFilters] = 32
        [ValueLists] = 64
        [All] = 127
    End Enum

    Public Enum RefreshRow
        [None]
        [RefreshDisplay]
        [FireInitializeRow]
        [ReloadData]
    End Enum

    Public Enum RowArea
        [RowSelectorArea]
        [RowPreviewArea]
        [Cell]
        [CellArea]
        [GroupByRowArea]
    End Enum

    Public Enum RowConnectorStyle
        [Default]
        [None]
        [Dotted]
        [Dashed]
        [Solid]
        [Inset]
        [Raised]
    End Enum

    Public Enum RowFilterAction
        [Default]
        [HideFilteredOutRows]
        [DisableFilteredOutRows]
        [AppearancesOnly]
    End Enum

    Public Enum RowFilterMode
        [Default]
        [AllRowsInBand]
        [SiblingRowsOnly]
    End Enum

    Public Enum RowLayoutLabelStyle
        [Separate]
        [WithCellData]
    End Enum

    Public Enum RowLayoutSizing
        [Default]
        [None]
        [Horizontal]
        [Vertical]
        [Both]
    End Enum

    <Flags()> _
    Public Enum RowPropertyCategories
        [RowSizing] = 1
        [None] = 0
        [All] = 1
    End Enum

    Public Enum RowSelectorHeaderStyle
        [Default]
        [None]
        [SeparateElement]
        [ExtendFirstColumn]
        [ColumnChooserButton]
    End Enum

    Public Enum RowSelectorNumberStyle
        [Default]
        [None]
        [RowIndex]
        [VisibleIndex]
        [ListIndex]
    End Enum

    Public Enum RowSizing
        [Default]
        [Fixed]
        [Free]
        [Sychronized]
        [AutoFixed]
        [AutoFree]
    End Enum

    Public Enum RowSizingArea
        [Default]
        [RowSelectorsOnly]
        [RowBordersOnly]
        [EntireRow]
    End Enum

    Public Enum ScrollbarVisibility
        [Check]
        [Visible]
        [Hidden]
    End Enum

    Public Enum ScrollStyle
        [Deferred]
        [Immediate]
    End Enum

    Public Enum Scrollbar
        [Default]
        [Hide]
        [Show]
        [ShowIfNeeded]
    End Enum

    Public Enum SelectChange
        [Band]
        [Row]
        [Cell]
        [Column]
    End Enum

    Public Enum SelectType
        [Default]
        [None]
        [Single]
        [Extended]
        [ExtendedAutoDrag]
        [SingleAutoDrag]
    End Enum

    Public Enum ShowBandLabels
        [Default]
        [None]
        [IntermediateBandsOnly]
        [All]
        [AllWithGroupByColumnsOnly]
    End Enum

    Public Enum ShowExpansionIndicator
        [Default]
        [Always]
        [Never]
        [CheckOnExpand]
        [CheckOnDisplay]
    End Enum

    Public Enum SizingMode
        [Free]
        [Fixed]
    End Enum

    Public Enum SortComparisonType
        [Default]
        [CaseSensitive]
        [CaseInsensitive]
    End Enum

    Public Enum SortIndicator
        [Ascending]
        [Descending]
        [None]
        [Disabled]
    End Enum

    Public Enum SpecialRowSeparator
        [Default]
        [None]
        [TemplateAddRow]
        [FilterRow]
        [FixedRows]
        [SummaryRow]
        [All]
    End Enum

    <Flags()> _
    Public Enum SummaryDisplayAreas
        [None] = 0
        [Top] = 1
        [Bottom] = 2
        [InGroupByRows] = 4
        [TopFixed] = 8
        [BottomFixed] = 16
        [GroupByRowsFooter] = 32
    End Enum

    Public Enum SupportDataErrorInfo
        [None]
        [RowsAndCells]
        [RowsOnly]
        [CellsOnly]
    End Enum

    Public Enum TabNavigation
        [NextCell]
        [NextControl]
        [NextControlOnLastCell]
    End Enum

    Public Enum TipStyle
        [Default]
        [Show]
        [Hide]
    End Enum

    Public Enum UltraComboAction
        [ToggleDropdown]
        [Dropdown]
        [CloseDropdown]
        [FirstRow]
        [LastRow]
        [NextRow]
        [PrevRow]
        [PageDown]
        [PageUp]
    End Enum

    Public Enum UltraComboStyle
        [DropDown]
        [DropDownList]
    End Enum

    Public Enum UltraGridAction
        [NextRow]
        [FirstRowInGrid]
        [LastRowInGrid]
        [PrevRow]
        [PageDownRow]
        [PageUpRow]
        [PageUpCell]
        [PageDownCell]
        [NextCell]
        [NextCellByTab]
        [PrevCell]
        [PrevCellByTab]
        [AboveCell]
        [BelowCell]
        [FirstRowInBand]
        [LastRowInBand]
        [ExpandRow]
        [CollapseRow]
        [NextRowByTab]
        [PrevRowByTab]
        [AboveRow]
        [BelowRow]
        [ToggleCheckbox]
        [ToggleCellSel]
        [ToggleRowSel]
        [DeactivateCell]
        [ActivateCell]
        [NextCellInBand]
        [PrevCellInBand]
        [FirstCellInRow]
        [LastCellInRow]
        [FirstCellInBand]
        [LastCellInBand]
        [FirstCellInGrid]
        [LastCellInGrid]
        [UndoCell]
        [UndoRow]
        [ToggleDropdown]
        [ToggleEditMode]
        [EnterEditModeAndDropdown]
        [NextRegion]
        [PrevRegion]
        [DeleteRows]
        [CommitRow]
        [EnterEditMode]
        [ExitEditMode]
    End Enum

    Public Enum UseScrollWindow
        [Both]
        [VerticalOnly]
        [HorizontalOnly]
    End Enum

    Public Enum ViewStyle
        [SingleBand]
        [MultiBand]
    End Enum

    Public Enum ViewStyleBand
        [OutlookGroupBy]
        [Horizontal]
        [Vertical]
    End Enum

    <Flags()> _
    Public Enum ViewStyleSpecialFlags
        [DrawShortParentConnector] = 1
        [DrawLongParentConnector] = 2
    End Enum

    Public Enum VisibleRelation
        [First]
        [Last]
        [Next]
        [Previous]
    End Enum

    Public Enum [Case]
        [Unchanged]
        [Upper]
        [Lower]
    End Enum

    <Flags()> _
    Public Enum UltraComboState
        None = 0
        IsDroppedDown = 1
        Row = 2
        Editable = 4
    End Enum

    <Flags()> _
    Public Enum XsdConstraintFlags
        [DefaultValue] = 1
        [FixedValue] = 2
        [MaxLength] = 4
        [MaxExclusive] = 8
        [MinLength] = 16
        [MinExclusive] = 32
        [RegexPattern] = 64
        [Enumeration] = 128
        [MinInclusive] = 256
        [MaxInclusive] = 512
        [None] = 0
        [Nullable] = 1024
        [MinRows] = 2048
        [MaxRows] = 4096
    End Enum

    Public Enum PropertyIds
        [Bands]
        [Case]
        [ReadOnly]
        [DefaultCellValue]
        [ShowInkButton]
        [ShowCalculatingText]
        [Formula]
        [FormulaErrorAppearance]
        [FormulaErrorValue]
        [MergedCellAppearance]
        [MergedCellContentArea]
        [MergedCellStyle]
        [MergedCellEvaluationType]
        [MergedCellEvaluator]
        [SupportDataErrorInfo]
        [FilterEvaluationTrigger]
        [FilterOperandStyle]
        [FilterOperatorDropDownItems]
        [FilterOperatorLocation]
        [FilterOperatorDefaultValue]
        [FilterCellAppearance]
        [FilterOperatorAppearance]
        [Selected]
        [Appearance]
        [Hidden]
        [BorderStyle]
        [ButtonConnectorStyle]
        [ButtonConnectorColor]
        [Prompt]
        [HiddenWhenGroupBy]
        [BandLabelAppearance]
        [GroupByBox]
        [PromptAppearance]
        [BandLabelBorderStyle]
        [ShowBandLabels]
        [GroupByBoxStyle]
        [FilterComparisonType]
        [MaxLengthColumn]
        [MaxValueExclusive]
        [MinLengthColumn]
        [MinValueExclusive]
        [RegexPattern]
        [GroupByMode]
        [SortComparisonType]
        [LabelPosition]
        [LabelSpan]
        [MinimumLabelSize]
        [PreferredLabelSize]
        [MinimumCellSize]
        [PreferredCellSize]
        [OriginX]
        [OriginY]
        [SpanX]
        [SpanY]
        [WeightX]
        [WeightY]
        [CellInsets]
        [LabelInsets]
        [Override]
        [CardView]
        [AddButtonCaption]
        [AddButtonToolTipText]
        [AutoPreviewField]
        [AutoPreviewEnabled]
        [AutoPreviewIndentation]
        [AutoPreviewMaxLines]
        [ColHeaderLines]
        [Width]
        [ColumnFormat]
        [Key]
        [Activation]
        [CellAppearance]
        [CellButtonAppearance]
        [ValueList]
        [AutoEdit]
        [AutoSizeEdit]
        [ButtonDisplayStyle]
        [GroupBySummaryValueAppearance]
        [SummaryValue]
        [ButtonAppearance]
        [CaptionAppearance]
        [AlphaBlendEnabled]
        [RowConnectorStyle]
        [RowConnectorColor]
        [Caption]
        [ColScrollRegions]
        [RowScrollRegions]
        [Scrollbar]
        [Remove]
        [Scrollbars]
        [AutoSize]
        [DisplayStyle]
        [DropDownStyle]
        [Padding]
        [CharacterCasing]
        [MaxLength]
        [LimitToList]
        [CaptionField]
        [AllowLabelSizing]
        [AllowSizing]
        [AutoFit]
        [CaptionLines]
        [LabelWidth]
        [MaxCardAreaRows]
        [MaxCardAreaCols]
        [ShowCaption]
        [CardStyle]
        [CardScrollbars]
        [SizingMode]
        [ColSpan]
        [MaskClipMode]
        [MaskDataMode]
        [MaskDisplayMode]
        [UseEditorMaskSettings]
        [DataType]
        [ProportionalResize]
        [LockedWidth]
        [MaskInput]
        [MaskLiteralsAppearance]
        [Nullable]
        [NullText]
        [PromptChar]
        [PadChar]
        [SortIndicator]
        [Style]
        [TabStop]
        [VertScrollBar]
        [SpecialRowPromptField]
        [IndentationGroupByRow]
        [IndentationGroupByRowExpansionIndicator]
        [MinRows]
        [MaxRows]
        [SplitterBarHorizontalAppearance]
        [SplitterBarVerticalAppearance]
        [ColumnScrollbarSmallChange]
        [LoadStyle]
        [CaptionVisible]
        [NewColumnLoadStyle]
        [NewBandLoadStyle]
        [PriorityScrolling]
        [FilterDropDownButtonImage]
        [FilterDropDownButtonImageActive]
        [SummaryButtonImage]
        [UseFixedHeaders]
        [FixedHeaderOnImage]
        [FixedHeaderOffImage]
        [FixedRowOnImage]
        [FixedRowOffImage]
        [Appearances]
        [InterBandSpacing]
        [Cell]
        [Cells]
        [Grid]
        [RowProperties]
        [ColumnClipMode]
        [FitWidthToPages]
        [MinWidth]
        [MaxWidth]
        [CellMultiLine]
        [Fixed]
        [ExclusiveColScrollRegion]
        [FixedHeaderIndicator]
        [Header]
        [RowLayoutColumnInfo]
        [ComparisionOperator]
        [CompareValue]
        [FilterConditions]
        [Add]
        [Clear]
        [Level]
        [ColumnAutoSizeMode]
        [CellDisplayStyle]
        [ColHeadersVisible]
        [Expandable]
        [Indentation]
        [GroupHeaderLines]
        [GroupHeadersVisible]
        [HeaderVisible]
        [LevelCount]
        [ScrollTipField]
        [CellSpacing]
        [CellPadding]
        [GroupByColumnHeaderAppearance]
        [HeaderAppearance]
        [CardCaptionAppearance]
        [ActiveCardCaptionAppearance]
        [SelectedCardCaptionAppearance]
        [ClearUnbound]
        [VisiblePosition]
        [Columns]
        [Group]
        [IsGroupByColumn]
        [AllowRowFiltering]
        [Groups]
        [CardSettings]
        [ColumnFilters]
        [Summaries]
    End Enum

    Public Enum ScrollBounds
        ScrollToLastItem
        ScrollToFill
    End Enum

    <Flags()> _
    Public Enum UltraGridState
        [InEdit] = 1
        [Cell] = 2
        [Row] = 4
        [RowExpanded] = 8
        [RowExpandable] = 16
        [LastRowInGrid] = 32
        [FirstRowInGrid] = 64
        [IsCheckbox] = 128
        [CellFirst] = 256
        [CellLast] = 512
        [IsDroppedDown] = 1024
        [RowDirty] = 2048
        [GroupByRow] = 4096
        [HasDropdown] = 8192
        [SwapDroppedDown] = 16384
        [FilterRow] = 32768
        [AddRow] = 65536
    End Enum

    Public Enum ColumnStyle
        [Default]
        Edit
        EditButton
        CheckBox
        TriStateCheckBox
        DropDown
        DropDownList
        DropDownValidate
        Button
        DropDownCalendar
    End Enum

    Public Enum FilterLogicalOperator
        [And]
        [Or]
    End Enum

    Public Enum GridEventIds
        InitializeLayout
        InitializeRow
        InitializeRowsCollection
        AfterCardsScroll
        AfterRowLayoutItemResized
        BeforeRowLayoutItemResized
        AfterRowsDeleted
        BeforeRowsDeleted
        DoubleClickRow
        [Error]
        SummaryValueChanged
        AfterSelectChange
        BeforeSelectChange
        AfterSortChange
        BeforeSortChange
        AfterRowFilterChanged
        BeforeRowFilterChanged
        FilterRow
        CellChange
        AfterCellUpdate
        BeforeCellUpdate
        AfterRowUpdate
        BeforeRowUpdate
        AfterRowInsert
        MouseEnterElement
        MouseLeaveElement
        CellListSelect
        BeforeCellListDropDown
    End Enum

    Public Enum SiblingRow
        First
        Last
        [Next]
        Previous
    End Enum

    Public Enum ChildRow
        First
        Last
    End Enum

    Public Enum SummaryType
        Average
        Count
        Custom
        Formula
        Maximum
        Minimum
        Sum
    End Enum

    Public Enum UpdateMode
        OnCellChangeOrLostFocus
        OnRowChangeOrLostFocus
        OnCellChange
        OnRowChange
        OnUpdate
    End Enum

    Public Enum DataErrorSource
        Unspecified
        CellUpdate
        RowUpdate
        RowAdd
        RowDelete
    End Enum

    Public Enum AddNewBoxStyle
        [Default]
        Standard
        Compact
    End Enum

    Public Enum AccessibleObjectId
        Control
        Textbox
    End Enum

    Public Enum FixedHeaderIndicator
        [Default]
        None
        Button
    End Enum

End Namespace
