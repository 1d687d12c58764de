' Defines an abstract table of named colors for toolbars, menus, task panes and the navigation
' pane, plus shared logic that maps the active visual style to one of four theme indices.
' Subclasses supply every color through the abstract read-only properties, and callers may also
' store one shared table in CustomColorTable. CurrentThemeIndex reads the theme name and file from
' XPThemes, caches its answer keyed on both, and raises NonThemeColorsRefreshNeeded when the
' answer is the no-theme index. The whole class compiles only when DesignTime is not defined.
#If Not DesignTime Then

Imports System.Drawing
Imports System.IO

Namespace Infragistics.Win
''' <summary>
''' Cannot be created directly: it is MustInherit and its only constructor is Protected, so each
''' concrete table is a subclass that overrides every color property.
''' </summary>
Public MustInherit Class MicrosoftColorTable

#Region "Static Interface"

#Region "CustomTable"

    ''' <summary>
    ''' A single slot shared by all callers in the process; it starts as Nothing until
    ''' CustomColorTable is assigned.
    ''' </summary>
    Private Shared customTable As MicrosoftColorTable = Nothing

	''' <summary>
	''' Plain get and set over the shared field with no checks, so Nothing can be assigned to clear
	''' it and the last assignment wins.
	''' </summary>
	Public Shared Property CustomColorTable() As MicrosoftColorTable
		Get
			Return MicrosoftColorTable.customTable
		End Get
		Set(ByVal Value As MicrosoftColorTable)
			MicrosoftColorTable.customTable = Value
		End Set
	End Property

#End Region ' CustomTable

#Region "Version Properties"

