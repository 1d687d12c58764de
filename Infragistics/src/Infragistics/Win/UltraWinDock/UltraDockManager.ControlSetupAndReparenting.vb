' Builds, reuses and tears down the Windows Forms controls that show the dock manager's panes, and
' moves controls between parents while keeping focus, layout and native handles consistent.
' InitializeComponent drives setup through InitializePaneControls. That method parks live docking
' areas and dockable windows in the Unused lists and reinitializes DockAreas and ControlPanes. It
' then rebuilds the live lists from the panes' containers and destroys whatever is left unused.
' UninitializeComponent reverses this by stripping pane containers, docking areas and MDI child
' forms, then the tab areas and the auto-hide control. Parent changes in this code go through
' ReparentControl, and removals go through DestroyControl, which either pools a hidden control for
' reuse or destroys it.
#Region "Imports"

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports Infragistics.Win.UltraWinDock
Imports System.Drawing.Drawing2D
Imports Infragistics.Win
Imports Infragistics.Shared
Imports System.Security
Imports System.Security.Permissions
Imports System.Runtime.InteropServices
Imports Infragistics.Win.UltraWinDock.Design
Imports System.Collections.Specialized
Imports System.Reflection
Imports Infragistics.Win.UltraWinDock.SerializationInfo
Imports System.IO

#End Region ' Imports

Namespace Infragistics.Win.UltraWinDock

#Region "UltraDockManager Class"

    Partial Public Class UltraDockManager
        Inherits UltraComponentControlManagerBase

        Private _container As IContainer

#Region "Private Instance Methods"

