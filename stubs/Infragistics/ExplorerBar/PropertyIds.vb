' Stand-in for the control vendor's explorer bar property ids (Infragistics.Win.UltraWinExplorerBar.PropertyIds) and
' the small enumerations of its internals, which are not in the code base. Written from the callers in
' UltraWinExplorerBar.
Namespace Infragistics.Win.UltraWinExplorerBar

    ''' <summary>Identifies the property a change notification is about.</summary>
    Public Enum PropertyIds
        AcceptsFocus
        ActiveAppearance
        ActiveGroup
        ActiveHeaderAppearance
        ActiveItem
        AllowDrag
        AllowDragCopy
        AllowDragMove
        AllowEdit
        AllowItemDrop
        AllowItemUncheck
        AnimationEnabled
        AnimationSpeed
        Appearance
        Appearances
        AppearancesLarge
        AppearancesSmall
        BorderStyle
        BorderStyleItemArea
        Checked
        CheckedAppearance
        ColumnCount
        ColumnSpacing
        ContainerHeight
        EditAppearance
        Editor
        EditorControl
        Enabled
        Expanded
        GroupSettings
        GroupSpacing
        Groups
        HeaderAppearance
        HeaderButtonStyle
        HeaderHotTrackAppearance
        HeaderVisible
        Height
        HotTrackAppearance
        HotTrackBorderStyle
        HotTrackStyle
        HotTracking
        ImageListLarge
        ImageListSmall
        ImageSizeLarge
        ImageSizeSmall
        ImageTransparentColor
        Indent
        ItemAreaAppearance
        ItemAreaInnerMargins
        ItemAreaOuterMargins
        ItemSettings
        ItemSort
        ItemSortComparer
        Items
        Margins
        MaxLines
        NavigationAllowGroupReorder
        NavigationAllowHide
        NavigationCurrentGroupAreaHeaderVisible
        NavigationCurrentGroupAreaMinHeight
        NavigationMaxGroupHeaders
        NavigationOverflowButtonAppearance
        NavigationOverflowButtonAreaAppearance
        NavigationOverflowButtonHotTrackAppearance
        NavigationOverflowButtonSelectedAppearance
        NavigationPaneHeaderAppearance
        NavigationSplitterAppearance
        ReserveImageSpace
        ScrollBarLook
        ScrollButtonAppearance
        ScrollButtonHotTrackAppearance
        Scrollbars
        SelectedAppearance
        SelectedGroup
        SelectedHeaderAppearance
        SeparatorStyle
        ShowDefaultContextMenu
        ShowExpansionIndicator
        ShowInkButton
        ShowToolTips
        StateButtonCheckStyle
        Style
        [Text]
        UseDefaultImage
        UseLargeGroupHeaderImages
        UseLargeNavigationOverflowButtonImages
        UseMnemonics
        ViewStyle
        Visible
        Key
        Settings
        ToolTipText
        Container
    End Enum

    ''' <summary>The states a group's header is drawn in.</summary>
    Public Enum GroupHeaderState
        Normal
        Active
        HotTracked
        Selected
    End Enum

    ''' <summary>What a drag of an item does.</summary>
    Public Enum ItemDragOperation
        Move
        Copy
    End Enum

End Namespace
