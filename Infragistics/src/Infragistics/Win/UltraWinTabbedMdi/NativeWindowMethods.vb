Imports System
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices
Imports System.Drawing
Imports System.Security
Imports System.Security.Permissions
Imports System.Windows.Forms
Imports Infragistics.Shared


Namespace Infragistics.Win.UltraWinTabbedMdi

	''' <summary>
	''' Win32 helpers for reversible drag frames, redraw suppression and border style changes. Each
	''' entry point asserts unmanaged code permission. On SecurityException, frame drawing falls
	''' back to ControlPaint and the other calls return without acting.
	''' </summary>
	<SuppressUnmanagedCodeSecurity(), ComVisible(False)> Friend Class NativeWindowMethods

		#Region "AllMembers"
		Private Sub New()
		End Sub 
		''' <summary>
		''' Field order follows the native MDINEXTMENU layout, so the fields must not be reordered.
		''' </summary>
		Friend Structure MDINEXTMENU
			Public hmenuIn As IntPtr
			Public hmenuNext As IntPtr
			Public hwndNext As IntPtr
		End Structure 

		Friend Structure NCCALCSIZE_PARAMS
			Friend rectProposed As RECT
			Friend rectBeforeMove As RECT
			Friend rectClientBeforeMove As RECT
			Friend lpPos As WINDOWPOS
		End Structure 

		''' <summary>
		''' SWP_DRAWFRAME shares its value with SWP_FRAMECHANGED, and SWP_NOREPOSITION shares its
		''' value with SWP_NOOWNERZORDER. They are aliases, not distinct flags.
		''' </summary>
		<Flags()> _
		Private Enum SetWindowPosEnum
			SWP_NOSIZE = 1
			SWP_NOMOVE = 2
			SWP_NOZORDER = 4
			SWP_NOREDRAW = 8
			SWP_NOACTIVATE = 16
			SWP_FRAMECHANGED = 32
			SWP_SHOWWINDOW = 64
			SWP_HIDEWINDOW = 128
			SWP_NOCOPYBITS = 256
			SWP_NOOWNERZORDER = 512
			SWP_NOSENDCHANGING = 1024
			SWP_DRAWFRAME = 32
			SWP_NOREPOSITION = 512
			SWP_DEFERERASE = 8192
			SWP_ASYNCWINDOWPOS = 16384
		End Enum 

		''' <summary>
		''' Field order follows the native WINDOWPOS layout; flags carries SWP_ bits.
		''' </summary>
		Friend Structure WINDOWPOS
			Friend hwnd As IntPtr
			Friend hWndInsertAfter As IntPtr
			Friend x As Integer
			Friend y As Integer
			Friend cx As Integer
			Friend cy As Integer
			Friend flags As UInteger
		End Structure 
		#End Region

#Region "Native APIs"
		
		Private Declare Function PatBlt Lib "gdi32.dll" (ByVal hdc As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal rop As Integer) As Integer
		Private Declare Function GetDC Lib "user32.dll" (ByVal hwnd As IntPtr) As IntPtr
		Friend Declare Function ReleaseDC Lib "user32.dll" (ByVal hwnd As IntPtr, ByVal hdc As IntPtr) As Integer

		Private Declare Auto Function CreateBitmap Lib "gdi32" (ByVal width As Integer, ByVal height As Integer, ByVal nPlanes As Integer, ByVal bitCount As Integer, ByVal lpBits() As Short) As IntPtr
		Private Declare Auto Function CreatePatternBrush Lib "gdi32" (ByVal hBitmap As IntPtr) As IntPtr
		Private Declare Auto Function DeleteObject Lib "gdi32" (ByVal hObject As IntPtr) As Integer
		Private Declare Auto Function SelectObject Lib "gdi32" (ByVal hdc As IntPtr, ByVal hObject As IntPtr) As IntPtr

		' GDI Raster Operations
		Private Const PATINVERT As Integer = &H5A0049

		''' <summary>
		''' Created on first use, kept for the process lifetime and deleted in OnApplicationExit.
		''' </summary>
		Private Shared patternBrushHandle As IntPtr = IntPtr.Zero
		Private Shared ReadOnly Property PatternBrush() As IntPtr
			Get
				If patternBrushHandle = IntPtr.Zero Then
					' The exit handler is attached only when the brush is created, so it is
					' registered once per created brush.
					AddHandler Application.ApplicationExit, AddressOf OnApplicationExit

					' Create a bitmap that represents the hatch pattern
					Dim hBitmap As IntPtr = CreateBitmap(8, 8, 1, 1, New Short() {&H55, &HAA, &H55, &HAA, &H55, &HAA, &H55, &HAA})
					patternBrushHandle = CreatePatternBrush(hBitmap)
					DeleteObject(hBitmap)
				End If
				Return patternBrushHandle
			End Get
		End Property

		''' <summary>
		''' Draws a reversible hatch rect around the rect parameter.  The rect is drawn based on the current width of a frame border.
		''' Passing the same rect a second time erases the original rect.
		''' </summary>
		''' <param name="rect">The window rect in screen coordinates.</param>
		Friend Shared Sub DrawReversibleFrame(ByVal rect As Rectangle)
			DrawReversibleFrame(rect, Rectangle.Empty)

			Return
		End Sub

		''' <summary>
		''' Draws a reversible hatch rect around the rect parameter, and erases the hatch around the previousRect parameter, if a previousRect is specified.
		''' The rect is drawn based on the current width of a frame border.
		''' </summary>
		''' <param name="rect">The window rect in screen coordinates.</param>
		''' <param name="previousRect">If the previousRect is empty, then the previousRect is not erased.  Otherwise, the previousRect is erased.</param>
		Friend Shared Sub DrawReversibleFrame(ByVal rect As Rectangle, ByVal previousRect As Rectangle)
			Dim borderSize As Integer = SystemInformation.FrameBorderSize.Width
			DrawReversibleFrame(rect, borderSize, previousRect)

			Return
		End Sub

		''' <summary>
		''' Draws a reversible hatch rect around the rect parameter, and erases the hatch around the previousRect parameter, if a previousRect is specified.
		''' </summary>
		''' <param name="rect">The window rect in screen coordinates.</param>
		''' <param name="width">The width of the frame.</param>
		''' <param name="previousRect">If the previousRect is empty or has the same bounds as the rect, then the previousRect is not erased.  Otherwise, the previousRect is erased.</param>
		Friend Shared Sub DrawReversibleFrame(ByVal rect As Rectangle, ByVal width As Integer, ByVal previousRect As Rectangle)
			' Don't draw anything if no width
			If width = 0 OrElse rect = previousRect Then
				' Equal previous and current rects would be inverted twice and cancel out.
				' Skipping both leaves the frame already on screen in place.
				Return
			End If

			Try
				Dim ua As New SecurityPermission(SecurityPermissionFlag.UnmanagedCode)
				' The assert lets the Win32 drawing run when callers lack unmanaged code
				' permission. If it fails, the catch below inverts the same strips with
				' ControlPaint instead.
				ua.Assert()

				' Erasing relies on inversion: drawing the previous frame again restores the
				' pixels under it.
				If Not previousRect.IsEmpty Then
					DrawReversibleFrameAPI(previousRect, width)
				End If

				If Not rect.IsEmpty Then
					DrawReversibleFrameAPI(rect, width)

				End If
			Catch ex As SecurityException
				' Don't have permission to call OS APIs - try using GDI+
				If Not previousRect.IsEmpty Then
					' GetRects gives the same non-overlapping strips here, so the fallback inverts
					' the same areas the API path would.
					Dim rects As Rectangle() = GetRects(previousRect, width)
					For Each r As Rectangle In rects
						' the reversible rect has an inverted image - so calling it twice will undraw it
						ControlPaint.FillReversibleRectangle(r, SystemColors.Control)

					Next
				End If
				If Not rect.IsEmpty Then
					Dim rects As Rectangle() = GetRects(rect, width)
					For Each r As Rectangle In rects
						ControlPaint.FillReversibleRectangle(r, SystemColors.Control)

					Next
				End If
			End Try
		End Sub

		''' <summary>
		''' Fills a reversible hatch rect around the rect parameter.  The rect is drawn based on the larger of the Width or Height values of the rect.
		''' Passing the same rect a second time erases the original rect.
		''' </summary>
		''' <param name="rect">The rect to fill using an invert reversible build operation.</param>
		Friend Shared Sub FillReversibleFrame(ByVal rect As Rectangle)
			' Using the larger side as the frame width makes GetRects return the whole rect as one
			' piece, so the area is filled solid. Example: 30x10 gives width 30, and 30 <= 60. A
			' 0x0 rect gives width 0 and draws nothing.
			Dim width As Integer = Math.Max(rect.Width, rect.Height)
			DrawReversibleFrame(rect, width, Rectangle.Empty)

			Return
		End Sub

		''' <summary>
		''' Makes SetRedraw happen correctly, by asserting unmanaged code and sending the WM_SETREDRAW.
		''' If newValue is true and redraw is true, then the RedrawWindow is called with RDW_ALLCHILDREN | RDW_FRAME | RDW_INVALIDATE | RDW_ERASE | RDW_ERASENOW | RDW_INTERNALPAINT to try to get the non-client area to draw.
		''' </summary>
		''' <param name="control">The control on which to call SetRedraw</param>
		''' <param name="newValue">The new SetRedraw value</param>
		''' <param name="redraw">Whether to call RedrawWindow or not.</param>
		Friend Shared Sub SetRedraw(ByVal control As Control, ByVal newValue As Boolean, ByVal redraw As Boolean)
			If Nothing Is control Then
				Return
			End If

			Try
				Dim ua As New SecurityPermission(SecurityPermissionFlag.UnmanagedCode)
				ua.Assert()

				' Reading Handle creates the window if it does not exist yet.
				Dim handle As IntPtr = control.Handle

				' wParam 1 resumes painting, 0 suspends it.
				NativeWindowMethods.SendMessageApi(handle, WM_SETREDRAW, If(newValue, New IntPtr(1), IntPtr.Zero), IntPtr.Zero)

				' Re-enabling redraw does not repaint by itself. RDW_FRAME and RDW_ALLCHILDREN
				' also repaint the non-client area and the child windows.
				If newValue AndAlso redraw Then

					NativeWindowMethods.RedrawWindowApi(handle, IntPtr.Zero, IntPtr.Zero, CUInt(RDW_ALLCHILDREN Or RDW_FRAME Or RDW_INVALIDATE Or RDW_ERASENOW Or RDW_ERASE Or RDW_INTERNALPAINT))

				End If
			Catch ex As SecurityException
				' Without permission the redraw state is left unchanged.
				Return
			End Try
		End Sub

		''' <summary>
		''' Makes UpdateClientAreaBorder happen correctly, by asserting unmanaged code and calling SetWindowPos( handle, IntPtr.Zero, 0,0,0,0, SWP_NOSIZE or SWP_NOMOVE or SWP_NOACTIVATE )
		''' </summary>
		''' <param name="hwnd">The hwnd on which to call the border update</param>
		''' <param name="borderStyle">The new BorderStyle for the hwnd</param>
		Friend Shared Sub UpdateBorderStyle(ByVal hwnd As IntPtr, ByVal borderStyle As BorderStyle)
			' A window with no handle has no styles to change.
			If hwnd = IntPtr.Zero Then
				Return
			End If

			Try
				Dim ua As New SecurityPermission(SecurityPermissionFlag.UnmanagedCode)
				ua.Assert()

				UpdateBorderStyleAPI(hwnd, borderStyle)
			Catch ex As SecurityException
				' unable to assert permission.  we'll punt on the update then.
				Return
			End Try
		End Sub

		Private Declare Auto Function RedrawWindow Lib "user32" (ByVal hWnd As IntPtr, ByVal rectUpdate As IntPtr, ByVal hrgnUpdate As IntPtr, ByVal flags As UInteger) As Boolean
		<DllImport("user32")> _
		Friend Shared Function GetWindowDC(ByVal hwnd As IntPtr) As IntPtr
		End Function
		Friend Declare Function GetWindowRect Lib "user32.dll" (ByVal hwnd As IntPtr, ByRef lpRect As RECT) As Integer
		Friend Declare Function GetDCEx Lib "user32.dll" (ByVal hwnd As IntPtr, ByVal hrgnclip As IntPtr, ByVal fdwOptions As Integer) As IntPtr
		Friend Declare Auto Function GetSystemMenu Lib "user32" (ByVal hWnd As IntPtr, ByVal revert As Boolean) As IntPtr

		Private Shared Sub OnApplicationExit(ByVal sender As Object, ByVal e As EventArgs)
			If Not patternBrushHandle = IntPtr.Zero Then
				DeleteObject(patternBrushHandle)
			End If

			Return
		End Sub
