' Creates, pools and tracks the controls the dock manager places for its host: unpinned tab areas,
' the autohide control, docking areas, dockable windows, floating windows and MDI child forms. It
' also decides which control pane counts as active. The Create methods first try to take a parked
' instance from an Unused pool. Failing that, they build one through the designer host or
' directly, then register it in a lazily created tracking list and set its owner.
' ManagedControlInitialized fills those pools and the tab area slots from controls reported to it,
' so reuse depends on it having run first. NotifyPossibleActivePaneChange picks the active pane
' from keyboard focus, or from designer selection at design time, fires deactivate and activate
' events and repaints the panes involved.
#Region "Imports"

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Security
Imports System.Security.Permissions
Imports System.Windows.Forms
Imports System.Collections

#End Region

Namespace Infragistics.Win.UltraWinDock
    Partial Public Class UltraDockManager
        Inherits UltraComponentControlManagerBase


#Region "Private Variables"

        ' The control that this dock manager will handle doing docking for.
        '

        ' Stores the active pane (only one pane a time can be the active pane, but that one pane
        ' may be grouped with other panes)
        '

        ' Array of unpinned tab area controls
        '

        ' Autohide control and docking areas: reference these through the AutoHideControl and WindowDockingAreas
        ' members
        '

        ' List of the docking areas in use.  This excludes the autohide control and unpinned
        ' tab areas, which don't house actual docked panes
        '

        ' The list of dockable windows that have been created.
        '

        ' The list of floating windows that have been created.
        '

        ' The list of MDI child forms used for floating MDI windows
        '

        ' Stores dockable windows that are not currently being used and can be reused when needed
        ' instead of creating a new DockableWindow instance
        '

        ' Store unoccupied window docking areas that can be reused instead of creating new
        ' instances
        '

        ' Store unoccupied floating windows
        '

        ' Indicates that the dock manager is being disposed
        '

        ' Keeps track of whether the host form is active or not.
        '

        ' Keeps track of the form hooked onto containing the host control
        '

        ' Recursion protection
        '

        ' Watches the parent chain of the host control
        '

        ' Keeps track of the hooked parent form of the host form
        '

