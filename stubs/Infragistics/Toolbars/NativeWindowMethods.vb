' Stand-in part of the control vendor's NativeWindowMethods (Infragistics.Win; the rest is stubs/Infragistics/Drawing.vb
' and Common/NativeWindowMethods.vb): the Windows menu, hook and window functions the toolbars call. Like the rest of
' the class, they stand for the Windows host: no window menus or hooks are had here, so each answers "none".

Namespace Infragistics.Win

    Partial Friend NotInheritable Class NativeWindowMethods

        Friend Shared Function CallNextHookExApi(ByVal hHook As IntPtr, ByVal nCode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
            Return 0
        End Function

        Friend Shared Function SetWindowsHookExApi(ByVal idHook As Integer, ByVal lpfn As HookProc, ByVal hMod As IntPtr, ByVal dwThreadId As Integer) As IntPtr
            Return IntPtr.Zero
        End Function

        Friend Shared Function UnhookWindowsHookExApi(ByVal hHook As IntPtr) As Boolean
            Return False
        End Function

        Friend Shared Function GetCurrentThreadIdApi() As Integer
            Return System.Threading.Thread.CurrentThread.ManagedThreadId
        End Function

        Friend Shared Function GetMenuApi(ByVal hWnd As IntPtr) As IntPtr
            Return IntPtr.Zero
        End Function

        Friend Shared Function SetMenuApi(ByVal hWnd As IntPtr, ByVal hMenu As IntPtr) As Boolean
            Return False
        End Function

        Friend Shared Function DestroyMenuApi(ByVal hMenu As IntPtr) As Boolean
            Return False
        End Function

        Friend Shared Function GetSystemMenuApi(ByVal hWnd As IntPtr, ByVal bRevert As Boolean) As IntPtr
            Return IntPtr.Zero
        End Function

        Friend Shared Function GetMenuItemCountApi(ByVal hMenu As IntPtr) As Integer
            Return 0
        End Function

        Friend Shared Function GetMenuItemInfoApi(ByVal hMenu As IntPtr, ByVal uItem As UInt32, ByVal fByPosition As Boolean, ByRef lpmii As MENUITEMINFO) As Boolean
            Return False
        End Function

        Friend Shared Function GetMenuStringApi(ByVal hMenu As IntPtr, ByVal uIDItem As UInt32, ByVal lpString As IntPtr, ByVal nMaxCount As Integer, ByVal uFlag As UInt32) As Integer
            Return 0
        End Function

        Friend Shared Function GetParentApi(ByVal hWnd As IntPtr) As IntPtr
            Return IntPtr.Zero
        End Function

        Friend Shared Function WindowFromPointApi(ByVal pt As System.Drawing.Point) As IntPtr
            Return IntPtr.Zero
        End Function

        ''' <summary>The character a key's mnemonic compares with (upper case).</summary>
        Friend Shared Function MapVirtualKeyApi(ByVal ch As Char) As Char
            Return Char.ToUpper(ch, System.Globalization.CultureInfo.CurrentCulture)
        End Function

        ''' <summary>Closes the form (Alt+F4 on a floating toolbar closes its owner).</summary>
        Friend Shared Sub CloseForm(ByVal form As Form)
            form.Close()
        End Sub

        ''' <summary>Hides the tree's tool tip so the next hover shows it afresh.</summary>
        Friend Shared Sub ResetTreeTooltips(ByVal tree As TreeView)
            If tree IsNot Nothing AndAlso tree.ShowNodeToolTips Then
                tree.ShowNodeToolTips = False
                tree.ShowNodeToolTips = True
            End If
        End Sub

    End Class

End Namespace