#Region "Control Setup Methods"
        ''' <summary>
        ''' Builds or reuses the controls for one pane, and recurses into each child of a group
        ''' pane. The pane's docking area is fetched first and its layout suspended, so all
        ''' containers are attached before a single ResumeLayout(True). An MDI child pane goes to
        ''' SetupMdiChildPane instead of getting a docked container. An unpinned pane gets a tab in
        ''' its UnpinnedTabArea and its container is parented to the AutoHideControl. Any other
        ''' control pane's container is placed in the docking area.
        ''' </summary>
        Private Sub SetupPaneControl(ByVal pane As DockablePaneBase)
            Dim dockArea As WindowDockingArea = Nothing

            Dim paneArea As DockAreaPane = pane.DockAreaPane
            ' Panes that share a DockAreaPane get the same live WindowDockingArea back rather than
            ' a new one, because CreateDockAreaContainer only creates an area when the current one
            ' is missing or disposed.
            dockArea = CreateDockAreaContainer(paneArea)

            Debug.Assert(dockArea IsNot Nothing)
            dockArea.SuspendLayout()

            If TypeOf pane Is DockableControlPane Then
                Dim ccp As DockableControlPane = CType(pane, DockableControlPane)

                ' The Contains check stops a repeated setup of the same pane from registering it
                ' twice in ControlPanes.
                If Not ControlPanes.Contains(pane) Then ControlPanes.Add(ccp)

                If Me.CanCreateMdiChildForms AndAlso ccp.IsMdiChild Then

                    ' We must create the PaneContainer for an MdiChild pane when in
                    ' the DesignMode because the designer uses this container to set
                    ' other container properties. We must also do this for inherited
                    ' controls because they may have been inherited from another Host
                    ' that had MdiChild properties set.
                    ' We will set the container to Visible=False in this case for Control 
                    ' Panes that are MdiChildren and not shown at runtime.
                    If Me.IsDesignMode OrElse Me.IsInheritedDesignComponent(Me) Then
                        Me.CreatePaneContainer(ccp, dockArea)
                        ccp.Container.Visible = False
                        ' The hidden container is parented to the AutoHideControl rather than to
                        ' the docking area, so it is not laid out among the docked panes.
                        Me.ReparentControl(ccp.Container, Me.AutoHideControl)
                    End If

                    Me.SetupMdiChildPane(ccp)
                Else
                    Me.CreatePaneContainer(ccp, dockArea)

                    If pane.IsUnpinned Then
                        Dim tabArea As UnpinnedTabArea
                        ' The pane appears as a tab in the tab area returned for it, while its
                        ' container is parented to the AutoHideControl instead of the docking
                        ' area.
                        tabArea = Me.GetUnpinnedAreaForPane(ccp)

                        tabArea.AddUnpinnedPane(ccp)
                        Me.ReparentControl(ccp.Container, Me.AutoHideControl)
                    Else
                        Me.ReparentControl(ccp.Container, dockArea)
                    End If
                End If
            ElseIf TypeOf pane Is DockableGroupPane Then
                Dim group As DockableGroupPane = CType(pane, DockableGroupPane)

                If group.HasChildPanes() Then
                    Dim childPane As DockablePaneBase

                    For Each childPane In group.Panes
                        ' Recursion handles nested groups at any depth; each child goes through
                        ' the same docking-area lookup and suspended layout as its parent.
                        Me.SetupPaneControl(childPane)
                    Next childPane
                End If
            End If

            ' Dock is reapplied from the area's DockedLocation after all children are attached, so
            ' the area ends up docked according to the pane's current location.
            dockArea.Dock = DockAreaPane.DockedLocationToDockStyle(paneArea.DockedLocation)

            ' VerifyFillPane is called while layout is still suspended, so its changes are applied
            ' in the single layout pass triggered by ResumeLayout(True).
            Me.VerifyFillPane(False)
            dockArea.ResumeLayout(True)

            ' InitializePane is raised only for panes not yet initialized, and the pane's
            ' AutomaticallyGenerated flag is forwarded here. InitializePaneControls passes False
            ' instead.
            If pane.IsInitialized = False Then
                Me.OnInitializePane(New InitializePaneEventArgs(pane, pane.AutomaticallyGenerated))
            End If

        End Sub

        ''' <summary>
        ''' Rebuilds the pane controls for the current DockAreas and ControlPanes, reusing live
        ''' controls where it can. Live windows and areas are first moved to the Unused lists, so
        ''' setup can reclaim them. Afterwards the live lists are rebuilt only from the panes'
        ''' containers. Leftovers are detached from their panes and destroyed, and floating windows
        ''' are reconciled the same way. Finally layout is resumed and InitializePane is raised for
        ''' each uninitialized pane.
        ''' </summary>
        Private Sub InitializePaneControls()
            Dim i As Int32

            ' The loop runs backwards because items are removed from DockableWindows as it goes.
            ' Disposed or disposing windows stay in the list and are not parked.
            For i = Me.DockableWindows.Count - 1 To 0 Step -1
                Dim win As Control = TryCast(Me.DockableWindows(i), Control)
                If win.IsDisposed = False AndAlso win.Disposing = False Then
                    Me.UnusedDockableWindows.Add(win)
                    Me.DockableWindows.Remove(win)
                End If
            Next i

            For i = Me.WindowDockingAreas.Count - 1 To 0 Step -1
                Dim dockArea As Control = TryCast(Me.WindowDockingAreas(i), Control)
                If dockArea.IsDisposed = False AndAlso dockArea.Disposing = False Then
                    Me.UnusedWindowDockingAreas.Add(dockArea)
                    Me.WindowDockingAreas.Remove(dockArea)
                End If
            Next i

            ' The collections are reinitialized only after the old controls are parked. Any
            ' container reused during setup is therefore pulled back out of the Unused lists, as
            ' CreateDockAreaContainer does for docking areas.
            Me.DockAreas.InitControl(Me)
            Me.ControlPanes.InitControl(Me)
            Me.InitializeUnpinnedTabAreas()
            Me.ReparentControl(Me.AutoHideControl, Me.HostControl)

            Me.IncrementPanesCollectionVersion()
            Me.UpdatePanesCollection()

            Dim pane As DockableControlPane
            Dim index As Int32

            ' The loop runs backwards because panes whose Control is Nothing are removed from the
            ' collection being walked.
            For index = Me.ControlPanes.Count - 1 To 0 Step -1
                pane = Me.ControlPanes(index)

                If pane.Control Is Nothing Then
                    ' unbind missing Control Panes
                    Me.ControlPanes.Remove(pane)
                End If
            Next index

            Dim dockableArea As DockAreaPane

            ' PaneAdded and ResumeLayout run for each area here, and again after the
            ' reconciliation below, once the containers have settled.
            For Each dockableArea In Me.DockAreas
                Me.PaneAdded(dockableArea)
                dockableArea.ResumeLayout()
            Next dockableArea

            Try
                Dim uiPerm As New UIPermission(UIPermissionWindow.AllWindows)

                ' Asserting UIPermission for all windows stops the permission stack walk at this
                ' frame, so the reparenting and destruction below are not refused because of
                ' callers higher on the stack.
                uiPerm.Assert()

                Dim leftoverArea As WindowDockingArea
                ' Anything still parked after setup is merged back into the live lists. Both
                ' Unused lists are then cleared so they can be refilled from scratch below.
                For Each leftoverArea In Me.UnusedWindowDockingAreas
                    If Not Me.WindowDockingAreas.Contains(leftoverArea) Then Me.WindowDockingAreas.Add(leftoverArea)
                Next leftoverArea

                Dim leftoverWindow As DockableWindow
                For Each leftoverWindow In Me.UnusedDockableWindows
                    If Not Me.DockableWindows.Contains(leftoverWindow) Then Me.DockableWindows.Add(leftoverWindow)
                Next leftoverWindow

                Me.UnusedWindowDockingAreas.Clear()
                Me.UnusedDockableWindows.Clear()

                Dim win As WindowDockingArea
                ' Every live docking area is parked again and only areas that a DockAreaPane
                ' points to are taken back. For example, three areas with two DockAreas leave one
                ' area in UnusedWindowDockingAreas, which is destroyed below.
                For Each win In Me.WindowDockingAreas
                    Me.UnusedWindowDockingAreas.Add(win)
                Next win

                Me.WindowDockingAreas.Clear()
                Dim areaPane As DockAreaPane
                For Each areaPane In Me.DockAreas
                    If Me.UnusedWindowDockingAreas.Contains(areaPane.Container) Then
                        Me.UnusedWindowDockingAreas.Remove(areaPane.Container)
                    End If
                    Me.WindowDockingAreas.Add(areaPane.Container)
                Next areaPane

                Dim dock As DockableWindow
                ' Dockable windows are reconciled the same way, keeping only the containers
                ' referenced by ControlPanes.
                For Each dock In Me.DockableWindows
                    Me.UnusedDockableWindows.Add(dock)
                Next dock

                Me.DockableWindows.Clear()

                Dim cPane As DockableControlPane
                For Each cPane In Me.ControlPanes
                    If Me.UnusedDockableWindows.Contains(cPane.Container) Then
                        Me.UnusedDockableWindows.Remove(cPane.Container)
                    End If

                    Me.DockableWindows.Add(cPane.Container)
                Next cPane

                Dim floater As FloatingWindowContainer
                ' For each area that is not docked, its container's Parent is treated as its
                ' floating window and kept. Every other floating window is destroyed below.
                For Each floater In Me.FloatingWindows
                    Me.UnusedFloatingWindows.Add(floater)
                Next floater

                Me.FloatingWindows.Clear()
                For Each dockableArea In Me.DockAreas
                    If dockableArea.DockedState <> DockedState.Docked AndAlso Not dockableArea.Container Is Nothing Then
                        If Me.UnusedFloatingWindows.Contains(dockableArea.Container.Parent) Then
                            Me.UnusedFloatingWindows.Remove(dockableArea.Container.Parent)
                        End If

                        Me.FloatingWindows.Add(dockableArea.Container.Parent)
                    End If
                Next dockableArea

                ' ControlPane and DockAreaPane are cleared before destruction, so a discarded
                ' control no longer refers to a pane that now uses another container.
                For Each dock In Me.UnusedDockableWindows
                    dock.ControlPane = Nothing
                    Me.DestroyControl(dock)
                Next dock

                For Each win In Me.UnusedWindowDockingAreas
                    win.DockAreaPane = Nothing
                    Me.DestroyControl(win)
                Next win

                For Each floater In Me.UnusedFloatingWindows
                    Me.DestroyControl(floater)
                Next floater
                ' Only the floating list is cleared here. Controls that DestroyControl pools stay
                ' in the other Unused lists for reuse.
                Me.UnusedFloatingWindows.Clear()

            Catch
                ' This should never happen, but if an exception should
                '  be raised catch and continue so the rest of the code
                '  is run
            End Try

            For Each dockableArea In Me.DockAreas
                Me.PaneAdded(dockableArea)
                dockableArea.ResumeLayout()
            Next dockableArea

            Dim de As DictionaryEntry
            ' Each pane in panesCollection that is not yet initialized gets InitializePane, with
            ' AutomaticallyGenerated always passed as False here.
            For Each de In Me.panesCollection
                Dim paneBase As DockablePaneBase = TryCast(de.Value, DockablePaneBase)
                If paneBase.IsInitialized = False Then
                    Me.OnInitializePane(New InitializePaneEventArgs(paneBase, False))
                End If
            Next de
        End Sub

#End Region ' Control Setup Methods

