' Ties the dock manager to its host control and to the form around it, and also provides tooltips,
' pane activation, hot tracking, invalidation, a cached lookup of panes by id and the default
' context menu. Events from the host, the host form and that form's parent form feed shared state
' such as isHostFormActive, floating window visibility and floating window ownership. Each hook
' method first calls its matching unhook method, so repeated hooking does not stack handlers. The
' cached handler properties hand the same delegate to AddHandler and RemoveHandler. The panes
' cache is rebuilt by UpdatePanesCollection only after IncrementPanesCollectionVersion has moved
' the version counter.
#Region "Imports"

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Collections.Specialized
Imports System.Security
Imports System.Security.Permissions

#End Region

Namespace Infragistics.Win.UltraWinDock

#Region "UltraDockManager"

    Partial Public Class UltraDockManager
        Inherits UltraComponentControlManagerBase

#Region "Member Variables"


        ' Version numbers used to find out when the cached panes collection
        ' has to be rebuilt.
        '

#End Region

#Region "	ToolTips"

        ''' <summary>
        ''' Shows a tooltip over the unpinned tab area that holds the pane. It returns silently for
        ''' a null pane, for a pane that is not unpinned, or when no unpinned area is found for the
        ''' pane.
        ''' </summary>
        Friend Sub ShowUnpinnedToolTip(ByVal pane As DockableControlPane, ByVal tooltip As String)
            If pane Is Nothing OrElse Not pane.IsUnpinned Then Return

            Dim uta As UnpinnedTabArea = Me.GetUnpinnedAreaForPane(pane)
            If Nothing Is uta Then Return

            ' Passing False means the tooltip is not shown while no form is active.
            ShowToolTip(uta, tooltip, False)
        End Sub

        ''' <summary>
        ''' Use to show tooltips programmatically
        ''' </summary>
        ''' <param name="element">Ui Element</param>
        ''' <param name="tooltip">Tooltip text to display</param>
        ''' <param name="showAlways">If true, the tooltip is shown even when no form is active.</param>
        Friend Sub ShowToolTip(ByVal element As UIElement, ByVal tooltip As String, ByVal showAlways As Boolean)
            ' A null element is rejected with an exception whose message comes from the resource
            ' string. Otherwise the tooltip is anchored to the control that hosts the element.
            If element Is Nothing Then
                Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_49"))
            End If

            Me.ShowToolTip(If(element Is Nothing, Nothing, element.Control), tooltip, showAlways)
        End Sub

        ''' <summary>
        ''' Nothing is shown in design mode or for a null control. Any current tooltip is hidden
        ''' before the ShowToolTips and empty-text checks run, so a call with empty or null text
        ''' still removes a visible tooltip.
        ''' </summary>
        Friend Sub ShowToolTip(ByVal control As Control, ByVal tooltip As String, ByVal showAlways As Boolean)
            If Me.IsDesignMode Then Return
            If Nothing Is control Then Return

            Me.HideToolTip()

            If Not Me.ShowToolTips Then Return
            If Nothing Is tooltip OrElse tooltip.Length = 0 Then Return

            ' Unless showAlways is set, nothing is shown while no form is active. A SecurityException
            ' from the Assert is swallowed, and the tooltip is then shown anyway.
            If Not showAlways Then
                ' Asserting AllWindows lets Form.ActiveForm be read even when callers further up
                ' the stack lack that UI permission.
                Dim uiPermission As New UIPermission(UIPermissionWindow.AllWindows)
                Try
                    uiPermission.Assert()

                    ' If no form is active, don't display the tooltip.
                    ' 
                    If Nothing Is Form.ActiveForm Then Return
                Catch ex As SecurityException
                End Try
            End If

            ' HideToolTip above disposes the tooltip and clears the field, so a new ToolTip is
            ' built here on every call and bound to the control passed in.
            If Nothing Is Me.tooltip Then Me.tooltip = New ToolTip(control)

            Me.tooltip.ToolTipText = tooltip
            Me.tooltip.Show()

            Me.ResetCursorPosition()
        End Sub

        ''' <summary>
        ''' Hides, disposes and clears the tooltip, so the next ShowToolTip builds a fresh one. It
        ''' does nothing in design mode or when no tooltip exists.
        ''' </summary>
        Friend Sub HideToolTip()
            If Me.IsDesignMode Then Return
            If Nothing Is tooltip Then Return

            tooltip.Hide()
            tooltip.Dispose()
            tooltip = Nothing
        End Sub

#End Region

