' Stand-in for the control vendor's enums of the tree, scroll bar, progress bar, printing and pager families
' (not in the code base). Written from the callers in Infragistics; only the members they use.

Namespace Infragistics.Win

    Public Enum MousePanning
        [Default]
        None
        Vertical
        Horizontal
        Both
    End Enum

    Public Enum ColorRenderMode
        Color
        GrayScale
        Monochrome
    End Enum

End Namespace

Namespace Infragistics.Win.UltraWinScrollBar

    Public Enum ScrollBarDisplayStyle
        Automatic
        Always
        Never
    End Enum

    Public Enum ScrollMode
        [Default]
        Immediate
        Deferred
    End Enum

    Public Enum ScrollTipStyle
        [Default]
        Hide
        Show
    End Enum

    Public Enum ScrollBarArrowStyle
        None
        OneAtEachEnd
        BothAtEachEnd
        BothAtLeftTop
        BothAtRightBottom
    End Enum

    Public Enum ScrollBarAction
        SmallIncrement
        SmallDecrement
        LargeIncrement
        LargeDecrement
        First
        Last
        LineUp
        LineDown
        LineLeft
        LineRight
        PageLeft
        PageRight
    End Enum

    <Flags()> _
    Public Enum ScrollBarState
        Vertical = 1
        Horizontal = 2
        ThumbDrag = 4
    End Enum

End Namespace

Namespace Infragistics.Win.UltraWinProgressBar

    Public Enum ProgressBarPropertyIds
        Appearance
        Appearances
        BorderStyle
        FillAppearance
        FormatInfo
        Maximum
        Minimum
        Orientation
        PercentFormat
        PercentSettings
        SegmentWidth
        Style
        Text
        TextVisible
        Value
    End Enum

    Public Enum ProgressBarStyle
        Segmented
        Continuous
    End Enum

End Namespace

Namespace Infragistics.Win.Pager

    Public Enum PagerInfoPropertyIds
        AutoScroll
        BorderStyle
        ButtonExtent
        ButtonStyle
        ContentAreaAppearance
        ContentAreaBorderStyle
        DisplayStyle
        HotTrackScrollButtonAppearance
        Orientation
        Position
        ScrollButtonAppearance
        ScrollIncrement
    End Enum

    Public Enum PagerDisplayStyle
        [Default]
        Standard
        OfficeXP
        Office2003
        VisualStudio2005
    End Enum

End Namespace

Namespace Infragistics.Win.Printing

    Public Enum UltraPrintDocumentPropertyIds
        Appearance
        BorderSides
        BorderStyle
        Footer
        Header
        Height
        Margins
        Padding
        Page
        PageBody
        PrintColorStyle
        ReverseTextOnEvenPages
        TextCenter
        TextLeft
        TextRight
    End Enum

    Public Enum UltraPrintPreviewControlPropertyIds
        AcceptsFocus
        Appearance
        AutoGeneratePreview
        BorderStyle
        Columns
        CurrentPageAppearance
        CurrentPageNumberAppearance
        CurrentPreviewPageAppearance
        CurrentPreviewPageNumberAppearance
        DisplayPreviewStatus
        Document
        MaximumPreviewPages
        MouseAction
        MousePanning
        PageAppearance
        PageNumberAppearance
        PageNumberDisplayStyle
        PreviewControl
        Rows
        ScrollBarLook
        ScrollMode
        ScrollTipStyle
        ShowHorizontalScrollBar
        ShowVerticalScrollBar
        UseAntiAlias
        ViewBoxAppearance
        ViewBoxDisplayStyle
        ViewBoxDragMode
        Zoom
        ZoomMode
    End Enum

    Public Enum PageNumberDisplayStyle
        None
        LeftOfRow
    End Enum

    Public Enum ZoomMode
        Standard
        AutoFlow
    End Enum

    Public Enum PageSectionArea
        WithinMargins
        WithinBorders
        WithinPadding
    End Enum

    Public Enum PreviewMouseAction
        None
        Hand
        Snapshot
        DynamicZoom
        ZoomIn
        ZoomOut
    End Enum

    Public Enum ViewBoxDisplayStyle
        AllVisiblePreviewPages
        CurrentPreviewPage
    End Enum

    Public Enum ViewBoxDragMode
        [Default]
        RestrictWithinPage
        Free
    End Enum

    <Flags()> _
    Public Enum UltraPrintPreviewControlStates
        Pages = 1
        HasNextPage = 2
        HasPreviousPage = 4
        HasNextView = 8
        HasPreviousView = 16
        MouseActionNone = 32
        MouseActionHand = 64
        MouseActionSnapshot = 128
        MouseActionDynamicZoom = 256
        MouseActionZoomIn = 512
        MouseActionZoomOut = 1024
    End Enum

    Public Enum UltraPrintPreviewControlAction
        ScrollUp
        ScrollDown
        ScrollLeft
        ScrollRight
        ScrollPageUp
        ScrollPageDown
        ScrollPageLeft
        ScrollPageRight
        ScrollToTop
        ScrollToBottom
        ScrollToLeft
        ScrollToRight
        ScrollToFirstPage
        ScrollToLastPage
        ScrollToNextPage
        ScrollToPreviousPage
        ZoomIn
        ZoomOut
        NextView
        PreviousView
        ClearViewHistory
    End Enum

    <Flags()> _
    Public Enum UltraPrintPreviewThumbnailStates
        Pages = 1
        HasNextPage = 2
        HasPreviousPage = 4
    End Enum

    Public Enum UltraPrintPreviewThumbnailAction
        ScrollUp
        ScrollDown
        ScrollLeft
        ScrollRight
        ScrollPageUp
        ScrollPageDown
        ScrollPageLeft
        ScrollPageRight
        ScrollToTop
        ScrollToBottom
        ScrollToLeft
        ScrollToRight
        ScrollToFirstPage
        ScrollToLastPage
        ScrollToNextPage
        ScrollToPreviousPage
        ZoomIn
        ZoomOut
    End Enum

End Namespace
