' Supplies the private helper types that the toolbars manager uses to work with editors, native
' window messages, message filtering, accessibility and popups, plus a PopupManager that tracks
' open popup controls. MouseHookManager and the two MDI subclassers sit on native windows. The
' client subclasser sets the manager's ProcessingSysCommand flag while an MDI activation or
' destroy message runs, and the parent subclasser checks that flag to hold back painting until the
' client forces a redraw. MessageFilterManager keeps one filter per thread and hands key and
' mouse-down messages to the registered managers, starting at the active control and walking
' outward. Managers must be added and removed in pairs so the filter is taken off once the last
' one goes. PopupManager keeps the manager's PopupControls list in opening order, so index 0 is
' the root popup and the last entry is the newest.
#Region "Imports"

Imports System.Security
Imports System.Security.Permissions

#End Region ' Imports

Namespace Infragistics.Win.UltraWinToolbars

    Partial Public Class UltraToolbarsManager
        Inherits UltraComponentControlManagerBase

#Region "Nested Classes"

#Region "EditorOwner Class"

        Partial Private Class EditorOwner
            Inherits EmbeddableEditorOwnerBase

#Region "Member Variables"

#End Region ' Member Variables

            ''' <summary>
            ''' Passes the editor's context on only when the owner context is a ToolBase whose
            ''' UnderlyingTool is a TextBoxTool. Any other owner context, including Nothing, is
            ''' ignored without error.
            ''' </summary>
            Public Overrides Sub SetEditorContext(ByVal ownerContext As Object, ByVal editorContext As Object)
                Dim textBoxTool As TextBoxTool = Nothing

                If TypeOf ownerContext Is ToolBase Then
                    textBoxTool = TryCast(DirectCast(ownerContext, ToolBase).UnderlyingTool, TextBoxTool)
                End If

                If textBoxTool IsNot Nothing Then
                    textBoxTool.EditorContext = editorContext
                End If
            End Sub 'SetEditorContext

            ''' <summary>
            ''' Returns False for every owner context, so embedded editors hosted by tools never
            ''' draw a focus rectangle.
            ''' </summary>
            Public Overrides Function ShouldDrawFocus(ByVal ownerContext As Object) As Boolean
                ' No need to draw focus for this situation.
                '
                Return False
            End Function

            ''' <summary>
            ''' Leaving the editor makes the owning toolbars manager end edit mode at once, so the
            ''' tool does not stay in edit mode after focus moves away.
            ''' </summary>
            Public Overrides Sub OnLeaveEditor(ByVal editor As EmbeddableEditorBase)
                toolbarsManager.ForceExitEditMode()
            End Sub

        End Class ' EditorOwner Class

#End Region ' EditorOwner Class

#Region "ToolListComparer Class"
        ''' <summary>
        ''' Sorts tools by their lowercase key, and uses the underlying tool type as a tie-breaker
        ''' so tools that share a key still get a stable order.
        ''' </summary>
        Private Class ToolListComparer
            Implements IComparer

            ' Tools with the same key are ordered by the index of their
            ' underlying tool type; otherwise the keys are compared.
            '
            Private Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
                ' Both arguments are cast to ToolBase and then to the keyed interface, so the
                ' comparer is meant only for lists that hold ToolBase items.
                Dim toolX As ToolBase = TryCast(x, ToolBase)
                Dim toolY As ToolBase = TryCast(y, ToolBase)

                ' The keys are compared by reference first; only when both tools return the same
                ' string instance is the type tie-break used.
                If Object.ReferenceEquals(DirectCast(toolX, Infragistics.Shared.IKeyedSubObjectEx).KeyLowercaseInterned, DirectCast(toolY, Infragistics.Shared.IKeyedSubObjectEx).KeyLowercaseInterned) Then
                    Dim ti1 As ToolTypeID = toolX.UnderlyingToolTypeID
                    Dim ti2 As ToolTypeID = toolY.UnderlyingToolTypeID

                    If ti1 Is ti2 Then
                        Return 0
                    Else
                        ' A tool with no type ID sorts before one that has a type ID, and two
                        ' tools with no type ID count as equal.
                        If ti1 Is Nothing Then
                            If ti2 Is Nothing Then
                                Return 0
                            End If

                            Return -1
                        End If

                        If ti2 Is Nothing Then
                            Return 1
                        End If

                        ' The type indexes are compared as numbers; for example, indexes 2 and 5
                        ' give -1, so the first tool sorts earlier.
                        If ti1.Index < ti2.Index Then
                            Return -1
                        ElseIf ti1.Index > ti2.Index Then
                            Return 1
                        Else
                            Return 0
                        End If
                    End If
                Else
                    ' Keys that differ are ordered case-sensitively under the current culture, so
                    ' the order can vary with the thread's culture.
                    Return String.Compare(DirectCast(toolX, Infragistics.Shared.IKeyedSubObjectEx).KeyLowercaseInterned, DirectCast(toolY, Infragistics.Shared.IKeyedSubObjectEx).KeyLowercaseInterned, False, System.Globalization.CultureInfo.CurrentCulture)
                End If
            End Function

            Public Sub New()
                MyBase.New()
            End Sub

        End Class
#End Region ' ToolListComparer Class

#Region "ContextMenuUltraData Class"

        ''' <summary>
        ''' Holds a context menu together with a string key, so the menu can be found by key later.
        ''' The key can be changed after construction, but the menu cannot.
        ''' </summary>
        Private Class ContextMenuUltraData

#Region "Member Variables"

            Private keyValue As String

            Private menuValue As ContextMenu

#End Region ' Member Variables

#Region "Constructor"

            Friend Sub New(ByVal key As String, ByVal menu As ContextMenu)
                Me.keyValue = key
                Me.menuValue = menu
            End Sub 'New

#End Region ' Constructor

#Region "Properties"

            Friend Property Key() As String
                Get
                    Return keyValue
                End Get
                Set(ByVal Value As String)
                    keyValue = Value
                End Set
            End Property

            Friend ReadOnly Property Menu() As ContextMenu
                Get
                    Return menuValue
                End Get
            End Property

#End Region ' Properties

        End Class ' ContextMenuUltraData Class

#End Region ' ContextMenuUltraData Class

#Region "MouseHookManager Class"

        ''' <summary>
        ''' Installs a Windows mouse hook for the current thread only and passes each hooked mouse
        ''' message to the shared mouse hook event. SetHook and ReleaseHook are meant to be used as
        ''' a pair on the thread that created the instance.
        ''' </summary>
        Private Class MouseHookManager

#Region "Member Variables"

            ''' <summary>
            ''' The native hook calls back through this delegate, so it is stored in a field to keep
            ''' it alive for as long as this instance holds the hook.
            ''' </summary>
            Private hookProcDelegate As NativeWindowMethods.HookProc

            ''' <summary>
            ''' Once True, this stays True for the life of the instance, so SetHook and ReleaseHook
            ''' both return at once and the hook is never tried again.
            ''' </summary>
            Private hookfailed As Boolean = False

            ''' <summary>
            ''' IntPtr.Zero means no hook is installed; SetHook installs a hook only while the
            ''' handle is zero.
            ''' </summary>
            Private hookHandle As IntPtr = IntPtr.Zero

#End Region ' Member Variables