#Region "HostControl"

        ''' <summary>
        ''' Removes all of the handlers we added to the control specified in our HostControl property
        ''' </summary>
        Private Sub UnhookHostControl()

            ' Form-level hooks are removed first. UnhookHostControlForm returns at once when no
            ' form was hooked, so this call is harmless on a host that never found a form.
            Me.UnhookHostControlForm()

            If Not Nothing Is Me.HostControl Then
                ParentManager.Clear()

                RemoveHandler Me.HostControl.FontChanged, AddressOf Me.OnHostControlFontChanged

                ' DockChanged was added per child by OnHostControlControlAdded. Dock controls were
                ' skipped there, and removing a handler that was never attached has no effect in
                ' Visual Basic.
                For Each control As Control In Me.HostControl.Controls
                    RemoveHandler control.DockChanged, AddressOf Me.OnHostChildDockChanged
                Next

                RemoveHandler Me.HostControl.ControlAdded, AddressOf Me.OnHostControlControlAdded
                RemoveHandler Me.HostControl.ControlRemoved, AddressOf Me.OnHostControlControlRemoved

                RemoveHandler Me.HostControl.VisibleChanged, AddressOf Me.OnHostVisibleChanged

                RemoveHandler Me.HostControl.Layout, AddressOf Me.OnHostLayout

                RemoveHandler Me.HostControl.BindingContextChanged, AddressOf Me.OnHostBindingContextChanged
            End If
        End Sub

        ''' <summary>
        ''' Gives every live dockable window the host's BindingContext, so data-bound controls
        ''' inside panes share the binding context of the host. The handler does nothing in design
        ''' mode or when the sender is not a Control.
        ''' </summary>
        Private Sub OnHostBindingContextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Dim control As Control = TryCast(sender, Control)

            If control Is Nothing Then
                Return
            End If

            If Me.IsDesignMode Then
                Return
            End If

            Dim context As BindingContext = control.BindingContext

            For Each window As DockableWindow In Me.DockableWindows
                ' Windows that are disposing or already disposed are skipped, so they are not
                ' touched.
                If window.Disposing = False AndAlso window.IsDisposed = False Then
                    window.BindingContext = context
                End If
            Next
        End Sub

        ''' <summary>
        ''' Child index 0 is the top of the z-order, so the auto-hide control is drawn over the
        ''' host's other children on every host layout while a flyout is open.
        ''' </summary>
        Private Sub OnHostLayout(ByVal sender As Object, ByVal e As LayoutEventArgs)
            ' Keep the auto-hide control above the other controls of the host while
            ' a pane is flown out.
            '
            If Not Nothing Is Me.FlyoutPane Then
                Me.HostControl.Controls.SetChildIndex(Me.AutoHideControl, 0)
            End If
        End Sub


        ''' <summary>
        ''' Attached to the host control, the host form and that form's parent form. Whatever the
        ''' sender, floating window visibility follows HostControl.Visible. The update is skipped
        ''' while the manager or the host is being disposed.
        ''' </summary>
        Private Sub OnHostVisibleChanged(ByVal sender As Object, ByVal e As EventArgs)
            If Not Nothing Is Me.HostControl AndAlso _
                    Not Me.IsDisposing AndAlso _
                    Not Me.HostControl.Disposing AndAlso _
                    Not Me.HostControl.IsDisposed Then
                Me.ResetFloatingWindowVisibility(Me.HostControl.Visible)
            End If
        End Sub

        ''' <summary>
        ''' Dock controls are skipped. Every other child gets a DockChanged hook, so a change to its
        ''' Dock re-runs VerifyFillPane.
        ''' </summary>
        Private Sub OnHostControlControlAdded(ByVal sender As Object, ByVal e As ControlEventArgs)
            Dim control As Control = e.Control

            ' If the control added is a dock control, don't need to hook in.
            '
            If TypeOf control Is DockControlBase Then Return

            AddHandler control.DockChanged, AddressOf Me.OnHostChildDockChanged
        End Sub

        ''' <summary>
        ''' Detaches the DockChanged hook when a child leaves the host, so controls that are no
        ''' longer children stop triggering VerifyFillPane.
        ''' </summary>
        Private Sub OnHostControlControlRemoved(ByVal sender As Object, ByVal e As ControlEventArgs)
            Dim control As Control = e.Control

            RemoveHandler control.DockChanged, AddressOf Me.OnHostChildDockChanged
        End Sub

        Private Sub OnHostChildDockChanged(ByVal sender As Object, ByVal e As EventArgs)
            Me.VerifyFillPane(False)
        End Sub

#End Region

#Region "HostControlForm"

        ''' <summary>
        ''' Sets every floating window's Owner to the hooked form. If no form was hooked, the owner
        ''' becomes Nothing.
        ''' </summary>
        Private Sub InitializeFloatingWindowOwnerForm()
            For Each window As FloatingWindowContainer In Me.FloatingWindows
                window.Owner = Me.hookedHostControlForm
            Next
        End Sub

        ''' <summary>
        ''' Unhooks first, then finds the form around the host and routes its activation, parent,
        ''' visibility, size and, when needed, load events here. All exceptions are swallowed, so a
        ''' failure leaves the hook partly or wholly unset.
        ''' </summary>
        Private Sub HookHostControlForm()
            Me.UnhookHostControlForm()

            If Nothing Is Me.HostControl Then Return

            Try
                Dim p As New UIPermission(UIPermissionWindow.AllWindows)
                p.Assert()

                ' FindForm walks up the parent chain, and it returns the host itself when the host
                ' is a Form.
                Dim f As Form = Me.HostControl.FindForm()
                If Not Nothing Is f Then
                    hookedHostControlForm = f

                    AddHandler f.Activated, Me.FormActivateHandler
                    AddHandler f.Deactivate, Me.FormDeactivateHandler

                    AddHandler f.ParentChanged, AddressOf Me.OnFormParentChanged

                    AddHandler f.VisibleChanged, AddressOf Me.OnHostVisibleChanged

                    AddHandler f.SizeChanged, AddressOf Me.OnFormSizeChanged

                    ' if the owner form has not been loaded yet, modal floating windows should
                    ' not be enabled. hook in the load event of the form if it has not yet been
                    ' loaded.
                    ' 
                    If Not f.Created Then
                        AddHandler f.Load, Me.FormLoadHandler

                        ' if the form has already been loaded and is modal, we need to call
                        ' the setowneddialogenabled method in case outlook or some other type
                        ' of form is active and it isnt being handled automatically by windows
                        ' 
                    ElseIf f.Modal Then
                        Me.ResetOwnedFloatingWindows()
                    End If
                End If

                ' These run even when no form was found. The floating windows then lose their
                ' owner, and the parent hook finds hookedHostControlForm empty and returns.
                Me.InitializeFloatingWindowOwnerForm()
                Me.HookHostFormParent()
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Removes everything HookHostControlForm attached, including the parent form hooks, and
        ''' swallows any exception.
        ''' </summary>
        Private Sub UnhookHostControlForm()
            ' only proceed if we have actually hooked in before
            ' 
            If Nothing Is Me.hookedHostControlForm Then Return

            Me.UnhookHostFormParent()

            Try
                Dim p As New UIPermission(UIPermissionWindow.SafeSubWindows)
                p.Assert()

                Dim form As Form = Me.hookedHostControlForm

                If form IsNot Nothing Then
                    ' The field is cleared before the handlers are removed, so
                    ' hookedHostControlForm no longer refers to the form once its handlers are
                    ' being detached.
                    Me.hookedHostControlForm = Nothing

                    RemoveHandler form.Activated, Me.FormActivateHandler
                    RemoveHandler form.Deactivate, Me.FormDeactivateHandler

                    RemoveHandler form.ParentChanged, AddressOf Me.OnFormParentChanged
                    RemoveHandler form.VisibleChanged, AddressOf Me.OnHostVisibleChanged
                    RemoveHandler form.SizeChanged, AddressOf Me.OnFormSizeChanged

                    ' Load was only hooked for a form not yet created. Removing it unconditionally
                    ' is harmless when it was never added.
                    RemoveHandler form.Load, Me.FormLoadHandler
                End If
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Runs the full host form hook, which begins by unhooking any form hooked earlier.
        ''' </summary>
        Private Sub DelayedHostFormHook()
            Me.HookHostControlForm()
        End Sub

        ''' <summary>
        ''' A new parent can change the active pane and also the form that holds the host form, so
        ''' the parent form hook is rebuilt.
        ''' </summary>
        Private Sub OnFormParentChanged(ByVal sender As Object, ByVal e As EventArgs)
            Me.NotifyPossibleActivePaneChange()

            Me.HookHostFormParent()
        End Sub

        Private Sub OnFormMdiChildActivated(ByVal sender As Object, ByVal e As EventArgs)
            Me.NotifyPossibleActivePaneChange()
        End Sub

        ''' <summary>
        ''' Floating window visibility is re-applied after a size change of the host form or its
        ''' parent form, under the same disposal guards as OnHostVisibleChanged.
        ''' </summary>
        Private Sub OnFormSizeChanged(ByVal sender As Object, ByVal e As EventArgs)
            If Not Nothing Is Me.HostControl AndAlso _
                    Not Me.IsDisposing AndAlso _
                    Not Me.HostControl.Disposing AndAlso _
                    Not Me.HostControl.IsDisposed Then
                ' BeginInvoke needs a window handle. With a handle, the reset is queued to run
                ' after the current message. Without one, the reset runs at once.
                If Me.HostControl.IsHandleCreated Then
                    ' Post a message in the message queue so the visibility of the
                    ' floating windows is reset asynchronously.
                    '
                    Me.HostControl.BeginInvoke(New System.Windows.Forms.MethodInvoker(AddressOf Me.DelayResetFloatingWindowVisibility))
                Else
                    Me.ResetFloatingWindowVisibility(Me.HostControl.Visible)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Target of the queued call. It repeats the disposal checks because the host can be
        ''' disposed between posting and running.
        ''' </summary>
        Private Sub DelayResetFloatingWindowVisibility()
            If Not Nothing Is Me.HostControl AndAlso _
                    Not Me.IsDisposing AndAlso _
                    Not Me.HostControl.Disposing AndAlso _
                    Not Me.HostControl.IsDisposed Then
                Me.ResetFloatingWindowVisibility(Me.HostControl.Visible)
            End If
        End Sub

        ''' <summary>
        ''' Hooks the form that contains the host form. For an MDI child this is the MDI parent, so
        ''' its activation, MDI child switches, visibility and size also reach the manager.
        ''' </summary>
        Private Sub HookHostFormParent()
            Me.UnhookHostFormParent()

            If Nothing Is hookedHostControlForm Then Return

            Try
                Dim p As New UIPermission(UIPermissionWindow.AllWindows)
                p.Assert()

                ' For an MDI child form, Parent is the MDI client control, and FindForm on it
                ' yields the MDI parent form. A form with no parent ends the hook here.
                Dim p1 As Control = hookedHostControlForm.Parent
                If Nothing Is p1 Then Return
                Dim f As Form = p1.FindForm()

                If Not Nothing Is f Then
                    hookedHostFormParent = f

                    AddHandler hookedHostFormParent.Activated, Me.FormActivateHandler
                    AddHandler hookedHostFormParent.Deactivate, Me.FormDeactivateHandler

                    AddHandler hookedHostFormParent.MdiChildActivate, AddressOf Me.OnFormMdiChildActivated

                    AddHandler hookedHostFormParent.VisibleChanged, AddressOf Me.OnHostVisibleChanged

                    AddHandler hookedHostFormParent.SizeChanged, AddressOf Me.OnFormSizeChanged
                End If
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Detaches the five handlers that HookHostFormParent attached and clears the field, so a
        ''' second call returns early.
        ''' </summary>
        Private Sub UnhookHostFormParent()
            If Nothing Is Me.hookedHostFormParent Then Return

            RemoveHandler hookedHostFormParent.Activated, Me.FormActivateHandler
            RemoveHandler hookedHostFormParent.Deactivate, Me.FormDeactivateHandler

            RemoveHandler hookedHostFormParent.MdiChildActivate, AddressOf Me.OnFormMdiChildActivated

            RemoveHandler hookedHostFormParent.VisibleChanged, AddressOf Me.OnHostVisibleChanged
            RemoveHandler hookedHostFormParent.SizeChanged, AddressOf Me.OnFormSizeChanged

            Me.hookedHostFormParent = Nothing
        End Sub

        Private Sub OnFormDeactivated(ByVal sender As Object, ByVal e As EventArgs)
            ' Track if the host form is active. OnFormActivated sets it to true.
            '
            Me.isHostFormActive = False

            ' Deactivation of either hooked form can change which pane counts as active.
            Me.NotifyPossibleActivePaneChange()
        End Sub

        Private Sub OnFormActivated(ByVal sender As Object, ByVal e As EventArgs)
            ' Track if the host form is active. OnFormDeactivated sets it to false.
            '
            Me.isHostFormActive = True

            Me.NotifyPossibleActivePaneChange()
        End Sub

        ''' <summary>
        ''' Created once and then reused, so RemoveHandler receives the same delegate instance that
        ''' AddHandler attached.
        ''' </summary>
        Private ReadOnly Property FormLoadHandler() As EventHandler
            Get
                If Nothing Is _formLoadHandler Then _formLoadHandler = AddressOf Me.OnFormLoad
                Return _formLoadHandler
            End Get
        End Property

        ''' <summary>
        ''' Turns each floating window off and back on inside a BeginUpdate/EndUpdate pair. With a
        ''' modal owner form this re-applies the enabled state of the owned floating windows.
        ''' </summary>
        Private Sub ResetOwnedFloatingWindows()
            Me.BeginUpdate()

            For Each window As FloatingWindowContainer In Me.FloatingWindows
                window.Enabled = False
                window.Enabled = True
            Next

            Me.EndUpdate()
        End Sub

        Private Sub OnFormLoad(ByVal sender As Object, ByVal e As EventArgs)
            ' only reset the owned floating windows if the form is modal.
            Dim form As Form = TryCast(sender, Form)
            ' Only a modal form continues. A sender that is not a Form also continues, because
            ' form is then Nothing.
            If Not Nothing Is form AndAlso Not form.Modal Then Return

            ' Post a message in the message queue so the owned floating windows
            ' are reset asynchronously.
            '
            If Not Nothing Is Me.HostControl AndAlso _
                    Not Me.HostControl.Disposing AndAlso _
                    Not Me.HostControl.IsDisposed Then
                ' Delay the asynchronous call to ResetOwnedFloatingWindows
                ' until the handle of the host has been created.
                '
                If Not Me.HostControl.IsHandleCreated Then
                    ' BeginInvoke cannot be used before the handle exists. The reset waits for
                    ' HandleCreated, and Disposed is hooked so the pair can be removed if the host
                    ' dies first.
                    AddHandler Me.HostControl.HandleCreated, AddressOf Me.OnHostHandleCreatedAfterLoad
                    AddHandler Me.HostControl.Disposed, AddressOf Me.OnHostDisposedAfterLoad
                Else
                    Me.HostControl.BeginInvoke(New System.Windows.Forms.MethodInvoker(AddressOf Me.ResetOwnedFloatingWindows))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Removes both one-shot handlers first, so this runs at most once per load. No reset is
        ''' queued when the host itself is a modal form, or when the sender is no longer the host.
        ''' </summary>
        Private Sub OnHostHandleCreatedAfterLoad(ByVal sender As Object, ByVal e As EventArgs)
            Dim control As Control = TryCast(sender, Control)
            RemoveHandler control.HandleCreated, AddressOf Me.OnHostHandleCreatedAfterLoad
            RemoveHandler control.Disposed, AddressOf Me.OnHostDisposedAfterLoad

            If TypeOf control Is Form AndAlso DirectCast(control, Form).Modal Then Return

            ' Reset the owned floating windows once the host has been created.
            '
            If control Is Me.HostControl Then
                control.BeginInvoke(New System.Windows.Forms.MethodInvoker(AddressOf Me.ResetOwnedFloatingWindows))
            End If
        End Sub

        ''' <summary>
        ''' Cleans up the one-shot pair when the host is disposed before its handle was ever
        ''' created.
        ''' </summary>
        Private Sub OnHostDisposedAfterLoad(ByVal sender As Object, ByVal e As EventArgs)
            Dim control As Control = TryCast(sender, Control)
            RemoveHandler control.HandleCreated, AddressOf Me.OnHostHandleCreatedAfterLoad
            RemoveHandler control.Disposed, AddressOf Me.OnHostDisposedAfterLoad
        End Sub

        Private ReadOnly Property FormDeactivateHandler() As EventHandler
            Get
                If Nothing Is _formDeactivateHandler Then _formDeactivateHandler = AddressOf Me.OnFormDeactivated
                Return _formDeactivateHandler
            End Get
        End Property

        Private ReadOnly Property FormActivateHandler() As EventHandler
            Get
                If Nothing Is _formActivateHandler Then _formActivateHandler = AddressOf Me.OnFormActivated
                Return _formActivateHandler
            End Get
        End Property

#End Region

#Region "ActivatePane"

#Region "GetContainedSelectableControl Method"

        ''' <summary>
        ''' Finds the first control in tab order under the container that can take focus and has
        ''' TabStop set. It returns Nothing when the walk leaves the container, when no such control
        ''' exists, or on a SecurityException.
        ''' </summary>
        Private Shared Function GetContainedSelectableControl(ByVal container As Control) As Control
            ' Passing the container with forward=True yields the container's first child in tab
            ' order.
            Dim control As Control = container.GetNextControl(container, True)

            Try
                Dim p As New UIPermission(UIPermissionWindow.AllWindows)
                p.Assert()

                While control IsNot Nothing
                    ' if we have found a control that can be selected, break out and return the
                    ' control. also, if we encounter a control which no longer has a parent,
                    ' break out as well.
                    '
                    If (control.CanSelect AndAlso control.TabStop) OrElse Nothing Is control.Parent Then
                        Exit While
                    End If

                    ' find the next control to check
                    '
                    control = control.Parent.GetNextControl(control, True)
                End While

                ' The walk can move past the container's last child into controls outside it. For
                ' example, in a container holding only a label, the next control found may be a
                ' sibling of the container; its parent chain never reaches the container, so
                ' Nothing is returned.
                If control IsNot Nothing Then

                    ' verify the control is contained in the container. otherwise, return nothing
                    '
                    Dim p2 As Control = control

                    While p2 IsNot Nothing
                        If p2 Is container Then
                            Return control
                        End If

                        ' get the next parent and repeat
                        '
                        p2 = p2.Parent
                    End While
                End If
            Catch ex As SecurityException
            End Try

            Return Nothing
        End Function

