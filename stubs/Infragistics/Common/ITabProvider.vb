' Stand-in for the control vendor's ITabProvider (Infragistics.Win.UltraWinTabs), which is not in the code base:
' what a tab manager asks its owner for. Written from the implementers in Infragistics (UltraWinTabs' TabInfo, the dock
' manager's tab managers): the members they implement.

Namespace Infragistics.Win.UltraWinTabs

    Public Interface ITabProvider
        ReadOnly Property AllowTabMoving() As Boolean
        ReadOnly Property AutoSelect() As Boolean
        ReadOnly Property AutoSelectDelay() As Integer
        Function CreateMetricsFont() As System.Drawing.Font
        Function GetMarshallingControl() As System.Windows.Forms.Control
        Function GetTabItemState(ByVal tab As ITabItem) As TabState
        Function GetTabParentAccessibleObject() As System.Windows.Forms.AccessibleObject
        ReadOnly Property HotkeyPrefix() As System.Drawing.Text.HotkeyPrefix
        ReadOnly Property HotTrack() As Boolean
        ReadOnly Property ImageList() As System.Windows.Forms.ImageList
        ReadOnly Property ImageSize() As System.Drawing.Size
        ReadOnly Property ImageTransparentColor() As System.Drawing.Color
        ReadOnly Property InterRowSpacing() As DefaultableInteger
        ReadOnly Property InterTabSpacing() As DefaultableInteger
        ReadOnly Property MaxAvailableTabAreaSize() As System.Drawing.Size
        ReadOnly Property MaxTabWidth() As Integer
        ReadOnly Property MaxVisibleTabRows() As Integer
        ReadOnly Property MinTabWidth() As Integer
        ReadOnly Property MultiRowSelectionStyle() As MultiRowSelectionStyle
        Sub ResolveClientAreaAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        Sub ResolveDefaultAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        Sub ResolveScrollButtonAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        Sub ResolveScrollTrackAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        ReadOnly Property ScaleImages() As ScaleImage
        ReadOnly Property ScrollArrowStyle() As ScrollArrowStyle
        ReadOnly Property ScrollButtonStyle() As UIElementButtonStyle
        ReadOnly Property ScrollButtonTypes() As ScrollButtonTypes
        ReadOnly Property ScrollButtons() As TabScrollButtons
        ReadOnly Property ScrollTrackExtent() As Integer
        ReadOnly Property ShowButtonSeparators() As Boolean
        ReadOnly Property ShowCloseButton() As Boolean
        ReadOnly Property ShowFocus() As Boolean
        ReadOnly Property ShowToolTips() As Boolean
        ReadOnly Property Style() As TabStyle
        ReadOnly Property TabButtonStyle() As UIElementButtonStyle
        ReadOnly Property TabLayoutStyle() As TabLayoutStyle
        ReadOnly Property TabOrientation() As TabOrientation
        ReadOnly Property TabPadding() As System.Drawing.Size
        ReadOnly Property TabSize() As System.Drawing.Size
        ReadOnly Property Tabs() As IList
        ReadOnly Property TabsPerRow() As Integer
        ReadOnly Property TextOrientation() As TextOrientation
        ReadOnly Property VisibleTabsCount() As Integer
    End Interface

End Namespace
