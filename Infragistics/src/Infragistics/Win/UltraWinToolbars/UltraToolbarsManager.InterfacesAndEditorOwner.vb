#Region "Imports"
Imports System.Drawing
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms
Imports Infragistics.Shared

#End Region 'Imports


Namespace Infragistics.Win.UltraWinToolbars

Partial Public Class UltraToolbarsManager
    Inherits UltraComponentControlManagerBase
    Implements Infragistics.Shared.IUltraLicensedComponent, _
        System.ComponentModel.ISupportInitialize, _
        IToolsCollectionOwner, _
        System.ComponentModel.IExtenderProvider, _
        System.Windows.Forms.IMessageFilter, _
        IImageListProvider, _
        IPopupItemProvider

#Region "Event Handling"

#Region "Sub Object Property Change Handling"

#Region "SubObjectPropChangeHandler"

	Protected ReadOnly Property SubObjectPropChangeHandler() As SubObjectPropChangeEventHandler
		Get
			' Created on first access and reused on every later access.
			If Me._subObjectPropChangeHandler Is Nothing Then
				Me._subObjectPropChangeHandler = New SubObjectPropChangeEventHandler(AddressOf Me.OnSubObjectPropChanged)
			End If

			Return Me._subObjectPropChangeHandler
		End Get
	End Property

#End Region 'SubObjectPropChangeHandler

#Region "ChildToolbarPropChangeHandler"

	Protected Friend ReadOnly Property ChildToolbarPropChangeHandler() As SubObjectPropChangeEventHandler
		Get
			If Me._childToolbarPropChangeHandler Is Nothing Then
				Me._childToolbarPropChangeHandler = New SubObjectPropChangeEventHandler(AddressOf Me.OnChildToolbarPropChanged)
			End If

			Return Me._childToolbarPropChangeHandler
		End Get
	End Property

#End Region 'ChildToolbarPropChangeHandler

#Region "OnChildToolbarPropChanged"

	''' <summary>
	''' Invoked when a property on a sub object is changed.
	''' </summary>
	''' <param name="propChangeInfo">Provides information about the change.</param>
	''' <remarks>
	''' <p class="body">Notifies the <see cref="UltraToolbarsManager"/> when a property 
	''' of one of its sub objects has been changed.</p>
	''' </remarks>
	Protected Overridable Sub OnSubObjectPropChanged(ByVal propChangeInfo As PropChangeInfo)

		' AS 9/2/03 Optimization - Added initialized check.
		'
		If Me.Initialized = False Then
			' Changes arriving before initialization completes are dropped entirely: nothing is
			' dirtied and nothing is notified.
			Return
		End If

		' Child elements are dirtied for every source, including ones not matched below.
		Me.DirtyChildElements()

		' Sources are matched by reference. A change from an unlisted object raises no
		' notification. Appearance holders are compared only when the matching Has check is True.
		If propChangeInfo.Source Is Me.toolbarSettings Then
			Me.NotifyPropChange(PropertyIds.ToolbarSettings, propChangeInfo)
		ElseIf propChangeInfo.Source Is Me.menuSettings Then
			Me.NotifyPropChange(PropertyIds.MenuSettings, propChangeInfo)
		ElseIf Me.HasAppearance AndAlso propChangeInfo.Source Is Me.appearanceHolder.RootAppearance Then
			Me.NotifyPropChange(PropertyIds.Appearance, propChangeInfo)
		ElseIf propChangeInfo.Source Is Me.appearances Then
			Me.NotifyPropChange(PropertyIds.Appearances, propChangeInfo)
		ElseIf Me.HasDockAreaAppearance AndAlso propChangeInfo.Source Is Me.dockAreaAppearanceHolder.RootAppearance Then
			Me.NotifyPropChange(PropertyIds.DockAreaAppearance, propChangeInfo)
		ElseIf Me.HasDockAreaVerticalAppearance AndAlso propChangeInfo.Source Is Me.dockAreaVerticalAppearanceHolder.RootAppearance Then
			Me.NotifyPropChange(PropertyIds.DockAreaVerticalAppearance, propChangeInfo)
		ElseIf propChangeInfo.Source Is Me.toolbars Then
			Me.NotifyPropChange(PropertyIds.Toolbars, propChangeInfo)

			' AS 11/16/02
			' If the toolbar is changed then we may want to update the floating location
			' of the appropriate floating window.
			' 
			If Not Me.floatingWindows Is Nothing Then
				' FindPropId locates a FloatingLocation change anywhere in the chain. Only the
				' first floating window showing that toolbar is moved.
				Dim propFindInfo As PropChangeInfo = propChangeInfo.FindPropId(PropertyIds.FloatingLocation)
				If Not propFindInfo Is Nothing Then
					Dim toolbar As UltraToolbar = TryCast(propFindInfo.Source, UltraToolbar)

					If Not toolbar Is Nothing Then
						' Get the floating window for the toolbar
						'
						For Each floatingWindow As FloatingToolbarWindowBase In Me.floatingWindows
							If floatingWindow.Toolbar Is toolbar Then
								DirectCast(floatingWindow, Control).Location = toolbar.FloatingLocation
								Exit For
							End If
						Next
					End If
				End If
			End If

		ElseIf propChangeInfo.Source Is Me._tools Then
			Me.NotifyPropChange(PropertyIds.Tools, propChangeInfo)
		ElseIf propChangeInfo.Source Is Me._optionSets Then
			Me.NotifyPropChange(PropertyIds.OptionSets, propChangeInfo)
		ElseIf propChangeInfo.Source Is Me.mergedTools Then
			Me.NotifyPropChange(PropertyIds.MergedTools, propChangeInfo)
		End If
	End Sub

	''' <summary>
	''' Occurs when a property is changed on a child toolbar.
	''' </summary>
	''' <remarks>
	''' <p class="body">Notifies the <see cref="UltraToolbarsManager"/> when a property 
	''' of any of the child toolbars has been changed.</p>
	''' </remarks>
	Protected Friend Overridable Sub OnChildToolbarPropChanged(ByVal propChangeInfo As PropChangeInfo)
	End Sub

#End Region 'OnChildToolbarPropChanged

#End Region '	Sub Object Property Change Handling

#End Region 'Event Handling

#Region "IExtenderProvider Methods/Props Implementation"
	''' <summary>
	''' Determines whether the control can call this extender provider or if it should be called by this extender provider.
	''' </summary>
	Private Function System_ComponentModel_IExtenderProvider_CanExtend(ByVal extendee As Object) As Boolean Implements System.ComponentModel.IExtenderProvider.CanExtend
		' AS 1/2/03 Added support for NotifyIcon
		If TypeOf extendee Is NotifyIcon Then
			Return True
		End If

		If Not TypeOf extendee Is Control Then
			Return False
		End If

		Return True
	End Function

