' Stand-in for the control vendor's property ids of the editors, the calculator and the masked edit
' (Infragistics.Win.UltraWinEditors.PropertyID and the check, colour picker and picture box ids, ...UltraWinCalc.PropertyID, UltraWinMaskedEdit.PropertyIds), which
' are not in the code base: the ids under which the controls report property changes. Written from the callers in
' Infragistics.
Namespace Infragistics.Win.UltraWinEditors

    Public Enum PropertyID
        AcceptsReturn
        AcceptsTab
        AlwaysInEditMode
        Appearance
        AutoComplete
        AutoSize
        BorderStyle
        ButtonStyle
        CheckedValue
        DropDownButtonAlignment
        DropDownButtonDisplayStyle
        DropDownListAlignment
        DropDownListWidth
        DropDownStyle
        FocusedIndex
        HasMRUList
        ImageList
        ImageTransparentColor
        LimitToList
        MRUList
        MaxDropDownItems
        MaxMRUItems
        MaxValue
        MinValue
        Multiline
        NullText
        [Nullable]
        NumericType
        PasswordChar
        Scrollbars
        SelectedIndex
        SelectedItem
        SelectedText
        SelectionLength
        SelectionStart
        ShowFontNamesInFont
        ShowFontTypeIndicator
        SortStyle
        SpinWrap
        TabNavigation
        [Text]
        UseMnemonics
        Value
        ValueObject
        WordWrap
        [ReadOnly]
    End Enum

    Public Enum CheckEditorPropertyIds
        Appearance
    End Enum

    Public Enum ColorPickerEditorPropertyIds
        Appearance
    End Enum

    Public Enum UltraPictureBoxPropertyIds
        Appearance
        AutoSize
        BorderShadowColor
        BorderShadowDepth
        BorderStyle
        DefaultImage
        DrawBorderShadow
        Image
        ImageTransparentColor
        MaintainAspectRatio
        Padding
        ScaleImage
    End Enum


End Namespace

Namespace Infragistics.Win.UltraWinEditors.UltraWinCalc

    Public Enum PropertyID
        Appearance
        BorderStyle
        Buttons
        KeyCode
        KeyCodeAlternate
        ShowCustomButtons
        ShowMemoryButtons
        [Text]
        Visible
    End Enum

End Namespace

Namespace Infragistics.Win.UltraWinMaskedEdit

    Public Enum PropertyIds
        AllowShiftingAcrossSections
        Appearance
        AutoSize
        BorderStyle
        ClipMode
        DataMode
        DisplayMode
        DisplayStyle
        EditAs
        InputMask
        InsertMode
        MaskLiteralsAppearance
        MaxValue
        MinValue
        NullText
        [Nullable]
        PadChar
        Padding
        PromptChar
        PromptCharacterAppearance
        [ReadOnly]
        Sections
        SelectedText
        SpinButtonDisplayStyle
        SpinButtonStyle
        SpinWrap
        TabNavigation
    End Enum

End Namespace
