' Helpers for the toolbars manager that register tool types in the shared ToolTypes table, detach
' event handlers from forms, MDI parents, editors and the designer change service, and keep docked
' and floating toolbar windows in step with the manager's enabled, visible and redraw state.
' Docked areas live in the four fixed slots of dockAreas (indexes 0 to 3), and floating windows
' live in floatingWindowsList, which may be Nothing; most methods walk both in that order. Each
' unhook method clears the field it read, so a second call finds Nothing and does no work.
' SaveHelper writes floating positions back into toolbars before serializing.
' UpdateToolDragPointInfo resolves the drop target under the cursor during a customization drag,
' and SetToolDragCursor reads that result to pick the cursor.
Option Strict On

#Region "Imports"

Imports System.ComponentModel.Design
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Security
Imports System.Security.Permissions

Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars.Design
Imports Infragistics.Win.UltraWinDock

#End Region ' Imports

Namespace Infragistics.Win.UltraWinToolbars

    Partial Public Class UltraToolbarsManager
        Inherits UltraComponentControlManagerBase


#Region "Private Members"



        ''' <summary>
        ''' Backing field for the docking container. The two Sync methods and
        ''' UnregisterDockWithinContainer read it directly and return or skip their work when it is
        ''' Nothing; SetRedraw and ToggleContainerWidth go through the DockWithinContainer property
        ''' instead.
        ''' </summary>
        Private dockWithinContainerValue As Control

        ' A System.Collections.ArrayList of Window Controls (Type FloatingToolbarWindowBase)
        '
        Private floatingWindowsList As ArrayList

        ' UltraToolbarsDockArea Controls in array, indexed by DockedLocation
        '

        ' The MdiParentManager
        '

        ' True while redraw has been turned off and not yet turned back on.
        '

        ' The currently active non-managed Mdi child
        '

        'The customization dialog that is currently being used

        'Member used for drag operations to the toolbars when 
        'Customizing

        ' The form whose ParentChanged event is currently being hooked. 
        '