#Region "GetContextMenuUltra Method"
	''' <summary>
	''' Returns the <see cref="UltraContextMenu"/> to use for a control or object.
	''' </summary>
	''' <param name="component">The object or control to return the context menu for.</param>
	''' <seealso cref="ContextMenuUltra"/>
	<LocalizedDescription("LD_UltraToolbarsManager_M_GetContextMenuUltra"), _
	 LocalizedCategory("LC_Behavior"), _
	 DefaultValue(CType(Nothing, String)), _
	 TypeConverter(GetType(Infragistics.Win.UltraWinToolbars.Design.ContextMenuUltraConverter))> _
	Public Function GetContextMenuUltra(ByVal component As System.ComponentModel.Component) As String
		' Returns Nothing for components that were never given a menu or whose menu was cleared.
		If Me.ContextMenuUltras.Contains(component) = False Then
			Return Nothing
		Else
			Dim data As ContextMenuUltraData = CType(Me.ContextMenuUltras(component), ContextMenuUltraData)

			Return data.Key
		End If
	End Function

#End Region ' GetContextMenuUltra Method

#Region "SetContextMenuUltra Method"
	''' <summary>
	''' Sets the <see cref="UltraContextMenu"/> to used for a control or object.
	''' </summary>
	''' <param name="component">The object or control to set the context menu of.</param>
	''' <param name="menuKey">Value of new context menu for the control.</param>
	''' <seealso cref="ContextMenuUltra"/>
	Public Sub SetContextMenuUltra(ByVal component As System.ComponentModel.Component, ByVal menuKey As String)
		' Null components are rejected, as are components that are neither a Control nor a
		' NotifyIcon.
		If component Is Nothing Then
			Throw New ArgumentNullException()
		End If

		If Not CType(Me, IExtenderProvider).CanExtend(component) Then
			Throw New ArgumentException("component")
		End If

		' wasSet is True when menuKey is Nothing, empty or equal to NoneLiteral, and that case
		' removes any association.
		Dim wasSet As Boolean = (menuKey Is Nothing OrElse menuKey.Length = 0 OrElse menuKey = Me.NoneLiteral)

		Dim data As ContextMenuUltraData = Nothing
		If Me.ContextMenuUltras.Contains(component) Then
			data = CType(Me.ContextMenuUltras(component), ContextMenuUltraData)
		End If

		' Existing entry with a clearing key: the entry is removed and its menu disposed. Existing
		' entry with a new key: only the key changes. No entry and a clearing key: nothing
		' happens.
		If Not data Is Nothing Then
			If wasSet Then
				Me.ContextMenuUltras.Remove(component)

				' Then take care of the ContextMenu object that was attached to it.
				'
				If Not data.Menu Is Nothing Then

					' The Popup handler is detached before the menu is disposed.
					RemoveHandler data.Menu.Popup, AddressOf OnContextMenuPopup

					' AS 3/14/03
					' The underlying object is a context menu that we created,
					' so we should dispose it.
					'
					CType(data.Menu, System.ComponentModel.Component).Dispose()

				End If
			Else
				' The ContextMenu created earlier stays attached to the component; only the stored
				' key changes.
				data.Key = menuKey
			End If
		Else
			If Not wasSet Then
				Dim menu As ContextMenu = Nothing
				' At design time no ContextMenu is created, so the entry holds Nothing and Nothing
				' is assigned to the control.
				If Not Me.IsDesignMode Then

					menu = New System.Windows.Forms.ContextMenu()
					AddHandler menu.Popup, AddressOf OnContextMenuPopup

				End If

				' The entry is added before the menu is assigned, so it remains even when the
				' assignment below throws.
				Me.ContextMenuUltras.Add(component, New ContextMenuUltraData(menuKey, menu))

				' Exceptions from the assignment are swallowed, leaving the stored entry in place.
				Try
					Dim control As Control = TryCast(component, Control)

					If Not control Is Nothing Then
						control.ContextMenu = menu

					Else

						' AS 1/2/03 Added support for NotifyIcon
						Dim notifyIcon As NotifyIcon = TryCast(component, NotifyIcon)
						If Not notifyIcon Is Nothing Then
							notifyIcon.ContextMenu = menu
						End If
					End If
				Catch
					' eat the exception; we probably got an invalid cast exception for control
					' sites which implement IExtenderProvider
				End Try
			End If
		End If
	End Sub

#End Region ' SetContextMenuUltra Method

#End Region ' IExtenderProvider Methods/Props Implementation 

#Region "IImageListProvider implementation "

#Region "ImageList Property "

	Private ReadOnly Property System_Windows_Forms_IImageListProvider_ImageList() As System.Windows.Forms.ImageList Implements IImageListProvider.ImageList
		Get
			' The small list wins only when it holds at least one image; otherwise the large list
			' is returned, even when it is Nothing or empty.
			If Not Me.imageListSmall Is Nothing AndAlso Me.imageListSmall.Images.Count > 0 Then
				Return Me.imageListSmall
			End If

			Return Me.imageListLarge
		End Get
	End Property

#End Region 'ImageList 

#End Region

#Region "IToolCollectionOwner implementation "

#Region "AllowDuplicateKeysInCollection Method "

	' AS 11/20/06 BR17232
	' Merged tools can have duplicate keys; the root tools collection cannot.
	'
	Private Function System_Windows_Forms_IToolsCollectionOwner_AllowDuplicateKeysInCollection(ByVal toolsCollection As ToolsCollectionBase) As Boolean Implements IToolsCollectionOwner.AllowDuplicateKeysInCollection
		' If this is a rootoolscollection then it is easy.
		If toolsCollection.GetType() Is GetType(RootToolsCollection) Then
			Return False

		Else
			' if its the merged tools collection then its a different story.
			If toolsCollection.GetType() Is GetType(MergedToolsCollection) Then
				Return True
			End If
		End If
		Return False
	End Function

#End Region 'AllowDuplicateKeysInCollection 

#Region "AllowEmptyKeysInCollection Method "

	Private Function System_Windows_Forms_IToolsCollectionOwner_AllowEmptyKeysInCollection(ByVal toolsCollection As ToolsCollectionBase) As Boolean Implements IToolsCollectionOwner.AllowEmptyKeysInCollection
		' No tools collection accepts an empty key.
		Return False
	End Function

#End Region 'AllowEmptyKeysInCollection 

#Region "CloneToolsWhenAddedToCollection Method "

	Private Function System_Windows_Forms_IToolsCollectionOwner_CloneToolsWhenAddedToCollection(ByVal toolsCollection As ToolsCollectionBase) As Boolean Implements IToolsCollectionOwner.CloneToolsWhenAddedToCollection
		' Tools are added as they are and never cloned.
		Return False
	End Function

#End Region 'CloneToolsWhenAddedToCollection 

#Region "CollectionIsReadOnly Method "

	Private Function System_Windows_Forms_IToolsCollectionOwner_CollectionIsReadOnly(ByVal toolsCollection As ToolsCollectionBase) As Boolean Implements IToolsCollectionOwner.CollectionIsReadOnly
		' Only the exact RootToolsCollection type is writable. Merged collections, all other
		' collection types and subclasses of the root type are read only.
		If toolsCollection.GetType() Is GetType(RootToolsCollection) Then
			' AS 3/22/06 BR08109
			Return False
		End If

		' AS 11/20/06 BR17232
		If toolsCollection.GetType() Is GetType(MergedToolsCollection) Then
			Return True
		End If

		Return True
	End Function

#End Region 'CollectionIsReadOnly 

#Region "ToolbarsManager Property "

	Private ReadOnly Property System_Windows_Forms_IToolsCollectionOwner_ToolbarsManager() As UltraToolbarsManager Implements IToolsCollectionOwner.ToolbarsManager
		Get
			Return Me
		End Get
	End Property

#End Region 'ToolbarsManager 

#Region "Object Property "

	Private ReadOnly Property System_Windows_Forms_IToolsCollectionOwner_Object() As Object Implements IToolsCollectionOwner.[Object]
		Get
			Return Me
		End Get
	End Property

#End Region 'Object 

#Region "OnToolAddedToCollection Method "

	Private Sub System_Windows_Forms_IToolsCollectionOwner_OnToolAddedToCollection(ByVal tool As ToolBase, ByVal toolsCollection As ToolsCollectionBase) Implements IToolsCollectionOwner.OnToolAddedToCollection
	End Sub

#End Region 'OnToolAddedToCollection 

#Region "OnBeforeToolRemovedFromCollection Method "

	Private Sub System_Windows_Forms_IToolsCollectionOwner_OnBeforeToolRemovedFromCollection(ByVal tool As ToolBase, ByVal toolsCollection As ToolsCollectionBase) Implements IToolsCollectionOwner.OnBeforeToolRemovedFromCollection
		' Only removals from the root tools are handled. The popup is closed while the tool is
		' still in the collection.
		If (toolsCollection Is Me._tools) Then

			' AS 1/26/05 
			' Close the popup of a popup tool that is being removed.
			Dim popup As PopupToolBase = TryCast(tool.UnderlyingTool, PopupToolBase)

			If Not popup Is Nothing Then
				popup.ClosePopup()
			End If
		End If
	End Sub

#End Region 'OnBeforeToolRemovedFromCollection 

#Region "OnToolRemovedFromCollection Method "

	Private Sub System_Windows_Forms_IToolsCollectionOwner_OnToolRemovedFromCollection(ByVal tool As ToolBase, ByVal toolsCollection As ToolsCollectionBase) Implements IToolsCollectionOwner.OnToolRemovedFromCollection
		' If the tool is a state button tool and if it belongs to an OptionSet
		' just remove it so all other state button tools will not be affected
		'
		Dim stateToolUnder As StateButtonTool = TryCast(tool, StateButtonTool)

		If Not stateToolUnder Is Nothing Then
			' An empty OptionSetKey means the tool is in no option set. Exists guards against
			' indexing a missing set. Only this tool leaves the set; its other members keep their
			' state.
			If stateToolUnder.OptionSetKey <> String.Empty Then
				If Me.OptionSets.Exists(stateToolUnder.OptionSetKey) Then

					Me.OptionSets(stateToolUnder.OptionSetKey).Tools.Remove(stateToolUnder)

				End If
			End If
		End If
	End Sub

#End Region ' OnToolRemovedFromCollection Method 

#Region "CanAddType Method "

	Private Function System_Windows_Forms_IToolsCollectionOwner_CanAddType(ByVal type As System.Type, ByVal toolsCollection As ToolsCollectionBase) As Boolean Implements IToolsCollectionOwner.CanAddType

		' AS 4/22/03 
		' Use the IsSubclassOf to determine if the base type is of type ToolBase. This will now allow
		' inheriting tools.
		'
		Return type.IsSubclassOf(GetType(ToolBase))
	End Function

#End Region 'CanAddType 

#End Region ' IToolCollectionOwner implementation 

#Region "ISupportInitialize Implementation "

#Region "BeginInit Method "

	''' <summary>
	''' Used to start the initialization of various properties.
	''' </summary>
	Private Sub System_ComponentModel_ISupportInitialize_BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
		Me._initializing = True

		If MyBase.DesignMode AndAlso (Not Me._designModeBeginInitCalled) Then
			' Latched once in design mode; BeginInit never resets it.
			Me.DesignModeBeginInitCalled = True
		End If

		Me.OnBeginInit()
	End Sub

