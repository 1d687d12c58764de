' Stand-in for the control vendor's property ids of the tab family (Infragistics.Win.UltraWinTabs,
' .UltraWinTabControl, .UltraWinTabbedMdi), which are not in the code base: what a property change notification names.
' Written from the callers in Infragistics: only the members they use.

Namespace Infragistics.Win

    ''' <summary>Where a drop indicator stands at its place: before or after.</summary>
    Public Enum IndicatorAlignment
        Far
        Near
    End Enum

End Namespace

Namespace Infragistics.Win.UltraWinTabs

    ''' <summary>The properties of a tab info and its settings.</summary>
    Public Enum TabPropertyIds
        Appearances
        AutoSelect
        AutoSelectDelay
        ButtonStyle
        CaptionOrientation
        HotTrackTabAppearance
        HotTracking
        HotkeyPrefix
        ImageList
        ImageSize
        InterTabSpacing
        MaxTabWidth
        Padding
        ScaleImages
        ScrollArrowStyle
        ScrollButtons
        SelectedTabAppearance
        Settings
        ShowButtonSeparators
        ShowCloseButton
        ShowToolTips
        TabAppearance
        TabAreaAppearance
        TabButtonStyle
        TabHeight
        TabItem
        TabLocation
        TabSizing
        TabStyle
        TabWidth
        Tabs
        TabsPerRow
    End Enum

End Namespace

Namespace Infragistics.Win.UltraWinTabControl

    ''' <summary>The properties of a tab control and its tabs.</summary>
    Public Enum UltraTabControlPropertyId
        ActiveAppearance
        ActiveTabAppearance
        AllowMoving
        AllowTabMoving
        Appearance
        Appearances
        AutoSelect
        AutoSelectDelay
        ClientAreaAppearance
        DataMember
        DataSource
        [Enabled]
        ExcludedSharedControls
        FixedWidth
        HotTrack
        HotTrackAppearance
        ImageList
        ImageSize
        ImageTransparentColor
        InterRowSpacing
        InterTabSpacing
        [Key]
        MaxTabWidth
        MaxVisibleTabRows
        MinTabWidth
        MultiRowSelectionStyle
        NavigationStyle
        ScaleImages
        ScrollArrowStyle
        ScrollButtonAppearance
        ScrollButtonStyle
        ScrollButtonTypes
        ScrollButtons
        ScrollTrackAppearance
        ScrollTrackExtent
        SelectedAppearance
        SelectedTabAppearance
        SharedControls
        ShowButtonSeparators
        ShowPartialTabs
        ShowTabListButton
        ShowToolTips
        SortDirection
        SortMember
        SpaceAfterTabs
        SpaceBeforeTabs
        [Style]
        TabHeaderAreaAppearance
        TabKeyMember
        TabLayoutStyle
        TabListButtonAppearance
        TabOrientation
        TabPadding
        TabPageMargins
        TabPageSize
        TabSize
        TabTextMember
        Tabs
        TabsPerRow
        [Text]
        TextOrientation
        ToolTipText
        ToolTipTextMember
        [Visible]
    End Enum

End Namespace

Namespace Infragistics.Win.UltraWinTabbedMdi

    ''' <summary>The properties of a splitter bar.</summary>
    Public Enum SplitterBarPropertyIds
        Appearance
        BorderStyle
        Orientation
    End Enum

End Namespace