#End Region

        ''' <summary>
        ''' Returns False when the pane has no control or an exception occurs. It returns True when
        ''' the pane is already active and force is not set, and also at design time after selecting
        ''' the control in the designer.
        ''' </summary>
        Friend Function ActivatePane(ByVal pane As DockableControlPane, ByVal force As Boolean) As Boolean
            If Nothing Is pane.Control Then Return False

            ' Do nothing if the pane is already active, unless a force was requested.
            If pane.IsActive AndAlso Not force Then
                Return True
            End If

            ' design time
            If Me.IsDesignMode Then
                ' At design time, activation replaces the designer selection with the pane's
                ' control; focus is not moved.
                Dim selector As ISelectionService = TryCast(Me.GetService(GetType(ISelectionService)), ISelectionService)
                selector.SetSelectedComponents(New Component() {pane.Control}, SelectionTypes.Replace)

                Return True
            End If

            Try
                Dim p As New UIPermission(UIPermissionWindow.AllWindows)
                p.Assert()

                ' An unpinned pane is shown by flying it out, unless it is already the flyout
                ' pane.
                If pane.IsUnpinned Then
                    If Not Me.IsFlyoutPane(pane) Then
                        Me.ShowFlyoutPane(pane, True, True)
                    End If
                ElseIf Not pane.IsMdiChild Then
                    ' Makes each ancestor show the branch that leads to the pane. For pane P in
                    ' tab group G inside group H: G.SelectedTabPane becomes P, then
                    ' H.SelectedTabPane becomes G, up to the root.
                    Dim ppane As DockableGroupPane = pane.Parent
                    Dim cpane As DockablePaneBase = pane

                    While Not Nothing Is ppane
                        ppane.SelectedTabPane = cpane

                        cpane = ppane
                        ppane = ppane.Parent
                    End While
                End If

                ' Focus goes to the first tab-stop control inside the pane's container, or to the
                ' pane's control when there is none.
                Dim container As Control = GetContainedSelectableControl(pane.Container)
                Dim selectableControl As Control = Nothing

                If Not Nothing Is container Then
                    selectableControl = container
                Else
                    selectableControl = pane.Control
                End If

                Dim form As Form = pane.Container.FindForm()
                If Not Nothing Is form Then
                    ' Activate the form first before giving the focus to the control.
                    ' 
                    If form.IsMdiChild Then
                        form.Activate()
                    End If

                    ' A form cannot be its own ActiveControl, so this case is skipped and only
                    ' Focus is called.
                    If form IsNot selectableControl Then
                        form.ActiveControl = selectableControl
                    End If

                Else
                    ' Outside any form, the nearest container control receives the active control.
                    ' If there is none, the pane's container itself does.
                    Dim contCtrl As IContainerControl = pane.Container.GetContainerControl()

                    If Nothing Is contCtrl Then
                        pane.Container.ActiveControl = selectableControl
                    Else
                        contCtrl.ActiveControl = selectableControl
                    End If
                End If

                selectableControl.Focus()
                Return True
            Catch
                Return False
            End Try
        End Function

#End Region

#Region "IsHotTracking"

        ''' <summary>
        ''' Pushes the host's new font to the manager's controls, then marks the tab managers dirty
        ''' for a font change so tab sizes are recalculated.
        ''' </summary>
        Private Sub OnHostControlFontChanged(ByVal sender As Object, ByVal e As EventArgs)
            Me.InitializeControlFonts()
            Me.DirtyTabManagers(Utilities.TabManagerChangeType.Font)
        End Sub

        ''' <summary>
        ''' Unpinned tab areas, docking areas and the auto-hide control all take the host's font.
        ''' Without a host nothing changes.
        ''' </summary>
        Private Sub InitializeControlFonts()
            ' Make sure to initialize the fonts only if we have a host control whose
            ' fonts we can use.
            '
            If Nothing Is Me.HostControl Then Return

            ' Have our unpinned tab areas use the font set on the host control.
            '
            Dim hostFont As Font = Me.HostControl.Font

            For Each tabArea As UnpinnedTabArea In Me.UnpinnedTabAreas
                If Not Nothing Is tabArea Then tabArea.Font = hostFont
            Next

            ' Also get the docking areas to use the font set on the host control.
            '
            For Each winDockingArea As WindowDockingArea In Me.WindowDockingAreas
                If Not Nothing Is winDockingArea Then winDockingArea.Font = hostFont
            Next

            ' The auto-hide control uses the font set on the host control as well.
            '
            If Not Nothing Is AutoHideControl Then AutoHideControl.Font = hostFont
        End Sub


        ''' <summary>
        ''' Hot tracking is suspended while a drag is in progress or while updates are batched, even
        ''' when HotTracking is on.
        ''' </summary>
        Friend ReadOnly Property CanHotTrack() As Boolean
            Get
                Return Me.HotTracking _
                    AndAlso Not Me.DragManager.IsDragging _
                    AndAlso Not Me.IsUpdating
            End Get
        End Property

        ''' <summary>
        ''' True only when hot tracking is allowed and both the pane and the area match. For
        ''' example, a pane hot-tracked on its caption gives False when asked about Tab.
        ''' </summary>
        Friend Function IsHotTracking(ByVal pane As DockablePaneBase, ByVal area As HotTrackPaneArea) As Boolean
            If Not CanHotTrack Then Return False

            Return pane Is hotTrackingPane AndAlso area = hotTrackingArea
        End Function

        ''' <summary>
        ''' Records every entered element. Only caption, tab item and sliding group elements change
        ''' the hot-tracked pane and area; any other element returns early.
        ''' </summary>
        Friend Sub InternalMouseEnterElement(ByVal e As UIElementEventArgs)
            _lastEnteredElement = e.Element

            Dim element As UIElement = e.Element

            If TypeOf element Is PaneCaptionUIElement OrElse TypeOf element Is Infragistics.Win.UltraWinTabs.TabItemUIElement OrElse TypeOf element Is PaneSlidingGroupUIElement Then
                ' The pane is taken from the element's context and is Nothing when no
                ' DockablePaneBase is found.
                Me.hotTrackingPane = TryCast(element.GetContext(GetType(DockablePaneBase), True), DockablePaneBase)
            Else
                Return
            End If

            ' The element type decides the area, matching the three types accepted above.
            If TypeOf element Is PaneCaptionUIElement Then
                Me.hotTrackingArea = HotTrackPaneArea.Caption
            ElseIf TypeOf element Is Infragistics.Win.UltraWinTabs.TabItemUIElement Then
                Me.hotTrackingArea = HotTrackPaneArea.Tab
            ElseIf TypeOf element Is PaneSlidingGroupUIElement Then
                Me.hotTrackingArea = HotTrackPaneArea.SlidingGroup
            End If

            ' Invalidate the element only if hottracking is enabled.
            '
            If Me.CanHotTrack Then element.Invalidate()
        End Sub

        ''' <summary>
        ''' Leaving one of the three tracked element types clears the hot-tracking state, repaints
        ''' the element and hides any tooltip. Leaving other elements only clears the last entered
        ''' element.
        ''' </summary>
        Friend Sub InternalMouseLeaveElement(ByVal e As UIElementEventArgs)
            _lastEnteredElement = Nothing

            Dim element As UIElement = e.Element

            If TypeOf element Is PaneCaptionUIElement OrElse TypeOf element Is Infragistics.Win.UltraWinTabs.TabItemUIElement OrElse TypeOf element Is PaneSlidingGroupUIElement Then
                Me.hotTrackingPane = Nothing
                Me.hotTrackingArea = HotTrackPaneArea.None

                ' Invalidate the element only if hottracking is enabled.
                '
                If Me.CanHotTrack Then element.Invalidate()

                Me.HideToolTip()
            End If
        End Sub