#End Region

#Region "EndInit Method "

	''' <summary>
	''' Ends the initialization process of the control.
	''' Used to re-enable visual updating of control.
	''' </summary>
	Private Sub System_ComponentModel_ISupportInitialize_EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
		' MD 3/1/06 - BR10570
		' Convert the dock areas back to their correct positions after being serialized
		If Me.cachedDockAreas IsNot Nothing Then
			' Dock areas cached during deserialization are placed back by DockedPosition. Nothing
			' entries and floating areas are skipped, and the cache is released so this runs only
			' once.
			For Each dockArea As UltraToolbarsDockArea In Me.cachedDockAreas
				If dockArea Is Nothing Then
					Continue For
				End If

				If dockArea.DockedPosition = DockedPosition.Floating Then
					Continue For
				End If

				Me.dockAreas(dockArea.DockedPosition) = dockArea
			Next

			Me.cachedDockAreas = Nothing
		End If

		' SSP 8/13/03
		' If we are in the design mode, then register the control.
		'
		If MyBase.DesignMode AndAlso (Not Me._dockWithinContainer Is Nothing) Then
			Me.HookComponentChangeService()
			Me.RegisterDockWithinContainer()
		End If

		' initializing is cleared before sub objects are hooked up and before the visible and
		' enabled state is synchronized.
		Me._initializing = False

		' SSP 12/15/03 UWT882
		'
		Me.HookupAllSubObjects()

		If MyBase.DesignMode Then
			' SSP 12/30/03 UWT1735
			'
			Me.InitializeDockAreaToolbars()

			' SSP 8/5/03 - Optimizations
			' Hook into the designer host's activation events. Only do this in
			' the design mode.
			'
			' ------------------------------------------------------------------------------
			If Not Me.DesignerHost Is Nothing Then
				AddHandler Me.DesignerHost.Activated, AddressOf Me.OnDesignerHost_Activated
				AddHandler Me.DesignerHost.Deactivated, AddressOf Me.OnDesignerHost_Deactivated
			End If
			' ------------------------------------------------------------------------------
		Else
			' The flag is set only when a form, a form container or a user control was hooked.
			' When neither is found, dock area toolbars are initialized and the next EndInit tries
			' again.
			If Not Me.formEventsAlreadyHooked Then
				' SSP 12/15/03 UWT882
				' If the dock within container is a form then hook into its ParentChanged event
				' so we know when it gets parented.
				'
				If TypeOf Me._dockWithinContainer Is Form Then
					Me.formEventsAlreadyHooked = True
					Me.onParentChangedForm = TryCast(Me._dockWithinContainer, Form)
					AddHandler Me._dockWithinContainer.ParentChanged, AddressOf Me.OnFormParentChanged
				End If

				Dim form As Form = Me.FindForm()

				If Not form Is Nothing Then
					Me.formEventsAlreadyHooked = True

					' SSP 12/15/03 UWT882
					' Call HookEndInitForm which hooks into the parent form of the dockwithincontainer
					' if the dockwithincontainer has already been parented to a form otherwise it defers
					' it to when it is parented.
					'
					Me.HookEndInitForm(form)

				Else
					' SSP 12/15/03 UWT882
					' Call HookEndInitUserControl which hooks into the parent usercontrol of the 
					' dockwithincontainer if the dockwithincontainer has already been parented to 
					' a usercontrol otherwise it defers it to when it is parented.
					'
					Dim uc As UserControl = TryCast(Me.FindContainer(), UserControl)
					If Not uc Is Nothing Then
						Me.formEventsAlreadyHooked = True

						Me.HookEndInitUserControl(uc)
					Else

						' SSP 12/30/03 UWT1735
						' If the toolbarsmanager has not been parented to a container
						' then create the dock areas toolbars.
						'
						Me.InitializeDockAreaToolbars()
					End If
				End If
			End If
		End If

		' The host is Nothing when the component is not sited. In that case the hook is attempted
		' again on the next EndInit; once hooked it is never added twice.
		If Not Me.designerHostTransactionCloseHooked Then
			' SSP 9/29/03 UWT458
			' Also hook into the designer host's TransactionClosed event so we can reload
			' the serialized data if the host is undo or redoed. VS takes care of rehosting
			' controls but it does not set the BeginInit/EndInit properties and that causes
			' the serialization data to get mixed up. So when the user does an undo or redo,
			' the control losses its data. This fix will take care of that.
			'
			Dim host As IDesignerHost = Me.DesignerHost
			If Not host Is Nothing Then
				AddHandler host.TransactionClosed, AddressOf Me.OnDesignerHostTransactionClose
				Me.designerHostTransactionCloseHooked = True
			End If
		End If

		' MD 2/22/06 - BR09408 and BR09409
		' Visibility may need to be synchronized after deserialization.
		Me.SyncAssociatedObjectsVisibleState()

		Me.SyncAssociatedObjectsEnabledState()

		Me.OnEndInit()

	End Sub

