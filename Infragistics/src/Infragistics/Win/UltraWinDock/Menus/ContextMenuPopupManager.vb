' Subclasses native popup menu windows so that an UltraContextMenuManager can draw their frame and
' background. A single shared ContextMenuPopupManager keeps a hashtable of ContextMenuPopup
' wrappers keyed by window handle. Subclass adds a wrapper for any handle not yet tracked, and
' each wrapper raises DestroyWindow on WM_NCDESTROY so the manager drops its entry. Each wrapper
' adjusts the native style bits, records the frame size those styles produce, and then rewrites
' sizing, non-client calculation and painting messages to use the menu's own border widths. Both
' additions and removals take a lock on the manager type.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Drawing

Namespace Infragistics.Win.UltraWinDock.Menus

    ' TFS 132453: disabled this class
    <System.Obsolete("This class is obsolete")> _
    Friend Class ContextMenuPopupManager


        <System.Obsolete("This class is obsolete")> _
        Protected Class ContextMenuPopup
            Inherits NativeWindow

            ''' <summary>
            ''' Styles returned by the update calls in the constructor; they are used only to
            ''' measure the native frame.
            ''' </summary>
            Private originalWindowStyle As NativeWindowMethods.WindowStyle
            Private originalWindowStyleEx As NativeWindowMethods.WindowStyleEx
            Public Event DestroyWindow As EventHandler

            Private menu As UltraContextMenuManager = Nothing
            ''' <summary>
            ''' Width and height that the native frame adds around the client area; they are
            ''' subtracted again from every size change.
            ''' </summary>
            Private extraX As Integer = 0
            Private extraY As Integer = 0


            Friend Sub New(ByVal menu As UltraContextMenuManager, ByVal hwnd As IntPtr)
                Me.menu = menu

                ' Adjusts the window's style bits through NativeWindowMethods and keeps the
                ' returned styles for the frame measurement below.
                Me.originalWindowStyle = _
                    NativeWindowMethods.UpdateWindowStyle(hwnd, _
                    NativeWindowMethods.WindowStyle.WS_OVERLAPPED, _
                    NativeWindowMethods.WindowStyle.WS_BORDER)

                Me.originalWindowStyleEx = _
                    NativeWindowMethods.UpdateWindowStyleEx(hwnd, _
                    NativeWindowMethods.WindowStyleEx.WS_EX_LEFT, _
                    NativeWindowMethods.WindowStyleEx.WS_EX_DLGMODALFRAME Or NativeWindowMethods.WindowStyleEx.WS_EX_WINDOWEDGE)

                ' AdjustWindowRectEx grows an empty rectangle by the frame those styles imply, so
                ' its size equals the frame thickness. For example, a one-pixel border on each
                ' side turns (0,0,0,0) into (-1,-1,1,1), giving extraX and extraY of 2.
                Dim r As New NativeWindowMethods.RECT()
                NativeWindowMethods.AdjustWindowRectEx(r, Me.originalWindowStyle, False, Me.originalWindowStyleEx)
                Me.extraX = r.Right - r.Left
                Me.extraY = r.Bottom - r.Top

                ' The handle is assigned last, so WndProc receives messages only after extraX and
                ' extraY are set.
                MyBase.AssignHandle(hwnd)
            End Sub 'New

            Protected Overridable Sub OnDestroyWindow(ByVal e As EventArgs)
                RaiseEvent DestroyWindow(Me, e)
            End Sub

            ''' <summary>
            ''' Location, Size and DesktopBounds read the window rectangle in screen coordinates on
            ''' each call; DisplayRectangle is that same size placed at 0,0.
            ''' </summary>
            Private ReadOnly Property Location() As Point
                Get
                    Dim r As New NativeWindowMethods.RECT()
                    NativeWindowMethods.GetWindowRect(MyBase.Handle, r)
                    Return New Point(r.Left, r.Top)
                End Get
            End Property 'Location

            Private ReadOnly Property Size() As Size
                Get
                    Dim r As New NativeWindowMethods.RECT()
                    NativeWindowMethods.GetWindowRect(MyBase.Handle, r)
                    Return New Size(r.Right - r.Left, r.Bottom - r.Top)
                End Get
            End Property 'Size

            Private ReadOnly Property DesktopBounds() As Rectangle
                Get
                    Dim r As New NativeWindowMethods.RECT()
                    NativeWindowMethods.GetWindowRect(MyBase.Handle, r)
                    Return r.ToRectangle()
                End Get
            End Property 'DesktopBounds

            Private ReadOnly Property DisplayRectangle() As Rectangle
                Get
                    Return New Rectangle(Point.Empty, Me.Size)
                End Get
            End Property 'DisplayRectangle

            Protected Overrides Sub WndProc(ByRef m As Message)
                ' Only the messages listed are handled below; every other message goes
                ' straight to the default procedure and returns.
                Select Case m.Msg

                    Case NativeWindowMethods.WM_ERASEBKGND, NativeWindowMethods.WM_WINDOWPOSCHANGING, _
                         NativeWindowMethods.WM_NCCALCSIZE, NativeWindowMethods.WM_PRINT, _
                         &H82, NativeWindowMethods.WM_NCPAINT

                    Case Else
                        MyBase.WndProc(m)
                        Return

                End Select

                ' Each handled case either returns after fully processing the message or falls
                ' through to the default procedure at the end.
                Select Case m.Msg
                    Case NativeWindowMethods.WM_ERASEBKGND
                        Dim g As Graphics = Nothing
                        Try
                            ' The background is drawn into the device context that the message
                            ' supplies in WParam.
                            g = Graphics.FromHdc(m.WParam)
                            Dim e As New PaintEventArgs(g, Me.DisplayRectangle)
                            ' The result is set to nonzero only when the menu reports that it erased
                            ' the background. Either way, the default procedure is not called for
                            ' this message.
                            If Me.menu.EraseBackground(e) Then
                                m.Result = New IntPtr(1)
                            End If
                        Finally
                            If Not g Is Nothing Then
                                g.Dispose()
                            End If
                        End Try
                        Return

                    ' When the proposed position includes a size, the native frame size is swapped
                    ' for the menu's border widths. For example, cx 120 with extraX 2 and borders
                    ' of 3 on each side becomes 120 - 2 + 6 = 124.
                    Case NativeWindowMethods.WM_WINDOWPOSCHANGING, &H47 ' WM_WINDOWPOSCHANGED
                        Dim pos As NativeWindowMethods.WINDOWPOS = DirectCast(m.GetLParam(GetType(NativeWindowMethods.WINDOWPOS)), NativeWindowMethods.WINDOWPOS)

                        If (pos.flags And NativeWindowMethods.SWP_NOSIZE) = 0 Then
                            Dim borders As UIElementBorderWidths = Me.menu.GetBorderWidth()

                            pos.cx -= Me.extraX
                            pos.cy -= Me.extraY
                            pos.cx += (borders.Left + borders.Right)
                            pos.cy += (borders.Top + borders.Bottom)

                            ' The edited WINDOWPOS is written back into the message's memory, so
                            ' the default procedure sees the new size.
                            System.Runtime.InteropServices.Marshal.StructureToPtr(pos, m.LParam, False)
                        End If 'if 

                    ' Renders the whole window off screen. The background and the menu border are
                    ' drawn first. The client area is then drawn through WM_PRINTCLIENT with the
                    ' viewport shifted by the border widths. Finally the bitmap is copied to the
                    ' target device context in WParam.
                    Case NativeWindowMethods.WM_PRINT
                        Dim rect As Rectangle = Me.DisplayRectangle
                        Dim bmp As Bitmap = Nothing
                        Dim args As PaintEventArgs = Nothing
                        Dim bmpGraphics As Graphics = Nothing
                        Dim targetGraphics As Graphics = Nothing
                        Dim hdc As IntPtr = IntPtr.Zero
                        Try
                            bmp = New Bitmap(rect.Width, rect.Height)
                            bmpGraphics = Graphics.FromImage(bmp)
                            args = New PaintEventArgs(bmpGraphics, rect)
                            Me.menu.EraseBackground(args)
                            Me.menu.NonClientPaint(args, rect)
                            Dim borders As UIElementBorderWidths = Me.menu.GetBorderWidth()
                            hdc = bmpGraphics.GetHdc()
                            Dim origin As New NativeWindowMethods.POINT()
                            origin.X = borders.Left
                            origin.Y = borders.Top
                            ' SetViewportOrgEx writes the previous origin into origin. The second
                            ' call passes those values back, restoring the device context before
                            ' its handle is released.
                            NativeWindowMethods.SetViewportOrgEx(hdc, origin.X, origin.Y, origin)
                            Dim msg As Integer = NativeWindowMethods.WM_PRINTCLIENT
                            NativeWindowMethods.SendMessage(m.HWnd, msg, hdc, m.LParam)
                            NativeWindowMethods.SetViewportOrgEx(hdc, origin.X, origin.Y, origin)
                            bmpGraphics.ReleaseHdc(hdc)
                            hdc = IntPtr.Zero
                            targetGraphics = Graphics.FromHdc(m.WParam)
                            targetGraphics.DrawImage(bmp, rect, 0, 0, rect.Width, rect.Height, GraphicsUnit.Pixel)
                            ' A successful draw returns without calling the default procedure. If
                            ' any step throws, the exception is discarded and the message falls
                            ' through to the default procedure after cleanup.
                            Return
                        Catch
                        Finally
                            ' hdc is cleared after a normal release, so it is released here only
                            ' when an exception occurred between GetHdc and ReleaseHdc.
                            If hdc <> IntPtr.Zero Then
                                bmpGraphics.ReleaseHdc(hdc)
                            End If
                            If Not args Is Nothing Then
                                args.Dispose()
                            End If
                            If Not bmpGraphics Is Nothing Then
                                bmpGraphics.Dispose()
                            End If
                            If Not targetGraphics Is Nothing Then
                                targetGraphics.Dispose()
                            End If
                            If Not bmp Is Nothing Then
                                bmp.Dispose()
                            End If
                        End Try

                    Case NativeWindowMethods.WM_NCCALCSIZE
                        ' With WParam 1, LParam points to NCCALCSIZE_PARAMS, and the proposed
                        ' rectangle is shrunk by the menu's borders to become the client area; a
                        ' 3-pixel border turns 0..124 into 3..121.
                        If m.WParam.ToInt32() = 1 Then
                            Dim calcSizeParams As NativeWindowMethods.NCCALCSIZE_PARAMS = DirectCast(m.GetLParam(GetType(NativeWindowMethods.NCCALCSIZE_PARAMS)), NativeWindowMethods.NCCALCSIZE_PARAMS)

                            Dim borders As UIElementBorderWidths = Me.menu.GetBorderWidth()

                            calcSizeParams.rectProposed.Left += borders.Left
                            calcSizeParams.rectProposed.Right -= borders.Right
                            calcSizeParams.rectProposed.Top += borders.Top
                            calcSizeParams.rectProposed.Bottom -= borders.Bottom

                            System.Runtime.InteropServices.Marshal.StructureToPtr(calcSizeParams, m.LParam, False)
                        End If 'if

                    ' Raised before the default procedure runs, while the NativeWindow still holds
                    ' the handle, so the manager can remove the entry keyed by that handle.
                    Case &H82 ' WM_NCDESTROY
                        Me.OnDestroyWindow(EventArgs.Empty)

                    Case NativeWindowMethods.WM_NCPAINT
                        Dim dc As IntPtr = IntPtr.Zero
                        Dim g1 As Graphics = Nothing
                        Dim hwnd As IntPtr = m.HWnd
                        Try
                            Dim r As Rectangle

                            ' WParam 1 asks for the whole frame. Any other value is an update
                            ' region handle whose bounding box is in screen coordinates.
                            If 1 = m.WParam.ToInt32() Then
                                dc = NativeWindowMethods.GetWindowDC(m.HWnd)
                                r = Me.DisplayRectangle
                            Else
                                dc = NativeWindowMethods.GetWindowDC(m.HWnd)
                                Dim regionRect As New NativeWindowMethods.RECT()
                                NativeWindowMethods.GetRgnBox(m.WParam, regionRect)
                                r = regionRect.ToRectangle()

                                ' The region box is clipped to the window and made
                                ' window-relative. For example, a window at (200,100) sized 120x80
                                ' with a box (210,110)-(400,300) gives (10,10) sized 110x70.
                                Dim screenBounds As Rectangle = Me.DesktopBounds
                                r.Intersect(screenBounds)

                                Dim p As Point = Me.Location
                                r.Offset(-p.X, -p.Y)
                            End If 'if 

                            If Not dc = IntPtr.Zero Then
                                g1 = Graphics.FromHdc(dc)
                                Dim e1 As New PaintEventArgs(g1, r)

                                ' The message is treated as handled only when the menu reports
                                ' that it painted; otherwise the default frame painting runs.
                                If Me.menu.NonClientPaint(e1, Me.DisplayRectangle) Then
                                    m.Result = IntPtr.Zero
                                    Return
                                End If 'if 
                            End If 'if 
                        Finally
                            If Not g1 Is Nothing Then
                                g1.Dispose()
                            End If 'if 

                            If Not dc = IntPtr.Zero Then
                                ' hwnd was captured up front, so the device context is released
                                ' against the same window it came from.
                                NativeWindowMethods.ReleaseDC(hwnd, dc)
                            End If 'if 
                        End Try
                End Select

                MyBase.WndProc(m)
            End Sub 'WndProc 
        End Class 'ContextMenuPopup


        ''' <summary>
        ''' Popup wrappers keyed by native window handle; a handle appears at most once because
        ''' AddItem checks before adding.
        ''' </summary>
        Private _menus As Hashtable = Nothing


        ''' <summary>
        ''' Cached so that the same delegate instance is attached to every popup.
        ''' </summary>
        Private _destroyWindowHandler As EventHandler = Nothing

        ''' <summary>
        ''' Instances are created only through GetManager.
        ''' </summary>
        Private Sub New()
        End Sub

        Private ReadOnly Property DestroyWindowHandler() As EventHandler
            Get
                If Me._destroyWindowHandler Is Nothing Then
                    Me._destroyWindowHandler = _
                        New EventHandler(AddressOf OnDestroyWindow)
                End If 'if 
                Return Me._destroyWindowHandler
            End Get
        End Property 'DestroyWindowHandler


        ''' <summary>
        ''' Takes the same type lock as Subclass, so a removal never overlaps an addition.
        ''' </summary>
        Private Sub OnDestroyWindow(ByVal sender As Object, ByVal e As EventArgs)
            SyncLock GetType(ContextMenuPopupManager)
                Dim menu As ContextMenuPopup = TryCast(sender, ContextMenuPopup)
                If Not menu Is Nothing Then
                    Me.Menus.Remove(menu.Handle)
                End If 'if
            End SyncLock
        End Sub 'OnDestroyWindow


        Private ReadOnly Property Menus() As Hashtable
            Get
                If Me._menus Is Nothing Then
                    Me._menus = New Hashtable(5)
                End If 'if
                Return Me._menus
            End Get
        End Property 'Menus


        ''' <summary>
        ''' Called only while Subclass holds the type lock. Handles that are no longer windows, or
        ''' that are already wrapped, are ignored.
        ''' </summary>
        Private Sub AddItem(ByVal contextMenu As UltraContextMenuManager, ByVal hwnd As IntPtr)
            If Not NativeWindowMethods.IsWindow(hwnd) Then
                Return
            End If 'if

            Dim popup As ContextMenuPopup = manager.FindItem(hwnd)
            If Not popup Is Nothing Then
                Return
            End If 'if

            ' Creating the wrapper subclasses the window at once, and it is then registered and
            ' hooked for destruction.
            popup = New ContextMenuPopup(contextMenu, hwnd)
            Me.Menus.Add(hwnd, popup)
            AddHandler popup.DestroyWindow, Me.DestroyWindowHandler
        End Sub 'AddItem


        ''' <summary>
        ''' Returns Nothing for an untracked handle rather than relying on the Hashtable indexer.
        ''' </summary>
        Private Function FindItem(ByVal hwnd As IntPtr) As ContextMenuPopup
            If Not (Me.Menus.ContainsKey(hwnd)) Then
                Return Nothing
            Else
                Return TryCast(Me.Menus(hwnd), ContextMenuPopup)
            End If 'if
        End Function 'FindItem


        ''' <summary>
        ''' Single shared manager, created on first use.
        ''' </summary>
        Private Shared manager As ContextMenuPopupManager = Nothing


        Private Shared Function GetManager() As ContextMenuPopupManager
            ' The check and the creation are not locked here; Subclass calls this method only
            ' while holding the type lock.
            If manager Is Nothing Then
                manager = New ContextMenuPopupManager()
            End If 'if
            Return manager
        End Function 'GetManager


        ''' <summary>
        ''' Entry point: wraps the popup window hwnd for contextMenu unless that window is already
        ''' wrapped.
        ''' </summary>
        Friend Shared Sub Subclass(ByVal contextMenu As UltraContextMenuManager, ByVal hwnd As IntPtr)
            SyncLock GetType(ContextMenuPopupManager)
                Dim manager As ContextMenuPopupManager = GetManager()

                manager.AddItem(contextMenu, hwnd)
            End SyncLock
        End Sub 'Subclass

    End Class 'ContextMenuPopupManager
End Namespace
