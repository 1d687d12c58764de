' Stand-in for the control vendor's toolbar enumerations (Infragistics.Win.UltraWinToolbars), which are not in
' the code base. Written from the callers in UltraWinToolbars: only the values they use.

Namespace Infragistics.Win.UltraWinToolbars

    Public Enum MdiWindowListCommandDisplayStyle
        DisplayOnMenu
        DisplayOnMenuAndDialog
    End Enum

    ''' <summary>Where a toolbar is docked; the manager indexes its dock areas (left, right, top, bottom) by this value.</summary>
    Public Enum DockedPosition
        Left = 0
        Right = 1
        Top = 2
        Bottom = 3
        Floating = 4
    End Enum

    Public Enum DropDownArrowStyle
        [Default]
        None
        Standard
        Segmented
        SegmentedStateButton
    End Enum

    Public Enum TaskPaneToolResizeMode
        [Default]
        AutoSizeBothDimensions
    End Enum

    Public Enum ToolDisplayStyle
        [Default]
        DefaultForToolType
        ImageAndText
        ImageOnlyOnToolbars
        TextOnlyAlways
        TextOnlyInMenus
    End Enum

    Public Enum VerticalDisplayStyle
        Hide
        ShowAsButton
    End Enum

    ''' <summary>The look of the toolbars and menus. The callers treat Default as the Office XP look (the
    ''' manager resets its Style to OfficeXP and tests either name for it), so the two are one value.</summary>
    Public Enum ToolbarStyle
        [Default] = 0
        OfficeXP = [Default]
        Office2000 = 1
        Office2003 = 2
        VisualStudio2005 = 3
        IDE2005 = 4
    End Enum

    Public Enum TaskPaneNavigationToolType
        Back
        Forward
        Home
    End Enum

    Public Enum PopupStyle
        [Default]
        Menu
        Toolbar
    End Enum

    Public Enum MenuMergeType
        [Default]
        Add
        MergeItems
        Remove
        Replace
    End Enum

    Public Enum MenuAnimationStyle
        None
    End Enum

    Public Enum ToolResizeEdges
        Undefined
        None
        Left
        Top
        Right
        Bottom
    End Enum

    Public Enum NavigationButtonStyle
        [Default]
        None
        Linear
        History
    End Enum

    Public Enum TaskPaneFilterMode
        IgnoreTaskPaneInfo
        OnlyIncludeNonTaskPaneTools
        OnlyIncludeTaskPaneTools
    End Enum

    Public Enum ScrollDirection
        ScrollNone
        ScrollUp
        ScrollDown
    End Enum

    Public Enum GrabHandleStyle
        [Default]
        None
        Office2000
        OfficeXP
        Office2003
    End Enum

    Public Enum DragItemType
        Tool
        Toolbar
        TearawayToolbar
    End Enum

    Public Enum CategoryType
        AllCommands
        UnassignedCommands
        UserDefined
    End Enum

    Public Enum DropDownLocation
        Below
        Above
        Left
        Right
    End Enum

    Public Enum ToolbarChangeType
        Created
        Destroyed
        Docked
        Undocked
        StartDrag
        EndDrag
        Opened
        Closed
    End Enum

    <Flags()> _
    Public Enum RuntimeCustomizationOptions
        None = 0
        AllowCustomizeDialog = 1
        AllowToolbarLocking = 2
        AllowAltClickToolDragging = 4
        AllowImageEditing = 8
        All = AllowCustomizeDialog Or AllowToolbarLocking Or AllowAltClickToolDragging Or AllowImageEditing
    End Enum

    ''' <summary>The kind of toolbar (the files name the docked kind Normal, NormalToolbar, Standard and Docked).</summary>
    Public Enum ToolbarType
        Normal = 0
        NormalToolbar = 0
        Standard = 0
        Docked = 0
        MainMenuBar = 1
        Popup = 2
        PopupMenu = 2
        Tearaway = 3
        TaskPaneHeader = 4
    End Enum

    ''' <summary>The manager's events, by number (ToolbarsEventManager keeps their enabled/in-progress state).</summary>
    Public Enum ToolbarEventIds
        AfterComponentReset
        AfterCustomizeDialogClosed
        AfterTaskPaneToolSelected
        AfterToolActivate
        AfterToolCloseup
        AfterToolDeactivate
        AfterToolDragEnd
        AfterToolDropdown
        AfterToolbarReset
        BeforeComponentReset
        BeforeDisplayCustomizeDialog
        BeforeDisplayMoreItemsDialog
        BeforeShortcutKeyProcessed
        BeforeTaskPaneToolSelected
        BeforeToolActivate
        BeforeToolDragBegin
        BeforeToolDropdown
        BeforeToolbarListDropdown
        BeforeToolbarReset
        MouseEnterElement
        MouseLeaveElement
        TaskPaneToolResize
        TearawayToolbarCreated
        ToolClick
        ToolDoubleClick
        ToolKeyDown
        ToolKeyPress
        ToolKeyUp
        ToolValueChanged
        ToolbarModified
    End Enum

End Namespace
