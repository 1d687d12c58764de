' Runs the tab strip of a docked group pane whose child panes appear as tabs. TabManagerBase
' supplies default provider values, and this class re-implements the ITabProvider members whose
' values come from the group's resolved settings: layout, orientation, style and default
' appearance. Mouse handling works as a chain. AfterMouseDownTab records the button and decides
' whether the drag manager takes the press. A click or auto-select makes the pane the group's
' selected pane and activates it, and a left double-click may toggle its docked state. Hovering a
' tab shows a tooltip through the dock manager.
#Region "Imports"

Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinTabs


#End Region

Namespace Infragistics.Win.UltraWinDock
    Public Class GroupTabManager
        Inherits TabManagerBase
        Implements ITabProvider

#Region "Constructor"

        ''' <summary>
        ''' The owning group goes to the base, which keeps it for Group and Manager.
        ''' </summary>
        Friend Sub New(ByVal group As DockableGroupPane)
            MyBase.New(group)
        End Sub

#End Region ' Constructor

#Region "Methods"

#Region "Protected"

        ''' <summary>
        ''' Tooltip text comes first from the pane's ToolTipTab. Only when that is Nothing or empty,
        ''' and the tab text was not fully drawn (isAllTextRendered False), does the resolved tab
        ''' text take its place. If the text is fully drawn and ToolTipTab is unset, the empty or
        ''' Nothing value is what reaches ShowToolTip.
        ''' </summary>
        Protected Overrides Sub MouseHoverTab(ByVal element As Infragistics.Win.UIElement, ByVal tab As Infragistics.Win.UltraWinTabs.ITabItem, ByVal isAllTextRendered As Boolean)
            Dim dockManager As UltraDockManager = Me.Manager

            If Not dockManager Is Nothing Then
                Dim pane As DockablePaneBase = TryCast(tab, DockablePaneBase)
                Dim text As String = pane.ToolTipTab
                If text Is Nothing OrElse text.Length = 0 Then
                    If isAllTextRendered = False Then
                        text = pane.TextTabResolved
                        ' Only text longer than two characters goes through StripMnemonics; a one-
                        ' or two-character text is shown as it stands.
                        If text IsNot Nothing AndAlso 2 < text.Length Then
                            text = Infragistics.Win.Utilities.StripMnemonics(text)
                        End If
                    End If
                End If

                ' The group tab manager will always take care of
                ' hiding the tooltip
                ' properly
                dockManager.ShowToolTip(element, text, False)
            End If
        End Sub

        ''' <summary>
        ''' An automatic selection is handled exactly like a click, so the pane also becomes the
        ''' group's selected pane and is activated.
        ''' </summary>
        Protected Overrides Sub AutoSelectTab(ByVal tab As Infragistics.Win.UltraWinTabs.ITabItem)
            MyBase.AutoSelectTab(tab)

            Me.TabClick(tab)
        End Sub

        Protected Overrides Sub TabClick(ByVal tab As Infragistics.Win.UltraWinTabs.ITabItem)
            MyBase.TabClick(tab)

            Dim pane As DockablePaneBase = TryCast(tab, DockablePaneBase)

            ' Tabs that aren't DockablePaneBase get only the base click handling.
            If pane Is Nothing Then
                Return
            End If

            ' The group's selection is set before Activate, so the pane is already the selected
            ' tab when it becomes active.
            Me.Group.SelectedTabPane = pane

            pane.Activate()
        End Sub

        Protected Overrides Sub DoubleClickTab(ByVal element As Infragistics.Win.UIElement, ByVal tab As Infragistics.Win.UltraWinTabs.ITabItem)
            MyBase.DoubleClickTab(element, tab)

            Dim pane As DockablePaneBase = TryCast(tab, DockablePaneBase)

            If pane Is Nothing Then
                Return
            End If

            ' lastMouseDownButton is set by AfterMouseDownTab; a double-click made with any button
            ' other than the left one does nothing here.
            If Me.lastMouseDownButton <> MouseButtons.Left Then
                Return
            End If

            ' The docked state is toggled only when the pane's resolved DoubleClickAction is
            ' ToggleDockedState.
            If pane.SettingsResolved.DoubleClickAction = PaneDoubleClickAction.ToggleDockedState Then
                pane.ToggleDockState()
            End If
        End Sub

        ''' <summary>
        ''' Holds the button of the latest mouse down on a tab, read by DoubleClickTab; it is None
        ''' until the first press.
        ''' </summary>
        Private lastMouseDownButton As MouseButtons = MouseButtons.None
        Protected Overrides Function AfterMouseDownTab(ByVal element As Infragistics.Win.UIElement, ByVal tab As Infragistics.Win.UltraWinTabs.ITabItem, ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
            ' The button is recorded before the Manager check, so DoubleClickTab sees it even when
            ' no dock manager is attached.
            Me.lastMouseDownButton = e.Button

            If Not Me.Manager Is Nothing Then
                Dim pane As DockablePaneBase = TryCast(tab, DockablePaneBase)

                ' If we are not selected yet, then the MouseDown will select the pane,
                ' so don't allow the drag manager to handle it. Under VS.NET 2005, it
                ' seems to move a pane (if not selected) beforing mouse down.
                If TypeOf element Is TabItemUIElement AndAlso pane IsNot Me.Group.SelectedTabPane Then
                    Return False
                End If

                ' Unselected panes never reach the drag manager, so their first mouse down only
                ' selects them.
                If Me.Manager.DragManager.ProcessMouseDown(element, e) Then
                    ' True tells the caller that the drag manager consumed the press; every other
                    ' path returns False.
                    Return True
                End If
            End If

            Return False
        End Function

#End Region ' Protected

#End Region ' Methods

#Region "ITabProvider Members"

        ''' <summary>
        ''' Auto-select is on only for the SingleRowCompressed layout, which the mapping below
        ''' produces from TabSizing.Compressed.
        ''' </summary>
        Private ReadOnly Property AutoSelect() As Boolean Implements ITabProvider.AutoSelect
            Get
                Return Me.TabProvider.TabLayoutStyle = Infragistics.Win.UltraWinTabs.TabLayoutStyle.SingleRowCompressed
            End Get
        End Property

        Private Sub ResolveDefaultAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags) Implements ITabProvider.ResolveDefaultAppearance
            ' The default appearance is the tab area appearance from the group's resolved
            ' settings, whereas the base version leaves it untouched.
            Me.Group.GroupSettingsResolved.ResolveTabAreaAppearance(appearance, requestedProps)
        End Sub

        Private ReadOnly Property Style() As Infragistics.Win.UltraWinTabs.TabStyle Implements ITabProvider.Style
            Get
                Return Me.Group.GroupSettingsResolved.TabStyle
            End Get
        End Property

        Private ReadOnly Property TabLayoutStyle() As Infragistics.Win.UltraWinTabs.TabLayoutStyle Implements ITabProvider.TabLayoutStyle
            Get
                ' Each listed TabSizing value maps to a single-row layout; any other value falls
                ' back to SingleRowAutoSize.
                Select Case Me.Group.GroupSettingsResolved.TabSizing
                    Case TabSizing.Fixed
                        Return Infragistics.Win.UltraWinTabs.TabLayoutStyle.SingleRowFixed
                    Case TabSizing.Justified
                        Return Infragistics.Win.UltraWinTabs.TabLayoutStyle.SingleRowJustified
                    Case TabSizing.Compressed
                        Return Infragistics.Win.UltraWinTabs.TabLayoutStyle.SingleRowCompressed
                    Case TabSizing.TabsPerRow
                        Return Infragistics.Win.UltraWinTabs.TabLayoutStyle.SingleRowTabsPerRow
                    Case TabSizing.SizeToFit
                        Return Infragistics.Win.UltraWinTabs.TabLayoutStyle.SingleRowSizeToFit
                    Case Else
                        Return Infragistics.Win.UltraWinTabs.TabLayoutStyle.SingleRowAutoSize
                End Select
            End Get
        End Property

        Private ReadOnly Property TabOrientation() As Infragistics.Win.UltraWinTabs.TabOrientation Implements ITabProvider.TabOrientation
            Get
                ' Top, Left and Right map directly; every other tab location yields BottomLeft.
                Select Case Me.Group.GroupSettingsResolved.TabLocation
                    Case Location.Top
                        Return Infragistics.Win.UltraWinTabs.TabOrientation.TopLeft
                    Case Location.Left
                        Return Infragistics.Win.UltraWinTabs.TabOrientation.LeftBottom
                    Case Location.Right
                        Return Infragistics.Win.UltraWinTabs.TabOrientation.RightTop
                    Case Else
                        Return Infragistics.Win.UltraWinTabs.TabOrientation.BottomLeft
                End Select
            End Get
        End Property

        Private ReadOnly Property VisibleTabsCount() As Integer Implements ITabProvider.VisibleTabsCount
            Get
                Dim count As Integer = 0

                ' The loop walks a snapshot array rather than Tabs itself, so panes removed while
                ' their visibility is read don't disturb it; the Contains check below detects such
                ' removals.
                Dim itemsArray As Object() = CType(Me.Tabs.ToArray(GetType(Object)), Object())
                Try
                    For Each item As Object In itemsArray
                        Dim pane As DockablePaneBase = TryCast(item, DockablePaneBase)
                        ' Entries that aren't panes are traced and skipped, never counted.
                        If pane Is Nothing Then
                            Trace.WriteLine(String.Format("Invalid 'DockablePaneBase' entry in the Tabs collection of '{0}'", Me.Group))
                        ElseIf Me.Tabs.Contains(pane) = False Then
                            Dim format As String = "TabItem '{0}' was removed from the Tabs collection during the calculation of the VisibleTabsCount of '{1}'." & _
                                ControlChars.NewLine & "{2}"

                            Dim text As String = String.Format(format, pane, Me.Group, Environment.StackTrace)
                            Trace.WriteLine(text)
                        ElseIf pane.IsVisibleInDockArea AndAlso CType( _
                            pane, ITabItem).Visible Then
                            count += 1
                        End If
                    Next item
                Catch ex As Exception
                    ' Any exception while counting is traced and reported as zero visible tabs.
                    Trace.WriteLine(String.Format("Error: {0}" & ControlChars.NewLine & "{1}", ex.Message, Environment.StackTrace))
                    Return 0
                End Try

                Return count
            End Get
        End Property

#End Region

    End Class
End Namespace
