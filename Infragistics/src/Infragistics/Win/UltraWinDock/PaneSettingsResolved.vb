' Resolves the effective value of each dockable-pane setting by checking, in order, the pane's own
' Settings, its parent's DefaultPaneSettings and the manager's DefaultPaneSettings, then falling
' back to a built-in default when all three report Default (or -1 for integer values). For a group
' pane, most Allow* flags and DoubleClickAction fall back to a combined value over the group's
' pinned, open child panes, and each child is resolved through its own SettingsResolved. The
' appearance methods build an AppearanceData in a fixed order: state-specific appearances (hot,
' active, selected), then the area's own appearance, then the general Appearance, each at all
' three levels. They then fill any property still requested with defaults chosen by window style
' or caption style. Each default step sets a property only when it is unset and still requested,
' then clears that flag from requestedProps so later steps skip it.
Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics
Imports Infragistics.Win
Imports System.Drawing
Imports Infragistics.Win.UltraWinTabs

Namespace Infragistics.Win.UltraWinDock

    ''' <summary>
    ''' Resolved settings of DockablePane.
    ''' </summary>
	Public Class PaneSettingsResolved

        ' 6/30/06 - NAS 6.2 CaptionAppearance
        Friend Const BorderStyleCaptionDefault As UIElementBorderStyle = UIElementBorderStyle.Solid

        ' 6/30/06 - NAS 6.2 CaptionAppearance - BorderStylePane
        Friend Const BorderStylePaneDefault As UIElementBorderStyle = UIElementBorderStyle.None

        ''' <summary>
        ''' Instance of pane object
        ''' </summary>
		Private pane As DockablePaneBase = Nothing

        ''' <summary>
        ''' Initializes a new <see cref="PaneSettingsResolved"/>
        ''' </summary>
        ''' <param name="pane">Instance of DockablePaneBase</param>
        Public Sub New(ByVal pane As DockablePaneBase)

            ' A null pane is rejected here because the getters below read pane directly. A missing
            ' pane would otherwise fail later inside an arbitrary property getter instead of at
            ' construction.
            If pane Is Nothing Then
                Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_31"))
            End If

            ' Only the reference is stored. Every getter reads the pane's current settings each
            ' time it runs, so results follow later changes to the pane, its parent or its manager
            ' without any cache to invalidate.
            Me.pane = pane
        End Sub

        ''' <summary>
        ''' Returns true if the user can pin the object away from its docked positon (using GroupSettings.AllowPin)
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property AllowPin() As DefaultableBoolean
            Get

                ' 8/31/04 - Added if statement
                If TypeOf pane Is DockableControlPane AndAlso CType(pane, DockableControlPane).IsMdiChild Then
                    ' A control pane shown as an MDI child can never be pinned. This test runs
                    ' before the settings chain, so not even an explicit True on the pane can
                    ' override it.
                    Return DefaultableBoolean.False
                End If

                ' The first level that is not Default wins, in the order pane, parent defaults,
                ' manager defaults. Example: pane Default, parent False, manager True resolves to
                ' False, and the manager value is never read.
                If (pane.Settings.AllowPin <> DefaultableBoolean.Default) Then
                    Return pane.Settings.AllowPin
                End If

                ' Parent and Manager can be Nothing for a pane that is not attached. An absent
                ' level is skipped rather than treated as a value.
                If Not pane.Parent Is Nothing AndAlso _
                        pane.Parent.DefaultPaneSettings.AllowPin <> DefaultableBoolean.Default Then

                    Return pane.Parent.DefaultPaneSettings.AllowPin
                End If

                If Not pane.Manager Is Nothing AndAlso _
                        pane.Manager.DefaultPaneSettings.AllowPin <> DefaultableBoolean.Default Then

                    Return pane.Manager.DefaultPaneSettings.AllowPin
                End If

                ' With nothing set at any level, a group takes its answer from its children. It is
                ' True as soon as one pinned, open child resolves True, and False otherwise. An
                ' empty group, or one whose children are all unpinned or closed, resolves False.
                ' Children are resolved through their own SettingsResolved, so nested groups are
                ' evaluated recursively from the bottom up.
                If TypeOf pane Is DockableGroupPane Then
                    Dim group As DockableGroupPane = TryCast(pane, DockableGroupPane)

                    ' if any of the panes can be pinned, return true
                    For Each hidePane As DockablePaneBase In group.Panes
                        ' Unpinned or closed children are skipped, so they never make the group
                        ' pinnable even if their own AllowPin resolves True.
                        If hidePane.IsUnpinned = False AndAlso hidePane.Closed = False AndAlso _
                            hidePane.SettingsResolved.AllowPin = DefaultableBoolean.True Then

                            Return DefaultableBoolean.True
                        End If
                    Next

                    Return DefaultableBoolean.False
                End If

                ' A non-group pane with no explicit value at any level defaults to True.
                Return DefaultableBoolean.True
            End Get
        End Property

        ''' <summary>
        ''' Returns true if user can drag object (using GroupSettings.AllowDragging)
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property AllowDragging() As DefaultableBoolean
            Get

                ' 8/31/04 - Added if statement
                If TypeOf pane Is DockableControlPane AndAlso CType(pane, DockableControlPane).IsMdiChild Then
                    ' MDI children are never draggable. This check comes before the design-mode
                    ' test below, so it holds even in the designer.
                    Return DefaultableBoolean.False
                End If

                ' 9/23/05 BR06383
                If Not pane.Manager Is Nothing AndAlso pane.Manager.IsDesignMode Then
                    ' In design mode dragging is allowed regardless of settings, overriding even
                    ' an explicit False on the pane or its defaults.
                    Return DefaultableBoolean.True
                End If

                ' Same three-level chain as AllowPin. Only a value other than Default stops the
                ' search at a level.
                If (pane.Settings.AllowDragging <> DefaultableBoolean.Default) Then
                    Return pane.Settings.AllowDragging
                End If

                If Not pane.Parent Is Nothing AndAlso _
                        pane.Parent.DefaultPaneSettings.AllowDragging <> DefaultableBoolean.Default Then

                    Return pane.Parent.DefaultPaneSettings.AllowDragging
                End If

                If Not pane.Manager Is Nothing AndAlso _
                        pane.Manager.DefaultPaneSettings.AllowDragging <> DefaultableBoolean.Default Then

                    Return pane.Manager.DefaultPaneSettings.AllowDragging
                End If

                ' Group fallback: True if any pinned, open child resolves AllowDragging True,
                ' otherwise False. An empty group is therefore False.
                If TypeOf pane Is DockableGroupPane Then
                    Dim group As DockableGroupPane = TryCast(pane, DockableGroupPane)

                    ' if any of the panes can be dragged, return true
                    For Each hidePane As DockablePaneBase In group.Panes
                        If hidePane.IsUnpinned = False AndAlso hidePane.Closed = False AndAlso _
                            hidePane.SettingsResolved.AllowDragging = DefaultableBoolean.True Then

                            Return DefaultableBoolean.True
                        End If
                    Next

                    Return DefaultableBoolean.False
                End If

                ' Non-group panes with nothing set are draggable by default.
                Return DefaultableBoolean.True
            End Get
        End Property

        ''' <summary>
        ''' Returns true if the user can allow the object to be docked on the left (using GroupSettings.AllowDockLeft)
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property AllowDockLeft() As DefaultableBoolean
            Get

                ' Unlike AllowPin and AllowDragging, the docking flags have no MDI-child or
                ' design-mode check, so they come purely from the settings chain and the fallback
                ' below.
                If (pane.Settings.AllowDockLeft <> DefaultableBoolean.Default) Then
                    Return pane.Settings.AllowDockLeft
                End If

                If Not pane.Parent Is Nothing AndAlso _
                        pane.Parent.DefaultPaneSettings.AllowDockLeft <> DefaultableBoolean.Default Then

                    Return pane.Parent.DefaultPaneSettings.AllowDockLeft
                End If

                If Not pane.Manager Is Nothing AndAlso _
                        pane.Manager.DefaultPaneSettings.AllowDockLeft <> DefaultableBoolean.Default Then

                    Return pane.Manager.DefaultPaneSettings.AllowDockLeft
                End If

                ' A group allows left docking if at least one pinned, open child resolves
                ' AllowDockLeft True. With no qualifying child it resolves False.
                If TypeOf pane Is DockableGroupPane Then
                    Dim group As DockableGroupPane = TryCast(pane, DockableGroupPane)

                    ' if any of the panes can be docked, return true
                    For Each hidePane As DockablePaneBase In group.Panes
                        If hidePane.IsUnpinned = False AndAlso hidePane.Closed = False AndAlso _
                            hidePane.SettingsResolved.AllowDockLeft = DefaultableBoolean.True Then

                            Return DefaultableBoolean.True
                        End If
                    Next

                    Return DefaultableBoolean.False
                End If

                ' Any other pane type with no explicit value may dock on the left.
                Return DefaultableBoolean.True
            End Get
        End Property

        ''' <summary>
        ''' Returns true when the user can allow the object to be docked on the top (using GroupSettings.AllowDockTop)
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property AllowDockTop() As DefaultableBoolean
            Get

                ' Top docking follows the same pane, parent, manager order. Example: pane False
                ' overrides a manager default of True.
                If (pane.Settings.AllowDockTop <> DefaultableBoolean.Default) Then
                    Return pane.Settings.AllowDockTop
                End If

                If Not pane.Parent Is Nothing AndAlso _
                        pane.Parent.DefaultPaneSettings.AllowDockTop <> DefaultableBoolean.Default Then

                    Return pane.Parent.DefaultPaneSettings.AllowDockTop
                End If

                If Not pane.Manager Is Nothing AndAlso _
                        pane.Manager.DefaultPaneSettings.AllowDockTop <> DefaultableBoolean.Default Then

                    Return pane.Manager.DefaultPaneSettings.AllowDockTop
                End If

                ' Group fallback uses the children's resolved AllowDockTop. A single pinned, open
                ' child with True is enough to make the group True.
                If TypeOf pane Is DockableGroupPane Then
                    Dim group As DockableGroupPane = TryCast(pane, DockableGroupPane)

                    ' if any of the panes can be docked, return true
                    For Each hidePane As DockablePaneBase In group.Panes
                        If hidePane.IsUnpinned = False AndAlso hidePane.Closed = False AndAlso _
                            hidePane.SettingsResolved.AllowDockTop = DefaultableBoolean.True Then

                            Return DefaultableBoolean.True
                        End If
                    Next

                    Return DefaultableBoolean.False
                End If

                ' Default for non-group panes is True.
                Return DefaultableBoolean.True
            End Get
        End Property

        ''' <summary>
        ''' Returns true if the user can allow the object to be docked on the right (using GroupSettings.AllowDockRight)
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property AllowDockRight() As DefaultableBoolean
            Get

                ' Right docking is resolved in the same order as the other docking flags.
                If (pane.Settings.AllowDockRight <> DefaultableBoolean.Default) Then
                    Return pane.Settings.AllowDockRight
                End If

                If Not pane.Parent Is Nothing AndAlso _
                        pane.Parent.DefaultPaneSettings.AllowDockRight <> DefaultableBoolean.Default Then

                    Return pane.Parent.DefaultPaneSettings.AllowDockRight
                End If

                If Not pane.Manager Is Nothing AndAlso _
                        pane.Manager.DefaultPaneSettings.AllowDockRight <> DefaultableBoolean.Default Then

                    Return pane.Manager.DefaultPaneSettings.AllowDockRight
                End If

                ' A group allows right docking only through its pinned, open children. When all of
                ' them are closed or unpinned, the result is False.
                If TypeOf pane Is DockableGroupPane Then
                    Dim group As DockableGroupPane = TryCast(pane, DockableGroupPane)

                    ' if any of the panes can be docked, return true
                    For Each hidePane As DockablePaneBase In group.Panes
                        If hidePane.IsUnpinned = False AndAlso hidePane.Closed = False AndAlso _
                            hidePane.SettingsResolved.AllowDockRight = DefaultableBoolean.True Then

                            Return DefaultableBoolean.True
                        End If
                    Next

                    Return DefaultableBoolean.False
                End If

                ' Non-group panes default to True.
                Return DefaultableBoolean.True
            End Get
        End Property

        ''' <summary>
        ''' Returns true if the user can allow object docked at the bottom (using GroupSettings.AllowDockBottom)
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property AllowDockBottom() As DefaultableBoolean
            Get

                ' Bottom docking is resolved like the other edges, with pane settings taking
                ' precedence over both default levels.
                If (pane.Settings.AllowDockBottom <> DefaultableBoolean.Default) Then
                    Return pane.Settings.AllowDockBottom
                End If

                If Not pane.Parent Is Nothing AndAlso _
                        pane.Parent.DefaultPaneSettings.AllowDockBottom <> DefaultableBoolean.Default Then

                    Return pane.Parent.DefaultPaneSettings.AllowDockBottom
                End If

                ' resolve the manager's 
                If Not pane.Manager Is Nothing AndAlso _
                        pane.Manager.DefaultPaneSettings.AllowDockBottom <> DefaultableBoolean.Default Then

                    Return pane.Manager.DefaultPaneSettings.AllowDockBottom
                End If

                ' A group allows bottom docking when a pinned, open child resolves AllowDockBottom
                ' True. Otherwise it is False.
                If TypeOf pane Is DockableGroupPane Then
                    Dim group As DockableGroupPane = TryCast(pane, DockableGroupPane)

                    ' if any of the panes can be docked, return true
                    For Each hidePane As DockablePaneBase In group.Panes
                        If hidePane.IsUnpinned = False AndAlso hidePane.Closed = False AndAlso _
                            hidePane.SettingsResolved.AllowDockBottom = DefaultableBoolean.True Then

                            Return DefaultableBoolean.True
                        End If
                    Next

                    Return DefaultableBoolean.False
                End If

                ' Non-group panes default to True.
                Return DefaultableBoolean.True
            End Get
        End Property

        ''' <summary>
        ''' Returns true if the user is allowed to close the pane (using GroupSettings.AllowClose)
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property AllowClose() As DefaultableBoolean
            Get
                ' Closing has no MDI-child check, so an MDI child can be closable when its
                ' settings allow it.
                If (pane.Settings.AllowClose <> DefaultableBoolean.Default) Then
                    Return pane.Settings.AllowClose
                End If

                If Not pane.Parent Is Nothing AndAlso _
                        pane.Parent.DefaultPaneSettings.AllowClose <> DefaultableBoolean.Default Then

                    Return pane.Parent.DefaultPaneSettings.AllowClose
                End If

                ' resolve the manager's 
                If Not pane.Manager Is Nothing AndAlso _
                        pane.Manager.DefaultPaneSettings.AllowClose <> DefaultableBoolean.Default Then

                    Return pane.Manager.DefaultPaneSettings.AllowClose
                End If

                ' A group is closable if any pinned, open child resolves AllowClose True. The loop
                ' stops at the first such child.
                If TypeOf pane Is DockableGroupPane Then
                    Dim group As DockableGroupPane = TryCast(pane, DockableGroupPane)

                    ' if any of the panes can be closed, return true
                    For Each hidePane As DockablePaneBase In group.Panes
                        If hidePane.IsUnpinned = False AndAlso hidePane.Closed = False AndAlso _
                            hidePane.SettingsResolved.AllowClose = DefaultableBoolean.True Then

                            Return DefaultableBoolean.True
                        End If
                    Next

                    Return DefaultableBoolean.False
                End If

                ' Non-group panes with nothing set can be closed.
                Return DefaultableBoolean.True
            End Get
        End Property

        ''' <summary>
        ''' Returns true if the user is allowed to float the object (using GroupSettings.AllowFloating)
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property AllowFloating() As DefaultableBoolean
            Get
                ' Floating uses the same three-level chain. An explicit value on the pane wins
                ' over every default.
                If (pane.Settings.AllowFloating <> DefaultableBoolean.Default) Then
                    Return pane.Settings.AllowFloating
                End If

                If Not pane.Parent Is Nothing AndAlso _
                        pane.Parent.DefaultPaneSettings.AllowFloating <> DefaultableBoolean.Default Then

                    Return pane.Parent.DefaultPaneSettings.AllowFloating
                End If

                ' resolve the manager's 
                If Not pane.Manager Is Nothing AndAlso _
                        pane.Manager.DefaultPaneSettings.AllowFloating <> DefaultableBoolean.Default Then

                    Return pane.Manager.DefaultPaneSettings.AllowFloating
                End If

                ' Group fallback: True if any pinned, open child resolves AllowFloating True,
                ' otherwise False.
                If TypeOf pane Is DockableGroupPane Then
                    Dim group As DockableGroupPane = TryCast(pane, DockableGroupPane)

                    ' if any of the panes can be floated, return true
                    For Each hidePane As DockablePaneBase In group.Panes
                        If hidePane.IsUnpinned = False AndAlso hidePane.Closed = False AndAlso _
                            hidePane.SettingsResolved.AllowFloating = DefaultableBoolean.True Then

                            Return DefaultableBoolean.True
                        End If
                    Next

                    Return DefaultableBoolean.False
                End If

                ' Non-group panes default to floatable.
                Return DefaultableBoolean.True
            End Get
        End Property

        ''' <summary>
        ''' Returns true if the user is allowed to maximize the object (using GroupSettings.AllowMaximize). Note that the object can only be maximized if it can be floated.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property AllowMaximize() As DefaultableBoolean
            Get
                ' Maximize uses the three-level chain, but this getter does not consult
                ' AllowFloating.
                If (pane.Settings.AllowMaximize <> DefaultableBoolean.Default) Then
                    Return pane.Settings.AllowMaximize
                End If

                If Not pane.Parent Is Nothing AndAlso _
                        pane.Parent.DefaultPaneSettings.AllowMaximize <> DefaultableBoolean.Default Then

                    Return pane.Parent.DefaultPaneSettings.AllowMaximize
                End If

                ' resolve the manager's 
                If Not pane.Manager Is Nothing AndAlso _
                        pane.Manager.DefaultPaneSettings.AllowMaximize <> DefaultableBoolean.Default Then

                    Return pane.Manager.DefaultPaneSettings.AllowMaximize
                End If

                ' There is no group fallback here, so a group with nothing set resolves True just
                ' like any other pane.
                Return DefaultableBoolean.True
            End Get
        End Property

        ''' <summary>
        ''' Returns true if the user is allowed to minimize the object (using GroupSettings.AllowMinimize).
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property AllowMinimize() As DefaultableBoolean
            Get
                ' Minimize is resolved the same way as maximize.
                If (pane.Settings.AllowMinimize <> DefaultableBoolean.Default) Then
                    Return pane.Settings.AllowMinimize
                End If

                If Not pane.Parent Is Nothing AndAlso _
                        pane.Parent.DefaultPaneSettings.AllowMinimize <> DefaultableBoolean.Default Then

                    Return pane.Parent.DefaultPaneSettings.AllowMinimize
                End If

                ' resolve the manager's 
                If Not pane.Manager Is Nothing AndAlso _
                        pane.Manager.DefaultPaneSettings.AllowMinimize <> DefaultableBoolean.Default Then

                    Return pane.Manager.DefaultPaneSettings.AllowMinimize
                End If

                ' Like AllowMaximize, there is no child scan: every pane type defaults to True.
                Return DefaultableBoolean.True
            End Get
        End Property

        ''' <summary>
        ''' Returns true if the user is allowed to resize the object (using GroupSettings.AllowResize). This setting affects resizing by dragging borders or SPLITTER bars. 
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property AllowResize() As DefaultableBoolean
            Get
                ' 9/23/05 BR06383
                If Not pane.Manager Is Nothing AndAlso pane.Manager.IsDesignMode Then
                    ' Design mode forces True before any setting is read. There is no MDI-child
                    ' check here, so this applies to every pane type.
                    Return DefaultableBoolean.True
                End If

                ' Outside design mode, the pane setting is checked first, then the parent
                ' defaults, then the manager defaults.
                If (pane.Settings.AllowResize <> DefaultableBoolean.Default) Then
                    Return pane.Settings.AllowResize
                End If

                If Not pane.Parent Is Nothing AndAlso _
                        pane.Parent.DefaultPaneSettings.AllowResize <> DefaultableBoolean.Default Then

                    Return pane.Parent.DefaultPaneSettings.AllowResize
                End If

                ' resolve the manager's 
                If Not pane.Manager Is Nothing AndAlso _
                        pane.Manager.DefaultPaneSettings.AllowResize <> DefaultableBoolean.Default Then

                    Return pane.Manager.DefaultPaneSettings.AllowResize
                End If

                ' A group is resizable if any open, pinned child resolves AllowResize True. The
                ' conditions are tested in a different order from the other getters but select the
                ' same children.
                If TypeOf pane Is DockableGroupPane Then
                    Dim group As DockableGroupPane = TryCast(pane, DockableGroupPane)

                    ' if any of the panes can be resized, return true
                    For Each hidePane As DockablePaneBase In group.Panes
                        If hidePane.Closed = False AndAlso hidePane.IsUnpinned = False AndAlso _
                            hidePane.SettingsResolved.AllowResize = DefaultableBoolean.True Then

                            Return DefaultableBoolean.True
                        End If
                    Next

                    Return DefaultableBoolean.False
                End If

                ' Non-group panes default to resizable.
                Return DefaultableBoolean.True
            End Get
        End Property

        ' 10/5/05 NA 2005 Vol. 3 MDI Enhancements
        ''' <summary>
        ''' Resolves whether the DockableControlPane can be displayed as an MDI child in layouts
        ''' </summary>
        ''' <remarks>
        ''' <para class="body">
        ''' This method currently only returns non-default values for DockableControlPanes.
        ''' </para>
        ''' </remarks>
        <Browsable(False)> _
        Public ReadOnly Property CanDisplayAsMdiChild() As DefaultableBoolean
            Get
                ' This getter checks HasSettings before reading pane.Settings, so a pane without a
                ' settings object goes straight to the parent level.
                If pane.HasSettings AndAlso pane.Settings.CanDisplayAsMdiChild <> DefaultableBoolean.Default Then
                    Return pane.Settings.CanDisplayAsMdiChild
                End If

                ' Parent defaults are consulted next, then the manager's.
                If Not pane.Parent Is Nothing AndAlso pane.Parent.DefaultPaneSettings.CanDisplayAsMdiChild <> DefaultableBoolean.Default Then
                    Return pane.Parent.DefaultPaneSettings.CanDisplayAsMdiChild
                End If

                ' resolve the manager's 
                If Not pane.Manager Is Nothing AndAlso pane.Manager.DefaultPaneSettings.CanDisplayAsMdiChild <> DefaultableBoolean.Default Then
                    Return pane.Manager.DefaultPaneSettings.CanDisplayAsMdiChild
                End If

                ' With nothing set, every pane type resolves True. There is no group scan for this
                ' flag.
                Return DefaultableBoolean.True
            End Get
        End Property

        ''' <summary>
        ''' Returns true if the object can be docked as a tab in an existing Group (using GroupSettings.AllowDockAsTab). 
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property AllowDockAsTab() As DefaultableBoolean
            Get
                ' Tab docking uses the standard three-level chain.
                If (pane.Settings.AllowDockAsTab <> DefaultableBoolean.Default) Then
                    Return pane.Settings.AllowDockAsTab
                End If

                If Not pane.Parent Is Nothing AndAlso pane.Parent.DefaultPaneSettings.AllowDockAsTab <> DefaultableBoolean.Default Then
                    Return pane.Parent.DefaultPaneSettings.AllowDockAsTab
                End If

                If Not pane.Manager Is Nothing AndAlso _
                        pane.Manager.DefaultPaneSettings.AllowDockAsTab <> DefaultableBoolean.Default Then

                    Return pane.Manager.DefaultPaneSettings.AllowDockAsTab
                End If

                ' A group can be docked as a tab if any pinned, open child resolves AllowDockAsTab
                ' True. Otherwise it cannot.
                If TypeOf pane Is DockableGroupPane Then
                    Dim group As DockableGroupPane = TryCast(pane, DockableGroupPane)

                    ' if any of the panes can be docked, return true
                    For Each hidePane As DockablePaneBase In group.Panes
                        If hidePane.IsUnpinned = False AndAlso hidePane.Closed = False AndAlso _
                            hidePane.SettingsResolved.AllowDockAsTab = DefaultableBoolean.True Then

                            Return DefaultableBoolean.True
                        End If
                    Next

                    Return DefaultableBoolean.False
                End If

                ' Non-group panes default to True.
                Return DefaultableBoolean.True
            End Get
        End Property

        ''' <summary>
        ''' Computes the built-in ShowCaption value used once no settings level gives one. Control
        ''' panes get True, and panes that are neither control panes nor groups get False. For a
        ''' group, the answer depends on whether its dock area is floating and how many control
        ''' panes are visible.
        ''' </summary>
        Private Function ResolveShowCaptionHelper() As DefaultableBoolean
            ' control panes show their captions
            If TypeOf pane Is DockableControlPane Then
                Return DefaultableBoolean.True
            End If

            ' 10/27/04
            ' Note that we are always resolving the caption for groups which
            ' if false results in hiding the dockareapane's caption. So even if the
            ' parent group caption is hidden or cannot be shown, we may want to display the
            ' caption for the dockareapane if the pane is docked as a tab and the caption
            ' isnt shown so they can switch between the panes.
            '
            Dim parentGroup As DockableGroupPane = TryCast(pane, DockableGroupPane)

            ' A pane that is neither a control pane nor a group never shows a caption by default.
            If parentGroup Is Nothing Then
                Return DefaultableBoolean.False
            End If

            ' The owning dock area's docked state picks the branch. Any non-floating state uses
            ' only the group's child-pane style, while a floating state also looks at visible pane
            ' counts.
            Dim dockAreaPane As DockAreaPane = pane.DockAreaPane
            Dim isFloating As Boolean = dockAreaPane.DockedState = DockedState.Floating

            ' Non-floating groups: a SlidingGroup gives True. A TabGroup gives False, and so do
            ' the split styles, because the Default they map to is folded into False here.
            If isFloating = False Then
                If ResolveShowCaptionHelper(parentGroup) = DefaultableBoolean.True Then
                    Return DefaultableBoolean.True
                Else
                    Return DefaultableBoolean.False
                End If

            Else
                ' A floating dock area with at most one visible control pane hides the group
                ' caption. Example: a floating window holding a single control pane returns False
                ' here.
                Dim cpCount As Integer = dockAreaPane.GetVisibleControlPaneCount()
                If cpCount <= 1 Then
                    Return DefaultableBoolean.False
                Else
                    ' With two or more visible control panes, a SlidingGroup returns True and a
                    ' TabGroup returns False directly. The split styles return Default and fall
                    ' through to the tests below.
                    Dim showCaptionType As DefaultableBoolean = ResolveShowCaptionHelper(parentGroup)
                    If showCaptionType <> DefaultableBoolean.Default Then
                        Return showCaptionType
                    Else
                        ' When this group is the dock area itself, its caption is shown only if
                        ' NeedsDockAreaCaptionHelper finds that nothing beneath it would supply
                        ' one.
                        If dockAreaPane Is parentGroup Then
                            ' determine whether the dockarea actually needs to show the caption
                            If NeedsDockAreaCaptionHelper(parentGroup) Then
                                Return DefaultableBoolean.True
                            End If
                        Else
                            ' 12/27/04 BR01245
                            ' If the dockarea's settings are explicitly set to hide the caption
                            ' and the parent group is a tabgroup which is multitabbed, then
                            ' we still need to show the caption so it can be used to change
                            ' between panes.
                            '
                            If dockAreaPane.SettingsResolved.ShowCaption = DefaultableBoolean.False AndAlso _
                                parentGroup.PaneStyle = ChildPaneStyle.TabGroup AndAlso _
                                parentGroup.GetVisibleControlPaneCount() > 1 Then
                                ' Reading dockAreaPane.SettingsResolved.ShowCaption runs the full
                                ' ShowCaption resolution for the dock area, so an explicit False
                                ' at any level for that pane can trigger this True.
                                Return DefaultableBoolean.True
                            End If
                        End If
                        ' Every other floating split-style case resolves False.
                        Return DefaultableBoolean.False
                    End If
                End If
            End If
        End Function

        ''' <summary>
        ''' Walks down through single visible children to decide whether the dock area's own caption
        ''' is the only one available. It is called from the floating branch of the caption helper
        ''' above.
        ''' </summary>
        Private Function NeedsDockAreaCaptionHelper(ByVal group As DockableGroupPane) As Boolean
            ' If the whole subtree has at most one visible control pane, the dock area caption is
            ' needed. Example: a group with one visible control pane returns True immediately.
            If group.GetVisibleControlPaneCount() <= 1 Then
                Return True
            End If
            ' if there's only one visible pane (which is probably a group) then check if
            ' that group's resolved caption is ever shown. if not, we need to show it
            If group.Panes.GetVisibleCount() = 1 Then
                ' With exactly one visible direct child, the same test repeats on that child as a
                ' group. A chain of nested single groups is thereby followed to its end.
                Dim visPane As DockablePaneBase = group.FirstVisiblePane
                Return NeedsDockAreaCaptionHelper(TryCast(visPane, DockableGroupPane))
            Else
                ' 12/3/04
                ' Associated with BR01245 changes...
                ' Historically we've always displayed child pane headers if the group was 
                ' docked as a horizontal or vertical split or an sliding group.
                '
                Select Case group.ChildPaneStyle
                    ' With several visible children, TabGroup and SlidingGroup return False. Both
                    ' split styles and any other style return True.
                    Case ChildPaneStyle.TabGroup, ChildPaneStyle.SlidingGroup
                        Return False
                End Select

                Return True
            End If
        End Function

        ''' <summary>
        ''' Maps a group's child-pane style to a caption default: sliding groups True, tab groups
        ''' False, splits and any unlisted style Default. Callers treat Default as having no
        ''' preference of its own.
        ''' </summary>
        Private Shared Function ResolveShowCaptionHelper(ByVal group As DockableGroupPane) As DefaultableBoolean
            Select Case group.ChildPaneStyle
                Case ChildPaneStyle.VerticalSplit, ChildPaneStyle.HorizontalSplit
                    Return DefaultableBoolean.Default

                Case ChildPaneStyle.TabGroup
                    Return DefaultableBoolean.False

                Case ChildPaneStyle.SlidingGroup
                    Return DefaultableBoolean.True
            End Select

            Return DefaultableBoolean.Default
        End Function

        ''' <summary>
        ''' Returns true if the object has a caption (using GroupSettings.ShowCaption). Typically when the ChildPaneStyle is Tabs, you would not want to show the caption for these panel, but you would want to show them on the DockAreaPane otherwise you would have no way to switch between tabs or make the entire group full size.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property ShowCaption() As DefaultableBoolean
            Get
                ' An MDI child's caption is hidden before any setting is read, so an explicit True
                ' cannot show it.
                If TypeOf pane Is DockableControlPane Then
                    If CType(pane, DockableControlPane).IsMdiChild Then
                        Return DefaultableBoolean.False
                    End If
                End If

                ' Explicit values are taken from the pane, then the parent defaults, then the
                ' manager defaults.
                If (pane.Settings.ShowCaption <> DefaultableBoolean.Default) Then
                    Return pane.Settings.ShowCaption
                End If

                If Not pane.Parent Is Nothing AndAlso _
                        pane.Parent.DefaultPaneSettings.ShowCaption <> DefaultableBoolean.Default Then

                    Return pane.Parent.DefaultPaneSettings.ShowCaption
                End If

                ' resolve the manager's
                If Not pane.Manager Is Nothing AndAlso _
                        pane.Manager.DefaultPaneSettings.ShowCaption <> DefaultableBoolean.Default Then

                    ' When all three levels are Default, the structural helper decides instead of
                    ' a fixed value.
                    Return pane.Manager.DefaultPaneSettings.ShowCaption
                End If

                ' 12/30/04 BR01330
                ' The old dockmanager looked at the Caption's visibility to determine
                ' if the caption space should be used.
                Return ResolveShowCaptionHelper()
            End Get
        End Property

        ''' <summary>
        ''' Returns the nature and placement of the pane's border.
        ''' </summary>
        ''' <seealso cref="PaneSettings.BorderStylePane"/>
        <Browsable(False)> _
        Public ReadOnly Property BorderStylePane() As UIElementBorderStyle
            Get
                ' Pane border style is resolved from the pane, then the parent defaults, then the
                ' manager defaults. Default at a level passes to the next one.
                If pane.Settings.BorderStylePane <> UIElementBorderStyle.Default Then
                    Return pane.Settings.BorderStylePane
                End If

                If Not pane.Parent Is Nothing AndAlso _
                        pane.Parent.DefaultPaneSettings.BorderStylePane <> UIElementBorderStyle.Default Then

                    Return pane.Parent.DefaultPaneSettings.BorderStylePane
                End If

                ' resolve the manager's
                If Not pane.Manager Is Nothing AndAlso _
                        pane.Manager.DefaultPaneSettings.BorderStylePane <> UIElementBorderStyle.Default Then

                    Return pane.Manager.DefaultPaneSettings.BorderStylePane
                End If

                ' Unset everywhere gives None, the same value as BorderStylePaneDefault.
                Return UIElementBorderStyle.None
            End Get
        End Property

        ''' <summary>
        ''' Returns the nature and placement of the caption's border.
        ''' </summary>
        ''' <seealso cref="PaneSettings.BorderStyleCaption"/>
        <Browsable(False)> _
        Public ReadOnly Property BorderStyleCaption() As UIElementBorderStyle
            Get
                ' Caption border style is resolved in the same pane, parent, manager order.
                If pane.Settings.BorderStyleCaption <> UIElementBorderStyle.Default Then
                    Return pane.Settings.BorderStyleCaption
                End If

                If Not pane.Parent Is Nothing AndAlso _
                        pane.Parent.DefaultPaneSettings.BorderStyleCaption <> UIElementBorderStyle.Default Then

                    Return pane.Parent.DefaultPaneSettings.BorderStyleCaption
                End If

                ' resolve the manager's
                If Not pane.Manager Is Nothing AndAlso _
                        pane.Manager.DefaultPaneSettings.BorderStyleCaption <> UIElementBorderStyle.Default Then

                    Return pane.Manager.DefaultPaneSettings.BorderStyleCaption
                End If

                ' depending on the style, we'll default it to something
                If Not pane.Manager Is Nothing Then
                    ' With nothing set, the manager's resolved caption style picks the default.
                    ' Windows, VC6, Office2003 and VisualStudio2005 get no caption border.
                    Select Case pane.Manager.CaptionStyleResolved
                        Case CaptionStyle.Windows, CaptionStyle.VC6, CaptionStyle.Office2003, CaptionStyle.VisualStudio2005
                            Return UIElementBorderStyle.None

                    End Select
                End If

                ' Any other caption style, or a pane with no manager, gets Solid, the same value
                ' as BorderStyleCaptionDefault.
                Return UIElementBorderStyle.Solid
            End Get
        End Property

        ''' <summary>
        ''' Returns or sets an integer indicating the space between the left edge of the object and the object contents. Default is 0.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property PaddingLeft() As Integer
            Get
                ' -1 means not set at a level, so an explicit 0 is honoured and stops the search.
                ' Example: pane -1, parent 5 returns 5.
                If (pane.Settings.PaddingLeft <> -1) Then
                    Return pane.Settings.PaddingLeft
                End If

                If Not pane.Parent Is Nothing AndAlso _
                        pane.Parent.DefaultPaneSettings.PaddingLeft <> -1 Then

                    Return pane.Parent.DefaultPaneSettings.PaddingLeft
                End If

                ' resolve the manager's
                If Not pane.Manager Is Nothing AndAlso _
                        pane.Manager.DefaultPaneSettings.PaddingLeft <> -1 Then

                    Return pane.Manager.DefaultPaneSettings.PaddingLeft
                End If

                ' 11/15/04
                ' By default, there should be no padding for caption
                Dim parentGroupSettings As GroupSettingsResolved = pane.ParentGroupSettingsResolved
                ' Extra left padding applies only when the pane has parent group settings and is
                ' not the caption of a floating dock area.
                Dim isFloatingCaption As Boolean = (Not pane.Manager Is Nothing) AndAlso pane.Manager.IsFloatingDockAreaCaption(pane)

                If parentGroupSettings IsNot Nothing AndAlso Not isFloatingCaption Then
                    ' Me.ShowCaption reruns the full caption resolution, so padding follows
                    ' caption visibility. Example: all levels -1, caption shown, pane style not
                    ' SlidingGroup, group CaptionLocation Left gives 2.
                    If Me.ShowCaption = DefaultableBoolean.True AndAlso _
                            pane.PaneStyle <> ChildPaneStyle.SlidingGroup AndAlso _
                            parentGroupSettings.CaptionLocation = Location.Left Then
                        Return 2
                    End If

                    ' A TabGroup pane whose group places tabs on the left also gets 2, even with
                    ' no caption. When both tests match the result is still 2, never 4.
                    If pane.PaneStyle = ChildPaneStyle.TabGroup AndAlso _
                        parentGroupSettings.TabLocation = Location.Left Then
                        Return 2
                    End If
                End If

                ' With no caption or tab on the left, the padding default is 0.
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Returns or sets an integer indicating the space between the right edge of the object and the object contents. Default is 0.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property PaddingRight() As Integer
            Get
                ' Right padding is resolved in the same way as left padding, with -1 as the
                ' not-set marker at each level.
                If (pane.Settings.PaddingRight <> -1) Then
                    Return pane.Settings.PaddingRight
                End If

                If Not pane.Parent Is Nothing AndAlso _
                        pane.Parent.DefaultPaneSettings.PaddingRight <> -1 Then

                    Return pane.Parent.DefaultPaneSettings.PaddingRight
                End If

                ' resolve the manager's
                If Not pane.Manager Is Nothing AndAlso _
                        pane.Manager.DefaultPaneSettings.PaddingRight <> -1 Then

                    Return pane.Manager.DefaultPaneSettings.PaddingRight
                End If

                ' 11/15/04
                ' By default, there should be no padding for caption
                Dim parentGroupSettings As GroupSettingsResolved = pane.ParentGroupSettingsResolved
                ' The floating dock-area caption is excluded here just as it is for left padding.
                Dim isFloatingCaption As Boolean = (Not pane.Manager Is Nothing) AndAlso pane.Manager.IsFloatingDockAreaCaption(pane)

                If parentGroupSettings IsNot Nothing AndAlso Not isFloatingCaption Then
                    ' A shown, non-sliding caption on the right side adds 2.
                    If Me.ShowCaption = DefaultableBoolean.True AndAlso _
                            pane.PaneStyle <> ChildPaneStyle.SlidingGroup AndAlso _
                            parentGroupSettings.CaptionLocation = Location.Right Then
                        Return 2
                    End If

                    ' Tabs placed on the right of a TabGroup also add 2.
                    If pane.PaneStyle = ChildPaneStyle.TabGroup AndAlso _
                        parentGroupSettings.TabLocation = Location.Right Then
                        Return 2
                    End If
                End If

                ' Otherwise 0.
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Returns or sets an integer indicating the space between the top edge of the object and the object contents. Default is 0.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property PaddingTop() As Integer
            Get
                ' Top padding is resolved from the same three levels, and -1 passes on to the next
                ' level.
                If (pane.Settings.PaddingTop <> -1) Then
                    Return pane.Settings.PaddingTop
                End If

                If Not pane.Parent Is Nothing AndAlso _
                        pane.Parent.DefaultPaneSettings.PaddingTop <> -1 Then

                    Return pane.Parent.DefaultPaneSettings.PaddingTop
                End If

                ' resolve the manager's
                If Not pane.Manager Is Nothing AndAlso _
                        pane.Manager.DefaultPaneSettings.PaddingTop <> -1 Then

                    Return pane.Manager.DefaultPaneSettings.PaddingTop
                End If

                ' 11/15/04
                ' By default, there should be no padding for caption
                Dim parentGroupSettings As GroupSettingsResolved = pane.ParentGroupSettingsResolved
                ' Floating dock-area captions never receive the extra top padding.
                Dim isFloatingCaption As Boolean = (Not pane.Manager Is Nothing) AndAlso pane.Manager.IsFloatingDockAreaCaption(pane)

                If parentGroupSettings IsNot Nothing AndAlso Not isFloatingCaption Then
                    ' A shown caption at the top of a non-sliding pane gives 2. Example: default
                    ' settings, CaptionLocation Top, caption visible gives 2.
                    If Me.ShowCaption = DefaultableBoolean.True AndAlso _
                            pane.PaneStyle <> ChildPaneStyle.SlidingGroup AndAlso _
                            parentGroupSettings.CaptionLocation = Location.Top Then
                        Return 2
                    End If

                    ' A TabGroup with tabs on top gives 2 as well.
                    If pane.PaneStyle = ChildPaneStyle.TabGroup AndAlso _
                        parentGroupSettings.TabLocation = Location.Top Then
                        Return 2
                    End If
                End If

                ' Otherwise 0.
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Returns or sets an integer indicating the space between the top bottom of the object and the object contents. Default is 0.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property PaddingBottom() As Integer
            Get
                ' Bottom padding uses the same -1 convention.
                If (pane.Settings.PaddingBottom <> -1) Then
                    Return pane.Settings.PaddingBottom
                End If

                If Not pane.Parent Is Nothing AndAlso _
                        pane.Parent.DefaultPaneSettings.PaddingBottom <> -1 Then

                    Return pane.Parent.DefaultPaneSettings.PaddingBottom
                End If

                ' resolve the manager's
                If Not pane.Manager Is Nothing AndAlso _
                        pane.Manager.DefaultPaneSettings.PaddingBottom <> -1 Then

                    Return pane.Manager.DefaultPaneSettings.PaddingBottom
                End If

                ' 11/15/04
                ' By default, there should be no padding for caption
                Dim parentGroupSettings As GroupSettingsResolved = pane.ParentGroupSettingsResolved
                ' As with the other sides, a floating dock-area caption is excluded.
                Dim isFloatingCaption As Boolean = (Not pane.Manager Is Nothing) AndAlso pane.Manager.IsFloatingDockAreaCaption(pane)

                If parentGroupSettings IsNot Nothing AndAlso Not isFloatingCaption Then
                    ' A visible non-sliding caption at the bottom adds 2.
                    If Me.ShowCaption = DefaultableBoolean.True AndAlso _
                        pane.PaneStyle <> ChildPaneStyle.SlidingGroup AndAlso _
                        parentGroupSettings.CaptionLocation = Location.Bottom Then
                        Return 2
                    End If

                    ' A TabGroup with tabs at the bottom adds 2.
                    If pane.PaneStyle = ChildPaneStyle.TabGroup AndAlso _
                        parentGroupSettings.TabLocation = Location.Bottom Then
                        Return 2
                    End If
                End If

                ' Otherwise 0.
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Returns or sets an integer indicating the width of the object tab (using GroupSettings.TabWidth). Default is -1 (width determined by tab content).
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property TabWidth() As Integer
            Get
                ' -1 marks an unset tab width at each level, so any other value, including 0,
                ' wins.
                If (pane.Settings.TabWidth <> -1) Then
                    Return pane.Settings.TabWidth
                End If

                If Not pane.Parent Is Nothing AndAlso _
                        pane.Parent.DefaultPaneSettings.TabWidth <> -1 Then

                    Return pane.Parent.DefaultPaneSettings.TabWidth
                End If

                ' resolve the manager's
                If Not pane.Manager Is Nothing AndAlso _
                        pane.Manager.DefaultPaneSettings.TabWidth <> -1 Then

                    Return pane.Manager.DefaultPaneSettings.TabWidth
                End If

                ' When every level is unset, -1 is returned unchanged, so callers see the same
                ' not-set marker.
                Return -1
            End Get
        End Property

        ''' <summary>
        ''' Returns the action to take when a pane is double-clicked.
        ''' </summary>
        ''' <seealso cref="PaneSettings.DoubleClickAction"/>
        <Browsable(False)> _
        Public ReadOnly Property DoubleClickAction() As PaneDoubleClickAction
            Get
                ' The double-click action is resolved from the pane, then the parent defaults,
                ' then the manager defaults.
                If (pane.Settings.DoubleClickAction <> PaneDoubleClickAction.Default) Then
                    Return pane.Settings.DoubleClickAction
                End If

                If Not pane.Parent Is Nothing AndAlso _
                        pane.Parent.DefaultPaneSettings.DoubleClickAction <> PaneDoubleClickAction.Default Then

                    Return pane.Parent.DefaultPaneSettings.DoubleClickAction
                End If

                If Not pane.Manager Is Nothing AndAlso _
                        pane.Manager.DefaultPaneSettings.DoubleClickAction <> PaneDoubleClickAction.Default Then

                    Return pane.Manager.DefaultPaneSettings.DoubleClickAction
                End If

                ' A group with nothing set toggles its docked state if any pinned, open child
                ' resolves to ToggleDockedState.
                If TypeOf pane Is DockableGroupPane Then
                    Dim group As DockableGroupPane = TryCast(pane, DockableGroupPane)

                    ' if any of the panes toggles its docked state, so does the group
                    For Each hidePane As DockablePaneBase In group.Panes
                        ' Children resolving to any other action do not count, so a group whose
                        ' children all resolve None gives None.
                        If hidePane.IsUnpinned = False AndAlso hidePane.Closed = False AndAlso _
                            hidePane.SettingsResolved.DoubleClickAction = PaneDoubleClickAction.ToggleDockedState Then

                            Return PaneDoubleClickAction.ToggleDockedState
                        End If
                    Next

                    ' An empty group, or one whose children are all closed or unpinned, does
                    ' nothing on double-click.
                    Return PaneDoubleClickAction.None
                End If

                ' Non-group panes toggle their docked state by default.
                Return PaneDoubleClickAction.ToggleDockedState
            End Get
        End Property


        ''' <summary>
        ''' Reports whether any level sets an image in a tab-related appearance. It stops at the
        ''' first level with an image and has no built-in fallback beyond False.
        ''' </summary>
        Friend ReadOnly Property HasTabImage() As Boolean
            Get
                ' A level whose settings object was never created becomes Nothing, which
                ' IsTabImageSet treats as having no image.
                Dim settings As PaneSettings = If(pane.HasSettings, pane.Settings, Nothing)

                ' first see if there is an image defined as part of the appearance state.
                If PaneSettingsResolved.IsTabImageSet(settings) Then
                    Return True
                End If

                ' The parent's defaults are used only if the parent exists and has created
                ' DefaultPaneSettings.
                Dim parentSettings As PaneSettings = If(pane.Parent IsNot Nothing AndAlso pane.Parent.HasDefaultPaneSettings, pane.Parent.DefaultPaneSettings, Nothing)
                If PaneSettingsResolved.IsTabImageSet(parentSettings) Then
                    Return True
                End If

                ' The manager level is checked last, under the same existence conditions.
                Dim managerSettings As PaneSettings = If(pane.Manager IsNot Nothing AndAlso pane.Manager.HasDefaultPaneSettings, pane.Manager.DefaultPaneSettings, Nothing)
                If PaneSettingsResolved.IsTabImageSet(managerSettings) Then
                    Return True
                End If

                Return False
            End Get
        End Property

        ''' <summary>
        ''' Checks ActiveTabAppearance, HotTrackingTabAppearance, TabAppearance and the general
        ''' Appearance, in that order, for an explicitly set Image flag. Each Has* guard skips an
        ''' appearance that was never created, and Nothing returns False.
        ''' </summary>
        Private Shared Function IsTabImageSet(ByVal settings As PaneSettings) As Boolean
            If settings Is Nothing Then
                Return False
            End If

            If settings.HasActiveTabAppearance AndAlso settings.ActiveTabAppearance.HasPropertyBeenSet(AppearancePropFlags.Image) Then
                Return True
            End If

            If settings.HasHotTrackingTabAppearance AndAlso settings.HotTrackingTabAppearance.HasPropertyBeenSet(AppearancePropFlags.Image) Then
                Return True
            End If

            If settings.HasTabAppearance AndAlso settings.TabAppearance.HasPropertyBeenSet(AppearancePropFlags.Image) Then
                Return True
            End If

            If settings.HasAppearance AndAlso settings.Appearance.HasPropertyBeenSet(AppearancePropFlags.Image) Then
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' A CustomColorTable, when assigned, takes precedence even over the manager's table.
        ''' Without a manager the Office2003 table is used, and otherwise the manager's MSColors.
        ''' </summary>
        Friend ReadOnly Property MSColors() As MicrosoftColorTable
            Get
                ' We should return the correct color table even if we don't
                ' have a manager.
                If MicrosoftColorTable.CustomColorTable IsNot Nothing Then
                    Return MicrosoftColorTable.CustomColorTable
                End If

                If pane Is Nothing OrElse pane.Manager Is Nothing Then
                    Return Office2003ColorTable.Colors
                End If

                Return pane.Manager.MSColors
            End Get
        End Property

        Friend ReadOnly Property ThemesActive() As Boolean
            Get
                ' All four conditions must hold: the manager supports themes, themes are
                ' supported, a theme is active and application controls are themed. AndAlso stops
                ' at the first False, so the XPThemes checks are skipped when SupportThemes is
                ' False.
                Return pane.Manager.SupportThemes AndAlso _
                    XPThemes.ThemesSupported AndAlso _
                    XPThemes.IsThemeActive AndAlso _
                    XPThemes.AppControlsThemeThemed
            End Get
        End Property

        ' 1/16/07 - BR19270
        ' Use an internal BackGradientStyleForVisualStudio2005 property so it can
        ' be reused in both ResolveCaptionAppearance and ResolveTabAppearance
        Friend ReadOnly Property BackGradientStyleForVisualStudio2005() As GradientStyle
            Get
                ' Without a pane, or without parent group settings, the gradient style stays
                ' Default.
                If Me.pane Is Nothing Then
                    Return GradientStyle.Default
                End If

                Dim settings As GroupSettingsResolved = Me.pane.ParentGroupSettingsResolved
                If settings Is Nothing Then
                    Return GradientStyle.Default
                End If

                Dim resolvedStyle As GradientStyle = GradientStyle.Default

                ' Unpinned panes follow the sliding group orientation: Horizontal maps to
                ' Horizontal and Vertical to Vertical. A Default orientation leaves Default.
                If Me.pane.IsUnpinned Then
                    Dim orientation As DefaultableOrientation = settings.SlidingGroupOrientation

                    Select Case orientation
                        Case DefaultableOrientation.Horizontal
                            resolvedStyle = GradientStyle.Horizontal

                        Case DefaultableOrientation.Vertical
                            resolvedStyle = GradientStyle.Vertical
                    End Select
                Else
                    ' Pinned panes orient across the tab strip. Tabs on Top or Bottom give a
                    ' Vertical gradient, and tabs on Left or Right a Horizontal one. Example:
                    ' TabLocation Left gives Horizontal.
                    Dim tabLocation As Location = settings.TabLocation

                    Select Case tabLocation
                        Case Location.Top, Location.Bottom
                            resolvedStyle = GradientStyle.Vertical

                        Case Location.Left, Location.Right
                            resolvedStyle = GradientStyle.Horizontal
                    End Select
                End If

                Return resolvedStyle
            End Get
        End Property

        ' 1/16/07 - BR19270 - internal use only method to set appearance default values
        Private Sub ResolveRemainingDefaults(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            ' Last fallback, called at the end of the pane, caption, tab and sliding-group
            ' resolvers. Each property here is filled only if it is unset and still requested,
            ' then its flag is cleared.
            If (Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextTrimming)) AndAlso (requestedProps And Infragistics.Win.AppearancePropFlags.TextTrimming) <> 0 Then
                appearance.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
                requestedProps = requestedProps And Not Infragistics.Win.AppearancePropFlags.TextTrimming
            End If

            If (Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor)) AndAlso (requestedProps And AppearancePropFlags.BackColor) = AppearancePropFlags.BackColor Then
                ' BackColor must be settled before the two border blocks below, because both
                ' derive from it.
                appearance.BackColor = SystemColors.Control
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If

            If (Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor)) AndAlso (requestedProps And AppearancePropFlags.ForeColor) = AppearancePropFlags.ForeColor Then
                appearance.ForeColor = SystemColors.ControlText
                requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
            End If

            If (Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor)) AndAlso (requestedProps And AppearancePropFlags.BorderColor) = AppearancePropFlags.BorderColor Then
                ' BorderColor darkens whatever BackColor holds at this point, whether set by a
                ' level, by an earlier default or by the Control default just above. Moving this
                ' block before BackColor would darken a different color.
                appearance.BorderColor = Infragistics.Win.DrawUtility.Dark(appearance.BackColor)
                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
            End If

            If (Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor3DBase)) AndAlso (requestedProps And AppearancePropFlags.BorderColor3DBase) = AppearancePropFlags.BorderColor3DBase Then
                ' BorderColor3DBase copies BackColor, so it depends on the same ordering.
                appearance.BorderColor3DBase = appearance.BackColor
                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor3DBase
            End If

            ' Two fixed masks are cleared from requestedProps last, so the caller gets those bits
            ' back cleared whether or not anything above resolved them.
            requestedProps = requestedProps And Not CType(&H3E00008L, AppearancePropFlags)

            requestedProps = requestedProps And Not CType(&H3FFFFFFFFL, AppearancePropFlags)

        End Sub

        ''' <summary>
        ''' Resolves the appearance settings for the pane contents.
        ''' </summary>
        Friend Sub ResolvePaneAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            ' resolve for active state if the pane is currently active. otherwise resolve
            ' with not-active appearance
            If Me.pane Is Nothing OrElse Me.pane.Disposed Then
                ' A missing or disposed pane leaves both appearance and requestedProps untouched.
                Return
            End If

            ' The pane's current active state is used. The three-argument overload lets a caller
            ' resolve for a chosen state instead.
            Dim isActive As Boolean = Me.pane.IsActive
            ResolvePaneAppearance(appearance, requestedProps, isActive)
        End Sub

        Friend Sub ResolvePaneAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal isActive As Boolean)
            ' Each settings level is Nothing when it was never created, so every merge below is
            ' guarded on both existence and the Has* flag.
            Dim manager As UltraDockManager = Me.pane.Manager
            Dim paneSettings As PaneSettings = If(Me.pane.HasSettings, Me.pane.Settings, Nothing)
            Dim parentDefaultSettings As PaneSettings = If(Me.pane.Parent IsNot Nothing AndAlso Me.pane.Parent.HasDefaultPaneSettings, _
                                                            Me.pane.Parent.DefaultPaneSettings, Nothing)
            Dim managerDefaultsettings As PaneSettings = If((manager IsNot Nothing) AndAlso manager.HasDefaultPaneSettings, manager.DefaultPaneSettings, Nothing)
            ' Pane and tab resolution test manager.WindowStyle, while caption resolution tests
            ' CaptionStyleResolved, so the two can pick different style branches.
            Dim isOffice2003 As Boolean = (manager IsNot Nothing) AndAlso (manager.WindowStyle = Infragistics.Win.UltraWinDock.WindowStyle.Office2003)

            ' 2/22/06 AppStyling
            Dim isVisualStudio2005 As Boolean = (manager IsNot Nothing) AndAlso (manager.WindowStyle = WindowStyle.VisualStudio2005)

            ' Merge order: active appearances at all three levels first, then PaneAppearance at
            ' all three, then the general Appearance at all three. The built-in defaults below
            ' fill only what these merges left unset.
            If isActive Then
                If paneSettings IsNot Nothing AndAlso paneSettings.HasActivePaneAppearance Then
                    paneSettings.ActivePaneAppearance.MergeData(appearance, requestedProps)
                End If

                If parentDefaultSettings IsNot Nothing AndAlso parentDefaultSettings.HasActivePaneAppearance Then
                    parentDefaultSettings.ActivePaneAppearance.MergeData(appearance, requestedProps)
                End If

                If managerDefaultsettings IsNot Nothing AndAlso managerDefaultsettings.HasActivePaneAppearance Then
                    managerDefaultsettings.ActivePaneAppearance.MergeData(appearance, requestedProps)
                End If
            End If

            If paneSettings IsNot Nothing AndAlso paneSettings.HasPaneAppearance Then
                paneSettings.PaneAppearance.MergeData(appearance, requestedProps)
            End If

            If parentDefaultSettings IsNot Nothing AndAlso parentDefaultSettings.HasPaneAppearance Then
                parentDefaultSettings.PaneAppearance.MergeData(appearance, requestedProps)
            End If

            If managerDefaultsettings IsNot Nothing AndAlso managerDefaultsettings.HasPaneAppearance Then
                managerDefaultsettings.PaneAppearance.MergeData(appearance, requestedProps)
            End If

            If paneSettings IsNot Nothing AndAlso paneSettings.HasAppearance Then
                paneSettings.Appearance.MergeData(appearance, requestedProps)
            End If

            If parentDefaultSettings IsNot Nothing AndAlso parentDefaultSettings.HasAppearance Then
                parentDefaultSettings.Appearance.MergeData(appearance, requestedProps)
            End If

            If managerDefaultsettings IsNot Nothing AndAlso managerDefaultsettings.HasAppearance Then
                managerDefaultsettings.Appearance.MergeData(appearance, requestedProps)
            End If

            ' 2/22/06 AppStyling
            If isOffice2003 OrElse isVisualStudio2005 Then
                ' The Office2003 and VisualStudio2005 window styles give pane content a vertical
                ' gradient from ControlLightLight to Control unless a level already set those
                ' properties.
                If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) _
                    AndAlso (requestedProps And AppearancePropFlags.BackColor) = AppearancePropFlags.BackColor Then
                    appearance.BackColor = SystemColors.ControlLightLight
                    requestedProps = requestedProps And Not AppearancePropFlags.BackColor
                End If

                If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor2) _
                    AndAlso (requestedProps And AppearancePropFlags.BackColor2) = AppearancePropFlags.BackColor2 Then
                    appearance.BackColor2 = SystemColors.Control
                    requestedProps = requestedProps And Not AppearancePropFlags.BackColor2
                End If

                If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle) _
                    AndAlso (requestedProps And AppearancePropFlags.BackGradientStyle) = AppearancePropFlags.BackGradientStyle Then
                    appearance.BackGradientStyle = GradientStyle.Vertical
                    requestedProps = requestedProps And Not AppearancePropFlags.BackGradientStyle
                End If

                ' Only VisualStudio2005 adds a ControlDark border here. Office2003 leaves
                ' BorderColor for ResolveRemainingDefaults, which darkens the resolved BackColor.
                If isVisualStudio2005 AndAlso _
                    Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor) _
                    AndAlso (requestedProps And AppearancePropFlags.BorderColor) = AppearancePropFlags.BorderColor Then
                    appearance.BorderColor = SystemColors.ControlDark
                    requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
                End If
            End If

            ' Anything still requested, such as ForeColor or TextTrimming, gets the shared
            ' defaults.
            ResolveRemainingDefaults(appearance, requestedProps)

        End Sub
        ''' <summary>
        ''' Resolves the appearance settings for the pane caption.
        ''' </summary>
        Friend Sub ResolveCaptionAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            ' 10/13/06 Client Area Appearance
            If Me.pane Is Nothing OrElse Me.pane.Disposed Then
                ' A missing or disposed pane leaves the appearance unchanged.
                Return
            End If

            Dim isActive As Boolean = Me.pane.IsActive
            ' The hot state comes from hot-tracking of the caption area specifically, not of the
            ' tab or sliding group.
            Dim isHot As Boolean = Me.pane.IsHotTracking(HotTrackPaneArea.Caption)

            ResolveCaptionAppearance(appearance, requestedProps, isActive, isHot)

        End Sub

        Friend Sub ResolveCaptionAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal isActive As Boolean, ByVal isHot As Boolean)
            Dim paneSettings As PaneSettings = If(Me.pane.HasSettings, Me.pane.Settings, Nothing)
            Dim parentDefaultSettings As PaneSettings = If(Me.pane.Parent IsNot Nothing AndAlso Me.pane.Parent.HasDefaultPaneSettings, _
                                                            Me.pane.Parent.DefaultPaneSettings, Nothing)

            Dim manager As UltraDockManager = Me.pane.Manager
            Dim managerDefaultsettings As PaneSettings = If((manager IsNot Nothing) AndAlso Me.pane.Manager.HasDefaultPaneSettings, Me.pane.Manager.DefaultPaneSettings, Nothing)
            ' Without a manager the caption style is treated as VSNet, which later picks
            ' ActiveCaption as the active border color.
            Dim captionStyle As CaptionStyle = If(manager IsNot Nothing, manager.CaptionStyleResolved, CaptionStyle.VSNet)
            ' Whether this pane is the caption of a floating dock area changes almost every
            ' default below.
            Dim isFloatingCaption As Boolean = If(manager IsNot Nothing, manager.IsFloatingDockAreaCaption(Me.pane), False)
            Dim isVCStyleCaption As Boolean = (manager IsNot Nothing) AndAlso manager.IsVCStyleCaption
            Dim isOffice2003 As Boolean = (manager IsNot Nothing) AndAlso manager.CaptionStyleResolved = CaptionStyle.Office2003

            ' 1/5/07 - AppStyling
            Dim isVisualStudio2005 As Boolean = (manager IsNot Nothing) AndAlso manager.CaptionStyleResolved = CaptionStyle.VisualStudio2005

            ' When the manager has HotTracking off, hot appearances are skipped even if the caller
            ' passed isHot True.
            If Me.pane.Manager IsNot Nothing AndAlso Me.pane.Manager.HotTracking = False Then
                isHot = False
            End If

            ' Merge order: hot appearances at three levels, then active ones, then
            ' CaptionAppearance, then the general Appearance. Active defaults are applied inside
            ' the active block, before CaptionAppearance is merged.
            If isHot Then
                If paneSettings IsNot Nothing AndAlso paneSettings.HasHotTrackingCaptionAppearance Then
                    paneSettings.HotTrackingCaptionAppearance.MergeData(appearance, requestedProps)
                End If

                If parentDefaultSettings IsNot Nothing AndAlso parentDefaultSettings.HasHotTrackingCaptionAppearance Then
                    parentDefaultSettings.HotTrackingCaptionAppearance.MergeData(appearance, requestedProps)
                End If

                If managerDefaultsettings IsNot Nothing AndAlso managerDefaultsettings.HasHotTrackingCaptionAppearance Then
                    managerDefaultsettings.HotTrackingCaptionAppearance.MergeData(appearance, requestedProps)
                End If
            End If

            ' The active defaults below clear their flags before CaptionAppearance and Appearance
            ' are merged. Those later merges therefore no longer see the cleared properties as
            ' requested, and for an active caption only hot or active appearances can set them.
            If isActive Then
                If paneSettings IsNot Nothing AndAlso paneSettings.HasActiveCaptionAppearance Then
                    paneSettings.ActiveCaptionAppearance.MergeData(appearance, requestedProps)
                End If

                If parentDefaultSettings IsNot Nothing AndAlso parentDefaultSettings.HasActiveCaptionAppearance Then
                    parentDefaultSettings.ActiveCaptionAppearance.MergeData(appearance, requestedProps)
                End If

                If managerDefaultSettings IsNot Nothing AndAlso managerDefaultSettings.HasActiveCaptionAppearance Then
                    managerDefaultSettings.ActiveCaptionAppearance.MergeData(appearance, requestedProps)
                End If

                ' if we're dealing with captionstyle of visual studio, then resolve the themed colors
                If isVisualStudio2005 Then

                    ' VisualStudio2005 active captions start from the dark gradient color of that
                    ' style's color table.
                    If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) _
                        AndAlso (requestedProps And AppearancePropFlags.BackColor) = AppearancePropFlags.BackColor Then
                        appearance.BackColor = VisualStudio2005ColorTable.Colors.DockManagerCaptionActiveGradientDark
                        requestedProps = requestedProps And Not AppearancePropFlags.BackColor
                    End If

                    If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor2) _
                        AndAlso (requestedProps And AppearancePropFlags.BackColor2) = AppearancePropFlags.BackColor2 Then
                        ' if we dont have themes, then use the appropriate system colors
                        If Not Me.ThemesActive Then
                            ' Without themes, BackColor2 comes from the system active-caption
                            ' gradient. If the system reports an empty color, BackColor2 stays
                            ' requested for later steps.
                            Dim sysColor As Color = NativeWindowMethods.ActiveCaptionGradient
                            If Not sysColor.IsEmpty Then
                                appearance.BackColor2 = sysColor
                                requestedProps = requestedProps And Not AppearancePropFlags.BackColor2
                            End If
                        Else
                            appearance.BackColor2 = VisualStudio2005ColorTable.Colors.DockManagerCaptionActiveGradientLight
                            requestedProps = requestedProps And Not AppearancePropFlags.BackColor2
                        End If
                    End If

                    If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle) _
                        AndAlso (requestedProps And AppearancePropFlags.BackGradientStyle) = AppearancePropFlags.BackGradientStyle Then
                        ' The gradient is Vertical only for a floating dock-area caption with
                        ' themes active, and Horizontal in every other case.
                        appearance.BackGradientStyle = If(isFloatingCaption AndAlso Me.ThemesActive, GradientStyle.Vertical, GradientStyle.Horizontal)
                        requestedProps = requestedProps And Not AppearancePropFlags.BackGradientStyle
                    End If

                End If

                ' Other caption styles: a docked VC-style caption uses Control, and every floating
                ' caption or non-VC style uses ActiveCaption. Office2003 and VisualStudio2005 are
                ' excluded so their own colors apply later.
                If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) _
                    AndAlso (requestedProps And AppearancePropFlags.BackColor) = AppearancePropFlags.BackColor _
                    AndAlso Not isOffice2003 _
                    AndAlso Not isVisualStudio2005 Then

                    If isVCStyleCaption AndAlso Not isFloatingCaption Then
                        appearance.BackColor = SystemColors.Control
                    Else
                        appearance.BackColor = SystemColors.ActiveCaption
                    End If

                    requestedProps = requestedProps And Not AppearancePropFlags.BackColor
                End If

                If Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) _
                    AndAlso (requestedProps And AppearancePropFlags.ForeColor) = AppearancePropFlags.ForeColor Then

                    ' 5/11/07 - BR22655
                    If isOffice2003 Then
                        ' Office2003 active caption text uses WindowText.
                        appearance.ForeColor = SystemColors.WindowText

                        ' 1/5/07 - AppStyling
                    ElseIf isVisualStudio2005 Then
                        ' VisualStudio2005 uses its table's active text color only for docked
                        ' panes. Floating or other states use the system ActiveCaptionText.
                        If Me.pane IsNot Nothing AndAlso Me.pane.DockedState = DockedState.Docked Then
                            appearance.ForeColor = VisualStudio2005ColorTable.Colors.DockManagerCaptionTextActive
                        Else
                            appearance.ForeColor = SystemColors.ActiveCaptionText
                        End If
                    ElseIf isVCStyleCaption AndAlso Not isFloatingCaption Then
                        ' Docked VC-style captions draw text in ControlText. All remaining cases
                        ' use ActiveCaptionText.
                        appearance.ForeColor = SystemColors.ControlText
                    Else
                        appearance.ForeColor = SystemColors.ActiveCaptionText
                    End If

                    requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
                End If

                If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor) _
                    AndAlso (requestedProps And AppearancePropFlags.BorderColor) = AppearancePropFlags.BorderColor Then

                    ' 1/5/07 - AppStyling
                    If isOffice2003 OrElse isVisualStudio2005 Then
                        ' Office2003 and VisualStudio2005 captions get a transparent border. A
                        ' docked VC-style caption gets ControlText, a VSNet style gets
                        ' ActiveCaption, and other styles get ActiveBorder.
                        appearance.BorderColor = Color.Transparent
                    ElseIf isVCStyleCaption AndAlso Not isFloatingCaption Then
                        appearance.BorderColor = SystemColors.ControlText
                    Else
                        If captionStyle = CaptionStyle.VSNet Then
                            appearance.BorderColor = SystemColors.ActiveCaption
                        Else
                            appearance.BorderColor = SystemColors.ActiveBorder
                        End If
                    End If

                    requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
                End If

                If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor3DBase) _
                    AndAlso (requestedProps And AppearancePropFlags.BorderColor3DBase) = AppearancePropFlags.BorderColor3DBase Then

                    ' A docked VC-style caption uses Control as its 3D border base, and everything
                    ' else uses ActiveBorder.
                    If isVCStyleCaption AndAlso Not isFloatingCaption Then
                        appearance.BorderColor3DBase = SystemColors.Control
                    Else
                        appearance.BorderColor3DBase = SystemColors.ActiveBorder
                    End If

                    requestedProps = requestedProps And Not AppearancePropFlags.BorderColor3DBase
                End If

                ' 11/12/04
                ' Gradient for active floating caption.
                ' We were not adding gradient to the floating caption.
                '
                If isFloatingCaption AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor2) _
                    AndAlso (requestedProps And AppearancePropFlags.BackColor2) = AppearancePropFlags.BackColor2 Then

                    ' Active floating captions take BackColor2 from the system active-caption
                    ' gradient. Office2003 skips that color but can still have its gradient style
                    ' set in the block below.
                    Dim sysColor As Color = NativeWindowMethods.ActiveCaptionGradient
                    If Not sysColor.IsEmpty Then
                        If Not isOffice2003 Then
                            appearance.BackColor2 = sysColor
                            requestedProps = requestedProps And Not AppearancePropFlags.BackColor2
                        End If

                        ' 1/3/05 BR01532
                        ' if we pulled in the backcolor2 color from the system then
                        ' we need to set the gradient style here since it won't get 
                        ' resolved below if we aren't finisihing up the remaining
                        ' defaults
                        If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle) _
                            AndAlso (requestedProps And AppearancePropFlags.BackGradientStyle) = AppearancePropFlags.BackGradientStyle Then

                            ' Vertical captions and Office2003 get a Vertical gradient, and other
                            ' floating captions a Horizontal one. This runs only when the system
                            ' gradient color is non-empty.
                            If Me.pane.HasVerticalCaption OrElse isOffice2003 Then
                                appearance.BackGradientStyle = GradientStyle.Vertical
                            Else
                                appearance.BackGradientStyle = GradientStyle.Horizontal
                            End If

                            requestedProps = requestedProps And Not AppearancePropFlags.BackGradientStyle
                        End If
                    End If
                End If

            End If

            ' resolve the not-active appearance

            If paneSettings IsNot Nothing AndAlso paneSettings.HasCaptionAppearance Then
                ' From here the code runs for active and inactive captions alike. Anything the
                ' active path resolved already has its flag cleared, so the inactive defaults only
                ' fill gaps.
                paneSettings.CaptionAppearance.MergeData(appearance, requestedProps)
            End If

            If parentDefaultSettings IsNot Nothing AndAlso parentDefaultSettings.HasCaptionAppearance Then
                parentDefaultSettings.CaptionAppearance.MergeData(appearance, requestedProps)
            End If

            If managerDefaultsettings IsNot Nothing AndAlso managerDefaultsettings.HasCaptionAppearance Then
                managerDefaultsettings.CaptionAppearance.MergeData(appearance, requestedProps)
            End If

            If paneSettings IsNot Nothing AndAlso paneSettings.HasAppearance Then
                paneSettings.Appearance.MergeData(appearance, requestedProps)
            End If

            If parentDefaultSettings IsNot Nothing AndAlso parentDefaultSettings.HasAppearance Then
                parentDefaultSettings.Appearance.MergeData(appearance, requestedProps)
            End If

            If managerDefaultSettings IsNot Nothing AndAlso managerDefaultSettings.HasAppearance Then
                managerDefaultSettings.Appearance.MergeData(appearance, requestedProps)
            End If

            ' Inactive back color: a floating VC-style caption uses ActiveCaption and other
            ' floating captions InactiveCaption. Docked Windows-style captions use InactiveCaption
            ' and other docked styles Control. Office2003 and VisualStudio2005 are handled further
            ' down.
            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) _
                AndAlso (requestedProps And AppearancePropFlags.BackColor) = AppearancePropFlags.BackColor _
                AndAlso Not isOffice2003 _
                AndAlso Not isVisualStudio2005 Then

                If isFloatingCaption Then
                    If isVCStyleCaption Then
                        appearance.BackColor = SystemColors.ActiveCaption
                    Else
                        appearance.BackColor = SystemColors.InactiveCaption
                    End If
                Else
                    If captionStyle = CaptionStyle.Windows Then
                        appearance.BackColor = SystemColors.InactiveCaption
                    Else
                        appearance.BackColor = SystemColors.Control
                    End If
                End If

                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If

            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) _
                AndAlso (requestedProps And AppearancePropFlags.ForeColor) = AppearancePropFlags.ForeColor Then

                If isOffice2003 Then
                    ' Office2003 caption text uses WindowText in the inactive state as well.
                    appearance.ForeColor = SystemColors.WindowText

                    ' 1/5/07 - AppStyling
                ElseIf isVisualStudio2005 Then
                    ' VisualStudio2005 docked panes use the table's inactive text color, and all
                    ' other states the system InactiveCaptionText.
                    If Me.pane IsNot Nothing AndAlso Me.pane.DockedState = DockedState.Docked Then
                        appearance.ForeColor = VisualStudio2005ColorTable.Colors.DockManagerCaptionTextInactive
                    Else
                        appearance.ForeColor = SystemColors.InactiveCaptionText
                    End If
                Else
                    ' Floating captions: VC style uses ActiveCaptionText, and other styles
                    ' InactiveCaptionText.
                    If isFloatingCaption Then
                        If isVCStyleCaption Then
                            appearance.ForeColor = SystemColors.ActiveCaptionText
                        Else
                            appearance.ForeColor = SystemColors.InactiveCaptionText
                        End If
                    Else
                        ' 1/18/05 BR01782
                        ' Windows style captions used InactiveCaptionText as their foreground color
                        If captionStyle = CaptionStyle.Windows Then
                            ' Docked Windows-style captions use InactiveCaptionText, and other
                            ' docked styles ControlText.
                            appearance.ForeColor = SystemColors.InactiveCaptionText
                        Else
                            appearance.ForeColor = SystemColors.ControlText
                        End If
                    End If
                End If

                requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
            End If

            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor) _
                AndAlso (requestedProps And AppearancePropFlags.BorderColor) = AppearancePropFlags.BorderColor Then

                ' A floating caption border is ActiveBorder for VC style and InactiveBorder
                ' otherwise. Docked captions always use ControlDark here.
                If isFloatingCaption Then
                    If isVCStyleCaption Then
                        appearance.BorderColor = SystemColors.ActiveBorder
                    Else
                        appearance.BorderColor = SystemColors.InactiveBorder
                    End If
                Else
                    appearance.BorderColor = SystemColors.ControlDark
                End If

                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
            End If

            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor3DBase) _
                AndAlso (requestedProps And AppearancePropFlags.BorderColor3DBase) = AppearancePropFlags.BorderColor3DBase Then

                ' A floating DockAreaPane uses InactiveBorder as its 3D base. Any other pane
                ' copies the BackColor resolved above, so BackColor must be settled before this
                ' step.
                If TypeOf Me.pane Is DockAreaPane AndAlso Me.pane.DockedState = DockedState.Floating Then
                    appearance.BorderColor3DBase = SystemColors.InactiveBorder
                Else
                    ' 11/23/04
                    appearance.BorderColor3DBase = appearance.BackColor
                End If

                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor3DBase
            End If

            ' Caption text and images default to left-aligned and vertically centred.
            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) _
                AndAlso (requestedProps And AppearancePropFlags.TextHAlign) = AppearancePropFlags.TextHAlign Then

                appearance.TextHAlign = HAlign.Left
                requestedProps = requestedProps And Not AppearancePropFlags.TextHAlign
            End If

            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) _
                AndAlso (requestedProps And AppearancePropFlags.TextVAlign) = AppearancePropFlags.TextVAlign Then

                appearance.TextVAlign = VAlign.Middle
                requestedProps = requestedProps And Not AppearancePropFlags.TextVAlign
            End If

            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.ImageHAlign) _
                AndAlso (requestedProps And AppearancePropFlags.ImageHAlign) = AppearancePropFlags.ImageHAlign Then

                appearance.ImageHAlign = HAlign.Left
                requestedProps = requestedProps And Not AppearancePropFlags.ImageHAlign
            End If

            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.ImageVAlign) _
                AndAlso (requestedProps And AppearancePropFlags.ImageVAlign) = AppearancePropFlags.ImageVAlign Then

                appearance.ImageVAlign = VAlign.Middle
                requestedProps = requestedProps And Not AppearancePropFlags.ImageVAlign
            End If

            ' 11/12/04
            ' Gradient for inactive floating caption.
            '
            If isFloatingCaption AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor2) _
                AndAlso (requestedProps And AppearancePropFlags.BackColor2) = AppearancePropFlags.BackColor2 Then

                ' Inactive floating captions take BackColor2 from the system inactive-caption
                ' gradient. As in the active path, Office2003 skips the color but may still get a
                ' gradient style.
                Dim sysColor As Color = NativeWindowMethods.InactiveCaptionGradient
                If Not sysColor.IsEmpty Then
                    If Not isOffice2003 Then
                        appearance.BackColor2 = sysColor
                        requestedProps = requestedProps And Not AppearancePropFlags.BackColor2
                    End If

                    If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle) _
                        AndAlso (requestedProps And AppearancePropFlags.BackGradientStyle) = AppearancePropFlags.BackGradientStyle Then

                        ' 2/9/05 - BR02317 
                        If Me.pane.HasVerticalCaption OrElse isOffice2003 Then
                            ' HasVerticalCaption or Office2003 gives Vertical, and other floating
                            ' captions Horizontal.
                            appearance.BackGradientStyle = GradientStyle.Vertical
                        Else
                            appearance.BackGradientStyle = GradientStyle.Horizontal
                        End If

                        requestedProps = requestedProps And Not AppearancePropFlags.BackGradientStyle
                    End If
                End If
            End If

            ' -------------------------------------------------------------------------------------------
            If isVisualStudio2005 Then

                ' VisualStudio2005 inactive defaults come after the generic ones. Those skipped
                ' BackColor for this style, so this dark table color still applies when nothing
                ' else set it.
                If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) _
                    AndAlso (requestedProps And AppearancePropFlags.BackColor) = AppearancePropFlags.BackColor Then
                    appearance.BackColor = VisualStudio2005ColorTable.Colors.DockManagerCaptionInactiveGradientDark
                    requestedProps = requestedProps And Not AppearancePropFlags.BackColor
                End If

                If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor2) _
                 AndAlso (requestedProps And AppearancePropFlags.BackColor2) = AppearancePropFlags.BackColor2 Then
                    ' if we dont have themes, then use the appropriate system colors
                    If Not Me.ThemesActive Then
                        ' Without themes the system inactive gradient is used. If that color is
                        ' empty, BackColor2 stays requested.
                        Dim sysColor As Color = NativeWindowMethods.InactiveCaptionGradient
                        If Not sysColor.IsEmpty Then
                            appearance.BackColor2 = sysColor
                            requestedProps = requestedProps And Not AppearancePropFlags.BackColor2
                        End If
                    Else
                        appearance.BackColor2 = VisualStudio2005ColorTable.Colors.DockManagerCaptionInactiveGradientLight
                        requestedProps = requestedProps And Not AppearancePropFlags.BackColor2
                    End If
                End If

                ' Floating VisualStudio2005 captions get no gradient style here. Their style comes
                ' from the floating gradient block above or stays unset.
                If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle) _
                    AndAlso (requestedProps And AppearancePropFlags.BackGradientStyle) = AppearancePropFlags.BackGradientStyle _
                    AndAlso Not isFloatingCaption Then
                    appearance.BackGradientStyle = GradientStyle.Horizontal
                    requestedProps = requestedProps And Not AppearancePropFlags.BackGradientStyle
                End If

            End If
            ' -------------------------------------------------------------------------------------------

            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.ThemedElementAlpha) _
                AndAlso (requestedProps And AppearancePropFlags.ThemedElementAlpha) = AppearancePropFlags.ThemedElementAlpha Then

                ' Office2003 captions and docked VisualStudio2005 captions set the themed element
                ' alpha to Transparent. Other cases leave it requested.
                If isOffice2003 _
                    OrElse (isVisualStudio2005 AndAlso Not isFloatingCaption) Then
                    appearance.ThemedElementAlpha = Infragistics.Win.Alpha.Transparent
                    requestedProps = requestedProps And Not AppearancePropFlags.ThemedElementAlpha
                End If
            End If

            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.FontBold) _
                AndAlso (requestedProps And AppearancePropFlags.FontBold) = AppearancePropFlags.FontBold Then

                ' Bold text is applied to Office2003 captions and to floating VisualStudio2005
                ' captions only.
                If isOffice2003 OrElse _
                    (isVisualStudio2005 AndAlso isFloatingCaption <> False) Then
                    appearance.FontData.Bold = DefaultableBoolean.True
                    requestedProps = requestedProps And Not AppearancePropFlags.FontBold
                End If
            End If

            ' Office2003 finishes with a color-table gradient: the selected group-header pair when
            ' active, and the toolbar pair otherwise. The earlier blocks left BackColor and
            ' BackColor2 open for this style, so this step supplies them.
            If isOffice2003 Then
                Dim top As Color
                Dim bottom As Color
                If isActive Then
                    top = MSColors.OutlookNavPaneSelectedGroupHeaderGradientLight
                    bottom = MSColors.OutlookNavPaneSelectedGroupHeaderGradientDark
                Else
                    top = MSColors.ToolbarGradientLight
                    bottom = MSColors.ToolbarGradientDark
                End If

                AdjustAppearancePropertiesForCaptionLocation(top, bottom, appearance, requestedProps)
            End If


            ' Any property still requested gets the shared defaults.
            ResolveRemainingDefaults(appearance, requestedProps)
        End Sub

        ''' <summary>
        ''' Resolves the appearance settings for the pane tab.
        ''' </summary>
        Friend Sub ResolveTabAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            ' 10/13/06 Client Area Appearance
            If Me.pane Is Nothing OrElse Me.pane.Disposed Then
                ' A missing or disposed pane leaves the appearance unchanged.
                Return
            End If

            Dim isActive As Boolean = Me.pane.IsActive
            ' The hot state here is hot-tracking of the tab area.
            Dim isHot As Boolean = Me.pane.IsHotTracking(HotTrackPaneArea.Tab)

            ResolveTabAppearance(appearance, requestedProps, isActive, isHot)

        End Sub

        ''' <summary>
        ''' Resolves the appearance settings for the pane tab.
        ''' </summary>
        ''' <param name="appearance">The <see cref="AppearanceData"/> to be set with resolved values.</param>
        ''' <param name="requestedProps">The properties to be resolved.</param>
        ''' <param name="isActive">True if the pane is on an active dockareapane.</param>
        ''' <param name="isHot">True if the pane tab is hot.</param>
        Friend Sub ResolveTabAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal isActive As Boolean, ByVal isHot As Boolean)
            ' The pane counts as selected only when the owning tab manager's SelectedTabItem is
            ' this pane. With no manager or no owning tab info, it is not selected.
            Dim tabInfo As TabManagerBase = Nothing
            If Me.pane IsNot Nothing AndAlso Me.pane.Manager IsNot Nothing Then
                tabInfo = Me.pane.Manager.GetOwningTabInfo(Me.pane)
            End If

            Dim isSelected As Boolean = tabInfo IsNot Nothing AndAlso tabInfo.SelectedTabItem Is Me.pane

            ' pass in the existing value for whether the tab is selected
            '
            ResolveTabAppearance(appearance, requestedProps, isActive, isHot, isSelected, True)
        End Sub

        Friend Sub ResolveTabAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal state As Infragistics.Win.UltraWinTabs.TabState, ByVal resolveDefaults As Boolean)

            ' Splits a TabState bit set into three booleans. Example: Active Or Selected gives
            ' isActive True, isHot False, isSelected True.
            Me.ResolveTabAppearance( _
                appearance, _
                requestedProps, _
                (state And UltraWinTabs.TabState.Active) <> 0, _
                (state And UltraWinTabs.TabState.Hot) <> 0, _
                (state And UltraWinTabs.TabState.Selected) <> 0, _
                resolveDefaults)

        End Sub


        Friend Sub ResolveTabAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal isActive As Boolean, ByVal isHot As Boolean, ByVal isSelected As Boolean, ByVal resolveDefaults As Boolean)
            Dim manager As UltraDockManager = Me.pane.Manager
            Dim paneSettings As PaneSettings = If(Me.pane.HasSettings, Me.pane.Settings, Nothing)
            Dim parentDefaultSettings As PaneSettings = If(Me.pane.Parent IsNot Nothing AndAlso Me.pane.Parent.HasDefaultPaneSettings, _
                                                            Me.pane.Parent.DefaultPaneSettings, Nothing)
            Dim managerDefaultsettings As PaneSettings = If((manager IsNot Nothing) AndAlso manager.HasDefaultPaneSettings, manager.DefaultPaneSettings, Nothing)
            Dim isOffice2003 As Boolean = (manager IsNot Nothing) AndAlso (manager.WindowStyle = Infragistics.Win.UltraWinDock.WindowStyle.Office2003)
            Dim isVisualStudio2005 As Boolean = (manager IsNot Nothing AndAlso manager.WindowStyle = WindowStyle.VisualStudio2005)
            Dim isUnpinned As Boolean = Me.pane.IsUnpinned
            ' 1/16/07
            ' Get the parent resolved settings since the group may not be hooked into a dockareapane yet -
            ' for example if the CaptionLocation was modified in code before the container was opened for the
            ' first time
            Dim groupLocation As Location = Me.pane.ParentGroupSettingsResolved.CaptionLocation
            ' The parent group settings are read directly, and a caption on the Left or Right
            ' marks the group as vertical, which changes how Office2003 gradients are oriented.
            Dim groupIsVertical As Boolean = groupLocation = Location.Left OrElse groupLocation = Location.Right

            ' 11/22/06 BR17383 - Tab appearance when not selected
            ' When not selected the pane should never have it's active
            ' appearance (2003 style which sets all appearance).
            '
            If isActive AndAlso Not isSelected Then
                ' Example: a pane on an active dock area whose tab is not the selected one
                ' resolves as inactive, so it gets neither active appearances nor the active
                ' defaults below.
                isActive = False
            End If

            ' When the manager has HotTracking off, hot appearances are ignored whatever the
            ' caller passed.
            If Me.pane.Manager IsNot Nothing AndAlso Me.pane.Manager.HotTracking = False Then
                isHot = False
            End If

            ' Merge order: hot, then active, then selected (preceded by VisualStudio2005 selected
            ' defaults), then TabAppearance, then the general Appearance, each at pane, parent and
            ' manager level.
            If isHot Then
                ' 11/28/06 - AppStyling - Office 2007
                '
                If paneSettings IsNot Nothing _
                AndAlso paneSettings.HasHotTrackingTabAppearance Then
                    paneSettings.HotTrackingTabAppearance.MergeData(appearance, requestedProps)
                End If

                If parentDefaultSettings IsNot Nothing _
                AndAlso parentDefaultSettings.HasHotTrackingTabAppearance Then
                    parentDefaultSettings.HotTrackingTabAppearance.MergeData(appearance, requestedProps)
                End If

                If managerDefaultsettings IsNot Nothing _
                AndAlso managerDefaultsettings.HasHotTrackingTabAppearance Then
                    managerDefaultsettings.HotTrackingTabAppearance.MergeData(appearance, requestedProps)
                End If

                ' 11/28/06 - AppStyling
                ' Create an anonymous hot tracking look for office 2003 tabs
                If isOffice2003 Then
                    ' Office2003 hot tabs: unpinned tabs or tabs in a vertical group get an
                    ' oriented gradient. A selected hot tab uses the mouse-down pair and an
                    ' unselected one the not-pressed pair.
                    If isUnpinned OrElse groupIsVertical Then
                        Dim ltColor As Color = If(isSelected, MSColors.HighlightMouseDownGradientDark, MSColors.HighlightNotPressedGradientLight)
                        Dim dkColor As Color = If(isSelected, MSColors.HighlightMouseDownGradientLight, MSColors.HighlightNotPressedGradientDark)
                        Me.AdjustAppearancePropertiesForTabOrientation(ltColor, dkColor, appearance, requestedProps)
                    Else

                        ' Horizontal-group tabs use the same two colors as the oriented case, with
                        ' BackColor and BackColor2 swapped, and a Vertical gradient.
                        If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) _
                        AndAlso (requestedProps And AppearancePropFlags.BackColor) = AppearancePropFlags.BackColor Then
                            appearance.BackColor = If(isSelected, MSColors.HighlightMouseDownGradientLight, MSColors.HighlightNotPressedGradientDark)
                            requestedProps = requestedProps And Not AppearancePropFlags.BackColor
                        End If

                        If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor2) _
                        AndAlso (requestedProps And AppearancePropFlags.BackColor2) = AppearancePropFlags.BackColor2 Then
                            appearance.BackColor2 = If(isSelected, MSColors.HighlightMouseDownGradientDark, MSColors.HighlightNotPressedGradientLight)
                            requestedProps = requestedProps And Not AppearancePropFlags.BackColor2
                        End If

                        If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle) _
                        AndAlso (requestedProps And AppearancePropFlags.BackGradientStyle) = AppearancePropFlags.BackGradientStyle Then
                            appearance.BackGradientStyle = GradientStyle.Vertical
                            requestedProps = requestedProps And Not AppearancePropFlags.BackGradientStyle
                        End If
                    End If

                    If Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) _
                        AndAlso (requestedProps And AppearancePropFlags.ForeColor) = AppearancePropFlags.ForeColor Then
                        ' Office2003 hot tab text uses WindowText.
                        appearance.ForeColor = SystemColors.WindowText
                        requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
                    End If
                End If
            End If

            If isActive Then
                If paneSettings IsNot Nothing AndAlso paneSettings.HasActiveTabAppearance Then
                    paneSettings.ActiveTabAppearance.MergeData(appearance, requestedProps)
                End If

                If parentDefaultSettings IsNot Nothing AndAlso parentDefaultSettings.HasActiveTabAppearance Then
                    parentDefaultSettings.ActiveTabAppearance.MergeData(appearance, requestedProps)
                End If

                If managerDefaultsettings IsNot Nothing AndAlso managerDefaultsettings.HasActiveTabAppearance Then
                    managerDefaultsettings.ActiveTabAppearance.MergeData(appearance, requestedProps)
                End If
            End If

            If isSelected Then
                ' if we're dealing with captionstyle of visual studio, then show the selected tab different than the other pinned tabs
                If isVisualStudio2005 Then
                    ' 5/25/07 BR22870
                    ' 8/16/07 BR25975
                    If Not isUnpinned Then

                        If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) _
                            AndAlso (requestedProps And AppearancePropFlags.BackColor) = AppearancePropFlags.BackColor Then
                            ' A pinned, selected VisualStudio2005 tab gets a plain background:
                            ' White with themes active, otherwise the system Window color.
                            appearance.BackColor = If(Me.ThemesActive, Color.White, SystemColors.Window)
                            requestedProps = requestedProps And Not AppearancePropFlags.BackColor
                        End If

                    Else

                        ' 1/16/07 - BR19270
                        ' Make the active selected tab match the other tabs in the group
                        '
                        If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) _
                        AndAlso (requestedProps And AppearancePropFlags.BackColor) = AppearancePropFlags.BackColor Then
                            ' An unpinned, selected VisualStudio2005 tab uses the same gradient as
                            ' the unselected tabs further down, with the orientation from
                            ' BackGradientStyleForVisualStudio2005.
                            appearance.BackColor = If(Me.ThemesActive, VisualStudio2005ColorTable.Colors.DockManagerTabGradientDark, SystemColors.Control)
                            requestedProps = requestedProps And Not AppearancePropFlags.BackColor
                        End If


                        If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor2) _
                        AndAlso (requestedProps And AppearancePropFlags.BackColor2) = AppearancePropFlags.BackColor2 Then
                            appearance.BackColor2 = If(Me.ThemesActive, VisualStudio2005ColorTable.Colors.DockManagerTabGradientLight, SystemColors.Control)
                            requestedProps = requestedProps And Not AppearancePropFlags.BackColor2
                        End If

                        If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle) _
                        AndAlso (requestedProps And AppearancePropFlags.BackGradientStyle) = AppearancePropFlags.BackGradientStyle Then
                            appearance.BackGradientStyle = Me.BackGradientStyleForVisualStudio2005()
                            requestedProps = requestedProps And Not AppearancePropFlags.BackGradientStyle
                        End If
                    End If

                End If

                ' The VisualStudio2005 defaults above already cleared their flags. Those
                ' properties are therefore no longer requested when the selected, tab and general
                ' appearances are merged.
                If paneSettings IsNot Nothing AndAlso paneSettings.HasSelectedTabAppearance Then
                    paneSettings.SelectedTabAppearance.MergeData(appearance, requestedProps)
                End If

                If parentDefaultSettings IsNot Nothing AndAlso parentDefaultSettings.HasSelectedTabAppearance Then
                    parentDefaultSettings.SelectedTabAppearance.MergeData(appearance, requestedProps)
                End If

                If managerDefaultsettings IsNot Nothing AndAlso managerDefaultsettings.HasSelectedTabAppearance Then
                    managerDefaultsettings.SelectedTabAppearance.MergeData(appearance, requestedProps)
                End If
            End If

            If paneSettings IsNot Nothing AndAlso paneSettings.HasTabAppearance Then
                paneSettings.TabAppearance.MergeData(appearance, requestedProps)
            End If

            If parentDefaultSettings IsNot Nothing AndAlso parentDefaultSettings.HasTabAppearance Then
                parentDefaultSettings.TabAppearance.MergeData(appearance, requestedProps)
            End If

            If managerDefaultsettings IsNot Nothing AndAlso managerDefaultsettings.HasTabAppearance Then
                managerDefaultsettings.TabAppearance.MergeData(appearance, requestedProps)
            End If

            If paneSettings IsNot Nothing AndAlso paneSettings.HasAppearance Then
                paneSettings.Appearance.MergeData(appearance, requestedProps)
            End If

            If parentDefaultSettings IsNot Nothing AndAlso parentDefaultSettings.HasAppearance Then
                parentDefaultSettings.Appearance.MergeData(appearance, requestedProps)
            End If

            If managerDefaultsettings IsNot Nothing AndAlso managerDefaultsettings.HasAppearance Then
                managerDefaultsettings.Appearance.MergeData(appearance, requestedProps)
            End If

            ' With resolveDefaults False the method stops after merging, so no built-in default,
            ' including ResolveRemainingDefaults, is applied.
            If Not resolveDefaults Then
                Return
            End If

            ' The owning tab info is looked up again here to read its tab style for the defaults
            ' below.
            Dim tabInfo As TabManagerBase = Nothing
            If Me.pane IsNot Nothing AndAlso Me.pane.Manager IsNot Nothing Then
                tabInfo = Me.pane.Manager.GetOwningTabInfo(Me.pane)
            End If

            ' handle this the same regardless of office 2003 style. they should look the same
            If isActive AndAlso Not Me.pane.IsUnpinned Then
                ' Active pinned tabs in VisualStudio tab style, or with no tab info, get
                ' control-colored defaults. Office2003 and VisualStudio2005 take the toolbar dark
                ' gradient color as BackColor instead of Control.
                If tabInfo Is Nothing OrElse DirectCast(tabInfo, ITabProvider).Style = TabStyle.VisualStudio Then
                    If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) _
                        AndAlso (requestedProps And AppearancePropFlags.BackColor) = AppearancePropFlags.BackColor Then
                        If isOffice2003 OrElse isVisualStudio2005 Then
                            appearance.BackColor = MSColors.ToolbarGradientDark
                        Else

                            appearance.BackColor = SystemColors.Control
                        End If

                        requestedProps = requestedProps And Not AppearancePropFlags.BackColor
                    End If

                    If Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) _
                        AndAlso (requestedProps And AppearancePropFlags.ForeColor) = AppearancePropFlags.ForeColor Then

                        appearance.ForeColor = SystemColors.ControlText

                        requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
                    End If

                    If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor) _
                        AndAlso (requestedProps And AppearancePropFlags.BorderColor) = AppearancePropFlags.BorderColor Then
                        appearance.BorderColor = SystemColors.ControlDark

                        requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
                    End If

                    If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor3DBase) _
                        AndAlso (requestedProps And AppearancePropFlags.BorderColor3DBase) = AppearancePropFlags.BorderColor3DBase Then
                        appearance.BorderColor3DBase = SystemColors.Control

                        requestedProps = requestedProps And Not AppearancePropFlags.BorderColor3DBase
                    End If
                End If
            End If


            ' 1/2/07 
            ' Apply the active tab gradient styles here so even hot tracking looks
            ' similar
            If isVisualStudio2005 AndAlso Not isSelected Then

                ' Unselected VisualStudio2005 tabs use the style's tab gradient with themes
                ' active, or flat Control without themes.
                If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) _
                    AndAlso (requestedProps And AppearancePropFlags.BackColor) = AppearancePropFlags.BackColor Then
                    appearance.BackColor = If(Me.ThemesActive, VisualStudio2005ColorTable.Colors.DockManagerTabGradientDark, SystemColors.Control)
                    requestedProps = requestedProps And Not AppearancePropFlags.BackColor
                End If


                If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor2) _
                AndAlso (requestedProps And AppearancePropFlags.BackColor2) = AppearancePropFlags.BackColor2 Then
                    appearance.BackColor2 = If(Me.ThemesActive, VisualStudio2005ColorTable.Colors.DockManagerTabGradientLight, SystemColors.Control)
                    requestedProps = requestedProps And Not AppearancePropFlags.BackColor2
                End If

                If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle) _
                AndAlso (requestedProps And AppearancePropFlags.BackGradientStyle) = AppearancePropFlags.BackGradientStyle Then
                    appearance.BackGradientStyle = Me.BackGradientStyleForVisualStudio2005()
                    requestedProps = requestedProps And Not AppearancePropFlags.BackGradientStyle
                End If
            End If


            If isOffice2003 Then
                If isUnpinned OrElse groupIsVertical Then
                    ' Office2003 tabs that are unpinned or in a vertical group get the toolbar
                    ' gradient oriented by AdjustAppearancePropertiesForTabOrientation.
                    AdjustAppearancePropertiesForTabOrientation(MSColors.ToolbarGradientLight, MSColors.ToolbarGradientDark, appearance, requestedProps)
                Else

                    ' Other Office2003 tabs get a vertical gradient from the dark toolbar color to
                    ' the light one.
                    If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) _
                        AndAlso (requestedProps And AppearancePropFlags.BackColor) = AppearancePropFlags.BackColor Then
                        appearance.BackColor = MSColors.ToolbarGradientDark
                        requestedProps = requestedProps And Not AppearancePropFlags.BackColor
                    End If

                    If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor2) _
                        AndAlso (requestedProps And AppearancePropFlags.BackColor2) = AppearancePropFlags.BackColor2 Then
                        appearance.BackColor2 = MSColors.ToolbarGradientLight
                        requestedProps = requestedProps And Not AppearancePropFlags.BackColor2
                    End If

                    If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle) _
                        AndAlso (requestedProps And AppearancePropFlags.BackGradientStyle) = AppearancePropFlags.BackGradientStyle Then
                        appearance.BackGradientStyle = GradientStyle.Vertical
                        requestedProps = requestedProps And Not AppearancePropFlags.BackGradientStyle
                    End If
                End If

            Else
                If Not isVisualStudio2005 AndAlso _
                    Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) _
                    AndAlso (requestedProps And AppearancePropFlags.BackColor) = AppearancePropFlags.BackColor Then

                    ' Other styles: selected or unpinned tabs use Control. An unselected pinned
                    ' tab in VisualStudio tab style is Transparent, and everything else is
                    ' Control.
                    If isSelected OrElse Me.pane.IsUnpinned Then
                        appearance.BackColor = SystemColors.Control
                    ElseIf Not tabInfo Is Nothing AndAlso DirectCast(tabInfo, ITabProvider).Style = TabStyle.VisualStudio Then
                        appearance.BackColor = Color.Transparent
                    Else
                        appearance.BackColor = SystemColors.Control
                    End If

                    requestedProps = requestedProps And Not AppearancePropFlags.BackColor
                End If

            End If

            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) _
                AndAlso (requestedProps And AppearancePropFlags.ForeColor) = AppearancePropFlags.ForeColor Then
                ' Office2003 tab text uses WindowText.
                If isOffice2003 Then
                    appearance.ForeColor = SystemColors.WindowText
                Else
                    If Not tabInfo Is Nothing AndAlso _
                            Not Me.pane.IsUnpinned AndAlso Not isSelected Then

                        Select Case DirectCast(tabInfo, ITabProvider).Style
                            Case TabStyle.VisualStudio
                                Dim controlDark As Color = SystemColors.ControlDark
                                ' Unselected pinned VisualStudio-style tabs dim ControlDark to 80%
                                ' of its brightness, keeping hue and saturation. Example:
                                ' brightness 0.5 becomes 0.4, and Max keeps the value from going
                                ' negative.
                                Dim brightness As Single = controlDark.GetBrightness() * 0.8F
                                controlDark = XPItemColor.ColorFromHLS(controlDark.GetHue(), CType(System.Math.Max(brightness, 0.0F), Single), controlDark.GetSaturation())

                                appearance.ForeColor = controlDark
                            Case TabStyle.Flat
                                ' Flat-style unselected tabs use ControlDark, and any other tab
                                ' style uses ControlText.
                                appearance.ForeColor = SystemColors.ControlDark

                            Case Else
                                appearance.ForeColor = SystemColors.ControlText
                        End Select
                    Else
                        appearance.ForeColor = SystemColors.ControlText
                    End If
                End If

                requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
            End If

            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor) _
                AndAlso (requestedProps And AppearancePropFlags.BorderColor) = AppearancePropFlags.BorderColor Then
                ' The tab border comes from the style's table for Office2003 and VisualStudio2005,
                ' and is ControlDark otherwise.
                If isOffice2003 Then
                    appearance.BorderColor = MSColors.ToolBorder
                Else
                    If isVisualStudio2005 Then
                        appearance.BorderColor = VisualStudio2005ColorTable.Colors.DockManagerTabBorder
                    Else
                        appearance.BorderColor = SystemColors.ControlDark
                    End If
                End If

                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
            End If

            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor3DBase) _
                AndAlso (requestedProps And AppearancePropFlags.BorderColor3DBase) = AppearancePropFlags.BorderColor3DBase Then

                ' This checks whether BackColor is set, not whether it was requested. A BackColor
                ' from any merge or default is copied, and ControlLight is used only when none
                ' exists.
                If appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                    appearance.BorderColor3DBase = appearance.BackColor
                Else
                    appearance.BorderColor3DBase = SystemColors.ControlLight
                End If

                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor3DBase
            End If

            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) _
                AndAlso (requestedProps And AppearancePropFlags.TextHAlign) = AppearancePropFlags.TextHAlign Then

                ' Tab text is centred horizontally, while images default to left and middle.
                appearance.TextHAlign = HAlign.Center
                requestedProps = requestedProps And Not AppearancePropFlags.TextHAlign
            End If

            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) _
                AndAlso (requestedProps And AppearancePropFlags.TextVAlign) = AppearancePropFlags.TextVAlign Then

                appearance.TextVAlign = VAlign.Middle
                requestedProps = requestedProps And Not AppearancePropFlags.TextVAlign
            End If

            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.ImageHAlign) _
                AndAlso (requestedProps And AppearancePropFlags.ImageHAlign) = AppearancePropFlags.ImageHAlign Then

                appearance.ImageHAlign = HAlign.Left
                requestedProps = requestedProps And Not AppearancePropFlags.ImageHAlign
            End If

            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.ImageVAlign) _
                AndAlso (requestedProps And AppearancePropFlags.ImageVAlign) = AppearancePropFlags.ImageVAlign Then
                appearance.ImageVAlign = VAlign.Middle
                requestedProps = requestedProps And Not AppearancePropFlags.ImageVAlign
            End If

            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.ThemedElementAlpha) _
                AndAlso (requestedProps And AppearancePropFlags.ThemedElementAlpha) = AppearancePropFlags.ThemedElementAlpha Then

                ' Office2003 and VisualStudio2005 tabs set the themed element alpha to
                ' Transparent. Other styles leave it requested.
                If isOffice2003 OrElse isVisualStudio2005 Then
                    ' 12/18/06 
                    ' When we want the tab to appear themed we need to set the ThemedElementAlpha to 
                    ' Transparent. The constructor default will not reset its specified flag 
                    ' so you need to explicitly set it
                    '
                    appearance.ThemedElementAlpha = Infragistics.Win.Alpha.Transparent
                    requestedProps = requestedProps And Not AppearancePropFlags.ThemedElementAlpha
                End If
            End If

            ' Remaining requested properties get the shared defaults.
            ResolveRemainingDefaults(appearance, requestedProps)
        End Sub

        Friend Sub ResolveSlidingGroupAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            ' 10/13/06 Client Area Appearance
            If Me.pane Is Nothing OrElse Me.pane.Disposed Then
                ' A missing or disposed pane leaves the appearance unchanged.
                Return
            End If

            ' resolve for active state if the pane is currently active. otherwise resolve
            ' with not-active appearance
            Dim isActive As Boolean = Me.pane.IsActive
            ' The hot state is hot-tracking of the sliding-group area.
            Dim isHot As Boolean = Me.pane.IsHotTracking(HotTrackPaneArea.SlidingGroup)

            Dim tabInfo As TabManagerBase = Nothing
            If Me.pane IsNot Nothing AndAlso Me.pane.Manager IsNot Nothing Then
                tabInfo = Me.pane.Manager.GetOwningTabInfo(Me.pane)
            End If

            ' The sliding group counts as selected when it is the owning tab manager's
            ' SelectedTabItem.
            Dim isSelected As Boolean = tabInfo IsNot Nothing AndAlso tabInfo.SelectedTabItem Is Me.pane

            ResolveSlidingGroupAppearance(appearance, requestedProps, isActive, isHot, isSelected)
        End Sub

        Friend Sub ResolveSlidingGroupAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal isActive As Boolean, ByVal isHot As Boolean, ByVal isSelected As Boolean)
            Dim paneSettings As PaneSettings = If(Me.pane.HasSettings, Me.pane.Settings, Nothing)
            Dim parentDefaultSettings As PaneSettings = If(Me.pane.Parent IsNot Nothing AndAlso Me.pane.Parent.HasDefaultPaneSettings, _
                                                    Me.pane.Parent.DefaultPaneSettings, Nothing)
            Dim managerDefaultsettings As PaneSettings = If((Me.pane.Manager IsNot Nothing) AndAlso Me.pane.Manager.HasDefaultPaneSettings, Me.pane.Manager.DefaultPaneSettings, Nothing)

            ' Manager-level HotTracking off overrides the caller's isHot.
            If Me.pane.Manager IsNot Nothing AndAlso Me.pane.Manager.HotTracking = False Then
                isHot = False
            End If

            ' Merge order: hot, active, selected, SlidingGroupAppearance and then the general
            ' Appearance, each at pane, parent and manager level. There are no style-specific
            ' colors, so only alignment and the shared defaults follow.
            If isHot Then
                If paneSettings IsNot Nothing AndAlso paneSettings.HasHotTrackingSlidingGroupAppearance Then
                    paneSettings.HotTrackingSlidingGroupAppearance.MergeData(appearance, requestedProps)
                End If

                If parentDefaultSettings IsNot Nothing AndAlso parentDefaultSettings.HasHotTrackingSlidingGroupAppearance Then
                    parentDefaultSettings.HotTrackingSlidingGroupAppearance.MergeData(appearance, requestedProps)
                End If

                If managerDefaultSettings IsNot Nothing AndAlso managerDefaultSettings.HasHotTrackingSlidingGroupAppearance Then
                    managerDefaultSettings.HotTrackingSlidingGroupAppearance.MergeData(appearance, requestedProps)
                End If
            End If

            If isActive Then
                If paneSettings IsNot Nothing AndAlso paneSettings.HasActiveSlidingGroupAppearance Then
                    paneSettings.ActiveSlidingGroupAppearance.MergeData(appearance, requestedProps)
                End If

                If parentDefaultSettings IsNot Nothing AndAlso parentDefaultSettings.HasActiveSlidingGroupAppearance Then
                    parentDefaultSettings.ActiveSlidingGroupAppearance.MergeData(appearance, requestedProps)
                End If

                If managerDefaultSettings IsNot Nothing AndAlso managerDefaultSettings.HasActiveSlidingGroupAppearance Then
                    managerDefaultSettings.ActiveSlidingGroupAppearance.MergeData(appearance, requestedProps)
                End If
            End If

            If isSelected Then
                If paneSettings IsNot Nothing AndAlso paneSettings.HasSelectedSlidingGroupAppearance Then
                    paneSettings.SelectedSlidingGroupAppearance.MergeData(appearance, requestedProps)
                End If

                If parentDefaultSettings IsNot Nothing AndAlso parentDefaultSettings.HasSelectedSlidingGroupAppearance Then
                    parentDefaultSettings.SelectedSlidingGroupAppearance.MergeData(appearance, requestedProps)
                End If

                If managerDefaultSettings IsNot Nothing AndAlso managerDefaultSettings.HasSelectedSlidingGroupAppearance Then
                    managerDefaultSettings.SelectedSlidingGroupAppearance.MergeData(appearance, requestedProps)
                End If
            End If

            If paneSettings IsNot Nothing AndAlso paneSettings.HasSlidingGroupAppearance Then
                paneSettings.SlidingGroupAppearance.MergeData(appearance, requestedProps)
            End If

            If parentDefaultSettings IsNot Nothing AndAlso parentDefaultSettings.HasSlidingGroupAppearance Then
                parentDefaultSettings.SlidingGroupAppearance.MergeData(appearance, requestedProps)
            End If

            If managerDefaultSettings IsNot Nothing AndAlso managerDefaultSettings.HasSlidingGroupAppearance Then
                managerDefaultSettings.SlidingGroupAppearance.MergeData(appearance, requestedProps)
            End If

            If paneSettings IsNot Nothing AndAlso paneSettings.HasAppearance Then
                paneSettings.Appearance.MergeData(appearance, requestedProps)
            End If

            If parentDefaultSettings IsNot Nothing AndAlso parentDefaultSettings.HasAppearance Then
                parentDefaultSettings.Appearance.MergeData(appearance, requestedProps)
            End If

            If managerDefaultSettings IsNot Nothing AndAlso managerDefaultSettings.HasAppearance Then
                managerDefaultSettings.Appearance.MergeData(appearance, requestedProps)
            End If

            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) _
                AndAlso (requestedProps And AppearancePropFlags.TextHAlign) = AppearancePropFlags.TextHAlign Then

                ' Sliding-group text defaults to centred horizontally and vertically.
                appearance.TextHAlign = HAlign.Center
                requestedProps = requestedProps And Not AppearancePropFlags.TextHAlign
            End If

            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) _
                AndAlso (requestedProps And AppearancePropFlags.TextVAlign) = AppearancePropFlags.TextVAlign Then
                appearance.TextVAlign = VAlign.Middle
                requestedProps = requestedProps And Not AppearancePropFlags.TextVAlign
            End If

            ResolveRemainingDefaults(appearance, requestedProps)

        End Sub

        ''' <summary>
        ''' Applies a two-color gradient whose direction and color order follow where the tab sits.
        ''' Unpinned tabs follow the dock area's docked edge, and pinned tabs in a Left or Right
        ''' caption group follow that side. Any other case keeps GradientStyle.None with topColor
        ''' first.
        ''' </summary>
        Friend Sub AdjustAppearancePropertiesForTabOrientation(ByVal topColor As Color, ByVal bottomColor As Color, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Dim gradientStyle As GradientStyle = GradientStyle.None
            Dim backColor As Color = topColor
            Dim backColor2 As Color = bottomColor
            Dim paneLocation As DockedLocation = Me.pane.DockAreaPane.DockedLocation
            Dim groupLocation As Location = Me.pane.ParentGroupSettingsResolved.CaptionLocation
            Dim groupIsVertical As Boolean = groupLocation = Location.Left OrElse groupLocation = Location.Right

            ' Example: an unpinned tab on DockedRight gets Horizontal with bottomColor as
            ' BackColor and topColor as BackColor2, the mirror of DockedLeft. DockedBottom
            ' likewise mirrors DockedTop.
            If Me.pane.IsUnpinned Then
                Select Case paneLocation
                    Case DockedLocation.DockedLeft
                        gradientStyle = GradientStyle.Horizontal
                        backColor = topColor
                        backColor2 = bottomColor

                    Case DockedLocation.DockedRight
                        gradientStyle = GradientStyle.Horizontal
                        backColor = bottomColor
                        backColor2 = topColor

                    Case DockedLocation.DockedTop
                        gradientStyle = GradientStyle.Vertical
                        backColor = topColor
                        backColor2 = bottomColor

                    Case DockedLocation.DockedBottom
                        gradientStyle = GradientStyle.Vertical
                        backColor = bottomColor
                        backColor2 = topColor

                End Select

            ElseIf groupIsVertical Then
                ' For pinned vertical groups the order is reversed compared with the unpinned
                ' case: Left puts bottomColor first and Right puts topColor first.
                Select Case groupLocation
                    Case Location.Left
                        gradientStyle = GradientStyle.Horizontal
                        backColor = bottomColor
                        backColor2 = topColor

                    Case Location.Right
                        gradientStyle = GradientStyle.Horizontal
                        backColor = topColor
                        backColor2 = bottomColor

                End Select
            End If

            ' Each computed value is written only if it is requested and not already set, and its
            ' flag is then cleared.
            If (requestedProps And AppearancePropFlags.BackColor) = AppearancePropFlags.BackColor AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                appearance.BackColor = backColor
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If

            If (requestedProps And AppearancePropFlags.BackColor2) = AppearancePropFlags.BackColor2 AndAlso _
                                  Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor2) Then
                appearance.BackColor2 = backColor2
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor2
            End If

            If (requestedProps And AppearancePropFlags.BackGradientStyle) = AppearancePropFlags.BackGradientStyle AndAlso _
                                  Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle) Then
                appearance.BackGradientStyle = gradientStyle
                requestedProps = requestedProps And Not AppearancePropFlags.BackGradientStyle
            End If

        End Sub

        ''' <summary>
        ''' Fills a caption gradient with topColor first. The gradient is Horizontal only when the
        ''' dock area is docked and the parent group's caption is Left or Right, and Vertical
        ''' otherwise, including for every floating dock area.
        ''' </summary>
        Friend Sub AdjustAppearancePropertiesForCaptionLocation(ByVal topColor As Color, ByVal bottomColor As Color, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Dim gradientStyle As GradientStyle = GradientStyle.Vertical
            Dim backColor As Color = topColor
            Dim backColor2 As Color = bottomColor
            Dim paneLocation As DockedLocation = Me.pane.DockAreaPane.DockedLocation
            Dim groupLocation As Location = Me.pane.ParentGroupSettingsResolved.CaptionLocation
            Dim groupIsVertical As Boolean = groupLocation = Location.Left OrElse groupLocation = Location.Right

            If Me.pane.DockAreaPane.DockedState = DockedState.Docked Then
                If groupIsVertical Then
                    gradientStyle = GradientStyle.Horizontal
                Else
                    gradientStyle = GradientStyle.Vertical
                End If
            End If

            ' As with tab orientation, only requested, unset properties are written, and their
            ' flags are cleared.
            If (requestedProps And AppearancePropFlags.BackColor) = AppearancePropFlags.BackColor AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                appearance.BackColor = backColor
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If

            If (requestedProps And AppearancePropFlags.BackColor2) = AppearancePropFlags.BackColor2 AndAlso _
                                  Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor2) Then
                appearance.BackColor2 = backColor2
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor2
            End If

            If (requestedProps And AppearancePropFlags.BackGradientStyle) = AppearancePropFlags.BackGradientStyle AndAlso _
                                  Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle) Then
                appearance.BackGradientStyle = gradientStyle
                requestedProps = requestedProps And Not AppearancePropFlags.BackGradientStyle
            End If

        End Sub
    End Class

End Namespace
