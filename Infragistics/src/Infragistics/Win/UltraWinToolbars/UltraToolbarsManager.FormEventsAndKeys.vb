#Region "Imports directives"

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Reflection
Imports System.Resources
Imports System.Security
Imports System.Security.Permissions
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Imports Infragistics.Win
Imports Infragistics.Win.Design
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.UltraWinToolbars



#End Region ' Imports directives

Namespace Infragistics.Win.UltraWinToolbars

    Partial Public Class UltraToolbarsManager
        Inherits UltraComponentControlManagerBase

#Region "AddHandlers and HandleEvents Methods"

        Private Sub OnFormClosed(ByVal sender As Object, ByVal e As EventArgs)
            '  We only need to hook this for when the form is closed so we can
            '  release any floaters that are not floating and set visible to true.
            '  Otherwise, this is irrelevant...
            If sender Is Me.nonManagedActiveMdiChildForm Then
                ' disconnect from the form we are attached to.
                Me.SetNonManagedActiveMdiChildForm(Nothing)
            Else
                ' The parent manager's menus are restored before this form's floating windows are
                ' hidden, so the parent does not keep toolbars merged from a closed child.
                If Not Me.MdiParentManager Is Nothing Then
                    Me.MdiParentManager.RestoreMenus()
                End If

                ' Exit any modal state
                '
                Me.ForceExitEditMode()
                Me.ShowFloatingWindows(False)
            End If
        End Sub

        Private Sub OnFormDeactivate(ByVal sender As Object, ByVal e As EventArgs)
            ' We need to clean out the active Taskpane toolbar.
            ' If the user clicks on a tool on a Taskpane toolbar, we activate that toolbar and
            ' set it as the mgr's active Taskpane toolbar...
            '
            Me.InvalidateActiveTaskPaneToolbar()

            ' Another function for this routine is that when we activate/deactivate a form,
            ' we must let the active tool determine what should happen with it's state.
            '
            Me.CheckActiveForm()

            '  Make sure to hide the tooltip when the form is deactived
            Me.HideToolTip(True)
        End Sub 'OnFormDeactivate

        Private Sub OnFormDisposed(ByVal sender As Object, ByVal e As EventArgs)
            ' Dispose of the floating windows at this time instead of doing it in 
            ' ultratoolbarmanager.dispose since at that point the form might have already
            ' been disposed of.
            '
            Me.DestroyFloatingWindows()
        End Sub

        Private Sub OnFormLayout(ByVal sender As Object, ByVal e As LayoutEventArgs)
            ' UWT414
            ' In case we are being used in the MDI child window, verify the maximize state
            ' of the toolbars when the child window becomes active/deactivated, etc...
            '
            If sender Is Me.nonManagedActiveMdiChildForm Then
                ' The non-managed active MDI child's layout changes can alter its maximize state,
                ' so the toolbars' MDI child window state is checked again.
                Me.CheckMdiChildWindowState()
            Else
                ' BR13308
                ' Don't do CheckMdiChildWindowState in the OnFormLayout if the new toolbar
                ' manager whose child it is is being initialized because CheckMdiChildWindowState
                ' syncs up the toolbars with the mdi parent's. This is very undesirable 
                ' because CheckMdiChildWindowState is called for each toolbars manager
                ' being added to the dock container. With each call to CheckMdiChildWindowState
                ' we are syncing up the toolbars between mdi parent's and that child's 
                ' toolbars manager toolbars. The end result of this is that if the child 
                ' toolbar managers contained more toolbars than the parent's (as is typically
                ' the case because the mdi child's contain the child specific toolbars too),
                ' the end result will contain those extra toolbars in the mdi parent.
                ' 
                If (Not Me._mdiParentManager Is Nothing) Then
                    ' Syncing with the parent happens only when no child is still initializing and
                    ' this manager is the parent's active child. A child that is still being
                    ' created instead asks the parent to restore its menus before merging.
                    If Nothing Is Me._mdiParentManager.NewMdiChildInitializing _
                        AndAlso Me._mdiParentManager.ActiveMdiChildManager Is Me Then
                        ' If this toolbars manager is not in the process of being created 
                        ' then check the mdi child window state.
                        '
                        Me._mdiParentManager.CheckMdiChildWindowState()
                    ElseIf Me._mdiParentManager.NewMdiChildInitializing Is Me Then
                        ' First restore MDI parent's menus to merge the toolbars by calling
                        ' RestoreMenus() on the parent's toolbar manager
                        '
                        Me._mdiParentManager.RestoreMenus()
                    End If
                End If
            End If
        End Sub

        Private Sub OnFormLoad(ByVal sender As Object, ByVal e As EventArgs)
            ' The Try/Finally ensures formLoadProcessingDone is set even when the early merge
            ' return or an exception leaves the method.
            Try
                If TypeOf sender Is Form Then
                    ' Load has fired, so the handlers hooked to finish initialization through the
                    ' form or user control are no longer needed.
                    UnhookEndInitForm()
                ElseIf TypeOf sender Is UserControl Then
                    UnhookEndInitUserControl()
                End If

                Dim theForm As Form = TryCast(sender, Form)

                If theForm Is Nothing Then
                    theForm = Me.FindForm()
                Else
                    ' UWT261
                    ' The mdiClientSubClasser was not being attached when the mdi child gets initialized. 
                    ' This is because the CheckIfMdiClientSubclasserNeeded method was using the dockwithincontainer
                    ' property to determine whether to instantiate the mdiclient subclasser. The happened to be
                    ' null at that time. Added code to do that in OnFormLoad event by passing in the form.
                    '
                    Me.CheckIfMdiClientSubclasserNeeded(theForm)
                End If
                Me.HookFormEvents()

                ' A mergeable child whose MDI parent also has a mergeable manager returns early.
                ' It skips dock area initialization, element dirtying and the message filter,
                ' because its toolbars are merged into the parent. The Finally block still marks
                ' load processing as done.
                If Not theForm Is Nothing AndAlso Me.MdiMergeable AndAlso theForm Is Me._dockWithinContainer Then
                    Try
                        ' The assertion lets MdiParent be read under partial trust. Any failure is
                        ' swallowed, and the form is then treated as not merged and initialized
                        ' normally.
                        Dim uiPermission As New UIPermission(UIPermissionWindow.SafeTopLevelWindows)
                        uiPermission.Assert()

                        Dim mdiParent As Form = theForm.MdiParent
                        If mdiParent IsNot Nothing Then
                            Dim mdiParentManager As UltraToolbarsManager = UltraToolbarsManager.FromForm(mdiParent)
                            If mdiParentManager IsNot Nothing AndAlso mdiParentManager.MdiMergeable Then
                                Me.hasBeenMergedAtLeastOnce = True
                                Return
                            End If
                        End If
                    Catch

                    End Try
                End If

                Me.InitializeDockAreaToolbars()

                Me.DirtyAllElements()

                ' UWT55
                ' Moved the message filter adding here from ConnectControl.
                ' 
                Me.AddMessageFilter()

                ' If the form is modal, then the floating windows enabled state needs
                ' to be toggled and the owners need to be changed. This need to be done
                ' after the form is loaded.
                '
                If Not theForm Is Nothing AndAlso theForm.Modal _
                    AndAlso Not Me.floatingWindows Is Nothing AndAlso Me.floatingWindows.Count > 0 Then

                    ' Use Begin Invoke so the floating windows don't go in the popup state when
                    ' something in the OnLoad causes the form to lose focus or gain focus.
                    '
                    Me._dockWithinContainer.BeginInvoke(New MethodInvoker(AddressOf Me.ToggleFloatingWindowEnabledSettings))
                End If
            Finally
                ' BR07788
                ' Set the formLoadProcessingDone flag when the load code is done, even
                ' when an exception happens, so this flag is set and the CheckIfFormLoaded
                ' stops getting called. This is a performane optimization.
                '
                Me.formLoadProcessingDone = True
            End Try
        End Sub

        Private Sub OnFormMdiChildActivated(ByVal sender As Object, ByVal e As EventArgs)
            ' Only a toolbars manager whose container control is an actual form updates
            ' the active mdi child manager.
            '
            If Not TypeOf Me._dockWithinContainer Is Form Then
                Return
            End If

            Dim containerControl As Control = Me._dockWithinContainer
            ' Layout of the container is suspended while the active child manager changes. The
            ' toolbar swap then triggers a single layout pass when ResumeLayout(True) runs.
            containerControl.SuspendLayout()
            ' The flag is reset in the Finally so an exception from
            ' InternalSetActiveMdiChildManager cannot leave the manager thinking an MDI child
            ' activation is still running.
            Me.isInMdiChildActivate = True
            Try
                Me.InternalSetActiveMdiChildManager(Nothing, True, True)
            Finally
                Me.isInMdiChildActivate = False
            End Try
            containerControl.ResumeLayout(True)
        End Sub

        Private Sub OnFormMenuStart(ByVal sender As Object, ByVal e As EventArgs)
            Me.ForceExitEditMode()
        End Sub

        Private Sub OnFormMove(ByVal sender As Object, ByVal e As EventArgs)
            ' Exit any modal state
            '
            Me.ForceExitEditMode()
        End Sub

        Private Sub OnFormPaint(ByVal sender As Object, ByVal pe As PaintEventArgs)
            Me.EvaluateToolbarVisibility()
        End Sub

        Private Sub OnFormParentChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            ' A manager that is already merged with a parent manager ignores further parent
            ' changes, so the MDI parent hooks and the child registration happen only once.
            If Not Me._mdiParentManager Is Nothing Then
                Return
            End If

            Dim theForm As System.Windows.Forms.Form = TryCast(sender, Form)
            If (Not theForm Is Nothing) Then
                ' Hook up the mdi parent events and, if the form is parented to an
                ' mdi client, let the mdi parent's toolbars manager know about this
                ' new child.
                '
                Try
                    Dim uiPermission As New UIPermission(UIPermissionWindow.SafeTopLevelWindows)
                    uiPermission.Assert()

                    Me.HookMdiParentEvents(theForm.MdiParent)

                    ' The parent manager is told about the child only after the form is actually
                    ' hosted in a created MdiClient, whose handle is passed along.
                    If TypeOf theForm.Parent Is MdiClient AndAlso theForm.Parent.IsHandleCreated Then
                        Dim mdiParent As Form = theForm.MdiParent
                        If Not mdiParent Is Nothing Then
                            Dim mdiParentManager As UltraToolbarsManager = UltraToolbarsManager.FromForm(mdiParent)
                            If Not mdiParentManager Is Nothing Then
                                ' The parent link is stored only when both managers allow merging.
                                ' The parent is notified of the initializing child in either case.
                                If Me._mdiMergeable AndAlso mdiParentManager.MdiMergeable Then
                                    Me._mdiParentManager = mdiParentManager
                                End If
                                mdiParentManager.OnNewMdiChildInitializing(Me, theForm.Parent.Handle)
                            End If
                        End If
                    End If
                Catch

                End Try
            End If
        End Sub

        Private Sub OnFormResize(ByVal sender As Object, ByVal e As EventArgs)
            ' Exit any modal state
            '
            Me.ForceExitEditMode()
        End Sub

        Private Sub OnFloatingToolbarFadeTimer(ByVal sender As Object, ByVal e As EventArgs)
            ' Check fot the tiemr state first.
            '
            Me.CheckFloatingToolbarFadeTimerState()

            ' Notify all the floating windows about one tick. This will notify them to transport any appearance changes.
            ' 
            Me.NotifyFloatingWindowsOfToolbarFadeTimerChange()
        End Sub

        Private Sub OnManagerAddedAfterLoad()
            ' This is marked done before the early returns below, so dock area toolbars are not
            ' initialized again later.
            Me.dockAreaToolbarsInitialized = True

            ' If we already have a dockwithincontainer defined then we are done
            ' or there is no site... 
            '
            If Not Me._dockWithinContainer Is Nothing OrElse Me.Site Is Nothing Then
                Return
            End If

            Dim working_form As Control = Nothing
            Dim managerInContainer As UltraToolbarsManager

            Dim host As IDesignerHost = TryCast(CType(Me.Site, IServiceProvider).GetService(GetType(IDesignerHost)), IDesignerHost)

            If Not host Is Nothing AndAlso Not host.Loading Then
                ' listen to the designer's activated and deactivated events
                '
                AddHandler host.Activated, AddressOf Me.OnDesignerHost_Activated

                ' UWT612
                '
                AddHandler host.Deactivated, AddressOf Me.OnDesignerHost_Deactivated

                ' Search for a valid container control to use as a parent
                ' for the utm
                Dim i As Integer = 0
                ' The first ContainerControl among the designer's components is chosen. If none
                ' exists, working_form ends as the last component's Control cast, which is why it
                ' is checked again below.
                While i < host.Container.Components.Count
                    working_form = TryCast(host.Container.Components(i), Control)

                    If Not working_form Is Nothing Then
                        If TypeOf working_form Is ContainerControl Then
                            Exit While
                        End If
                    End If

                    i += 1
                End While

                If working_form Is Nothing OrElse Not TypeOf working_form Is ContainerControl Then
                    Return
                End If

                ' Now check whether there is already a manager in the container
                Dim alreadyHasManager As Boolean = False
                Dim w As Integer = 0
                While w < host.Container.Components.Count

                    managerInContainer = TryCast(host.Container.Components(w), UltraToolbarsManager)
                    ' Another manager is already docked within this container, so the user chooses
                    ' a different one unless the choice dialog has been suppressed.
                    If Not managerInContainer Is Nothing AndAlso (managerInContainer.DockWithinContainer Is working_form) Then
                        alreadyHasManager = True
                        Exit While
                    End If

                    w += 1
                End While

                ' If a utm is already found then let the user pick the container
                If alreadyHasManager Then
                    ' UWT602
                    ' since this code can be triggered via DesignerSerialization
                    ' lets check if the user hasn't suppressed the resolution dialog
                    Dim suppressResolutionDialog As Boolean = False
                    Try
                        ' The registry read runs under an asserted permission. Any failure leaves
                        ' the dialog enabled, and a missing value reads as False.
                        Dim rp As New System.Security.Permissions.RegistryPermission(RegistryPermissionAccess.AllAccess, Registry.CurrentUser.Name)
                        rp.Assert()

                        Dim key As RegistryKey = Registry.CurrentUser.CreateSubKey(UltraToolbarsManager.REG_KEY)
                        If Not key Is Nothing Then
                            suppressResolutionDialog = Convert.ToBoolean(key.GetValue("SuppressDockWithinContainerResolutionDialog", False))
                            key.Close()
                        End If

                    Catch
                    End Try
                    If suppressResolutionDialog Then
                        Return
                    Else
                        Dim dockDialog As New ResolveDockWithinContainerDialog(Me)
                        dockDialog.ShowDialog()
                        ' Cancelling the dialog leaves no selection, and the manager then stays
                        ' without a container.
                        If Not dockDialog.SelectedDockWithinContainer Is Nothing Then
                            ' parent it
                            working_form = dockDialog.SelectedDockWithinContainer
                            dockDialog.Close()
                            dockDialog.Dispose()
                        Else
                            dockDialog.Close()
                            dockDialog.Dispose()
                            Return
                        End If
                    End If
                End If

                ' The transaction groups the container changes into one designer undo unit.
                ' Changing and Changed bracket the Controls property, so the designer sees the
                ' dock areas that were added.
                Dim t As DesignerTransaction = host.CreateTransaction()

                Dim member As MemberDescriptor = TypeDescriptor.GetProperties(working_form)("Controls")
                Dim changeSvc As IComponentChangeService = TryCast(CType(host, IServiceProvider).GetService(GetType(IComponentChangeService)), IComponentChangeService)

                If Not changeSvc Is Nothing AndAlso Not member Is Nothing Then
                    changeSvc.OnComponentChanging(working_form, member)
                End If
                Try
                    Me.CheckForFillControl(working_form)
                    Me.CreateDockingAreas(working_form)
                    Me.InitializeDockWithinContainer(working_form)
                    Me.NotifyPropChange(PropertyIds.DockWithinContainer)
                Finally
                    ' Changed is raised in the Finally so it always pairs with the Changing raised
                    ' before the Try.
                    If Not changeSvc Is Nothing AndAlso Not member Is Nothing Then
                        changeSvc.OnComponentChanged(working_form, member, Nothing, Nothing)
                    End If
                End Try

                If Not t Is Nothing Then
                    t.Commit()
                End If
            End If
        End Sub


        Private Sub OnModalFormLoad(ByVal sender As Object, ByVal e As EventArgs)
            ' BR02910 BR03148
            ' We need to re-evaluate FloatingWindowsEnabled state every time the form loads.
            '
            Dim form As Form = TryCast(sender, Form)
            ' Only a live modal form needs its floating windows' enabled state re-evaluated.
            If Not form.Modal OrElse form.IsDisposed OrElse form.Disposing Then
                Return
            End If

            ' BeginInvoke needs a window handle, so without one the work waits for HandleCreated.
            If form.IsHandleCreated Then
                form.BeginInvoke(New MethodInvoker(AddressOf Me.ResetFloatingWindowsEnabledState))
            Else
                AddHandler form.HandleCreated, AddressOf Me.OnModalFormHandleCreated
                ' Disposed is hooked as well, so both handlers are removed even if the form is
                ' disposed before a handle is ever created.
                AddHandler form.Disposed, AddressOf Me.OnModalFormDisposed
            End If
        End Sub

        Private Sub OnModalFormHandleCreated(ByVal sender As Object, ByVal e As EventArgs)
            ' BR02910 BR03148
            ' Use Begin Invoke so the floating windows don't go in the popup state when
            ' something in the OnLoad causes the form to lose focus or gain focus.
            '
            Dim form As Form = TryCast(sender, Form)
            ' The handlers are one-shot and removed first, so recreating the handle later does not
            ' queue the reset again.
            RemoveHandler form.HandleCreated, AddressOf Me.OnModalFormHandleCreated
            RemoveHandler form.Disposed, AddressOf Me.OnModalFormDisposed

            form.BeginInvoke(New MethodInvoker(AddressOf Me.ResetFloatingWindowsEnabledState))
        End Sub

        Private Sub OnModalFormDisposed(ByVal sender As Object, ByVal e As EventArgs)
            Dim form As Form = TryCast(sender, Form)
            RemoveHandler form.HandleCreated, AddressOf Me.OnModalFormHandleCreated
            RemoveHandler form.Disposed, AddressOf Me.OnModalFormDisposed
        End Sub

        Private Sub OnMouseHookMessageReceived(ByVal sender As Object, ByVal e As UltraToolbarsManager.MouseHookEventArgs)
            ' UWT552
            ' There is no need to process the message further if the customize dialog is an
            ' in-place customizer and the hook code is not zero.
            '
            If TypeOf Me.CustomizeDialog Is Infragistics.Win.UltraWinToolbars.Design.InPlaceCustomizer _
                AndAlso e.HookCode <> 0 Then
                Return
            End If

            ' Don't process the mouse action when the customize dialog is being closed (not 
            ' destroyed but closed).
            '
            If Not Me._customizeDialog Is Nothing AndAlso Not Me._customizeDialog.IsEnabled Then
                Return
            End If

            ' UWT614
            ' While the customize dialog is up, keep the arrow cursor when the mouse
            ' is over the form itself.
            '
            Dim form As Form
            ' While the customize dialog is open at run time, mouse messages aimed at the form's
            ' own window are swallowed and the cursor stays an arrow.
            If Not Me._customizeDialog Is Nothing AndAlso Not Me.DesignMode Then
                form = Me.FindForm()
                If Not form Is Nothing AndAlso _
                    Not Me.DesignMode AndAlso form.Handle = e.Hwnd Then
                    e.EatMessage = True
                    Cursor.Current = Cursors.Arrow
                End If
            End If

            ' BR03909
            ' If a tool or toolbar is being dragged or resized, or there is no customize
            ' dialog, don't process the mouse action.
            '
            If Not Me._toolBeingDragged Is Nothing _
                OrElse Not Me._toolBeingResized Is Nothing _
                OrElse Not Me.toolbarBeingDragged Is Nothing _
                OrElse Me._customizeDialog Is Nothing Then
                Return
            End If

            Dim action As UltraToolbarsManager.MouseAction = GetMouseActionFromMouseMessage(e)
            Dim dockAreaElement As ControlUIElementBase = Me.DockAreaElementFromScreenPoint(e.Point)
            Dim hwnd As IntPtr = Me.WindowFromPoint(e.Point)

            Dim mouseButton As MouseButtons = GetMouseButtonFromMouseMessage(e.MessageId)

            If action = MouseAction.MouseDown Then
                ' BR07543
                ' If the mouse is over a popup menu of the customizer, then don't close the
                ' customizer's context menus.
                '
                If Me.CustomizeDialog.IsPointOverPopupMenu(e.Point) Then
                    Return
                End If

                ' Close the popup context menus within the customize dialog.
                '
                Me.CustomizeDialog.CloseToolContextMenus()
            End If

            ' BR07543
            ' If mouse is over the customizer or its open sub forms, then don't process
            ' the mouse action.
            '
            If Not Me._customizeDialog Is Nothing Then
                If Me._customizeDialog.IsCustomizeDialogHandle(hwnd) OrElse _
                    Me._customizeDialog.IsPointOverCustomizer(e.Point) Then
                    Return
                End If

                If Me._customizeDialog.IsPointInCurrentOpenSubForm(e.Point) Then
                    Return
                End If
            End If

            ' BR03909
            ' Also set the current cursor to the appropriate resize cursor.
            '
            Dim ctrl As Control
            If action = MouseAction.MouseMove _
                AndAlso Nothing Is Me.ToolBeingDragged AndAlso Nothing Is Me.ToolBeingResized _
                AndAlso Not dockAreaElement Is Nothing Then
                ctrl = dockAreaElement.Control

                If ctrl Is Nothing OrElse ctrl.IsDisposed OrElse ctrl.Disposing Then
                    Return
                End If

                ' Get the element at the specified point.
                '
                Dim element As UIElement = dockAreaElement.ElementFromPoint(ctrl.PointToClient(e.Point))
                Dim point As Point = ctrl.PointToClient(e.Point)

                ' If the element is the grab handle and the left button is the mouse button,
                ' then set the capture.
                '
                If TypeOf element Is GrabHandleUIElement AndAlso mouseButton = MouseButtons.Left Then
                    Me.SetCustomizeDialogCapture(True)

                    ' Set the cursor to the element's cursor.
                    '
                    Cursor.Current = element.Cursor

                    Return
                End If

                Dim tool As ToolBase = Nothing
                ' The walk climbs from the element under the mouse to the first one that carries a
                ' ToolBase context. If none does, element ends at dockAreaElement and tool stays
                ' Nothing.
                While element IsNot dockAreaElement
                    tool = TryCast(element.GetContext(GetType(ToolBase), False), ToolBase)
                    If Not tool Is Nothing Then
                        Exit While
                    End If
                    element = element.Parent
                End While

                ' Allow the resizing of tools whose width can be set.
                '
                If Not tool Is Nothing AndAlso Me.CustomizingTool(tool) AndAlso tool.CanSetToolWidth _
                    AndAlso element.PointInAdjustableArea(point) Then
                    Me.SetCustomizeDialogCapture(True)

                    ' Set the proper cursor.
                    '
                    Cursor.Current = Me.GetAppropriateResizeCursor(element, point)

                    Return
                ElseIf Me.CustomizeDialogHasCapture AndAlso _
                    (System.Windows.Forms.Control.MouseButtons And MouseButtons.Left) <> MouseButtons.Left Then
                    Me.SetCustomizeDialogCapture(False)
                End If
            End If

            If Not dockAreaElement Is Nothing AndAlso Me.Customizing AndAlso (Not Me.CustomizeDialog Is Nothing) Then
                Dim ctl As Control = dockAreaElement.Control

                If Not ctl Is Nothing AndAlso Not ctl.IsDisposed AndAlso Not ctl.Disposing Then
                    ' Walk up from the element under the mouse to the first toolbar, floating
                    ' caption or task pane toolbar element and let the customize dialog know.
                    '
                    Dim element As UIElement = dockAreaElement.ElementFromPoint(ctl.PointToClient(e.Point))
                    While Not element Is Nothing
                        If TypeOf element Is ToolbarUIElement Then
                            Select Case action
                                Case MouseAction.MouseDown
                                    Dim toolbar As UltraToolbar = DirectCast(element, ToolbarUIElement).Toolbar
                                    ' A click on a toolbar hosted in a task pane is reported as a
                                    ' click on the owning task pane toolbar.
                                    If (toolbar IsNot Nothing) AndAlso (toolbar.OwningTaskPaneToolbar IsNot Nothing) Then
                                        toolbar = toolbar.OwningTaskPaneToolbar
                                    End If

                                    Me.CustomizeDialog.OnToolbarClicked(toolbar)
                                Case MouseAction.MouseDoubleClick
                                    DirectCast(element, ToolbarUIElement).ProcessDoubleClick()
                            End Select
                            Exit While
                        End If

                        ' If the user clicks in the caption area of the floating toolbar, then
                        ' make the toolbar name go bold in the customize dialog.
                        '
                        If TypeOf element Is FloatingToolbarCaptionAreaUIElement Then
                            Select Case action
                                Case MouseAction.MouseDown
                                    ' A floating caption area exists only inside a
                                    ' FloatingToolbarWindow, so the control is cast to that to get
                                    ' the toolbar.
                                    Me.CustomizeDialog.OnToolbarClicked(CType(ctl, FloatingToolbarWindow).Toolbar)
                                Case MouseAction.MouseDoubleClick
                                    ' BR20768
                                    ' Only process the double click of the left mouse button.
                                    ' 
                                    If mouseButton <> MouseButtons.Left Then
                                        Exit Select
                                    End If

                                    DirectCast(element, FloatingToolbarCaptionAreaUIElement).ProcessDoubleClick()
                            End Select
                            Exit While
                        End If

                        If TypeOf element Is TaskPaneToolbarUIElement Then
                            Select Case action
                                Case MouseAction.MouseDown
                                    Me.CustomizeDialog.OnToolbarClicked(DirectCast(element, TaskPaneToolbarUIElement).Toolbar)
                                Case MouseAction.MouseDoubleClick
                                    DirectCast(element, TaskPaneToolbarUIElement).ToolbarElement.ProcessDoubleClick()
                            End Select
                            Exit While
                        End If

                        element = element.Parent
                    End While
                End If
            End If

            ' With the in-place customizer, mouse downs are forwarded only when they land on an
            ' adjustable area of an element.
            If TypeOf Me.CustomizeDialog Is Infragistics.Win.UltraWinToolbars.Design.InPlaceCustomizer Then
                ' BR04259
                ' In in-place customization mode only continue when the point is over
                ' an adjustable area of an element.
                Dim isPointOverAnElement As Boolean = False

                If Not dockAreaElement Is Nothing AndAlso Not dockAreaElement.Control Is Nothing AndAlso dockAreaElement.Control.IsHandleCreated Then
                    Dim pt As Point = dockAreaElement.Control.PointToClient(e.Point)
                    Dim elem As UIElement = dockAreaElement.ElementFromPoint(pt)
                    isPointOverAnElement = Not elem Is Nothing AndAlso elem.PointInAdjustableArea(pt)
                End If

                If Not isPointOverAnElement Then
                    Return
                End If
            End If

            ' BR03590
            ' When in customization mode, we need to pretend as if the toolbar was 
            ' clicked so that the focus and mdi active state tracking of the toolbar
            ' managers work properly.
            '
            If action = MouseAction.MouseDown AndAlso Not dockAreaElement Is Nothing Then
                Dim clientPoint As Point = dockAreaElement.Control.PointToClient(e.Point)
                ' The synthetic event reports one click and a zero wheel delta, in dock area
                ' client coordinates.
                Me.ProcessToolbarMouseDownWhileCustomizing(dockAreaElement, New MouseEventArgs(mouseButton, 1, clientPoint.X, clientPoint.Y, 0))
            End If
        End Sub

        Private Sub OnMdiChildFormClosed(ByVal sender As Object, ByVal e As EventArgs)
            ' a child is always responsible for removing itself from the 
            ' 'nonmanagedmdichildform', but we can't count on the order in which
            ' events are fired: MdiChild-Dispose ANDOR Form-Closed
            '
            If sender Is Me.nonManagedActiveMdiChildForm Then
                Me.SetNonManagedActiveMdiChildForm(Nothing)
            End If
        End Sub 'OnMdiChildFormClosed

        Private Sub OnMdiParentFormActivationChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' BR14958
            ' When this manager is not merged with an mdi parent manager, but its form
            ' is an mdi child, then update the floating windows and active state when
            ' the mdi parent form is activated or deactivated.
            '
            If Nothing Is Me.MdiParentManager Then
                Dim theForm As Form = Me.FindForm()
                If Not theForm Is Nothing AndAlso Not theForm.MdiParent Is Nothing Then
                    If Me.IsFormActive Then
                        ' Exit any modal state
                        '
                        Me.ForceExitEditMode()
                        Me.ShowFloatingWindows(Me.Visible)
                    Else
                        Me.CheckActiveForm()
                    End If
                End If
            End If
        End Sub  'OnMdiParentFormActivationChanged


        ''' <summary>
        ''' The parent's redrawing stays off from this point until VerifyRedrawOn runs from the
        ''' posted BeginInvoke below. This avoids flicker while the child's toolbars are merged in.
        ''' </summary>
        Private Sub OnNewMdiChildInitializing(ByVal childManager As UltraToolbarsManager, ByVal mdiClientHandle As IntPtr)
            ' keep around this child's toolbars manager
            Me._newMdiChildInitializing = childManager

            ' NOTE: at this point we are assuming that 'childManager' is
            ' not the Form's manager...

            ' BR15412
            ' Suspend redrawing until the new child has been initialized.
            '
            Me.SetRedraw(False)

            ' TFS12033
            ' It is possible that the form has not been loaded yet and the CheckIfMdiClientSubClasserNeeded
            ' may not have been called yet, so call it here.
            If Me._mdiClientSubClasser Is Nothing Then
                Me.CheckIfMdiClientSubclasserNeeded(Me.FindForm())
            End If

            ' A failed assertion is ignored; the handle work below still runs.
            Try
                Dim permission As New SecurityPermission(SecurityPermissionFlag.UnmanagedCode)
                permission.Assert()
            Catch
            End Try

            If Not (Me._dockWithinContainer Is Nothing) AndAlso Not Me._dockWithinContainer.IsDisposed AndAlso Not Me._dockWithinContainer.Disposing Then
                ' Reading Handle forces the container's handle to be created. The handle must
                ' exist for the parent's message processing to see the child's windows, and for
                ' the BeginInvoke that follows.
                If Not Me._dockWithinContainer.IsHandleCreated Then
                    'NOTE: * force mdi parent creation so logic in mdiparent's msgproc() will get processed and can intercept some handles
                    Dim ptrFormHandle As IntPtr = Me._dockWithinContainer.Handle
                End If

                ' UWT837
                '
                Me._dockWithinContainer.BeginInvoke(New MethodInvoker(AddressOf Me.VerifyRedrawOn))
            End If
        End Sub 'OnNewMdiChildInitializing

        Private Sub OnOwnedFormDeactivate(ByVal sender As Object, ByVal e As EventArgs)
            Dim frm As Form = TryCast(sender, Form)
            If Not frm Is Nothing Then
                ' The Deactivate handler is one-shot. It is hooked again below only if the form is
                ' still active, for the next owned form.
                RemoveHandler frm.Deactivate, AddressOf Me.OnOwnedFormDeactivate
            End If

            Me.activeOwnedForm = Nothing

            ' BR07534
            ' We need to clean out the active Taskpane toolba.
            ' If the user clicks on a tool on a Taskpane toolbar, we activate that toolbar and
            ' set it as the mgr's active Taskpane toolbar...
            '
            Me.InvalidateActiveTaskPaneToolbar()

            If Me.IsFormActive Then
                Me.HookOwnedFormDeactivateEvent()
            Else

                Me.CheckActiveForm()
            End If
        End Sub

        Private Sub OnThemeChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' The cached expand button is disposed and cleared when the theme changes, so an
            ' instance built for the previous theme is not kept.
            If Not Me.menuExpandButton2003 Is Nothing Then
                Me.menuExpandButton2003.Dispose()
                Me._menuExpandButton2003 = Nothing
            End If
        End Sub

        Private Sub OnUserPreferenceChanged(ByVal sender As Object, ByVal e As Microsoft.Win32.UserPreferenceChangedEventArgs)
            ' Handle window metrics change
            ' 
            If e.Category = UserPreferenceCategory.Window Then
                ' If menu font is changed, reset the state info.
                '
                Me._menuFont = Nothing

                ' Dirty the toolbars area since non client paint metrics change can affect
                ' the menubar height.
                '
                Me.DirtyAllElements()
            End If
        End Sub


#End Region ' AddHandlers and HandleEvents Methods

        ''' <summary>
        ''' Processes the escape key.
        ''' </summary>
        ''' <param name="passToPopupContainer">If true, then the key is passed to a popup control 
        ''' container if it has focus within it. In that case, false is returned which indicates 
        ''' then key was not processed.</param>
        ''' <returns>True if the message was processed. This function will return false if
        ''' there is an in place editor active or the containedControl of the popup control
        ''' has focus.</returns>
        Friend Function ProcessEscapeKey(ByVal passToPopupContainer As Boolean) As Boolean
            Return Me.ProcessEscapeKey(passToPopupContainer, True)
        End Function

        ''' <summary>
        ''' Processes the escape key.
        ''' </summary>
        ''' <param name="passToPopupContainer">If true, then the key is passed to a popup control 
        ''' container if it has focus within it. In that case, false is returned which indicates 
        ''' then key was not processed.</param>
        ''' <param name="ensureFormIsActive">If true, IsFormActive is checked before processing
        ''' the key.</param>
        ''' <returns>True if the message was processed. This function will return false if
        ''' there is an in place editor active or the containedControl of the popup control
        ''' has focus.</returns>
        Friend Function ProcessEscapeKey(ByVal passToPopupContainer As Boolean, ByVal ensureFormIsActive As Boolean) As Boolean
            ' Callers that pass ensureFormIsActive as false let the key be processed even when the
            ' form is not active.
            If ensureFormIsActive AndAlso Not Me.IsFormActive Then
                Return False
            End If

            ' BR10043 UWT1083
            ' Escape key should not be processed here while a toolbar is being dragged.
            '
            If Not Me.toolbarBeingDragged Is Nothing Then
                Return False
            End If

            ' If there is an in-place editor active then cancel the edit operation
            '
            If Not Me.toolBeingEdited Is Nothing Then
                Dim editor As EmbeddableEditorBase = Me.toolBeingEdited.Editor

                If (Not editor Is Nothing) Then
                    ' If the editor wants to process the escape key itself, then let it.
                    '
                    If editor.IsInputKey(Keys.Escape) Then
                        Return False
                    End If

                    ' When passing to a popup container, an active editor leaves Escape
                    ' unprocessed even if it is not in edit mode.
                    If passToPopupContainer Then
                        Return False
                    ElseIf editor.IsInEditMode Then
                        If editor.IsDroppedDown Then
                            ' if the editor has dropdown open then close that
                            '
                            editor.CloseUp()
                        Else
                            ' otherwise exit the edit mode
                            '
                            editor.ExitEditMode(False, False)
                        End If

                        Return True
                    End If
                End If
            End If

            Dim popupControl As PopupControlBase = Me.CurrentPopupControl
            If Not popupControl Is Nothing Then
                ' If the popup control's container widget has focus then escape key will be
                ' processed by that widget instead of the toolbars manager so just return
                ' false without doing anything.
                '
                Dim coms As PopupControlContainerAgent = TryCast(popupControl.MenuAgent, PopupControlContainerAgent)
                If Not coms Is Nothing AndAlso passToPopupContainer _
                    AndAlso coms.ContainedControl.ContainsFocus Then
                    Return False
                End If

                ' If the current menu agent is a tool agent then reset the popuptool's
                ' autodropdownmode to false if we are closing
                '
                Dim popupTool As PopupToolBase = Nothing

                Dim agent As MenuAgentBase = popupControl.MenuAgent
                If TypeOf agent Is PopupToolAgentBase Then
                    popupTool = CType(agent, PopupToolAgentBase).PopupTool
                End If

                ' UWT873 UWT1815
                ' Reset the allowToolbarCaptureRelease flag while closing the dropdown.
                ' 
                Me.allowToolbarCaptureRelease = False
                Try
                    ' Close The menu
                    '
                    agent.CloseDropDown(False)
                Finally
                    Me.allowToolbarCaptureRelease = True
                End Try

                ' When a popup tool closes, the autodropdownmode of the popup tool should
                ' be reset to false. Also set the active tool to the popup tool if it's
                ' attached to a parent tool so that the user can use left arrow key to 
                ' navigate back to the menu that owns the parent tool.
                '
                ' --------------------------------------------------------------------------
                If Not popupTool Is Nothing AndAlso popupTool.OwnerIsToolbarInternal Then
                    popupTool.OwningToolbarInternal.AutoDropDownMode = False
                    If Not popupTool.AttachedParentTool Is Nothing Then
                        Me.InternalSetActiveTool(popupTool.AttachedParentTool, True, False)
                    Else
                        Me.InternalSetActiveTool(popupTool, True, False)
                    End If
                End If
                ' --------------------------------------------------------------------------

                Return True
            ElseIf Not Me.ToolbarWithCapture Is Nothing Then
                ' Release the toolbar capture.
                '
                Me._toolbarWithCapture = Nothing

                ' UWT1841
                ' Also set the active tool to null in this case.
                '
                If Not Me._activeTool Is Nothing Then
                    Me.InternalSetActiveTool(Nothing, False, False)
                End If

                Return True
            End If

            Return False
        End Function 'ProcessEscapeKey

        ''' <summary>
        ''' Processes mnemonics.
        ''' </summary>
        ''' <param name="charCode">Char code to process.</param>
        ''' <returns>True if processed. False if not.</returns>
        Friend Function ProcessMnemonic(ByVal charCode As Char) As Boolean
            If Not Me.IsFormActive Then
                Return False
            End If

            ' UWT941
            ' If edit mode is active, then don't process the mnemonic unless only
            ' the alt key is pressed.
            '
            ' --------------------------------------------------------------------------------
            If Not Me.toolBeingEdited Is Nothing Then
                Dim editor As EmbeddableEditorBase = Me.toolBeingEdited.Editor
                ' While an editor is in edit mode, a mnemonic is processed only when Alt is the
                ' sole modifier. Other characters are left for the editor.
                If (Not editor Is Nothing) AndAlso editor.IsInEditMode AndAlso _
                System.Windows.Forms.Control.ModifierKeys <> Keys.Alt Then
                    Return False
                End If
            End If
            ' --------------------------------------------------------------------------------

            Dim controlContainer As PopupControlBase = Me.CurrentPopupControl
            If Not controlContainer Is Nothing Then
                ' If a popup is active then let its menu agent process the mnemonic
                '
                Return controlContainer.MenuAgent.ProcessMnemonic(charCode)
            End If

            Dim tools As ArrayList = Nothing
            ' BR02011
            ' The tools that match the mnemonic get OnMnemonicPressed, which performs the
            ' default mnemonic processing.
            ' 
            ' ------------------------------------------------------------------------------
            If System.Windows.Forms.Control.ModifierKeys <> Keys.Alt Then
                ' Without the alt key, process mnemonics only on the tools belonging to the
                ' toolbar with capture.
                '
                If Me.ToolbarWithCapture Is Nothing _
                    AndAlso Me.CurrentPopupControl Is Nothing Then
                    Return False
                End If

                tools = New ArrayList

                Me.ToolbarWithCapture.GetToolsThatMatchMnemonic(charCode, tools)
                ' ------------------------------------------------------------------------------
            Else
                ' If the alt key is pressed, then process the mnemonics for all the tools
                ' in all the toolbars
                '
                tools = New ArrayList

                Dim tb As UltraToolbar
                ' With Alt held, every toolbar is searched, and matches are collected in toolbar
                ' order.
                For Each tb In Me.Toolbars
                    tb.GetToolsThatMatchMnemonic(charCode, tools)
                Next tb
            End If

            If Not tools Is Nothing AndAlso 0 < tools.Count Then
                ' A single match runs the tool's own mnemonic handling, whose return value becomes
                ' the result.
                If 1 = tools.Count Then
                    Return CType(tools(0), ToolBase).OnMnemonicPressed()
                Else ' if ( 1 == tools.Count )
                    ' If we have more than one tools that map to the given mnemonic then rotate
                    ' over them
                    '
                    Dim activeToolIndex As Integer = 0
                    If Not Me._activeTool Is Nothing Then
                        Dim i As Integer
                        ' The loop stops one short of the last index, so when the active tool is
                        ' the last match no index is found and activeToolIndex stays 0, wrapping
                        ' back to the first match. With three matches and the active tool at index
                        ' 1, the next press activates index 2; a press after that activates index
                        ' 0.
                        For i = 0 To tools.Count - 2
                            If tools(i) Is Me._activeTool Then
                                activeToolIndex = i + 1
                                Exit For
                            End If
                        Next i
                    End If

                    Dim tool As ToolBase = TryCast(tools(activeToolIndex), ToolBase)

                    ' Give the owning toolbar the capture and make the tool active.
                    '
                    Me.ToolbarWithCapture = tool.OwningToolbarInternal
                    Me.InternalSetActiveTool(tool, True, True)

                    ' This reports the key as handled only when the tool actually became the
                    ' active tool; if activation was refused, the caller can still process the
                    ' key.
                    Return tool Is Me.ActiveTool
                End If
            End If

            Return False
        End Function 'ProcessMnemonic


#Region "ProcessNavigationKey"

        ''' <summary>
        ''' Processes navigation keys.
        ''' </summary>
        ''' <param name="keyCode">Keys to process.</param>
        ''' <param name="passToPopupContainer">If true, then the key is passed to a popup control 
        ''' container if it has focus within it. In that case, false is returned which indicates 
        ''' then key was not processed.</param>
        ''' <returns>True if the message was processed. False if not.</returns>
        Friend Function ProcessNavigationKey(ByVal keyCode As Keys, ByVal passToPopupContainer As Boolean) As Boolean
            Return Me.ProcessNavigationKey(keyCode, passToPopupContainer, True)
        End Function ' ProcessNavigationKey( System.Windows.Forms.Keys keyCode )

        ''' <summary>
        ''' Processes navigation keys.
        ''' </summary>
        ''' <param name="keyCode">Keys to process.</param>
        ''' <param name="passToPopupContainer">If true, then the key is passed to a popup control 
        ''' container if it has focus within it. In that case, false is returned which indicates 
        ''' then key was not processed.</param>
        ''' <param name="ensureFormIsActive">If true, IsFormActive is checked before processing
        ''' the key.</param>
        ''' <returns>True if the message was processed. False if not.</returns>
        Friend Function ProcessNavigationKey(ByVal keyCode As Keys, ByVal passToPopupContainer As Boolean, ByVal ensureFormIsActive As Boolean) As Boolean
            If ensureFormIsActive AndAlso Not Me.IsFormActive Then
                Return False
            End If

            Dim toolEditor As EmbeddableEditorBase
            If Not Me.toolBeingEdited Is Nothing Then
                toolEditor = Me.toolBeingEdited.Editor
                ' The editor claims this key. An editor that cannot take focus gets the key
                ' forwarded directly, and the result is whatever it reports as Handled.
                If Not toolEditor Is Nothing AndAlso toolEditor.IsInputKey(keyCode) Then
                    If Not toolEditor.CanFocus Then
                        Dim kevent As KeyEventArgs = New KeyEventArgs(keyCode)
                        Me.ForwardKeyDownToEditor(kevent)
                        Return kevent.Handled
                    End If
                    ' BR14030
                    ' Return false here so that the default processing takes place.
                    '
                    Return False
                End If
            End If

            Dim controlContainer As PopupControlBase = Me.CurrentPopupControl
            Dim activeTool_ As ToolBase = Me.ToolWithFocus

            ' If currently a popup is visible then send the key message to the menu
            ' manager
            '
            If Not controlContainer Is Nothing Then
                If passToPopupContainer Then
                    Dim containerTool As PopupControlContainerToolBase = Nothing

                    If Not activeTool_ Is Nothing Then
                        containerTool = TryCast(activeTool_.UnderlyingTool, PopupControlContainerToolBase)
                    ElseIf Not controlContainer.MenuAgent Is Nothing Then
                        Dim popupTool As PopupToolBase = controlContainer.MenuAgent.PopupTool
                        If Not popupTool Is Nothing AndAlso popupTool.IsControlContainer Then
                            containerTool = TryCast(popupTool.UnderlyingTool, PopupControlContainerToolBase)
                        End If
                    End If

                    ' The contained control of an open container tool keeps focus-based navigation
                    ' among its own children, so the key is left unprocessed.
                    If Not containerTool Is Nothing AndAlso containerTool.IsOpen Then
                        ' If there is a contianed control, then see if it has the focus. If so, then
                        ' don't process the key and let the contained control navigate through its children.
                        '
                        Dim coms As PopupControlContainerAgent = TryCast(controlContainer.MenuAgent, PopupControlContainerAgent)
                        If Not coms Is Nothing AndAlso Not coms.ContainedControl Is Nothing _
                            AndAlso coms.ContainedControl.ContainsFocus Then
                            Return False
                        End If

                    End If
                End If

                ' Added code for processing option key for quick customization.
                '
                ' ---------------------------------------------------------------------------
                Dim quickCustAgent As QuickCustomizeAgent = TryCast(controlContainer.MenuAgent, QuickCustomizeAgent)
                Dim result As Boolean = True

                ' A quick customize agent that has a bumped tools toolbar and no active menu item
                ' sends keys to that toolbar. Every other popup goes through the menu agent or the
                ' popup's own toolbar.
                If quickCustAgent Is Nothing OrElse quickCustAgent.BumpedToolsToolbar Is Nothing OrElse Not quickCustAgent.ActiveMenuItem Is Nothing Then
                    ' UWT3223
                    ' Process arrowdown and arrow up keys on the popups that are shown as toolbars.
                    '
                    ' ---------------------------------------------------------------------------
                    Dim treatPopupAsToolbar As Boolean = False

                    If quickCustAgent Is Nothing _
                        AndAlso PopupStyle.Toolbar = controlContainer.MenuAgent.PopupStyle _
                        AndAlso Not controlContainer.MenuAgent.PopupTool.PopupToolbar Is Nothing Then
                        Dim popupTool As PopupToolBase = controlContainer.MenuAgent.PopupTool

                        ' BR00677
                        '
                        ' ------------------------------------------------------------------------------------------------
                        Dim okToNavigate As Boolean = True
                        ' When the popup tool sits on an owning menu that is open and not styled
                        ' as a toolbar, vertical navigation belongs to that menu. Only Right or
                        ' Tab is then routed to the popup's toolbar.
                        If popupTool.OwnerIsMenuInternal AndAlso popupTool.OwningMenuInternal.IsMenuAgentCreated _
                            AndAlso popupTool.OwningMenuInternal.IsOpen _
                            AndAlso popupTool.OwningMenuInternal.MenuAgent.PopupStyle <> PopupStyle.Toolbar Then

                            okToNavigate = False
                        End If

                        ' In case of the popup being in the bumped tools menu, if the toolbar is 
                        ' showing horiziontally, then use up/down arrow keys otherwise the left/right
                        ' arrow key for simulating pressing of close up button which is the > button
                        ' next to where the buttons would be otherwise. Same applies to collapsing
                        ' the min tools.
                        '
                        If okToNavigate Then
                            ' When the popup tool is the focused tool, only Down, Up and Tab are
                            ' routed to the popup's toolbar. The other keys fall through to the
                            ' menu agent.
                            If Not activeTool_ Is Nothing AndAlso popupTool Is activeTool_.UnderlyingTool Then
                                ' BR00438
                                '
                                treatPopupAsToolbar = keyCode = Keys.Down OrElse keyCode = Keys.Up OrElse keyCode = Keys.Tab

                            Else
                                treatPopupAsToolbar = True
                            End If
                            ' --------------------------------------------------------------------------------------------------
                        Else
                            If Not activeTool_ Is Nothing AndAlso popupTool Is activeTool_.UnderlyingTool Then
                                ' BR00438
                                ' Added Keys.Tab check.
                                '
                                treatPopupAsToolbar = keyCode = Keys.Right OrElse keyCode = Keys.Tab
                                ' --------------------------------------------------------------------------
                            Else
                                treatPopupAsToolbar = keyCode = Keys.Right
                            End If
                        End If
                    End If

                    If treatPopupAsToolbar Then
                        result = controlContainer.MenuAgent.PopupTool.PopupToolbar.ProcessNavigationKey(activeTool_, keyCode)
                    Else
                        result = controlContainer.MenuAgent.ProcessNavigationKey(keyCode)
                    End If
                    ' ----------------------------------------------------------------------------
                Else
                    result = quickCustAgent.BumpedToolsToolbar.ProcessNavigationKey(activeTool_, keyCode)
                End If

                ' If the result is false, check whether a contained control of an open
                ' popup control container has the focus.
                ' 
                ' ----------------------------------------------------------------------------------------------------------
                If Not result AndAlso Not passToPopupContainer AndAlso Not controlContainer Is Nothing Then
                    ' If there is a contianed control, then see if it has the focus. If so, then
                    ' don't process the key and let the contained control navigate through it's children.
                    '
                    Dim containerTool As PopupControlContainerToolBase = Nothing

                    If Not activeTool_ Is Nothing Then
                        containerTool = TryCast(activeTool_.UnderlyingTool, PopupControlContainerToolBase)
                    ElseIf Not controlContainer.MenuAgent Is Nothing Then
                        Dim popupTool As PopupToolBase = controlContainer.MenuAgent.PopupTool
                        If Not popupTool Is Nothing AndAlso popupTool.IsControlContainer Then
                            containerTool = TryCast(popupTool.UnderlyingTool, PopupControlContainerToolBase)
                        End If
                    End If

                    If Not containerTool Is Nothing AndAlso containerTool.IsOpen Then
                        Dim coms As PopupControlContainerAgent = TryCast(controlContainer.MenuAgent, PopupControlContainerAgent)
                        If Not coms Is Nothing AndAlso Not coms.ContainedControl Is Nothing _
                            AndAlso coms.ContainedControl.ContainsFocus Then
                            Return False
                        End If

                    End If
                End If
                ' ----------------------------------------------------------------------------------------------------------

                Return True
            Else ' if ( null != controlContainer )
                ' BR14075
                ' If ctrl+tab or ctrl+shift+tab keys are pressed and there are no popups in the way,
                ' then handle the keys otherwise the MdiParent form gets the notification of these
                ' key being pressed. The ProcessCtrlTabNavigation method returns true
                ' if it processed those two keys.
                '
                ' -----------------------------------------------------------------------------------------------------------------------------------------
                If Keys.Tab = keyCode AndAlso ((Keys.Control = System.Windows.Forms.Control.ModifierKeys) OrElse ((Keys.Control Or Keys.Shift) = System.Windows.Forms.Control.ModifierKeys)) AndAlso Me.ProcessCtrlTabNavigation() Then
                    Return True
                End If
                ' -----------------------------------------------------------------------------------------------------------------------------------------

                ' If there is no popup, just check the top level menus
                '
                If Not activeTool_ Is Nothing AndAlso activeTool_.OwnerIsToolbarInternal Then
                    ' If no popup attached to the active tool is open then pass the message to its toolbar.
                    '
                    Dim tool As PopupToolBase = activeTool_.PopupTool
                    ' The owning toolbar navigates only while the focused tool's popup is absent
                    ' or closed. An open popup would have been caught by the CurrentPopupControl
                    ' branch above.
                    If tool Is Nothing OrElse (Not tool.IsOpen) Then
                        ' BR06196
                        ' 
                        Return activeTool_.OwningToolbarInternal.ProcessNavigationKey(activeTool_, keyCode)
                    End If
                End If
            End If ' else

            Return False
        End Function 'ProcessNavigationKey(3)

#End Region ' ProcessNavigationKey


#Region "ProcessPreMouseDown"

        Private Sub ProcessPreMouseDown(ByRef msg As Message)
            ' BR03353
            ' Make pre mouse down message find the toplevel form and if no form is 
            ' found then don't do anything.
            '
            ' --------------------------------------------------------------------------------
            If Nothing Is Me.ToolbarWithCapture OrElse Me.IsDesignMode Then
                Return
            End If

            Dim theForm As Form = Me.FindForm()
            If theForm Is Nothing Then
                Return
            End If

            ' FromChildHandle resolves handles of child windows that are not themselves Control
            ' instances to their owning control. Without this, clicks on such windows would be
            ' ignored.
            Dim theControl As Control = Control.FromChildHandle(msg.HWnd)
            If Nothing Is theControl Then
                Return
            End If

            Dim theToplevelForm As Form = Nothing
            Dim theDockArea As UltraToolbarsDockArea = Nothing

            While Nothing Is theToplevelForm AndAlso Not theControl Is Nothing
                If Nothing Is theDockArea Then
                    theDockArea = TryCast(theControl, UltraToolbarsDockArea)
                End If

                theToplevelForm = TryCast(theControl, Form)

                If Not theToplevelForm Is Nothing Then
                    Exit While
                End If

                theControl = theControl.Parent
            End While

            If Nothing Is theToplevelForm Then
                Return
            End If
            ' Only mouse downs on this manager's own form, or on an MDI child whose parent is that
            ' form, release the toolbar capture. Clicks in unrelated top-level windows leave it in
            ' place.
            If theToplevelForm IsNot theForm AndAlso theToplevelForm.MdiParent IsNot theForm Then
                Return
            End If

            ' If the toolbar that has capture is located in the dock area that the mouse
            ' message is being sent to, then don't do anything.
            '
            If Not theDockArea Is Nothing AndAlso theDockArea Is Me.GetToolbarDockArea(Me.ToolbarWithCapture) Then
                ' A click inside the dock area of the capturing toolbar is left for that toolbar
                ' to handle.
                Return
            End If
            ' --------------------------------------------------------------------------------

            Me.ToolbarWithCapture = Nothing

            If Not Me._activeTool Is Nothing Then
                If (Not Me.toolBeingEdited Is Nothing) Then
                    Me.ForceExitEditMode()
                End If

                Me.InternalSetActiveTool(Nothing, False, True)
            End If
        End Sub 'ProcessPreMouseDown

#End Region ' ProcessPreMouseDown


#Region "RefreshToolCollectionDropDownContents"

        Private Sub RefreshToolCollectionDropDownContents(ByVal tools As ToolsCollectionBase)
            ' IsSubclassOf is false for PopupToolBase itself, so only derived tool types are
            ' refreshed here.
            If tools.Owner.GetType().IsSubclassOf(GetType(PopupToolBase)) Then
                CType(tools.Owner, PopupToolBase).RefreshDropDownContents()
            End If

            ' BR02235
            ' Refresh the navigation menu tool of a task pane toolbar.
            '
            If TypeOf tools.Owner Is UltraTaskPaneToolbar Then
                CType(tools.Owner, UltraTaskPaneToolbar).NavigationMenuTool.RefreshDropDownContents()
            End If

            ' This is an exact type comparison, so classes derived from UltraToolbar never take
            ' this branch. Only popup-type toolbars have a tearaway owner to refresh.
            If tools.Owner.GetType() Is GetType(Infragistics.Win.UltraWinToolbars.UltraToolbar) AndAlso _
                DirectCast(tools.Owner, Infragistics.Win.UltraWinToolbars.UltraToolbar).ToolbarType = ToolbarType.Popup Then
                Dim tool As TearawayToolBase = TryCast(DirectCast(tools.Owner, Infragistics.Win.UltraWinToolbars.UltraToolbar).TearawayToolOwner.UnderlyingTool, TearawayToolBase)
                If Not tool Is Nothing Then
                    tool.RefreshDropDownContents()
                End If
            End If
        End Sub

#End Region ' RefreshToolCollectionDropDownContents

#Region "RegisterDockWithinContainer"

        ' Added code to call RegisterDockingAreaParent on the container if not null
        '
        Private Sub RegisterDockWithinContainer()
            If Not Me._dockWithinContainer Is Nothing Then
                DockingAreaManager.RegisterDockingAreaParent(Me._dockWithinContainer)
            End If
        End Sub

#End Region ' RegisterDockWithinContainer

    End Class
End Namespace