#End Region 

#Region "DrawReversibleFrame Implementation"
		
		''' <summary>
		''' Win32 RECT: right and bottom are edges, not sizes, so Rect converts them to width and
		''' height.
		''' </summary>
		Friend Structure RECT
			Dim left As Integer
			Dim top As Integer
			Dim right As Integer
			Dim bottom As Integer

			Public Sub New(ByVal left As Integer, ByVal top As Integer, ByVal right As Integer, ByVal bottom As Integer)
				Me.left = left
				Me.top = top
				Me.right = right
				Me.bottom = bottom

				Return
			End Sub

			Public ReadOnly Property Rect() As Rectangle
				Get
					Return New Rectangle(left, top, right - left, bottom - top)
				End Get
			End Property

			''' <summary>
			''' Example: FromXYWH(10, 20, 30, 40) gives left 10, top 20, right 40, bottom 60.
			''' </summary>
			Public Shared Function FromXYWH(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer) As RECT
				Return New RECT(x, y, x + width, y + height)
			End Function

			Public Shared Function FromRectangle(ByVal rect As Rectangle) As RECT
				Return New RECT(rect.Left, rect.Top, rect.Right, rect.Bottom)
			End Function
		End Structure

		''' <summary>
		''' Splits the frame into four strips that do not overlap, because a pixel inverted twice
		''' would show as a gap at the corners.
		''' </summary>
		Private Shared Function GetRects(ByVal rect As Rectangle, ByVal width As Integer) As Rectangle()
			' A rect no more than twice the width on either side has no hollow middle, so it is
			' returned whole.
			If rect.Width <= (width * 2) OrElse rect.Height <= (width * 2) Then
				Return New Rectangle() { rect }
			End If

			' Example: rect (0,0,100,50) with width 4 gives top (0,0,100,4), right (96,4,4,42),
			' bottom (0,46,100,4) and left (0,4,4,42). Top and bottom span the full width; the
			' sides fit between them.
			Return New Rectangle() {New Rectangle(rect.X, rect.Y, rect.Width, width), _
					New Rectangle(rect.Right - width, rect.Y + width, width, rect.Height - (width * 2)), _
					New Rectangle(rect.X, rect.Bottom - width, rect.Width, width), _
					New Rectangle(rect.X, rect.Y + width, width, rect.Height - (width * 2))}

		End Function

		Private Shared Function DrawReversibleFrameAPI(ByVal rects As Rectangle()) As Boolean
			If rects Is Nothing Then
				Return False
			End If

			Dim handle As IntPtr = IntPtr.Zero
			Dim oldBrush AS IntPtr = IntPtr.Zero

			' A zero window handle makes GetDC return the device context of the whole screen,
			' which is why the rects are in screen coordinates.
			Dim g As IntPtr = GetDC(handle)

			If g = IntPtr.Zero Then
				' This propagates to the caller; DrawReversibleFrame catches only
				' SecurityException.
				Throw New ArgumentOutOfRangeException()
			End If

			Try
				oldBrush = SelectObject(g, PatternBrush)

				For Each rect As Rectangle In rects
					PatBlt(g, rect.X, rect.Y, rect.Width, rect.Height, PATINVERT)
				Next
			Catch e As Exception
				' Out-of-memory is rethrown; any other failure is reported as False.
				If TypeOf e Is OutOfMemoryException Then
					Throw 
				End If

				Return False
			Finally
				' The original brush is selected back before the DC is released, on success or
				' failure.
				SelectObject(g, oldBrush)
				ReleaseDC(handle, g)
			End Try

			Return True
		End Function

		Private Shared Sub DrawReversibleFrameAPI(ByVal rect As Rectangle, ByVal width As Integer)
			Dim rects As Rectangle() = GetRects(rect, width)

			DrawReversibleFrameAPI(rects)
			
			Return
		End Sub
#End Region 

#Region "SetRedraw / UpdateBorderStyle Implementation"
		Private Const WM_SETREDRAW As Integer = &HB
		Friend Const RDW_INVALIDATE As Integer = &H1
		Friend Const RDW_INTERNALPAINT As Integer = &H2
		Friend Const RDW_ERASE As Integer = &H4

		Friend Const RDW_VALIDATE As Integer = &H8
		Friend Const RDW_NOINTERNALPAINT As Integer = &H10
		Friend Const RDW_NOERASE As Integer = &H20

		Friend Const RDW_NOCHILDREN As Integer = &H40
		Friend Const RDW_ALLCHILDREN As Integer = &H80

		Friend Const RDW_UPDATENOW As Integer = &H100
		Friend Const RDW_ERASENOW As Integer = &H200

		Friend Const RDW_FRAME As Integer = &H400
		Friend Const RDW_NOFRAME As Integer = &H800

		Friend Const WmKeyFirst As Integer = &H100
		Friend Const WmKeyLast As Integer = &H108

		Friend Const WmKeyDown As Integer = &H100
		Friend Const VkEscape As Integer = &H1B

		Private Const WS_BORDER As Integer = &H800000

		Private Const WS_EX_CLIENTEDGE As Integer = &H200

		Private Const GWL_STYLE As Integer = -16
		Private Const GWL_EXSTYLE As Integer = -20

		Friend Const DCX_WINDOW As Integer = &H1
		Friend Const DCX_INTERSECTRGN As Integer = &H80

		Private Declare Auto Function SendMessage Lib "user32" (ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wparam As IntPtr, ByVal lparam As IntPtr) As Integer

		Private Shared Function SendMessageApi(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wparam As IntPtr, ByVal lparam As IntPtr) As Integer
			Return SendMessage(hWnd, msg, wparam, lparam)
		End Function

		Friend Shared Function RedrawWindowApi(ByVal hWnd As IntPtr, ByVal rectUpdate As IntPtr, ByVal hrgnUpdate As IntPtr, ByVal flags As UInteger) As Boolean
			' user32's RedrawWindow is not to be had here: the window's control repaints itself and its children.
			Dim control As Control = Control.FromHandle(hWnd)
			If control Is Nothing Then Return False
			control.Invalidate(True)
			control.Update()
			Return True
		End Function

		<DllImport("user32.dll")> _
		Private Shared Function SetWindowLong(ByVal hwnd As IntPtr, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
		End Function

		<DllImport("user32.dll")> _
		Private Shared Function GetWindowLong(ByVal hwnd As IntPtr, ByVal nIndex As Integer) As Integer
		End Function

		''' <summary>
		''' Only the WS_BORDER and WS_EX_CLIENTEDGE bits change; all other style bits are kept.
		''' Values other than the three listed leave both styles untouched.
		''' </summary>
		Private Shared Sub AdjustStylesForBorder(ByRef currentStyle As Integer, ByRef currentExStyle As Integer, ByVal borderStyle As BorderStyle)
			Select Case borderStyle
				Case BorderStyle.None
					currentExStyle = currentExStyle And Not WS_EX_CLIENTEDGE
					currentStyle = currentStyle And Not WS_BORDER
					Exit Select
				Case BorderStyle.FixedSingle
					currentExStyle = currentExStyle And Not WS_EX_CLIENTEDGE
					currentStyle = currentStyle Or WS_BORDER
					Exit Select
				Case BorderStyle.Fixed3D
					currentExStyle = currentExStyle Or WS_EX_CLIENTEDGE
					currentStyle = currentStyle And Not WS_BORDER
					Exit Select
				Case Else
					Exit Select
			End Select

			Return
		End Sub

		Private Shared Sub UpdateBorderStyleAPI(ByVal handle As IntPtr, ByVal borderStyle As BorderStyle)
			Dim oldStyle As Integer = GetWindowLong(handle, GWL_STYLE)
			Dim oldExStyle As Integer = GetWindowLong(handle, GWL_EXSTYLE)
			Dim newStyle As Integer = oldStyle
			Dim newExStyle As Integer = oldExStyle

			AdjustStylesForBorder(newStyle, newExStyle, borderStyle)

			' Each style is written only when it differs from the current value.
			If oldStyle <> newStyle Then
				SetWindowLong(handle, GWL_STYLE, newStyle)
			End If

			If oldExStyle <> newExStyle Then
				SetWindowLong(handle, GWL_EXSTYLE, newExStyle)
			End If

			' SWP_FRAMECHANGED makes Windows recalculate and redraw the non-client frame so the
			' new border shows. NOMOVE, NOSIZE and NOZORDER make the zero position and size
			' arguments ignored. This runs even when no style changed.
			SetWindowPos(handle, IntPtr.Zero, 0, 0, 0, 0, SetWindowPosEnum.SWP_FRAMECHANGED Or SetWindowPosEnum.SWP_NOACTIVATE Or SetWindowPosEnum.SWP_NOMOVE Or SetWindowPosEnum.SWP_NOOWNERZORDER Or SetWindowPosEnum.SWP_NOSIZE Or SetWindowPosEnum.SWP_NOZORDER)

			Return
		End Sub
		<DllImport("user32", CharSet:=CharSet.Auto, ExactSpelling:=true)> _
		Private Shared Function SetWindowPos(ByVal hWnd As IntPtr, ByVal hWndInsertAfter As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal flags As SetWindowPosEnum) As Boolean
		End Function

#End Region 
	End Class 
End Namespace
