Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinDock

    ''' <summary>
    ''' Resolves which dock pane lies under a point by walking elements through the manager's
    ''' ElementFromPoint. After FindPaneElement returns, read the result from Pane and Element. The
    ''' Include flags filter by host control type and by pane state, and they stay set between
    ''' searches.
    ''' </summary>
    Friend Class PaneLocator

#Region "Member Variables"

        Private locatedPane As DockablePaneBase = Nothing
        Private locatedElement As UIElement = Nothing
        Private controlToIgnore As Control = Nothing
        Private paneToIgnore As DockablePaneBase = Nothing
        Private manager As UltraDockManager = Nothing
        Private findPaneHandlerValue As UltraDockManager.FindElementHandler = Nothing

        Private includeFloating As Boolean = True
        Private includeAutoHide As Boolean = True
        Private includeControlPanesValue As Boolean = True
        Private includeUnpinnedTabAreasValue As Boolean = True

#End Region

#Region "Constructor"

        Friend Sub New(ByVal manager As UltraDockManager)
            Me.manager = manager
        End Sub

#End Region

#Region "Properties"

        Friend Property IncludeFloatingPanes() As Boolean
            Get
                Return includeFloating
            End Get
            Set(ByVal Value As Boolean)
                includeFloating = Value
            End Set
        End Property

        Friend Property IncludeAutoHideControl() As Boolean
            Get
                Return includeAutoHide
            End Get
            Set(ByVal Value As Boolean)
                includeAutoHide = Value
            End Set
        End Property

        Friend Property IncludeControlPanes() As Boolean
            Get
                Return includeControlPanesValue
            End Get
            Set(ByVal Value As Boolean)
                includeControlPanesValue = Value
            End Set
        End Property

        Friend Property IncludeUnpinnedTabAreas() As Boolean
            Get
                Return includeUnpinnedTabAreasValue
            End Get
            Set(ByVal Value As Boolean)
                includeUnpinnedTabAreasValue = Value
            End Set
        End Property

        Friend ReadOnly Property Pane() As DockablePaneBase
            Get
                Return locatedPane
            End Get
        End Property

        Friend ReadOnly Property Element() As UIElement
            Get
                Return locatedElement
            End Get
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Both results are cleared first, so a search that matches nothing leaves Pane and Element
        ''' as Nothing. The two ignore arguments stay stored until the next search.
        ''' </summary>
        Friend Sub FindPaneElement(ByVal pt As Point, ByVal controlToIgnore As Control, ByVal paneToIgnore As DockablePaneBase)
            Me.locatedPane = Nothing
            Me.locatedElement = Nothing
            Me.controlToIgnore = controlToIgnore
            Me.paneToIgnore = paneToIgnore
            manager.ElementFromPoint(pt, FindPaneHandler)
        End Sub

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' The delegate is built on first use and reused by every later search.
        ''' </summary>
        Private ReadOnly Property FindPaneHandler() As UltraDockManager.FindElementHandler
            Get
                If findPaneHandlerValue Is Nothing Then
                    findPaneHandlerValue = New UltraDockManager.FindElementHandler(AddressOf Me.FindPaneElement)
                End If

                Return findPaneHandlerValue
            End Get
        End Property

        ''' <summary>
        ''' This is the per-element callback. It returns True only when it accepts the element and
        ''' records it; every other path returns False. Control-type checks run first, so a rejected
        ''' control never has its pane context resolved.
        ''' </summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Private Function FindPaneElement(ByVal control As Control, ByVal element As UIElement, ByVal pt As Point) As Boolean
            ' Don't include the control to ignore.
            If control Is controlToIgnore Then
                Return False
            End If

            ' If autohide is false, dont include the autohide control.
            If (Not Me.includeAutoHide AndAlso TypeOf control Is AutoHideControl) Then
                Return False
            End If

            ' If floating is false, dont include floating windows.
            If (Not Me.includeFloating AndAlso TypeOf control Is FloatingWindowContainer) Then
                Return False
            End If

            ' If control panes is false, dont include docked control panes.
            If (Not Me.includeControlPanesValue AndAlso TypeOf control Is DockableWindow) Then
                Return False
            End If

            ' Do not show unpinned tab areas if told not to
            If Not Me.IncludeUnpinnedTabAreas AndAlso TypeOf control Is UnpinnedTabArea Then
                Return False
            End If

            ' An element with no DockablePaneBase context cannot be a target.
            Dim pane As DockablePaneBase = TryCast(element.GetContext(GetType(DockablePaneBase), True), DockablePaneBase)

            If pane Is Nothing Then
                Return False
            End If

            ' Ignore the pane being moved except when its being dragged over itself.
            ' If the mouse is over the tab for the pane being dragged then the tab drop
            ' destination should be indicated rather than no indicator.
            If pane Is paneToIgnore AndAlso _
                element.GetAncestor(GetType(Infragistics.Win.UltraWinTabs.TabItemUIElement)) Is Nothing AndAlso _
                element.GetAncestor(GetType(Infragistics.Win.UltraWinTabs.TabItemButtonUIElement)) Is Nothing Then
                Return False
            End If

            ' The control check above only covers elements hosted on AutoHideControl. This check
            ' also rejects unpinned panes reached any other way.
            If pane.IsUnpinned AndAlso Not includeAutoHide Then
                Return False
            End If

            ' Don't indicate including a pane in a docked area if the area only contains 1 visible pane.
            If TypeOf pane Is DockAreaPane AndAlso pane.DockAreaPane.GetVisibleControlPaneCount() = 1 Then
                ' If the only visible pane of an area is the one being dragged, dropping it into
                ' that same area is not offered.
                If pane.DockAreaPane.Contains(Me.paneToIgnore, True) Then
                    Return False
                End If
            End If

            ' Don't indicate including a pane in a group if the group contains the pane to 
            ' ignore ( the pane being moved ).  
            If TypeOf Me.paneToIgnore Is DockableGroupPane Then
                ' A group being dragged must not be offered any of its own descendants as a
                ' target.
                If CType(paneToIgnore, DockableGroupPane).Contains(pane, True) Then
                    Return False
                End If
            End If

            ' If float panes is false dont include floating panes.
            If Not includeFloating AndAlso pane.DockedState = DockedState.Floating Then
                Return False
            End If

            ' If control panes is false, dont include control panes.
            If Not includeControlPanesValue AndAlso TypeOf pane Is DockableControlPane Then
                Return False
            End If

            ' Found the pane element.
            Me.locatedElement = element
            ' Element and pane are recorded together, so Pane is non-Nothing exactly when Element
            ' is.
            Me.locatedPane = pane
            Return True
        End Function

#End Region

    End Class

End Namespace
