' Installs a Windows keyboard hook for one thread on demand and turns each keystroke it sees into
' a KeyHook event, whose handlers can set Handled to swallow the key. The shared KeyHook event
' owns one manager, created the first time it is needed: adding the first handler installs the
' hook on the calling thread, and removing the last handler releases it. User32 calls HookProc for
' each keystroke. HookProc builds a Keys value with Alt, Control and Shift from the keystroke
' flags and the live key state, then raises the event with a KeyHookEventArgs. It then either
' stops the key or passes it down the hook chain.
Imports System.Runtime.InteropServices
Imports System.Security
Imports System.Security.Permissions
Imports System.Windows.Forms

Namespace Infragistics.Win

    ''' <summary>
    ''' SuppressUnmanagedCodeSecurity drops the runtime's stack walk for unmanaged code permission
    ''' on the native calls declared in this class.
    ''' </summary>
    <SuppressUnmanagedCodeSecurity(), ComVisible(False)> _
    Friend Class KeyboardHookManager

        ''' <summary>
        ''' Win32 hook id and hook codes. HookProc raises the event for any non-negative code, so
        ''' handlers may see both HC_ACTION and HC_NOREMOVE through HookCode.
        ''' </summary>
        Friend Const WH_KEYBOARD As Integer = 2
        Friend Const HC_ACTION As Integer = 0
        Friend Const HC_NOREMOVE As Integer = 3
        ''' <summary>
        ''' The KF_ values are bits of the high word of the keystroke flags. With flags
        ''' &amp;H20000000 (bit 29 set), flags &gt;&gt; 16 is &amp;H2000, which equals KF_ALTDOWN,
        ''' so Alt is added.
        ''' </summary>
        Friend Const KF_ALTDOWN As Integer = 8192
        Friend Const KF_DLGMODE As Integer = 2048
        Friend Const KF_EXTENDED As Integer = 256
        Friend Const KF_MENUMODE As Integer = 4096
        Friend Const KF_REPEAT As Integer = 16384
        Friend Const KF_UP As Integer = 32768
        ''' <summary>
        ''' Virtual-key codes that HookProc passes to GetKeyState.
        ''' </summary>
        Friend Const VK_CONTROL As Integer = 17
        Friend Const VK_SHIFT As Integer = 16

        <DllImport("user32", EntryPoint:="CallNextHookEx", ExactSpelling:=True, CharSet:=CharSet.Auto)> _
        Private Shared Function CallNextHookEx(ByVal hook As IntPtr, ByVal nCode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
        End Function

        <DllImport("user32", EntryPoint:="UnhookWindowsHookEx", ExactSpelling:=True, CharSet:=CharSet.Auto)> _
        Private Shared Function UnhookWindowsHookEx(ByVal hook As IntPtr) As Boolean
        End Function

        <DllImport("user32", EntryPoint:="SetWindowsHookEx", CharSet:=CharSet.Auto)> _
        Private Shared Function SetWindowsHookEx(ByVal id As Integer, ByVal callback As HookProcCallback, ByVal hmod As Integer, ByVal dwThreadId As Integer) As IntPtr
        End Function

        <DllImport("user32", EntryPoint:="GetKeyState", CharSet:=CharSet.Auto)> _
        Private Shared Function GetKeyState(ByVal nVirtKey As Integer) As Short
        End Function

        <DllImport("kernel32", EntryPoint:="GetCurrentThreadId")> _
        Private Shared Function GetCurrentThreadId() As Integer
        End Function

        ''' <summary>
        ''' Returns the native id of the calling thread after asserting unmanaged code permission;
        ''' if that raises a SecurityException it falls back to AppDomain.GetCurrentThreadId.
        ''' </summary>
        Private Shared Function GetCurrentThreadIdApi() As Integer
            Try
                Dim perm As New SecurityPermission(SecurityPermissionFlag.UnmanagedCode)
                perm.Assert()
                Return GetCurrentThreadIdApiUnsafe()
            Catch ex As SecurityException
            End Try
            Return AppDomain.GetCurrentThreadId()
        End Function

        ''' <summary>
        ''' The bare native call, reached only through the Try block in GetCurrentThreadIdApi.
        ''' </summary>
        Private Shared Function GetCurrentThreadIdApiUnsafe() As Integer
            Return GetCurrentThreadId()
        End Function

        ''' <summary>
        ''' Shared event: every add and remove runs under a lock on the class's Type object, so the
        ''' handler list, manager creation and hook install or release stay consistent across
        ''' threads.
        ''' </summary>
        Friend Shared Custom Event KeyHook As KeyHookEventHandler
            AddHandler(ByVal value As KeyHookEventHandler)
                SyncLock GetType(KeyboardHookManager)
                    If keyHookDelegate Is Nothing Then
                        keyHookDelegate = value
                    Else
                        keyHookDelegate = CType([Delegate].Combine(keyHookDelegate, value), KeyHookEventHandler)
                    End If

                    ' Created once and kept after the hook is released, so a later AddHandler
                    ' reuses the same instance and callback.
                    If keyHookManager Is Nothing Then
                        keyHookManager = New KeyboardHookManager()
                    End If

                    ' Runs on every add but returns early once a hook is installed or has failed,
                    ' so the hook keeps watching the thread that installed it, not the threads of
                    ' later subscribers.
                    keyHookManager.SetHook()
                End SyncLock
            End AddHandler

            RemoveHandler(ByVal value As KeyHookEventHandler)
                SyncLock GetType(KeyboardHookManager)
                    If Not keyHookDelegate Is Nothing Then
                        keyHookDelegate = CType([Delegate].Remove(keyHookDelegate, value), KeyHookEventHandler)
                    End If

                    ' The hook is released only when the last handler is gone; removing a handler
                    ' that was never added leaves both the list and the hook as they were.
                    If keyHookDelegate Is Nothing AndAlso Not keyHookManager Is Nothing Then
                        keyHookManager.ReleaseHook()
                    End If
                End SyncLock
            End RemoveHandler

            RaiseEvent(ByVal sender As Object, ByVal e As KeyHookEventArgs)
                ' Raising the event goes through the same path as HookProc, with Nothing as the
                ' sender.
                RaiseKeyHookEvent(e)
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Once installation throws, hookfailed stays True and both SetHook and ReleaseHook return
        ''' at once from then on.
        ''' </summary>
        Private hookfailed As Boolean = False
        Private hookHandle As IntPtr = IntPtr.Zero
        Private hookCallback As HookProcCallback = Nothing

        Private Sub New()
            ' The delegate is held in a field so it stays alive while user32 holds a pointer to
            ' it; if it were collected, the next callback would crash.
            Me.hookCallback = New HookProcCallback(AddressOf HookProc)
        End Sub

        Private Sub SetHook()
            ' An install that returns IntPtr.Zero without throwing leaves hookfailed False, so the
            ' next AddHandler tries again.
            If Me.hookfailed OrElse Me.hookHandle <> IntPtr.Zero Then
                Return
            End If

            Try
                Dim perm As New SecurityPermission(SecurityPermissionFlag.UnmanagedCode)
                perm.Assert()
                ' A module handle of 0 with a thread id hooks that thread only, which here is the
                ' thread running AddHandler.
                Me.hookHandle = SetWindowsHookEx(WH_KEYBOARD, Me.hookCallback, 0, GetCurrentThreadIdApi())
                CodeAccessPermission.RevertAssert()
            Catch
                Me.hookfailed = True
            End Try
        End Sub

        ''' <summary>
        ''' Does nothing if no hook is installed or installation failed, and swallows any exception
        ''' raised while unhooking.
        ''' </summary>
        Private Sub ReleaseHook()
            If Me.hookfailed OrElse Me.hookHandle = IntPtr.Zero Then
                Return
            End If

            Try
                Dim perm As New SecurityPermission(SecurityPermissionFlag.UnmanagedCode)
                perm.Assert()
                UnhookWindowsHookEx(Me.hookHandle)
                ' Clearing the handle lets a later SetHook install a fresh hook.
                Me.hookHandle = IntPtr.Zero
                CodeAccessPermission.RevertAssert()
            Catch
            End Try
        End Sub

        Private Function HookProc(ByVal ncode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
            ' Negative codes are not processed and go straight to CallNextHookEx.
            If ncode >= 0 Then
                ' wParam holds the virtual-key code, whose values match the key codes in Keys; the
                ' modifier bits are ORed in below.
                Dim keyData As Keys = CType(wParam.ToInt32(), Keys)
                ' only the low 32 bits carry the keystroke flags
                Dim flags As Integer = CInt((lParam.ToInt64() << 32) >> 32)

                ' the KF_ flags apply to the high word of the keystroke flags
                keyData = keyData Or If(((flags >> 16) And KF_ALTDOWN) <> 0, Keys.Alt, Keys.None)
                ' GetKeyState sets the high bit for a key that is down, which makes the Short
                ' negative.
                keyData = keyData Or If(GetKeyState(VK_CONTROL) < 0, Keys.Control, Keys.None)
                keyData = keyData Or If(GetKeyState(VK_SHIFT) < 0, Keys.Shift, Keys.None)

                Dim eventType As KeyEventType
                ' Bit 31 is set on release, which makes flags negative. The arithmetic shift then
                ' gives -1 and And 1 gives 1, so isKeyDown is False and the type is KeyUp.
                Dim isKeyDown As Boolean = ((flags >> 31) And 1) = 0
                If isKeyDown Then
                    eventType = KeyEventType.KeyDown
                Else
                    eventType = KeyEventType.KeyUp
                End If

                Dim args As New KeyHookEventArgs(ncode, keyData, eventType)
                RaiseKeyHookEvent(args)

                ' A nonzero return keeps the keystroke from the rest of the hook chain and from
                ' the target window, so a handler that sets Handled swallows the key.
                If args.Handled Then
                    Return 1
                End If
            End If

            Return CallNextHookEx(Me.hookHandle, ncode, wParam, lParam)
        End Function

        Private Shared Sub RaiseKeyHookEvent(ByVal e As KeyHookEventArgs)
            ' The field is read once, so a RemoveHandler on another thread cannot null it between
            ' the check and the call.
            Dim handler As KeyHookEventHandler = keyHookDelegate
            If Not handler Is Nothing Then
                handler.Invoke(Nothing, e)
            End If
        End Sub

        Private Shared keyHookDelegate As KeyHookEventHandler = Nothing
        Private Shared keyHookManager As KeyboardHookManager = Nothing

        ''' <summary>
        ''' Signature of the native keyboard hook procedure; SetWindowsHookEx receives it marshalled
        ''' as a function pointer.
        ''' </summary>
        Private Delegate Function HookProcCallback(ByVal ncode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer

    End Class

    ''' <summary>
    ''' Adds the hook code and the down or up type to KeyEventArgs; HookProc reads the base class's
    ''' Handled flag after raising the event.
    ''' </summary>
    Friend Class KeyHookEventArgs
        Inherits KeyEventArgs

        Private _eventType As KeyEventType
        Private _hookCode As Integer

        Friend Sub New(ByVal hookCode As Integer, ByVal keyData As Keys, ByVal eventType As KeyEventType)
            MyBase.New(keyData)
            Me._eventType = eventType
            Me._hookCode = hookCode
        End Sub

        Public ReadOnly Property EventType() As KeyEventType
            Get
                Return Me._eventType
            End Get
        End Property

        Public ReadOnly Property HookCode() As Integer
            Get
                Return Me._hookCode
            End Get
        End Property

    End Class

End Namespace