#Region "Constructor"

            ''' <summary>
            ''' The delegate is created once here, so every SetHook call passes the same callback
            ''' instance.
            ''' </summary>
            Friend Sub New()
                ' instantiate the hook delegate
                Me.hookProcDelegate = New NativeWindowMethods.HookProc(AddressOf HookProc)

            End Sub

#End Region ' Constructor

            ''' <summary>
            ''' Returns early if the hook already exists or an earlier attempt failed, so calling
            ''' this more than once installs at most one hook.
            ''' </summary>
            Friend Sub SetHook()
                ' Create the hook if necessary.
                If Me.hookfailed OrElse Not Me.hookHandle.Equals(IntPtr.Zero) Then Return

                Try

                    '	The application must demand unmanaged code permission from
                    '	SecurityPermission to get the appropriate security checks.
                    '	The application must also have FullTrust, at least for the assembly
                    '	that makes the unmanaged code calls.
                    Dim perm As New SecurityPermission(SecurityPermissionFlag.UnmanagedCode)
                    perm.Assert()

                    ' 7 = WH_MOUSE
                    Me.hookHandle = NativeWindowMethods.SetWindowsHookExApi(7, Me.hookProcDelegate, 0, NativeWindowMethods.GetCurrentThreadIdApi())

                    ' Reached only when the native call does not throw. A zero handle returned
                    ' this way leaves hookfailed False, so a later SetHook tries again.
                    CodeAccessPermission.RevertAssert()

                Catch
                    ' Any exception, including a refused permission assert, marks the hook as
                    ' failed for good and leaves the handle at zero.
                    Me.hookfailed = True
                End Try
            End Sub

            Friend Sub ReleaseHook()
                ' Does nothing if no hook was installed or installing failed, so it may be called
                ' before SetHook or more than once.
                If Me.hookfailed OrElse Me.hookHandle.Equals(IntPtr.Zero) Then Return

                Try
                    '	The application must demand unmanaged code permission from
                    '	SecurityPermission to get the appropriate security checks.
                    '	The application must also have FullTrust, at least for the assembly
                    '	that makes the unmanaged code calls.
                    Dim perm As New SecurityPermission(SecurityPermissionFlag.UnmanagedCode)
                    perm.Assert()

                    ' release the hook
                    NativeWindowMethods.UnhookWindowsHookExApi(Me.hookHandle)
                    ' Clearing the handle lets a later SetHook install a fresh hook and makes a
                    ' repeated ReleaseHook return early.
                    Me.hookHandle = IntPtr.Zero

                    CodeAccessPermission.RevertAssert()
                Catch

                End Try
            End Sub

            ''' <summary>
            ''' Native callback for the mouse hook: it copies the hook data into managed event args,
            ''' raises the shared event, and then either swallows the message or passes it down the
            ''' hook chain.
            ''' </summary>
            Private Function HookProc(ByVal ncode As Integer, ByVal wparam As IntPtr, ByVal lparam As IntPtr) As Integer
                ' lparam points to a native MOUSEHOOKSTRUCT, which is copied into a managed
                ' structure so its point, window handle and hit-test code can be read.
                Dim message As NativeWindowMethods.MOUSEHOOKSTRUCT = DirectCast(System.Runtime.InteropServices.Marshal.PtrToStructure(lparam, GetType(NativeWindowMethods.MOUSEHOOKSTRUCT)), NativeWindowMethods.MOUSEHOOKSTRUCT)
                ' wparam holds the mouse message identifier, which is narrowed to Int32 for the
                ' event args.
                Dim e As New MouseHookEventArgs(ncode, wparam.ToInt32(), message.pt.Point, message.hwnd, message.hitTestCode)
                ' The event is raised through a Shared member, so every listener on the manager
                ' type sees messages from this hook.
                UltraToolbarsManager.RaiseMouseHookEvent(e)

                ' A message is eaten only for a non-negative hook code; for example, ncode 0 with
                ' EatMessage True returns 1 and the message does not reach its target window.
                ' Negative codes always go on to CallNextHookEx, as Windows hooks require.
                If e.EatMessage AndAlso ncode >= 0 Then
                    Return 1
                Else
                    Return NativeWindowMethods.CallNextHookExApi(Me.hookHandle, ncode, wparam, lparam)
                End If
            End Function

        End Class ' MouseHookManager

#End Region ' MouseHookManager Class

#Region "MdiClientSubClasser Class"

        ''' <summary>
        ''' Subclasses the MDI client window through NativeWindow. While an MDI child is activated
        ''' or destroyed, it holds back menu updates and redrawing, then repaints the client window
        ''' in one pass.
        ''' </summary>
        <SuppressUnmanagedCodeSecurityAttribute(), System.Runtime.InteropServices.ComVisibleAttribute(False)> _
        Private Class MdiClientSubClasser
            Inherits NativeWindow

#Region "Member Variables"
            ''' <summary>
            ''' This is the manager whose flags and menus are read and changed while MDI messages
            ''' are handled.
            ''' </summary>
            Private toolbarsManager As UltraToolbarsManager
            ''' <summary>
            ''' When False, every message goes straight to the previous window procedure; the handle
            ''' itself stays assigned.
            ''' </summary>
            Private active As Boolean
#End Region ' Member Variables

#Region "Constructor"
            ''' <summary>
            ''' Attaches to the given window handle right away and starts active, so messages go
            ''' through the WndProc below from this point on.
            ''' </summary>
            Friend Sub New(ByVal toolbarsManager As UltraToolbarsManager, ByVal handle As IntPtr)

                Me.toolbarsManager = toolbarsManager

                MyBase.AssignHandle(handle)

                Me.active = True
            End Sub
#End Region ' Constructor

#Region "Deactivate Method"
            ''' <summary>
            ''' Turns off the special handling without releasing the handle, so the window keeps
            ''' getting messages through the base procedure.
            ''' </summary>
            Friend Sub Deactivate()
                Me.active = False
            End Sub
#End Region ' Deactivate Method

