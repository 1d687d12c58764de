' Stand-in part of the control vendor's NativeWindowMethods (Infragistics.Win; the rest is stubs/Infragistics/Drawing.vb): the Windows hook
' callback and menu item structure.
' Written from the callers in Infragistics.
Namespace Infragistics.Win

    Partial Friend NotInheritable Class NativeWindowMethods

        Friend Delegate Function HookProc(ByVal nCode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer

        <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)> _
        Friend Structure MENUITEMINFO
            Public cbSize As UInt32
            Public fMask As UInt32
            Public fType As UInt32
            Public fState As UInt32
            Public wID As UInt32
            Public hSubMenu As IntPtr
            Public hbmpChecked As IntPtr
            Public hbmpUnchecked As IntPtr
            Public dwItemData As IntPtr
            Public dwTypeData As IntPtr
            Public cch As UInt32
            Public hbmpItem As IntPtr
        End Structure


        <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)> _
        Friend Structure MOUSEHOOKSTRUCT
            Public pt As POINT
            Public hwnd As IntPtr
            Public hitTestCode As Integer
            Public dwExtraInfo As IntPtr
        End Structure

        <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)> _
        Friend Structure POINT
            Public x As Integer
            Public y As Integer

            Public ReadOnly Property Point() As System.Drawing.Point
                Get
                    Return New System.Drawing.Point(Me.x, Me.y)
                End Get
            End Property
        End Structure
    End Class

End Namespace