#End Region ' Private Members

        Private Shared toolProviderInstance As ToolProvider
        ''' <summary>
        ''' Returns True when the ID ends up registered to this provider, whether newly added or
        ''' already present. Returns False when the existing entry is not a ToolDefinition, or when
        ''' instanceNameBase is empty. Throws when the ID belongs to a different provider or when
        ''' provider is Nothing. For example, a second call with the same provider instance and GUID
        ''' returns True and adds nothing.
        ''' </summary>
        Private Shared Function RegisterToolType(ByVal provider As IToolProvider, ByVal toolID As Guid, ByVal customizerDisplayName As String, ByVal instanceNameBase As String, ByVal isCustom As Boolean) As Boolean

            'CHECK WHETHER ALREADY REGISTERED

            ' Check if it is already registered
            '
            If ToolTypes.Contains(toolID) Then
                ' TryCast yields Nothing when the stored value is some other type; that case falls
                ' through to the False return below.
                Dim toolDef As ToolDefinition = TryCast(ToolTypes(toolID), ToolDefinition)

                If toolDef IsNot Nothing Then
                    ' This is a reference comparison, so only the same provider instance may
                    ' re-register an ID without an exception.
                    If toolDef.ToolProvider IsNot provider Then
                        Throw New InvalidOperationException("Tool ID already registered by another tool provider!")
                    Else
                        Return True
                    End If
                Else
                    Return False
                End If
            End If

            ' Check if toolProvider is valid
            '
            If provider Is Nothing Then
                ' The duplicate check runs before this null check. A Nothing provider passed for
                ' an ID that is already registered to a real provider therefore raises the
                ' InvalidOperationException above, not this one.
                Throw New ArgumentException("ToolProvider is null!  You must supply a reference to an object that implemenets IToolProvider.")
            End If

            ' Check if instanceNameBase is valid
            '
            If instanceNameBase = String.Empty Then
                ' VB string equality treats Nothing as equal to String.Empty, so a Nothing name
                ' base also returns False and nothing is registered.
                Return False
            End If

            ' Check if customizerDisplayName is valid
            '
            If customizerDisplayName = String.Empty Then
                ' With no display name, the customizer shows the GUID's string form.
                customizerDisplayName = toolID.ToString()
            End If

            ' The lock covers the Add and a second Contains check, not the Contains check above.
            System.Threading.Monitor.Enter(ToolTypes)
            Try
                ' Another thread may have added the ID between the unlocked check and
                ' Monitor.Enter. The recursive call re-enters the monitor, which is reentrant on
                ' the same thread, and settles the result through the already-registered branch at
                ' the top.
                If ToolTypes.Contains(toolID) Then
                    Return RegisterToolType(provider, toolID, customizerDisplayName, instanceNameBase, isCustom)
                End If

                ' Otherwise, add the new tool to the list.
                '
                ToolTypes.Add(toolID, New ToolDefinition(provider, toolID, customizerDisplayName, instanceNameBase.Replace(" ", ""), isCustom))
            Finally
                ' Runs even when Add throws, so the table's lock is never left held.
                System.Threading.Monitor.Exit(ToolTypes)
            End Try

            Return True
        End Function  ' RegisterToolType

        ''' <summary>
        ''' Works only while the filter is active and asserts unmanaged-code permission around the
        ''' removal. The flag is cleared only after RemoveManager returns. If that call throws, the
        ''' empty Catch leaves messageFilterActive True, so a later call tries the removal again.
        ''' </summary>
        Friend Sub RemoveMessageFilter()
            If messageFilterActive Then
                Try
                    Dim permissions As New SecurityPermission(SecurityPermissionFlag.UnmanagedCode)
                    permissions.Assert()

                    MessageFilterManager.RemoveManager(Me)

                    messageFilterActive = False
                    CodeAccessPermission.RevertAssert()
                Catch
                End Try
            End If
        End Sub ' RemoveMessageFilter


        ''' <summary>
        ''' Passes the ownership flag to every docked area and then to every floating window's dock
        ''' area. When taking ownership, each area's control element first runs
        ''' VerifyChildElements(True), so the element tree is checked before its controls are
        ''' reparented.
        ''' </summary>
        Private Sub ReparentContainedControls(ByVal takeOwnership As Boolean)
            ' Process the visible dockAreas first
            '
            Dim i As Integer
            ' Visits the four fixed docked slots; empty slots are Nothing and are skipped.
            For i = 0 To 3
                If dockAreas(i) IsNot Nothing Then
                    If takeOwnership Then
                        dockAreas(i).ControlElement.VerifyChildElements(True)
                    End If

                    dockAreas(i).ReparentContainedControls(takeOwnership)
                End If
            Next i

            ' Also process the dockareas of the floating windows
            '
            If floatingWindowsList IsNot Nothing Then
                For Each window As FloatingToolbarWindowBase In floatingWindowsList
                    If takeOwnership Then
                        window.DockArea.ControlElement.VerifyChildElements(True)
                    End If

                    window.DockArea.ReparentContainedControls(takeOwnership)
                Next window
            End If
        End Sub ' ReparentContainedControls


        ''' <summary>
        ''' Turning redraw on through SetRedraw also clears setRedrawPending and asks the container
        ''' to repaint.
        ''' </summary>
        Private Sub ResetDockContainerRedrawState()
            SetRedraw(True)
        End Sub ' ResetDockContainerRedrawState


        ''' <summary>
        ''' The BeginUpdate/EndUpdate pair brackets the Enabled toggle on every floating window.
        ''' Unlike ToggleFloatingWindowEnabledSettings, this reads the FloatingWindows property
        ''' rather than the list field.
        ''' </summary>
        Private Sub ResetFloatingWindowsEnabledState()
            Me.BeginUpdate()

            For Each win As FloatingToolbarWindowBase In FloatingWindows

                'This is the recommend way of forcing the
                '.NET Framework to sync the windows enable
                'state with it's ControlStyles.Enabled  boolean
                win.Enabled = False
                win.Enabled = True

            Next win

            Me.EndUpdate()
        End Sub 'ResetFloatingWindowsEnabledState


        ''' <summary>
        ''' Copies each floating window's current screen location and dock-area size into its
        ''' toolbar, so the saved data reflects where the windows are now. It then wraps the manager
        ''' in an UltraToolbarsStreamer and serializes it with a binary or SOAP formatter. The
        ''' StreamingContext carries saveCustomizations as its additional-context object for the
        ''' streamer to read.
        ''' </summary>
        Private Sub SaveHelper(ByVal stream As Stream, ByVal saveAsBinary As Boolean, ByVal saveCustomizations As Boolean)
            If floatingWindowsList IsNot Nothing Then
                For Each window As FloatingToolbarWindowBase In floatingWindowsList
                    ' The location saved is the window's own, but the size saved is its inner dock
                    ' area's, not the outer window's.
                    window.Toolbar.InternalSetFloatingLocation(window.Location)
                    window.Toolbar.InternalSetFloatingSize(window.DockArea.Size)
                Next window
            End If

            ' One streamer is built for either format, so the same object graph is written in
            ' binary or SOAP form.
            Dim ultraToolbarsStreamer As New UltraToolbarsStreamer(Me)

            If saveAsBinary Then
                Dim formatter As BinaryFormatter = New BinaryFormatter(Nothing, New StreamingContext(StreamingContextStates.Persistence, saveCustomizations))

                ' With the Simple assembly style, deserialization does not need an exact match of
                ' the assembly that wrote the stream.
                formatter.AssemblyFormat = System.Runtime.Serialization.Formatters.FormatterAssemblyStyle.Simple
                Try
                    formatter.Serialize(stream, ultraToolbarsStreamer)

                Catch ex As Exception
                    ' Any failure during Serialize is rethrown as an ApplicationException with a
                    ' localized message; the original exception is kept as the inner exception.
                    Throw New System.ApplicationException(SR.GetString("LE_V2_Exception_109"), ex)
                End Try
            Else
                Dim formatter As SoapFormatter = New SoapFormatter(Nothing, New StreamingContext(StreamingContextStates.Persistence, saveCustomizations))
                formatter.AssemblyFormat = System.Runtime.Serialization.Formatters.FormatterAssemblyStyle.Simple
                Try
                    formatter.Serialize(stream, ultraToolbarsStreamer)

                Catch ex As Exception
                    Throw New System.ApplicationException(SR.GetString("LE_V2_Exception_109"), ex)
                End Try
            End If
        End Sub 'SaveHelper


        ''' <summary>
        ''' Does nothing when no customize dialog is open. Otherwise it stores the flag in the
        ''' backing field and then passes it to the dialog through the customizeDialogHasCapture
        ''' member.
        ''' </summary>
        Private Sub SetCustomizeDialogCapture(ByVal setOn As Boolean)
            If customizeDialog IsNot Nothing Then
                _customizeDialogHasCapture = setOn
                customizeDialog.SetCapture(customizeDialogHasCapture)
            End If
        End Sub 'SetCustomizeDialogCapture


        ''' <summary>
        ''' HookActiveMdiChildEvents runs on every call, even when the form is unchanged. After it,
        ''' the Layout and Closed handlers move from the previous non-managed child to the new one,
        ''' so at most one such form is subscribed. Passing Nothing detaches the previous form and
        ''' leaves none hooked.
        ''' </summary>
        Private Sub SetNonManagedActiveMdiChildForm(ByVal childForm As Form)
            HookActiveMdiChildEvents(childForm)

            ' Returning here for the same form keeps the Layout and Closed handlers from being
            ' added twice.
            If childForm Is nonManagedActiveMdiChildForm Then
                Return
            End If

            If nonManagedActiveMdiChildForm IsNot Nothing Then
                RemoveHandler nonManagedActiveMdiChildForm.Layout, AddressOf OnFormLayout
                RemoveHandler nonManagedActiveMdiChildForm.Closed, AddressOf OnMdiChildFormClosed
            End If

            nonManagedActiveMdiChildForm = childForm

            If nonManagedActiveMdiChildForm IsNot Nothing Then
                AddHandler nonManagedActiveMdiChildForm.Layout, AddressOf OnFormLayout
                AddHandler nonManagedActiveMdiChildForm.Closed, AddressOf OnMdiChildFormClosed
            End If
        End Sub 'SetNonManagedActiveMdiChildForm


        ''' <summary>
        ''' Sends the native redraw message with TRUE or FALSE to each visible child of
        ''' DockWithinContainer; hidden children are skipped. When turning redraw on, it then asks
        ''' the container window to redraw with the given flags. Native calls run under an
        ''' unmanaged-code assert. A SecurityException stops the work silently and leaves
        ''' setRedrawPending at its prior value.
        ''' </summary>
        Private Sub SetRedraw(ByVal setRedrawOn As Boolean)
            If Me.DockWithinContainer Is Nothing Then
                Return
            End If

            Try
                Dim permissions As New SecurityPermission(SecurityPermissionFlag.UnmanagedCode)
                ' The assert covers the native SendMessage and RedrawWindow calls below.
                permissions.Assert()

                ' We've got to turn redraw on or off for all the child controls 
                ' of the DockWithinContainer that are visible.
                ' 
                For Each childControl As Control In Me.DockWithinContainer.Controls
                    If childControl.Visible Then
                        NativeWindowMethods.SendMessageApi(childControl.Handle, 11, If(setRedrawOn, NativeWindowMethods.TRUE, NativeWindowMethods.FALSE), IntPtr.Zero)
                    End If
                Next childControl

                ' If we canceled the transition before finishing, then we'll need to do 
                ' it on the next setredraw to true (i.e. during the update).
                '
                setRedrawPending = Not setRedrawOn
                ' Only the on transition repaints the container; turning redraw off sends the
                ' messages and records the pending state.
                If setRedrawOn Then
                    NativeWindowMethods.RedrawWindowApi(Me.DockWithinContainer.Handle, IntPtr.Zero, IntPtr.Zero, &H787UI)
                End If
            Catch se As SecurityException
            End Try
        End Sub 'SetRedraw


        ''' <summary>
        ''' Does nothing outside a tool drag. It shows the no-drop cursor over a no-drop zone, or
        ''' when there is no virtual tool under the point and the point is not over the dragged tool
        ''' itself. Otherwise it shows the copy cursor when the tested modifier bit is held and the
        ''' tool is a root tool, allows multiple instances, or has no instances; every other case
        ''' gets the move cursor.
        ''' </summary>
        Private Sub SetToolDragCursor(ByVal screenPoint As Point)
            If toolBeingDragged Is Nothing Then
                Return
            End If

            If Me.ToolDragPointInfo.IsOverNoDropZone OrElse (Me.ToolDragPointInfo.VToolUnderDragPoint Is Nothing AndAlso Not Me.ToolDragPointInfo.IsOverToolBeingDragged) Then
                Cursor.Current = CustomizeToolNoDropCursor
            Else
                ' Control.ModifierKeys is masked with this bit; the copy cursor is considered only
                ' when the bit is held.
                If (CInt(Control.ModifierKeys) And &H20000) = &H20000 Then

                    If toolBeingDragged.IsRootTool Then
                        Cursor.Current = CustomizeToolCopyCursor
                        Return
                    Else
                        ' For example, a non-root tool that disallows multiple instances and
                        ' already has one instance fails this test, so the move cursor is shown
                        ' even with the key held.
                        If toolBeingDragged.AllowMultipleInstancesResolved OrElse toolBeingDragged.SharedProps.ToolInstances.Count <= 0 Then
                            Cursor.Current = CustomizeToolCopyCursor
                            Return
                        End If
                    End If

                End If

                Cursor.Current = CustomizeToolMoveCursor
            End If
        End Sub 'SetToolDragCursor


        ''' <summary>
        ''' Returns False when no popup is open. Otherwise it finds the popup-control tool, either
        ''' the active tool or the tool named by the current popup's agent. It returns False when
        ''' that tool is open and its contained control has focus, or when the active tool's editor
        ''' is in edit mode, so those keys reach the control or editor; in every other case it
        ''' returns True.
        ''' </summary>
        Private Function ShouldKeyMessageBeEaten() As Boolean
            If CurrentPopupControl IsNot Nothing Then
                Dim tool As PopupControlContainerToolBase = TryCast(ActiveTool, PopupControlContainerToolBase)

                If tool Is Nothing Then
                    Dim agent As PopupControlContainerAgent = TryCast(CurrentPopupControl.MenuAgent, PopupControlContainerAgent)

                    ' Falls back to the popup's menu agent when the active tool is not itself a
                    ' popup-control container tool.
                    If agent IsNot Nothing Then tool = agent.PopupControlTool
                End If

                If tool IsNot Nothing AndAlso tool.IsOpen Then
                    Dim agent As PopupControlContainerAgent = TryCast(tool.MenuAgent, PopupControlContainerAgent)

                    If agent IsNot Nothing AndAlso agent.ContainedControl IsNot Nothing AndAlso agent.ContainedControl.ContainsFocus Then Return False
                End If

                If ActiveTool IsNot Nothing AndAlso ActiveTool.Editor IsNot Nothing AndAlso ActiveTool.Editor.IsInEditMode Then Return False

                Return True
            Else
                Return False
            End If


        End Function

        ''' <summary>
        ''' The guard flag is set only during a showing pass, not a hiding pass. A show request
        ''' becomes a hide when an MDI parent manager exists. At run time it also becomes a hide
        ''' unless the parent form is visible, not minimized and active. When no parent form is
        ''' found, or in design mode, the request stands. Hiding first cancels pending and open
        ''' submenus on each window's toolbar.
        ''' </summary>
        Private Sub ShowFloatingWindows(ByVal show As Boolean)
            ' If we are already in the process of showing the floating windows,
            ' then don't do it, since this is only called for things like show 
            ' the floating windows again after hiding them.
            '
            If showingFloatingWindows Then
                Return
            End If

            Dim shouldReEnableWindowBeforeShow As Boolean = False

            If show Then
                If mdiParentManager IsNot Nothing Then
                    show = False
                ElseIf Not Me.DesignMode Then
                    Dim parentForm As Form = Me.FindForm()
                    If parentForm IsNot Nothing Then
                        show = parentForm.Visible AndAlso parentForm.WindowState <> FormWindowState.Minimized AndAlso IsFormActive
                        ' A modal parent causes each hidden floating window to have its Enabled
                        ' state toggled before it is shown.
                        shouldReEnableWindowBeforeShow = parentForm.Modal
                    End If
                End If
            End If


            showingFloatingWindows = show
            Try

                If floatingWindowsList IsNot Nothing Then
                    For Each win As FloatingToolbarWindowBase In floatingWindowsList
                        If show Then
                            ' The window currently being dragged is left as it is during a showing
                            ' pass.
                            If floatingWindowBeingDragged IsNot win Then
                                If win.Visible = False Then
                                    If shouldReEnableWindowBeforeShow Then
                                        win.Enabled = False
                                        win.Enabled = True
                                    End If
                                End If
                                ' Called for every non-dragged window, including ones already
                                ' visible.
                                win.ShowNoActivate()
                            End If
                        Else
                            win.Toolbar.CancelPendingSubmenuDropDowns()
                            win.Toolbar.CloseOpenSubmenuTools(Nothing)
                            win.Visible = False
                        End If
                    Next win
                End If
            Finally
                ' Runs even if a window operation throws, so the guard never stays set; the fade
                ' timer is then rechecked against the new visibility.
                showingFloatingWindows = False

                CheckFloatingToolbarFadeTimerState()
            End Try
        End Sub 'ShowFloatingWindows


        ''' <summary>
        ''' Copies the manager's Enabled value to each docked area while the container's layout is
        ''' suspended, and dirties all elements so they repaint in the new state. It then resumes
        ''' layout with a pending layout performed and updates the floating windows. When the
        ''' container is Nothing, the early return skips the floating windows too.
        ''' </summary>
        Private Sub SyncAssociatedObjectsEnabledState()

            If dockWithinContainerValue Is Nothing Then
                Return
            End If

            dockWithinContainerValue.SuspendLayout()

            ' Process the visible dockAreas first
            '
            Try
                Dim i As Integer
                For i = 0 To 3
                    If dockAreas(i) IsNot Nothing Then
                        dockAreas(i).Enabled = Me.Enabled

                    End If
                Next i

                ' Dirtying happens inside the Try, so ResumeLayout still runs if it throws.
                DirtyAllElements()

            Finally
                dockWithinContainerValue.ResumeLayout(True)
            End Try

            ' Also process the floating windows
            '
            If floatingWindowsList IsNot Nothing Then
                For Each window As FloatingToolbarWindowBase In floatingWindowsList
                    window.Enabled = Me.Enabled

                Next window
            End If
        End Sub 'SyncAssociatedObjectsEnabledState

        ''' <summary>
        ''' Same pattern as the enabled sync for docked areas, but floating windows go through
        ''' ShowFloatingWindows rather than having Visible set directly. That means a True value
        ''' still passes its MDI, minimized-form and active-form checks.
        ''' </summary>
        Private Sub SyncAssociatedObjectsVisibleState()
            If dockWithinContainerValue Is Nothing Then
                Return
            End If

            dockWithinContainerValue.SuspendLayout()

            ' Process the visible dockAreas first
            '
            Try
                Dim i As Integer
                For i = 0 To 3

                    If dockAreas(i) IsNot Nothing Then
                        dockAreas(i).Visible = Me.Visible
                    End If
                Next i

            Finally
                dockWithinContainerValue.ResumeLayout(True)
            End Try

            ShowFloatingWindows(Me.Visible)
        End Sub ' SyncAssociatedObjectsVisibleState

        ''' <summary>
        ''' Nudges widths so the container lays out again. In an MDI container form, the first
        ''' MdiClient is widened by one pixel and the method returns, leaving the form's width
        ''' untouched. Otherwise the container shrinks by one pixel and grows back, so its final
        ''' width is unchanged but each assignment is a real size change.
        ''' </summary>
        Private Sub ToggleContainerWidth()
            If Me.DockWithinContainer IsNot Nothing Then
                Dim parent As Form = TryCast(Me.DockWithinContainer, Form)

                If parent IsNot Nothing AndAlso parent.IsMdiContainer Then
                    Dim client As MdiClient

                    For Each c As Control In parent.Controls
                        client = TryCast(c, MdiClient)

                        If client IsNot Nothing Then
                            client.Width += 1
                            Return
                        End If
                    Next c
                End If

                Me.DockWithinContainer.Width -= 1
                Me.DockWithinContainer.Width += 1
            End If
        End Sub


        ''' <summary>
        ''' Returns False while a popup is open, or when there is no main menu bar or it has no
        ''' tool. It takes the first tool from GetNextTool(Nothing, ...), moving past a leading
        ''' SystemMenuTool when another tool follows. Calling it again on an already active tool
        ''' clears capture and the active tool; otherwise auto drop-down is turned off, the menu bar
        ''' takes capture and the tool becomes active.
        ''' </summary>
        Private Function ToggleFirstMenuItemFocus() As Boolean
            If CurrentPopupControl IsNot Nothing Then
                Return False
            End If

            Dim toolbar As UltraToolbar = MainMenuBar

            If toolbar IsNot Nothing Then
                Dim tool As ToolBase = toolbar.Tools.GetNextTool(Nothing, True, True, False, False)

                ' If this is the system menu, get the next one, but
                ' we may not have a non-system menu, in which case we
                ' should just ignore this.
                '
                If TypeOf tool Is SystemMenuTool Then
                    ' If the system menu is the only tool, t is Nothing and the system menu itself
                    ' stays the candidate.
                    Dim t As ToolBase = toolbar.Tools.GetNextTool(tool, True, True, False, False)

                    If t IsNot Nothing Then
                        tool = t
                    End If
                End If

                If tool IsNot Nothing Then
                    Dim temp As ToolBase = ActiveTool

                    If tool Is ActiveTool Then
                        ToolbarWithCapture = Nothing
                        InternalSetActiveTool(Nothing, False, False)
                    Else
                        toolbar.AutoDropDownMode = False
                        ToolbarWithCapture = toolbar
                        InternalSetActiveTool(tool, True, False)
                    End If

                    ' True means a tool was either activated or deactivated.
                    Return True
                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' Performs the same Enabled toggle as ResetFloatingWindowsEnabledState, but reads the list
        ''' field, skips a missing or empty list, and does no BeginUpdate/EndUpdate bracketing.
        ''' </summary>
        Private Sub ToggleFloatingWindowEnabledSettings()
            If floatingWindowsList IsNot Nothing AndAlso floatingWindowsList.Count > 0 Then
                For Each window As FloatingToolbarWindowBase In floatingWindowsList

                    'This is the recommend way of forcing the
                    '.NET Framework to sync the windows enable
                    'state with it's ControlStyles.Enabled  boolean
                    window.Enabled = False
                    window.Enabled = True
                Next window
            End If
        End Sub 'ToggleFloatingWindowEnabledSettings


        ''' <summary>
        ''' Acts as a one-shot handler: a tick that arrives after the timer was disabled is ignored,
        ''' and otherwise the timer is stopped at once. Immediate tooltip mode survives only if the
        ''' cursor is still over a tool that should show a tooltip. That is checked first by
        ''' hit-testing the dock area under the cursor, then with ToolFromPoint for toolbar-owned
        ''' tools. Otherwise the mode is cleared and the tooltip hidden.
        ''' </summary>
        Private Sub ToolTipDisplayModeDelayTimerExpired(ByVal source As Object, ByVal e As EventArgs)
            If Not ToolTipDisplayModeDelayTimer.Enabled Then
                Return
            End If

            ToolTipDisplayModeDelayTimer.Enabled = False

            Dim dockAreaUnderCursor As UltraToolbarsDockArea = Me.DockAreaFromDragPoint(Cursor.Position)

            ' A dock area that is disposed or being disposed is not hit-tested; the ToolFromPoint
            ' check below still runs.
            If dockAreaUnderCursor IsNot Nothing AndAlso Not dockAreaUnderCursor.IsDisposed AndAlso Not dockAreaUnderCursor.Disposing Then
                Dim uiElementUnderCursor As UIElement = dockAreaUnderCursor.ControlElement.ElementFromPoint( _
                    dockAreaUnderCursor.PointToClient(Cursor.Position))

                If uiElementUnderCursor IsNot Nothing Then
                    Dim ctx As Object = uiElementUnderCursor.GetContext(GetType(ToolBase))

                    If ctx IsNot Nothing Then
                        Dim tool As ToolBase = TryCast(ctx, ToolBase)

                        If tool.ShouldDisplayToolTip Then
                            Return
                        End If
                    End If
                End If
            End If

            Dim toolUnderCursor As ToolBase = ToolFromPoint(Control.MousePosition)

            ' This second check counts only tools whose owner is a toolbar.
            If toolUnderCursor IsNot Nothing AndAlso toolUnderCursor.OwnerIsToolbarInternal Then
                If toolUnderCursor.ShouldDisplayToolTip Then
                    Return
                End If
            End If

            ' Cleared only after both checks fail, so the next tooltip waits for the normal delay
            ' again.
            immediateToolTipDisplayMode = False

            HideToolTip(True)
        End Sub


        ''' <summary>
        ''' Acts only when the dock area under the mouse holds capture and a toolbar drag is in
        ''' progress. For each other dock area from GetDockAreas, it calls
        ''' TransferToolbarDragCapture on the element under the mouse, passing that other area's
        ''' element; the element under the mouse is itself skipped.
        ''' </summary>
        Private Sub TransferToolbarDragMouseCapture(ByVal dockAreaUnderMouse As UltraToolbarsDockArea)
            If dockAreaUnderMouse Is Nothing OrElse Not dockAreaUnderMouse.Capture Then
                Return
            End If
            If ToolbarBeingDragged Is Nothing Then
                Return
            End If

            Dim dockAreaElementUnderMouse As UltraToolbarsDockAreaUIElement = TryCast(dockAreaUnderMouse.ControlElement, UltraToolbarsDockAreaUIElement)

            For Each dockArea As UltraToolbarsDockArea In Me.GetDockAreas()
                If dockArea IsNot Nothing Then

                    If dockArea.ControlElement IsNot Nothing AndAlso dockArea.ControlElement IsNot dockAreaElementUnderMouse Then

                        Dim dockAreaElement As UltraToolbarsDockAreaUIElement = TryCast(dockArea.ControlElement, UltraToolbarsDockAreaUIElement)

                        dockAreaElementUnderMouse.TransferToolbarDragCapture(dockAreaElement)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Removes the Resize and Disposed handlers and clears the field, so calls after the first
        ''' do nothing.
        ''' </summary>
        Private Sub UnhookActiveMdiChildEvents()
            If hookedActiveMdiChild IsNot Nothing Then

                RemoveHandler hookedActiveMdiChild.Resize, AddressOf OnActiveMdiChildResize
                RemoveHandler hookedActiveMdiChild.Disposed, AddressOf OnActiveMdiChildDisposed
                hookedActiveMdiChild = Nothing
            End If
        End Sub ' UnhookActiveMdiChildEvents()


        ''' <summary>
        ''' The flag is cleared only when the service is found. If GetService returns Nothing, the
        ''' flag stays True and a later call tries the removal again.
        ''' </summary>
        Private Sub UnhookComponentChangeService()
            If hookedIntoComponentChangeService Then
                Dim componentChangeService As IComponentChangeService = TryCast(GetService(GetType(IComponentChangeService)), IComponentChangeService)

                If componentChangeService IsNot Nothing Then
                    hookedIntoComponentChangeService = False
                    RemoveHandler componentChangeService.ComponentRemoving, AddressOf OnComponentRemoving
                    RemoveHandler componentChangeService.ComponentRename, AddressOf OnComponentRename
                End If
            End If
        End Sub 'UnhookComponentChangeService()

        ' Unhooks the editor's events
        Private Sub UnhookEditorEvents(ByVal editor As EmbeddableEditorBase)

            ' The editor is dereferenced without a check, so it must not be Nothing. This removes
            ' the seven edit-mode, key and value-change handlers.
            RemoveHandler editor.AfterEnterEditMode, AddressOf OnEditor_AfterEnterEditMode
            RemoveHandler editor.AfterExitEditMode, AddressOf OnEditor_AfterExitEditMode
            RemoveHandler editor.BeforeEnterEditMode, AddressOf OnEditor_BeforeEnterEditMode
            RemoveHandler editor.KeyDown, AddressOf OnEditor_KeyDown
            RemoveHandler editor.KeyPress, AddressOf OnEditor_KeyPress
            RemoveHandler editor.KeyUp, AddressOf OnEditor_KeyUp
            RemoveHandler editor.ValueChanged, AddressOf OnEditor_ValueChanged
            '
            ' Unhook DropDown events if the editor supports a drop down
            '
            If editor.SupportsDropDown Then
                ' When SupportsDropDown is True, the editor must derive from EditorWithText;
                ' otherwise each DirectCast here throws InvalidCastException.
                RemoveHandler DirectCast(editor, EditorWithText).BeforeDropDown, AddressOf OnEditor_BeforeDropDown
                RemoveHandler DirectCast(editor, EditorWithText).AfterDropDown, AddressOf OnEditor_AfterDropdown
                RemoveHandler DirectCast(editor, EditorWithText).AfterCloseUp, AddressOf OnEditor_AfterCloseup
                RemoveHandler DirectCast(editor, EditorWithText).SelectionChanged, AddressOf OnEditor_SelectionChanged
            End If
        End Sub 'UnhookEditorEvents

        ''' <summary>
        ''' First detaches ParentChanged from the separately tracked form. Then it keeps the hooked
        ''' container in a local, runs UnhookMdiParentEvents, and removes the container-level
        ''' handlers from that local. If the container is a Form, it also removes the form-only
        ''' handlers and resets the cached window state. hookedContainerControl is cleared last.
        ''' </summary>
        Private Sub UnhookFormEvents()
            If onParentChangedForm IsNot Nothing Then
                RemoveHandler onParentChangedForm.ParentChanged, AddressOf OnFormParentChanged
                onParentChangedForm = Nothing
            End If

            ' The removals below use this local, so they target the container that was hooked when
            ' the method began.
            Dim hookedContainer As ContainerControl = hookedContainerControl

            Me.UnhookMdiParentEvents()

            If hookedContainer IsNot Nothing Then
                RemoveHandler hookedContainer.Layout, AddressOf OnFormLayout
                RemoveHandler hookedContainer.Move, AddressOf OnFormMove
                RemoveHandler hookedContainer.Resize, AddressOf OnFormResize
                RemoveHandler hookedContainer.Paint, AddressOf OnFormPaint
                RemoveHandler hookedContainer.ParentChanged, AddressOf OnFormParentChanged

            End If


            ' TryCast returns Nothing for a plain ContainerControl, so the form-only handlers are
            ' removed only when a Form was hooked.
            Dim hookedForm As Form = TryCast(hookedContainer, Form)

            If hookedForm IsNot Nothing Then
                RemoveHandler hookedForm.Activated, AddressOf OnFormActivated
                RemoveHandler hookedForm.Closed, AddressOf OnFormClosed
                RemoveHandler hookedForm.Deactivate, AddressOf OnFormDeactivate

                RemoveHandler hookedForm.MdiChildActivate, AddressOf OnFormMdiChildActivated
                RemoveHandler hookedForm.MenuStart, AddressOf OnFormMenuStart
                RemoveHandler hookedForm.SizeChanged, AddressOf OnFormSizeChanged
                RemoveHandler hookedForm.LocationChanged, AddressOf OnFormLocationChanged
                RemoveHandler hookedForm.Disposed, AddressOf OnFormDisposed
                RemoveHandler hookedForm.Load, AddressOf OnModalFormLoad

                cachedFormWindowState = Nothing
            End If

            hookedContainerControl = Nothing
        End Sub 'UnhookFormEvents

        ''' <summary>
        ''' Only when a form was hooked does this remove its Load and MdiChildActivate handlers,
        ''' clear the field and then detach the MDI parent events.
        ''' </summary>
        Private Sub UnhookEndInitForm()
            If hookedEndInitForm IsNot Nothing Then
                RemoveHandler hookedEndInitForm.Load, AddressOf OnFormLoad
                RemoveHandler hookedEndInitForm.MdiChildActivate, AddressOf OnFormMdiChildActivated

                hookedEndInitForm = Nothing
                UnhookMdiParentEvents()
            End If
        End Sub

        ''' <summary>
        ''' The field is cleared even when it was already Nothing.
        ''' </summary>
        Private Sub UnhookEndInitUserControl()
            If hookedUserControl IsNot Nothing Then
                RemoveHandler hookedUserControl.Load, AddressOf OnFormLoad
            End If

            hookedUserControl = Nothing
        End Sub 'UnhookEndInitUserControl


        ''' <summary>
        ''' One handler serves all three parent events, so all three subscriptions are removed
        ''' before the field is cleared.
        ''' </summary>
        Private Sub UnhookMdiParentEvents()
            If hookedMdiParent Is Nothing Then
                Return
            End If

            RemoveHandler hookedMdiParent.MdiChildActivate, AddressOf OnMdiParentFormActivationChanged
            RemoveHandler hookedMdiParent.Activated, AddressOf OnMdiParentFormActivationChanged
            RemoveHandler hookedMdiParent.Deactivate, AddressOf OnMdiParentFormActivationChanged
            hookedMdiParent = Nothing
        End Sub 'UnhookMdiParentEvents


        ''' <summary>
        ''' Any exception from the unregister call is swallowed; the container field is left as it
        ''' is.
        ''' </summary>
        Private Sub UnregisterDockWithinContainer()
            If Me.dockWithinContainerValue IsNot Nothing Then
                Try
                    DockingAreaManager.UnregisterDockingAreaParent(Me.dockWithinContainerValue)

                Catch
                End Try
            End If
        End Sub ' UnregisterDockWithinContainer


        ''' <summary>
        ''' Resolves what lies under a screen point during a tool drag and passes it to the
        ''' six-argument overload. It checks the customize dialog first, then docked areas, floating
        ''' windows and open popups. It then resolves a tool from the hit element, applies
        ''' visibility and customization filters, and picks a before-or-after insertion target. Each
        ''' exit with no target passes Nothing for both tools and True as the last argument.
        ''' </summary>
        Private Sub UpdateToolDragPointInfo(ByVal screenPoint As Point)
            Dim hWndUnderCursor As IntPtr = WindowFromPoint(screenPoint)

            Dim popupDockArea As Boolean = False

            ' A point over the customize dialog, whose window is also under the cursor, yields no
            ' drop target.
            If Customizing AndAlso Me.customizeDialog IsNot Nothing AndAlso Me.customizeDialog.IsPointOverCustomizer(screenPoint) AndAlso Me.customizeDialog.IsCustomizeDialogHandle(hWndUnderCursor) Then
                Me.UpdateToolDragPointInfo(screenPoint, Nothing, Nothing, False, False, True)
            Else

                Dim dockAreaUnderCursor As ControlUIElementBase = Nothing
                Dim dockAreaPoint As Point = Point.Empty

                ' Determine if the Point is over the DockAreaUIElement
                '
                Dim index As Integer
                For index = 0 To 3
                    ' Dock areas without a created handle are skipped.
                    If Me.dockAreas(index) IsNot Nothing AndAlso Me.dockAreas(index).IsHandleCreated Then
                        Dim dockRectOnScreen As Rectangle = Me.dockAreas(index).RectangleToScreen(Me.dockAreas(index).ControlElement.Rect)

                        If dockRectOnScreen.Contains(screenPoint) Then

                            ' On Windows XP, the menubar, popups and floating toolbar windows have a shadow
                            ' so even though the popup or floating window's bounds *may* be over the toolbar
                            ' you should actually check the hWnd
                            '
                            Dim isOverPopup As Boolean = False

                            Dim popupObject As Object

                            For Each popupObject In Me.PopupControls

                                Dim popupControl As PopupControlBase = TryCast(popupObject, PopupControlBase)

                                ' A popup whose own handle is the window under the cursor makes
                                ' the dock-area scan stop with no area, so the popup scan below
                                ' handles the point.
                                If popupControl IsNot Nothing AndAlso popupControl.Handle = hWndUnderCursor Then
                                    isOverPopup = True
                                    Exit For
                                End If
                            Next popupObject

                            ' If we are over a popup, we aren't over a toolbar on the area.
                            '
                            If isOverPopup Then
                                ' This leaves dockAreaUnderCursor as Nothing, so the
                                ' floating-window and popup checks still run.
                                Exit For
                            End If

                            If toolBeingDragged.IsVisibleOnToolbars = False Then
                                ' A tool that cannot appear on toolbars marks popupDockArea, yet
                                ' the docked area is still recorded and hit-tested.
                                popupDockArea = True
                            End If

                            dockAreaUnderCursor = Me.dockAreas(index).ControlElement
                            dockAreaPoint = Me.dockAreas(index).PointToClient(screenPoint)
                            Exit For
                        End If
                    End If
                Next index

                ' Find out if the point is over a window which is not docked
                '
                If dockAreaUnderCursor Is Nothing AndAlso Me.floatingWindowsList IsNot Nothing Then

                    For Each window As FloatingToolbarWindowBase In Me.floatingWindowsList
                        ' A floating window matches by its own handle or its dock area's handle.
                        ' The point must also fall inside the dock area's element rectangle.
                        If window.Handle = hWndUnderCursor OrElse window.DockArea.Handle = hWndUnderCursor Then
                            Dim windowRectOnScreen As Rectangle = window.DockArea.RectangleToScreen(window.DockArea.ControlElement.Rect)

                            If windowRectOnScreen.Contains(screenPoint) Then
                                dockAreaUnderCursor = window.DockArea.ControlElement
                                dockAreaPoint = window.DockArea.PointToClient(screenPoint)
                                Exit For
                            End If
                        End If
                    Next window
                End If

                ' Find out if the point is over a popup which appears on the screen
                '
                If dockAreaUnderCursor Is Nothing Then

                    Dim popupObject As Object
                    For Each popupObject In Me.PopupControls

                        Dim popup As PopupControlBase = TryCast(popupObject, PopupControlBase)
                        Dim checkHandle As IntPtr = IntPtr.Zero

                        If popup IsNot Nothing Then
                            ' A popup whose first child is a dock area is matched by that child's
                            ' handle instead of the popup's own.
                            If popup.Controls.Count > 0 AndAlso popup.Controls(0).[GetType]() Is GetType(UltraToolbarsDockArea) Then
                                checkHandle = (TryCast(popup.Controls(0), UltraToolbarsDockArea)).Handle
                            Else
                                checkHandle = popup.Handle
                            End If
                        End If

                        If checkHandle = hWndUnderCursor Then

                            ' A tool hidden on menus sets popupDockArea and leaves no target. A
                            ' popup hosting a dock area additionally requires the tool to be
                            ' visible on toolbars.
                            If toolBeingDragged.IsVisibleOnMenus = False Then
                                popupDockArea = True
                            Else
                                If popup.Controls.Count > 0 AndAlso popup.Controls(0).[GetType]() Is GetType(UltraToolbarsDockArea) Then
                                    If toolBeingDragged.IsVisibleOnToolbars = False Then
                                        popupDockArea = True
                                    Else
                                        dockAreaUnderCursor = CType(popup.Controls(0), UltraToolbarsDockArea).ControlElement

                                        dockAreaPoint = CType(popup.Controls(0), UltraToolbarsDockArea).PointToClient(screenPoint)
                                    End If
                                Else
                                    dockAreaUnderCursor = popup.ControlElement

                                    dockAreaPoint = popup.PointToClient(screenPoint)
                                End If
                            End If

                            ' The first popup whose handle matches ends the scan, even if no
                            ' target was recorded.
                            Exit For
                        End If
                    Next popupObject
                End If

                ' No DockArea or Popup with dockAreas, don't change the selection
                '
                If dockAreaUnderCursor Is Nothing Then
                    Me.UpdateToolDragPointInfo(screenPoint, Nothing, Nothing, False, False, True)

                Else

                    ' Now we have to determine if the point is in another element of the
                    ' dock area, if so then we need to get the tool that is under the 
                    ' mouse relative to its vistool counterpart so we can determine the
                    ' valid insertion point
                    '
                    Dim elem As UIElement = dockAreaUnderCursor.ElementFromPoint(dockAreaPoint)

                    ' A miss, or a hit on the quick-customize element or inside one, yields no
                    ' target.
                    If elem Is Nothing OrElse TypeOf elem Is QuickCustomizeToolUIElement OrElse elem.GetAncestor(GetType(QuickCustomizeToolUIElement)) IsNot Nothing Then

                        Me.UpdateToolDragPointInfo(screenPoint, Nothing, Nothing, False, False, True)

                    Else

                        Dim tool As ToolBase = Nothing

                        ' In Outlook 2003 navigation menu case, we may be able to return the
                        ' actual navigation menu tool instead of returning a virtual tool.
                        ' If the tool under the cursor is the task pane toolbar label tool
                        ' then return the NavigationMenuTool instead.
                        '
                        Dim toolCustomizeInfo As IProvideToolCustomizeInfo = Nothing

                        ' IsSubclassOf excludes the exact base type. A MenuItemBase context is
                        ' replaced by the tool it wraps.
                        If elem.GetContext().[GetType]().IsSubclassOf(GetType(ToolBase)) Then
                            tool = TryCast(elem.GetContext(), ToolBase)
                        End If

                        If elem.GetContext().[GetType]().IsSubclassOf(GetType(MenuItemBase)) Then
                            tool = CType(elem.GetContext(), MenuItemBase).Tool
                        End If

                        ' A task-pane label tool is swapped for the pane's navigation menu tool
                        ' when menu navigation and customization are both allowed; that tool's
                        ' element becomes the hit element.
                        If TypeOf tool Is TaskPaneToolbarLabelTool Then

                            Dim tpt As UltraTaskPaneToolbar = (CType(tool, TaskPaneToolbarLabelTool)).OwningTaskPaneToolbar

                            If tpt IsNot Nothing AndAlso tpt.AllowNavigationViaMenuResolved AndAlso tpt.SettingsResolved.AllowCustomizeResolved Then
                                tool = tpt.NavigationMenuTool
                                elem = tool.UIElement

                                If elem Is Nothing Then
                                    Me.UpdateToolDragPointInfo(screenPoint, Nothing, Nothing, False, False, True)
                                    Return
                                End If
                            End If
                        End If

                        ' Controls embedding menus of their own may return virtual tools
                        ' in case where it doesn't make sense to auto-maintain it's tool
                        ' as owned by the toolbars manager.
                        '
                        If tool Is Nothing Then
                            ' With no real tool, the element itself may supply customization info.
                            toolCustomizeInfo = TryCast(elem, IProvideToolCustomizeInfo)
                        End If

                        ' Special tools other than TaskPaneToolbarMenuTool are either replaced, in
                        ' the placeholder case, or end with no target.
                        If tool IsNot Nothing AndAlso tool.IsSpecialTool AndAlso Not TypeOf tool Is TaskPaneToolbarMenuTool Then
                            If TypeOf tool Is Infragistics.Win.UltraWinToolbars.Design.NewToolPlaceHolderTool Then
                                ' If it is a NewToolPlaceHolderTool then get the actual
                                ' virtual tool.
                                '
                                toolCustomizeInfo = (TryCast(tool, Infragistics.Win.UltraWinToolbars.Design.NewToolPlaceHolderTool)).VirtualTool
                                tool = Nothing
                            Else
                                ' For other special tools don't do anything.
                                '
                                Me.UpdateToolDragPointInfo(screenPoint, Nothing, Nothing, False, False, True)
                                Return
                            End If
                        End If

                        If tool Is Nothing AndAlso toolCustomizeInfo Is Nothing Then
                            Me.UpdateToolDragPointInfo(screenPoint, Nothing, Nothing, False, False, True)
                            Return
                        End If

                        ' Dropping a tool onto itself passes True as the fifth argument and no
                        ' tools.
                        If tool Is Me.toolBeingDragged Then
                            Me.UpdateToolDragPointInfo(screenPoint, Nothing, Nothing, False, True, True)
                            Return
                        End If

                        Dim vTool As VirtualTool = Nothing

                        If tool IsNot Nothing Then
                            ' The VirtualTool wraps either the real tool or the element's
                            ' customize info, so the checks below treat both the same way.
                            vTool = New VirtualTool(tool)

                        Else
                            vTool = New VirtualTool(toolCustomizeInfo)
                        End If

                        ' The filters below reject vertical toolbars the tool cannot appear on,
                        ' task-pane toolbars and menus that exclude it, and toolbars that disallow
                        ' customizing.
                        If vTool.OwnerIsToolbar AndAlso vTool.OwningToolbar.IsVertical AndAlso Not toolBeingDragged.IsVisibleOnVerticalToolbars Then
                            Me.UpdateToolDragPointInfo(screenPoint, Nothing, Nothing, False, False, True)
                            Return
                        End If
                        If vTool.OwnerIsToolbar AndAlso vTool.OwningToolbar.OwningTaskPaneToolbar IsNot Nothing AndAlso Not toolBeingDragged.IsVisibleOnToolbar(vTool.OwningToolbar) Then
                            Me.UpdateToolDragPointInfo(screenPoint, Nothing, Nothing, False, False, True)
                            Return
                        End If
                        If vTool.OwnerIsMenu AndAlso Not toolBeingDragged.IsVisibleOnMenu(vTool.OwningMenu) Then
                            Me.UpdateToolDragPointInfo(screenPoint, Nothing, Nothing, False, False, True)
                            Return
                        End If
                        If vTool.OwnerIsToolbar AndAlso Not vTool.OwningToolbar.SettingsResolved.AllowCustomizeResolved Then
                            Me.UpdateToolDragPointInfo(screenPoint, Nothing, Nothing, False, False, True)
                            Return
                        End If

                        ' Walk up to the element whose parent is a ToolbarUIElement
                        ' or a PopupMenuItemAreaUIElement.
                        '
                        While elem IsNot Nothing AndAlso Not TypeOf elem.Parent Is ToolbarUIElement AndAlso _
                                                        Not TypeOf elem.Parent Is PopupMenuItemAreaUIElement

                            elem = elem.Parent

                        End While

                        ' Finding no ancestor under a ToolbarUIElement or
                        ' PopupMenuItemAreaUIElement yields no target.
                        If elem Is Nothing Then
                            Me.UpdateToolDragPointInfo(screenPoint, Nothing, Nothing, False, False, True)

                        Else

                            Dim info As VirtualTool = vTool

                            Dim prevToolOverride As Boolean = False

                            Dim currentRect As Rectangle = elem.Rect

                            Dim showToolAsHidden As Boolean = False

                            If vTool.IsTool Then

                                ' The point is compared with the element's midpoint along the
                                ' layout axis. For example, with Left 100 and Width 41, the
                                ' midpoint is 100 + 20 = 120, so X 121 or more counts as past the
                                ' midpoint.
                                If vTool.DrawInsertionPointVertically Then
                                    prevToolOverride = (dockAreaPoint.X > currentRect.Left + (currentRect.Width \ 2))
                                Else
                                    prevToolOverride = (dockAreaPoint.Y > currentRect.Top + (currentRect.Height \ 2))
                                End If

                                If prevToolOverride Then
                                    ' Past the midpoint, the next sibling's tool becomes the
                                    ' target, skipping a quick-customize element. When there is no
                                    ' next tool, info stays vTool and showToolAsHidden is set.
                                    Dim i As Integer = elem.Parent.ChildElements.IndexOf(elem)

                                    Dim siblings As UIElementsCollection = elem.Parent.ChildElements
                                    Dim nextElem As UIElement = Nothing
                                    Dim nextTool As ToolBase = Nothing
                                    If i + 1 < siblings.Count Then
                                        nextElem = siblings(i + 1)

                                        If nextElem.[GetType]() IsNot GetType(QuickCustomizeToolUIElement) Then
                                            If nextElem.GetContext().[GetType]().IsSubclassOf(GetType(ToolBase)) Then
                                                nextTool = TryCast(nextElem.GetContext(), ToolBase)

                                            ElseIf nextElem.GetContext().[GetType]().IsSubclassOf(GetType(MenuItemBase)) Then
                                                nextTool = (CType(nextElem.GetContext(), MenuItemBase)).Tool
                                            End If
                                        End If
                                    End If

                                    If Not (nextTool Is Nothing) Then
                                        info = New VirtualTool(nextTool)
                                    Else
                                        showToolAsHidden = True
                                    End If
                                End If
                            End If

                            ' Any tool on a toolbar owned by a task-pane toolbar forces
                            ' popupDockArea to True.
                            If vTool IsNot Nothing AndAlso vTool.OwnerIsToolbar AndAlso vTool.OwningToolbar.OwningTaskPaneToolbar IsNot Nothing Then
                                popupDockArea = True
                            End If


                            ' vTool is the tool under the cursor; info is that tool or, past its
                            ' midpoint, the next sibling.
                            Me.UpdateToolDragPointInfo(screenPoint, vTool, info, showToolAsHidden, False, popupDockArea)
                        End If
                    End If
                End If
            End If

        End Sub 'UpdateToolDragPointInfo

    End Class

End Namespace