#Region "WndProc Method"
            ''' <summary>
            ''' WM_MDIDESTROY and WM_MDIACTIVATE are wrapped with menu restoring and a forced
            ''' redraw. WM_MDISETMENU may destroy the incoming menu. Every other message, and any
            ''' case that exits the Select, reaches the base procedure at the end.
            ''' </summary>
            Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

                If Me.active Then

                    ' Respond to window messages
                    Select Case m.Msg

                        ' These cases are skipped, and so passed straight to the base procedure,
                        ' when a system command is already being handled, or when the manager has
                        ' no system menu or no dock container.
                        Case &H221, &H222 ' WM_MDIDESTROY, WM_MDIACTIVATE

                            ' Checking ProcessingSysCommand first also stops re-entry, because
                            ' this handler sets the flag before it forwards the message.
                            If Me.toolbarsManager.ProcessingSysCommand OrElse Me.toolbarsManager.systemMenu Is Nothing OrElse Me.toolbarsManager.dockWithinContainer Is Nothing Then
                                Exit Select
                            End If

                            ' The outer Finally clears ProcessingSysCommand on every way out,
                            ' including the early exit for an already-active child and any
                            ' exception the inner empty Catch swallows. After a swallowed
                            ' exception, control leaves the Select and the message goes to the
                            ' base procedure below.
                            Try
                                Try
                                    '    The application must demand unmanaged code permission from
                                    '    SecurityPermission to get the appropriate security checks.
                                    '    The application must also have FullTrust, at least for the assembly
                                    '    that makes the unmanaged code calls.
                                    Dim sp As New SecurityPermission(SecurityPermissionFlag.UnmanagedCode)
                                    sp.Assert()

                                    ' get the MdiClient's handle
                                    Dim clientHandle As IntPtr = NativeWindowMethods.GetParentApi(m.HWnd)

                                    ' the activation of the current active mdi child
                                    ' was already processed
                                    If m.Msg = &H222 AndAlso (Not Me.toolbarsManager.ActiveMdiChildForm Is Nothing) AndAlso Me.toolbarsManager.ActiveMdiChildForm.Handle.Equals(m.WParam) Then
                                        ' Here wParam is the child being activated. If it is
                                        ' already the manager's active MDI child, only the assert
                                        ' is reverted and the message goes on unchanged.
                                        CodeAccessPermission.RevertAssert()
                                        Exit Select
                                    End If

                                    ' While this flag is True, MdiParentSubClasser holds back
                                    ' painting of the parent form, so the activation does not
                                    ' flicker before the redraw below.
                                    Me.toolbarsManager.ProcessingSysCommand = True

                                    ' Trigger any code that needs to be done before menu is updated.
                                    Me.toolbarsManager.RestoreMenus()

                                    ' The assert is reverted around the base WndProc call, so the
                                    ' window's own handling does not run under the asserted
                                    ' permission.
                                    CodeAccessPermission.RevertAssert()

                                    ' let the window procedure process the message
                                    MyBase.WndProc(m)

                                    ' The permission is asserted again for the SendMessage and
                                    ' RedrawWindow calls that follow.
                                    sp.Assert()

                                    ' The flag is cleared before the redraw is forced, so the
                                    ' parent subclasser lets the resulting paint messages through.
                                    Me.toolbarsManager.ProcessingSysCommand = False

                                    ' 11 = WM_SETREDRAW
                                    NativeWindowMethods.SendMessageApi(clientHandle, 11, NativeWindowMethods.TRUE, IntPtr.Zero)
                                    ' RDW_INVALIDATE Or RDW_INTERNALPAINT Or RDW_ERASE Or RDW_ALLCHILDREN Or RDW_ERASENOW Or RDW_FRAME
                                    NativeWindowMethods.RedrawWindowApi(clientHandle, IntPtr.Zero, IntPtr.Zero, &H687UI)
                                    ' Returns here because the message has already been passed to
                                    ' the base procedure above; falling through would forward it
                                    ' again.
                                    Return
                                Catch
                                End Try
                            Finally
                                ' Runs on every path out of the Try, so the flag cannot stay set
                                ' and block parent painting after an early exit or an exception.
                                Me.toolbarsManager.ProcessingSysCommand = False
                            End Try

                        ' When the frame gets a non-null menu handle while the manager has a main
                        ' menu bar and a dock container, that menu handle is destroyed here. The
                        ' message itself still goes to the base procedure afterwards.
                        Case &H230 ' WM_MDISETMENU

                            If m.WParam <> IntPtr.Zero AndAlso (Not Me.toolbarsManager.MainMenuBar Is Nothing) AndAlso (Not Me.toolbarsManager.dockWithinContainer Is Nothing) Then
                                NativeWindowMethods.DestroyMenuApi(m.WParam)
                            End If

                    End Select
                End If

                ' Pass to the previous WindowProc
                MyBase.WndProc(m)
            End Sub
#End Region ' WndProc Method

        End Class ' MdiClientSubClasser

#End Region ' MdiClientSubClasser Class

#Region "MdiParentSubClasser Class"

        ''' <summary>
        ''' Subclasses the MDI parent form and drops its paint, background-erase and frame-paint
        ''' messages while the manager is changing menus or MDI activation. Areas that were skipped
        ''' are invalidated again so they paint later.
        ''' </summary>
        <SuppressUnmanagedCodeSecurityAttribute(), System.Runtime.InteropServices.ComVisibleAttribute(False)> _
        Private Class MdiParentSubClasser
            Inherits NativeWindow

#Region "Member Variables"
            ''' <summary>
            ''' This is the manager whose redraw-pending, MDI-activate and system-command flags
            ''' decide whether painting is held back.
            ''' </summary>
            Private toolbarsManager As UltraToolbarsManager

            ''' <summary>
            ''' When False, every message is handed straight to the previous window procedure.
            ''' </summary>
            Private active As Boolean
#End Region ' Member Variables

#Region "Constructor"
            ''' <summary>
            ''' Attaches to the parent form's handle right away and starts active.
            ''' </summary>
            Friend Sub New(ByVal toolbarsManager As UltraToolbarsManager, ByVal handle As IntPtr)

                Me.toolbarsManager = toolbarsManager

                MyBase.AssignHandle(handle)

                Me.active = True
            End Sub
#End Region ' Constructor

#Region "Deactivate"
            ''' <summary>
            ''' Stops holding back painting without releasing the handle.
            ''' </summary>
            Friend Sub Deactivate()
                Me.active = False
            End Sub
#End Region ' Deactivate

#Region "WndProc"
            Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

                If Me.active Then

                    ' Respond to window messages
                    Select Case m.Msg

                        ' Painting is held back only while at least one of the manager's three
                        ' flags is set. Once all three are clear, these messages go to the base
                        ' procedure as usual.
                        Case &HF, &H14, &H85 ' WM_PAINT, WM_ERASEBKGND, WM_NCPAINT

                            ' suppress painting of the mdi parent form while the
                            ' menus are being updated
                            '
                            If Me.toolbarsManager.setRedrawPending OrElse _
                                Me.toolbarsManager.isInMdiChildActivate OrElse _
                                Me.toolbarsManager.processingSysCommand Then

                                ' WM_PAINT is just dropped. Background-erase and frame-paint
                                ' messages re-invalidate their area so it is redrawn once painting
                                ' is allowed again.
                                If (m.Msg <> &HF) Then
                                    ' RDW_INVALIDATE
                                    Dim flags As UInt32 = 1UI

                                    ' The flags are built from the message; for example,
                                    ' WM_NCPAINT gives 1 Or 1024 = 1025 (invalidate plus frame),
                                    ' and WM_ERASEBKGND gives 1 Or 4 = 5 (invalidate plus erase).
                                    If m.Msg = &H85 Then
                                        ' RDW_FRAME
                                        flags = flags Or 1024UI
                                    ElseIf m.Msg = &H14 Then
                                        ' RDW_ERASE
                                        flags = flags Or 4UI
                                    End If

                                    NativeWindowMethods.RedrawWindowApi(m.HWnd, IntPtr.Zero, IntPtr.Zero, flags)
                                End If

                                ' Sets a zero result and returns without calling the base
                                ' procedure, so the window does no painting of its own for this
                                ' message.
                                m.Result = System.IntPtr.Zero
                                Return
                            End If
                    End Select
                End If

                ' Pass to the previous WindowProc
                MyBase.WndProc(m)
            End Sub
#End Region ' WndProc

        End Class ' MdiParentSubClasser

#End Region ' MdiParentSubClasser Class

#Region "NotifyIconOwnerForm Class"

        ''' <summary>
        ''' A Form that lives only as long as one dropdown of a popup tool: it closes itself when
        ''' that tool reports it has closed up.
        ''' </summary>
        Private Class NotifyIconOwnerForm
            Inherits Form

#Region "Member Variables"

            ''' <summary>
            ''' The popup tool whose AfterToolCloseup event this form listens to.
            ''' </summary>
            Private tool As PopupToolBase

