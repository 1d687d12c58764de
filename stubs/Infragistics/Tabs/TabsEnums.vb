' Stand-in for the control vendor's tab enumerations (Infragistics.Win.UltraWinTabs), which are not in the code base.
' Written from the callers in Infragistics (UltraWinTabs, UltraWinTabControl, UltraWinTabbedMdi): only the members they use.

Namespace Infragistics.Win

    ''' <summary>The corners and sides of a rectangle an element rounds or draws.</summary>
    <Flags()> _
    Public Enum Corners
        None = 0
        TopLeft = 1
        TopRight = 2
        BottomLeft = 4
        BottomRight = 8
        Top = TopLeft Or TopRight
        Bottom = BottomLeft Or BottomRight
        Left = TopLeft Or BottomLeft
        Right = TopRight Or BottomRight
    End Enum

    ''' <summary>Where an item goes relative to another.</summary>
    Public Enum RelativePosition
        Before
        After
    End Enum

End Namespace

Namespace Infragistics.Win.UltraWinTabs

    ''' <summary>How a tab's caption turns, relative to the tab orientation's default.</summary>
    Public Enum CaptionOrientation
        [Default]
        DefaultPlus90
        DefaultPlus180
        DefaultPlus270
        Horizontal
        HorizontalPlus90
        HorizontalPlus180
        HorizontalPlus270
    End Enum

    Public Enum DefaultableTabScrollButtons
        [Default]
        None
        Always
    End Enum

    ''' <summary>Which way a drag over the scroll area scrolls the tabs.</summary>
    Public Enum DragScrollDirection
        None
        Previous
        [Next]
    End Enum

    ''' <summary>How far a tab scroll goes.</summary>
    Public Enum ScrollType
        Previous
        [Next]
        Reverse
        Forward
    End Enum

    Public Enum SelectTabDirection
        FirstVisibleTab
        LastVisibleTab
        NextVisibleTab
        PreviousVisibleTab
    End Enum

End Namespace

Namespace Infragistics.Win.UltraWinTabControl

    Public Enum NavigationStyle
        [Default]
        AutoSelect
        ActivateOnly
    End Enum

    Public Enum SortDirection
        None
        Ascending
        Descending
    End Enum

    Public Enum ViewStyle
        [Default]
        Standard
        Office2003
        VisualStudio2005
    End Enum

    Public Enum UltraTabControlStyle
        [Default]
        Wizard
        PropertyPage
        StateButtons
        NotePage
        NotePageFlat
        VisualStudio2005
    End Enum

    Public Enum UltraTabControlAction
        ActivateFirstTab
        ActivateLastTab
        ActivateNextTab
        ActivatePreviousTab
        ActivateTabNextPage
        ActivateTabNextRow
        ActivateTabPreviousPage
        ActivateTabPreviousRow
        NavigateDown
        NavigateLeft
        NavigateNextRow
        NavigateNextTab
        NavigatePageDown
        NavigatePageUp
        NavigatePreviousRow
        NavigatePreviousTab
        NavigateRight
        NavigateToFirstTab
        NavigateToLastTab
        NavigateUp
        SelectActiveTab
        SelectFirstTab
        SelectLastTab
        SelectNextTab
        SelectPreviousTab
        SelectTabNextPage
        SelectTabNextRow
        SelectTabPreviousPage
        SelectTabPreviousRow
    End Enum

    ''' <summary>The states a key action mapping asks for.</summary>
    <Flags()> _
    Public Enum UltraTabControlStates
        Active = &H1
        ActiveTabIsSelected = &H2
        AreTabsDisplayed = &H4
        First = &H8
        InFirstRow = &H10
        InLastRow = &H20
        IsControl = &H40
        IsMultiRow = &H80
        IsTabStrip = &H100
        Last = &H200
        TabsDisplayed = &H400
        VerticalOrientation = &H800
    End Enum

    Public Enum UltraTabControlEventGroup
        AllEvents
        BeforeEvents
        AfterEvents
    End Enum

    Public Enum UltraTabControlEventId
        ActiveTabChanged
        ActiveTabChanging
        MouseEnterElement
        MouseLeaveElement
        PerformedAction
        PerformingAction
        SelectedTabChanged
        SelectedTabChanging
        TabDataInitialized
        TabMoved
        TabMoving
        TabPageResized
        TabScrolled
        TabScrolling
    End Enum