#End Region

#Region "FlyoutPane"

        ''' <summary>
        ''' The pane currently flown out, read from the auto-hide control. It is Nothing when no
        ''' auto-hide control exists.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property FlyoutPane() As DockableControlPane
            Get
                If Nothing Is Me.AutoHideControl Then Return Nothing

                Return Me.AutoHideControl.FlyoutPane
            End Get
        End Property

#End Region

#Region "Invalidation methods"

        ''' <summary>
        ''' Optionally marks the main element's children dirty, then invalidates its control. With
        ''' recursive set, it descends only into child controls that are both IUltraControlElement
        ''' and DockControlBase, passing the same flags down.
        ''' </summary>
        Private Sub InvalidateUIElements(ByVal provider As IUltraControlElement, ByVal dirtyChildElements As Boolean, ByVal recursive As Boolean, ByVal invalidateChildControls As Boolean)
            If provider Is Nothing Then Exit Sub

            Dim mainElement As ControlUIElementBase = provider.MainUIElement
            If Nothing Is mainElement Then Exit Sub

            If dirtyChildElements Then
                mainElement.DirtyChildElements()
            End If

            mainElement.Control.Invalidate()

            If recursive Then
                For Each ctl As Control In mainElement.Control.Controls
                    If TypeOf ctl Is IUltraControlElement AndAlso TypeOf ctl Is DockControlBase Then
                        Me.InvalidateUIElements(TryCast(ctl, IUltraControlElement), dirtyChildElements, recursive, invalidateChildControls)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Resynchronizes the auto-hide control's bounds before invalidating, when asked, so the
        ''' repaint covers the new bounds. Its child controls are not visited.
        ''' </summary>
        Private Sub InvalidateAutoHideControl(ByVal dirtyChildElements As Boolean, ByVal recalculateSize As Boolean)
            If Nothing Is Me.AutoHideControl Then Return

            If recalculateSize Then
                Me.AutoHideControl.SyncControlBounds()
            End If

            Me.InvalidateUIElements(Me.AutoHideControl, dirtyChildElements, False, True)
        End Sub

        ''' <summary>
        ''' Skipped while initializing. When sizes must be recalculated, each tab manager of the
        ''' area is marked dirty before UpdateSize measures the area again.
        ''' </summary>
        Private Sub InvalidateUnpinnedTabAreas(ByVal dirtyChildElements As Boolean, ByVal recalculateSize As Boolean)
            If Me.IsInitializing Then Return

            For Each tabArea As UnpinnedTabArea In Me.UnpinnedTabAreas
                If recalculateSize Then
                    For Each tabMgr As UnpinnedTabManager In tabArea.TabGroups
                        tabMgr.Dirty(True, False, True)
                    Next
                    tabArea.UpdateSize()
                End If

                Me.InvalidateUIElements(tabArea, dirtyChildElements, False, False)
            Next
        End Sub

        ''' <summary>
        ''' Invalidates docking areas and floating windows, and dockable windows only when
        ''' includeDockableWindows is set. Nothing happens while initializing.
        ''' </summary>
        Private Sub InvalidatePaneControls(ByVal dirtyChildElements As Boolean, ByVal invalidateChildControls As Boolean, ByVal includeDockableWindows As Boolean)
            If Me.IsInitializing Then Return

            For Each winDockingArea As WindowDockingArea In Me.WindowDockingAreas
                Me.InvalidateUIElements(winDockingArea, dirtyChildElements, False, invalidateChildControls)
            Next

            For Each floatingWindow As FloatingWindowContainer In Me.FloatingWindows
                Me.InvalidateUIElements(floatingWindow, dirtyChildElements, False, invalidateChildControls)
            Next

            If includeDockableWindows Then
                For Each dockableWindow As DockableWindow In Me.DockableWindows
                    Me.InvalidateUIElements(dockableWindow, dirtyChildElements, False, invalidateChildControls)
                Next
            End If
        End Sub

