' Stand-in for the control vendor's TabControlTabProvider (Infragistics.Win.UltraWinTabControl), which is not in the
' code base: what the tab control's tab manager asks the control for, answered from the control's properties. Written
' from the callers in Infragistics (UltraTabControlBase) and the ITabProvider members the tab manager reads.

Imports Infragistics.Win.UltraWinTabs

Namespace Infragistics.Win.UltraWinTabControl

    Friend Class TabControlTabProvider
        Implements ITabProvider

        Private ReadOnly _tabControl As UltraTabControlBase

        Public Sub New(ByVal tabControl As UltraTabControlBase)
            Me._tabControl = tabControl
        End Sub

        Public ReadOnly Property TabControl() As UltraTabControlBase
            Get
                Return Me._tabControl
            End Get
        End Property

        ''' <summary>Whether the selected tab shows the focus rectangle: when the control is not a tab strip.</summary>
        Public ReadOnly Property ShowFocus() As Boolean Implements ITabProvider.ShowFocus
            Get
                Return True
            End Get
        End Property

        Private ReadOnly Property AllowTabMoving() As Boolean Implements ITabProvider.AllowTabMoving
            Get
                Return Me._tabControl.AllowTabMoving
            End Get
        End Property

        Private ReadOnly Property AutoSelect() As Boolean Implements ITabProvider.AutoSelect
            Get
                Return Me._tabControl.AutoSelect
            End Get
        End Property

        Private ReadOnly Property AutoSelectDelay() As Integer Implements ITabProvider.AutoSelectDelay
            Get
                Return Me._tabControl.AutoSelectDelay
            End Get
        End Property

        Private Function CreateMetricsFont() As Font Implements ITabProvider.CreateMetricsFont
            Return New Font(Me._tabControl.Font, Me._tabControl.Font.Style)
        End Function

        Private Function GetMarshallingControl() As Control Implements ITabProvider.GetMarshallingControl
            Return Me._tabControl
        End Function

        Private Function GetTabItemState(ByVal tab As ITabItem) As TabState Implements ITabProvider.GetTabItemState
            Dim state As TabState = TabState.Normal
            If tab Is Me._tabControl.SelectedTab Then state = state Or TabState.Selected
            If tab Is Me._tabControl.ActiveTab Then state = state Or TabState.Active
            If tab Is Me._tabControl.TabManager.HotTrackTabItem AndAlso Me._tabControl.HotTrack Then state = state Or TabState.Hot
            Return state
        End Function

        Private Function GetTabParentAccessibleObject() As AccessibleObject Implements ITabProvider.GetTabParentAccessibleObject
            Return Me._tabControl.AccessibilityObject
        End Function

        Private ReadOnly Property HotkeyPrefix() As System.Drawing.Text.HotkeyPrefix Implements ITabProvider.HotkeyPrefix
            Get
                Return If(Me._tabControl.UseMnemonicsResolved, System.Drawing.Text.HotkeyPrefix.Show, System.Drawing.Text.HotkeyPrefix.None)
            End Get
        End Property

        Private ReadOnly Property HotTrack() As Boolean Implements ITabProvider.HotTrack
            Get
                Return Me._tabControl.HotTrack
            End Get
        End Property

        Private ReadOnly Property ImageList() As ImageList Implements ITabProvider.ImageList
            Get
                Return Me._tabControl.ImageList
            End Get
        End Property

        Private ReadOnly Property ImageSize() As Size Implements ITabProvider.ImageSize
            Get
                Return If(Me._tabControl.ImageList Is Nothing, Size.Empty, Me._tabControl.ImageSize)
            End Get
        End Property

        Private ReadOnly Property ImageTransparentColor() As Color Implements ITabProvider.ImageTransparentColor
            Get
                Return Me._tabControl.ImageTransparentColor
            End Get
        End Property

        Private ReadOnly Property InterRowSpacing() As DefaultableInteger Implements ITabProvider.InterRowSpacing
            Get
                Return Me._tabControl.InterRowSpacing
            End Get
        End Property

        Private ReadOnly Property InterTabSpacing() As DefaultableInteger Implements ITabProvider.InterTabSpacing
            Get
                Return Me._tabControl.InterTabSpacing
            End Get
        End Property

        Private ReadOnly Property MaxAvailableTabAreaSize() As Size Implements ITabProvider.MaxAvailableTabAreaSize
            Get
                Return Me._tabControl.ClientSize
            End Get
        End Property

        Private ReadOnly Property MaxTabWidth() As Integer Implements ITabProvider.MaxTabWidth
            Get
                Return Me._tabControl.MaxTabWidth
            End Get
        End Property

        Private ReadOnly Property MaxVisibleTabRows() As Integer Implements ITabProvider.MaxVisibleTabRows
            Get
                Return Me._tabControl.MaxVisibleTabRows
            End Get
        End Property

        Private ReadOnly Property MinTabWidth() As Integer Implements ITabProvider.MinTabWidth
            Get
                Return Me._tabControl.MinTabWidth
            End Get
        End Property

        Private ReadOnly Property MultiRowSelectionStyle() As MultiRowSelectionStyle Implements ITabProvider.MultiRowSelectionStyle
            Get
                Return Me._tabControl.MultiRowSelectionStyle
            End Get
        End Property

        Private Sub ResolveClientAreaAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags) Implements ITabProvider.ResolveClientAreaAppearance
            Me._tabControl.ResolveClientAreaAppearance(appearance, requestedProps)
        End Sub

        Private Sub ResolveDefaultAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags) Implements ITabProvider.ResolveDefaultAppearance
            Me._tabControl.ResolveDefaultTabAppearance(Nothing, appearance, requestedProps)
        End Sub

        Private Sub ResolveScrollButtonAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags) Implements ITabProvider.ResolveScrollButtonAppearance
            If Me._tabControl.HasScrollButtonAppearance Then Me._tabControl.ScrollButtonAppearance.MergeData(appearance, requestedProps)
        End Sub

        Private Sub ResolveScrollTrackAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags) Implements ITabProvider.ResolveScrollTrackAppearance
            If Me._tabControl.HasScrollTrackAppearance Then Me._tabControl.ScrollTrackAppearance.MergeData(appearance, requestedProps)
        End Sub

        Private ReadOnly Property ScaleImages() As ScaleImage Implements ITabProvider.ScaleImages
            Get
                Return Me._tabControl.ScaleImages
            End Get
        End Property

        Private ReadOnly Property ScrollArrowStyle() As ScrollArrowStyle Implements ITabProvider.ScrollArrowStyle
            Get
                Return Me._tabControl.ScrollArrowStyle
            End Get
        End Property

        Private ReadOnly Property ScrollButtonStyle() As UIElementButtonStyle Implements ITabProvider.ScrollButtonStyle
            Get
                Return Me._tabControl.ScrollButtonStyle
            End Get
        End Property

        Private ReadOnly Property ScrollButtonTypes() As ScrollButtonTypes Implements ITabProvider.ScrollButtonTypes
            Get
                Return Me._tabControl.ScrollButtonTypes
            End Get
        End Property

        Private ReadOnly Property ScrollButtons() As TabScrollButtons Implements ITabProvider.ScrollButtons
            Get
                Return Me._tabControl.ScrollButtons
            End Get
        End Property

        Private ReadOnly Property ScrollTrackExtent() As Integer Implements ITabProvider.ScrollTrackExtent
            Get
                Return Me._tabControl.ScrollTrackExtent
            End Get
        End Property

        Private ReadOnly Property ShowButtonSeparators() As Boolean Implements ITabProvider.ShowButtonSeparators
            Get
                Return Me._tabControl.ShowButtonSeparators
            End Get
        End Property

        Private ReadOnly Property ShowCloseButton() As Boolean Implements ITabProvider.ShowCloseButton
            Get
                Return False
            End Get
        End Property

        Private ReadOnly Property ShowToolTips() As Boolean Implements ITabProvider.ShowToolTips
            Get
                Return Me._tabControl.ShowToolTips
            End Get
        End Property

        ''' <summary>The tab style the control's style draws with.</summary>
        Private ReadOnly Property Style() As TabStyle Implements ITabProvider.Style
            Get
                Select Case Me._tabControl.StyleResolved
                    Case UltraTabControlStyle.PropertyPage : Return TabStyle.PropertyPage
                    Case UltraTabControlStyle.StateButtons : Return TabStyle.StateButtons
                    Case UltraTabControlStyle.VisualStudio2005 : Return TabStyle.VisualStudio2005
                    Case UltraTabControlStyle.Wizard : Return TabStyle.Wizard
                End Select
                Return TabStyle.Default
            End Get
        End Property

        Private ReadOnly Property TabButtonStyle() As UIElementButtonStyle Implements ITabProvider.TabButtonStyle
            Get
                Return Me._tabControl.TabButtonStyle
            End Get
        End Property

        Private ReadOnly Property TabLayoutStyle() As TabLayoutStyle Implements ITabProvider.TabLayoutStyle
            Get
                Return Me._tabControl.TabLayoutStyle
            End Get
        End Property

        Private ReadOnly Property TabOrientation() As TabOrientation Implements ITabProvider.TabOrientation
            Get
                Return Me._tabControl.TabOrientation
            End Get
        End Property

        Private ReadOnly Property TabPadding() As Size Implements ITabProvider.TabPadding
            Get
                Return Me._tabControl.TabPadding
            End Get
        End Property

        Private ReadOnly Property TabSize() As Size Implements ITabProvider.TabSize
            Get
                Return Me._tabControl.TabSize
            End Get
        End Property

        ''' <summary>The tabs in their visible order.</summary>
        Private ReadOnly Property Tabs() As IList Implements ITabProvider.Tabs
            Get
                Return Me._tabControl.VisibleTabsWrapper
            End Get
        End Property

        Private ReadOnly Property TabsPerRow() As Integer Implements ITabProvider.TabsPerRow
            Get
                Return Me._tabControl.TabsPerRow
            End Get
        End Property

        Private ReadOnly Property TextOrientation() As TextOrientation Implements ITabProvider.TextOrientation
            Get
                Return Me._tabControl.TextOrientation
            End Get
        End Property

        Private ReadOnly Property VisibleTabsCount() As Integer Implements ITabProvider.VisibleTabsCount
            Get
                Return Me._tabControl.Tabs.VisibleTabsCount
            End Get
        End Property
    End Class

End Namespace