#End Region ' Member Variables

            Friend Sub New(ByVal tool As PopupToolBase)
                Me.tool = tool
                ' The subscription is made in the constructor, so the form must be created before
                ' the tool drops down in order to see its close-up.
                AddHandler Me.tool.AfterToolCloseup, AddressOf OnToolCloseUp
            End Sub 'New

            Private Sub OnToolCloseUp(ByVal sender As Object, ByVal e As ToolDropdownEventArgs)
                ' The handler is removed before Close, so it runs at most once and the tool no
                ' longer refers to this form.
                RemoveHandler Me.tool.AfterToolCloseup, AddressOf OnToolCloseUp
                Me.Close()
            End Sub 'OnToolCloseUp

        End Class 'NotifyIconOwnerForm

#End Region ' NotifyIconOwnerForm Class

#Region "ToolProvider Class"

        ''' <summary>
        ''' Registers the built-in tool types with their display and instance-name strings, and
        ''' creates a tool of the matching class when given a tool type GUID.
        ''' </summary>
        Private Class ToolProvider
            Implements IToolProvider

#Region "Constructor"

            ''' <summary>
            ''' Registers 13 tool types, each with localized type and instance-name strings, and
            ''' passes False for the last argument every time.
            ''' </summary>
            Friend Sub New()
                Try
                    RegisterToolType(Me, BUTTON_TOOLID, SR.GetString("CustomizeToolTypeButton"), SR.GetString("CustomizeToolTypeButtonInstanceName"), False)
                    RegisterToolType(Me, COMBOBOX_TOOLID, SR.GetString("CustomizeToolTypeCombobox"), SR.GetString("CustomizeToolTypeComboboxInstanceName"), False)
                    RegisterToolType(Me, CONTROLCONTAINER_TOOLID, SR.GetString("CustomizeToolTypeControlContainer"), SR.GetString("CustomizeToolTypeControlContainerInstanceName"), False)
                    RegisterToolType(Me, FONTLIST_TOOLID, SR.GetString("CustomizeToolTypeFontList"), SR.GetString("CustomizeToolTypeFontListInstanceName"), False)
                    RegisterToolType(Me, LABEL_TOOLID, SR.GetString("CustomizeToolTypeLabel"), SR.GetString("CustomizeToolTypeLabelInstanceName"), False)
                    RegisterToolType(Me, LIST_TOOLID, SR.GetString("CustomizeToolTypeList"), SR.GetString("CustomizeToolTypeListInstanceName"), False)
                    RegisterToolType(Me, MDIWINDOWLIST_TOOLID, SR.GetString("CustomizeToolTypeMDIWindowList"), SR.GetString("CustomizeToolTypeMDIWindowListInstanceName"), False)
                    RegisterToolType(Me, POPUPCOLORLIST_TOOLID, SR.GetString("CustomizeToolTypePopupColorList"), SR.GetString("CustomizeToolTypePopupColorListInstanceName"), False)
                    RegisterToolType(Me, POPUPCONTROLCONTAINER_TOOLID, SR.GetString("CustomizeToolTypePopupControlContainer"), SR.GetString("CustomizeToolTypePopupControlContainerInstanceName"), False)
                    RegisterToolType(Me, POPUPMENU_TOOLID, SR.GetString("CustomizeToolTypePopupMenu"), SR.GetString("CustomizeToolTypePopupMenuInstanceName"), False)
                    RegisterToolType(Me, STATEBUTTON_TOOLID, SR.GetString("CustomizeToolTypeStateButton"), SR.GetString("CustomizeToolTypeStateButtonInstanceName"), False)
                    RegisterToolType(Me, TEXTBOX_TOOLID, SR.GetString("CustomizeToolTypeTextbox"), SR.GetString("CustomizeToolTypeTextboxInstanceName"), False)
                    RegisterToolType(Me, TASKPANE_TOOLID, SR.GetString("CustomizeToolTypeTaskPane"), SR.GetString("CustomizeToolTypeTaskPaneInstanceName"), False)
                Catch ex As Exception
                    ' Inside an instance constructor Me is never Nothing, so this test is always
                    ' False and a registration exception is not rethrown; types registered before
                    ' the failing call stay registered.
                    If Me Is Nothing Then
                        Throw ex
                    End If
                End Try
            End Sub

#End Region ' Constructor

            ''' <summary>
            ''' Each of the 13 registered GUIDs maps to one tool class built with the given key; for
            ''' example, POPUPCOLORLIST_TOOLID creates a PopupColorPickerTool.
            ''' </summary>
            Private Function CreateToolInstance(ByVal toolID As System.Guid, ByVal key As String) As ToolBase Implements IToolProvider.CreateToolInstance
                If toolID = UltraToolbarsManager.BUTTON_TOOLID Then
                    Return New ButtonTool(key)
                ElseIf toolID = UltraToolbarsManager.COMBOBOX_TOOLID Then
                    Return New ComboBoxTool(key)
                ElseIf toolID = UltraToolbarsManager.CONTROLCONTAINER_TOOLID Then
                    Return New ControlContainerTool(key)
                ElseIf toolID = UltraToolbarsManager.FONTLIST_TOOLID Then
                    Return New FontListTool(key)
                ElseIf toolID = UltraToolbarsManager.LABEL_TOOLID Then
                    Return New LabelTool(key)
                ElseIf toolID = UltraToolbarsManager.LIST_TOOLID Then
                    Return New ListTool(key)
                ElseIf toolID = UltraToolbarsManager.MDIWINDOWLIST_TOOLID Then
                    Return New MdiWindowListTool(key)
                ElseIf toolID = UltraToolbarsManager.POPUPCOLORLIST_TOOLID Then
                    Return New PopupColorPickerTool(key)
                ElseIf toolID = UltraToolbarsManager.POPUPCONTROLCONTAINER_TOOLID Then
                    Return New PopupControlContainerTool(key)
                ElseIf toolID = UltraToolbarsManager.POPUPMENU_TOOLID Then
                    Return New PopupMenuTool(key)
                ElseIf toolID = UltraToolbarsManager.STATEBUTTON_TOOLID Then
                    Return New StateButtonTool(key)
                ElseIf toolID = UltraToolbarsManager.TEXTBOX_TOOLID Then
                    Return New TextBoxTool(key)
                ElseIf toolID = UltraToolbarsManager.TASKPANE_TOOLID Then
                    Return New TaskPaneTool(key)
                End If

                ' return null if match is never found
                Return Nothing
            End Function

        End Class ' ToolProvider Class

#End Region ' ToolProvider Class

#Region "MessageFilterManager Class"

        ' we will use this class to manage message filtering so there
        ' is only one toolbarsmanager per thread getting messages
        Private Class MessageFilterManager
            Implements IMessageFilter

