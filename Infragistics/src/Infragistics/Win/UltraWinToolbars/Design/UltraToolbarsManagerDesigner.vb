#Region "Namespaces"

Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Data
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Drawing.Design
Imports System.Windows.Forms.Design
Imports System.Windows.Forms.Design.Behavior
Imports System.Security
Imports System.Security.Permissions

Imports Infragistics.Shared
Imports Infragistics.Win

#End Region ' Namespaces

Namespace Infragistics.Win.UltraWinToolbars.Design

#Region "UltraToolbarsManagerDesigner Designer"

	''' <summary>
	''' Design-time designer for UltraToolbarsManager. It keeps verb state, in-place customize mode
	''' and floating-window visibility in step with selection, the active designer, IDE activation
	''' and open dialogs.
	''' </summary>
	Public Class UltraToolbarsManagerDesigner
		Inherits Infragistics.Win.Design.UltraComponentManagerDesigner

#Region "Member Variables"

		' Initialization flags
		Friend Const IsCustomizeModeEnabledByDefault As Boolean = True
		Private Const IsIdeActivationRequired As Boolean = True

		' Set once the verbs have been added to the collection.
		Private verbsAdded As Boolean = False

		' Verbs for our Designer
		Private verbCustomize As DesignerVerb = Nothing
		Private verbImportMainMenu As DesignerVerb = Nothing
		Private verbHideToolbars As DesignerVerb = Nothing
		Private verbGenerateToolClickCode As DesignerVerb = Nothing
		Private verbImportToolbarControls As DesignerVerb = Nothing
		Private verbLoadSaveConfiguration As DesignerVerb = Nothing

		' We should use a member variable to cache the last toolsmanager used
		' to attach to the property changed event.
		'
		Private previousToolbarsManager As UltraToolbarsManager = Nothing

		Private verbDesignToolbars As DesignerVerb = Nothing
		Private verbImportTools As DesignerVerb = Nothing

		' Keep a reference to what we create so we can dispose of it later.
		'
		Private inPlaceCustomizerInstance As InPlaceCustomizer = Nothing

		Private ideHwnd As IntPtr = IntPtr.Zero
		Private designerDialogDisplayed As Boolean = False

		Private isDisposed As Boolean = False

		' We need to track whether our ide is active.
		'
		Private isIdeActive As Boolean = True

#End Region ' Member Variables

		' 
		' Methods to return Designer Verbs
		'
		#Region "Verbs"
		Public Overrides ReadOnly Property Verbs() As System.ComponentModel.Design.DesignerVerbCollection
			Get
				Dim _verbs As System.ComponentModel.Design.DesignerVerbCollection = MyBase.Verbs

				' Initialize the verbs once
				If Not Me.verbsAdded AndAlso Not _verbs Is Nothing Then

					' Add verbs only for the UltraToolbarsManager component
					'
					If TypeOf Me.Component Is UltraToolbarsManager Then

						Me.verbCustomize = New DesignerVerb(SR.GetString("DesigntimeVerbCustomize"), AddressOf Me.Customize)
						_verbs.Add(Me.verbCustomize)

						Me.verbImportMainMenu = New DesignerVerb(SR.GetString("DesigntimeVerbImportMainMenu"), AddressOf Me.ImportMainMenu)
						_verbs.Add(Me.verbImportMainMenu)

						Me.verbImportToolbarControls = New DesignerVerb(SR.GetString("DesigntimeVerbImportToolbarControls"), AddressOf Me.ImportToolbarControls)
						_verbs.Add(Me.verbImportToolbarControls)

						Me.verbHideToolbars = New DesignerVerb(SR.GetString("DesigntimeVerbHideToolbars"), AddressOf Me.HideToolbars)
						_verbs.Add(Me.verbHideToolbars)

						Me.verbLoadSaveConfiguration = New DesignerVerb(SR.GetString("DesigntimeVerbLoadSaveConfiguration"), AddressOf Me.LoadSaveConfiguration)
						_verbs.Add(Me.verbLoadSaveConfiguration)

						Me.verbGenerateToolClickCode = New DesignerVerb(SR.GetString("DesigntimeVerbGenerateToolClickCode"), AddressOf Me.GenerateToolClickCode)
						_verbs.Add(Me.verbGenerateToolClickCode)


						Me.verbDesignToolbars = New DesignerVerb(SR.GetString("DesigntimeVerbDesignInPlace"), AddressOf Me.OnDesignToolbars)
						' The checked state mirrors bit 1 of DesignerFlags.
						Me.verbDesignToolbars.Checked = Me.IsInPlaceEditModeEnabled
						_verbs.Add(Me.verbDesignToolbars)

						' There is an item for importing tools and toolbars because the
						' ultratoolbarsmanager can save tools and can also generate code.
						'
						Me.verbImportTools = New DesignerVerb(SR.GetString("DesigntimeVerbImportToolsAndToolbars"), AddressOf Me.OnImportToolsAndToolbars)
						_verbs.Add(Me.verbImportTools)
					End If

					' This is set even when the component is not an UltraToolbarsManager. In that
					' case the verb fields stay Nothing and SetVerbsEnabledStatus returns early.
					Me.verbsAdded = True
				End If

				' enable/disable the appropriate verbs
				Me.SetVerbsEnabledStatus(TryCast(Me.Component, UltraToolbarsManager))

				Return _verbs
			End Get
		End Property

		#End Region ' Verbs

#Region "AssociatedComponents Property"

		Public Overrides ReadOnly Property AssociatedComponents() As System.Collections.ICollection
			Get
				' Return a collection that represents the dock areas
				'
				Dim manager As UltraToolbarsManager = CType(Me.Component, UltraToolbarsManager)

				If Not manager Is Nothing Then
					Dim dockAreas As UltraToolbarsDockArea() = manager.GetDockAreas()
					If Not dockAreas Is Nothing Then
						' Only the first entry is checked. The dock areas are returned when it is
						' set; otherwise the base components are used.
						If Not dockAreas(0) Is Nothing Then
							Return dockAreas
						End If
					End If
				End If

				Return MyBase.AssociatedComponents
			End Get
		End Property

#End Region ' AssociatedComponents Property

#Region "Customize Method"
		Private Sub Customize(ByVal sender As Object, ByVal e As EventArgs)
			Try
				' The in-place customizer is exited before the customize dialog opens, so the two
				' are not active at the same time.
				If CType(Me.Component, UltraToolbarsManager).Customizing Then
					Me.InPlaceCustomizer.ExitCustomizeMode()
				End If

				CType(Me.Component, UltraToolbarsManager).Customize()

				' After the custom dialog is closed, double-check to make sure the
				' manager's in design mode.
				Me.VerifyDesignModeState()
			Catch
			End Try
		End Sub
#End Region ' Customize Method

#Region "Dispose Method"
		Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				' Clean up any resources being used.
				' The designer hosts the design timecomponent and is its parent.Therefore,
				' the designer's Dispose() method is called whenever the component is
				' disposed from the parent form's Dispose() method

				Me.isDisposed = True

				' isDisposed is already True here, so this call can only exit customize mode,
				' never enter it.
				Me.VerifyDesignModeState()

				' We need to detach the property changed event because we are
				' not going to do it in Initialize.
				'
				If Not Me.previousToolbarsManager Is Nothing Then
					RemoveHandler Me.previousToolbarsManager.PropertyChanged, AddressOf Me.OnManagerPropertyChanged
					Me.previousToolbarsManager = Nothing
				End If

				' If we created it, then we should dispose of it.
				'
				If Not Me.inPlaceCustomizerInstance Is Nothing Then
					CType(Me.InPlaceCustomizer, IDisposable).Dispose()
				End If

				' We need to unhook selection service's selection changed event. Otherwise
				' a designer will remain in memory even after being disposed off.
				'
				Dim selectionService As ISelectionService = TryCast(Me.GetService(GetType(ISelectionService)), ISelectionService)
				If Not selectionService Is Nothing Then
					' A new delegate instance removes the handler added in Initialize, because
					' delegate equality compares target and method.
					RemoveHandler selectionService.SelectionChanged, New EventHandler(AddressOf OnDesignerSelectionChanged)
				End If

				' Unhook from events in IDesignerEventService.
				'
				Dim designerEventService As IDesignerEventService = TryCast(Me.GetService(GetType(IDesignerEventService)), IDesignerEventService)
				If Not designerEventService Is Nothing Then
					RemoveHandler designerEventService.ActiveDesignerChanged, AddressOf OnActiveDesignerChanged
				End If

				RemoveHandler Infragistics.Win.DropDownManager.ActivationChanged, AddressOf Me.OnActivationChanged

			End If
			MyBase.Dispose(disposing)
		End Sub
#End Region ' Dispose Method

#Region "ImportMainMenu Method"
		Private Sub ImportMainMenu(ByVal sender As Object, ByVal e As EventArgs)
			Try
				Dim dlg As New ImportMainMenuDialog(TryCast(Me.Component, UltraToolbarsManager))
				Me.ShowDialog(dlg)
			Catch
			End Try
		End Sub
#End Region ' ImportMainMenu Method

#Region "ImportToolbarControls Method"
		Private Sub ImportToolbarControls(ByVal sender As Object, ByVal e As EventArgs)
			Try
				Dim dlg As New ImportToolbarControlsDialog(TryCast(Me.Component, UltraToolbarsManager))
				Me.ShowDialog(dlg)
			Catch
			End Try
		End Sub
#End Region ' ImportToolbarControls Method

#Region "Initialize() Method"
		Public Overrides Sub Initialize(ByVal component As System.ComponentModel.IComponent)
			MyBase.Initialize(component)

			Dim manager As UltraToolbarsManager = TryCast(component, UltraToolbarsManager)

			' enable/disable the appropriate verbs
			Me.SetVerbsEnabledStatus(manager)

			' If Initialize is called again with the same manager, the handler is not added a
			' second time. A different manager has the old handler removed first.
			If Not Object.ReferenceEquals(Me.previousToolbarsManager, manager) Then
				If Not Me.previousToolbarsManager Is Nothing Then
					RemoveHandler Me.previousToolbarsManager.PropertyChanged, AddressOf Me.OnManagerPropertyChanged
				End If
				Me.previousToolbarsManager = manager

				If Not manager Is Nothing Then
					AddHandler manager.PropertyChanged, AddressOf Me.OnManagerPropertyChanged
				End If
			End If

			' The customizer has to exist before StoreIDEHwnd is checked, because a False result
			' sets AreNativeHooksDisabled on it.
			Me.inPlaceCustomizerInstance = New InPlaceCustomizer(Me)

			Dim selectionService As ISelectionService = TryCast(Me.GetService(GetType(ISelectionService)), ISelectionService)

			If Not selectionService Is Nothing Then
				AddHandler selectionService.SelectionChanged, AddressOf Me.OnDesignerSelectionChanged
			End If

			Dim designerEventService As IDesignerEventService = TryCast(Me.GetService(GetType(IDesignerEventService)), IDesignerEventService)
			If Not designerEventService Is Nothing Then
				AddHandler designerEventService.ActiveDesignerChanged, AddressOf OnActiveDesignerChanged
			End If

			' We can only use ide's hwnd if we are able to get IUIService services. Otherwise
			' we should hook into app's native message queue.
			'
			If Not Me.StoreIDEHwnd() Then
				' If we cannot get the ide's IUIService service then we should hook into
				' the app's native message poll.
				'
				Me.inPlaceCustomizerInstance.AreNativeHooksDisabled = True
			End If

			Dim permissions As SecurityPermission
			Try
				permissions = New SecurityPermission(SecurityPermissionFlag.UnmanagedCode)
				' The assert covers only the subscription to the static DropDownManager event and
				' is reverted right after it.
				permissions.Assert()

				' We want to know when a drop down like a text editor gets activated so
				' we can exit the customize mode.
				'
				AddHandler Infragistics.Win.DropDownManager.ActivationChanged, AddressOf Me.OnActivationChanged

				' This will revert the assert above.
				'
				CodeAccessPermission.RevertAssert()
			Catch
			End Try

			Dim designerHost As IDesignerHost = TryCast(Me.GetService(GetType(IDesignerHost)), IDesignerHost)

			' While the host is still loading, the first check waits for LoadComplete. Otherwise
			' it runs at once.
			If Not designerHost Is Nothing AndAlso designerHost.Loading Then
				AddHandler designerHost.LoadComplete, New EventHandler(AddressOf OnDesignerHostLoadComplete)
			Else
				Me.VerifyDesignModeState()
			End If
		End Sub

#End Region ' Initialize() Method

#Region "HideToolbars Method"
		Private Sub HideToolbars(ByVal sender As Object, ByVal e As EventArgs)
			Try
				' This toggles HideToolbars prop on the manager
				Dim manager As UltraToolbarsManager = CType(Me.Component, UltraToolbarsManager)

				If manager.Customizing Then
					Me.InPlaceCustomizer.ExitCustomizeMode()
				End If

				' The value is toggled. The verb's checked state is then taken from the manager,
				' so the two stay in step.
				manager.HideToolbars = Not manager.HideToolbars

				' Set Checked to the new value
				Me.verbHideToolbars.Checked = manager.HideToolbars

				Me.VerifyDesignModeState()
			Catch
			End Try
		End Sub
#End Region ' HideToolbars Method

		Private Sub LoadSaveConfiguration(ByVal sender As Object, ByVal e As EventArgs)
			Try
				Dim manager As UltraToolbarsManager = CType(Me.Component, UltraToolbarsManager)
				Dim dlg As New CustomizeDialogLoadSave(manager)
				Me.ShowDialog(dlg)
			Catch
			End Try
		End Sub

		' Method to show the tool click code.
		Private Sub GenerateToolClickCode(ByVal sender As Object, ByVal e As EventArgs)
			Try
				Dim manager As UltraToolbarsManager = CType(Me.Component, UltraToolbarsManager)
				Dim dlg As New CustomizeDialogGenerateCode(manager)
				Me.ShowDialog(dlg)
			Catch
			End Try
		End Sub


#Region "OnManagerPropertyChanged"
		Private Sub OnManagerPropertyChanged(ByVal sender As Object, ByVal e As Infragistics.Win.PropertyChangedEventArgs)
			' We should check the property since we only need to react to
			' a few properties.
			'

			If TypeOf e.ChangeInfo.PropId Is PropertyIds Then
				Select Case CType(e.ChangeInfo.PropId, PropertyIds)
					' Only these two properties affect verb state. The design-mode check still
					' runs even if updating the verbs throws.
					Case PropertyIds.Tools, PropertyIds.DockWithinContainer
						Try
							Me.SetVerbsEnabledStatus(TryCast(Me.Component, UltraToolbarsManager))
						Catch
						End Try
						Me.VerifyDesignModeState()
				End Select
			End If
		End Sub
#End Region ' OnManagerPropertyChanged

#Region "SetVerbsEnabledStatus"
		Private Sub SetVerbsEnabledStatus(ByVal manager As UltraToolbarsManager)
			' Initialize calls this method before Verbs may have been queried. Until the verbs
			' exist, there is nothing to update.
			If Me.verbCustomize Is Nothing Then
				Return
			End If

			If manager Is Nothing Then
				Return
			End If

			' Without a DockWithinContainer, the verbs that act on docked toolbars are disabled.
			' The two import verbs additionally need their source (a form main menu or toolbar
			' controls) to exist.
			If manager.DockWithinContainer Is Nothing Then
				Me.verbCustomize.Enabled = False
				Me.verbImportMainMenu.Enabled = False
				Me.verbHideToolbars.Enabled = False
				Me.verbImportToolbarControls.Enabled = False
				Me.verbDesignToolbars.Enabled = False
			Else
				Me.verbCustomize.Enabled = True
				Me.verbImportMainMenu.Enabled = (Not manager.FormMainMenu Is Nothing)
				Me.verbHideToolbars.Enabled = True
				Me.verbImportToolbarControls.Enabled = (Not manager.FormToolbarControls Is Nothing)
				Me.verbDesignToolbars.Enabled = True
			End If
			' Inherited components cannot load or save a configuration or import tools.
			Me.verbLoadSaveConfiguration.Enabled = Not MyBase.Inherited
			Me.verbImportTools.Enabled = Not MyBase.Inherited


			Me.verbHideToolbars.Checked = manager.HideToolbars
			' With zero tools, the verb is disabled and, through the line below, also hidden.
			Me.verbGenerateToolClickCode.Enabled = (manager.Tools.Count > 0)

			' Only show the `generate tool click code' if there are any tools in the manager.
			'
			Me.verbGenerateToolClickCode.Visible = Me.verbGenerateToolClickCode.Enabled
			' Visibility follows the enabled state only for these verbs. Customize, hide toolbars
			' and design in place stay visible when they are disabled.
			Me.verbImportTools.Visible = Me.verbImportTools.Enabled


			' Make it so only enabled verbs are shown. The problem is that
			' designers do not give any feedback as to why a verb is disabled.
			'
			Me.verbLoadSaveConfiguration.Visible = Me.verbLoadSaveConfiguration.Enabled

			Me.verbImportMainMenu.Visible = Me.verbImportMainMenu.Enabled
			Me.verbImportToolbarControls.Visible = Me.verbImportToolbarControls.Enabled
		End Sub
#End Region ' SetVerbsEnabledStatus

#Region "OnDesignerHostLoadComplete"
		Private Sub OnDesignerHostLoadComplete(ByVal sender As Object, ByVal e As System.EventArgs)
			Dim designerHost As IDesignerHost = TryCast(sender, IDesignerHost)
			If Not designerHost Is Nothing Then
				' The handler unhooks itself, so the load-complete work runs only once. A new
				' delegate can remove the old one because delegate equality compares target and
				' method.
				RemoveHandler designerHost.LoadComplete, New EventHandler(AddressOf OnDesignerHostLoadComplete)
			End If

			If MyBase.InheritanceAttribute IsNot System.ComponentModel.InheritanceAttribute.NotInherited Then
				ToolbarsManager.DesignModeBeginInitCalled = True
			End If

			If Not Me.verbDesignToolbars Is Nothing Then
				' The verb was created before loading finished. It is refreshed here so it shows
				' the DesignerFlags value that was loaded.
				Me.verbDesignToolbars.Checked = Me.IsInPlaceEditModeEnabled
			End If

			Me.VerifyDesignModeState()

			Me.VerifyFloatingWindowVisibility()
		End Sub
#End Region ' OnDesignerHostLoadComplete

#Region "OnActivationChanged"

		' We want to know when a drop down like a text editor gets activated so
		' we can exit the customize mode.
		'
		Private Sub OnActivationChanged(ByVal sender As Object, ByVal e As Infragistics.Win.DropDownManager.ActivationChangedEventArgs)
			If e.Type = Infragistics.Win.DropDownManager.ActivationChangeType.ActivateApp Then
				If e.HwndDeactivated <> IntPtr.Zero Then
					' These flags are set before the Verify calls. IsDesignerActive reads
					' isIdeActive, so a reversed order would base the floating-window check on the
					' stale state.
					Me.isIdeActive = False
					Me.InPlaceCustomizer.AreNativeHooksDisabled = True

					' The customize mode will exit automatically, because the customize UI is
					' now a window that gets deactivated, but we need to close the context menus
					' (like the tool specific context menus) ourselves. Close all popups as well.
					'
					CType(Me.InPlaceCustomizer, IToolbarCustomizer).CloseToolContextMenus()
					ToolbarsManager.PopupManager.CloseAllPopups()

					Me.VerifyDesignModeState()

					Me.VerifyFloatingWindowVisibility()

				ElseIf e.HwndActivated <> IntPtr.Zero Then
					' Call VerifyDesignModeState and then VerifyFloatingWindowVisibility () because
					' VerifyFloatingWindowVisibility () uses IsDesignerActive() member function
					' to determine if the designer is active.
					'
					Me.isIdeActive = True
					Me.InPlaceCustomizer.AreNativeHooksDisabled = False
					Me.VerifyDesignModeState()
					Me.VerifyFloatingWindowVisibility()
				End If
			End If
		End Sub

		' Function to store hwnd of the ide.
		'
		Private Function StoreIDEHwnd() As Boolean
			Dim uiService As System.Windows.Forms.Design.IUIService = TryCast(Me.GetService(GetType(System.Windows.Forms.Design.IUIService)), System.Windows.Forms.Design.IUIService)

			' A False result makes Initialize disable the customizer's native hooks.
			If uiService Is Nothing Then
				Return False
			End If

			Dim owner As System.Windows.Forms.IWin32Window = uiService.GetDialogOwnerWindow()

			If owner Is Nothing Then
				Return False
			End If

			Me.ideHwnd = owner.Handle

			Return True
		End Function
#End Region ' OnActivationChanged

#Region "VerifyDesignModeState"
		Friend Sub VerifyDesignModeState()
			Dim isComponentSelected As Boolean = False
			Dim isDocumentDesignerSelected As Boolean = False

			' Determine if the component is selected

			Dim selectionService As ISelectionService = TryCast(Me.GetService(GetType(ISelectionService)), ISelectionService)

			If Not selectionService Is Nothing AndAlso selectionService.SelectionCount > 0 Then
				' The selection counts only if it holds the manager and its
				' dock areas and nothing else.
				'
				Dim selectionIsToolbarsOnly As Boolean = True
				Dim selectedComponent As Object
				For Each selectedComponent In selectionService.GetSelectedComponents
					' Any selected component that is neither this manager nor one of its own dock
					' areas disqualifies the whole selection. An empty selection never reaches
					' this loop, so isComponentSelected stays False.
					If selectedComponent IsNot Me.Component AndAlso Not ( TypeOf selectedComponent Is UltraToolbarsDockArea AndAlso _
						CType( selectedComponent, UltraToolbarsDockArea ).ToolbarsManager Is Me.Component ) Then
						selectionIsToolbarsOnly = False
						Exit For
					End If
				Next

				isComponentSelected = selectionIsToolbarsOnly
			End If


			' Get IDesignerEventService service which tells us if the active designer
			' belongs to the ultra toolbars manager.
			Dim designerEventService As IDesignerEventService = TryCast(Me.GetService(GetType(IDesignerEventService)), IDesignerEventService)
			' The comparison is by reference. The active designer must be this component's own
			' designer host, not another open document.
			If Not designerEventService Is Nothing AndAlso Not designerEventService.ActiveDesigner Is Nothing AndAlso designerEventService.ActiveDesigner Is Me.GetService(GetType(IDesignerHost)) Then
				isDocumentDesignerSelected = True
			End If

			' Incorporate in the logic whether the corresponding verb itself is enabled
			' or not.
			'
			Dim manager As UltraToolbarsManager = Me.ToolbarsManager
			' When the verbs have not been created yet, this falls back to the same rule
			' SetVerbsEnabledStatus uses: in-place design requires a DockWithinContainer.
			Dim isVerbEnabled As Boolean = ( Not Me.verbDesignToolbars Is Nothing AndAlso Me.verbDesignToolbars.Enabled ) OrElse _
				( Me.verbDesignToolbars Is Nothing AndAlso Not manager Is Nothing AndAlso Not manager.DockWithinContainer Is Nothing )


			' IsInPlaceEditModeEnabled is the value we set the DesignerFlags to based on the
			' verb. When we exit customize mode automatically, the DesignerFlags property
			' value does not change so we can still remember whether we should enter customize
			' mode once our component is selected again.
			'
			Dim isInEditMode As Boolean = Me.IsInPlaceEditModeEnabled

			Dim isInCustomizeMode As Boolean = Not manager Is Nothing AndAlso manager.Customizing

			' All four conditions must hold. Once Dispose sets isDisposed, this is always False,
			' so a disposed designer can only leave customize mode.
			Dim newisEnabled As Boolean = isComponentSelected AndAlso isDocumentDesignerSelected AndAlso _
					isVerbEnabled AndAlso Me.isDisposed = False

			' If customizing is true but the customize dialog is not this customizer then
			' don't try to change the customize node.
			'
			If isInCustomizeMode AndAlso Not manager.CustomizeDialog Is Me.inPlaceCustomizerInstance Then
				' Customize mode started by another customize dialog is left alone. This designer
				' only enters or exits its own in-place customizer.
				Return
			End If

			' Don't try and change inplace toolbar customization when a dialog is on screen.
			'
			If Me.designerDialogDisplayed Then
				Return
			End If

			' Leaving customize mode does not depend on the edit-mode flag, but entering it does.
			' Because of this, a manager that is not edit-enabled can still be taken out of
			' customize mode.
			If isInCustomizeMode AndAlso newisEnabled = False Then
				Me.InPlaceCustomizer.ExitCustomizeMode()
			End If

			If isInCustomizeMode = False Then
				If newisEnabled = True Then
					' Only make the call to EnterCustomizeMode if we entering in 
					' edit mode. this allows for mixed mode design (where some 
					' ToolbarsManager are edit enabled and others are not).
					'
					If isInEditMode Then
						Me.InPlaceCustomizer.EnterCustomizeMode()
					End If
				End If
			End If
		End Sub
#End Region ' VerifyDesignModeState

#Region "OnDesignerSelectionChanged"
		Private Sub OnDesignerSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
			Me.VerifyDesignModeState()
		End Sub
#End Region ' OnDesignerSelectionChanged

#Region "OnActiveDesignerChanged"
		Private Sub OnActiveDesignerChanged(ByVal sender As Object, ByVal e As ActiveDesignerEventArgs)

			' Update manager's state variables
			Me.VerifyDesignModeState()

			Me.VerifyFloatingWindowVisibility()
		End Sub
#End Region ' OnActiveDesignerChanged

#Region "OnDesignToolbars"


		Private Sub OnDesignToolbars(ByVal sender As Object, ByVal e As EventArgs)

			Dim verb As DesignerVerb = TryCast(sender, DesignerVerb)

			Dim property_desc As PropertyDescriptor = System.ComponentModel.TypeDescriptor.GetProperties(Me.ToolbarsManager)("DesignerFlags")

			Dim flags As Integer = Me.ToolbarsManager.DesignerFlags

			If Me.IsInPlaceEditModeEnabled Then
				' The flag change touches only bit 1 and keeps all other bits. Xor runs only when
				' bit 1 is already set, so it always clears it: flags 5 becomes 4. Or sets it:
				' flags 4 becomes 5.
				flags = flags Xor 1
			Else
				flags = flags Or 1
			End If

			Try

				' Set the designer flags using the PropertyDesriptor. This will 
				' eventually notify the designer that the component is dirty and 
				' get the OnManagerPropertyChanged to propagate the change to the 
				' inplace customizer.
				'
				property_desc.SetValue(Me.ToolbarsManager, flags)

				' The checked state is read back from DesignerFlags rather than flipped, so the
				' verb matches the value the property actually holds. A refused checkout throws
				' from SetValue before this line, so neither the verb nor the customize mode
				' changes.
				verb.Checked = Me.IsInPlaceEditModeEnabled

				' Update manager's state variables
				If verb.Checked Then
					Me.InPlaceCustomizer.EnterCustomizeMode()
				Else
					Me.InPlaceCustomizer.ExitCustomizeMode()
				End If
			Catch ex As CheckoutException
				' If we cannot checkout the prop, then don't change the checkbox value.
				'
			End Try
		End Sub
#End Region ' OnDesignToolbars

#Region "OnImportToolsAndToolbars"
		Private Sub OnImportToolsAndToolbars(ByVal sender As Object, ByVal e As EventArgs)
			Dim dlg As New ImportToolsDialog(Me.ToolbarsManager)
			Me.ShowDialog(dlg)
		End Sub
#End Region ' OnImportToolsAndToolbars

#Region "InPlaceCustomizer"
		Private ReadOnly Property InPlaceCustomizer() As InPlaceCustomizer
			Get
				Return Me.inPlaceCustomizerInstance
			End Get
		End Property
#End Region ' InPlaceCustomizer

#Region "ShowDialog Shadow"
		' ShowDialog override used for all the designer's dialogs.
		'
		Protected Overrides Function ShowDialog(ByVal form As System.Windows.Forms.Form, ByVal owner As System.Windows.Forms.IWin32Window) As DialogResult
			Dim manager As UltraToolbarsManager = Me.ToolbarsManager
			' Without a manager, no dialog is shown and None is returned.
			If manager Is Nothing Then
				Return DialogResult.None
			End If

			' If we are displaying a dialog then make sure in place customize mode is exited.
			' Some dialogs such as color picker, new tool dialog etc... do not require this.
			'
			Dim uiService As IUIService = TryCast(Me.GetService(GetType(IUIService)), IUIService)
			' The previous value is kept and restored in Finally rather than reset to False. When
			' one dialog opens another, closing the inner dialog must not clear the flag while the
			' outer one is still on screen.
			Dim prev_isDesignerDialogDisplayed As Boolean = Me.designerDialogDisplayed
			' Dialogs outside this list leave in-place customization running. Dialogs in the list
			' set the flag so VerifyDesignModeState will not re-enter customize mode while they
			' are open.
			If Me.ShouldDialogForceCustomizeModeExit(form) Then
				Me.designerDialogDisplayed = True

				If manager.Customizing Then
					Me.InPlaceCustomizer.ExitCustomizeMode()
				End If
			End If


			Try
				If Not uiService Is Nothing Then
					' The IUIService path takes priority and does not use the owner argument.
					Return uiService.ShowDialog(form)
				End If

				' If owner is not supplied, then when form.ShowDialog is called, native SetParent
				' call gets made which reparents the designer. Reparenting designers causes unexpected
				' behavior such as design time components on it disappearing. It can also cause crashes.
				' So use the toolbar manager's DockWithinContainer as the owner instead.
				'
				If owner Is Nothing AndAlso Not manager.DockWithinContainer Is Nothing Then
					Return form.ShowDialog(manager.DockWithinContainer)
				End If

				Return form.ShowDialog(owner)
			Finally
				Me.designerDialogDisplayed = prev_isDesignerDialogDisplayed
				' This runs after the flag is restored, so customize mode can be entered again
				' once the dialog closes and the flag is back to False.
				Me.VerifyDesignModeState()
			End Try
		End Function

		Friend Function ShouldDialogForceCustomizeModeExit(ByVal form As Form) As Boolean
			Return Not ( TypeOf form Is AboutDialog OrElse TypeOf form Is CustomizeDialogNewToolbar OrElse TypeOf form Is CustomizeDialogNewTool OrElse TypeOf form Is CustomizeDialogExistingTool )
		End Function

		Friend ReadOnly Property IsDesignerDialogDisplayed() As Boolean
			Get
				Return Me.designerDialogDisplayed
			End Get
		End Property

#End Region ' ShowDialog Shadow

		Friend ReadOnly Property IsInheritedReadOnly() As Boolean
			Get
				' Only InheritedReadOnly counts. Plain Inherited returns False.
				Return MyBase.InheritanceAttribute.InheritanceLevel = InheritanceLevel.InheritedReadOnly

			End Get
		End Property

		Friend Sub ShowNewToolbarDialog()
			Dim dialog As New Infragistics.Win.UltraWinToolbars.CustomizeDialogNewToolbar(Me.ToolbarsManager)
			If dialog IsNot Nothing Then
				Me.ShowDialog(dialog)
			End If
		End Sub


		Private Function IsDesignerActive() As Boolean
			Dim designerHost As IDesignerHost = TryCast(Me.GetService(GetType(IDesignerHost)), IDesignerHost)
			Dim designerEventService As IDesignerEventService = TryCast(Me.GetService(GetType(IDesignerEventService)), IDesignerEventService)

			If designerHost Is Nothing OrElse designerEventService Is Nothing Then
				Return False
			End If
			If Not Me.isIdeActive Then
				Return False
			End If

			' The result is False while the IDE is inactive, even if this host is the active
			' designer.
			Return designerHost Is designerEventService.ActiveDesigner
		End Function

		Private ReadOnly Property ToolbarsManager() As UltraToolbarsManager
			Get
				Return TryCast(Me.Component, UltraToolbarsManager)
			End Get
		End Property

		Private Sub VerifyFloatingWindowVisibility()
			If Not Me.Component Is Nothing Then
				Me.ToolbarsManager.VerifyFloatingWindowVisibility(Me.IsDesignerActive())
			End If
		End Sub

		Private ReadOnly Property IsInPlaceEditModeEnabled() As Boolean
			Get
				Dim manager As UltraToolbarsManager = Me.ToolbarsManager
				' Bit 1 of DesignerFlags marks in-place edit mode. For example, flags 3 means
				' enabled and flags 2 means disabled. A missing manager counts as disabled.
				Return Not (manager Is Nothing) AndAlso (manager.DesignerFlags And 1) <> 0
			End Get
		End Property

	End Class

#End Region ' UltraToolbarsManagerDesigner Designer

End Namespace
