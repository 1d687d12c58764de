' Stand-in for the control vendor's property id enums (the ids change notifications carry), which are not in the
' code base. Written from the callers in Infragistics: one member for each id they use.

Namespace Infragistics.Win
    Public Enum UltraControlPropIds
        [AlphaBlendEnabled]
        [AlphaBlendMode]
        [CreationFilter]
        [CursorFilter]
        [DrawFilter]
        [DrawString]
        [FlatMode]
        [SupportThemes]
    End Enum

    Public Enum ValueListPropIds
        [Add]
        [Appearance]
        [Clear]
        [DataValue]
        [DisplayStyle]
        [DisplayText]
        [Remove]
        [SortStyle]
        [Value]
        [ValueListItems]
    End Enum

    Public Enum FontDataPropIds
        [Bold]
        [Italic]
        [Name]
        [SizeInPoints]
        [Strikeout]
        [Underline]
    End Enum

End Namespace

Namespace Infragistics.Win.Misc
    Public Enum GroupBoxPropertyIds
        [Appearance]
        [BorderStyle]
        [CaptionAlignment]
        [ContentAreaAppearance]
        [Expanded]
        [ExpansionIndicator]
        [ExpansionIndicatorCollapsed]
        [ExpansionIndicatorExpanded]
        [HeaderAppearance]
        [HeaderBorderStyle]
        [HeaderClickAction]
        [HeaderCollapsedAppearance]
        [HeaderExpandedAppearance]
        [HeaderHotTrackingAppearance]
        [HeaderPosition]
        [HotTracking]
        [ShowFocus]
        [Text]
        [UseMnemonic]
        [VerticalTextOrientation]
        [ViewStyle]
        [WrapText]
    End Enum

    Public Enum ControlBasePropertyIds
        [Appearance]
        [Appearances]
        [AutoSize]
        [HotTrackAppearance]
        [HotTracking]
        [ImageList]
        [ImageSize]
        [ImageTransparentColor]
        [Padding]
        [UseMnemonic]
        [WrapText]
    End Enum

    Public Enum ButtonPropertyIds
        [AcceptsFocus]
        [AutoRepeat]
        [AutoRepeatDelay]
        [AutoRepeatInterval]
        [ButtonStyle]
        [DialogResult]
        [PressedAppearance]
        [ShapeImage]
        [ShowFocusRect]
        [ShowOutline]
    End Enum

    Public Enum LabelPropertyIds
        [BorderStyleInner]
        [BorderStyleOuter]
        [InnerBorderPadding]
    End Enum

    Public Enum DropDownButtonPropertyIds
        [PopupItem]
        [RightAlignPopup]
        [Style]
    End Enum

    Public Enum PopupControlContainerPropertyIds
        [PopupControl]
    End Enum

End Namespace