#Region "Add/Remove Pane Methods"

        ''' <summary>
        ''' Returns True when a pane inside this dock area is being repositioned, which lets the
        ''' visibility checks keep its window shown during the move. A null area, an area not in
        ''' DockAreas, a disposed area or a disposing manager gives False. Otherwise panesCollection
        ''' is searched with ContainsPaneBeingReparented, passing the area as the criteria.
        ''' </summary>
        Private Function IsContainedPaneBeingRepositioned(ByVal dockArea As DockAreaPane) As Boolean
            If dockArea Is Nothing OrElse Me.IsDisposing _
                OrElse Me.DockAreas.Contains(dockArea) = False _
                OrElse dockArea.Disposed Then
                Return False
            End If

            Dim pane As DockablePaneBase = Me.FindPaneWithCriteria(dockArea, New DoesPaneMeetCriteria(AddressOf Me.ContainsPaneBeingReparented))
            Return pane IsNot Nothing
        End Function

        ''' <summary>
        ''' Criteria callback for FindPaneWithCriteria, where criteria is a DockAreaPane. A pane not
        ''' being repositioned never matches. A docked area matches when it is, or deeply contains,
        ''' the pane's ParentDocked. A floating area matches the same way against the pane's
        ''' ParentFloating.
        ''' </summary>
        Private Function ContainsPaneBeingReparented(ByVal pane As DockablePaneBase, _
        ByVal criteria As Object) As Boolean
            If pane.IsBeingRepositioned = False Then Return False

            Dim paneArea As DockAreaPane = TryCast(criteria, DockAreaPane)

            If paneArea.DockedState = DockedState.Docked AndAlso pane.ParentDocked IsNot Nothing Then
                If paneArea Is pane.ParentDocked OrElse paneArea.Contains(pane.ParentDocked, True) Then
                    Return True
                End If
            End If

            If paneArea.DockedState = DockedState.Floating AndAlso pane.ParentFloating IsNot Nothing Then
                If paneArea.Contains(pane.ParentFloating, True) OrElse paneArea Is pane.ParentFloating Then
                    Return True
                End If
            End If

            Return False
        End Function
#End Region ' Add/Remove Pane Methods

#Region "IsVisible Implementations"

        ''' <summary>
        ''' A floating window is hidden when it has no area, when the manager is hidden or
        ''' ShowFloatingWindows is off, when design-time hiding applies, or when the host is missing
        ''' or hidden. Otherwise a pane being repositioned inside it forces True, even if the area
        ''' itself reports invisible.
        ''' </summary>
        Friend Function IsFloatingWindowVisible(ByVal floater As FloatingWindowContainer) As Boolean
            If floater.DockAreaPane Is Nothing Then Return False
            If Me.Visible = False OrElse Me.ShowFloatingWindows = False Then Return False
            If Me.HideFloatingWindowsAtDesignTime AndAlso Me.IsDesignMode Then Return False
            If Me.HostControl Is Nothing OrElse Me.HostControl.Visible = False Then Return False

            If Me.IsContainedPaneBeingRepositioned(floater.DockAreaPane) Then Return True

            Return floater.DockAreaPane.IsVisible
        End Function

        ''' <summary>
        ''' MDI child visibility depends only on the manager being visible and on neither the pane
        ''' nor any of its ancestors being closed. Unlike the floating check, the host control is
        ''' not consulted.
        ''' </summary>
        Friend Function IsMdiChildVisible(ByVal mdiChild As MdiChildFormBase) As Boolean
            If mdiChild.Pane Is Nothing Then Return False
            If Me.Visible = False OrElse mdiChild.Pane.Closed OrElse mdiChild.Pane.IsAncestorClosed Then Return False

            Return True
        End Function

        ''' <summary>
        ''' The repositioning override applies only to floating areas. Once the manager is visible,
        ''' docked areas always follow DockAreaPane.IsVisible.
        ''' </summary>
        Friend Function IsWindowDockingAreaVisible(ByVal dockingArea As WindowDockingArea) As Boolean
            If dockingArea.DockAreaPane Is Nothing Then Return False
            If Me.Visible = False Then Return False

            If dockingArea.DockAreaPane.DockedState = DockedState.Floating Then
                If Me.IsContainedPaneBeingRepositioned(dockingArea.DockAreaPane) Then Return True
            End If

            Return dockingArea.DockAreaPane.IsVisible
        End Function

#End Region ' IsVisible Implementations

#Region "CreateDockAreaContainer"
        ''' <summary>
        ''' Returns the pane's WindowDockingArea, creating one only when the pane has none or it is
        ''' disposing or disposed. A new area is linked both ways with the pane, sized to it, and
        ''' parented either to a new FloatingWindowContainer owned by the hooked host form (for a
        ''' floating location) or to the host control. A reused area is taken out of
        ''' UnusedWindowDockingAreas, so InitializePaneControls does not destroy it.
        ''' </summary>
        Private Function CreateDockAreaContainer(ByVal pane As DockAreaPane) As WindowDockingArea
            ' Floating is judged from DockedLocation before any container exists, and it only
            ' decides where a newly created area is parented.
            Dim isNewFloatingWindow As Boolean = pane.DockedLocation = DockedLocation.Floating
            Dim dockArea As WindowDockingArea = pane.Container

            If dockArea Is Nothing OrElse dockArea.Disposing OrElse dockArea.IsDisposed Then
                dockArea = Me.CreateDockingArea(Me.IsInheritedPane(pane), False)
                dockArea.DockAreaPane = pane
                pane.Container = dockArea
                dockArea.Size = pane.Size

                If isNewFloatingWindow Then
                    Dim floater As FloatingWindowContainer = Me.CreateFloatingWindow()
                    Me.ReparentControl(dockArea, floater)

                    floater.Owner = Me.hookedHostControlForm
                    floater.Initialize(pane)
                Else
                    Me.ReparentControl(dockArea, Me.HostControl)
                End If
            Else
                If Me.UnusedWindowDockingAreas.Contains(dockArea) Then Me.UnusedWindowDockingAreas.Remove(dockArea)
            End If

            ' Dock is set in both branches, so a reused area also follows a change in the pane's
            ' DockedLocation.
            dockArea.Dock = DockAreaPane.DockedLocationToDockStyle(pane.DockedLocation)
            Return dockArea
        End Function