#End Region

#End Region 'ISupportInitialize Implementation

#Region "IPopupItemProvider Implementation"

#Region "IPopupItemProvider.GetPopupList"

	Private Function System_Windows_Forms_IPopupItemProvider_GetPopupList() As String() Implements IPopupItemProvider.GetPopupList
		' Returns Nothing rather than an empty array when there are no tools or no popup tools.
		' Keys follow the order of Tools.
		If Me.Tools.Count = 0 Then
			Return Nothing
		End If

		Dim list As New ArrayList(Me._tools.Count)

		' iterate the tools collection and get the keys for all popups
		For Each t As ToolBase In Me.Tools
			If TypeOf t Is IPopupItem Then
				list.Add(t.Key)
			End If
		Next

		If list.Count = 0 Then
			Return Nothing
		End If

		Dim s(list.Count - 1) As String
		list.CopyTo(s)
		Return s
	End Function

#End Region

#Region "IPopupItemProvider.GetPopupItem"

	Private Function System_Windows_Forms_IPopupItemProvider_GetPopupItem(ByVal key As String) As IPopupItem Implements IPopupItemProvider.GetPopupItem
		' Also Nothing when the key exists but the tool is not an IPopupItem.
		If (Not Me.Tools.Exists(key)) Then
			Return Nothing
		End If

		Return TryCast(Me.Tools(key), IPopupItem)
	End Function

#End Region

#Region "IPopupItemProvider.VerifyPopupItemKey"

	Private Function System_Windows_Forms_IPopupItemProvider_VerifyPopupItemKey(ByVal key As String) As String Implements IPopupItemProvider.VerifyPopupItemKey
		' The key is returned unchanged when it exists, otherwise Nothing.
		If Not Me.Tools.Exists(key) Then
			Return Nothing
		End If

		Return key
	End Function

#End Region

#End Region 'IPopupItemProvider Implementation

