' Manages the tabs of unpinned panes along the edge of a dock area. It re-implements ITabProvider
' so that hover selection, tab style, compression and orientation follow the dock manager's
' unpinned-tab settings and the side the dock area is docked to. All other provider members keep
' the TabManagerBase defaults. Hovering or clicking a tab leads to flyouts or tooltips, and
' entering or leaving a tab is reported to the dock manager's AutoHideControl. With no dock
' manager, hover auto-select stays on, the style is Flat and the tabs are compressed.
#Region "Imports Statements"
Imports Infragistics.Win.UltraWinTabs

#End Region ' Imports Statements

Namespace Infragistics.Win.UltraWinDock
    Public Class UnpinnedTabManager
        Inherits TabManagerBase
        Implements ITabProvider

#Region "Constructors"

        Friend Sub New(ByVal group As DockableGroupPane)
            MyBase.New(group)
        End Sub


#End Region ' Constructors

#Region "ITabProvider Members"

        ''' <summary>
        ''' Hover selection is on unless the hover action is None, and it is also on when there is
        ''' no manager.
        ''' </summary>
        Private ReadOnly Property AutoSelect() As Boolean Implements Infragistics.Win.UltraWinTabs.ITabProvider.AutoSelect
            Get
                Dim dockManager As UltraDockManager = Me.Manager

                If dockManager Is Nothing Then
                    Return True
                End If

                Select Case dockManager.UnpinnedTabHoverAction
                    Case UnpinnedTabHoverAction.None
                        Return False
                    Case Else
                        Return True
                End Select

            End Get
        End Property

        ''' <summary>
        ''' Forces a transparent back color and clears BackColor from requestedProps, so later
        ''' resolution steps no longer request that property.
        ''' </summary>
        Private Sub ResolveDefaultAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags) Implements Infragistics.Win.UltraWinTabs.ITabProvider.ResolveDefaultAppearance

            appearance.BackColor = Color.Transparent

            requestedProps = requestedProps And Not _
                AppearancePropFlags.BackColor

        End Sub

        Private ReadOnly Property Style() As Infragistics.Win.UltraWinTabs.TabStyle Implements Infragistics.Win.UltraWinTabs.ITabProvider.Style
            Get
                Dim dockManager As UltraDockManager = Me.Manager

                ' Flat is the style used when there is no dock manager.
                Dim resolvedStyle As TabStyle = TabStyle.Flat

                If Not dockManager Is Nothing Then
                    resolvedStyle = dockManager.UnpinnedTabStyleResolved
                End If

                Return resolvedStyle
            End Get
        End Property

        Private ReadOnly Property TabLayoutStyle() As Infragistics.Win.UltraWinTabs.TabLayoutStyle Implements Infragistics.Win.UltraWinTabs.ITabProvider.TabLayoutStyle
            Get
                Dim dockManager As UltraDockManager = Me.Manager

                ' Tabs are compressed when there is no manager or CompressUnpinnedTabs is set;
                ' otherwise they auto-size.
                Return If(dockManager Is Nothing OrElse dockManager.CompressUnpinnedTabs, Infragistics.Win.UltraWinTabs.TabLayoutStyle.SingleRowCompressed, Infragistics.Win.UltraWinTabs.TabLayoutStyle.SingleRowAutoSize)
            End Get
        End Property

        Private ReadOnly Property TabOrientation() As Infragistics.Win.UltraWinTabs.TabOrientation Implements Infragistics.Win.UltraWinTabs.ITabProvider.TabOrientation
            Get
                Dim dockArea As DockAreaPane = Me.Group.DockAreaPane
                ' Without a dock area the default orientation is used.
                If dockArea Is Nothing Then
                    Return Infragistics.Win.UltraWinTabs.TabOrientation.Default
                End If

                ' Docked left gives RightTop, docked right gives LeftBottom, docked top gives
                ' BottomLeft, and any other docked location gives TopLeft.
                Select Case dockArea.DockedLocation
                    Case DockedLocation.DockedLeft
                        Return Infragistics.Win.UltraWinTabs.TabOrientation.RightTop

                    Case DockedLocation.DockedRight
                        Return Infragistics.Win.UltraWinTabs.TabOrientation.LeftBottom

                    Case DockedLocation.DockedTop
                        Return Infragistics.Win.UltraWinTabs.TabOrientation.BottomLeft

                    Case Else
                        Return Infragistics.Win.UltraWinTabs.TabOrientation.TopLeft
                End Select
            End Get
        End Property

        Private ReadOnly Property VisibleTabsCount() As Integer Implements Infragistics.Win.UltraWinTabs.ITabProvider.VisibleTabsCount
            Get
                Dim visibleTabCount As Integer = 0

                ' Counts tabs that are not Closed and are visible as tab items. Unlike
                ' GroupTabManager, it iterates Tabs directly and checks Closed rather than
                ' IsVisibleInDockArea.
                For Each tab As DockablePaneBase In Me.Tabs
                    If Not tab.Closed AndAlso CType(tab, ITabItem).Visible Then
                        visibleTabCount += 1
                    End If
                Next

                Return visibleTabCount
            End Get
        End Property

        Protected Overrides ReadOnly Property DefaultSelectedTabItem() As Infragistics.Win.UltraWinTabs.ITabItem
            Get
                ' When no tab is chosen explicitly, the first visible tab becomes the selection.
                Return Me.FirstVisibleTabItem
            End Get
        End Property

        Private ReadOnly Property TextOrientation() As Infragistics.Win.UltraWinTabs.TextOrientation Implements Infragistics.Win.UltraWinTabs.ITabProvider.TextOrientation
            Get
                Dim dockArea As DockAreaPane = Me.Group.DockAreaPane

                ' DefaultPlus180 is used only for a dock area docked right; any other side, or no
                ' dock area, keeps Default.
                If dockArea Is Nothing OrElse dockArea.DockedLocation <> DockedLocation.DockedRight Then
                    Return Infragistics.Win.UltraWinTabs.TextOrientation.Default
                End If

                Return Infragistics.Win.UltraWinTabs.TextOrientation.DefaultPlus180
            End Get
        End Property