#End Region  ' Invalidation Methods

#Region "Panes Collection Cache Optimization"

#Region "IncrementPanesCollectionVersion"

        Private Sub IncrementPanesCollectionVersion()
            ' The counter wraps instead of overflowing. For example, MaxValue 2147483647 becomes
            ' MinValue -2147483648, so the value still differs from the last checked one.
            If _panesCollectionVersion = Int32.MaxValue Then
                _panesCollectionVersion = Int32.MinValue
            Else
                _panesCollectionVersion += 1
            End If
            ' Clearing right away keeps stale panes from being found before the next rebuild.
            If Not Nothing Is panesCollection Then
                panesCollection.Clear()
            End If
        End Sub

#End Region  ' IncrementPanesCollectionVersion

#Region "UpdatePanesCollection"

        ''' <summary>
        ''' Rebuilds the id-to-pane cache when the version has changed. It skips the rebuild while
        ''' the manager is unhooking.
        ''' </summary>
        Private Sub UpdatePanesCollection()
            If Me.IsUnhooking Then
                Return
            End If

            If _lastCheckedPanesCollectionVersion <> _panesCollectionVersion Then
                ' After this assignment the two version fields are equal, so later calls skip the
                ' rebuild until IncrementPanesCollectionVersion changes the counter again.
                _panesCollectionVersion = _lastCheckedPanesCollectionVersion

                If Nothing Is panesCollection Then
                    ' Initial size 10 with case-sensitive keys; keys are each pane's
                    ' InternalIdString.
                    panesCollection = New HybridDictionary(10, False)
                Else
                    panesCollection.Clear()
                End If

                ' Dock areas are added first, each followed by all of its descendants.
                If Not Nothing Is _dockAreas Then
                    Dim dap As DockAreaPane
                    For Each dap In Me.DockAreas
                        panesCollection.Add(dap.InternalIdString, dap)

                        If dap.HasChildPanes() Then
                            AddChildPanes(dap)
                        End If
                    Next dap
                End If

                If Not Nothing Is controlPanes Then
                    Dim dcp As DockableControlPane
                    For Each dcp In controlPanes
                        ' Control panes already reached through a dock area are skipped, so each
                        ' id appears once.
                        If Not panesCollection.Contains(dcp.InternalIdString) Then
                            panesCollection.Add(dcp.InternalIdString, dcp)
                        End If
                    Next dcp
                End If

                ' Reset any left over parent ids whose parent pane no longer exists.
                '
                Dim d As DictionaryEntry
                ' A parent id counts as existing only when its string form is a key in the cache.
                ' Docked panes check their docked parent id; panes in any other state check their
                ' floating parent id.
                For Each d In panesCollection
                    Dim pane As DockablePaneBase = TryCast(d.Value, DockablePaneBase)
                    If Not TypeOf pane Is DockAreaPane AndAlso Not Nothing Is pane.DockAreaPane Then
                        If pane.DockedState = DockedState.Docked Then
                            If pane.ParentDockedId <> Guid.Empty Then
                                If Not panesCollection.Contains(pane.ParentDockedId.ToString()) Then
                                    pane.SetParentDocked(Nothing)
                                End If
                            End If
                        Else
                            If pane.ParentFloatingId <> Guid.Empty Then
                                If Not panesCollection.Contains(pane.ParentFloatingId.ToString()) Then
                                    pane.SetParentFloating(Nothing)
                                End If
                            End If
                        End If
                    End If
                Next d
            End If
        End Sub

