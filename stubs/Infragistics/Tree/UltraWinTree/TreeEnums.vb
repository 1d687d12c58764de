' Stand-in for the control vendor's enums of the tree (Infragistics.Win.UltraWinTree) and of the core layout ones only
' the tree uses, not in the code base. Written from the tree's callers; compiled only with the tree (see App.vbproj).

Namespace Infragistics.Win

    Public Enum LayoutSizing
        [Default]
        None
        Horizontal
        Vertical
        Both
    End Enum

End Namespace

Namespace Infragistics.Win.UltraWinTree

    Public Enum ShowEditorButtons
        [Default]
        Never
        ActiveAndMouseOver
        Always
    End Enum

    Public Enum ShowExpansionIndicator
        [Default]
        Always
        Never
        CheckOnExpand
        CheckOnDisplay
    End Enum

    Public Enum SortType
        [Default]
        None
        Ascending
        Descending
    End Enum

    Public Enum TipStyleNode
        [Default]
        Show
        Hide
    End Enum

    Public Enum NodeConnectorStyle
        Dotted
        Solid
        Dashed
        None
    End Enum

    Public Enum NodeLayoutLabelPosition
        [Default]
        None
        LabelOnly
        Top
        Bottom
        Left
        Right
    End Enum

    Public Enum NodeLayoutLabelStyle
        [Default]
        Separate
        WithCellData
    End Enum

    Public Enum ColumnAutoSizeMode
        [Default]
        None
        VisibleNodes
        SiblingRowsOnly
        AllRowsInBand
    End Enum

    Public Enum AllowAutoDragExpand
        [Default]
        ExpandOnDragHover
        ExpandOnDragHoverWhenExpansionIndicatorVisible
        Never
    End Enum

    Public Enum NodeDoubleClickAction
        [Default]
        None
        ToggleExpansion
        ToggleCheckbox
    End Enum

    Public Enum NodeStyle
        [Default]
        Standard
        CheckBox
        CheckBoxTriState
        OptionButton
        Synchronized
    End Enum

    Public Enum SelectType
        [Default]
        None
        [Single]
        SingleAutoDrag
        Extended
        ExtendedAutoDrag
    End Enum

    Public Enum ShowBandNodes
        Always
        OnlyForSiblingBands
        Never
    End Enum

    Public Enum ViewStyle
        [Default]
        Standard
        OutlookExpress
        Grid
        FreeForm
    End Enum

End Namespace
