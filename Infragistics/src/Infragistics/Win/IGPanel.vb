Imports System
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms
Imports System.Drawing
Imports Microsoft.Win32
Imports System.Security
Imports System.Security.Permissions
Imports System.Runtime.InteropServices

Namespace Infragistics.Win
	''' <summary>
	''' EXPERIMENTAL: Overrides and exposes base class's AutoScroll property publicly. May be removed in the future.
	''' </summary>
	<ToolboxItem(False)> _
	Public Class IGPanel
		Inherits Panel

		''' <summary>
		''' AllPaintingInWmPaint, UserPaint and DoubleBuffer paint the background and content
		''' together into an off-screen buffer. ResizeRedraw repaints the whole area on every
		''' resize.
		''' </summary>
		Public Sub New()

			MyBase.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
			MyBase.SetStyle(ControlStyles.UserPaint, True)
			MyBase.SetStyle(ControlStyles.ResizeRedraw, True)
			MyBase.SetStyle(ControlStyles.DoubleBuffer, True)

		End Sub

#Region "AutoScroll"

		Private subClasser As Object = Nothing
		Private securityExceptionEncountered As Boolean = False

		Public Overrides Property AutoScroll() As Boolean
			Get
				Return MyBase.AutoScroll
			End Get
			Set(ByVal Value As Boolean)

				MyBase.AutoScroll = Value

				' Activate the subclasser if necessary
				Me.VerifyAutoScroll()

			End Set
		End Property

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			' The assert covers DeactivateSubClasser. A SecurityException leaves subClasser set,
			' and disposal still continues.
			If disposing AndAlso Not Me.subClasser Is Nothing Then
				Try
					Dim perm As New SecurityPermission(SecurityPermissionFlag.UnmanagedCode)
					perm.Assert()
					Me.DeactivateSubClasser()
					Me.subClasser = Nothing
					CodeAccessPermission.RevertAssert()
				Catch ex As SecurityException
					' ignore
				End Try

			End If

			MyBase.Dispose(disposing)
		End Sub

		Protected Overrides Sub OnCreateControl()
			MyBase.OnCreateControl()

			' Activate the subclasser if necessary
			Me.VerifyAutoScroll()
		End Sub

		Protected Overrides Sub OnHandleCreated(ByVal e As System.EventArgs)
			MyBase.OnHandleCreated(e)

			' Activate the subclasser if necessary
			Me.VerifyAutoScroll()
		End Sub

		Protected Overrides Sub OnVisibleChanged(ByVal e As System.EventArgs)
			MyBase.OnVisibleChanged(e)

			' Activate the subclasser if necessary
			Me.VerifyAutoScroll()
		End Sub

		''' <summary>
		''' Subclassing is wanted only at run time, while the panel is visible, has a handle and has
		''' AutoScroll on. Each of these changes is routed through VerifyAutoScroll.
		''' </summary>
		Protected Overridable ReadOnly Property CanScroll() As Boolean
			Get
				Dim localAS As Boolean = True

				Return Not Me.DesignMode _
				  AndAlso Not Me.IsDisposed _
				  AndAlso Not Me.Disposing _
				  AndAlso Me.Visible _
				  AndAlso DirectCast(Me, System.Windows.Forms.Control).IsHandleCreated _
				  AndAlso DirectCast(Me, System.Windows.Forms.ScrollableControl).AutoScroll = localAS
			End Get
		End Property

		Protected ReadOnly Property CanSubclass() As Boolean
			Get
				Return Not Me.securityExceptionEncountered
			End Get
		End Property

		Protected Sub VerifyAutoScroll()

			' easy case if we've already determined that we should not continue
			' with the subclassing
			If Me.securityExceptionEncountered = True Then
				Return
			End If

			' No reason to do any of this if we can't do the first thing
			Dim shouldScroll As Boolean = Me.CanScroll

			' There is nothing to activate and nothing to switch off.
			If Not shouldScroll AndAlso Me.subClasser Is Nothing Then
				Return
			End If

			' surround all of the potentially garbage-throwing code 
			' with a try-catch of SecurityException ...
			Try

				' Assert the permissions required for subclassing.
				'
				Dim ps As New PermissionSet(CType(Nothing, PermissionSet))
				ps.AddPermission(New SecurityPermission(SecurityPermissionFlag.UnmanagedCode))
				ps.AddPermission(New UIPermission(UIPermissionWindow.SafeTopLevelWindows))
				' Both permissions are asserted before the native handle is touched. A denial
				' lands in the catch below.
				ps.Assert()

				' An existing subclasser is only switched off, not released, so it can be switched
				' back on without assigning the handle again.
				If Not shouldScroll Then
					Me.DeactivateSubClasser()
				Else
					Me.ActivateSubClasser()
				End If

				' we do not want to rescind UIPermissions before now...
				CodeAccessPermission.RevertAssert()

				' to make sure that any needed perm changes take
				' if we need UIPermissions, we need this to be done
				' externally 
				CodeAccessPermission.RevertAssert()

			Catch ex As SecurityException
				' This is permanent: CanSubclass returns False from now on, and the panel scrolls
				' without the redraw wrapping.
				Me.securityExceptionEncountered = True

			End Try

		End Sub

		Private Sub ActivateSubClasser()

			If Me.subClasser Is Nothing Then
				' Created only once. AssignHandle needs a handle, and CanScroll has already
				' confirmed that one exists.
				Me.subClasser = New PanelSubClasser(Me)
			End If

			' Activate the subclasser
			Dim sc As PanelSubClasser = TryCast(Me.subClasser, PanelSubClasser)
			If Not sc.Handle.Equals(Me.Handle) Then
				If Not sc.Handle.Equals(IntPtr.Zero) Then
					sc.ReleaseHandle()
				End If
				sc.AssignHandle(Me.Handle)
			End If
			sc.Active = True

		End Sub

		Private Sub DeactivateSubClasser()

			' Deactivate the subclasser if we have one
			Dim sc As PanelSubClasser = TryCast(Me.subClasser, PanelSubClasser)
			If Not sc Is Nothing Then
				sc.Active = False
			End If

		End Sub

		''' <summary>
		''' A NativeWindow on the panel's handle. While active, it runs scroll and wheel messages
		''' with redrawing switched off, then repaints the window and its children once.
		''' </summary>
		<System.Runtime.InteropServices.ComVisibleAttribute(False)> _
		<SuppressUnmanagedCodeSecurity()> _
		Private Class PanelSubClasser
			Inherits NativeWindow

			Private owner As IGPanel
			Private _active As Boolean


			Friend Sub New(ByVal ownerPanel As IGPanel)

				' save for future reference
				Me.owner = ownerPanel

				' subclass this panel
				Me.AssignHandle(ownerPanel.Handle)

				' start the show
				Me._active = True
			End Sub

			Friend Property Active() As Boolean
				Get
					Return Me._active
				End Get
				Set(ByVal Value As Boolean)
					Me._active = Value
				End Set
			End Property

			Protected Overrides Sub WndProc(ByRef m As Message)

				If Me._active Then

					Select Case m.Msg
							' handle these notifications to keep the scrollbar
							' from messing with our child Ultra controls
							' (WM_HSCROLL, WM_VSCROLL, WM_MOUSEWHEEL)
						Case 276, 277, 522

							' Wheel messages are wrapped only while the window has a vertical or
							' horizontal scrollbar style. Otherwise they pass through unchanged.
							If m.Msg <> 522 OrElse (NativeWindowMethods.GetWindowStyle(m.HWnd) And (NativeWindowMethods.WindowStyle.WS_VSCROLL Or NativeWindowMethods.WindowStyle.WS_HSCROLL)) <> 0 Then
								' turn off redrawing (WM_SETREDRAW)
								NativeWindowMethods.SendMessageApi(m.HWnd, 11, NativeWindowMethods.[FALSE], IntPtr.Zero)

								' call the base wndproc
								MyBase.WndProc(m)

								' turn redrawing back on
								NativeWindowMethods.SendMessageApi(m.HWnd, 11, NativeWindowMethods.[TRUE], IntPtr.Zero)

								' invalidate, erase and update the frame and all
								' children of the window right away
								NativeWindowMethods.RedrawWindowApi(m.HWnd, IntPtr.Zero, IntPtr.Zero, 1415UI)

								Return
							End If

					End Select

				End If

				' Messages reach this point when the subclasser is inactive, when they are not one
				' of the three handled messages, or when a wheel message arrives with no
				' scrollbar.
				MyBase.WndProc(m)
			End Sub

		End Class

