' Keeps a stack holding a control and each of its ancestors, and listens to ParentChanged and
' Disposed on every control in it. Push walks upward from a control, so the root control sits at
' the bottom and the outermost ancestor is on top. Pop unhooks the handlers as it removes entries.
' When a link changes, the affected part of the stack is rebuilt and then ParentChainChanged is
' raised with the control that changed.
Imports System.Security
Imports System.Security.Permissions

Namespace Infragistics.Win.UltraWinDock

	Friend Class ControlParentManager

		Private parentChainChangedHandler As ControlEventHandler
		''' <summary>
		''' This is the initial capacity only; the stack grows as deeper chains are pushed.
		''' </summary>
		Private parentChain As New Stack(5)

		Friend Sub New(ByVal rootControl As Control)
			Push(rootControl)
		End Sub

		Friend Sub New()
		End Sub

		Friend Sub Clear()
			Pop(Nothing)
		End Sub

		Friend Sub Initialize(ByVal rootControl As Control)
			Clear()
			Push(rootControl)
		End Sub

		Private Sub OnParentChanged(ByVal sender As Object, ByVal e As EventArgs)
			Dim ctrl As Control = TryCast(sender, Control)
			' Removes everything above and including this control, then walks its ancestors again
			' starting from its new parent.
			Pop(ctrl)
			Push(ctrl)
			RaiseEvent ParentChainChanged(Me, New ControlEventArgs(ctrl))
		End Sub

		Private Sub OnParentDisposed(ByVal sender As Object, ByVal e As EventArgs)
			Dim ctrl As Control = TryCast(sender, Control)
			' Discards the disposed control and its ancestors, then takes the control just below
			' it off the stack and pushes it again so its current parent chain is walked anew; on
			' an empty stack Pop returns Nothing, which Push ignores.
			Pop(ctrl)
			Push(Pop())
			RaiseEvent ParentChainChanged(Me, New ControlEventArgs(ctrl))
		End Sub

		Private Sub Push(ByVal ctrl As Control)
			If ctrl Is Nothing Then
				Return
			End If

			' A SecurityException from the assert or from the walk is swallowed, which leaves
			' whatever part of the chain was already pushed.
			Dim permission As New UIPermission(UIPermissionWindow.AllWindows)
			Try
				permission.Assert()
				PushHelper(ctrl)
			Catch ex As SecurityException
			End Try
		End Sub

		Private Sub PushHelper(ByVal ctrl As Control)
			If ctrl Is Nothing Then
				Return
			End If

			AddHandler ctrl.ParentChanged, AddressOf OnParentChanged
			AddHandler ctrl.Disposed, AddressOf OnParentDisposed
			parentChain.Push(ctrl)

			Try
				Dim permission As New UIPermission(UIPermissionWindow.AllWindows)
				permission.Assert()
				' The recursion ends at the first control whose Parent is Nothing.
				PushHelper(ctrl.Parent)
			Catch ex As SecurityException
			End Try
		End Sub

		''' <summary>
		''' Pops from the top until the given control has been removed; with Nothing, or with a
		''' control that is not on the stack, the whole stack is emptied and every handler unhooked.
		''' </summary>
		Private Sub Pop(ByVal parent As Control)
			Dim ctrl As Control = Pop()
			While ctrl IsNot Nothing AndAlso ctrl IsNot parent
				ctrl = Pop()
			End While
		End Sub

		Private Function Pop() As Control
			If parentChain.Count = 0 Then
				Return Nothing
			End If

			Dim ctrl As Control = TryCast(parentChain.Pop(), Control)
			RemoveHandler ctrl.ParentChanged, AddressOf OnParentChanged
			RemoveHandler ctrl.Disposed, AddressOf OnParentDisposed
			Return ctrl
		End Function

		Friend Custom Event ParentChainChanged As ControlEventHandler
			AddHandler(ByVal value As ControlEventHandler)
				SyncLock Me
					' Subscriptions are combined under a lock on this instance; raising the event
					' invokes the combined delegate only when one exists.
					parentChainChangedHandler = DirectCast([Delegate].Combine(parentChainChangedHandler, value), ControlEventHandler)
				End SyncLock
			End AddHandler
			RemoveHandler(ByVal value As ControlEventHandler)
				SyncLock Me
					parentChainChangedHandler = DirectCast([Delegate].Remove(parentChainChangedHandler, value), ControlEventHandler)
				End SyncLock
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As ControlEventArgs)
				If parentChainChangedHandler IsNot Nothing Then
					parentChainChangedHandler.Invoke(sender, e)
				End If
			End RaiseEvent
		End Event

	End Class

End Namespace
