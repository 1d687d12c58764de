' Stand-in for the control vendor's grid interfaces (Infragistics.Win.UltraWinGrid), which are not in the code base.
' Written from the callers in Infragistics' UltraWinGrid folder (the members its classes implement and call).

Namespace Infragistics.Win.UltraWinGrid

    Public Interface ISelectionStrategyProvider
        ReadOnly Property SelectionStrategyCell() As SelectionStrategyBase
        ReadOnly Property SelectionStrategyColumn() As SelectionStrategyBase
        ReadOnly Property SelectionStrategyGroupByRow() As SelectionStrategyBase
        ReadOnly Property SelectionStrategyRow() As SelectionStrategyBase
    End Interface

    Public Interface IEditType
        ReadOnly Property EditType() As Type
        Property MaskInput() As String
        Property PadChar() As Char
        Property PromptChar() As Char
        Property Style() As ColumnStyle
    End Interface

    Public Interface IValueListsCollectionProvider
        ReadOnly Property Control() As System.Windows.Forms.Control
        ReadOnly Property ValueLists() As Infragistics.Win.ValueListsCollection
    End Interface

    Public Interface IGroupByEvaluator
    End Interface

    Public Interface IMergedCellEvaluator
    End Interface

    Public Interface ICustomSummaryCalculator
        Sub BeginCustomSummary(ByVal summarySettings As SummarySettings, ByVal rows As RowsCollection)
        Sub AggregateCustomSummary(ByVal summarySettings As SummarySettings, ByVal row As UltraGridRow)
        Function EndCustomSummary(ByVal summarySettings As SummarySettings, ByVal rows As RowsCollection) As Object
    End Interface

End Namespace