#Region "Constructor"

            ''' <summary>
            ''' The constructor is private, so instances come only from the Instance property, one
            ''' per thread.
            ''' </summary>
            Private Sub New()
                ' do nothing really -- we need to prevent outside users from creating instances
            End Sub

#End Region ' Constructor

#Region "Member statics"

            ''' <summary>
            ''' ThreadStatic gives each UI thread its own filter manager, so managers on different
            ''' threads never share a list or a message filter.
            ''' </summary>
            <ThreadStatic()> _
            Private Shared currentInstance As MessageFilterManager = Nothing

#End Region ' Member statics

#Region "Shared Methods"

            ''' <summary>
            ''' Created lazily on first use on each thread; later calls on that thread return the
            ''' same instance.
            ''' </summary>
            Private Shared ReadOnly Property Instance() As MessageFilterManager
                Get
                    If MessageFilterManager.currentInstance Is Nothing Then
                        MessageFilterManager.currentInstance = New MessageFilterManager()
                    End If

                    Return MessageFilterManager.currentInstance
                End Get
            End Property

            ''' <summary>
            ''' Registers a manager with this thread's filter; a manager added on one thread must be
            ''' removed on the same thread, because the instance is chosen per thread.
            ''' </summary>
            Friend Shared Sub AddManager(ByVal manager As UltraToolbarsManager)
                MessageFilterManager.Instance.AddToolbarManager(manager)
            End Sub
            ''' <summary>
            ''' Removes the manager from this thread's filter; the filter itself is removed once no
            ''' managers are left.
            ''' </summary>
            Friend Shared Sub RemoveManager(ByVal manager As UltraToolbarsManager)
                MessageFilterManager.Instance.RemoveToolbarManager(manager)
            End Sub
#End Region ' Shared Methods

#Region "Member variables"

            ''' <summary>
            ''' Created on the first AddToolbarManager, so Nothing simply means no manager has been
            ''' added on this thread yet.
            ''' </summary>
            Private managerList As ArrayList = Nothing
            ''' <summary>
            ''' Records whether this object is currently installed as a message filter, so it is
            ''' added only once and removed only after a successful add.
            ''' </summary>
            Private isMessageFilterActive As Boolean = False

#End Region ' Member variables