#Region "CurrentThemeVersion"

    ''' <summary>
    ''' Matched against only the file-name part of the theme path, ignoring case, so a full path
    ''' ending in this name still counts as the default file.
    ''' </summary>
    Private Const DefaultXpThemeFile As String = "luna.msstyles"

    ''' <summary>
    ''' Together with the next two fields, this caches the last theme name, file and resulting
    ''' index; -1 marks that no index has been stored yet.
    ''' </summary>
    Private Shared lastThemeName As String = Nothing
    Private Shared lastThemeFileName As String = Nothing
    Private Shared lastThemeIndex As Integer = -1

    ''' <summary>
    ''' The theme indices 0 to 3 that CurrentThemeIndex stores and returns; only NO_THEME is visible
    ''' to subclasses.
    ''' </summary>
    Private Shared ReadOnly BLUE_THEME As Integer = 0
    Private Shared ReadOnly GREEN_THEME As Integer = 1
    Private Shared ReadOnly SILVER_THEME As Integer = 2

    Protected Shared ReadOnly NO_THEME As Integer = 3

    ''' <summary>
    ''' Shared event raised with a Nothing sender; handlers attached by any subclass receive it
    ''' whenever CurrentThemeIndex settles on NO_THEME.
    ''' </summary>
    Protected Shared Event NonThemeColorsRefreshNeeded As EventHandler
    Private Shared Sub OnNonThemeColorsRefreshNeeded()
        RaiseEvent NonThemeColorsRefreshNeeded(Nothing, New EventArgs())
	End Sub

    ''' <summary>
    ''' Maps the current visual style to a theme index. If themes are in use and the name and file
    ''' match the cached pair, the cached index returns at once. Otherwise the file is checked, then
    ''' the name chooses the index. For example, name "Metallic" with an existing file whose name
    ''' matches DefaultXpThemeFile gives SILVER_THEME (2); the same name with any other file gives
    ''' NO_THEME (3).
    ''' </summary>
    Protected Shared ReadOnly Property CurrentThemeIndex() As Integer
        Get
            If UseThemes Then

                ' The initial True is always replaced at the File.Exists check before it is read.
                Dim isDefaultThemeFile As Boolean = True
                Dim themeName As String = XPThemes.CurrentThemeName
                Dim themeFileName As String = XPThemes.CurrentThemeFileName

                ' A cache hit returns before the file check and before the event, so a cached
                ' NO_THEME result does not raise NonThemeColorsRefreshNeeded again.
                If themeName = MicrosoftColorTable.lastThemeName AndAlso themeFileName = MicrosoftColorTable.lastThemeFileName Then
                    Return MicrosoftColorTable.lastThemeIndex
                End If

                ' The pair is stored before the index is worked out, so the next call with the
                ' same name and file takes the cached path above.
                MicrosoftColorTable.lastThemeName = themeName
                MicrosoftColorTable.lastThemeFileName = themeFileName

                ' A path that does not exist gives False here and leads to NO_THEME, whatever the
                ' theme name is.
                isDefaultThemeFile = File.Exists(themeFileName) AndAlso String.Compare(Path.GetFileName(themeFileName), DefaultXpThemeFile, True) = 0

                If isDefaultThemeFile Then
                    ' Only these three names map to a colored theme; any other name with the
                    ' default file falls to NO_THEME.
                    If themeName = "HomeStead" Then
                        MicrosoftColorTable.lastThemeIndex = GREEN_THEME
                    ElseIf themeName = "Metallic" Then
                        MicrosoftColorTable.lastThemeIndex = SILVER_THEME
                    ElseIf themeName = "NormalColor" Then
                        MicrosoftColorTable.lastThemeIndex = BLUE_THEME
                    Else
                        MicrosoftColorTable.lastThemeIndex = NO_THEME
                    End If
                Else
                    MicrosoftColorTable.lastThemeIndex = NO_THEME
                End If

                ' The event fires only when a fresh computation lands on NO_THEME, which lets
                ' listeners rebuild colors that do not come from a theme.
                If MicrosoftColorTable.lastThemeIndex = NO_THEME Then
                    OnNonThemeColorsRefreshNeeded()
                End If

                Return MicrosoftColorTable.lastThemeIndex
            End If

            ' With themes off, nothing is cached and the cache fields are left as they were, so
            ' every call raises the event and returns NO_THEME.
            OnNonThemeColorsRefreshNeeded()
            Return NO_THEME
        End Get
	End Property

    ''' <summary>
    ''' True only when all five XPThemes checks pass; AndAlso short-circuits, so Length is never
    ''' read when CurrentThemeName is Nothing.
    ''' </summary>
    Private Shared ReadOnly Property UseThemes() As Boolean
		Get
            Return XPThemes.IsAppThemed AndAlso _
                XPThemes.AppControlsThemeThemed AndAlso _
                Not XPThemes.CurrentThemeName Is Nothing AndAlso _
                XPThemes.CurrentThemeName.Length > 0 AndAlso _
                XPThemes.IsMicrosoftThemeFile
		End Get
    End Property

#End Region ' CurrentThemeVersion

#End Region ' Version Properties

#End Region ' Static Interface

#Region "Accessor Methods"

    ''' <summary>
    ''' Each concrete table must supply every color below. Many come in Light and Dark pairs for the
    ''' same element, so changing one member of a pair usually means revisiting its partner in every
    ''' subclass.
    ''' </summary>
    Public MustOverride ReadOnly Property AddRemoveHighlight() As Color
    Public MustOverride ReadOnly Property AddRemoveOpenHighlight() As Color
    Public MustOverride ReadOnly Property DockAreaGradientLight() As Color
    Public MustOverride ReadOnly Property DockAreaGradientDark() As Color
    Public MustOverride ReadOnly Property FloatingControlContainerToolbar() As Color
    Public MustOverride ReadOnly Property FloatingToolbarCaption() As Color
    Public MustOverride ReadOnly Property FloatingToolbarCaptionText() As Color
    Public MustOverride ReadOnly Property GrabHandleDarkSquare() As Color
    Public MustOverride ReadOnly Property HighlightMouseDownGradientLight() As Color
    Public MustOverride ReadOnly Property HighlightMouseDownGradientDark() As Color
    Public MustOverride ReadOnly Property HighlightNotPressedGradientLight() As Color
    Public MustOverride ReadOnly Property HighlightNotPressedGradientDark() As Color
    Public MustOverride ReadOnly Property HighlightNotPressedTaskPaneNavigationAreaButton() As Color
    Public MustOverride ReadOnly Property HighlightPopupMenuItem() As Color
    Public MustOverride ReadOnly Property HighlightPressedGradientLight() As Color
    Public MustOverride ReadOnly Property HighlightPressedGradientDark() As Color
    Public MustOverride ReadOnly Property HighlightPressedTaskPaneNavigationAreaButton() As Color
    Public MustOverride ReadOnly Property HighlightQuickCustomizeFloating() As Color
    Public MustOverride ReadOnly Property HighlightQuickCustomizeGradientLight() As Color
    Public MustOverride ReadOnly Property HighlightQuickCustomizeGradientDark() As Color
    Public MustOverride ReadOnly Property HighlightTaskPaneScrollButton() As Color
    Public MustOverride ReadOnly Property HighlightTaskPaneScrollButtonBorder() As Color
    Public MustOverride ReadOnly Property MainMenuBarGradientLight() As Color
    Public MustOverride ReadOnly Property MainMenuBarGradientDark() As Color
    Public MustOverride ReadOnly Property MenuExpandButtonGradientLight() As Color
    Public MustOverride ReadOnly Property MenuExpandButtonGradientDark() As Color
    Public MustOverride ReadOnly Property MenuIconAreaGradientLight() As Color
    Public MustOverride ReadOnly Property MenuIconAreaGradientDark() As Color
    Public MustOverride ReadOnly Property MenuIconAreaExpandedGradientLight() As Color
    Public MustOverride ReadOnly Property MenuIconAreaExpandedGradientDark() As Color
    Public MustOverride ReadOnly Property MenuItemCheckmark() As Color
    Public MustOverride ReadOnly Property MenuItemCheckmarkHighlight() As Color
    Public MustOverride ReadOnly Property MenuDroppedBackColor() As Color
    ''' <summary>
    ''' The OutlookNavPane group covers the border, group headers in normal, hot, pressed and
    ''' selected states, overflow buttons, the splitter squares and the item area.
    ''' </summary>
    Public MustOverride ReadOnly Property OutlookNavPaneBorder() As Color
    Public MustOverride ReadOnly Property OutlookNavPaneCurrentGroupHeaderForecolor() As Color
    Public MustOverride ReadOnly Property OutlookNavPaneCurrentGroupHeaderGradientLight() As Color
    Public MustOverride ReadOnly Property OutlookNavPaneCurrentGroupHeaderGradientDark() As Color
    Public MustOverride ReadOnly Property OutlookNavPaneGroupHeaderGradientLight() As Color
    Public MustOverride ReadOnly Property OutlookNavPaneGroupHeaderGradientDark() As Color
    Public MustOverride ReadOnly Property OutlookNavPaneGroupHeaderForecolor() As Color
    Public MustOverride ReadOnly Property OutlookNavPaneHotGroupHeaderGradientLight() As Color
    Public MustOverride ReadOnly Property OutlookNavPaneHotGroupHeaderGradientDark() As Color
    Public MustOverride ReadOnly Property OutlookNavPaneHotGroupHeaderForecolor() As Color
    Public MustOverride ReadOnly Property OutlookNavPaneHotOverflowButtonGradientLight() As Color
    Public MustOverride ReadOnly Property OutlookNavPaneHotOverflowButtonGradientDark() As Color
    Public MustOverride ReadOnly Property OutlookNavPaneItemAreaBackcolor() As Color
    Public MustOverride ReadOnly Property OutlookNavPaneOverflowButtonBackcolor() As Color
    Public MustOverride ReadOnly Property OutlookNavPanePressedGroupHeaderGradientLight() As Color
    Public MustOverride ReadOnly Property OutlookNavPanePressedGroupHeaderGradientDark() As Color
    Public MustOverride ReadOnly Property OutlookNavPanePressedGroupHeaderForecolor() As Color
    Public MustOverride ReadOnly Property OutlookNavPanePressedOverflowButtonGradientLight() As Color
    Public MustOverride ReadOnly Property OutlookNavPanePressedOverflowButtonGradientDark() As Color
    Public MustOverride ReadOnly Property OutlookNavPaneSelectedGroupHeaderGradientLight() As Color
    Public MustOverride ReadOnly Property OutlookNavPaneSelectedGroupHeaderGradientDark() As Color
    Public MustOverride ReadOnly Property OutlookNavPaneSelectedGroupHeaderForecolor() As Color
    Public MustOverride ReadOnly Property OutlookNavPaneSelectedOverflowButtonGradientLight() As Color
    Public MustOverride ReadOnly Property OutlookNavPaneSelectedOverflowButtonGradientDark() As Color
    Public MustOverride ReadOnly Property OutlookNavPaneSplitterGradientLight() As Color
    Public MustOverride ReadOnly Property OutlookNavPaneSplitterGradientDark() As Color
    Public MustOverride ReadOnly Property OutlookNavPaneSplitterDarkSquare() As Color
    Public MustOverride ReadOnly Property OutlookNavPaneSplitterLightSquare() As Color
    Public MustOverride ReadOnly Property OutlookNavPaneSplitterMiddleSquare() As Color
    Public MustOverride ReadOnly Property OutlookNavPaneLabelItemGradientLight() As Color
    Public MustOverride ReadOnly Property OutlookNavPaneLabelItemGradientDark() As Color
    Public MustOverride ReadOnly Property OutlookNavPaneItemWithNoImageForeColor() As Color
    ''' <summary>
    ''' Popup menu, pressed, quick-customize and separator colors follow. Adding a member anywhere
    ''' in this list forces every subclass to override it.
    ''' </summary>
    Public MustOverride ReadOnly Property PopupMenuBorder() As Color
    Public MustOverride ReadOnly Property PopupMenuToolOpenGradientLight() As Color
    Public MustOverride ReadOnly Property PopupMenuToolOpenGradientDark() As Color
    Public MustOverride ReadOnly Property PressedGradientLight() As Color
    Public MustOverride ReadOnly Property PressedGradientDark() As Color
    Public MustOverride ReadOnly Property QuickCustomizeGradientLight() As Color
    Public MustOverride ReadOnly Property QuickCustomizeGradientDark() As Color
    Public MustOverride ReadOnly Property QuickCustomizeOpenGradientLight() As Color
    Public MustOverride ReadOnly Property QuickCustomizeOpenGradientDark() As Color
    Public MustOverride ReadOnly Property QuickCustomizeOpenFloating() As Color
    Public MustOverride ReadOnly Property SeparatorLight() As Color
    Public MustOverride ReadOnly Property SeparatorDark() As Color
    ''' <summary>
    ''' Task pane colors cover the caption, border, content and navigation areas, navigation
    ''' separators and scroll buttons.
    ''' </summary>
    Public MustOverride ReadOnly Property TaskPaneActiveCaptionLight() As Color
    Public MustOverride ReadOnly Property TaskPaneActiveCaptionDark() As Color
    Public MustOverride ReadOnly Property TaskPaneBorder() As Color
    Public MustOverride ReadOnly Property TaskPaneContentArea() As Color
    Public MustOverride ReadOnly Property TaskPaneNavigationArea() As Color
    Public MustOverride ReadOnly Property TaskPaneNavigationToolSeparatorDark() As Color
    Public MustOverride ReadOnly Property TaskPaneNavigationToolSeparatorLight() As Color
    Public MustOverride ReadOnly Property TaskPaneScrollButton() As Color
    Public MustOverride ReadOnly Property TaskPaneScrollButtonBorder() As Color
    ''' <summary>
    ''' The remaining members cover toolbar gradients, corner shadows, underline and tool borders.
    ''' </summary>
    Public MustOverride ReadOnly Property TearawayStrip() As Color
    Public MustOverride ReadOnly Property ToolbarCornerShadowDark() As Color
    Public MustOverride ReadOnly Property ToolbarCornerShadowLight() As Color
    Public MustOverride ReadOnly Property ToolbarCornerShadowMedium() As Color
    Public MustOverride ReadOnly Property ToolbarGradientLight() As Color
    Public MustOverride ReadOnly Property ToolbarGradientDark() As Color
    Public MustOverride ReadOnly Property ToolbarUnderline() As Color
    Public MustOverride ReadOnly Property ToolBorder() As Color
    Public MustOverride ReadOnly Property ToolBorderMouseDown() As Color

#End Region ' Accessor Methods

    ''' <summary>
    ''' Protected so that only subclasses can call it; it does no work of its own.
    ''' </summary>
    Protected Sub New()
    End Sub
End Class
End Namespace
#End If