#End Region ' ITabProvider Members

#Region "Overrides"


        Protected Overrides Sub AutoSelectTab(ByVal tab As Infragistics.Win.UltraWinTabs.ITabItem)
            Dim dockManager As UltraDockManager = Me.Manager

            ' The base auto-select runs only for AutoDisplay or when no manager is attached;
            ' Flyout, DisplayToolTip and None skip it.
            If dockManager Is Nothing OrElse dockManager.UnpinnedTabHoverAction = UnpinnedTabHoverAction.AutoDisplay Then
                MyBase.AutoSelectTab(tab)
            End If

            Dim controlPane As DockableControlPane = TryCast(tab, DockableControlPane)

            ' A flyout or tooltip needs an unpinned control pane and a manager. Everything else
            ' stops here, including the no-manager case that did get base selection.
            If controlPane Is Nothing OrElse Not controlPane.IsUnpinned OrElse dockManager Is Nothing Then
                Return
            End If

            Select Case dockManager.UnpinnedTabHoverAction
                Case UnpinnedTabHoverAction.Flyout
                    ' A hover flyout passes False as the second argument, while a click passes
                    ' True.
                    controlPane.Flyout(True, False)
                Case UnpinnedTabHoverAction.DisplayToolTip
                    Dim text As String = controlPane.ToolTipTab

                    ' Only Nothing falls back to the tab text; an empty ToolTipTab is passed on as
                    ' it is, unlike the group manager's hover handling.
                    If text Is Nothing Then
                        text = controlPane.TextTabResolved
                    End If

                    dockManager.ShowUnpinnedToolTip(controlPane, text)
                Case UnpinnedTabHoverAction.None
                    ' do nothing
            End Select


        End Sub

        Protected Overrides Sub TabClick(ByVal tab As Infragistics.Win.UltraWinTabs.ITabItem)
            MyBase.TabClick(tab)

            Dim controlPane As DockableControlPane = TryCast(tab, DockableControlPane)
            If controlPane Is Nothing Then
                Return
            End If

            ' Every click on a control pane tab flies it out, whether or not the pane is unpinned.
            controlPane.Flyout(True, True)

        End Sub

        Protected Overrides Sub MouseEnterTab(ByVal tab As Infragistics.Win.UltraWinTabs.ITabItem)
            MyBase.MouseEnterTab(tab)

            Dim dockManager As UltraDockManager = Me.Manager

            If Not dockManager Is Nothing Then
                ' A tab that isn't a DockableControlPane is passed on as Nothing, both here and on
                ' mouse leave.
                dockManager.AutoHideControl.MouseEnterAutoHideTab(TryCast(tab, DockableControlPane))
            End If
        End Sub

        Protected Overrides Sub MouseLeaveTab(ByVal tab As Infragistics.Win.UltraWinTabs.ITabItem)
            MyBase.MouseLeaveTab(tab)
            Dim dockManager As UltraDockManager = Me.Manager

            If Not dockManager Is Nothing Then
                dockManager.AutoHideControl.MouseLeaveAutoHideTab(TryCast(tab, DockableControlPane))
            End If
        End Sub

        Protected Overrides ReadOnly Property TabLineHeight() As Integer
            Get
                ' Unpinned tabs report no tab line height.
                Return 0
            End Get
        End Property

        Protected Overrides ReadOnly Property SpaceBeforeTabs() As Integer
            Get
                ' The base spacing before and after the tabs is kept only for the PropertyPage and
                ' PropertyPageSelected styles. With the Flat fallback style, for example, both
                ' spacings are 0.
                Select Case CType(Me, ITabProvider).Style
                    Case TabStyle.PropertyPage
                        Return MyBase.SpaceBeforeTabs
                    Case TabStyle.PropertyPageSelected
                        Return MyBase.SpaceBeforeTabs
                    Case Else
                        Return 0
                End Select
            End Get
        End Property

        Protected Overrides ReadOnly Property SpaceAfterTabs() As Integer
            Get
                Select Case CType(Me, ITabProvider).Style
                    Case TabStyle.PropertyPage
                        Return MyBase.SpaceAfterTabs
                    Case TabStyle.PropertyPageSelected
                        Return MyBase.SpaceAfterTabs
                    Case Else
                        Return 0
                End Select
            End Get
        End Property

#End Region ' Overrides

    End Class
End Namespace