#Region "Methods"

            ''' <summary>
            ''' The list keeps each manager once, and the filter is installed only on the first add
            ''' that succeeds.
            ''' </summary>
            Private Sub AddToolbarManager(ByVal manager As UltraToolbarsManager)
                If Me.managerList Is Nothing Then
                    Me.managerList = New ArrayList(3)
                End If

                ' Adding a manager that is already in the list does not add it again, so one
                ' RemoveManager call takes it out.
                If Not Me.managerList.Contains(manager) Then
                    Me.managerList.Add(manager)
                End If

                ' add the messagefilter
                If Not Me.isMessageFilterActive Then
                    ' If installing the filter throws, the flag stays False, so the next
                    ' AddToolbarManager tries to install it again.
                    Try

                        '	The application must demand unmanaged code permission from
                        '	SecurityPermission to get the appropriate security checks.
                        '	The application must also have FullTrust, at least for the assembly
                        '	that makes the unmanaged code calls.
                        Dim perm As New SecurityPermission(SecurityPermissionFlag.UnmanagedCode)
                        perm.Assert()

                        Utilities.AddMessageFilter(Me)

                        Me.isMessageFilterActive = True
                    Catch

                    End Try

                End If
            End Sub

            ''' <summary>
            ''' Removing from a missing or empty list does nothing, and ArrayList.Remove ignores a
            ''' manager that is not in the list.
            ''' </summary>
            Private Sub RemoveToolbarManager(ByVal manager As UltraToolbarsManager)
                If (Me.managerList Is Nothing) OrElse _
                    (Me.managerList.Count = 0) Then
                    ' nothing to remove, get out
                    Return
                End If

                If Me.managerList Is Nothing Then
                    Me.managerList = New ArrayList(3)
                End If

                Me.managerList.Remove(manager)

                ' The filter is removed only when the list has just become empty; for example,
                ' with two managers it stays installed after the first removal.
                If Me.isMessageFilterActive AndAlso Me.managerList.Count = 0 Then
                    Try

                        '	The application must demand unmanaged code permission from
                        '	SecurityPermission to get the appropriate security checks.
                        '	The application must also have FullTrust, at least for the assembly
                        '	that makes the unmanaged code calls.
                        Dim perm As New SecurityPermission(SecurityPermissionFlag.UnmanagedCode)
                        perm.Assert()

                        Utilities.RemoveMessageFilter(Me)

                        ' If removing the filter throws, the flag stays True and the filter
                        ' remains installed.
                        Me.isMessageFilterActive = False
                    Catch
                    End Try

                End If
            End Sub

            ''' <summary>
            ''' Returning True tells Windows Forms the message was handled, so it is not dispatched.
            ''' Only the seven listed message types can reach the managers.
            ''' </summary>
            Private Function System_Windows_Forms_IMessageFilter_PreFilterMessage(ByRef msg As System.Windows.Forms.Message) As Boolean Implements System.Windows.Forms.IMessageFilter.PreFilterMessage
                If (Me.managerList Is Nothing) OrElse _
                    (Me.managerList.Count = 0) Then
                    ' no managers, get out
                    Return False
                End If

                ' Only key messages and mouse button down messages are passed
                ' on to the toolbars managers.
                '
                Select Case msg.Msg
                    ' Mouse moves, button-up messages and character messages skip the managers and
                    ' return False.
                    Case &H100, &H101, &H104, &H105, &H201, &H204, &H207
                        ' WM_KEYDOWN, WM_KEYUP, WM_SYSKEYDOWN, WM_SYSKEYUP,
                        ' WM_LBUTTONDOWN, WM_RBUTTONDOWN, WM_MBUTTONDOWN
                        Return Me.ProcessMessage(msg)

                End Select

                Return False
            End Function

            ''' <summary>
            ''' Offers the message to managers from the active control outward: first the manager
            ''' docked in each container on the parent chain, then managers docked elsewhere under
            ''' that container, then the owner forms. The first manager whose PreFilterMessage
            ''' returns True ends the search.
            ''' </summary>
            Private Function ProcessMessage(ByRef msg As System.Windows.Forms.Message) As Boolean
                ' Make copy of the managers to avoid collection modified exceptions
                ' 

                Dim managers As UltraToolbarsManager() = _
                    DirectCast(Me.managerList.ToArray(GetType(UltraToolbarsManager)), UltraToolbarsManager())

                ' A SecurityException raised from this Try block is caught, and the message is
                ' then reported as not handled.
                Try
                    Dim i As Int32

                    '	The application must demand window permission from
                    '	UIPermission to get the appropriate security checks.
                    '
                    Dim uip As New UIPermission(UIPermissionWindow.SafeTopLevelWindows)
                    uip.Assert()


                    ' start with the active control on the active form
                    Dim ctl As Control = Me.GetActiveControl(Form.ActiveForm)
                    ' The child container climbed up from in the previous pass. The sibling search
                    ' uses it to skip the branch that has already been searched.
                    Dim lastCtl As Control = Nothing

                    ' Each pass handles one container, going from the deepest active control up to
                    ' the top-level form and then on to its owner forms.
                    While Not ctl Is Nothing

                        Dim currentMgr As UltraToolbarsManager = Nothing

                        For i = 0 To managers.Length - 1
                            Dim mgr As UltraToolbarsManager = managers(i)

                            ' Only the manager docked directly in this control is asked at this
                            ' point; it is at most one, because the loop exits after the first
                            ' match.
                            If Not mgr Is Nothing AndAlso mgr.dockWithinContainer Is ctl Then

                                ' A manager that handles the message stops the whole search.
                                If (DirectCast(mgr, IMessageFilter)).PreFilterMessage(msg) Then
                                    Return True
                                End If

                                ' remove the pre filtered mgr from the array
                                managers(i) = Nothing
                                ' Clearing the array slot makes sure no manager is asked twice,
                                ' and currentMgr tells the sibling search which manager to skip.
                                currentMgr = mgr
                                Exit For
                            End If
                        Next i

                        ' If the message was not pre-filtered above then
                        ' check to see if there are any siblings of the parent
                        ' that can handle this message
                        If Me.IsMessageHandledBySiblingToolbarManager(msg, ctl, lastCtl, currentMgr, managers) Then

                            ' Example: form F holds panels P1 (active, with manager M1) and P2
                            ' (with manager M2). M1 is asked when the walk reaches P1, and M2 is
                            ' asked as a sibling when the walk reaches F.
                            Return True
                        End If

                        ' stop at a modal form
                        If TypeOf ctl Is Form AndAlso DirectCast(ctl, Form).Modal Then
                            ' The walk stops at a modal form, so managers on its owner forms never
                            ' see messages aimed at a modal dialog.
                            Return False
                        End If

                        ' Saved before moving up, so the next pass's sibling search can skip the
                        ' branch just searched.
                        lastCtl = ctl

                        ' If there is no parent, move on to the owner of the form
                        '
                        If Nothing Is ctl.Parent Then
                            ' At a top-level form the walk moves on to the active control of its
                            ' owner form. If the form has no owner, GetActiveControl returns
                            ' Nothing and the loop ends.
                            If TypeOf ctl Is Form Then
                                ' get the form's owner
                                ctl = Me.GetActiveControl(DirectCast(ctl, Form).Owner)

                                ' Reset because the owner form's tree does not contain the form
                                ' just left, so no branch of it has been searched yet.
                                lastCtl = Nothing
                            Else
                                ' A control with no parent that is not a Form ends the walk.
                                ctl = Nothing
                            End If
                        Else
                            ' move up the parent control chain
                            ctl = ctl.Parent
                        End If
                    End While

                Catch ex As SecurityException
                End Try

                ' Reached when no manager handled the message, or after a caught
                ' SecurityException.
                Return False
            End Function

            ' lastCheckedContainer parameter lets us stop walking up
            ' the mgrContainer's parent chain when it matches the lastCheckedContainer
            Private Function IsMessageHandledBySiblingToolbarManager(ByRef msg As System.Windows.Forms.Message, ByVal container As Control, _
                ByVal lastCheckedContainer As Control, ByVal mgrToSkip As UltraToolbarsManager, _
                ByVal mgrList As UltraToolbarsManager()) As Boolean

                Dim i As Int32
                ' Every manager that passes the test has its slot cleared before it is asked, so a
                ' manager that declines is not offered the message again further up the walk.
                For i = 0 To mgrList.Length - 1
                    Dim mgr As UltraToolbarsManager = mgrList(i)

                    ' A manager counts as a sibling when walking up from its dock container
                    ' reaches the current container before reaching the branch already searched.
                    If Not mgr Is mgrToSkip AndAlso _
                       Not mgr Is Nothing AndAlso IsSiblingToolbarManagerContainer(mgr.DockWithinContainer, container, lastCheckedContainer) Then
                        ' remove the pre filtered mgr from the array
                        mgrList(i) = Nothing

                        If (DirectCast(mgr, IMessageFilter)).PreFilterMessage(msg) Then

                            Return True
                        End If

                    End If
                Next i

                Return False
            End Function

            ''' <summary>
            ''' Walks up the parent chain from mgrContainer. Returns True when it reaches container,
            ''' and False when it reaches lastContainerChecked, reaches an inactive MDI child, or
            ''' runs out of parents.
            ''' </summary>
            Private Shared Function IsSiblingToolbarManagerContainer(ByVal mgrContainer As Control, ByVal container As Control, _
                                                                         ByVal lastContainerChecked As Control) As Boolean
                While Not mgrContainer Is Nothing

                    ' Stop when we get to the last container checked
                    If mgrContainer Is lastContainerChecked Then
                        ' Reaching the child just climbed from means this manager lies in a branch
                        ' that was already searched.
                        Return False
                    End If

                    Dim form As Form = TryCast(mgrContainer, Form)

                    ' If we encounter an mdi child form that is not active then
                    ' we can stop walking looking for a matching parent container
                    If Not form Is Nothing AndAlso _
                        form.IsMdiChild AndAlso _
                        Not form.MdiParent.ActiveMdiChild Is form Then
                        ' Managers inside an MDI child that is not the active child never get
                        ' messages sent to the MDI parent.
                        Return False
                    End If

                    If mgrContainer Is container Then
                        Return True
                    End If

                    ' Stepping to Parent ends the loop at a top-level control, whose Parent is
                    ' Nothing.
                    mgrContainer = mgrContainer.Parent

                End While

                Return False
            End Function

            ' We need to find out the active control on the active form
            ' regardless of whether it is an mdi child of not.
            '
            Private Function GetActiveControl(ByVal form As Form) As Control
                ' With no active form, ProcessMessage gets Nothing and returns False at once.
                If form Is Nothing Then
                    Return Nothing
                End If

                Dim container As IContainerControl = Nothing
                Dim ctrl As Control = form

                ' Moves down through nested container controls' ActiveControl until it reaches a
                ' control that is not a container or a container with no active control; for
                ' example, Form to a panel that is a container to a TextBox returns the TextBox.
                Do While TypeOf ctrl Is IContainerControl
                    container = DirectCast(ctrl, IContainerControl)

                    Dim activeCtrl As Control = container.ActiveControl

                    If activeCtrl Is Nothing Then
                        Exit Do
                    End If

                    ctrl = activeCtrl
                Loop

                Return ctrl
            End Function

#End Region ' Methods

        End Class ' MessageFilterManager Class

#End Region ' MessageFilterManager Class

#Region "DockAreaAccessibleObject"

        ''' <summary>
        ''' Accessibility object for a toolbars dock area. It exposes the area's toolbars, and the
        ''' manager's focused object in the top dock area, ahead of the base control's own children.
        ''' </summary>
        Public Class DockAreaAccessibleObject
            Inherits UltraControlBase.UltraControlAccessibleObject

#Region "Private Members"
            ''' <summary>
            ''' The dock area this object describes; it gives the toolbar count, the docked position
            ''' and the owning manager.
            ''' </summary>
            Private ownerDockArea As UltraToolbarsDockArea
#End Region

#Region "Constuctor"
            Public Sub New(ByVal dockArea As UltraToolbarsDockArea)
                MyBase.New(dockArea)
                Me.ownerDockArea = dockArea
            End Sub
#End Region

#Region "Public Overrides Properties"
            Public Overrides ReadOnly Property Bounds() As System.Drawing.Rectangle
                Get
                    Return MyBase.Bounds
                End Get
            End Property

            Public Overrides ReadOnly Property DefaultAction() As String
                Get
                    Return MyBase.DefaultAction
                End Get
            End Property

            ''' <summary>
            ''' Does nothing, so a dock area has no default action that accessibility clients can
            ''' invoke.
            ''' </summary>
            Public Overrides Sub DoDefaultAction()
            End Sub

            ''' <summary>
            ''' Child order: toolbars, then the focused accessible object when one exists and this is the top dock area, then the
            ''' base children. Example: with 2 toolbars and a focused object, index 2 is the focused
            ''' object and index 3 maps to base child 0. Any exception yields Nothing.
            ''' </summary>
            Public Overrides Function GetChild(ByVal index As Integer) As System.Windows.Forms.AccessibleObject
                Try
                    If index < Me.ownerDockArea.ToolbarCount Then
                        Return Me.ownerDockArea.GetToolbarAtIndex(index).AccessibilityObject
                    End If

                    index -= Me.ownerDockArea.ToolbarCount

                    If Me.ownerDockArea.DockedPosition = DockedPosition.Top AndAlso Me.ownerDockArea.ToolbarsManager.HasFocusedAccessibleObject() Then
                        If index = 0 Then
                            Return Me.ownerDockArea.ToolbarsManager.GetFocusedAccessibleObject()
                        End If

                        index -= 1
                    End If

                    Return MyBase.GetChild(index)

                Catch e As Exception
                    ' A caught exception is never Nothing, so this test never rethrows and every
                    ' failure returns Nothing below.
                    If e Is Nothing Then
                        Throw
                    End If
                End Try

                Return Nothing
            End Function

            ''' <summary>
            ''' Uses the same order as GetChild; for example, 2 toolbars, a focused object in the
            ''' top dock area and 3 base children give 2 + 1 + 3 = 6.
            ''' </summary>
            Public Overrides Function GetChildCount() As Integer
                Dim count As Integer = Me.ownerDockArea.ToolbarCount

                If Me.ownerDockArea.DockedPosition = DockedPosition.Top AndAlso Me.ownerDockArea.ToolbarsManager.HasFocusedAccessibleObject() Then
                    count += 1
                End If

                count += MyBase.GetChildCount()

                Return count
            End Function

            ''' <summary>
            ''' The manager's focused object is preferred over the base control's focus, whatever
            ''' the docked position.
            ''' </summary>
            Public Overrides Function GetFocused() As System.Windows.Forms.AccessibleObject
                Dim focusedObject As System.Windows.Forms.AccessibleObject = Me.ownerDockArea.ToolbarsManager.GetFocusedAccessibleObject()

                If Not focusedObject Is Nothing Then
                    Return focusedObject
                End If

                Return MyBase.GetFocused()
            End Function 'GetFocused

            ''' <summary>
            ''' Always returns whatever the manager reports as selected, which may be Nothing; the
            ''' base control's selection is never used.
            ''' </summary>
            Public Overrides Function GetSelected() As System.Windows.Forms.AccessibleObject
                Return Me.ownerDockArea.ToolbarsManager.GetSelectedAccessibleObject()
            End Function 'GetSelected


            Public Overrides Function HitTest(ByVal x As Integer, ByVal y As Integer) As System.Windows.Forms.AccessibleObject
                Return MyBase.HitTest(x, y)
            End Function 'HitTest

            ''' <summary>
            ''' A name set explicitly wins. Otherwise a localized name is chosen by docked position,
            ''' and any position other than the four listed gives Nothing.
            ''' </summary>
            Public Overrides Property Name() As String
                Get
                    Dim accessibleName As String = MyBase.Name
                    If accessibleName IsNot Nothing AndAlso accessibleName.Length > 0 Then
                        Return accessibleName
                    End If

                    accessibleName = Nothing
                    Select Case Me.ownerDockArea.DockedPosition
                        Case DockedPosition.Top
                            accessibleName = SR.GetString("AccessibleName_DockTop")

                        Case DockedPosition.Left
                            accessibleName = SR.GetString("AccessibleName_DockLeft")

                        Case DockedPosition.Right
                            accessibleName = SR.GetString("AccessibleName_DockRight")

                        Case DockedPosition.Bottom
                            accessibleName = SR.GetString("AccessibleName_DockBottom")
                    End Select

                    Return accessibleName
                End Get
                Set(ByVal value As String)
                    MyBase.Name = value
                End Set
            End Property

            ''' <summary>
            ''' Returns Nothing in every direction, so accessibility clients cannot move from the
            ''' dock area to its neighbours this way.
            ''' </summary>
            Public Overrides Function Navigate(ByVal navdir As System.Windows.Forms.AccessibleNavigation) As System.Windows.Forms.AccessibleObject
                Return Nothing
            End Function

            Public Overrides Sub [Select](ByVal flags As System.Windows.Forms.AccessibleSelection)
            End Sub

            ''' <summary>
            ''' Always reports no state flags, whatever the dock area's visibility or focus.
            ''' </summary>
            Public Overrides ReadOnly Property State() As System.Windows.Forms.AccessibleStates
                Get
                    Return System.Windows.Forms.AccessibleStates.None
                End Get
            End Property

            Public ReadOnly Property DockArea() As UltraToolbarsDockArea
                Get
                    Return Me.ownerDockArea
                End Get
            End Property
#End Region
        End Class
#End Region

#Region "Cached Bitmap Index"

        ''' <summary>
        ''' Enumeration used to index into the array of cached bitmaps obtained from the CachedBitmapStrip
        ''' </summary>
        Private Enum CachedBitmapIndex

            '     Glyph for the close menu command
            '     
            CloseWindow

            '     Chevron pointing down
            '     
            ChevronDownLarge
            ChevronDownSmall

            '     Chevron pointing right
            '     
            ChevronRightLarge
            ChevronRightSmall

            '     Small Arrow pointing right
            '     
            ArrowRightSmall

            '     Small Arrow pointing down
            '     
            ArrowDownSmall

            '     Small Arrow pointing left
            '     
            ArrowLeftSmall

            '     Arrow pointing up
            '     
            ArrowUpSmall

            '     Arrow pointing right
            '     
            ArrowRightMedium

            '     Arrow pointing down
            '     
            ArrowDownMedium

            '     Arrow pointing left
            '     
            ArrowLeftMedium

            '     Arrow pointing up
            '     
            ArrowUpMedium

            ''' <summary>
            ''' The values are implicit and sequential from CloseWindow = 0, so these extra-large
            ''' arrows take 13 through 16. Inserting or reordering members moves every later index.
            ''' </summary>
            ArrowRightExtraLarge
            ArrowDownExtraLarge
            ArrowLeftExtraLarge
            ArrowUpExtraLarge

            '     Checkmark
            CheckMark

            '     Default Button Image
            DefaultButtonImage
            DefaultPopupColorPicker

            ' Menu glyph for restore
            RestoreWindow
            ' Menu glyph for minimize
            MinimizeWindow
            ' Menu glyph for maximize
            MaximizeWindow

            DefaultForm

            DefaultVerticalTextboxToolImage

            ' Images for the Quick Customize tool.
            '
            QuickCustomizeHorzSmall2003
            QuickCustomizeVertSmall2003
            QuickCustomizeHorzLarge2003
            QuickCustomizeVertLarge2003
            QuickCustomizeHorzBumpedSmall2003
            QuickCustomizeVertBumpedSmall2003
            QuickCustomizeHorzBumpedLarge2003
            QuickCustomizeVertBumpedLarge2003

            ' Glyphs for the task pane.
            '
            TaskPaneNavigationHome
            TaskPaneNavigationBack
            TaskPaneNavigationForward

            TaskPaneNavigationHome2003
            TaskPaneNavigationBack2003
            TaskPaneNavigationForward2003

            ''' <summary>
            ''' These large arrows take 39 through 42, so NextIndex is 43, which is the number of
            ''' cached bitmaps.
            ''' </summary>
            ArrowRightLarge
            ArrowDownLarge
            ArrowLeftLarge
            ArrowUpLarge

            ' This should always be the last value so we can use it to get the right size for the array.
            NextIndex
        End Enum