#Region "IMessageFilter.PreFilterMessage Function "

	''' <summary>
	''' Returning True removes the message from dispatch. Only the branches that handled a click or
	''' key return True; every other path falls through to Return False.
	''' </summary>
	Private Function System_Windows_Forms_IMessageFilter_PreFilterMessage(ByRef msg As System.Windows.Forms.Message) As Boolean Implements IMessageFilter.PreFilterMessage

		' if the control is being customized then don't process key/mouse events
		'
		If Me.Customizing Then
			Return False
		End If

		Select Case msg.Msg

			' An Alt+left click on a tool in a dock area eats the click only if quick customize
			' mode was actually entered. Every other click reaches ProcessPreMouseDown and is
			' passed on.
			Case &H201, &H207, &H204 ' WM_LBUTTONDOWN, WM_MBUTTONDOWN, WM_RBUTTONDOWN

				' SSP 2/5/04
				' Enter the quick customize mode when a tool is clicked with the alt key down.
				'
				If msg.Msg = &H201 AndAlso Not Me.IsDesignMode AndAlso _
					(System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Alt) = System.Windows.Forms.Keys.Alt AndAlso _
					Me.IsCustomizeOptionEnabled(RuntimeCustomizationOptions.AllowAltClickToolDragging) Then

					Dim mousePositionScreen As Point = System.Windows.Forms.Control.MousePosition

					If Not Me.DockAreaElementFromScreenPoint(mousePositionScreen) Is Nothing Then
						Dim toolUnderMouse As ToolBase = Me.ToolFromPoint(System.Windows.Forms.Control.MousePosition)

						If Not toolUnderMouse Is Nothing Then
							' enter the quicky tool customize mode...
							'
							If Me.QuickToolCustomizer.EnterQuickCustomizeMode(toolUnderMouse) Then
								Return True
							End If
						End If
					End If
				End If

				' dont eat the message
				'
				Me.ProcessPreMouseDown(msg)

			Case &H100, &H104 ' WM_KEYDOWN, WM_SYSKEYDOWN
				' handle toolbar keyboard services
				'
				Dim pending As Boolean = Me.altKeyPending
				' pending records whether the key down just before this one was a lone Alt. The
				' flag is cleared on every key down, so if any other key follows Alt, the Alt
				' release no longer toggles the menu.
				Me.altKeyPending = False

				' For key messages WParam carries the virtual key code, so it can be compared
				' directly with Keys values.
				Select Case CType(msg.WParam, System.Int32)
					Case System.Windows.Forms.Keys.Tab
						' SSP 4/12/02 UWT880
						' Check if the active window is a form.
						'
						Return Me.ProcessNavigationKey(System.Windows.Forms.Keys.Tab, True)

					Case System.Windows.Forms.Keys.Enter
						' SSP 4/12/02 UWT880
						' Check if the active window is a form.
						'
						Return Me.ProcessNavigationKey(System.Windows.Forms.Keys.Enter, True)

					Case System.Windows.Forms.Keys.ShiftKey
						Return False

					Case System.Windows.Forms.Keys.ControlKey
						' A docked toolbar being dragged is re-evaluated when Ctrl is pressed, and
						' a floating one when Ctrl is released at the key up branch. Neither case
						' returns early, so the Ctrl message is never eaten.
						If Not Me.toolbarBeingDragged Is Nothing Then
							If Me.toolbarBeingDragged.DockedPosition <> DockedPosition.Floating Then
								Me.OnDragToolbarMove()
							End If
						End If

					Case System.Windows.Forms.Keys.Escape
						' SSP 4/12/02 UWT880
						' Check if the active window is a form.
						'
						Return Me.ProcessEscapeKey(True)

					Case System.Windows.Forms.Keys.Menu
						If Not Me.IsFormActive Then
							Return False
						End If

						If (System.Windows.Forms.Control.ModifierKeys And (System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift)) <> 0 Then
							Return False
						End If

						' SSP 12/20/02 UWT645
						' See if there are popup items or submenu items that are being displayed.
						' If so, close them and return.
						'
						If Not Me.CurrentPopupControl Is Nothing Then
							Me.PopupManager.CloseAllPopups()

							' Set the active tool to null; Just in-case...
							'
							Me.ActiveTool = Nothing
							Me.ToolbarWithCapture = Nothing

							Return False
						End If

						' This is reached only when the form is active, neither Ctrl nor Shift is
						' held, and no popup is open. The matching key up toggles focus of the
						' first menu item. The message itself still falls through to the final
						' Return False, so it is not eaten.
						Me.altKeyPending = True

					Case System.Windows.Forms.Keys.Up, _
						 System.Windows.Forms.Keys.Down, _
						 System.Windows.Forms.Keys.Left, _
						 System.Windows.Forms.Keys.Right
						' SSP 4/12/02 UWT880
						' Check if the active window is a form.
						'
						' SSP 1/30/03
						' Enhancement UWT1788
						' Pass in true for bubbleUp parameter.
						'
						Return Me.ProcessNavigationKey(CType(CType(msg.WParam, System.Int32), System.Windows.Forms.Keys), True)

					' For these keys the first match wins in this order: root tools, merged tools,
					' then the system menu. The Case Else branch searches the system menu first,
					' so a shortcut defined in both places resolves differently depending on the
					' key.
					Case System.Windows.Forms.Keys.Back, _
						 System.Windows.Forms.Keys.F1, _
						 System.Windows.Forms.Keys.F2, _
						 System.Windows.Forms.Keys.F3, _
						 System.Windows.Forms.Keys.F4, _
						 System.Windows.Forms.Keys.F5, _
						 System.Windows.Forms.Keys.F6, _
						 System.Windows.Forms.Keys.F7, _
						 System.Windows.Forms.Keys.F8, _
						 System.Windows.Forms.Keys.F9, _
						 System.Windows.Forms.Keys.F10, _
						 System.Windows.Forms.Keys.F11, _
						 System.Windows.Forms.Keys.F12
						' SSP 6/25/02 UWT1264
						' Use the IsFormActive instead of focused because if the dropdown is on focus then the
						' toolbar isn't focused and so shortcuts which are involving tools in toolbars and menus
						' won't work.
						'
						If Not Me.IsFormActive Then
							Return False
						End If

						Dim ctrlPressed As System.Windows.Forms.Keys = System.Windows.Forms.Control.ModifierKeys

						' Try to find the tool from the tools.
						Dim tool As ToolBase = Me.Tools.GetToolWithShortcut(CType(msg.WParam, System.Int32), ctrlPressed)

						' SSP 8/1/02
						' If the tool is not found in Me.Tools, continue to look in the merged tools.
						'
						If tool Is Nothing AndAlso Not Me.mergedTools Is Nothing Then
							tool = Me.mergedTools.GetToolWithShortcut(CType(msg.WParam, System.Int32), ctrlPressed)
						End If

						' from the system menu
						'
						If tool Is Nothing Then
							Dim menu As SystemMenuTool = Me.SystemMenu

							If Not menu Is Nothing Then
								tool = menu.Tools.GetToolWithShortcut(CType(msg.WParam, System.Int32), ctrlPressed)
							End If
						End If

						If Not tool Is Nothing Then
							' AS 5/24/02
							' Allow a shortcut to be suppressed...
							' ABS 4/17/02 Added code for function keys
							'
							Dim e As New BeforeShortcutKeyProcessedEventArgs(tool)

							Me.FireEvent(ToolbarEventIds.BeforeShortcutKeyProcessed, e)

							' When a handler cancels, no other collection is searched. Processing
							' continues to the F10 checks and ShouldKeyMessageBeEaten.
							If Not e.Cancel Then
								' run the shortcut on the tool
								tool.OnShortcutKeyPressed()
								Return True
							End If
						End If

						' SSP 3/1/02
						' A plain F10 key press toggles the focus of the first menu item.
						'
						If Not pending AndAlso ctrlPressed = 0 AndAlso CType(msg.WParam, System.Int32) = System.Windows.Forms.Keys.F10 Then
							Return Me.ToggleFirstMenuItemFocus()
						End If

						' SSP 1/28/05 BR02166
						' A Shift+F10 key press needs to be eaten so app doesn't get it for toolbars and menus.
						'
						If Not pending AndAlso Keys.Shift = ctrlPressed AndAlso CType(msg.WParam, System.Int32) = System.Windows.Forms.Keys.F10 Then
							Me.contextMenuShiftF10KeyPending = True
						End If

						Return Me.ShouldKeyMessageBeEaten()

					Case Else
						' SSP 7/16/04 - UWT554
						' Process mnemonics.
						'
						If Me.IsFormActive Then

							' SSP 8/1/06 BR14511
							' Process simple keys for a tool which is capturing the mouse.
							'
							If pending OrElse Not Me.ToolbarWithCapture Is Nothing Then
								' For letter and digit keys the virtual key code equals the
								' uppercase character code, for example Keys.A is 65, which is
								' "A".
								If Me.ProcessMnemonic(ChrW(CType(msg.WParam, Int32))) Then
									Return True
								End If
							End If

							' SSP 7/16/04
							' If a popup item is visible then lets try to process it. Thing is the drop down
							' is showing and the focus is in the dropdown and not in the toolbars and so
							' we never get keydown notification for the mnemonic key presses.
							'
							' AS 7/26/05 BR04895
							' Just because we don't have a toolbar with capture doesn't necessarily mean that
							' the item wasn't invoked from a popup tool (i.e. ctrl-tab pressed to activate
							' a tab prior to hitting a mnemonic).
							'
							If Not Me.ToolbarWithCapture Is Nothing OrElse Not Me.CurrentPopupControl Is Nothing Then
								' A Char.MinValue result is treated as "no character" and skipped.
								Dim upperMnemonicKey As Char = NativeWindowMethods.MapVirtualKeyApi(ChrW(CType(msg.WParam, Int32)))

								If upperMnemonicKey <> Char.MinValue AndAlso Me.ProcessMnemonic(upperMnemonicKey) Then
									Return True
								End If
							End If

							Dim ctrlPressed As System.Windows.Forms.Keys = System.Windows.Forms.Control.ModifierKeys

							' Try to find the tool from the tools.
							Dim tool As ToolBase = Nothing

							' from the system menu 
							Dim menu As SystemMenuTool = Me.SystemMenu

							If Not menu Is Nothing Then
								tool = menu.Tools.GetToolWithShortcut(CType(msg.WParam, System.Int32), ctrlPressed)
							End If

							If tool Is Nothing Then
								tool = Me.Tools.GetToolWithShortcut(CType(msg.WParam, System.Int32), ctrlPressed)
							End If

							If tool Is Nothing AndAlso Not Me.mergedTools Is Nothing Then
								tool = Me.mergedTools.GetToolWithShortcut(CType(msg.WParam, System.Int32), ctrlPressed)
							End If

							If Not tool Is Nothing Then
								' AS 5/24/02
								' Allow a shortcut to be suppressed...
								'
								Dim e As New BeforeShortcutKeyProcessedEventArgs(tool)

								Me.FireEvent(ToolbarEventIds.BeforeShortcutKeyProcessed, e)

								If Not e.Cancel Then
									tool.OnShortcutKeyPressed()
									Return True
								End If
							End If

							' After a lone Alt, an unmatched key is passed on without the eat
							' check.
							If pending Then
								Return False
							End If

							' SSP 1/28/05 BR02166
							' A Shift+F10 key press needs to be eaten so app doesn't get it for toolbars and menus.
							'
							If Keys.Shift = ctrlPressed AndAlso CType(msg.WParam, System.Int32) = System.Windows.Forms.Keys.F10 Then
								Me.contextMenuShiftF10KeyPending = True
							Else
								Return Me.ShouldKeyMessageBeEaten()
							End If
						End If

				End Select

			Case &H101, &H105 ' WM_KEYUP, WM_SYSKEYUP
				' SSP 1/28/05 BR02166
				' A Shift+F10 key press needs to be eaten so app doesn't get it for toolbars and menus.
				'
				If Me.contextMenuShiftF10KeyPending AndAlso CType(msg.WParam, System.Int32) = System.Windows.Forms.Keys.F10 Then
					Me.contextMenuShiftF10KeyPending = False
					Return True
				End If


				' Any key up clears the pending Alt. The menu toggle happens only when the
				' released key is Alt itself. For example, Alt down then Alt up toggles the menu,
				' while Alt down, F down, Alt up does not.
				If Me.altKeyPending Then
					Me.altKeyPending = False

					If CType(msg.WParam, System.Int32) = System.Windows.Forms.Keys.Menu Then
						Return Me.ToggleFirstMenuItemFocus()
					End If
				End If

				If CType(msg.WParam, System.Int32) = System.Windows.Forms.Keys.ControlKey Then
					If Not Me.toolbarBeingDragged Is Nothing Then
						If Me.toolbarBeingDragged.DockedPosition = DockedPosition.Floating Then
							Me.OnDragToolbarMove()
						End If
					End If

				End If


		End Select

		Return False
	End Function

#End Region ' PreFilterMessage Function 

#Region "Literals"

	Friend ReadOnly Property AddRemoveButtonsLiteral() As String
		Get
			' Each literal is looked up in the resources on every access and is not cached.
			Return SR.GetString("AddRemoveButtons")
		End Get
	End Property

	Friend ReadOnly Property ResetToolbarLiteral() As String
		Get
			Return SR.GetString("ResetToolbar")
		End Get
	End Property

	Friend ReadOnly Property CustomizeLiteral() As String
		Get
			Return SR.GetString("Customize")
		End Get
	End Property

	Friend ReadOnly Property LockToolbarsLiteral() As String
		Get
			Return SR.GetString("LockToolbars")
		End Get
	End Property

#End Region 'Literals

#Region "Private Nested Class MouseHookEventArgs"

	Friend NotInheritable Class MouseHookEventArgs
		Inherits System.EventArgs
		Private _hookCode As Integer
		Private _messageId As Integer
		Private _point As Point
		Private _hwnd As IntPtr
		Private _hitTestCode As Integer

		Private _eatMessage As Boolean = False

		Public Sub New(ByVal hookCode As Integer, ByVal messageId As Integer, ByVal point As Point, ByVal hwnd As IntPtr, ByVal hitTestCode As Integer)
			Me._hookCode = hookCode
			Me._messageId = messageId
			Me._point = point
			Me._hwnd = hwnd
			Me._hitTestCode = hitTestCode
		End Sub

		Public ReadOnly Property HookCode() As Integer
			Get
				Return Me._hookCode
			End Get
		End Property

		Public ReadOnly Property MessageId() As Integer
			Get
				Return Me._messageId
			End Get
		End Property

		Public ReadOnly Property Hwnd() As IntPtr
			Get
				Return Me._hwnd
			End Get
		End Property

		Public ReadOnly Property Point() As Point
			Get
				Return Me._point
			End Get
		End Property

		Public ReadOnly Property HitTestCode() As Integer
			Get
				Return Me._hitTestCode
			End Get
		End Property

		Public Property EatMessage() As Boolean
			Get
				Return Me._eatMessage
			End Get
			Set(value As Boolean)
				Me._eatMessage = value
			End Set
		End Property
	End Class

#End Region

#Region "EditorOwner Class"

	Partial Private Class EditorOwner
		Inherits EmbeddableEditorOwnerBase

		Private toolbarsManager As UltraToolbarsManager = Nothing

		Friend Sub New(ByVal toolbarsManager As UltraToolbarsManager)
			Me.toolbarsManager = toolbarsManager
		End Sub

		' SSP 1/10/06 BR05395
		' We should be calling the toolbarsmanager's NotifyAccessibilityClients so that it notifies
		' the registered accessible objects of the change.
		' 
		Public Overrides Sub AccessibilityNotifyClients(ByVal ownerContext As Object, ByVal eventId As System.Windows.Forms.AccessibleEvents)
			Me.toolbarsManager.NotifyAccessibilityClients(eventId)
		End Sub

		Public Overrides ReadOnly Property DesignMode() As Boolean
			Get
				Return toolbarsManager.DesignMode
			End Get
		End Property

		''' <summary>
		''' For tools, only the manager's ActiveTool draws as active; the base is used only for
		''' non-tool contexts.
		''' </summary>
		Public Overrides Function DrawAsActive(ByVal ownerContext As Object) As DefaultableBoolean
			Dim tool As ToolBase = TryCast(ownerContext, ToolBase)
			If Not tool Is Nothing Then
				' Only the active tool draws its editor as active.
				'
				If tool Is toolbarsManager.ActiveTool Then
					Return DefaultableBoolean.[True]
				Else
					Return DefaultableBoolean.[False]
				End If
			End If
			Return MyBase.DrawAsActive(ownerContext)
		End Function

		''' <summary>
		''' Customizing disables auto edit for every context. Combo tools use AutoComplete;
		''' everything else defers to the base.
		''' </summary>
		Public Overrides Function GetAutoEdit(ByVal ownerContext As Object) As Boolean
			' SSP 4/2/02
			' Disable editor when we are in the customizing mode.
			'
			If toolbarsManager.Customizing Then
				Return False
			End If

			Dim tool As ToolBase = TryCast(ownerContext, ToolBase)
			If Not tool Is Nothing Then
				Dim comboTool As ComboBoxTool = TryCast(tool.UnderlyingTool, ComboBoxTool)
				If Not comboTool Is Nothing Then
					Return comboTool.AutoComplete
				End If
			End If

			Return MyBase.GetAutoEdit(ownerContext)
		End Function

		Public Overrides Function GetCharacterCasing(ByVal ownerContext As Object) As CharacterCasing
			Dim ctxt As TextBoxTool = Nothing
			If TypeOf ownerContext Is ToolBase Then
				ctxt = TryCast(DirectCast(ownerContext, ToolBase).UnderlyingTool, TextBoxTool)
			End If

			If Not ctxt Is Nothing Then
				Return ctxt.CharacterCasing
			End If

			Return MyBase.GetCharacterCasing(ownerContext)
		End Function

		''' <summary>
		''' Toolbar tools resolve through their owning toolbar's element, menu tools through their
		''' own menu item element, and manager owned tools through the top dock area. Any other tool
		''' gets Nothing.
		''' </summary>
		Public Overrides Function GetControl(ByVal ownerContext As Object) As Control

			Dim tool As ToolBase = TryCast(ownerContext, ToolBase)
			If Not tool Is Nothing Then

				Dim uiElement As UIElement = Nothing

				If tool.OwnerIsToolbarInternal Then
					uiElement = toolbarsManager.GetUIElement(GetType(ToolbarUIElement), tool.OwningToolbarInternal)

				ElseIf tool.OwnerIsMenuInternal Then
					uiElement = toolbarsManager.GetUIElement(GetType(PopupMenuItemUIElement), tool)

				ElseIf tool.OwnerIsToolbarsManager AndAlso _
					Not toolbarsManager.dockAreas(DockedPosition.Top) Is Nothing Then

					uiElement = toolbarsManager.dockAreas(DockedPosition.Top).ControlElement

				Else
					Return Nothing
				End If

				If Not uiElement Is Nothing Then
					Return uiElement.Control
				End If
			End If

			' Non-tool contexts and tools with no element found fall back to the top dock area,
			' which may itself be Nothing.
			Return toolbarsManager.dockAreas(DockedPosition.Top)
		End Function

		Public Overrides Function GetDataType(ByVal ownerContext As Object) As Type
			Dim tool As ToolBase = TryCast(ownerContext, ToolBase)

			If Not tool Is Nothing Then
				Return tool.EditType
			End If

			Return MyBase.GetDataType(ownerContext)
		End Function

		Public Overrides Function GetDisplayStyle(ByVal ownerContext As Object) As EmbeddableElementDisplayStyle
			' Default maps to OfficeXP, Office2003 to Office2003, VisualStudio2005 to
			' VisualStudio2005, and any other style to Office2000.
			If toolbarsManager.Style = ToolbarStyle.Default Then
				Return EmbeddableElementDisplayStyle.OfficeXP
			Else
				If toolbarsManager.Style = ToolbarStyle.Office2003 Then
					Return EmbeddableElementDisplayStyle.Office2003
				Else

					' SSP 10/13/05 BR06829
					' Return VisualStudio2005 when the style is VS2005.
					'
					If toolbarsManager.Style = ToolbarStyle.VisualStudio2005 Then
						Return EmbeddableElementDisplayStyle.VisualStudio2005
					End If

					Return EmbeddableElementDisplayStyle.Office2000
				End If
			End If
		End Function

		Public Overrides Function GetEditor(ByVal ownerContext As Object) As EmbeddableEditorBase
			Dim tool As ToolBase = TryCast(ownerContext, ToolBase)
			If Not tool Is Nothing Then
				' Non-tool contexts get Nothing and the base is not consulted.
				Return tool.Editor
			End If

			Return Nothing
		End Function

		Public Overrides Function GetEditorContext(ByVal ownerContext As Object) As Object
			Dim ctxt As TextBoxTool = Nothing
			If TypeOf ownerContext Is ToolBase Then
				ctxt = TryCast(DirectCast(ownerContext, ToolBase).UnderlyingTool, TextBoxTool)
			End If

			If Not ctxt Is Nothing Then
				Return ctxt.EditorContext
			End If

			Return Nothing
		End Function

		Public Overrides Function GetEditorElement(ByVal ownerContext As Object) As EmbeddableUIElementBase
			Dim tool As ToolBase = TryCast(ownerContext, ToolBase)

			If Not tool Is Nothing Then
				Dim elem As UIElement = tool.UIElement

				If Not elem Is Nothing Then
					' The editor element is the first embeddable descendant of the tool's element;
					' a tool with no element yields Nothing.
					Return TryCast(elem.GetDescendant(GetType(EmbeddableUIElementBase)), EmbeddableUIElementBase)
				End If
			End If

			Return Nothing
		End Function

		''' <summary>
		''' Retrieves the format specifier and format provider for the embeddable editor.
		''' </summary>
		''' <param name="ownerContext">[in] The context for resolution.</param>
		''' <param name="format">[out] The format to be applied to the embeddable editor.</param>
		''' <param name="provider">[out] The format provider to be applied to the embeddable editor.</param>
		''' <seealso cref="EmbeddableTextBoxBase"></seealso>
		Public Overrides Sub GetFormatInfo(ByVal ownerContext As Object, ByRef format As String, ByRef provider As IFormatProvider)
			' The ByRef values are reset so a caller never sees values passed in if the base
			' leaves them untouched.
			format = String.Empty
			provider = Nothing

			' SSP 5/9/02
			' Added override of GetFormat.
			MyBase.GetFormatInfo(ownerContext, format, provider)
		End Sub

		Public Overrides Function GetImageList(ByVal ownerContext As Object) As ImageList
			Dim tool As ToolBase = TryCast(ownerContext, ToolBase)

			' The image list comes from the manager of the underlying tool, which can be a
			' different manager than this one.
			If tool Is Nothing OrElse tool.UnderlyingTool Is Nothing Then
				Return toolbarsManager.ImageListToolbarResolved
			Else
				Return tool.UnderlyingTool.ToolbarsManager.ImageListToolbarResolved
			End If
		End Function

		Public Overrides Function GetImageTransparentColor(ByVal ownerContext As Object) As Color
			If Not toolbarsManager Is Nothing Then
				Return toolbarsManager.ImageTransparentColor
			Else
				Return MyBase.GetImageTransparentColor(ownerContext)
			End If
		End Function

		Public Overrides Function GetMaxLength(ByVal ownerContext As Object, ByRef maxLength As Integer) As Boolean
			Dim ctxt As TextBoxTool = Nothing
			If TypeOf ownerContext Is ToolBase Then
				ctxt = TryCast(DirectCast(ownerContext, ToolBase).UnderlyingTool, TextBoxTool)
			End If

			If Not ctxt Is Nothing Then
				' A MaxLength of 0 or less returns False, meaning no limit, but maxLength is still
				' written. The base is not consulted for text box tools.
				maxLength = ctxt.MaxLength
				Return maxLength > 0
			End If

			Return MyBase.GetMaxLength(ownerContext, maxLength)
		End Function

		Public Overrides Function GetPasswordChar(ByVal ownerContext As Object, ByRef passwordChar As Char) As Boolean
			Dim ctxt As TextBoxTool = Nothing
			If TypeOf ownerContext Is ToolBase Then
				ctxt = TryCast(DirectCast(ownerContext, ToolBase).UnderlyingTool, TextBoxTool)
			End If

			If Not ctxt Is Nothing Then
				' Only the first character is used. Nothing or empty falls back to the base.
				Dim val As String = ctxt.PasswordChar

				If Not val Is Nothing AndAlso val.Length > 0 Then
					passwordChar = val.Chars(0)
					Return True
				End If
			End If

			Return MyBase.GetPasswordChar(ownerContext, passwordChar)
		End Function

		Public Overrides Function GetSizeOfImages(ByVal ownerContext As Object, ByRef sizeOfImages As Size) As Boolean
			Dim tool As ToolBase = TryCast(ownerContext, ToolBase)

			' Always returns True; non-tool contexts get Size.Empty. Only toolbar owned tools use
			' the toolbar size, and all others use the menu size.
			If Not tool Is Nothing Then
				If tool.OwnerIsToolbarInternal Then
					sizeOfImages = toolbarsManager.ImageSizeToolbarResolved
				Else
					sizeOfImages = toolbarsManager.ImageSizeMenuResolved
				End If
			Else
				sizeOfImages = Size.Empty
			End If
			Return True
		End Function

		Public Overrides Function GetValue(ByVal ownerContext As Object) As Object
			' SSP 7/1/04 BR21220
			' Optimizations.
			' Moved the code into the tool's EditValue property.
			'
			Dim tool As ToolBase = TryCast(ownerContext, ToolBase)
			If tool Is Nothing Then
				Return Nothing
			End If

			Dim retVal As Object = tool.EditValue

			' When EditValue is Nothing, combos fall back to Text, and only the exact TextBoxTool
			' type gets String.Empty. Every other type keeps Nothing.
			If retVal Is Nothing AndAlso Not tool.UnderlyingTool Is Nothing Then
				If TypeOf tool.UnderlyingTool Is ComboBoxTool Then
					Dim combo As ComboBoxTool = TryCast(tool.UnderlyingTool, ComboBoxTool)
					retVal = combo.Text
				Else
					If tool.UnderlyingTool.GetType() Is GetType(TextBoxTool) Then
						retVal = String.Empty
					End If
				End If
			End If

			Return retVal
		End Function

		Public Overrides Function GetValueList(ByVal ownerContext As Object) As IValueList
			Dim tool As ToolBase = TryCast(ownerContext, ToolBase)
			If Not tool Is Nothing AndAlso TypeOf tool.UnderlyingTool Is ComboBoxTool Then
				Return DirectCast(tool.UnderlyingTool, ComboBoxTool).ValueList
			End If

			Return MyBase.GetValueList(ownerContext)
		End Function

		Public Overrides Function IsEnabled(ByVal ownerContext As Object) As Boolean
			' SSP 4/2/02
			' Disable editor when we are in the customizing mode.
			'
			If toolbarsManager.Customizing Then
				Return False
			End If

			Dim tool As ToolBase = TryCast(ownerContext, ToolBase)
			If Not tool Is Nothing Then
				' Both the manager and the tool must be enabled.
				Return toolbarsManager.Enabled AndAlso tool.EnabledResolved
			Else
				Return toolbarsManager.Enabled
			End If
		End Function

		Public Overrides Function IsHotTrackingEnabled(ByVal ownerContext As Object) As Boolean
			' SSP 4/2/02
			' Disable editor when we are in the customizing mode.
			'
			If toolbarsManager.Customizing Then
				Return False
			End If

			Dim tool As ToolBase = TryCast(ownerContext, ToolBase)

			' SSP 4/9/02
			' When a toolbar has captured the mouse, only editors of tools on that toolbar
			' can be hot tracked.
			'
			' ------------------------------------------------------------------------------------------
			If Not toolbarsManager.ToolbarWithCapture Is Nothing Then
				' While a toolbar has capture, only tools on that toolbar hot track, and non-tool
				' contexts never do.
				If tool Is Nothing OrElse Not tool.OwnerIsToolbarInternal OrElse tool.OwningToolbarInternal IsNot toolbarsManager.ToolbarWithCapture Then
					Return False
				End If
			End If

			' SSP 7/19/04 - UWT554
			' While a tool is being edited, no other tool is hot tracked.
			'
			If Not toolbarsManager.ToolBeingEdited Is Nothing AndAlso Not toolbarsManager.ToolBeingEdited Is tool Then
				Return False
			End If
			' ------------------------------------------------------------------------------------------

			Return True
		End Function

		Public Overrides Function IsKeyMapped(ByVal keyData As Keys, ByVal element As EmbeddableUIElementBase) As Boolean
			' SSP 4/19/04 - UWT
			' Allow ESC key to be handled by the embedded editor.
			'
			If keyData = Keys.Escape Then
				Return True
			End If

			Return MyBase.IsKeyMapped(keyData, element)
		End Function

		Public Overrides Function IsNullable(ByVal ownerContext As Object) As Boolean
			Dim tool As ToolBase = TryCast(ownerContext, ToolBase)
			If Not tool Is Nothing Then
				Return tool.IsEditValueNullable
			End If
			Return MyBase.IsNullable(ownerContext)
		End Function

		Public Overrides Function IsReadOnly(ByVal ownerContext As Object) As Boolean
			Dim ctxt As TextBoxTool = Nothing
			If TypeOf ownerContext Is ToolBase Then
				ctxt = TryCast(DirectCast(ownerContext, ToolBase).UnderlyingTool, TextBoxTool)
			End If

			If Not ctxt Is Nothing Then
				Return ctxt.Locked
			End If

			Return MyBase.IsReadOnly(ownerContext)
		End Function

		Public Overrides Function MustSelectFromList(ByVal ownerContext As Object) As Boolean
			Dim tool As ToolBase = TryCast(ownerContext, ToolBase)
			If Not tool Is Nothing AndAlso TypeOf tool.UnderlyingTool Is ComboBoxTool Then
				Dim combo As ComboBoxTool = TryCast(tool.UnderlyingTool, ComboBoxTool)
				If Not combo Is Nothing Then
					' Only DropDownList forces selection from the list; other styles defer to the
					' base.
					If combo.DropDownStyle = DropDownStyle.DropDownList Then
						Return True
					End If
				End If
			End If

			Return MyBase.MustSelectFromList(ownerContext)
		End Function

		Public Overrides Function ResolveAppearance(ByVal ownerContext As Object, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, _
				 ByVal area As EmbeddableEditorArea, ByVal hotTracking As Boolean, ByVal customArea As String) As Boolean
			Dim tool As ToolBase = TryCast(ownerContext, ToolBase)
			' Default and Text areas are resolved by the tool, with True passed only for the Text
			' area. The hotTracking argument is ignored in favour of tool.IsActiveTool. Other
			' areas and non-tool contexts go to the base.
			Select Case area
				' SSP 8/15/02 UWT1450
				' Appearance resolution is done by the tool.
				'
				Case EmbeddableEditorArea.Default, _
				   EmbeddableEditorArea.[Text]
					If Not tool Is Nothing Then
						tool.ResolveAppearance( _
								area = EmbeddableEditorArea.[Text], _
								 appearance, requestedProps, tool.IsActiveTool, False)
						Return True
					End If

			End Select

			Return MyBase.ResolveAppearance(ownerContext, appearance, requestedProps, area, hotTracking, customArea)
		End Function

	End Class

#End Region 'EditorOwner Class

End Class

End Namespace