#End Region ' CreateDockAreaContainer

        ''' <summary>
        ''' This criteria callback always returns False, so FindPaneWithCriteria visits every pane
        ''' and returns Nothing. Its effect is to add each control pane that is missing from the
        ''' DockableControlPanesCollection passed as the criteria.
        ''' </summary>
        Private Function DoesControlPaneExist(ByVal pane As DockablePaneBase, ByVal collection As Object) As Boolean
            If TypeOf pane Is DockableControlPane Then
                Dim cpCollection As DockableControlPanesCollection = TryCast(collection, DockableControlPanesCollection)

                If cpCollection IsNot Nothing AndAlso cpCollection.Contains(pane) = False Then
                    cpCollection.Add(CType(pane, DockableControlPane))
                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' The comparison is case-sensitive under the current culture. A non-string id becomes
        ''' Nothing, and String.Compare orders Nothing below any string, so it matches only when
        ''' InternalIdString is also Nothing.
        ''' </summary>
        Private Function DoesPaneIdMatch(ByVal pane As DockablePaneBase, ByVal id As Object) As Boolean
            Return String.Compare(TryCast(id, String), pane.InternalIdString, False, _
                System.Globalization.CultureInfo.CurrentCulture) = 0
        End Function

        ''' <summary>
        ''' Same comparison as DoesPaneIdMatch, applied to Key: case-sensitive, current culture, and
        ''' a non-string key matches only a Nothing Key.
        ''' </summary>
        Private Function DoesPaneKeyMatch(ByVal pane As DockablePaneBase, ByVal key As Object) As Boolean
            Return String.Compare(TryCast(key, String), pane.Key, False, _
                System.Globalization.CultureInfo.CurrentCulture) = 0
        End Function

        ''' <summary>
        ''' Linear scan over panesCollection that returns the first pane for which the callback
        ''' returns True, or Nothing when none does. Entries whose value is not a DockablePaneBase
        ''' are skipped, and a missing callback raises ArgumentNullException.
        ''' </summary>
        Private Function FindPaneWithCriteria(ByVal criteria As Object, ByVal criteriaCheck As DoesPaneMeetCriteria) As DockablePaneBase
            If criteriaCheck Is Nothing Then
                Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_48"))
            End If

            Me.UpdatePanesCollection()

            Dim de As DictionaryEntry

            For Each de In Me.panesCollection
                Dim pane As DockablePaneBase = TryCast(de.Value, DockablePaneBase)
                If pane IsNot Nothing AndAlso criteriaCheck(pane, criteria) Then Return pane
            Next de

            Return Nothing
        End Function

#End Region ' Private Instance Methods

#Region "InitializeComponent"
        ''' <summary>
        ''' True only while InitializeComponent runs. Unlike the initializing flag, it is not
        ''' cleared while InitializePaneControls executes.
        ''' </summary>
        Overloads Friend ReadOnly Property InitializingComponent() As Boolean
            Get
                Return Me._initializingComponent
            End Get
        End Property

        Friend Sub InitializeComponent()

            If Me.loadingBaseClassSettings Then
                Exit Sub
            End If

            Me.SuspendLayout()
            Me.initializing = True
            Me._initializingComponent = True

            Dim wasUpdating As Boolean = Me.IsUpdating

            If Not wasUpdating Then Me.BeginUpdate()

            If Not (Me.HostControl Is Nothing) Then
                Me.CreateManagedControls()
                Me.initializing = False
                Me.InitializePaneControls()
                Me.initializing = True
                Me.InitializeContextMenus()
                Me.InitializeControlFonts()
            End If

            If Not (Me._autoHideControl Is Nothing) Then
                Me._autoHideControl.Visible = False
            End If

            Me.HookHostControl()
            Me._activePane = Nothing
            Me.InitializeHostFormActivationState()
            Me.NotifyPossibleActivePaneChange()

            Me.InitializeAllowDrop(Me.AllowDrop)

            If wasUpdating = False Then
                Me.EndUpdate()
            End If

            Me.initializing = False
            Me._initializingComponent = False
            Me.ResumeLayout()

        End Sub

        ''' <summary>
        ''' True only while UninitializeComponent strips containers, so handlers of events raised
        ''' during teardown can detect it. The Finally block resets it even when teardown throws.
        ''' </summary>
        Friend ReadOnly Property IsUnhooking() As Boolean
            Get
                Return Me._isUnhooking
            End Get
        End Property

        ''' <summary>
        ''' Tears down what InitializePaneControls built: it unhooks the host, removes each control
        ''' pane container and dock area container, and disposes the MDI child forms. It then
        ''' destroys the tab areas and the AutoHideControl. Nothing happens without a host control.
        ''' BeginUpdate and layout suspension are undone only if this method started them, so a
        ''' caller that had already suspended keeps control of resuming.
        ''' </summary>
        Private Sub UninitializeComponent()
            If Me.HostControl Is Nothing Then
                Return
            End If

            Dim wasUpdating As Boolean = Me.IsUpdating
            Dim wasLayoutSuspended As Boolean = Me.SuspendLayout()

            If wasUpdating = False Then Me.BeginUpdate()

            Try
                ' Use try-catch-throw syntax to preserve the stack
                Try
                    ' RemoveControlPaneContainer could raise interrupting events
                    ' like DockAreaPaneRemoved
                    Me._isUnhooking = True

                    Me.UnhookHostControl()

                    Dim cPane As DockableControlPane
                    For Each cPane In Me.ControlPanes
                        ' Each pane is flagged as repositioning while its container is removed.
                        ' IsContainedPaneBeingRepositioned then reports it, so a floating window
                        ' that holds it stays visible during the removal.
                        cPane.IsBeingRepositioned = True
                        Me.RemoveControlPaneContainer(cPane)
                        cPane.IsBeingRepositioned = False
                    Next cPane

                    Dim dockableArea As DockAreaPane
                    For Each dockableArea In Me.DockAreas
                        Me.RemoveDockAreaContainer(dockableArea)
                    Next dockableArea

                    Dim mdi As MdiChildFormBase
                    For Each mdi In Me.MdiChildForms
                        Me.RemoveContextMenu(mdi)
                        mdi.Dispose()
                    Next mdi

                    Me.DestroyManagedControls()
                Catch
                    Throw
                End Try
            Finally
                Me._isUnhooking = False
            End Try

            If wasUpdating = False Then
                Me.EndUpdate()
            End If

            If Not wasLayoutSuspended Then
                Me.ResumeLayout()
            End If
        End Sub
#End Region ' InitializeComponent