End Namespace

Namespace Infragistics.Win.UltraWinTabbedMdi

    Public Enum ViewStyle
        [Default]
        Standard
        Office2003
        VisualStudio2005
    End Enum

    Public Enum MaximizedMdiTabGroupDisplayStyle
        CompressUnmaximizedGroups
        ShowMaximizedGroupOnly
    End Enum

    Public Enum MdiClientBorderStyle
        None
        Solid
    End Enum

    Public Enum MdiTabCloseAction
        [Default]
        Close
        Hide
        None
    End Enum

    Public Enum MdiTabDragStyle
        [Default]
        None
        WithinGroup
        WithinAndAcrossGroups
    End Enum

    Public Enum MdiTabDropAction
        None
        TabGroup
        NewHorizontalGroup
        NewVerticalGroup
        ContextMenu
    End Enum

    Public Enum MdiTabGroupPosition
        First
        Last
        [Next]
        Previous
    End Enum

    Public Enum MdiTabPosition
        First
        Last
        [Next]
        Previous
    End Enum

    Public Enum MdiTabContextMenu
        [Default]
        Reposition
    End Enum

    ''' <summary>The items of a tab's context menus.</summary>
    <Flags()> _
    Public Enum MdiTabMenuItems
        Close = &H1
        CloseSeparator = &H2
        Maximize = &H4
        MaximizeSeparator = &H8
        NewHorizontalGroup = &H10
        NewVerticalGroup = &H20
        MoveToNextGroup = &H40
        MoveToPreviousGroup = &H80
        Cancel = &H100
        CancelSeparator = &H200
    End Enum

    Public Enum SplitterBarEventIds
        SplitterDragged
        SplitterDragging
        SplitterMove
    End Enum

    Public Enum TabbedMdiEventIds
        InitializeContextMenu
        InitializeTab
        InitializeTabGroup
        MouseEnterElement
        MouseLeaveElement
        RestoreTab
        SplitterDragged
        SplitterDragging
        StoreTab
        TabActivated
        TabClosed
        TabClosing
        TabDisplayed
        TabDisplaying
        TabDragOver
        TabDragging
        TabDropped
        TabGroupResized
        TabGroupResizing
        TabGroupScrolled
        TabGroupScrolling
        TabMoved
        TabMoving
        TabSelected
        TabSelecting
    End Enum

    Public Enum TabbedMdiPropertyIds
        ActiveTabAppearance
        AllowClose
        AllowDrag
        AllowDrop
        AllowHorizontalTabGroups
        AllowMaximize
        AllowNestedTabGroups
        AllowVerticalTabGroups
        Appearance
        Appearances
        AutoSelect
        AutoSelectDelay
        BorderColor
        BorderStyle
        ButtonStyle
        CloseButtonAppearance
        DisplayFormIcon
        Extent
        HiddenTabs
        HotTrack
        HotTrackTabAppearance
        ImageList
        ImageSize
        ImageTransparentColor
        InterTabSpacing
        IsActiveTabGroupMaximized
        MaxTabGroups
        MaxTabWidth
        MaximizedTabGroupDisplayStyle
        MdiTab
        MdiTabGroup
        MinTabWidth
        Orientation
        PersistedInfo
        ScrollArrowStyle
        ScrollButtonAppearance
        ScrollButtonTypes
        ScrollButtons
        ScrollTrackAppearance
        ScrollTrackExtent
        SelectedTabAppearance
        Settings
        ShowButtonSeparators
        ShowCloseButton
        ShowPartialTabs
        ShowTabListButton
        ShowToolTips
        SpaceAfterTabs
        SpaceBeforeTabs
        SplitterAppearance
        SplitterBorderStyle
        SplitterWidth
        TabAppearance
        TabAreaAppearance
        TabAreaMargins
        TabButtonStyle
        TabCloseAction
        TabGroupSettings
        TabGroups
        TabHeight
        TabListButtonAppearance
        TabOrientation
        TabPadding
        TabSettings
        TabSizing
        TabStyle
        TabWidth
        Tabs
        TabsPerRow
        Text
        TextOrientation
        ToolTip
        UseMnemonics
        ViewStyle
    End Enum

End Namespace
