' Stand-in for the control vendor's dock manager enumerations (Infragistics.Win.UltraWinDock), which are not in
' the code base. Written from the callers in UltraWinDock: only the values they use.

Namespace Infragistics.Win.UltraWinDock

    ''' <summary>Where a dock area stands.</summary>
    Public Enum DockedLocation
        DockedLeft
        DockedRight
        DockedTop
        DockedBottom
        Floating
    End Enum

    ''' <summary>How a group shows its child panes.</summary>
    Public Enum ChildPaneStyle
        HorizontalSplit
        VerticalSplit
        TabGroup
        SlidingGroup
    End Enum

    ''' <summary>A side of the host control (the unpinned tab areas are indexed 0 to 3 by Left, Right, Top, Bottom).</summary>
    Public Enum DockedSide
        Left = 0
        Right = 1
        Top = 2
        Bottom = 3
        None = 4
    End Enum

    Public Enum DragWindowStyle
        [Default]
        Outline
        Layered
        LayeredIndicator
    End Enum

    Public Enum DefaultableOrientation
        [Default]
        Horizontal
        Vertical
    End Enum

    Public Enum CaptionButtonAlignment
        [Default]
        Near
        Far
    End Enum

    Public Enum WindowStyle
        [Default]
        Windows
        VSNet
        Office2003
        VisualStudio2005
        VC6
    End Enum

    Public Enum UnpinnedTabHoverAction
        [Default]
        None
        Flyout
        AutoDisplay
        DisplayToolTip
    End Enum

    Public Enum PinButtonBehavior
        [Default]
        PinTabGroup
        PinActivePane
    End Enum

    Public Enum CloseButtonBehavior
        [Default]
        CloseActiveTab
        CloseTabGroup
    End Enum

    Public Enum PaneDoubleClickAction
        [Default]
        None
        ToggleDockedState
    End Enum

    Public Enum DockAreaLayoutStyle
        [Default]
        Standard
        FillContainer
        None
    End Enum

    Public Enum CaptionStyle
        [Default]
        ShowText
        VSNet
        Windows
        Office2003
        VisualStudio2005
        VC6
    End Enum

    Public Enum AnimationSpeed
        StandardSpeed
        FastSpeed
        SlowSpeed
    End Enum

    Public Enum HotTrackPaneArea
        None
        Caption
        Tab
        SlidingGroup
    End Enum

    Public Enum DockChangeType
        NewDockArea
        NewGroup
        NewSiblingPane
        SiblingPaneReposition
        FloatingWindowReposition
    End Enum

    <Flags()> _
    Public Enum BorderEdge
        None = 0
        Left = 1
        Top = 2
        Right = 4
        Bottom = 8
        TopLeft = Top Or Left
        TopRight = Top Or Right
        BottomLeft = Bottom Or Left
        BottomRight = Bottom Or Right
    End Enum

    Public Enum PanePosition
        First
        Last
        [Next]
        Previous
        SameGroup
    End Enum

    Public Enum FlyoutState
        Hidden
        Opening
        OpeningMouseHover
        Displayed
        DisplayedPotentialHide
        Closing
        ForceClosing
    End Enum

    Public Enum DockedState
        Docked
        Floating
        Hidden
    End Enum

    ''' <summary>Undo transactions of the designer.</summary>
    Public Enum TransactionType
        None
    End Enum

    <Flags()> _
    Public Enum PropertyCategories
        None = 0
        General = 1
        Settings = 2
        GroupSettings = 4
        DefaultPaneSettings = 8
        All = General Or Settings Or GroupSettings Or DefaultPaneSettings
    End Enum

    Public Enum DockManagerEventGroups
        AllEvents
        BeforeEvents
        AfterEvents
    End Enum

    Public Enum DockManagerEventIds
        InitializePane
        AfterDockChange
        AfterHideFlyout
        AfterPaneButtonClick
        AfterSplitterDrag
        AfterToggleDockState
        BeforeDockChange
        BeforePaneButtonClick
        BeforeShowFlyout
        BeforeSplitterDrag
        BeforeToggleDockState
        DoubleClickSplitterBar
        PaneActivate
        PaneDeactivate
    End Enum

    ''' <summary>The properties a dock manager object reports changes of.</summary>
    Public Enum PropertyIds
        ActiveCaptionAppearance
        ActivePaneAppearance
        ActiveSlidingGroupAppearance
        ActiveTabAppearance
        AllowClose
        AllowDockAsTab
        AllowDockBottom
        AllowDockLeft
        AllowDockRight
        AllowDockTop
        AllowDragging
        AllowDrop
        AllowFloating
        AllowMaximize
        AllowMinimize
        AllowPin
        AllowResize
        AnimationEnabled
        AnimationSpeed
        Appearance
        Appearances
        AutoHideDelay
        BorderStyleCaption
        BorderStylePane
        BorderStyleSplitterBars
        BorderStyleUnpinnedTabArea
        CanDisplayAsMdiChild
        CaptionAppearance
        CaptionButtonAlignment
        CaptionButtonStyle
        CaptionLocation
        CaptionStyle
        ChildPaneStyle
        CloseButtonBehavior
        Closed
        CompressUnpinnedTabs
        Control
        ControlPaneAdded
        ControlPaneClear
        ControlPaneInsert
        ControlPaneRemoved
        ControlPanes
        DefaultGroupSettings
        DefaultPaneSettings
        DockAreaAddRange
        DockAreaAdded
        DockAreaClear
        DockAreaInsert
        DockAreaPane
        DockAreaRemove
        DockAreas
        DockableControlPane
        DockablePaneBase
        DoubleClickAction
        DragWindowColor
        DragWindowOpacity
        DragWindowStyle
        FloatingLocation
        FlyoutSize
        GroupSettings
        HotTracking
        HotTrackingCaptionAppearance
        HotTrackingSlidingGroupAppearance
        HotTrackingTabAppearance
        ImageList
        ImageSizeCaption
        ImageSizeTab
        ImageTransparentColor
        IsMdiChild
        IsSelectedTab
        LayoutStyle
        Maximized
        MaximumSize
        MdiChildIcon
        Minimized
        MinimumSize
        PaddingBottom
        PaddingLeft
        PaddingRight
        PaddingTop
        PaneAddRange
        PaneAdded
        PaneAppearance
        PaneClear
        PaneInsert
        PaneRemove
        Panes
        PinButtonBehavior
        Pinned
        ScaleImages
        SelectedSlidingGroupAppearance
        SelectedTabAppearance
        Settings
        ShowCaption
        ShowCloseButton
        ShowDisabledButtons
        ShowFloatingWindows
        ShowMaximizeButton
        ShowMenuButton
        ShowMinimizeButton
        ShowPinButton
        ShowToolTips
        ShowUnpinnedTabAreas
        Size
        SlidingGroupAppearance
        SlidingGroupButtonStyle
        SlidingGroupOrientation
        SplitterBarAppearance
        SplitterBarWidth
        TabAppearance
        TabAreaAppearance
        TabLocation
        TabSizing
        TabStyle
        TabWidth
        Text
        TextTab
        ToolTipCaption
        ToolTipTab
        UnpinnedTabAreaAppearance
        UnpinnedTabHoverAction
        UnpinnedTabStyle
        UseDefaultContextMenus
        WindowStyle
    End Enum

End Namespace

Namespace Infragistics.Win

    ''' <summary>Where a caption or tab strip stands on its element.</summary>
    Public Enum Location
        [Default]
        Top
        Bottom
        Left
        Right
    End Enum

    ''' <summary>The buttons of a pane's caption.</summary>
    Public Enum PaneButton
        Close
        Pin
        Menu
        Maximize
        Minimize
    End Enum

End Namespace

Namespace Infragistics.Win.UltraWinDock.Menus

    ''' <summary>How the context menu manager draws its menus.</summary>
    Public Enum MenuStyle
        StandardMenu
        OfficeXP
        Office2000
        Custom
    End Enum

End Namespace