#Region "InitializationState"
        ''' <summary>
        ''' Both properties read the initializing flag. InitializeComponent clears that flag while
        ''' InitializePaneControls runs, so pane setup sees IsInitializing as False and
        ''' IsInitialized as True.
        ''' </summary>
        Friend ReadOnly Property IsInitializing() As Boolean
            Get
                Return Me.initializing
            End Get
        End Property

        Friend ReadOnly Property IsInitialized() As Boolean
            Get
                Return Not Me.initializing
            End Get
        End Property

#End Region ' InitializationState

#Region "DestroyManagedControls"
        ''' <summary>
        ''' Destroys the UnpinnedTabAreas and the AutoHideControl, and is skipped while base-class
        ''' settings load. When loading from a stream, tab groups are cleared first and the
        ''' AutoHideControl reference is kept but Reset, so later code keeps using the same
        ''' instance. Otherwise the reference is dropped.
        ''' </summary>
        Private Sub DestroyManagedControls()
            If Me.loadingBaseClassSettings Then Exit Sub

            Dim tabArea As UnpinnedTabArea
            For Each tabArea In Me.tabAreas
                Me.RemoveContextMenu(tabArea)

                ' tabAreas can hold Nothing entries (see HasUnpinnedTabAreas), and DestroyControl
                ' returns at once for Nothing.
                If tabArea IsNot Nothing AndAlso Me.IsLoadingFromStream Then
                    tabArea.TabGroups.Clear()
                End If

                Me.DestroyControl(tabArea)
            Next tabArea

            If Not (Me._autoHideControl Is Nothing) Then
                Me.DestroyControl(Me._autoHideControl)

                If Me.IsLoadingFromStream Then
                    ' If we're loading from a stream, leave the reference to the AutoHideControl populated, 
                    ' but reset it so our existing reference stays up to date.
                    Me._autoHideControl.Reset()
                Else
                    Me._autoHideControl = Nothing
                End If
            End If

        End Sub
#End Region ' DestroyManagedControls

#Region "DesignerHost"
        ''' <summary>
        ''' Nothing outside a designer. In that case DestroyControl disposes controls directly and
        ''' CreateControl returns Nothing.
        ''' </summary>
        Private ReadOnly Property DesignerHost() As IDesignerHost
            Get
                Return TryCast(Me.GetService(GetType(IDesignerHost)), IDesignerHost)
            End Get
        End Property

#End Region ' DesignerHost

#Region "DestroyControl"
        ''' <summary>
        ''' First moves the children of docking windows, areas and the AutoHideControl back to the
        ''' host control, so user controls are not destroyed along with their container. For an
        ''' inherited design component, a stream load or collection initialization, the control is
        ''' only hidden. Unless the manager is disposing, it is also unlinked, pooled in its Unused
        ''' list and parented to the host for reuse. Otherwise it is destroyed through the designer
        ''' host when one exists, or detached and disposed.
        ''' </summary>
        Private Overloads Sub DestroyControl(ByVal control As Control)
            If control Is Nothing Then Exit Sub

            Dim host As IDesignerHost = Me.DesignerHost

            If TypeOf control Is DockableWindow OrElse _
            TypeOf control Is WindowDockingArea OrElse _
            TypeOf control Is AutoHideControl Then
                Dim ctrl As Control

                For Each ctrl In control.Controls
                    If ctrl IsNot Nothing Then
                        ' MdiChildren may be managed as DockableWindows
                        If TypeOf ctrl Is DockableWindow Then
                            ' The contents of a nested DockableWindow, such as an MDI child, are
                            ' moved to the host before the window itself, so they are not carried
                            ' into the pool or destroyed with it.
                            For Each ctrl2 As Control In ctrl.Controls
                                If ctrl2 IsNot Nothing Then
                                    If ctrl2.Disposing = False AndAlso ctrl2.IsDisposed = False Then
                                        Me.ReparentControl(ctrl2, Me.HostControl)
                                    End If
                                End If
                            Next ctrl2
                        End If

                        If ctrl.Disposing = False AndAlso ctrl.IsDisposed = False Then
                            Me.ReparentControl(ctrl, Me.HostControl)
                        End If
                    End If
                Next ctrl
            End If

            If control.IsDisposed Then Return

            If Me.IsInheritedDesignComponent(control) OrElse Me.IsLoadingFromStream OrElse Me.initializingCollections Then

                control.Visible = False

                If Not Me.IsDisposing Then
                    If TypeOf control Is DockableWindow Then
                        Dim dock As DockableWindow = CType(control, DockableWindow)
                        dock.ControlPane = Nothing

                        If Me.UnusedDockableWindows.Contains(control) = False Then Me.UnusedDockableWindows.Add(control)

                    ElseIf TypeOf control Is WindowDockingArea Then
                        Dim win As WindowDockingArea = CType(control, WindowDockingArea)
                        win.DockAreaPane = Nothing

                        If Me.UnusedWindowDockingAreas.Contains(control) = False Then Me.UnusedWindowDockingAreas.Add(control)

                    ElseIf TypeOf control Is UnpinnedTabArea Then
                        Dim tabArea As UnpinnedTabArea = CType(control, UnpinnedTabArea)
                        ' Tab groups are cleared, so a pooled tab area comes back empty when
                        ' CreateUnpinnedTabArea reuses it.
                        tabArea.TabGroups.Clear()

                        If Me.UnusedUnpinnedTabAreas.Contains(control) = False Then
                            Me.UnusedUnpinnedTabAreas.Add(control)

                        End If
                    End If

                    ' Pooled controls are kept on the host control, hidden, rather than left in
                    ' their old container.
                    Me.ReparentControl(control, Me.HostControl)
                End If

                Return
            End If

            If host IsNot Nothing Then
                ' Added try/catch since this could throw an exception when
                ' we are inside the Remove processing in the DockManagerDesigner
                Try
                    host.DestroyComponent(control)
                Catch
                End Try

            Else
                If control.Disposing = False Then
                    ' The control is detached through ReparentControl before Dispose, so focus is
                    ' moved off it and its old parent no longer lists it.
                    Me.ReparentControl(control, Nothing)
                    control.Dispose()
                End If
            End If
        End Sub
#End Region ' DestroyControl

#Region "IsInheritedDesignComponent"
        ''' <summary>
        ''' Always False outside a designer. A dockable-control designer answers directly. Otherwise
        ''' the inheritance service decides, and both Inherited and InheritedReadOnly count as
        ''' inherited.
        ''' </summary>
        Friend Function IsInheritedDesignComponent(ByVal component As Component) As Boolean
            Dim host As IDesignerHost = Me.DesignerHost

            If host Is Nothing Then Return False

            Dim designer As Design.DockableControlDesignerBase = TryCast(host.GetDesigner(component), Design.DockableControlDesignerBase)
            If designer IsNot Nothing Then Return designer.IsInheritedControl

            Dim inheritanceService As IInheritanceService = TryCast(Me.GetService(GetType(IInheritanceService)), IInheritanceService)

            If inheritanceService Is Nothing Then Return False

            Dim iAttr As InheritanceAttribute = inheritanceService.GetInheritanceAttribute(component)
            Return iAttr Is InheritanceAttribute.Inherited OrElse iAttr Is InheritanceAttribute.InheritedReadOnly
        End Function
