' Stand-in for the control vendor's explorer bar enumerations (Infragistics.Win.UltraWinExplorerBar), which are not in
' the code base. Written from the callers in UltraWinExplorerBar: only the values they use.
Namespace Infragistics.Win.UltraWinExplorerBar

    ''' <summary>How the control lays out and behaves.</summary>
    Public Enum UltraExplorerBarStyle
        [Default]
        ExplorerBar
        Listbar
        OutlookNavigationPane
        Toolbox
        VisualStudio2005Toolbox
    End Enum

    ''' <summary>The look the control paints with.</summary>
    Public Enum UltraExplorerBarViewStyle
        [Default]
        Office2000
        Office2003
        VisualStudio2005
        XP
        XPExplorerBar
    End Enum

    ''' <summary>How a group shows its contents.</summary>
    Public Enum GroupStyle
        [Default]
        SmallImagesWithText
        SmallImages
        LargeImages
        LargeImagesWithText
        LargeImagesWithTextBelow
        ControlContainer
    End Enum

    ''' <summary>How an item looks and acts.</summary>
    Public Enum ItemStyle
        [Default]
        Standard
        Button
        StateButton
        Label
        Separator
    End Enum

    ''' <summary>Which part of a hot tracked item is highlighted.</summary>
    Public Enum ItemHotTrackStyle
        [Default]
        NoHighlight
        HighlightText
        HighlightImage
        HighlightEntireItem
    End Enum

    ''' <summary>Whether items may be dragged.</summary>
    Public Enum ItemDragStyle
        [Default]
        None
        WithinGroup
        WithinAndAcrossGroups
    End Enum

    ''' <summary>Whether a dragged item is moved or copied.</summary>
    Public Enum ItemDragAction
        Move
        Copy
    End Enum

    ''' <summary>How the items of a group are sorted.</summary>
    Public Enum ItemSortType
        [Default]
        None
        Ascending
        Descending
    End Enum

    ''' <summary>Where an item is looked for, relative to another.</summary>
    Public Enum ItemPosition
        First
        Last
        [Next]
        Previous
    End Enum

    ''' <summary>Which way a separator item runs.</summary>
    Public Enum SeparatorStyle
        [Default]
        Horizontal
        Vertical
    End Enum

    ''' <summary>How fast group expansion is animated.</summary>
    Public Enum AnimationSpeed
        Slow
        Medium
        Fast
    End Enum

    ''' <summary>Which state buttons are exclusive of one another.</summary>
    Public Enum StateButtonCheckStyle
        DefaultForControlStyle
        NonExclusive
        ExclusiveWithinGroup
        ExclusiveWithinControl
    End Enum

    ''' <summary>The part of the control a context menu was asked for.</summary>
    Public Enum ClickArea
        Other
        GroupHeader
        GroupItemArea
        Item
    End Enum

    ''' <summary>The standard entries of the control's context menus.</summary>
    Public Enum ContextMenuItemType
        UnknownOrUserDefined
        AddGroup
        RemoveGroup
        RenameGroup
        AddItem
        RemoveItem
        RenameItem
        SmallImages
        SmallImagesWithText
        LargeImages
        LargeImagesWithText
        LargeImagesWithTextBelow
        OpenInNewWindow
        NavigationPaneOptions
        ShowMoreButtons
        ShowFewerButtons
        AddOrRemoveButtons
    End Enum

    ''' <summary>Scroll bar settings beyond those of ScrollbarStyle (a disabled scroll bar).</summary>
    Friend Enum ScrollbarsSetting
        Disabled = 5
    End Enum

    ''' <summary>The tab the designer dialog opens on.</summary>
    Public Enum DesignerDialogTab
        GroupsAndItems
    End Enum

    ''' <summary>The actions a key can be mapped to.</summary>
    Public Enum UltraExplorerBarAction
        ScrollPageUp
        ScrollPageDown
        ScrollToTop
        ScrollToBottom
        ActivateGroupContainingActiveItem
        ActivateFirstGroup
        ActivateLastGroup
        ActivateNextGroup
        ActivatePreviousGroup
        ActivateNextItem
        ActivatePreviousItem
        ActivateNextGroupOrItem
        ActivatePreviousGroupOrItem
        ActivateFirstItemInFirstGroup
        ActivateFirstItemInActiveGroup
        ActivateFirstItemInSameGroup
        ActivateFirstItemInNextGroup
        ActivateFirstItemInPreviousGroup
        ActivateLastItemInLastGroup
        ActivateLastItemInActiveGroup
        ActivateLastItemInSameGroup
        ActivateLastItemInNextGroup
        ActivateLastItemInPreviousGroup
        ActivateFirstGroupOrItem
        ActivateLastGroupOrItem
        TabPreviousFromActiveGroupOrItem
        TabNextFromActiveGroupOrItem
        ClickActiveGroup
        ClickActiveItem
        EditActiveGroup
        EditActiveItem
        ExitEditMode
        ActivateFirstCurrentlyVisibleItem
        ActivateLastCurrentlyVisibleItem
        ActivateFirstCurrentlyVisibleGroupOrItem
        ActivateLastCurrentlyVisibleGroupOrItem
        ActivateQuickCustomizeButton
        DisplayQuickCustomizeMenu
        DoNothing
        ActivateAndCheckNextGroupOrItem
        ActivateAndCheckPreviousGroupOrItem
        ActivateAndCheckFirstItemInNextGroup
        ActivateAndCheckLastItemInPreviousGroup
        ActivateAndCheckFirstItemInSameGroup
        ActivateAndCheckLastItemInSameGroup
        ActivateAndCheckLastGroup
        ActivateAndCheckFirstGroup
        ScrollPageUpThenActivateAndCheckFirstVisibleGroupOrItem
        ScrollPageDownThenActivateAndCheckLastVisibleGroupOrItem
        ActivateAndCheckFirstCurrentlyVisibleGroupOrItem
        ActivateAndCheckLastCurrentlyVisibleGroupOrItem
    End Enum

    ''' <summary>The states of the control that key action mappings require or disallow. The values the
    ''' action state table of UltraExplorerBarKeyActionMappingsCollection names as raw numbers keep them.</summary>
    <Flags()> _
    Public Enum UltraExplorerBarStates As Long
        ActiveGroupExists = 1L
        ActiveGroupExpanded = 2L
        ActiveGroupIsFirstGroup = 4L
        ActiveGroupIsLastGroup = 8L
        ActiveItemExists = 16L
        ActiveItemIsFirstItemInGroup = 32L
        ActiveItemIsLastItemInGroup = 64L
        ActiveItemIsInFirstGroup = 128L
        ActiveItemIsInLastGroup = 256L
        ActiveGroupOrItemExists = 512L
        ActiveGroupOrItemIsFirst = 1024L
        ActiveGroupOrItemIsLast = 2048L
        GroupFollowingActiveGroupExpanded = 4096L
        GroupPreceedingActiveGroupExpanded = 8192L
        GroupFollowingActiveItemGroupExpanded = 16384L
        GroupPreceedingActiveItemGroupExpanded = 32768L
        IsMultiColumn = 65536L
        ActiveGroupOrItemIsEditable = 131072L
        ListbarMode = 262144L
        InEditMode = 524288L
        ExplorerBarMode = 1048576L
        CanTabNextFromActiveGroupOrItem = 2097152L
        CanTabPreviousFromActiveGroupOrItem = 4194304L
        ActiveGroupIsSelected = 8388608L
        VisibleGroupExists = 16777216L
        GroupPreceedingActiveGroupSelected = 33554432L
        ActivateableGroupOrItemExists = 67108864L
        ActiveItemIsFirstCurrentlyVisibleItemInGroup = 134217728L
        ActiveItemIsLastCurrentlyVisibleItemInGroup = 268435456L
        ActiveGroupOrItemIsFirstCurrentlyVisibleGroupOrItem = 536870912L
        ActiveGroupOrItemIsLastCurrentlyVisibleGroupOrItem = 1073741824L
        LastGroupIsSelected = 2147483648L
        OutlookNavigationPaneMode = 4294967296L
        ActiveGroupInOverflowArea = 8589934592L
        ActiveGroupIsFirstActivateableOverflowGroup = 17179869184L
        ActiveGroupIsLastActivateableGroup = 34359738368L
        QuickCustomizeButtonActive = 68719476736L
        VisualStudio2005ToolboxMode = 137438953472L
    End Enum

    ''' <summary>The events of the control, for FireEvent and the event manager.</summary>
    Public Enum UltraExplorerBarEventIds
        ActiveGroupChanging
        ActiveGroupChanged
        ActiveItemChanging
        ActiveItemChanged
        ContextMenuInitializing
        GroupAdding
        GroupAdded
        GroupClick
        GroupCollapsing
        GroupCollapsed
        GroupDragging
        GroupDragOver
        GroupDropped
        GroupEnteringEditMode
        GroupEnteredEditMode
        GroupExitingEditMode
        GroupExitedEditMode
        GroupExpanding
        GroupExpanded
        GroupRemoving
        GroupRemoved
        ItemAdding
        ItemAdded
        ItemCheckStateChanging
        ItemCheckStateChanged
        ItemClick
        ItemDoubleClick
        ItemDragging
        ItemDragOver
        ItemDropped
        ItemEnteringEditMode
        ItemEnteredEditMode
        ItemExitingEditMode
        ItemExitedEditMode
        ItemRemoving
        ItemRemoved
        MouseEnterElement
        MouseLeaveElement
        NavigationContextMenuInitializing
        NavigationOptionsDialogDisplaying
        OpenInNewWindow
        SelectedGroupChanging
        SelectedGroupChanged
    End Enum

End Namespace