#End Region    ' AutoScroll

#Region "TransparentAndGradientSupport"

		Private paintingBackground As Boolean = False

		Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)

			' NOTE that if Application.DoEvents can be called within this
			' event (indirectly), we should consider using a timer to set
			' a flag so that the background is not drawn twice simultaneously

			If Me.paintingBackground Then
				Return
			End If

			If MyBase.GetStyle(ControlStyles.SupportsTransparentBackColor) Then

				' Opaque back colours take the normal path. Only partly or fully transparent
				' colours copy the parent's image first.
				If DirectCast(Me, System.Windows.Forms.Control).BackColor.A < 255 Then
					Me.paintingBackground = True

					' we need to transfer the parent's background
					' first, then paint this control atop this
					Dim windowPermission As New System.Security.Permissions.UIPermission(System.Security.Permissions.UIPermissionWindow.AllWindows)

					Try
						windowPermission.Assert()

						Me.PaintTransparentBackground(e.Graphics, e.ClipRectangle)

						Dim currentBackColor As Color = DirectCast(Me, System.Windows.Forms.Control).BackColor

						' With alpha 0 only the parent's image shows. Otherwise the back colour is
						' filled over it with its alpha kept.
						If currentBackColor.A > 0 Then
							' i suspect this is to avoid the dithering that
							' windows can do in some circumstances...
							Dim nearestColor As Color = e.Graphics.GetNearestColor(Utilities.GetNonSystemColor(currentBackColor))
							If currentBackColor.A < 255 Then
								' Preserve alpha channel
								nearestColor = Color.FromArgb(currentBackColor.A, nearestColor)
							End If
							Using fillBrush As Brush = Utilities.CreateSolidBrush(nearestColor)
								e.Graphics.FillRectangle(fillBrush, e.ClipRectangle)
							End Using
						End If

					Catch ex As SecurityException

						' Without the window permission the parent cannot be painted through, so
						' the system control colour is used instead.
						e.Graphics.FillRectangle(SystemBrushes.Control, e.ClipRectangle)
					End Try

					Me.paintingBackground = False

					Return
				End If
			End If

			MyBase.OnPaintBackground(e)
		End Sub
		''' <summary>
		''' Paints the parent's background and then its foreground under this control. Example: at
		''' Left=10, Top=20 with clip (0,0,50,30), the parent paints (10,20,50,30) while g is
		''' shifted by (-10,-20).
		''' </summary>
		Protected Sub PaintTransparentBackground(ByVal g As Graphics, ByVal clipRectangle As Rectangle)

			' make a copy of the graphics state.
			Dim transform As Drawing2D.Matrix = g.Transform

			' translate the clip rect to a graphics relative to the parent
			Dim rect As New Rectangle(clipRectangle.X + MyBase.Left, clipRectangle.Y + MyBase.Top, clipRectangle.Width, clipRectangle.Height)

			Dim e As New PaintEventArgs(g, rect)

			' translate the graphics object to the parent's 0,0, relative
			' to this control
			g.TranslateTransform(-MyBase.Left, -MyBase.Top, System.Drawing.Drawing2D.MatrixOrder.Append)

			' tell the parent to paint
			MyBase.InvokePaintBackground(MyBase.Parent, e)

			' restore the graphics state back to the way it "was"
			g.Transform = transform

			' translate the graphics object to the parent's 0,0, relative
			' to this control
			g.TranslateTransform(-MyBase.Left, -MyBase.Top, System.Drawing.Drawing2D.MatrixOrder.Append)

			' tell the parent to paint
			MyBase.InvokePaint(MyBase.Parent, e)

			' restore the graphics state back to the way it "was"
			g.Transform = transform
			' Graphics.Transform returns a copy, so the saved matrix is disposed once it has been
			' restored.
			transform.Dispose()
		End Sub

#End Region
	End Class

End Namespace
