' Stand-in part of the control vendor's NativeWindowMethods (Infragistics.Win; the rest is stubs/Infragistics/Drawing.vb
' and Common/NativeWindowMethods.vb): the Win32 calls, messages and structures of the dock manager and its context
' menus. Written from the callers in UltraWinDock. Under Mono there is no Win32: the window calls do nothing and
' return a neutral value; the reversible frames are drawn with the framework's ControlPaint.
Imports System.Runtime.InteropServices

Namespace Infragistics.Win

    Partial Friend NotInheritable Class NativeWindowMethods

        Friend Const WM_ERASEBKGND As Integer = &H14
        Friend Const WM_WINDOWPOSCHANGING As Integer = &H46
        Friend Const WM_NCCALCSIZE As Integer = &H83
        Friend Const WM_NCPAINT As Integer = &H85
        Friend Const WM_PRINT As Integer = &H317
        Friend Const WM_PRINTCLIENT As Integer = &H318
        Friend Const SWP_NOSIZE As Integer = &H1

        <Flags()> _
        Friend Enum WindowStyleEx
            WS_EX_LEFT = &H0
            WS_EX_DLGMODALFRAME = &H1
            WS_EX_WINDOWEDGE = &H100
        End Enum

        Friend Enum WindowHook
            WH_CALLWNDPROC = 4
        End Enum

        Friend Delegate Function HookProcCallback(ByVal nCode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer

        <StructLayout(LayoutKind.Sequential)> _
        Friend Structure RECT
            Public Left As Integer
            Public Top As Integer
            Public Right As Integer
            Public Bottom As Integer

            Public Function ToRectangle() As Rectangle
                Return Rectangle.FromLTRB(Me.Left, Me.Top, Me.Right, Me.Bottom)
            End Function
        End Structure

        <StructLayout(LayoutKind.Sequential)> _
        Friend Structure WINDOWPOS
            Public hwnd As IntPtr
            Public hwndInsertAfter As IntPtr
            Public x As Integer
            Public y As Integer
            Public cx As Integer
            Public cy As Integer
            Public flags As Integer
        End Structure

        <StructLayout(LayoutKind.Sequential)> _
        Friend Structure NCCALCSIZE_PARAMS
            Public rectProposed As RECT
            Public rectBeforeMove As RECT
            Public rectClientBeforeMove As RECT
            Public lppos As IntPtr
        End Structure

        <StructLayout(LayoutKind.Sequential)> _
        Friend Structure CWPSTRUCT
            Public lParam As IntPtr
            Public wParam As IntPtr
            Public msg As Integer
            Public hWnd As IntPtr
        End Structure

        ''' <summary>The start colour of an active caption's gradient.</summary>
        Friend Shared ReadOnly Property ActiveCaptionGradient() As Color
            Get
                Return SystemColors.GradientActiveCaption
            End Get
        End Property

        Friend Shared ReadOnly Property InactiveCaptionGradient() As Color
            Get
                Return SystemColors.GradientInactiveCaption
            End Get
        End Property

        Friend Shared Function UpdateWindowStyle(ByVal hwnd As IntPtr, ByVal add As WindowStyle, ByVal remove As WindowStyle) As WindowStyle
            Return CType(0, WindowStyle)
        End Function

        Friend Shared Function UpdateWindowStyleEx(ByVal hwnd As IntPtr, ByVal add As WindowStyleEx, ByVal remove As WindowStyleEx) As WindowStyleEx
            Return WindowStyleEx.WS_EX_LEFT
        End Function

        Friend Shared Function AdjustWindowRectEx(ByRef rect As RECT, ByVal style As WindowStyle, ByVal menu As Boolean, ByVal exStyle As WindowStyleEx) As Boolean
            Return True
        End Function

        ''' <summary>The window's bounds on the screen, read from the control that owns the handle.</summary>
        Friend Shared Function GetWindowRect(ByVal hwnd As IntPtr, ByRef rect As RECT) As Boolean
            Dim control As Control = Control.FromHandle(hwnd)
            If control Is Nothing Then Return False
            Dim bounds As Rectangle = If(control.Parent Is Nothing, control.Bounds, control.Parent.RectangleToScreen(control.Bounds))
            rect.Left = bounds.Left : rect.Top = bounds.Top : rect.Right = bounds.Right : rect.Bottom = bounds.Bottom
            Return True
        End Function

        Friend Shared Function SetViewportOrgEx(ByVal hdc As IntPtr, ByVal x As Integer, ByVal y As Integer, ByRef previous As POINT) As Boolean
            Return False
        End Function

        Friend Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
            Return IntPtr.Zero
        End Function

        Friend Shared Function GetWindowDC(ByVal hwnd As IntPtr) As IntPtr
            Return IntPtr.Zero
        End Function

        Friend Shared Function ReleaseDC(ByVal hwnd As IntPtr, ByVal hdc As IntPtr) As Integer
            Return 0
        End Function

        Friend Shared Function GetRgnBox(ByVal hrgn As IntPtr, ByRef rect As RECT) As Integer
            Return 0
        End Function

        Friend Shared Function IsWindow(ByVal hwnd As IntPtr) As Boolean
            Return hwnd <> IntPtr.Zero AndAlso Control.FromHandle(hwnd) IsNot Nothing
        End Function

        Friend Shared Function SetWindowsHookEx(ByVal hookType As WindowHook, ByVal callback As HookProcCallback, ByVal hMod As IntPtr, ByVal threadId As Integer) As IntPtr
            Return IntPtr.Zero
        End Function

        Friend Shared Function UnhookWindowsHookEx(ByVal hook As IntPtr) As Boolean
            Return True
        End Function

        Friend Shared Function CallNextHookEx(ByVal hook As IntPtr, ByVal nCode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
            Return 0
        End Function

        Friend Shared Function GetClassName(ByVal hwnd As IntPtr, ByVal className As System.Text.StringBuilder, ByVal maxCount As Integer) As Integer
            Return 0
        End Function

        ''' <summary>Turns a control's painting off (False) or back on; True when it was turned off here.</summary>
        Friend Shared Function SetRedraw(ByVal control As Control, ByVal redraw As Boolean, ByVal invalidate As Boolean) As Boolean
            If control Is Nothing OrElse Not control.IsHandleCreated Then Return False
            If redraw Then
                control.ResumeLayout(False)
                If invalidate Then control.Invalidate(True)
            Else
                control.SuspendLayout()
            End If
            Return True
        End Function

        ''' <summary>Draws (or, drawn again, takes away) the drag frame of a resized window, in screen coordinates.</summary>
        Friend Shared Sub DrawReversibleFrame(ByVal rect As Rectangle, ByVal width As Integer, ByVal oldRect As Rectangle)
            If Not oldRect.IsEmpty Then ControlPaint.DrawReversibleFrame(oldRect, Color.Black, FrameStyle.Thick)
            If Not rect.IsEmpty Then ControlPaint.DrawReversibleFrame(rect, Color.Black, FrameStyle.Thick)
        End Sub

        ''' <summary>Fills the splitter bar's drag frame, in screen coordinates.</summary>
        Friend Shared Sub FillReversibleFrame(ByVal bounds As Rectangle, ByVal parent As Control)
            ControlPaint.FillReversibleRectangle(bounds, Color.Black)
        End Sub
    End Class

End Namespace
