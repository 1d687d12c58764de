' Lets the toolbars manager be customized directly on the design surface by tying the customizer
' base to the designer's services. A drag is wrapped in a designer transaction that DragItemStart
' opens and DragItemEnd commits. While a drag runs or a tool's context menu is open, the Delete,
' Cancel and arrow-key commands are pulled out of the IMenuCommandService and put back later. A
' hidden form, created on first use, serves as the dock-within container and capture target and
' forwards its mouse events to the manager. Every service lookup goes through the designed
' component's site.
#Region "Namespaces"

Imports System.ComponentModel.Design
Imports System.ComponentModel
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win
Imports System.Reflection

#End Region ' Namespaces

#Region "InPlaceCustomizer"

Namespace Infragistics.Win.UltraWinToolbars.Design

#Region "class InPlaceCustomizer"

    Friend Class InPlaceCustomizer
        Inherits DesignTimeToolbarCustomizerBase

        ''' <summary>
        ''' Supplies the designed component (the manager) and the inherited read-only flag that
        ''' hides the New Toolbar button, placeholder and toolbar list.
        ''' </summary>
        Private designer As UltraToolbarsManagerDesigner
        ''' <summary>
        ''' Hidden form created lazily by Container; reused as DockWithinContainer and
        ''' ControlToReceiveCapture, and disposed in Dispose.
        ''' </summary>
        Private dockWithinContainerControl As Control
        ''' <summary>
        ''' When True, IsEnabled returns False whatever the form state; set through
        ''' AreNativeHooksDisabled.
        ''' </summary>
        Private areHooksDisabled As Boolean = False

        ''' <summary>
        ''' Each old*Command slot holds a command removed from the menu command service until
        ''' RestoreMenuCommand adds it back and clears the slot; the drag and context-menu paths
        ''' share the delete and cancel slots.
        ''' </summary>
        Private oldDeleteCommand As MenuCommand
        Private oldMoveLeftCommand As MenuCommand
        Private oldMoveRightCommand As MenuCommand
        Private oldMoveUpCommand As MenuCommand
        Private oldMoveDownCommand As MenuCommand
        Private oldCancelCommand As MenuCommand
        ''' <summary>
        ''' Lives from DragItemStart to DragItemEnd; stays Nothing when no IDesignerHost is
        ''' available, and the end step then commits nothing.
        ''' </summary>
        Private dragTransaction As DesignerTransaction = Nothing

        Friend Sub New(ByVal designer As UltraToolbarsManagerDesigner)
            Me.designer = designer
        End Sub

        ' Disables the delete and cancel keyboard commands while dragging and starts
        ' a designer transaction for the drag operation.
        '
        Public Overrides Sub DragItemStart(ByVal itemType As DragItemType)
            Dim customizer As IToolbarCustomizer = Me
            customizer.CloseToolContextMenus()
            Me.RemoveAndStoreMenuCommand(System.ComponentModel.Design.StandardCommands.Delete, Me.oldDeleteCommand)
            Me.RemoveAndStoreMenuCommand(System.Windows.Forms.Design.MenuCommands.KeyCancel, Me.oldCancelCommand)

            ' With no host, the drag still runs but outside any transaction.
            Dim host As System.ComponentModel.Design.IDesignerHost = TryCast(Me.GetService(GetType(IDesignerHost)), IDesignerHost)
            Me.dragTransaction = If(host Is Nothing, Nothing, host.CreateTransaction("UltraToolbarsManager Drag"))

            ' A changing/changed pair with no member marks the whole manager as modified inside
            ' the open transaction.
            Dim cs As System.ComponentModel.Design.IComponentChangeService = TryCast(Me.GetService(GetType(IComponentChangeService)), IComponentChangeService)

            If Not cs Is Nothing Then
                Try
                    cs.OnComponentChanging(ManagerBeingDesigned, Nothing)
                    cs.OnComponentChanged(ManagerBeingDesigned, Nothing, Nothing, Nothing)
                Catch
                    If Not Me.dragTransaction Is Nothing Then
                        Me.dragTransaction.Cancel()
                    End If
                    Me.dragTransaction = Nothing
                    Throw
                End Try
            End If

            MyBase.DragItemStart(itemType)
        End Sub

        ' Restores the keyboard commands and commits the designer transaction
        ' if one was started in DragItemStart.
        '
        Public Overrides Sub DragItemEnd(ByVal itemType As DragItemType)
            ' RestoreMenuCommand does nothing for an empty slot, so a drag that found no command
            ' to remove ends without error.
            Me.RestoreMenuCommand(Me.oldDeleteCommand)
            Me.RestoreMenuCommand(Me.oldCancelCommand)

            If Not Me.dragTransaction Is Nothing Then
                Me.dragTransaction.Commit()
                Me.dragTransaction = Nothing
            End If

            MyBase.DragItemEnd(itemType)
        End Sub

        Public Overrides Function IsCustomizeDialogHandle(ByVal handle As System.IntPtr) As Boolean
            ' IsHandleCreated is checked first because reading Handle would create the window; a
            ' container that was never shown cannot match anyway.
            If Not Me.dockWithinContainerControl Is Nothing AndAlso Me.dockWithinContainerControl.IsHandleCreated AndAlso Me.dockWithinContainerControl.Handle = handle Then
                Return True
            End If

            Return MyBase.IsCustomizeDialogHandle(handle)
        End Function

        ' The customizer is disabled while any form is active.
        '
        Public Overrides ReadOnly Property IsEnabled() As Boolean
            Get
                If Me.areHooksDisabled Then
                    Return False
                End If

                ' The check runs on each read, so enabling can flip as focus moves between forms.
                Dim activeForm As Form = System.Windows.Forms.Form.ActiveForm
                ' If any form is active then return false.
                '
                If Not activeForm Is Nothing Then
                    Return False
                End If

                Return MyBase.IsEnabled
            End Get
        End Property

        Public Overrides Function IsPointInCurrentOpenSubForm(ByVal screenPt As System.Drawing.Point) As Boolean
            ' Maps the screen point to the window beneath it, then to its managed control and that
            ' control's form; a point over either of the two customize sub-dialogs counts as
            ' inside the open sub-form.
            Dim hWnd As System.IntPtr = NativeWindowMethods.WindowFromPointApi(screenPt)
            Dim ctl As Control = System.Windows.Forms.Control.FromChildHandle(hWnd)
            Dim topLevelParent As Form = If(ctl Is Nothing, Nothing, ctl.FindForm())

            If TypeOf topLevelParent Is CustomizeDialogAddCommand OrElse TypeOf topLevelParent Is CustomizeDialogExistingTool Then
                Return True
            End If

            Return MyBase.IsPointInCurrentOpenSubForm(screenPt)
        End Function

        Public Overrides Sub OnNewCustomizeToolSelected(ByVal tool As ToolBase, ByVal mousePoint As Point)
            ' Recording the tool before the base call lets the Delete key handler find it through
            ' the selection.
            Me.LastSelectedObject = tool

            MyBase.OnNewCustomizeToolSelected(tool, mousePoint)
        End Sub

        Public Overrides Sub OnToolbarClicked(ByVal toolbar As UltraToolbar)
            Me.LastSelectedObject = toolbar

            MyBase.OnToolbarClicked(toolbar)
        End Sub

        Public Overrides ReadOnly Property ShouldDisplayNewToolbarButton() As Boolean
            Get
                ' An inherited, read-only manager hides all three creation aids (this and the two
                ' properties below), since it cannot be changed here.
                Return Not designer.IsInheritedReadOnly
            End Get
        End Property

        Public Overrides ReadOnly Property ShouldDisplayNewToolPlaceHolder() As Boolean
            Get
                Return Not designer.IsInheritedReadOnly
            End Get
        End Property

        Public Overrides ReadOnly Property ShouldDisplayToolbarList() As Boolean
            Get
                Return Not designer.IsInheritedReadOnly
            End Get
        End Property

        Public Overrides Sub Dispose()
            ' The handlers added in Container are not removed; the form is disposed and the field
            ' cleared so Container will not return the old form.
            If Not Me.dockWithinContainerControl Is Nothing Then
                Me.dockWithinContainerControl.Dispose()
                Me.dockWithinContainerControl = Nothing
            End If

            MyBase.Dispose()
        End Sub

        Private ReadOnly Property Container() As Control
            Get

                ' Built only on first use; the IsDisposed test keeps a disposed customizer from
                ' building a new form.
                If Me.dockWithinContainerControl Is Nothing AndAlso Not Me.IsDisposed Then
                    Me.dockWithinContainerControl = New Form()
                    AddHandler Me.dockWithinContainerControl.MouseDown, AddressOf Me.OnDockWithinContainerMouseDown
                    AddHandler Me.dockWithinContainerControl.MouseUp, AddressOf Me.OnDockWithinContainerMouseUp
                    AddHandler Me.dockWithinContainerControl.MouseMove, AddressOf Me.OnDockWithinContainerMouseMove
                End If

                Return Me.dockWithinContainerControl
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing when the designer has no component or the component is not sited, so
        ''' every caller must allow for a missing service.
        ''' </summary>
        Private Function GetService(ByVal serviceType As Type) As Object
            If designer.Component Is Nothing Then
                Return Nothing
            End If
            Dim site As ISite = designer.Component.Site

            If Not site Is Nothing Then
                Return site.GetService(serviceType)
            End If

            Return Nothing
        End Function 'GetService

        Friend Sub EnterCustomizeMode()
            ' ManagerBeingDesigned is used without a null check here and in ExitCustomizeMode, so
            ' the component must be an UltraToolbarsManager.
            Dim manager As UltraToolbarsManager = Me.ManagerBeingDesigned

            manager.EnterCustomizeMode(Me)

            Me.InvalidateOverlayControl()
        End Sub

        Friend Sub ExitCustomizeMode()
            Dim manager As UltraToolbarsManager = Me.ManagerBeingDesigned

            ' Leaves customize mode only when this customizer is the one the manager is
            ' customizing with, so a mode begun by another dialog is left alone.
            If manager.Customizing AndAlso manager.CustomizeDialog Is Me Then
                manager.ExitCustomizeMode(Me)
            End If

            Me.InvalidateOverlayControl()
        End Sub

        ' Disables keyboard commands at design-time.
        '
        Private Sub RemoveAndStoreMenuCommand(ByVal commandId As System.ComponentModel.Design.CommandID, ByRef command As MenuCommand)
            ' A filled slot means an earlier removal was never restored; the debugger break flags
            ' this, and the lookup below then overwrites the slot.
            If Not command Is Nothing Then
                System.Diagnostics.Debugger.Break()
            End If

            Dim menuCommandService As IMenuCommandService = TryCast(Me.GetService(GetType(IMenuCommandService)), IMenuCommandService)

            If menuCommandService Is Nothing Then
                Return
            End If

            ' FindCommand returns Nothing when the command is not registered, leaving the slot
            ' empty so the later restore skips it.
            command = menuCommandService.FindCommand(commandId)

            If Not command Is Nothing Then
                menuCommandService.RemoveCommand(command)
            End If
        End Sub

        Private Sub RestoreMenuCommand(ByRef command As MenuCommand)
            If command Is Nothing Then
                Return
            End If

            Dim menuCommandService As IMenuCommandService = TryCast(Me.GetService(GetType(IMenuCommandService)), IMenuCommandService)

            If Not menuCommandService Is Nothing Then
                menuCommandService.AddCommand(command)
            End If

            ' Clearing the ByRef slot lets the next RemoveAndStoreMenuCommand run without hitting
            ' the filled-slot break.
            command = Nothing
        End Sub

        Friend Property AreNativeHooksDisabled() As Boolean
            Get
                Return Me.areHooksDisabled
            End Get
            Set(ByVal value As Boolean)
                Me.areHooksDisabled = value
            End Set
        End Property

        ''' <summary>
        ''' The three handlers pass mouse events from the hidden container straight to the manager's
        ''' customize-dialog handlers.
        ''' </summary>
        Private Sub OnDockWithinContainerMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
            Me.ManagerBeingDesigned.OnCustomizeDialogMouseDown(e)
        End Sub

        Private Sub OnDockWithinContainerMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
            Me.ManagerBeingDesigned.OnCustomizeDialogMouseUp(e)
        End Sub

        Private Sub OnDockWithinContainerMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
            Me.ManagerBeingDesigned.OnCustomizeDialogMouseMove(e)
        End Sub

        Private Sub InvalidateOverlayControl()
            ' Calls ISelectionUIService.SyncSelection through reflection.
            '
            Dim selUISrvc As Type = Type.GetType("System.Windows.Forms.Design.ISelectionUIService, System.Design")
            If selUISrvc Is Nothing Then
                Return
            End If

            Dim selUISrvcInstance As Object = _
                Me.GetService(selUISrvc)
            If selUISrvcInstance Is Nothing Then
                Return
            End If

            ' Any reflection failure is swallowed so that entering or leaving customize mode never
            ' fails because of the redraw step.
            Try
                Dim methodInfo As MethodInfo = selUISrvc.GetMethod("SyncSelection")
                If Not methodInfo Is Nothing Then
                    methodInfo.Invoke(selUISrvcInstance, New Object(-1) {})
                End If
            Catch
            End Try
        End Sub

        ' OnToolContextMenuCloseup and OnToolContextMenuDropDown disable keyboard
        ' commands at design-time while a dropdown tool is being customized
        ' by the user in the designer.
        '
        Protected Overrides Sub OnToolContextMenuCloseup(ByVal sender As Object, ByVal e As ToolDropdownEventArgs)
            ' Restoring after the base call and removing before it (in DropDown) brackets the base
            ' work with the commands taken out.
            MyBase.OnToolContextMenuCloseup(sender, e)

            If e.Tool.OwnerIsToolbarsManager Then
                Me.RestoreMenuCommand(Me.oldDeleteCommand)
                Me.RestoreMenuCommand(Me.oldMoveDownCommand)
                Me.RestoreMenuCommand(Me.oldMoveLeftCommand)
                Me.RestoreMenuCommand(Me.oldMoveRightCommand)
                Me.RestoreMenuCommand(Me.oldMoveUpCommand)
                Me.RestoreMenuCommand(Me.oldCancelCommand)
            End If
        End Sub

        Protected Overrides Sub OnToolContextMenuDropDown(ByVal sender As Object, ByVal e As ToolDropdownEventArgs)
            ' Only tools owned by the manager itself are handled; others leave the designer's
            ' commands in place.
            If e.Tool.OwnerIsToolbarsManager Then
                Me.RemoveAndStoreMenuCommand(System.ComponentModel.Design.StandardCommands.Delete, Me.oldDeleteCommand)
                Me.RemoveAndStoreMenuCommand(System.Windows.Forms.Design.MenuCommands.KeyMoveDown, Me.oldMoveDownCommand)
                Me.RemoveAndStoreMenuCommand(System.Windows.Forms.Design.MenuCommands.KeyMoveLeft, Me.oldMoveLeftCommand)
                Me.RemoveAndStoreMenuCommand(System.Windows.Forms.Design.MenuCommands.KeyMoveRight, Me.oldMoveRightCommand)
                Me.RemoveAndStoreMenuCommand(System.Windows.Forms.Design.MenuCommands.KeyMoveUp, Me.oldMoveUpCommand)
                Me.RemoveAndStoreMenuCommand(System.Windows.Forms.Design.MenuCommands.KeyCancel, Me.oldCancelCommand)
            End If

            MyBase.OnToolContextMenuDropDown(sender, e)
        End Sub

        Protected Overrides ReadOnly Property IsDesignMode() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Capture and docking both resolve to the same lazily built hidden form.
        ''' </summary>
        Protected Overrides ReadOnly Property ControlToReceiveCapture() As Control
            Get
                Return Me.DockWithinContainer
            End Get
        End Property

        Protected Overrides ReadOnly Property DockWithinContainer() As Control
            Get
                Return Me.Container
            End Get
        End Property

        Protected Friend Overrides ReadOnly Property ManagerBeingDesigned() As UltraToolbarsManager
            Get
                ' TryCast yields Nothing when the component is not a manager; the keyboard handler
                ' tests for this case.
                Return TryCast(Me.designer.Component, UltraToolbarsManager)
            End Get
        End Property

        ''' <summary>
        ''' Displays a form on the screen.
        ''' </summary>
        ''' <param name="form">Form to display</param>
        Public Overrides Function ShowDialog(ByVal form As Form) As DialogResult
            Return DesignerUtilities.ShowDialog(Me.ManagerBeingDesigned, form, False)
        End Function 'ShowDialog

        ' When the delete key is pressed on a tool or toolbar in the designer, remove it.
        ' 
        Protected Overrides Sub OnKeyboardHookCallback(ByVal sender As Object, ByVal e As KeyHookEventArgs)
            ' The base gets the key first; if it handled the key, nothing more is done here.
            MyBase.OnKeyboardHookCallback(sender, e)

            If e.Handled Then
                Return
            End If

            ' Hook code 0 is the Windows hook code for a message to act on; other codes are passed
            ' over.
            If Not e.HookCode = 0 Then
                Return
            End If

            If Not Me.IsEnabled Then
                Return
            End If

            If Me.ManagerBeingDesigned Is Nothing Then
                Return
            End If

            If e.EventType = KeyEventType.NC_KEYDOWN Then
                Dim vKey As Keys = e.KeyData

                Select Case vKey
                    Case Keys.Delete
                        Dim tool As ToolBase
                        Dim tbar As UltraToolbar

                        ' For a tool, the selection is cleared before removal and
                        ' ToolBeingCustomized is cleared afterward; a tool or toolbar with no
                        ' parent collection is not removed, but the key is still marked handled.
                        If TypeOf Me.SelectedObject Is ToolBase Then
                            tool = TryCast(Me.SelectedObject, ToolBase)
                            Me.LastSelectedObject = Nothing

                            If Not tool.ParentCollection Is Nothing Then
                                tool.ParentCollection.Remove(tool)
                            End If

                            Me.ManagerBeingDesigned.ToolBeingCustomized = Nothing
                            e.Handled = True
                        ElseIf TypeOf Me.SelectedObject Is UltraToolbar Then
                            ' The toolbar branch clears the selection but leaves
                            ' ToolBeingCustomized as it was.
                            tbar = TryCast(Me.SelectedObject, UltraToolbar)
                            Me.LastSelectedObject = Nothing

                            If Not tbar.ParentCollection Is Nothing Then
                                tbar.ParentCollection.Remove(tbar)
                            End If

                            e.Handled = True
                        End If
                End Select
            End If
        End Sub

    End Class

#End Region ' class InPlaceCustomizer

End Namespace

#End Region ' InPlaceCustomizer