#End Region  ' Cached Bitmap Index

#Region "Delegates and Enums"

        Private Delegate Sub DisposeToolTipDelegate(ByVal toolTip As ToolTip)

        Friend Enum MouseAction
            MouseDown
            MouseUp
            MouseMove
            MouseDoubleClick
        End Enum

        Friend Delegate Sub MouseHookEventHandler(ByVal sender As Object, ByVal e As MouseHookEventArgs)

#End Region ' Delegates and Enums

#End Region ' Nested Classes

    End Class

    ''' <summary>
    ''' Keeps the manager's PopupControls list in step with popups as they open and close, handles
    ''' toolbar capture, and closes the whole popup chain when the application is no longer active.
    ''' </summary>
    Friend Class PopupManager

#Region "Member Variables"

        ''' <summary>
        ''' Owning manager whose PopupControls list, capture toolbar and edit mode this class
        ''' updates.
        ''' </summary>
        Private toolbarsManager As UltraToolbarsManager = Nothing

#End Region ' Member Variables

#Region "Constructor"

        Friend Sub New(ByVal toolbarsManager As UltraToolbarsManager)
            Me.toolbarsManager = toolbarsManager
        End Sub
#End Region ' Constructor

#Region "Methods"

#Region "CloseAllPopups"

        ''' <summary>
        ''' Ends edit mode first, then closes the whole chain starting from the root popup at index
        ''' 0. If that entry is not a PopupControlBase or has no menu agent, nothing is closed.
        ''' </summary>
        Friend Sub CloseAllPopups()
            Me.toolbarsManager.ForceExitEditMode()

            ' Deactivate the first popup only. The popup deactivation code will take care
            ' of deactivating the popups underneath it.
            If Me.toolbarsManager.PopupControls.Count > 0 Then

                Dim popup As PopupControlBase = TryCast(Me.toolbarsManager.PopupControls(0), PopupControlBase)

                If popup Is Nothing OrElse popup.MenuAgent Is Nothing Then
                    Return
                End If

                popup.MenuAgent.CloseDropDown(False)
            End If
        End Sub