#End Region  ' UpdatePanesCollection

#Region "Update Panes Collection Related Methods"

        ''' <summary>
        ''' Adds the group's panes depth first, recursing into nested groups. Each pane's id string
        ''' becomes its key.
        ''' </summary>
        Private Sub AddChildPanes(ByVal group As DockableGroupPane)
            If Nothing Is group Then Return

            For Each dbp As DockablePaneBase In group.Panes
                panesCollection.Add(dbp.InternalIdString, dbp)

                If TypeOf dbp Is DockableGroupPane Then
                    AddChildPanes(DirectCast(dbp, DockableGroupPane))
                End If
            Next
        End Sub

#End Region  ' Update Panes Collection Related Methods

#Region "PanesCollectionVersion, LastCheckedPanesCollectionVersion"

        ''' <summary>
        ''' Read-only access to the version counters that UpdatePanesCollection compares.
        ''' </summary>
        Private ReadOnly Property PanesCollectionVersion() As Integer
            Get
                Return _panesCollectionVersion
            End Get
        End Property

        Private ReadOnly Property LastCheckedPanesCollectionVersion() As Integer
            Get
                Return _lastCheckedPanesCollectionVersion
            End Get
        End Property

#End Region  ' PanesCollectionVersion, LastCheckedPanesCollectionVersion

#End Region   ' Panes Collection Cache Optimization

#Region "ContextMenu"

        ''' <summary>
        ''' Creates the shared menu and its Popup hook on first use. The menu style is re-read from
        ''' WindowStyle on every get.
        ''' </summary>
        Friend ReadOnly Property ContextMenu() As IGControls.IGContextMenu
            Get
                If Nothing Is contextMenuManager Then
                    contextMenuManager = New IGControls.IGContextMenu()
                    AddHandler contextMenuManager.Popup, AddressOf Me.OnMenuPopup
                End If

                ' Use the menu style that matches the window style.
                '
                Select Case Me.WindowStyle
                    Case Infragistics.Win.UltraWinDock.WindowStyle.Office2003
                        contextMenuManager.Style = Infragistics.Win.IGControls.MenuStyle.Office2003
                    Case Infragistics.Win.UltraWinDock.WindowStyle.VisualStudio2005
                        contextMenuManager.Style = Infragistics.Win.IGControls.MenuStyle.VisualStudio2005
                    Case Else
                        ' Any window style other than Office2003 or VisualStudio2005 gets the
                        ' OfficeXP menu style.
                        contextMenuManager.Style = Infragistics.Win.IGControls.MenuStyle.OfficeXP
                End Select
                Return contextMenuManager
            End Get
        End Property

        ''' <summary>
        ''' Gives the control the shared menu, except in design mode or for a null control.
        ''' </summary>
        Private Sub AddContextMenu(ByVal control As Control)
            If Me.IsDesignMode Then
                Return
            End If

            If Nothing Is control Then
                Return
            End If

            control.ContextMenu = Me.ContextMenu

            Return
        End Sub

        ''' <summary>
        ''' Clears the menu only when the control holds the shared menu, so a menu set by other code
        ''' stays in place. Reading ContextMenu here creates the shared menu if it does not exist
        ''' yet.
        ''' </summary>
        Private Sub RemoveContextMenu(ByVal control As Control)
            If Me.IsDesignMode Then
                Return
            End If

            If Not Nothing Is control AndAlso control.ContextMenu Is Me.ContextMenu Then
                control.ContextMenu = Nothing
            End If

            Return
        End Sub

        ''' <summary>
        ''' useDefaultContextMenus decides whether the control gets the shared menu or loses it.
        ''' </summary>
        Private Sub InitializeContextMenu(ByVal control As Control)
            If Me.useDefaultContextMenus Then
                Me.AddContextMenu(control)
            Else
                Me.RemoveContextMenu(control)
            End If

        End Sub

        ''' <summary>
        ''' Applies the current menu setting to every unpinned tab area, dockable window, docking
        ''' area and MDI child form. It does nothing in design mode.
        ''' </summary>
        Private Sub InitializeContextMenus()
            Dim control As Control

            If Me.IsDesignMode Then
                Return
            End If

            Dim tabControl As UnpinnedTabArea
            For Each tabControl In Me.UnpinnedTabAreas
                control = tabControl
                Me.InitializeContextMenu(control)
            Next tabControl

            Dim window As DockableWindow
            For Each window In Me.DockableWindows
                control = window
                Me.InitializeContextMenu(control)
            Next window

            Dim winDockArea As WindowDockingArea
            For Each winDockArea In Me.WindowDockingAreas
                control = winDockArea
                Me.InitializeContextMenu(control)
            Next winDockArea

            Dim mdiChildForm As MdiChildFormBase
            For Each mdiChildForm In Me.MdiChildForms
                control = mdiChildForm
                Me.InitializeContextMenu(control)
            Next mdiChildForm

            Return
        End Sub

        ''' <summary>
        ''' Created once, so every menu item can share one click delegate and have it removed again.
        ''' </summary>
        Private ReadOnly Property MenuItemClickHandler() As EventHandler
            Get
                If Nothing Is Me._menuItemClickHandler Then Me._menuItemClickHandler = AddressOf Me.OnMenuItemClick

                Return Me._menuItemClickHandler
            End Get
        End Property

        ''' <summary>
        ''' Each item's Tag carries the target pane and an action. Any exception, such as a Tag that
        ''' is not a MenuItemInfo, is swallowed.
        ''' </summary>
        Private Sub OnMenuItemClick(ByVal sender As Object, ByVal e As EventArgs)
            Dim mi As IGControls.IGMenuItem = TryCast(sender, IGControls.IGMenuItem)

            If Nothing Is mi Then Return

            Try
                Dim info As MenuItemInfo = DirectCast(mi.Tag, MenuItemInfo)
                Dim pane As DockablePaneBase = info.pane

                Select Case info.action
                    Case MenuItemAction.MdiChild
                        Dim cp As DockableControlPane = TryCast(pane, DockableControlPane)
                        If Not Nothing Is cp Then
                            ' Toggles the pane between an MDI child document and a dockable pane.
                            ' Panes that are not control panes are ignored.
                            cp.IsMdiChild = Not cp.IsMdiChild
                        End If

                        ' If it's an unpinned pane then clicking the menu item flies
                        ' out the pane, as clicking its unpinned tab does.
                        ' 
                    Case MenuItemAction.Activate
                        Dim cp As DockableControlPane = TryCast(pane, DockableControlPane)
                        If Not Nothing Is cp AndAlso cp.IsUnpinned Then
                            cp.Flyout(True, True)
                        Else
                            pane.Activate()
                        End If
                        Exit Select

                    Case MenuItemAction.AutoHide
                        ' Auto hide is applied as a simulated click on the pane's pin button.
                        pane.ProcessButtonClick(PaneButton.Pin, Nothing)
                        Exit Select

                    Case MenuItemAction.Float
                        ' Float switches the pane's dock state through ToggleDockState.
                        pane.ToggleDockState()
                        Exit Select

                    Case MenuItemAction.Hide
                        ' Hide is applied as a simulated click on the pane's close button.
                        pane.ProcessButtonClick(PaneButton.Close, Nothing)
                        Exit Select
                End Select
            Catch
            End Try
        End Sub

#End Region

    End Class

#End Region

End Namespace