#End Region ' IsInheritedDesignComponent

#Region "IsInheritedReadOnly"
        ''' <summary>
        ''' Unlike IsInheritedDesignComponent, this checks the manager itself, accepts only
        ''' InheritedReadOnly and skips the designer lookup.
        ''' </summary>
        Private ReadOnly Property IsInheritedReadOnly() As Boolean
            Get
                Dim inheritanceService As IInheritanceService = TryCast(Me.GetService(GetType(IInheritanceService)), IInheritanceService)
                If inheritanceService Is Nothing Then Return False

                Dim iAttr As InheritanceAttribute = inheritanceService.GetInheritanceAttribute(Me)
                Return iAttr Is InheritanceAttribute.InheritedReadOnly
            End Get
        End Property

#End Region ' IsInheritedReadOnly

#Region "CreateControl"
        ''' <summary>
        ''' Returns Nothing for a null type, for a type that does not derive from Control (including
        ''' Control itself, since IsSubclassOf excludes the type itself), and whenever there is no
        ''' designer host. Callers need their own fallback, as CreateUnpinnedTabArea has.
        ''' </summary>
        Private Function CreateControl(ByVal type As Type, ByVal name As String) As Control
            If type Is Nothing OrElse type.IsSubclassOf(GetType(Control)) = False Then Return Nothing

            Dim host As IDesignerHost = Me.DesignerHost
            Return If(host Is Nothing, Nothing, TryCast(host.CreateComponent(type, name), Control))
        End Function
#End Region ' CreateControl

#Region "HasUnpinnedTabAreas"
        ''' <summary>
        ''' tabAreas may contain Nothing slots, and the property becomes True as soon as any slot
        ''' holds an area.
        ''' </summary>
        Private ReadOnly Property HasUnpinnedTabAreas() As Boolean
            Get
                Dim area As UnpinnedTabArea
                For Each area In Me.tabAreas
                    If area IsNot Nothing Then Return True
                Next area

                Return False
            End Get
        End Property
#End Region ' HasUnpinnedTabAreas

#Region "GetUnpinnedTabAreaName"
        ''' <summary>
        ''' Combines the host control's Name with the side's enum text. For example, a host named
        ''' Form1 and a side whose ToString is Left give _Form1UnpinnedTabAreaLeft.
        ''' </summary>
        Friend Function GetUnpinnedTabAreaName(ByVal side As DockedSide) As String
            Dim host As String = DirectCast(Me.HostControl, Control).Name
            Return String.Format("_{0}UnpinnedTabArea{1}", host, side.ToString())
        End Function
#End Region ' GetUnpinnedTabAreaName

#Region "CreateUnpinnedTabArea"
        ''' <summary>
        ''' First tries to reuse a pooled tab area whose Dock already matches the side's DockStyle.
        ''' Otherwise it creates a new area through the designer, or constructs one directly with
        ''' the same name, then docks it, sets its owner, registers it with SetTabArea and parents
        ''' it to the host control.
        ''' </summary>
        Private Sub CreateUnpinnedTabArea(ByVal side As DockedSide)
            Dim tabArea As UnpinnedTabArea = Nothing

            If Me.UnusedUnpinnedTabAreas.Count > 0 Then
                Dim testDockStyle As DockStyle = DockedSideToDockStyle(side)

                'We shouldn't include disposed tab areas in our list, but if we find any we'll just ignore them.
                For Each possibleTabArea As UnpinnedTabArea In Me.UnusedUnpinnedTabAreas
                    If possibleTabArea.Dock = testDockStyle AndAlso Not possibleTabArea.IsDisposed Then
                        tabArea = possibleTabArea
                        Exit For
                    End If
                Next

                ' A reused area keeps the Dock it was matched on and is only registered. It is not
                ' reparented or given a new owner, since it was pooled on the host already.
                If tabArea IsNot Nothing Then
                    Me.UnusedUnpinnedTabAreas.Remove(tabArea)
                    Me.SetTabArea(tabArea)
                    Return
                End If
            End If

            Dim tabAreaName As String = Me.GetUnpinnedTabAreaName(side)

            tabArea = TryCast(Me.CreateControl(GetType(UnpinnedTabArea), tabAreaName), UnpinnedTabArea)

            If tabArea Is Nothing Then
                tabArea = New UnpinnedTabArea()
                tabArea.Name = tabAreaName
            End If

            tabArea.Dock = DockedSideToDockStyle(side)
            tabArea.Owner = Me
            Me.SetTabArea(tabArea)
            Me.ReparentControl(tabArea, Me.HostControl)
        End Sub
#End Region ' CreateUnpinnedTabArea

#Region "ReparentControl"

        ''' <summary>
        ''' Moves a control to a new parent, or detaches it when newParent is Nothing. Nothing
        ''' happens for a null, disposing or disposed control, for a disposing or disposed target,
        ''' or when a designer host has no root component. If focus is inside the control at
        ''' runtime, it is moved off before detaching. Layout of the target and its form is
        ''' suspended around the add. Tree tooltips are then reset and some handles recreated. All
        ''' exceptions are swallowed.
        ''' </summary>
        Friend Sub ReparentControl(ByVal control As Control, ByVal newParent As Control)
            If control Is Nothing Then Return

            If Me.DesignerHost IsNot Nothing Then
                If Me.DesignerHost.RootComponent Is Nothing Then Return
            End If

            If control.Disposing OrElse control.IsDisposed Then Return

            If newParent IsNot Nothing _
            AndAlso (newParent.IsDisposed OrElse newParent.Disposing) Then
                Return
            End If

            If control.IsHandleCreated Then
                Dim created As Boolean = control.Created
            End If

            Try
                Dim secPermission As New UIPermission(UIPermissionWindow.AllWindows)
                secPermission.Assert()

                Dim currentParent As Control = control.Parent

                ' When the parent is unchanged, the control is only re-added if the parent no
                ' longer contains it. The method then returns without touching focus or layout.
                If currentParent Is newParent Then
                    If newParent IsNot Nothing AndAlso newParent.Contains(control) = False Then
                        newParent.Controls.Add(control)
                    End If

                    Me.ResetTreeToolTips(control)

                    Return
                End If

                ' Both flags are read before the move, so the original placement decides whether
                ' the target form is activated afterwards.
                Dim ctrlEnabled As Boolean = Me.IsOnActiveForm(control)
                Dim newParentEnabled As Boolean = Me.IsOnActiveForm(newParent)

                If currentParent IsNot Nothing Then
                    Dim currentForm As Form = currentParent.FindForm()

                    ' Use the internal version of ContainsActiveControl
                    If Me.IsDesignMode = False AndAlso _
                       currentForm IsNot Nothing AndAlso _
                       Me.ContainsActiveControl(control, currentForm) Then

                        Try
                            ' This parses as (currentParent Is currentForm) = False. When the old
                            ' parent is not the form itself, the form's ActiveControl moves to
                            ' that parent, so focus leaves the control before it is detached.
                            If currentParent Is currentForm = False Then
                                CType(currentForm, ContainerControl).ActiveControl = control.Parent
                            End If

                            ' Check to see if the control has an ancestor that is
                            ' a container control and if it does set its active control
                            ' to null since there is a bug in the framework in that
                            ' situation
                            Dim cc As IContainerControl = control.GetContainerControl()

                            If cc IsNot Nothing AndAlso _
                               cc IsNot currentForm AndAlso _
                               ContainsActiveControl(control) Then
                                cc.ActiveControl = Nothing
                            End If
                        Catch
                        End Try

                    End If

                    If newParent Is Nothing Then currentParent.Controls.Remove(control)

                    control.Parent = Nothing
                End If

                If newParent IsNot Nothing Then
                    newParent.SuspendLayout()

                    Dim newForm As Form = newParent.FindForm()

                    ' The form's layout is suspended as well, and both are resumed with False, so
                    ' the add does not trigger an immediate layout pass.
                    If newForm IsNot Nothing Then newForm.SuspendLayout()

                    ' Mono leaves a window added to a parent without one in its hidden holder.
                    If control.IsHandleCreated AndAlso Not newParent.IsHandleCreated Then
                        ' Reading Handle forces the new parent's window to exist before a child
                        ' that already has a window is added to it.
                        Dim junk As IntPtr = newParent.Handle
                    End If

                    newParent.Controls.Add(control)

                    If newForm IsNot Nothing Then
                        newParent.ResumeLayout(False)
                        newForm.ResumeLayout(False)

                        ' The target form is activated at runtime only when the control or the new
                        ' parent was on the active form and some form is currently active.
                        If Me.IsDesignMode = False _
                        AndAlso (ctrlEnabled OrElse newParentEnabled) _
                        AndAlso Form.ActiveForm IsNot Nothing Then

                            newForm.Activate()
                        End If
                    Else
                        newParent.ResumeLayout(False)
                    End If

                Else
                    control.Parent = Nothing
                End If

                ' Have to reset the Tooltip manually
                Me.ResetTreeToolTips(control)

                ' For a TextBox, ScrollBars is set to a different value and then back, for example
                ' None to Both and then None again. The final value is unchanged.
                Dim textBox As TextBox = TryCast(control, TextBox)

                If textBox IsNot Nothing Then
                    Dim currentScrollBars As ScrollBars = textBox.ScrollBars

                    ' This should force the textbox to recreate its handle
                    If currentScrollBars = ScrollBars.None Then
                        textBox.ScrollBars = ScrollBars.Both
                    Else
                        textBox.ScrollBars = ScrollBars.None
                    End If

                    textBox.ScrollBars = currentScrollBars
                End If

                ' Only do this for a usercontrol
                If Not MyBase.DesignMode AndAlso TypeOf Me.HostControl Is UserControl Then
                    Me.RecreateControlHandles(control)
                End If

            Catch
            End Try

        End Sub

        ''' <summary>
        ''' Only controls of the listed types with a created handle are handled. Reflection is tried
        ''' first, and the property toggles are used only when it fails.
        ''' </summary>
        Private Overloads Sub RecreateControlHandles(ByVal control As Control)

            If Not IsHandleRecreationNeeded(control) Then Exit Sub

            If Not ForceRecreateHandle(control) Then
                ForceRecreateHandleManually(control)
            End If
        End Sub

        ''' <summary>
        ''' Fallback used when RecreateHandle cannot be invoked. For each supported type, a property
        ''' that makes the control rebuild its window is changed and then restored, so its visible
        ''' state is unchanged. MonthCalendar instead reassigns its own MonthlyBoldedDates, and
        ''' types not listed are left alone.
        ''' </summary>
        Private Overloads Shared Sub ForceRecreateHandleManually(ByVal control As Control)

            ' Toggle a property of the affected control types so that
            ' their handles get recreated.
            If TypeOf control Is TextBox Then

                Dim textBox As TextBox = TryCast(control, TextBox)

                If textBox IsNot Nothing Then
                    Dim currentScrollBars As ScrollBars = textBox.ScrollBars

                    ' This should force the textbox to recreate its handle
                    If currentScrollBars = ScrollBars.None Then
                        textBox.ScrollBars = ScrollBars.Both
                    Else
                        textBox.ScrollBars = ScrollBars.None
                    End If

                    textBox.ScrollBars = currentScrollBars
                End If

            Else
                If TypeOf control Is TreeView Then

                    ' Toggle the CheckBoxes property.
                    CType(control, TreeView).CheckBoxes = Not CType(control, TreeView).CheckBoxes
                    ' The second negation restores the original CheckBoxes value.
                    CType(control, TreeView).CheckBoxes = Not CType(control, TreeView).CheckBoxes

                Else
                    If TypeOf control Is TrackBar Then

                        Dim trackbar As TrackBar = CType(control, TrackBar)

                        Dim currentTickStyle As TickStyle = trackbar.TickStyle
                        ' TickStyle moves to a different value and back. For example, None becomes
                        ' Both and then None again.
                        If currentTickStyle = TickStyle.None Then
                            trackbar.TickStyle = TickStyle.Both
                        Else
                            trackbar.TickStyle = TickStyle.None
                        End If

                        trackbar.TickStyle = currentTickStyle
                    Else
                        If TypeOf control Is MonthCalendar Then

                            Dim monthCalendar As MonthCalendar = CType(control, MonthCalendar)

                            ' Reassign the monthly bolded dates
                            monthCalendar.MonthlyBoldedDates = monthCalendar.MonthlyBoldedDates
                        Else
                            If TypeOf control Is ListView Then

                                ' Toggle the Scrollable property.
                                CType(control, ListView).Scrollable = Not CType(control, ListView).Scrollable
                                ' Scrollable is negated twice, so it ends with its original value.
                                CType(control, ListView).Scrollable = Not CType(control, ListView).Scrollable

                            Else
                                If TypeOf control Is DateTimePicker Then

                                    CType(control, DateTimePicker).ShowCheckBox = Not CType(control, DateTimePicker).ShowCheckBox
                                    ' ShowCheckBox is negated twice, so it ends with its original
                                    ' value.
                                    CType(control, DateTimePicker).ShowCheckBox = Not CType(control, DateTimePicker).ShowCheckBox
                                Else
                                    If TypeOf control Is RichTextBox Then

                                        Dim textBox As RichTextBox = TryCast(control, RichTextBox)

                                        If textBox IsNot Nothing Then
                                            Dim currentScrollBars As RichTextBoxScrollBars = textBox.ScrollBars

                                            ' This should force the textbox to recreate its handle
                                            If currentScrollBars = RichTextBoxScrollBars.None Then
                                                textBox.ScrollBars = RichTextBoxScrollBars.Both
                                            Else
                                                textBox.ScrollBars = RichTextBoxScrollBars.None
                                            End If

                                            textBox.ScrollBars = currentScrollBars
                                        End If
                                    Else
                                        If TypeOf control Is ToolBar Then

                                            Dim toolbar As ToolBar = CType(control, ToolBar)

                                            ' Toggle the divider
                                            '
                                            toolbar.Divider = Not toolbar.Divider
                                            ' Divider is negated twice, so it ends with its
                                            ' original value.
                                            toolbar.Divider = Not toolbar.Divider

                                        Else
                                            If TypeOf control Is StatusBar Then

                                                Dim statusbar As StatusBar = CType(control, StatusBar)

                                                ' Toggle the SizingGrip
                                                '
                                                statusbar.SizingGrip = Not statusbar.SizingGrip
                                                ' SizingGrip is negated twice, so it ends with its
                                                ' original value.
                                                statusbar.SizingGrip = Not statusbar.SizingGrip

                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Uses the same type list as ForceRecreateHandleManually, and a control without a handle
        ''' has nothing to recreate. RichTextBox derives from TextBoxBase rather than TextBox, so it
        ''' is listed separately.
        ''' </summary>
        Private Overloads Shared Function IsHandleRecreationNeeded(ByVal control As Control) As Boolean

            If control Is Nothing OrElse Not control.IsHandleCreated Then Return False

            Return TypeOf control Is TextBox OrElse _
                   TypeOf control Is TrackBar OrElse _
                   TypeOf control Is MonthCalendar OrElse _
                   TypeOf control Is ListView OrElse _
                   TypeOf control Is RichTextBox OrElse _
                   TypeOf control Is DateTimePicker OrElse _
                   TypeOf control Is StatusBar OrElse _
                   TypeOf control Is ToolBar OrElse _
                   TypeOf control Is TreeView

        End Function

        ''' <summary>
        ''' Invokes the protected Control.RecreateHandle through reflection under an asserted
        ''' ReflectionPermission. A SecurityException or MissingMethodException returns False, so
        ''' the caller falls back to property toggling. Other exceptions propagate.
        ''' </summary>
        Private Overloads Shared Function ForceRecreateHandle(ByVal control As Control) As Boolean
            Dim perm As New ReflectionPermission(ReflectionPermissionFlag.MemberAccess)

            Try
                perm.Assert()
                Const bflags As _
                    BindingFlags = _
                        BindingFlags.Instance Or BindingFlags.InvokeMethod Or _
                        BindingFlags.NonPublic

                control.[GetType]().InvokeMember("RecreateHandle", bflags, Nothing, control, Nothing)

                Return True
            Catch ex As SecurityException
                Return False
            Catch ex As MissingMethodException
                Return False
            End Try
        End Function

        ''' <summary>
        ''' True when the container's ActiveControl is the control or lies inside it. If the active
        ''' control is itself a ContainerControl, its own ActiveControl is checked recursively. For
        ''' example, if control X sits inside a UserControl U that is the form's active control, the
        ''' first test fails, and U's ActiveControl being X gives True.
        ''' </summary>
        Private Overloads Function ContainsActiveControl(ByVal control As Control, ByVal container As ContainerControl) As Boolean
            If control Is Nothing OrElse container Is Nothing Then Return False

            Dim active As Control = container.ActiveControl

            If control Is active OrElse control.Contains(active) Then Return True

            If TypeOf active Is ContainerControl Then
                Return Me.ContainsActiveControl(control, TryCast(active, ContainerControl))
            End If

            Return False
        End Function

        ''' <summary>
        ''' Walks from the nearest container's ActiveControl up through its parents. It returns True
        ''' if the control is on that chain, meaning the active control is the control or one of its
        ''' descendants.
        ''' </summary>
        Private Overloads Shared Function ContainsActiveControl(ByVal control As Control) As Boolean
            Dim ctrlContainer As IContainerControl = control.GetContainerControl()

            'If the container is null, then nothing has the focus so the control
            'doesn't contain the active control.
            If ctrlContainer Is Nothing Then
                Return False
            End If

            Dim activeControl As Control = ctrlContainer.ActiveControl
            While activeControl IsNot Nothing
                ' If one of the parent chain of the active control is the same as the
                ' control, then the active control is contained, so the control contains
                ' the active control.
                If activeControl Is control Then
                    Return True
                End If

                activeControl = activeControl.Parent
            End While

            Return False
        End Function


        ''' <summary>
        ''' Recurses through the control tree and resets the tooltips of each TreeView it finds. The
        ''' children of a TreeView are not visited.
        ''' </summary>
        Friend Sub ResetTreeToolTips(ByVal control As Control)
            If TypeOf control Is TreeView Then
                NativeWindowMethods.ResetTreeTooltips(TryCast(control, TreeView))
                Return
            End If

            For Each ctrl As Control In control.Controls
                Me.ResetTreeToolTips(ctrl)
            Next ctrl
        End Sub

        ''' <summary>
        ''' True when Form.ActiveForm is the control or one of its ancestors. A null control, or no
        ''' active form, gives False.
        ''' </summary>
        Private Function IsOnActiveForm(ByVal control As Control) As Boolean
            Dim activeForm As Form = Form.ActiveForm

            While control IsNot Nothing
                If activeForm Is control Then Return True

                control = control.Parent
            End While

            Return False
        End Function
#End Region ' ReparentControl

#Region "GetAutoHideControlName"
        ''' <summary>
        ''' Uses the host control's Name, so a host named Form1 gives _Form1AutoHideControl.
        ''' </summary>
        Friend Function GetAutoHideControlName() As String
            Dim host As String = DirectCast(Me.HostControl, Control).Name
            Return String.Format("_{0}AutoHideControl", host)
        End Function
#End Region ' GetAutoHideControlName

    End Class

#End Region ' UltraDockManager Class

End Namespace