#End Region ' CloseAllPopups

#Region "PopupOpened"

        ''' <summary>
        ''' Raises the manager's popup-opening handling before the popup is recorded, then appends
        ''' it to PopupControls so the list stays in opening order. agent must not be Nothing;
        ''' popupTool may be.
        ''' </summary>
        Friend Sub PopupOpened(ByVal agent As MenuAgentBase, ByVal popupTool As PopupToolBase)
            Me.toolbarsManager.OnPopupOpening(popupTool)

            ' A popup opened from a toolbar gives that toolbar the capture and switches it to
            ' automatic dropdown mode, so moving to another tool on the same toolbar opens its
            ' dropdown.
            If popupTool IsNot Nothing AndAlso popupTool.OwnerIsToolbarInternal Then
                Me.toolbarsManager.ToolbarWithCapture = popupTool.OwningToolbarInternal
                popupTool.OwningToolbarInternal.AutoDropDownMode = True
            End If

            Me.toolbarsManager.PopupControls.Add(agent.PopupControl)

            If popupTool IsNot Nothing Then
                popupTool.DirtyOwnerElements()
            End If
        End Sub

#End Region ' PopupOpened

#Region "PopupClosed"

        ''' <summary>
        ''' Reverses PopupOpened: it removes the popup, releases toolbar capture only if the owning
        ''' toolbar still holds it, refreshes the shadows of the newest remaining popup, and may
        ''' close the rest of the chain.
        ''' </summary>
        Friend Sub PopupClosed(ByVal agent As MenuAgentBase, ByVal popupTool As PopupToolBase)
            Me.toolbarsManager.ForceExitEditMode()

            If Me.toolbarsManager.PopupControls.Contains(agent.PopupControl) Then
                Me.toolbarsManager.PopupControls.Remove(agent.PopupControl)
            End If

            If popupTool IsNot Nothing Then
                ' For an attached tool, capture is checked on the parent tool's manager and
                ' toolbar; otherwise it is checked on the tool's own manager. Capture is cleared
                ' only when it still belongs to the owning toolbar.
                If popupTool.OwnerIsToolbarInternal Then
                    If popupTool.AttachedParentTool IsNot Nothing Then
                        If popupTool.AttachedParentTool.ToolbarsManager.ToolbarWithCapture IsNot Nothing AndAlso popupTool.AttachedParentTool.ToolbarsManager.ToolbarWithCapture.Equals(popupTool.AttachedParentTool.OwningToolbarInternal) Then
                            popupTool.AttachedParentTool.ToolbarsManager.ToolbarWithCapture = Nothing
                        End If
                    ElseIf popupTool.ToolbarsManager IsNot Nothing AndAlso popupTool.ToolbarsManager.ToolbarWithCapture IsNot Nothing AndAlso popupTool.ToolbarsManager.ToolbarWithCapture.Equals(popupTool.OwningToolbarInternal) Then
                        popupTool.ToolbarsManager.ToolbarWithCapture = Nothing
                    End If
                End If

                popupTool.DirtyOwnerElements()
            End If

            ' The newest remaining popup is the last entry; its drop shadows are refreshed once
            ' the closed popup is gone.
            If Me.toolbarsManager.PopupControls.Count > 0 Then
                Dim popup As PopupControlBase = TryCast(Me.toolbarsManager.PopupControls(Me.toolbarsManager.PopupControls.Count - 1), PopupControlBase)

                If popup IsNot Nothing Then
                    popup.MenuAgent.RefreshDropShadows()
                End If
            End If

            ' If popups are still open but neither the form nor the tray-icon owner form is
            ' active, and no customizing is under way, every remaining popup is closed; for
            ' example, a submenu closing after the user switched applications also closes its
            ' parent menus.
            If Me.toolbarsManager.PopupControls.Count > 0 AndAlso _
                Not Me.toolbarsManager.IsFormActive AndAlso _
                Not Me.toolbarsManager.IsNotifyIconOwnerFormActive AndAlso _
                Not Me.toolbarsManager.Customizing AndAlso _
                Not Me.toolbarsManager.IsCustomizerToolbarManager Then
                Me.CloseAllPopups()
            End If
        End Sub

#End Region ' PopupClosed

#End Region ' Methods

    End Class ' PopupManager

End Namespace
