' Designer for a control layout manager component. When the component is first dropped, it may
' show a dialog to pick the container control, unless a per-user registry flag suppresses it.
' Initialize subscribes to component removal and Dispose unsubscribes. Whenever the container or
' the manager itself is removed, or the designer is disposed, ContainerControl is cleared.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Security.Permissions
Imports System.Windows.Forms.Design
Imports Microsoft.Win32

Namespace Infragistics.Win.Misc.Design

	''' <summary>
	''' Designer for the control layout managers.
	''' </summary>
	Public Class ControlLayoutManagerDesigner
		Inherits Infragistics.Shared.UltraComponentDesigner

		''' <summary>
		''' Determines whether the resolve control container dialog is suppressed when a layout manager is dropped on a form.
		''' </summary>
		Friend Shared Property SuppresControlContainerResolveDialog() As Boolean
			Get
				Dim suppress As Boolean = False
				Try
					Dim permission As RegistryPermission = New RegistryPermission(RegistryPermissionAccess.AllAccess, Registry.CurrentUser.Name)
					permission.Assert()
					' CreateSubKey creates the key when it is missing, so a later OpenSubKey in
					' the setter can find it.
					Using key As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Infragistics\Misc")
						If key IsNot Nothing Then
							' A missing value reads as False. Any registry or permission failure
							' is swallowed by the empty Catch, so the getter then returns False.
							suppress = Convert.ToBoolean(key.GetValue("SuppressContainerControlResolutionDialog", False))
						End If
					End Using
				Catch
				End Try
				Return suppress
			End Get
			Set(ByVal value As Boolean)
				Try
					Dim permission As RegistryPermission = New RegistryPermission(RegistryPermissionAccess.AllAccess, Registry.CurrentUser.Name)
					permission.Assert()
					' Opened writable. If the key does not exist, nothing is stored and no error
					' is raised.
					Using key As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Infragistics\Misc", True)
						If key IsNot Nothing Then
							key.SetValue("SuppressContainerControlResolutionDialog", value)
						End If
					End Using
				Catch
				End Try
			End Set
		End Property

		''' <summary>
		''' Shows the specified form as a dialog, using the UI service when it is available.
		''' </summary>
		Private Function ShowDialog(ByVal form As Form) As DialogResult
			' IUIService parents the dialog to the design environment. Without that service, the
			' code falls back to a plain modal ShowDialog.
			Dim uiService As IUIService = TryCast(GetService(GetType(IUIService)), IUIService)
			If uiService IsNot Nothing Then
				Return uiService.ShowDialog(form)
			End If
			Return form.ShowDialog()
		End Function

		Private Sub HookComponentChangeService()
			Dim changeService As IComponentChangeService = TryCast(GetService(GetType(IComponentChangeService)), IComponentChangeService)
			If changeService IsNot Nothing Then
				AddHandler changeService.ComponentRemoving, New ComponentEventHandler(AddressOf OnComponentRemoving)
			End If
		End Sub

		Private Sub UnhookComponentChangeService()
			Dim changeService As IComponentChangeService = TryCast(GetService(GetType(IComponentChangeService)), IComponentChangeService)
			If changeService IsNot Nothing Then
				' A new delegate over the same method and instance equals the one added in
				' HookComponentChangeService, so this removes it.
				RemoveHandler changeService.ComponentRemoving, New ComponentEventHandler(AddressOf OnComponentRemoving)
			End If
		End Sub

		Private Sub OnComponentRemoving(ByVal sender As Object, ByVal e As ComponentEventArgs)
			Dim layoutManager As ControlLayoutManagerBase = TryCast(MyBase.Component, ControlLayoutManagerBase)
			If layoutManager.ContainerControl Is e.Component Then
				' Setting the value through the property descriptor raises component change
				' notifications. The designer then records the reset, unlike the direct assignment
				' below, which is only the fallback.
				Dim properties As PropertyDescriptorCollection = TypeDescriptor.GetProperties(layoutManager)
				Dim containerProperty As PropertyDescriptor = If(properties Is Nothing, Nothing, properties("ContainerControl"))
				If containerProperty IsNot Nothing Then
					containerProperty.SetValue(layoutManager, Nothing)
					Return
				End If
				layoutManager.ContainerControl = Nothing
				Return
			End If
			' The manager itself is being removed, so it drops its reference to the container.
			If layoutManager Is e.Component Then
				layoutManager.ContainerControl = Nothing
			End If
		End Sub

		Public Overrides Sub Initialize(ByVal component As IComponent)
			MyBase.Initialize(component)
			HookComponentChangeService()
		End Sub

		Public Overrides Sub OnSetComponentDefaults()
			If Not SuppresControlContainerResolveDialog Then
				' True shows the "don't show again" check box, so the OK handler can update the
				' registry flag.
				Dim dialog As ResolveControlContainerDialog = New ResolveControlContainerDialog(TryCast(MyBase.Component, ControlLayoutManagerBase), True)
				If ShowDialog(dialog) = DialogResult.OK Then
					DirectCast(MyBase.Component, ControlLayoutManagerBase).ContainerControl = dialog.ContainerControl
				End If
				' The dialog is disposed on both OK and Cancel.
				dialog.Dispose()
			End If
			MyBase.OnSetComponentDefaults()
		End Sub

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				UnhookComponentChangeService()
				Dim layoutManager As ControlLayoutManagerBase = TryCast(MyBase.Component, ControlLayoutManagerBase)
				If layoutManager IsNot Nothing Then
					layoutManager.ContainerControl = Nothing
				End If
			End If
			MyBase.Dispose(disposing)
		End Sub

		Public Overrides Sub InitializeNonDefault()
			MyBase.InitializeNonDefault()
			' Runs after base initialization so the manager rebuilds its control list.
			DirectCast(MyBase.Component, ControlLayoutManagerBase).InternalReloadControlList()
		End Sub

		Public Sub New()
		End Sub

	End Class

End Namespace