#End Region

        ''' <summary>
        ''' Does nothing while a live autohide control exists, so repeated calls are cheap, and a
        ''' disposed one is replaced. CreateControl may give back Nothing or a control of another
        ''' type. In that case a plain AutoHideControl with the same name is built, so Owner and
        ''' reparenting onto the host always act on a real instance.
        ''' </summary>
        Private Sub CreateAutoHideControl()
            If Me.AutoHideControl IsNot Nothing AndAlso Not Me.AutoHideControl.IsDisposed Then
                Return
            End If
            Dim controlName As String = GetAutoHideControlName()
            _autoHideControl = TryCast(CreateControl(GetType(AutoHideControl), controlName), AutoHideControl)
            If _autoHideControl Is Nothing Then
                _autoHideControl = New AutoHideControl()
                _autoHideControl.Name = controlName
            End If
            _autoHideControl.Owner = Me
            ReparentControl(_autoHideControl, HostControl)
        End Sub

        ''' <summary>
        ''' Tab areas for all four sides are built only when none exist yet, so slots already filled
        ''' by ManagedControlInitialized are kept. The autohide control is requested every time
        ''' because CreateAutoHideControl does its own existence check.
        ''' </summary>
        Private Sub CreateManagedControls()
            If Not HasUnpinnedTabAreas Then
                CreateUnpinnedTabArea(DockedSide.Left)
                CreateUnpinnedTabArea(DockedSide.Right)
                CreateUnpinnedTabArea(DockedSide.Top)
                CreateUnpinnedTabArea(DockedSide.Bottom)
            End If
            CreateAutoHideControl()
        End Sub

        ''' <summary>
        ''' Returns a docking area ready for use and registered in WindowDockingAreas. inherited
        ''' selects a pooled area whose inherited-design state matches. alwaysCreateNew skips the
        ''' pool entirely.
        ''' </summary>
        Private Function CreateDockingArea(inherited As Boolean, alwaysCreateNew As Boolean) As WindowDockingArea
            Dim dockingArea As WindowDockingArea = Nothing
            ' GetControl removes and returns the first pooled area with a matching inherited
            ' state. If none matches, or the one found is being torn down, the call repeats with
            ' alwaysCreateNew True. That second pass always builds a fresh area and cannot recurse
            ' again.
            If Not alwaysCreateNew AndAlso UnusedWindowDockingAreas.Count > 0 Then
                dockingArea = TryCast(GetControl(UnusedWindowDockingAreas, inherited), WindowDockingArea)
                If dockingArea Is Nothing OrElse dockingArea.IsDisposed OrElse dockingArea.Disposing Then
                    Return CreateDockingArea(inherited, True)
                End If
            Else
                ' With a designer host the area is made through IDesignerHost.CreateComponent so
                ' it is sited in the design surface; otherwise it is constructed directly.
                Dim host As IDesignerHost = DesignerHost
                If host IsNot Nothing Then
                    dockingArea = TryCast(host.CreateComponent(GetType(WindowDockingArea)), WindowDockingArea)
                Else
                    dockingArea = New WindowDockingArea()
                End If
            End If
            ' Context menu, AllowDrop and host font are applied to reused and new areas alike, so
            ' a pooled area picks up the manager's current settings.
            InitializeContextMenu(dockingArea)
            If CanSetAllowDrop Then
                InitializeAllowDrop(dockingArea, AllowDrop)
            End If
            If HostControl IsNot Nothing Then
                dockingArea.Font = HostControl.Font
            End If
            ' Registration here is what GetControlFromName searches, and the list's count lowers
            ' the threshold used by InnerDockAreaBounds.
            WindowDockingAreas.Add(dockingArea)
            dockingArea.Owner = Me
            Return dockingArea
        End Function

        ''' <summary>
        ''' Builds the FloatingWindowContainerEx variant. CreateFloatingWindow calls this only while
        ''' unmanaged-code permission is asserted.
        ''' </summary>
        Private Function CreateUnmanagedFloatingWindowContainer() As FloatingWindowContainer
            Return New FloatingWindowContainerEx()
        End Function

        ''' <summary>
        ''' Reuses the most recently parked floating window first, since it takes and removes the
        ''' last entry of UnusedFloatingWindows. Otherwise it builds a new one.
        ''' </summary>
        Private Function CreateFloatingWindow() As FloatingWindowContainer
            Dim floatingWindow As FloatingWindowContainer = Nothing
            If UnusedFloatingWindows.Count > 0 Then
                Dim lastIndex As Integer = UnusedFloatingWindows.Count - 1
                floatingWindow = TryCast(UnusedFloatingWindows(lastIndex), FloatingWindowContainer)
                UnusedFloatingWindows.RemoveAt(lastIndex)
            Else
                ' A new window first asserts unmanaged-code permission and builds
                ' FloatingWindowContainerEx. If the assert or the construction throws, the assert
                ' is reverted and a plain FloatingWindowContainer is built, but only when the
                ' caller holds SafeTopLevelWindows. Without that permission the method returns
                ' Nothing without registering anything, so callers must expect Nothing.
                Dim unmanagedPermission As New SecurityPermission(SecurityPermissionFlag.UnmanagedCode)
                Try
                    unmanagedPermission.Assert()
                    floatingWindow = CreateUnmanagedFloatingWindowContainer()
                Catch
                    CodeAccessPermission.RevertAssert()
                    Dim windowPermission As New UIPermission(UIPermissionWindow.SafeTopLevelWindows)
                    Try
                        windowPermission.Assert()
                        windowPermission.Demand()
                    Catch
                        Return Nothing
                    End Try
                    floatingWindow = New FloatingWindowContainer()
                End Try
            End If
            ' Reused windows pass through here too, so they also receive the current AllowDrop
            ' setting before being tracked in FloatingWindows.
            If CanSetAllowDrop Then
                InitializeAllowDrop(floatingWindow, AllowDrop)
            End If
            FloatingWindows.Add(floatingWindow)
            Return floatingWindow
        End Function

        ''' <summary>
        ''' Follows the same pooling rules as CreateDockingArea. A pooled window with a matching
        ''' inherited state is taken, and a missing or dying one forces a second pass with
        ''' alwaysCreateNew True that always constructs a new window.
        ''' </summary>
        Private Function CreateDockableWindow(inherited As Boolean, alwaysCreateNew As Boolean) As DockableWindow
            Dim window As DockableWindow = Nothing
            If Not alwaysCreateNew AndAlso UnusedDockableWindows.Count > 0 Then
                window = TryCast(GetControl(UnusedDockableWindows, inherited), DockableWindow)
                If window Is Nothing OrElse window.IsDisposed OrElse window.Disposing Then
                    Return CreateDockableWindow(inherited, True)
                End If
            Else
                Dim host As IDesignerHost = DesignerHost
                If host IsNot Nothing Then
                    window = TryCast(host.CreateComponent(GetType(DockableWindow)), DockableWindow)
                Else
                    window = New DockableWindow()
                End If
            End If
            InitializeContextMenu(window)
            If CanSetAllowDrop Then
                InitializeAllowDrop(window, AllowDrop)
            End If
            DockableWindows.Add(window)
            window.Owner = Me
            ' At run time the window shares the host's BindingContext, so data-bound controls
            ' placed in the pane bind through the same context as controls on the host. In design
            ' mode the window keeps its own.
            If HostControl IsNot Nothing AndAlso Not IsDesignMode Then
                window.BindingContext = HostControl.BindingContext
            End If
            Return window
        End Function

        ''' <summary>
        ''' Gives the pane a live DockableWindow and places it in dockingArea with the pane's
        ''' control inside it.
        ''' </summary>
        Private Sub CreatePaneContainer(pane As DockableControlPane, dockingArea As WindowDockingArea)
            Dim container As DockableWindow = pane.Container
            ' A missing or disposed container is replaced with one from CreateDockableWindow and
            ' linked both ways, pane to window and window to pane.
            If container Is Nothing OrElse container.Disposing OrElse container.IsDisposed Then
                container = CreateDockableWindow(IsInheritedPane(pane), False)
                container.ControlPane = pane
                pane.Container = container
            ElseIf UnusedDockableWindows.Contains(container) Then
                UnusedDockableWindows.Remove(container)
            End If
            ' Dock is cleared so the docking area, not WinForms docking, positions the window. It
            ' is shown only when both the manager and the pane are visible.
            container.Enabled = Enabled
            container.Dock = DockStyle.None
            container.Visible = Visible AndAlso pane.IsVisible
            ' The container goes into the docking area before the control goes into the container,
            ' so the control ends up inside the area's control tree.
            ReparentControl(pane.Container, dockingArea)
            ReparentControl(pane.Control, pane.Container)
        End Sub

        ''' <summary>
        ''' Builds the MdiChildForm variant. CreateMdiChildForm calls this only while unmanaged-code
        ''' permission is asserted.
        ''' </summary>
        Private Function CreateUnmanagedMdiChildForm(pane As DockableControlPane) As MdiChildFormBase
            Return New MdiChildForm(pane, Me)
        End Function

        ''' <summary>
        ''' MDI child forms are never pooled; each call builds a new form. It uses the same
        ''' permission fallback as CreateFloatingWindow. It returns Nothing, unregistered, when
        ''' neither unmanaged-code nor SafeTopLevelWindows permission is available.
        ''' </summary>
        Private Function CreateMdiChildForm(pane As DockableControlPane) As MdiChildFormBase
            Dim childForm As MdiChildFormBase = Nothing
            Dim unmanagedPermission As New SecurityPermission(SecurityPermissionFlag.UnmanagedCode)
            Try
                unmanagedPermission.Assert()
                childForm = CreateUnmanagedMdiChildForm(pane)
            Catch
                CodeAccessPermission.RevertAssert()
                Dim windowPermission As New UIPermission(UIPermissionWindow.SafeTopLevelWindows)
                Try
                    windowPermission.Assert()
                    windowPermission.Demand()
                Catch
                    Return Nothing
                End Try
                childForm = New MdiChildFormBase(pane, Me)
            End Try
            InitializeContextMenu(childForm)
            If CanSetAllowDrop Then
                InitializeAllowDrop(childForm, AllowDrop)
            End If
            MdiChildForms.Add(childForm)
            Return childForm
        End Function

        ''' <summary>
        ''' OnHostParentChainChanged checks this flag so it does no re-hooking while the manager is
        ''' being torn down.
        ''' </summary>
        Friend ReadOnly Property IsDisposing As Boolean
            Get
                Return _isDisposing
            End Get
        End Property

        ''' <summary>
        ''' Sorts an initialized control into the manager's pools or slots. An unpinned tab area
        ''' with Dock None is kept as a spare. Any other tab area fills the slot for its docked
        ''' side, replacing whatever was there.
        ''' </summary>
        Protected Overrides Sub ManagedControlInitialized(control As System.Windows.Forms.Control)
            If control Is Nothing Then
                Return
            End If
            If TypeOf control Is UnpinnedTabArea Then
                If control.Dock = DockStyle.None Then
                    UnusedUnpinnedTabAreas.Add(control)
                    Return
                End If
                SetTabArea(CType(control, UnpinnedTabArea))
                Return
            End If
            If TypeOf control Is WindowDockingArea Then
                ' A control already tracked as in use or parked is ignored, so reporting it twice
                ' cannot put it in a pool twice. Parked docking areas are undocked.
                If WindowDockingAreas.Contains(control) OrElse UnusedWindowDockingAreas.Contains(control) Then
                    Return
                End If
                UnusedWindowDockingAreas.Add(control)
                control.Dock = DockStyle.None
                Return
            End If
            ' Unknown dockable windows become pool entries that CreateDockableWindow and
            ' CreatePaneContainer can reuse.
            If TypeOf control Is DockableWindow Then
                If DockableWindows.Contains(control) OrElse UnusedDockableWindows.Contains(control) Then
                    Return
                End If
                UnusedDockableWindows.Add(control)
                Return
            End If
            ' An autohide control is adopted directly, and CreateAutoHideControl then leaves it in
            ' place while it is alive.
            If TypeOf control Is AutoHideControl Then
                _autoHideControl = CType(control, AutoHideControl)
            End If
        End Sub

        Private Sub InitializeControlPanesCollection()
            FindPaneWithCriteria(ControlPanes, New UltraDockManager.DoesPaneMeetCriteria(AddressOf DoesControlPaneExist))
        End Sub

        Private Sub InitializeUnpinnedTabAreas()
            ' Indexes 0 to 3 cover the four tabAreas slots that GetTabArea addresses by DockedSide
            ' value. Each slot follows the manager's Enabled state and the visibility rule in
            ' IsUnpinnedTabAreaVisible.
            For i As Integer = 0 To 3
                Dim tabArea As UnpinnedTabArea = tabAreas(i)
                tabArea.Enabled = Enabled
                tabArea.Visible = IsUnpinnedTabAreaVisible(tabArea)
            Next
        End Sub

        ''' <summary>
        ''' An explicit ShowUnpinnedTabAreas of False always hides the area. Otherwise the manager
        ''' must be visible and either the resolved setting is True or the area holds tab groups.
        ''' For example, with a non-False setting that resolves to something other than True, an
        ''' area with 0 tab groups is hidden and one with 2 is shown.
        ''' </summary>
        Friend Function IsUnpinnedTabAreaVisible(tabArea As UnpinnedTabArea) As Boolean
            If tabArea Is Nothing Then
                Return False
            End If
            If ShowUnpinnedTabAreas = DefaultableBoolean.False Then
                Return False
            End If
            Return Visible AndAlso (ShowUnpinnedTabAreasResolved = DefaultableBoolean.True OrElse tabArea.TabGroups.Count > 0)
        End Function

        ''' <summary>
        ''' Converts the pane's dock area location to a DockStyle and returns the tab area docked on
        ''' that side. It returns Nothing when no slot has that Dock value.
        ''' </summary>
        Friend Function GetUnpinnedAreaForPane(pane As DockableControlPane) As UnpinnedTabArea
            Dim paneDock As DockStyle = DockAreaPane.DockedLocationToDockStyle(pane.DockAreaPane.DockedLocation)
            For Each tabArea As UnpinnedTabArea In UnpinnedTabAreas
                If tabArea.Dock = paneDock Then
                    Return tabArea
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Reapplies IsUnpinnedTabAreaVisible to every filled slot and skips empty ones.
        ''' </summary>
        Private Sub ResetUnpinnedTabAreaVisibility()
            For Each tabArea As UnpinnedTabArea In UnpinnedTabAreas
                If tabArea IsNot Nothing Then
                    tabArea.Visible = IsUnpinnedTabAreaVisible(tabArea)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Minimization is checked on the hooked host form and on its hooked parent form. If either
        ''' is minimized, every floating window is hidden.
        ''' </summary>
        Private Sub ResetFloatingWindowVisibility(show As Boolean)
            Dim isMinimized As Boolean = False
            If hookedHostControlForm IsNot Nothing AndAlso hookedHostControlForm.WindowState = FormWindowState.Minimized Then
                isMinimized = True
            ElseIf hookedHostFormParent IsNot Nothing AndAlso hookedHostFormParent.WindowState = FormWindowState.Minimized Then
                isMinimized = True
            End If
            For Each floatingWindow As FloatingWindowContainer In FloatingWindows
                ' A window is hidden when show is False, when it holds no dock area pane, when a
                ' form is minimized or when its pane is not visible. Otherwise it needs the
                ' manager visible and ShowFloatingWindows on, plus, at design time,
                ' HideFloatingWindowsAtDesignTime off.
                If Not show OrElse floatingWindow.DockAreaPane Is Nothing OrElse isMinimized OrElse Not floatingWindow.DockAreaPane.IsVisible Then
                    floatingWindow.Visible = False
                ElseIf IsDesignMode Then
                    floatingWindow.Visible = show AndAlso Visible AndAlso ShowFloatingWindows AndAlso Not HideFloatingWindowsAtDesignTime
                Else
                    floatingWindow.Visible = show AndAlso Visible AndAlso ShowFloatingWindows
                End If
            Next
        End Sub

        ''' <summary>
        ''' Starts from the host's display rectangle and removes the bounds of each visible child
        ''' whose priority level is at least lowestDockAreaValue. Each removal follows the child's
        ''' dock side. Example: display 0,0,500,400 with a 100 wide left child and a 30 high top
        ''' child counted gives X 100, Y 30, width 400, height 370. Right and bottom children shrink
        ''' only the size.
        ''' </summary>
        Friend Function ContainingRect(lowestDockAreaValue As Integer) As Rectangle
            Dim host As System.Windows.Forms.Control = HostControl
            If host Is Nothing Then
                Return Rectangle.Empty
            End If
            Dim rect As Rectangle = host.DisplayRectangle
            For i As Integer = 0 To host.Controls.Count - 1
                Dim child As System.Windows.Forms.Control = host.Controls(i)
                If child.Visible Then
                    Dim priority As Integer = DockingAreaManager.GetPriorityLevel(child)
                    If priority >= lowestDockAreaValue Then
                        Dim childBounds As Rectangle = child.Bounds
                        Select Case child.Dock
                            Case DockStyle.Left
                                rect.Width -= childBounds.Width
                                rect.X += childBounds.Width
                            Case DockStyle.Right
                                rect.Width -= childBounds.Width
                            Case DockStyle.Top
                                rect.Height -= childBounds.Height
                                rect.Y += childBounds.Height
                            Case DockStyle.Bottom
                                rect.Height -= childBounds.Height
                        End Select
                    End If
                End If
            Next
            Return rect
        End Function

        ''' <summary>
        ''' Counts only children whose priority is above the vertical unpinned tab area level, since
        ''' the threshold is that level plus one.
        ''' </summary>
        Friend ReadOnly Property OuterUnpinnedTabAreaBounds As Rectangle
            Get
                Return ContainingRect(DockingAreaManager.PRIORITY_LEVEL_UNPINNED_TAB_AREA_VERTICAL + 1)
            End Get
        End Property

        ''' <summary>
        ''' Counts children down to one level below the horizontal unpinned tab area level.
        ''' </summary>
        Friend ReadOnly Property InnerUnpinnedTabAreaBounds As Rectangle
            Get
                Return ContainingRect(DockingAreaManager.PRIORITY_LEVEL_UNPINNED_TAB_AREA_HORIZONTAL - 1)
            End Get
        End Property

        ''' <summary>
        ''' Lowers the threshold by one for each registered docking area, so more priority levels
        ''' are subtracted as docking areas are added.
        ''' </summary>
        Friend ReadOnly Property InnerDockAreaBounds As Rectangle
            Get
                Return ContainingRect(DockingAreaManager.PRIORITY_LEVEL_DOCKED_WINDOW - WindowDockingAreas.Count)
            End Get
        End Property

        ''' <summary>
        ''' Unlike ContainingRect, every visible docked child counts regardless of priority. Each
        ''' side takes the innermost edge: the largest Right of left-docked children, the smallest
        ''' Left of right-docked children, and likewise for top and bottom.
        ''' </summary>
        Friend ReadOnly Property InnerDockedControlsBounds As Rectangle
            Get
                If HostControl Is Nothing Then
                    Return Rectangle.Empty
                End If
                Dim host As System.Windows.Forms.ContainerControl = HostControl
                Dim displayRect As Rectangle = host.DisplayRectangle
                ' -1 marks a side with no docked child. Such a side falls back to the display
                ' rectangle's edge. For example, left children ending at 100 and 150 with nothing
                ' docked right give left 150 and right equal to displayRect.Right.
                Dim unset As Integer = -1
                Dim leftEdge, rightEdge, topEdge As Integer
                Dim bottomEdge As Integer = unset
                topEdge = unset
                rightEdge = unset
                leftEdge = unset
                For Each child As System.Windows.Forms.Control In host.Controls
                    If child.Visible Then
                        Select Case child.Dock
                            Case DockStyle.Left
                                If leftEdge = -1 OrElse child.Right > leftEdge Then
                                    leftEdge = child.Right
                                End If
                            Case DockStyle.Right
                                If rightEdge = -1 OrElse child.Left < rightEdge Then
                                    rightEdge = child.Left
                                End If
                            Case DockStyle.Top
                                If topEdge = -1 OrElse child.Bottom > topEdge Then
                                    topEdge = child.Bottom
                                End If
                            Case DockStyle.Bottom
                                If bottomEdge = -1 OrElse child.Top < bottomEdge Then
                                    bottomEdge = child.Top
                                End If
                        End Select
                    End If
                Next
                If leftEdge = -1 Then
                    leftEdge = displayRect.Left
                End If
                If rightEdge = -1 Then
                    rightEdge = displayRect.Right
                End If
                If topEdge = -1 Then
                    topEdge = displayRect.Top
                End If
                If bottomEdge = -1 Then
                    bottomEdge = displayRect.Bottom
                End If
                Dim result As Rectangle = Rectangle.FromLTRB(leftEdge, topEdge, rightEdge, bottomEdge)
                Return result
            End Get
        End Property

        ''' <summary>
        ''' The slot index is the integer value of side, the same mapping SetTabArea uses when
        ''' storing.
        ''' </summary>
        Friend Function GetTabArea(side As DockedSide) As UnpinnedTabArea
            Return tabAreas(CInt(side))
        End Function

        ''' <summary>
        ''' A Dock value other than the four sides maps to Left through DockStyleToDockedSide, so
        ''' such an area overwrites the left slot.
        ''' </summary>
        Private Sub SetTabArea(tabArea As UnpinnedTabArea)
            Dim side As DockedSide = DockStyleToDockedSide(tabArea.Dock)
            Dim index As Integer = CInt(side)
            tabAreas(index) = tabArea
        End Sub

        Friend ReadOnly Property AutoHideControl As AutoHideControl
            Get
                Return _autoHideControl
            End Get
        End Property

        ''' <summary>
        ''' This and the following lists are created on first access, so they are never Nothing. The
        ''' numbers passed are only initial capacities.
        ''' </summary>
        Friend ReadOnly Property WindowDockingAreas As ArrayList
            Get
                If _windowDockingAreas Is Nothing Then
                    _windowDockingAreas = New ArrayList(4)
                End If
                Return _windowDockingAreas
            End Get
        End Property

        Friend ReadOnly Property DockableWindows As ArrayList
            Get
                If _dockableWindows Is Nothing Then
                    _dockableWindows = New ArrayList(5)
                End If
                Return _dockableWindows
            End Get
        End Property

        Friend ReadOnly Property FloatingWindows As ArrayList
            Get
                If _floatingWindows Is Nothing Then
                    _floatingWindows = New ArrayList(5)
                End If
                Return _floatingWindows
            End Get
        End Property

        Friend ReadOnly Property MdiChildForms As ArrayList
            Get
                If _mdiChildForms Is Nothing Then
                    _mdiChildForms = New ArrayList(5)
                End If
                Return _mdiChildForms
            End Get
        End Property

        ''' <summary>
        ''' Returns the slot array itself, so writes through it change the manager's slots.
        ''' </summary>
        Friend ReadOnly Property UnpinnedTabAreas As UnpinnedTabArea()
            Get
                Return tabAreas
            End Get
        End Property

        Friend ReadOnly Property UnusedDockableWindows As ArrayList
            Get
                If _unusedDockableWindows Is Nothing Then
                    _unusedDockableWindows = New ArrayList(3)
                End If
                Return _unusedDockableWindows
            End Get
        End Property

        Friend ReadOnly Property UnusedWindowDockingAreas As ArrayList
            Get
                If _unusedWindowDockingAreas Is Nothing Then
                    _unusedWindowDockingAreas = New ArrayList(3)
                End If
                Return _unusedWindowDockingAreas
            End Get
        End Property

        Friend ReadOnly Property UnusedFloatingWindows As ArrayList
            Get
                If _unusedFloatingWindows Is Nothing Then
                    _unusedFloatingWindows = New ArrayList(3)
                End If
                Return _unusedFloatingWindows
            End Get
        End Property

        Friend ReadOnly Property UnusedUnpinnedTabAreas As ArrayList
            Get
                If uninitializedTabAreas Is Nothing Then
                    uninitializedTabAreas = New ArrayList(4)
                End If
                Return uninitializedTabAreas
            End Get
        End Property

        ''' <summary>
        ''' Removes and returns the first control whose inherited-design state equals inherited. The
        ''' list is changed inside For Each, but the loop is always left right after the change. A
        ''' control found to be disposed or disposing is dropped and the search restarts on the
        ''' shortened list. The method returns Nothing when nothing matches.
        ''' </summary>
        Private Function GetControl(list As IList, inherited As Boolean) As System.Windows.Forms.Control
            For Each item As System.Windows.Forms.Control In list
                If IsInheritedDesignComponent(item) = inherited Then
                    list.Remove(item)
                    If item.IsDisposed OrElse item.Disposing Then
                        Return GetControl(list, inherited)
                    End If
                    Return item
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' When allowInternal is False, a match that is one of the manager's own infrastructure
        ''' controls gives Nothing rather than continuing the search. Only user controls can be
        ''' returned that way.
        ''' </summary>
        Friend Function GetControlFromName(name As String, allowInternal As Boolean) As System.Windows.Forms.Control
            Dim found As System.Windows.Forms.Control = GetControlFromName(name)
            If allowInternal OrElse found Is Nothing Then
                Return found
            End If
            If TypeOf found Is WindowDockingArea OrElse TypeOf found Is FloatingWindowContainer OrElse TypeOf found Is AutoHideControl OrElse TypeOf found Is DockableWindow OrElse TypeOf found Is UnpinnedTabArea Then
                Return Nothing
            End If
            Return found
        End Function

        ''' <summary>
        ''' Searches the host tree first, then each floating window, then each docking area, then
        ''' the autohide control. The first match wins. It returns Nothing while no host is set.
        ''' </summary>
        Private Function GetControlFromName(name As String) As System.Windows.Forms.Control
            If _hostControl Is Nothing Then
                Return Nothing
            End If
            Dim found As System.Windows.Forms.Control = FindControlWithName(_hostControl, name)
            If found IsNot Nothing Then
                Return found
            End If
            For Each floatingWindow As FloatingWindowContainer In FloatingWindows
                found = FindControlWithName(floatingWindow, name)
                If found IsNot Nothing Then
                    Return found
                End If
            Next
            For Each dockingArea As WindowDockingArea In WindowDockingAreas
                found = FindControlWithName(dockingArea, name)
                If found IsNot Nothing Then
                    Return found
                End If
            Next
            Return FindControlWithName(Me.AutoHideControl, name)
        End Function

        ''' <summary>
        ''' Depth-first search that matches either the control's Name or its design-time Site name,
        ''' using an ordinal, case-sensitive comparison. A disposing control is skipped together
        ''' with its whole subtree.
        ''' </summary>
        Private Function FindControlWithName(control As System.Windows.Forms.Control, name As String) As System.Windows.Forms.Control
            If control Is Nothing OrElse control.Disposing Then
                Return Nothing
            End If
            If String.Equals(control.Name, name) Then
                Return control
            End If
            If control.Site IsNot Nothing AndAlso String.Equals(control.Site.Name, name) Then
                Return control
            End If
            Dim found As System.Windows.Forms.Control
            For Each child As System.Windows.Forms.Control In control.Controls
                found = FindControlWithName(child, name)
                If found IsNot Nothing Then
                    Return found
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Any value outside the four sides maps to DockStyle.None.
        ''' </summary>
        Friend Shared Function DockedSideToDockStyle(side As DockedSide) As DockStyle
            Select Case side
                Case DockedSide.Left
                    Return DockStyle.Left
                Case DockedSide.Right
                    Return DockStyle.Right
                Case DockedSide.Top
                    Return DockStyle.Top
                Case DockedSide.Bottom
                    Return DockStyle.Bottom
                Case Else
                    Return DockStyle.None
            End Select
        End Function

        ''' <summary>
        ''' Values other than the four sides, such as Fill or None, map to Left rather than failing.
        ''' </summary>
        Friend Shared Function DockStyleToDockedSide(dock As DockStyle) As DockedSide
            Select Case dock
                Case DockStyle.Left
                    Return DockedSide.Left
                Case DockStyle.Right
                    Return DockedSide.Right
                Case DockStyle.Top
                    Return DockedSide.Top
                Case DockStyle.Bottom
                    Return DockedSide.Bottom
                Case Else
                    Return DockedSide.Left
            End Select
        End Function

        ''' <summary>
        ''' Setting the cursor to its own position leaves it where it is. The AllWindows assert lets
        ''' this run under partial trust, and a SecurityException is swallowed so callers continue
        ''' either way.
        ''' </summary>
        Friend Shared Sub ResetCursorPosition()
            Try
                Dim permission As New UIPermission(UIPermissionWindow.AllWindows)
                permission.Assert()
                Cursor.Position = Cursor.Position
            Catch ex As SecurityException
            End Try
        End Sub

        ''' <summary>
        ''' Controls that cannot take focus are ignored. As in ResetCursorPosition, a
        ''' SecurityException from the assert or the focus call is swallowed.
        ''' </summary>
        Friend Shared Sub Focus(control As System.Windows.Forms.Control)
            If control Is Nothing OrElse Not control.CanFocus Then
                Return
            End If
            Try
                Dim permission As New UIPermission(UIPermissionWindow.AllWindows)
                permission.Assert()
                control.Focus()
            Catch ex As SecurityException
            End Try
        End Sub

        ''' <summary>
        ''' Designer activation shows floating windows again, subject to the rules in
        ''' ResetFloatingWindowVisibility, and deactivation hides them all.
        ''' </summary>
        Friend Sub DesignerActivated()
            ResetFloatingWindowVisibility(True)
        End Sub

        Friend Sub DesignerDeactivated()
            ResetFloatingWindowVisibility(False)
        End Sub

        ''' <summary>
        ''' Besides answering, this clears _activePane when the stored pane no longer verifies as
        ''' active and repaints it, so a stale active pane does not stay highlighted.
        ''' </summary>
        Friend Function IsActivePane(pane As DockableControlPane) As Boolean
            Dim isActive As Boolean = VerifyActivePane(pane)
            If pane Is _activePane AndAlso Not isActive Then
                _activePane = Nothing
                InvalidatePaneAndAncestors(pane)
            End If
            Return isActive
        End Function

        ''' <summary>
        ''' Checks run in order and the first decisive one wins. While initializing, no pane is
        ''' active. During a drag or pending drag, the drag, source and previously active panes
        ''' count as active.
        ''' </summary>
        Private Function VerifyActivePane(pane As DockableControlPane) As Boolean
            If IsInitializing Then
                Return False
            End If
            If Me.DragManager.IsDragging OrElse Me.DragManager.IsDragPending Then
                If Me.DragManager.DragPane Is pane Then
                    Return True
                End If
                If Me.DragManager.SourcePane Is pane Then
                    Return True
                End If
                If Me.DragManager.PreviousActivePane Is pane Then
                    Return True
                End If
            End If
            ' At design time, activity follows the designer's selection instead of keyboard focus.
            If IsDesignMode Then
                Return ContainsDesignTimeSelectedControl(pane)
            End If
            ' While a group pane is the drag pane, the current active pane keeps its state. Any
            ' other active drag makes every remaining pane inactive.
            If TypeOf Me.DragManager.DragPane Is DockableGroupPane Then
                Return pane Is _activePane
            End If
            If Me.DragManager.IsDragging AndAlso Me.DragManager.DragPane IsNot Nothing Then
                Return False
            End If
            If pane.Container Is Nothing OrElse pane.Control Is Nothing Then
                Return False
            End If
            Dim paneForm As System.Windows.Forms.Form = Nothing
            Dim permission As UIPermission
            ' When the pane's control is itself a form, its parent form is used instead. Any
            ' failure here leaves paneForm as Nothing, which makes the pane inactive below.
            Try
                permission = New UIPermission(UIPermissionWindow.AllWindows)
                permission.Assert()
                paneForm = pane.Control.FindForm()
                If paneForm IsNot Nothing AndAlso paneForm Is pane.Control Then
                    paneForm = paneForm.ParentForm
                End If
            Catch
            End Try
            If paneForm Is Nothing OrElse Not paneForm.ContainsFocus Then
                Return False
            End If
            Dim mdiParentForm As System.Windows.Forms.Form
            ' An MDI child form counts only when its MDI parent is the application's active form
            ' and the child is that parent's active MDI child. Any other form must itself be the
            ' active form.
            If paneForm.IsMdiChild Then
                mdiParentForm = paneForm.MdiParent
                If mdiParentForm IsNot System.Windows.Forms.Form.ActiveForm OrElse mdiParentForm.ActiveMdiChild IsNot paneForm Then
                    Return False
                End If
            ElseIf paneForm IsNot System.Windows.Forms.Form.ActiveForm Then
                Return False
            End If
            Dim activeCtl As System.Windows.Forms.Control = paneForm.ActiveControl
            Dim current As System.Windows.Forms.Control = activeCtl
            ' First walks up from the form's ActiveControl through its parents, looking for the
            ' pane's container or a control inside it.
            Do While current IsNot Nothing
                If pane.Container Is current OrElse pane.Container.Contains(current) Then
                    Return True
                End If
                current = current.Parent
            Loop
            ' Then walks down through nested IContainerControl.ActiveControl links, looking again
            ' for the container or a control within it. It stops at the first control that is not
            ' a container control.
            Do While activeCtl IsNot Nothing
                If activeCtl Is pane.Container Then
                    Return True
                End If
                If pane.Container.Contains(activeCtl) Then
                    Return True
                End If
                If Not TypeOf activeCtl Is IContainerControl Then
                    Return False
                End If
                activeCtl = CType(activeCtl, IContainerControl).ActiveControl
            Loop
            Return False
        End Function

        ''' <summary>
        ''' True when any selected design-time component is a control equal to or inside the pane's
        ''' container. It is False outside design mode, without a container or without a selection
        ''' service.
        ''' </summary>
        Private Function ContainsDesignTimeSelectedControl(pane As DockableControlPane) As Boolean
            If Not IsDesignMode OrElse pane.Container Is Nothing Then
                Return False
            End If
            Dim selectionService As ISelectionService = TryCast(GetService(GetType(ISelectionService)), ISelectionService)
            If selectionService Is Nothing Then
                Return False
            End If
            Dim selected As ICollection = selectionService.GetSelectedComponents()
            If selected Is Nothing Then
                Return False
            End If
            Dim selectedControl As System.Windows.Forms.Control
            For Each item As Object In selected
                selectedControl = TryCast(item, System.Windows.Forms.Control)
                If selectedControl IsNot Nothing Then
                    If pane.Container.Contains(selectedControl) OrElse pane.Container Is selectedControl Then
                        Return True
                    End If
                End If
            Next
            Return False
        End Function

        Friend Sub DesignTimeSelectionChanged()
            NotifyPossibleActivePaneChange()
        End Sub

        ''' <summary>
        ''' Repaints the pane's own UI element and every UI element of its dock area's container.
        ''' When that container's parent is a floating window, the window is invalidated as well.
        ''' The autohide control is invalidated in all cases.
        ''' </summary>
        Private Sub InvalidatePaneAndAncestors(pane As DockablePaneBase)
            If pane Is Nothing Then
                Return
            End If
            Dim element As UIElement = GetPaneUIElement(pane, False)
            If element IsNot Nothing Then
                element.Invalidate()
            End If
            Dim dockArea As DockAreaPane = pane.DockAreaPane
            If dockArea IsNot Nothing AndAlso dockArea.Container IsNot Nothing Then
                Dim parentControl As System.Windows.Forms.Control = GetParent(dockArea.Container)
                If TypeOf parentControl Is FloatingWindowContainer Then
                    parentControl.Invalidate()
                End If
                InvalidateUIElements(dockArea.Container, True, True, True)
            End If
            InvalidateAutoHideControl(True, False)
        End Sub

        ''' <summary>
        ''' At design time this only repaints pane controls and leaves _activePane alone. At run
        ''' time, the isCheckingActivePane flag turns a nested call, such as one triggered from an
        ''' event handler, into a no-op until the outer call finishes.
        ''' </summary>
        Friend Sub NotifyPossibleActivePaneChange()
            If IsDesignMode Then
                InvalidatePaneControls(False, False, True)
                Return
            End If
            If isCheckingActivePane Then
                Return
            End If
            isCheckingActivePane = True
            Try
                ' If the stored pane is still active, the method returns early and fires no
                ' events; the Finally still clears the guard. Otherwise PaneDeactivate fires for
                ' it and it is repainted before a new active pane is searched for.
                If _activePane IsNot Nothing Then
                    Dim previousPane As DockableControlPane = _activePane
                    If previousPane.IsActive Then
                        Return
                    End If
                    Dim deactivateArgs As New ControlPaneEventArgs(previousPane)
                    FireEvent(DockManagerEventIds.PaneDeactivate, deactivateArgs)
                    InvalidatePaneAndAncestors(previousPane)
                    _activePane = Nothing
                End If
                ' The first pane in the search that reports IsActive becomes the new active pane,
                ' and it may be Nothing.
                _activePane = TryCast(FindPaneWithCriteria(Nothing, New UltraDockManager.DoesPaneMeetCriteria(AddressOf IsControlPaneActive)), DockableControlPane)
                If _activePane IsNot Nothing Then
                    Dim paneBase As DockablePaneBase
                    Dim style As ChildPaneStyle
                    paneBase = _activePane
                    ' Walks up the parent chain and marks each tab-group or sliding-group pane as
                    ' the selected tab. The new active pane is brought to the front of every group
                    ' that holds it before it is repainted and PaneActivate fires.
                    Do While paneBase IsNot Nothing
                        style = paneBase.PaneStyle
                        If style = ChildPaneStyle.TabGroup OrElse style = ChildPaneStyle.SlidingGroup Then
                            paneBase.IsSelectedTab = True
                        End If
                        paneBase = paneBase.Parent
                    Loop
                    InvalidatePaneAndAncestors(_activePane)
                    Dim activateArgs As New ControlPaneEventArgs(_activePane)
                    FireEvent(DockManagerEventIds.PaneActivate, activateArgs)
                End If
            Finally
                isCheckingActivePane = False
            End Try
        End Sub

        ''' <summary>
        ''' Predicate for FindPaneWithCriteria that ignores criteria. It accepts only control panes
        ''' that report themselves active.
        ''' </summary>
        Private Function IsControlPaneActive(pane As DockablePaneBase, criteria As Object) As Boolean
            Return TypeOf pane Is DockableControlPane AndAlso CType(pane, DockableControlPane).IsActive
        End Function

        ''' <summary>
        ''' Records whether the host's form currently contains focus. Any failure, including having
        ''' no host control yet, leaves the flag False.
        ''' </summary>
        Private Sub InitializeHostFormActivationState()
            Try
                Dim permission As New UIPermission(UIPermissionWindow.AllWindows)
                permission.Assert()
                Dim hostForm As System.Windows.Forms.Form = HostControl.FindForm()
                isHostFormActive = hostForm IsNot Nothing AndAlso hostForm.ContainsFocus
            Catch
                isHostFormActive = False
            End Try
        End Sub

        ''' <summary>
        ''' Created on first use, and the ParentChainChanged handler is attached at that moment
        ''' only, so repeated reads do not attach it again.
        ''' </summary>
        Private ReadOnly Property ParentManager As ControlParentManager
            Get
                If _parentManager Is Nothing Then
                    _parentManager = New ControlParentManager()
                    AddHandler _parentManager.ParentChainChanged, AddressOf OnHostParentChainChanged
                End If
                Return _parentManager
            End Get
        End Property

        ''' <summary>
        ''' Runs only while the host is alive and the manager is not being disposed. A new parent
        ''' chain may mean a different form, so the form hook is renewed. Floating windows then
        ''' follow the host's visibility, and the active pane is re-evaluated.
        ''' </summary>
        Private Sub OnHostParentChainChanged(sender As Object, e As ControlEventArgs)
            If HostControl IsNot Nothing AndAlso Not HostControl.Disposing AndAlso Not HostControl.IsDisposed AndAlso Not IsDisposing Then
                HookHostControlForm()
                ResetFloatingWindowVisibility(HostControl.Visible)
                NotifyPossibleActivePaneChange()
            End If
        End Sub

        ''' <summary>
        ''' The form is hooked before the host-level handlers. DockChanged is tracked only on host
        ''' children that are not DockControlBase instances, which leaves the manager's own docking
        ''' controls out.
        ''' </summary>
        Private Sub HookHostControl()
            HookHostControlForm()
            If HostControl IsNot Nothing Then
                ParentManager.Initialize(HostControl)
                AddHandler HostControl.FontChanged, AddressOf OnHostControlFontChanged
                For Each child As System.Windows.Forms.Control In HostControl.Controls
                    If Not TypeOf child Is DockControlBase Then
                        AddHandler child.DockChanged, AddressOf OnHostChildDockChanged
                    End If
                Next
                AddHandler HostControl.ControlAdded, AddressOf OnHostControlControlAdded
                AddHandler HostControl.ControlRemoved, AddressOf OnHostControlControlRemoved
                AddHandler HostControl.VisibleChanged, AddressOf OnHostVisibleChanged
                AddHandler HostControl.Layout, AddressOf OnHostLayout
                AddHandler HostControl.BindingContextChanged, AddressOf OnHostBindingContextChanged
            End If
        End Sub

    End Class
End Namespace
