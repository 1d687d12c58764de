' Builds and services the right-click menu for MDI tabs, and holds the manager's interface
' implementations, control-manager overrides, public custom events and their protected raisers.
' When the tab context menu pops up, OnContextMenuPopup finds the tab under the mouse.
' InitializeTabContextMenu then fills the menu from cached items that GetMenuItem creates on first
' use or refreshes on reuse, and the InitializeContextMenu event lets handlers edit or cancel the
' result. The chosen tab is kept in tabForContextMenu, and OnMenuItemClick later maps the clicked
' item back to its enum slot through GetMenuType and acts on that stored tab. The menuItems array
' is state shared by these methods and indexed by MdiTabMenuItems values; OnMenuItemDisposed
' clears a slot so the next request builds a fresh item.
#Region "Imports"

Imports System
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Security.Permissions
Imports System.Text
Imports System.Windows.Forms

Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.IGControls
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinTabs

#End Region

Namespace Infragistics.Win.UltraWinTabbedMdi

    Partial Public Class UltraTabbedMdiManager
		Inherits UltraComponentControlManagerBase
		Implements IImageListProvider, ISupportInitialize, Infragistics.Shared.IUltraLicensedComponent, ITabbedMdiManager

		'Context menu handling
#Region "Context Menu Methods"

		''' <summary>
		''' Rebuilds the tab context menu for one tab in two passes: it first works out which
		''' commands are allowed, then adds the allowed ones in a fixed order for the requested menu
		''' type. Each command comes from the GetMenuItem cache, so the same MenuItem objects are
		''' placed in the menu again on each call.
		''' </summary>
		Private Sub InitializeTabContextMenu(ByVal tab As MdiTab, ByVal menuType As MdiTabContextMenu)
			' Clearing first is required because the cached items from the previous popup would
			' otherwise stay in the menu. The early return that follows therefore leaves an empty
			' menu for a Nothing tab or a tab without a group.
			Me.TabContextMenu.MenuItems.Clear()

			If tab Is Nothing OrElse tab.TabGroup Is Nothing Then
				Return
			End If

			Dim group As MdiTabGroup = tab.TabGroup
			' The neighbouring leaf groups decide whether the move commands can appear; a Nothing
			' neighbour hides the matching move command.
			Dim leftGroup As MdiTabGroup = group.PreviousLeafTabGroup
			Dim rightGroup As MdiTabGroup = group.NextLeafTabGroup

			Dim showNewHorizontalGroup As Boolean = Me.CanCreateHorizontalGroup
			Dim showNewVerticalGroup As Boolean = Me.CanCreateVerticalGroup
			Dim showMoveRight As Boolean = Not rightGroup Is Nothing
			Dim showMoveLeft As Boolean = Not leftGroup Is Nothing
			Dim showClose As Boolean = tab.SettingsResolved.AllowClose
			Dim showMaximize As Boolean = Me.AllowMaximize

			' With a single tab in the group, both new-group commands are hidden, while the move
			' commands stay possible.
			If group.Tabs.Count = 1 Then
				showNewVerticalGroup = False
				showNewHorizontalGroup = False
			End If

			' Any drag style other than WithinAndAcrossGroups hides all four repositioning
			' commands, leaving only Close, Maximize or Cancel, depending on the menu type.
			If tab.SettingsResolved.AllowDrag <> MdiTabDragStyle.WithinAndAcrossGroups Then
				showMoveRight = False
				showMoveLeft = False
				showNewVerticalGroup = False
				showNewHorizontalGroup = False
			End If

			' A neighbour that exists but whose resolved AllowDrop is False also hides the move
			' into it; the short-circuit test keeps rightGroup from being read when it is Nothing.
			If showMoveRight AndAlso rightGroup.SettingsResolved.AllowDrop = False Then
				showMoveRight = False
			End If

			If showMoveLeft AndAlso leftGroup.SettingsResolved.AllowDrop = False Then
				showMoveLeft = False
			End If

			' Example trace: a group with two tabs, drag style WithinAndAcrossGroups, a right
			' neighbour that allows drops, no left neighbour, AllowClose and AllowMaximize true,
			' and both CanCreate properties true. In Default mode this yields Close, a separator,
			' New Horizontal Group, New Vertical Group, Move To Next Group, a separator and
			' Maximize. In Reposition mode it yields the same three repositioning commands, a
			' separator and Cancel.
			Select Case menuType
				' Reposition mode lists only the repositioning commands and always ends with
				' Cancel. The separator above Cancel is added only when at least one command comes
				' before it, so a menu with nothing to move shows Cancel alone.
				Case MdiTabContextMenu.Reposition
					If showNewHorizontalGroup Then
						Me.TabContextMenu.MenuItems.Add(GetMenuItem(MdiTabMenuItems.NewHorizontalGroup))
					End If

					If showNewVerticalGroup Then
						Me.TabContextMenu.MenuItems.Add(GetMenuItem(MdiTabMenuItems.NewVerticalGroup))
					End If

					If showMoveRight Then
						Me.TabContextMenu.MenuItems.Add(GetMenuItem(MdiTabMenuItems.MoveToNextGroup))
					End If

					If showMoveLeft Then
						Me.TabContextMenu.MenuItems.Add(GetMenuItem(MdiTabMenuItems.MoveToPreviousGroup))
					End If

					If showNewHorizontalGroup OrElse showNewVerticalGroup OrElse showMoveRight OrElse showMoveLeft Then
						Me.TabContextMenu.MenuItems.Add(GetMenuItem(MdiTabMenuItems.CancelSeparator))
					End If

					Me.TabContextMenu.MenuItems.Add(GetMenuItem(MdiTabMenuItems.Cancel))

				' Default mode puts Close first. Its separator is added only when a repositioning
				' command will follow it, so Close is never followed directly by a separator and
				' then Maximize's own separator.
				Case MdiTabContextMenu.Default
					If showClose Then
						Me.TabContextMenu.MenuItems.Add(GetMenuItem(MdiTabMenuItems.Close))

						Dim closeSeparator As MenuItem = GetMenuItem(MdiTabMenuItems.CloseSeparator)

						If showNewHorizontalGroup OrElse showNewVerticalGroup OrElse showMoveRight OrElse showMoveLeft Then
							Me.TabContextMenu.MenuItems.Add(GetMenuItem(MdiTabMenuItems.CloseSeparator))
						End If
					End If

					' The repositioning commands follow in the same order as in Reposition mode.
					If showNewHorizontalGroup Then
						Me.TabContextMenu.MenuItems.Add(GetMenuItem(MdiTabMenuItems.NewHorizontalGroup))
					End If

					If showNewVerticalGroup Then
						Me.TabContextMenu.MenuItems.Add(GetMenuItem(MdiTabMenuItems.NewVerticalGroup))
					End If

					If showMoveRight Then
						Me.TabContextMenu.MenuItems.Add(GetMenuItem(MdiTabMenuItems.MoveToNextGroup))
					End If

					If showMoveLeft Then
						Me.TabContextMenu.MenuItems.Add(GetMenuItem(MdiTabMenuItems.MoveToPreviousGroup))
					End If

					' The Maximize separator depends on the item count at this point, so a menu
					' whose only entry is Maximize has no leading separator.
					If showMaximize Then
						If Me.TabContextMenu.MenuItems.Count > 0 Then
							Me.TabContextMenu.MenuItems.Add(GetMenuItem(MdiTabMenuItems.MaximizeSeparator))
						End If

						Me.TabContextMenu.MenuItems.Add(GetMenuItem(MdiTabMenuItems.Maximize))
					End If
			End Select
		End Sub

		''' <summary>
		''' Reverse lookup: scans the cache for the exact MenuItem reference and returns its array
		''' index cast to MdiTabMenuItems. This works only because GetMenuItem stores each item at
		''' the index equal to its enum value. A Nothing item, an unbuilt cache or an item that is
		''' not cached yields -1 cast to the enum. For that reason OnMenuItemDisposed checks the
		''' result with Enum.IsDefined before it uses the result as an index.
		''' </summary>
		Friend Function GetMenuType(ByVal menuItem As MenuItem) As MdiTabMenuItems
			If Not Me.menuItems Is Nothing AndAlso Not menuItem Is Nothing Then
				Dim i As Integer

				For i = 0 To Me.menuItems.Length - 1
					If Me.menuItems(i) Is menuItem Then
						Return CType(i, MdiTabMenuItems)
					End If
				Next
			End If

			Return CType(-1, MdiTabMenuItems)
		End Function

		''' <summary>
		''' Returns the single cached MenuItem for an enum value. The first call builds it; later
		''' calls refresh its text and, for some items, its image or checked state, so changes to
		''' resource strings, ViewStyle or the maximized state appear the next time the menu is
		''' built.
		''' </summary>
		Private Function GetMenuItem(ByVal menuItem As MdiTabMenuItems) As MenuItem
			If Me.menuItems Is Nothing Then
				' VB array bounds are upper bounds, so GetValues length minus one gives exactly
				' one slot per enum member. For example, ten members give indexes 0 through 9.
				' CInt(menuItem) is a valid index only while the enum values run from zero without
				' gaps.
				Me.menuItems = New MenuItem(System.Enum.GetValues(GetType(MdiTabMenuItems)).Length - 1) {}
			End If

			Dim index As Integer = CInt(menuItem)

			' On first use, each separator is built as a plain "-" item with no click handler.
			' Each command item gets the shared MenuItemClickHandler, and OnMenuItemClick tells
			' the commands apart with GetMenuType.
			If Me.menuItems(index) Is Nothing Then
				Select Case menuItem
					Case MdiTabMenuItems.Close
						Me.menuItems(index) = New IGMenuItem(SR.GetString(Nothing, "MenuItemClose"), Me.MenuItemClickHandler)

					Case MdiTabMenuItems.CloseSeparator
						Me.menuItems(index) = New IGMenuItem("-")

					Case MdiTabMenuItems.NewHorizontalGroup
						Me.menuItems(index) = New IGMenuItem(SR.GetString(Nothing, "MenuItemNewHorizontalGroup"), Me.MenuItemClickHandler)
						DirectCast(Me.menuItems(index), IGMenuItem).Image = Me.NewHorizontalGroupImage

					Case MdiTabMenuItems.NewVerticalGroup
						Me.menuItems(index) = New IGMenuItem(SR.GetString(Nothing, "MenuItemNewVerticalGroup"), Me.MenuItemClickHandler)

						' The vertical-group image depends on ViewStyle; the reuse branch below
						' assigns it again so that a change of ViewStyle appears on a later popup.
						If Me.ViewStyle = ViewStyle.VisualStudio2005 Then
							DirectCast(Me.menuItems(index), IGMenuItem).Image = Me.NewVerticalGroupImageVS2005
						Else
							DirectCast(Me.menuItems(index), IGMenuItem).Image = Me.NewVerticalGroupImage
						End If

					Case MdiTabMenuItems.MoveToNextGroup
						Me.menuItems(index) = New IGMenuItem(SR.GetString(Nothing, "MenuItemMoveToNextGroup"), Me.MenuItemClickHandler)

					Case MdiTabMenuItems.MoveToPreviousGroup
						Me.menuItems(index) = New IGMenuItem(SR.GetString(Nothing, "MenuItemMoveToPreviousGroup"), Me.MenuItemClickHandler)

					Case MdiTabMenuItems.CancelSeparator
						Me.menuItems(index) = New IGMenuItem("-")

					Case MdiTabMenuItems.Cancel
						Me.menuItems(index) = New IGMenuItem(SR.GetString(Nothing, "MenuItemCancel"), Me.MenuItemClickHandler)

					Case MdiTabMenuItems.Maximize
						Me.menuItems(index) = New IGMenuItem(SR.GetString(Nothing, "MenuItemMaximize"), Me.MenuItemClickHandler)
						' Checked reflects IsActiveTabGroupMaximized when the item is fetched,
						' which is when the menu is built for a popup.
						Me.menuItems(index).Checked = Me.IsActiveTabGroupMaximized

					Case MdiTabMenuItems.MaximizeSeparator
						Me.menuItems(index) = New IGMenuItem("-")
				End Select

				' The Disposed hook lets OnMenuItemDisposed clear this slot, so the next request
				' builds a new item instead of returning the disposed one. The hook is attached
				' only here, on creation, so each item gets it once.
				AddHandler Me.menuItems(index).Disposed, Me.MenuItemDisposedHandler
			Else
				' Reuse path: command text is read from resources again on each call, and
				' separators need no refresh.
				Select Case menuItem
					Case MdiTabMenuItems.Close
						Me.menuItems(index).Text = SR.GetString(Nothing, "MenuItemClose")

					Case MdiTabMenuItems.NewHorizontalGroup
						Me.menuItems(index).Text = SR.GetString(Nothing, "MenuItemNewHorizontalGroup")

					Case MdiTabMenuItems.NewVerticalGroup
						If Me.ViewStyle = ViewStyle.VisualStudio2005 Then
							DirectCast(Me.menuItems(index), IGMenuItem).Image = Me.NewVerticalGroupImageVS2005
						Else
							DirectCast(Me.menuItems(index), IGMenuItem).Image = Me.NewVerticalGroupImage
						End If

						Me.menuItems(index).Text = SR.GetString(Nothing, "MenuItemNewVerticalGroup")

					Case MdiTabMenuItems.MoveToNextGroup
						Me.menuItems(index).Text = SR.GetString(Nothing, "MenuItemMoveToNextGroup")

					Case MdiTabMenuItems.MoveToPreviousGroup
						Me.menuItems(index).Text = SR.GetString(Nothing, "MenuItemMoveToPreviousGroup")

					Case MdiTabMenuItems.Cancel
						Me.menuItems(index).Text = SR.GetString(Nothing, "MenuItemCancel")

					Case MdiTabMenuItems.Maximize
						Me.menuItems(index).Text = SR.GetString(Nothing, "MenuItemMaximize")
						Me.menuItems(index).Checked = Me.IsActiveTabGroupMaximized
				End Select
			End If

			Return Me.menuItems(index)
		End Function

		''' <summary>
		''' Popup handler that ties the menu to the tab under the cursor. The ignoreContextMenuPopup
		''' flag lets other code skip this work entirely. A popup from any other menu clears
		''' tabForContextMenu, so a later item click does not act on a tab chosen earlier.
		''' </summary>
		Private Sub OnContextMenuPopup(ByVal sender As Object, ByVal e As EventArgs)
			If Me.ignoreContextMenuPopup Then
				Return
			End If

			If sender Is Me._tabContextMenu Then
				' Control.MousePosition is in screen coordinates, so TabFromPoint is given a
				' screen point here.
				Dim tab As MdiTab = Me.TabFromPoint(Control.MousePosition)

				' A right-click that does not land on a tab leaves the menu empty.
				If tab Is Nothing Then
					Me._tabContextMenu.MenuItems.Clear()
					Return
				End If

				Me.InitializeTabContextMenu(tab, MdiTabContextMenu.Default)

				' A tab with a custom implementation adjusts the standard items before the public
				' event is raised, so event handlers see its changes.
				Dim customMenuTab As ICustomMdiTab = tab.CustomMdiTab

				If Not customMenuTab Is Nothing Then
					customMenuTab.InitializeMenu(Me.TabContextMenu)
				End If

				' The tab is stored before the event is raised. OnMenuItemClick later acts on this
				' stored tab, not on whatever is under the mouse at click time.
				Me.tabForContextMenu = tab

				Dim args As New MdiTabContextMenuEventArgs(Me, tab, Me.TabContextMenu, MdiTabContextMenu.Default)
				' Handlers receive the live menu and may change its items; setting Cancel empties
				' the whole menu, including any items added by a custom tab.
				Me.InvokeEvent(TabbedMdiEventIds.InitializeContextMenu, args)

				If args.Cancel Then
					Me.TabContextMenu.MenuItems.Clear()
				End If
			Else
				Me.tabForContextMenu = Nothing
			End If
		End Sub

		''' <summary>
		''' Shared click handler for the cached command items. It finds the command from the
		''' sender's cache slot and applies it to the tab captured at popup. After a move or a
		''' new-group command, the tab is activated again when CanActivate allows it. Cancel has an
		''' empty case; Maximize toggles the maximized state of the active tab group.
		''' </summary>
		Private Sub OnMenuItemClick(ByVal sender As Object, ByVal e As EventArgs)
			If Me.tabForContextMenu Is Nothing Then
				Return
			End If

			' TryCast gives Nothing for a sender that is not a MenuItem, and GetMenuType then
			' returns the not-found value, which matches none of the cases below.
			Dim menuItem As MdiTabMenuItems = Me.GetMenuType(TryCast(sender, MenuItem))
			Dim tab As MdiTab = Me.tabForContextMenu

			If tab Is Nothing Then
				Return
			End If

			Select Case menuItem
				Case MdiTabMenuItems.Close
					tab.Close()

				Case MdiTabMenuItems.MoveToNextGroup
					' The target group is read from the tab's current group at click time; the
					' neighbour and AllowDrop checks were made when the menu was built.
					Me.MoveToGroup(tab, tab.TabGroup.NextLeafTabGroup)

					If tab.CanActivate Then
						tab.Activate()
					End If

				Case MdiTabMenuItems.MoveToPreviousGroup
					Me.MoveToGroup(tab, tab.TabGroup.PreviousLeafTabGroup)

					If tab.CanActivate Then
						tab.Activate()
					End If

				Case MdiTabMenuItems.NewHorizontalGroup
					' Both new-group commands place the new group after the tab's current group
					' and differ only in orientation.
					Me.MoveToNewGroup(tab, tab.TabGroup, RelativePosition.After, Orientation.Horizontal)

					If tab.CanActivate Then
						tab.Activate()
					End If

				Case MdiTabMenuItems.NewVerticalGroup
					Me.MoveToNewGroup(tab, tab.TabGroup, RelativePosition.After, Orientation.Vertical)

					If tab.CanActivate Then
						tab.Activate()
					End If

				Case MdiTabMenuItems.Cancel

				Case MdiTabMenuItems.Maximize
					' Flips the current state; the item's Checked mark was set from the old state
					' when the menu was built.
					Me.IsActiveTabGroupMaximized = Not Me.IsActiveTabGroupMaximized
			End Select
		End Sub

		''' <summary>
		''' Cleanup run when a cached item is disposed. It first removes its own Disposed hook. It
		''' then removes the click handler, unless the manager itself is being disposed. Finally it
		''' clears the cache slot, so GetMenuItem builds a fresh item next time. GetMenuType must
		''' run before the slot is cleared, because it finds the index by scanning the array.
		''' </summary>
		Private Sub OnMenuItemDisposed(ByVal sender As Object, ByVal e As EventArgs)
			Dim menuItem As MenuItem = TryCast(sender, MenuItem)

			If Not menuItem Is Nothing Then
				RemoveHandler menuItem.Disposed, Me.MenuItemDisposedHandler

				If Not Me.IsDisposing Then
					Try
						RemoveHandler menuItem.Click, Me.MenuItemClickHandler
					Catch ex As NullReferenceException
						'Ignore this Exception as the object that we were registering for the Click
						' event on if Nothing.  We just want to make sure that we do not have a 
						' NullReferenceException occur which would leave this thread running in 
						' the background.
					End Try
				End If

				Dim menuType As MdiTabMenuItems = Me.GetMenuType(menuItem)

				' IsDefined guards against the not-found result before that result is used as an
				' array index.
				If [Enum].IsDefined(GetType(MdiTabMenuItems), menuType) Then
					Me.menuItems(CInt(menuType)) = Nothing
				End If
			End If
		End Sub

#End Region 'Context Menu Methods

		'Manager Level implementation
		Private ReadOnly Property CanSetAllowDrop() As Boolean
			Get
				' Drag-and-drop registration requires a single-threaded apartment thread. Design
				' mode is also excluded, so AllowDrop is changed only at run time on an STA
				' thread.
				Return Not Me.DesignMode AndAlso Threading.Thread.CurrentThread.ApartmentState = Threading.ApartmentState.STA
			End Get
		End Property

		''' <summary>
		''' Applies one AllowDrop value to every existing tab group control. It does nothing while
		''' initializing, in design mode, or when CanSetAllowDrop is false.
		''' </summary>
		Private Sub InitializeAllowDrop(ByVal value As Boolean)
			If Me.IsInitializing OrElse Me.DesignMode Then
				Return
			End If

			If Not Me.CanSetAllowDrop Then
				Return
			End If

			For Each groupControl As MdiTabGroupControl In Me.TabGroupControls.Values
				groupControl.AllowDrop = value
			Next
		End Sub

#Region "IImageListProvider Implementation"

		''' <summary>
		''' Exposes the imageList field through IImageListProvider without adding a public member.
		''' </summary>
		Private ReadOnly Property iImageList() As ImageList Implements IImageListProvider.ImageList
			Get
				Return Me.imageList
			End Get
		End Property

#End Region 'IImageListProvider Implementation

#Region "ISupportInitialize Implementation"

		'This is implemented using explicit implementation, so that that it doesn't show up in the
		'public API (or its intellisense) which can be confusing.
		Private Sub ISupportInitialise_BeginInit() Implements ISupportInitialize.BeginInit
			' The initializing flag is set before OnBeginInit runs, so code reached from there
			' already sees initialization in progress.
			Me._isInitializing = True
			Me.OnBeginInit()
		End Sub

		Private Sub ISupportInitialise_EndInit() Implements ISupportInitialize.EndInit
			' The flag is cleared before HookMdiParent and OnEndInit run, so both run as normal,
			' non-initializing code once all properties have been assigned.
			Me._isInitializing = False
			Me.HookMdiParent()
			Me.OnEndInit()
		End Sub

#End Region 'ISupportInitialize Implementation

#Region "IUltraLicensedComponent Members"

		''' <summary>
		''' Design-time-only entry: the getter always returns Nothing. The attributes hide it from
		''' the code editor and from serialization, and attach an editor so the property grid can
		''' open the about dialog.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Never), _
		DesignOnly(True), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		LocalizedCategory("LC_Design"), _
		Editor(GetType(AboutDialogEditor), GetType(UITypeEditor)), _
		MergableProperty(False), _
		ParenthesizePropertyName(True), _
		LocalizedDescription("LD_MenuItemInfo_P_About")> _
		Public ReadOnly Property About() As Object
			Get
				Return Nothing
			End Get
		End Property

		''' <summary>
		''' Returns the license field through IUltraLicensedComponent.
		''' </summary>
		Private ReadOnly Property iLicense() As Infragistics.Shared.UltraLicense Implements IUltraLicensedComponent.License
			Get
				Return Me.license
			End Get
		End Property

#End Region 'IUltraLicensedComponent Members

#Region "ITabbedMdiManager Implementation"

		''' <summary>
		''' Forwards the interface's Enabled to the public Enabled property for both reading and
		''' writing.
		''' </summary>
		Private Property iEnabled() As Boolean Implements ITabbedMdiManager.Enabled
			Get
				Return Me.Enabled
			End Get
			Set(ByVal value As Boolean)
				Me.Enabled = value
			End Set
		End Property

		Private ReadOnly Property iMdiParent() As Form Implements ITabbedMdiManager.MdiParent
			Get
				Return Me.MdiParent
			End Get
		End Property

#End Region 'ITabbedMdiManager Implementation

#Region "ControlBase overrides"

		''' <summary>
		''' Reading passes through to the base. Setting Visible always throws NotSupportedException,
		''' as ChangeControlsVisibleState does below.
		''' </summary>
		<Browsable(False), _
		EditorBrowsable(EditorBrowsableState.Never)> _
		Public Overrides Property Visible() As Boolean
			Get
				Return MyBase.Visible
			End Get
			Set(ByVal value As Boolean)
				Throw New NotSupportedException(SR.GetString(Nothing, "LE_V2_Exception_48"))
			End Set
		End Property
#End Region 'ControlBase overrides

#Region "ControlManagerBase"

		''' <summary>
		''' Both overrides delegate to the four-flag InvalidateControls overload and differ only in
		''' the first flag: True for DirtyChildElements, False for plain invalidation.
		''' </summary>
		Protected Overrides Sub InvalidateControls()
			Me.InvalidateControls(False, True, True, True)
		End Sub

		Protected Overrides Sub DirtyChildElements()
			Me.InvalidateControls(True, True, True, True)
		End Sub

		Protected Overrides Sub ChangeControlsVisibleState()
			Throw New NotSupportedException(SR.GetString(Nothing, "LE_V2_Exception_48"))
		End Sub

		''' <summary>
		''' Switches between the tabbed layout and ordinary MDI. It returns at once while
		''' initializing. Enabling builds the layout in order: tab forms, group controls, splitters,
		''' border style, and finally position and size. Disabling tears it down in reverse,
		''' removing splitters before group controls, then calls InitializeMdiTabForms with True and
		''' updates the border style.
		''' </summary>
		Protected Overrides Sub ChangeControlsEnabledState()
			If Me.IsInitializing Then
				Return
			End If

			If Me.Enabled Then
				' The tab forms are prepared with False before any group control exists; the
				' disabled branch passes True after the controls are gone.
				Me.InitializeMdiTabForms(False)
				Me.CreateTabGroupControls()

				Me.CreateSplitterControls()
				Me.UpdateBorderStyle()

				Me.PositionAndSizeTabGroups()
			Else
				' clear out the splitters
				Me.RemoveSplitterControls()

				Me.RemoveTabGroupControls()
				Me.InitializeMdiTabForms(True)

				Me.UpdateBorderStyle()
				' With the tab groups removed, the MDI children are arranged with the standard
				' cascade layout of the client area.
				Me.mdiClient.LayoutMdi(MdiLayout.Cascade)
			End If
		End Sub

		''' <summary>
		''' After the base ends the update batch, the tab groups are always positioned and sized
		''' again, whatever the invalidate argument.
		''' </summary>
		Public Overrides Sub EndUpdate(ByVal invalidate As Boolean)
			MyBase.EndUpdate(invalidate)

			Me.PositionAndSizeTabGroups()
		End Sub

		Protected Overrides Sub OnPropertyChanged(ByVal e As Infragistics.Win.PropertyChangedEventArgs)
			' Only TabbedMdiPropertyIds values get extra handling here. A SplitterAppearance
			' change invalidates with the last flag False. The base handler runs afterwards in
			' every case.
			If TypeOf e.ChangeInfo.PropId Is TabbedMdiPropertyIds Then
				Dim id As TabbedMdiPropertyIds = CType(e.ChangeInfo.PropId, TabbedMdiPropertyIds)

				Select Case id
					Case TabbedMdiPropertyIds.SplitterAppearance
						Me.InvalidateControls(False, True, True, False)

				End Select
			End If
			MyBase.OnPropertyChanged(e)
		End Sub
#End Region 'ControlManagerBase

#Region "Events"

		''' <summary>
		''' Each public event keeps its handlers in the component's Events list under a shared
		''' static key, so there is no delegate field per event. The RaiseEvent block casts the
		''' combined delegate stored under that key and makes the call only when a delegate is
		''' registered.
		''' </summary>
		<LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_UltraTabbedMdiManager_E_InitializeContextMenu")> _
		Public Custom Event InitializeContextMenu As MdiTabContextMenuEventHandler
			AddHandler(ByVal value As MdiTabContextMenuEventHandler)
				Me.Events.AddHandler(UltraTabbedMdiManager.EventInitializeContextMenu, value)
			End AddHandler
			RemoveHandler(ByVal value As MdiTabContextMenuEventHandler)
				Me.Events.RemoveHandler(UltraTabbedMdiManager.EventInitializeContextMenu, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As MdiTabContextMenuEventArgs)
				Dim eh As MdiTabContextMenuEventHandler = CType(Me.Events(UltraTabbedMdiManager.EventInitializeContextMenu), MdiTabContextMenuEventHandler)
				If Not eh Is Nothing Then eh(sender, e)
			End RaiseEvent
		End Event

		<LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraTabbedMdiManager_E_InitializeTab")> _
		Public Custom Event InitializeTab As MdiTabEventHandler
			AddHandler(ByVal value As MdiTabEventHandler)
				Me.Events.AddHandler(UltraTabbedMdiManager.EventInitializeTab, value)
			End AddHandler
			RemoveHandler(ByVal value As MdiTabEventHandler)
				Me.Events.RemoveHandler(UltraTabbedMdiManager.EventInitializeTab, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As MdiTabEventArgs)
				Dim eh As MdiTabEventHandler = CType(Me.Events(UltraTabbedMdiManager.EventInitializeTab), MdiTabEventHandler)
				If Not eh Is Nothing Then eh(sender, e)
			End RaiseEvent
		End Event

		<LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraTabbedMdiManager_E_InitializeTabGroup")> _
		Public Custom Event InitializeTabGroup As MdiTabGroupEventHandler
			AddHandler(ByVal value As MdiTabGroupEventHandler)
				Me.Events.AddHandler(UltraTabbedMdiManager.EventInitializeTabGroup, value)
			End AddHandler
			RemoveHandler(ByVal value As MdiTabGroupEventHandler)
				Me.Events.RemoveHandler(UltraTabbedMdiManager.EventInitializeTabGroup, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As MdiTabGroupEventArgs)
				Dim eh As MdiTabGroupEventHandler = CType(Me.Events(UltraTabbedMdiManager.EventInitializeTabGroup), MdiTabGroupEventHandler)
				If Not eh Is Nothing Then eh(sender, e)
			End RaiseEvent
		End Event

		<LocalizedCategory("LC_Data"), LocalizedDescription("LD_UltraTabbedMdiManager_E_RestoreTab")> _
		Public Custom Event RestoreTab As RestoreTabEventHandler
			AddHandler(ByVal value As RestoreTabEventHandler)
				Me.Events.AddHandler(UltraTabbedMdiManager.EventRestoreTab, value)
			End AddHandler
			RemoveHandler(ByVal value As RestoreTabEventHandler)
				Me.Events.RemoveHandler(UltraTabbedMdiManager.EventRestoreTab, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As RestoreTabEventArgs)
				Dim eh As RestoreTabEventHandler = CType(Me.Events(UltraTabbedMdiManager.EventRestoreTab), RestoreTabEventHandler)
				If Not eh Is Nothing Then eh(sender, e)
			End RaiseEvent
		End Event

		''' <summary>
		''' TabClosing, TabDragging and TabSelecting use CancelableMdiTabEventArgs, so their
		''' handlers receive arguments they can mark as cancelled; what a cancel does is up to the
		''' raising code.
		''' </summary>
		<LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_UltraTabbedMdiManager_E_TabClosing")> _
		Public Custom Event TabClosing As CancelableMdiTabEventHandler
			AddHandler(ByVal value As CancelableMdiTabEventHandler)
				Me.Events.AddHandler(UltraTabbedMdiManager.EventTabClosing, value)
			End AddHandler
			RemoveHandler(ByVal value As CancelableMdiTabEventHandler)
				Me.Events.RemoveHandler(UltraTabbedMdiManager.EventTabClosing, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As CancelableMdiTabEventArgs)
				Dim eh As CancelableMdiTabEventHandler = CType(Me.Events(UltraTabbedMdiManager.EventTabClosing), CancelableMdiTabEventHandler)
				If Not eh Is Nothing Then eh(sender, e)
			End RaiseEvent
		End Event

		<LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_UltraTabbedMdiManager_E_TabClosed")> _
		Public Custom Event TabClosed As MdiTabEventHandler
			AddHandler(ByVal value As MdiTabEventHandler)
				Me.Events.AddHandler(UltraTabbedMdiManager.EventTabClosed, value)
			End AddHandler
			RemoveHandler(ByVal value As MdiTabEventHandler)
				Me.Events.RemoveHandler(UltraTabbedMdiManager.EventTabClosed, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As MdiTabEventArgs)
				Dim eh As MdiTabEventHandler = CType(Me.Events(UltraTabbedMdiManager.EventTabClosed), MdiTabEventHandler)
				If Not eh Is Nothing Then eh(sender, e)
			End RaiseEvent
		End Event

		<LocalizedCategory("LC_DragDrop"), LocalizedDescription("LD_UltraTabbedMdiManager_E_TabDragging")> _
		Public Custom Event TabDragging As CancelableMdiTabEventHandler
			AddHandler(ByVal value As CancelableMdiTabEventHandler)
				Me.Events.AddHandler(UltraTabbedMdiManager.EventTabDragging, value)
			End AddHandler
			RemoveHandler(ByVal value As CancelableMdiTabEventHandler)
				Me.Events.RemoveHandler(UltraTabbedMdiManager.EventTabDragging, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As CancelableMdiTabEventArgs)
				Dim eh As CancelableMdiTabEventHandler = CType(Me.Events(UltraTabbedMdiManager.EventTabDragging), CancelableMdiTabEventHandler)
				If Not eh Is Nothing Then eh(sender, e)
			End RaiseEvent
		End Event

		<LocalizedCategory("LC_DragDrop"), LocalizedDescription("LD_UltraTabbedMdiManager_E_TabDropped")> _
		Public Custom Event TabDropped As MdiTabDroppedEventHandler
			AddHandler(ByVal value As MdiTabDroppedEventHandler)
				Me.Events.AddHandler(UltraTabbedMdiManager.EventTabDropped, value)
			End AddHandler
			RemoveHandler(ByVal value As MdiTabDroppedEventHandler)
				Me.Events.RemoveHandler(UltraTabbedMdiManager.EventTabDropped, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As MdiTabDroppedEventArgs)
				Dim eh As MdiTabDroppedEventHandler = CType(Me.Events(UltraTabbedMdiManager.EventTabDropped), MdiTabDroppedEventHandler)
				If Not eh Is Nothing Then eh(sender, e)
			End RaiseEvent
		End Event

		<LocalizedCategory("LC_DragDrop"), LocalizedDescription("LD_UltraTabbedMdiManager_E_TabDragOver")> _
		Public Custom Event TabDragOver As MdiTabDragOverEventHandler
			AddHandler(ByVal value As MdiTabDragOverEventHandler)
				Me.Events.AddHandler(UltraTabbedMdiManager.EventTabDragOver, value)
			End AddHandler
			RemoveHandler(ByVal value As MdiTabDragOverEventHandler)
				Me.Events.RemoveHandler(UltraTabbedMdiManager.EventTabDragOver, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As MdiTabDragOverEventArgs)
				Dim eh As MdiTabDragOverEventHandler = CType(Me.Events(UltraTabbedMdiManager.EventTabDragOver), MdiTabDragOverEventHandler)
				If Not eh Is Nothing Then eh(sender, e)
			End RaiseEvent
		End Event

		<LocalizedCategory("LC_Layout"), LocalizedDescription("LD_UltraTabbedMdiManager_E_TabGroupResizing")> _
		Public Custom Event TabGroupResizing As MdiTabGroupResizingEventHandler
			AddHandler(ByVal value As MdiTabGroupResizingEventHandler)
				Me.Events.AddHandler(UltraTabbedMdiManager.EventTabGroupResizing, value)
			End AddHandler
			RemoveHandler(ByVal value As MdiTabGroupResizingEventHandler)
				Me.Events.RemoveHandler(UltraTabbedMdiManager.EventTabGroupResizing, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As MdiTabGroupResizingEventArgs)
				Dim eh As MdiTabGroupResizingEventHandler = CType(Me.Events(UltraTabbedMdiManager.EventTabGroupResizing), MdiTabGroupResizingEventHandler)
				If Not eh Is Nothing Then eh(sender, e)
			End RaiseEvent
		End Event

		<LocalizedCategory("LC_Layout"), LocalizedDescription("LD_UltraTabbedMdiManager_E_TabGroupResized")> _
		Public Custom Event TabGroupResized As MdiTabGroupResizedEventHandler
			AddHandler(ByVal value As MdiTabGroupResizedEventHandler)
				Me.Events.AddHandler(UltraTabbedMdiManager.EventTabGroupResized, value)
			End AddHandler
			RemoveHandler(ByVal value As MdiTabGroupResizedEventHandler)
				Me.Events.RemoveHandler(UltraTabbedMdiManager.EventTabGroupResized, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As MdiTabGroupResizedEventArgs)
				Dim eh As MdiTabGroupResizedEventHandler = CType(Me.Events(UltraTabbedMdiManager.EventTabGroupResized), MdiTabGroupResizedEventHandler)
				If Not eh Is Nothing Then eh(sender, e)
			End RaiseEvent
		End Event

		<LocalizedCategory("LC_Layout"), LocalizedDescription("LD_UltraTabbedMdiManager_E_TabGroupScrolling")> _
		Public Custom Event TabGroupScrolling As MdiTabGroupScrollingEventHandler
			AddHandler(ByVal value As MdiTabGroupScrollingEventHandler)
				Me.Events.AddHandler(UltraTabbedMdiManager.EventTabGroupScrolling, value)
			End AddHandler
			RemoveHandler(ByVal value As MdiTabGroupScrollingEventHandler)
				Me.Events.RemoveHandler(UltraTabbedMdiManager.EventTabGroupScrolling, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As MdiTabGroupScrollingEventArgs)
				Dim eh As MdiTabGroupScrollingEventHandler = CType(Me.Events(UltraTabbedMdiManager.EventTabGroupScrolling), MdiTabGroupScrollingEventHandler)
				If Not eh Is Nothing Then eh(sender, e)
			End RaiseEvent
		End Event

		<LocalizedCategory("LC_Layout"), LocalizedDescription("LD_UltraTabbedMdiManager_E_TabGroupScrolled")> _
		Public Custom Event TabGroupScrolled As MdiTabGroupScrolledEventHandler
			AddHandler(ByVal value As MdiTabGroupScrolledEventHandler)
				Me.Events.AddHandler(UltraTabbedMdiManager.EventTabGroupScrolled, value)
			End AddHandler
			RemoveHandler(ByVal value As MdiTabGroupScrolledEventHandler)
				Me.Events.RemoveHandler(UltraTabbedMdiManager.EventTabGroupScrolled, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As MdiTabGroupScrolledEventArgs)
				Dim eh As MdiTabGroupScrolledEventHandler = CType(Me.Events(UltraTabbedMdiManager.EventTabGroupScrolled), MdiTabGroupScrolledEventHandler)
				If Not eh Is Nothing Then eh(sender, e)
			End RaiseEvent
		End Event

		<LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraTabbedMdiManager_E_TabSelecting")> _
		Public Custom Event TabSelecting As CancelableMdiTabEventHandler
			AddHandler(ByVal value As CancelableMdiTabEventHandler)
				Me.Events.AddHandler(UltraTabbedMdiManager.EventTabSelecting, value)
			End AddHandler
			RemoveHandler(ByVal value As CancelableMdiTabEventHandler)
				Me.Events.RemoveHandler(UltraTabbedMdiManager.EventTabSelecting, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As CancelableMdiTabEventArgs)
				Dim eh As CancelableMdiTabEventHandler = CType(Me.Events(UltraTabbedMdiManager.EventTabSelecting), CancelableMdiTabEventHandler)
				If Not eh Is Nothing Then eh(sender, e)
			End RaiseEvent
		End Event

		<LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraTabbedMdiManager_E_TabSelected")> _
		Public Custom Event TabSelected As MdiTabEventHandler
			AddHandler(ByVal value As MdiTabEventHandler)
				Me.Events.AddHandler(UltraTabbedMdiManager.EventTabSelected, value)
			End AddHandler
			RemoveHandler(ByVal value As MdiTabEventHandler)
				Me.Events.RemoveHandler(UltraTabbedMdiManager.EventTabSelected, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As MdiTabEventArgs)
				Dim eh As MdiTabEventHandler = CType(Me.Events(UltraTabbedMdiManager.EventTabSelected), MdiTabEventHandler)
				If Not eh Is Nothing Then eh(sender, e)
			End RaiseEvent
		End Event

		<LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraTabbedMdiManager_E_TabDisplaying")> _
		Public Custom Event TabDisplaying As MdiTabEventHandler
			AddHandler(ByVal value As MdiTabEventHandler)
				Me.Events.AddHandler(UltraTabbedMdiManager.EventTabDisplaying, value)
			End AddHandler
			RemoveHandler(ByVal value As MdiTabEventHandler)
				Me.Events.RemoveHandler(UltraTabbedMdiManager.EventTabDisplaying, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As MdiTabEventArgs)
				Dim eh As MdiTabEventHandler = CType(Me.Events(UltraTabbedMdiManager.EventTabDisplaying), MdiTabEventHandler)
				If Not eh Is Nothing Then eh(sender, e)
			End RaiseEvent
		End Event

		<LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraTabbedMdiManager_E_TabDisplayed")> _
		Public Custom Event TabDisplayed As MdiTabEventHandler
			AddHandler(ByVal value As MdiTabEventHandler)
				Me.Events.AddHandler(UltraTabbedMdiManager.EventTabDisplayed, value)
			End AddHandler
			RemoveHandler(ByVal value As MdiTabEventHandler)
				Me.Events.RemoveHandler(UltraTabbedMdiManager.EventTabDisplayed, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As MdiTabEventArgs)
				Dim eh As MdiTabEventHandler = CType(Me.Events(UltraTabbedMdiManager.EventTabDisplayed), MdiTabEventHandler)
				If Not eh Is Nothing Then eh(sender, e)
			End RaiseEvent
		End Event

		<LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_UltraTabbedMdiManager_E_TabMoving")> _
		Public Custom Event TabMoving As MdiTabMovingEventHandler
			AddHandler(ByVal value As MdiTabMovingEventHandler)
				Me.Events.AddHandler(UltraTabbedMdiManager.EventTabMoving, value)
			End AddHandler
			RemoveHandler(ByVal value As MdiTabMovingEventHandler)
				Me.Events.RemoveHandler(UltraTabbedMdiManager.EventTabMoving, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As MdiTabMovingEventArgs)
				Dim eh As MdiTabMovingEventHandler = CType(Me.Events(UltraTabbedMdiManager.EventTabMoving), MdiTabMovingEventHandler)
				If Not eh Is Nothing Then eh(sender, e)
			End RaiseEvent
		End Event

		<LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_UltraTabbedMdiManager_E_TabMoved")> _
		Public Custom Event TabMoved As MdiTabEventHandler
			AddHandler(ByVal value As MdiTabEventHandler)
				Me.Events.AddHandler(UltraTabbedMdiManager.EventTabMoved, value)
			End AddHandler
			RemoveHandler(ByVal value As MdiTabEventHandler)
				Me.Events.RemoveHandler(UltraTabbedMdiManager.EventTabMoved, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As MdiTabEventArgs)
				Dim eh As MdiTabEventHandler = CType(Me.Events(UltraTabbedMdiManager.EventTabMoved), MdiTabEventHandler)
				If Not eh Is Nothing Then eh(sender, e)
			End RaiseEvent
		End Event

		<LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_UltraTabbedMdiManager_E_SplitterDragging")> _
		Public Custom Event SplitterDragging As MdiSplitterDraggingEventHandler
			AddHandler(ByVal value As MdiSplitterDraggingEventHandler)
				Me.Events.AddHandler(UltraTabbedMdiManager.EventSplitterDragging, value)
			End AddHandler
			RemoveHandler(ByVal value As MdiSplitterDraggingEventHandler)
				Me.Events.RemoveHandler(UltraTabbedMdiManager.EventSplitterDragging, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As MdiSplitterDraggingEventArgs)
				Dim eh As MdiSplitterDraggingEventHandler = CType(Me.Events(UltraTabbedMdiManager.EventSplitterDragging), MdiSplitterDraggingEventHandler)
				If Not eh Is Nothing Then eh(sender, e)
			End RaiseEvent
		End Event

		<LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_UltraTabbedMdiManager_E_SplitterDragged")> _
		Public Custom Event SplitterDragged As MdiTabGroupEventHandler
			AddHandler(ByVal value As MdiTabGroupEventHandler)
				Me.Events.AddHandler(UltraTabbedMdiManager.EventSplitterDragged, value)
			End AddHandler
			RemoveHandler(ByVal value As MdiTabGroupEventHandler)
				Me.Events.RemoveHandler(UltraTabbedMdiManager.EventSplitterDragged, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As MdiTabGroupEventArgs)
				Dim eh As MdiTabGroupEventHandler = CType(Me.Events(UltraTabbedMdiManager.EventSplitterDragged), MdiTabGroupEventHandler)
				If Not eh Is Nothing Then eh(sender, e)
			End RaiseEvent
		End Event

		<LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_UltraTabbedMdiManager_E_StoreTab")> _
		Public Custom Event StoreTab As StoreTabEventHandler
			AddHandler(ByVal value As StoreTabEventHandler)
				Me.Events.AddHandler(UltraTabbedMdiManager.EventStoreTab, value)
			End AddHandler
			RemoveHandler(ByVal value As StoreTabEventHandler)
				Me.Events.RemoveHandler(UltraTabbedMdiManager.EventStoreTab, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As StoreTabEventArgs)
				Dim eh As StoreTabEventHandler = CType(Me.Events(UltraTabbedMdiManager.EventStoreTab), StoreTabEventHandler)
				If Not eh Is Nothing Then eh(sender, e)
			End RaiseEvent
		End Event

		<LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_UltraTabbedMdiManager_E_TabActivated")> _
		Public Custom Event TabActivated As MdiTabEventHandler
			AddHandler(ByVal value As MdiTabEventHandler)
				Me.Events.AddHandler(UltraTabbedMdiManager.EventTabActivated, value)
			End AddHandler
			RemoveHandler(ByVal value As MdiTabEventHandler)
				Me.Events.RemoveHandler(UltraTabbedMdiManager.EventTabActivated, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As MdiTabEventArgs)
				Dim eh As MdiTabEventHandler = CType(Me.Events(UltraTabbedMdiManager.EventTabActivated), MdiTabEventHandler)
				If Not eh Is Nothing Then eh(sender, e)
			End RaiseEvent
		End Event

#End Region 'Events

#Region "Event Methods"


		''' <summary>
		''' Runs the base mouse-enter handling only when the event manager allows this event id. The
		''' in-progress count is raised before the base call and lowered in Finally, so it is
		''' restored even when the base throws. A Nothing argument throws ArgumentException, but
		''' only when the event is allowed to fire.
		''' </summary>
		Protected Overrides Sub OnMouseEnterElement(ByVal e As Infragistics.Win.UIElementEventArgs)
			If EventManager.CanFireEvent(TabbedMdiEventIds.MouseEnterElement) Then
				If e Is Nothing Then Throw New ArgumentException(SR.GetString(Nothing, "LE_V2_Exception_50"))

				EventManager.IncrementInProgress(TabbedMdiEventIds.MouseEnterElement)
				Try
					Try
						MyBase.OnMouseEnterElement(e)
					Catch
						Throw
					End Try
				Finally
					EventManager.DecrementInProgress(TabbedMdiEventIds.MouseEnterElement)
				End Try
			End If
		End Sub

		''' <summary>
		''' Uses the same guarded pattern for mouse-leave: the in-progress count is always restored,
		''' and the check for a Nothing argument runs only when the event can fire.
		''' </summary>
		Protected Overrides Sub OnMouseLeaveElement(ByVal e As Infragistics.Win.UIElementEventArgs)
			If EventManager.CanFireEvent(TabbedMdiEventIds.MouseLeaveElement) Then
				If e Is Nothing Then Throw New ArgumentException(SR.GetString(Nothing, "LE_V2_Exception_50"))

				EventManager.IncrementInProgress(TabbedMdiEventIds.MouseLeaveElement)
				Try
					Try
						MyBase.OnMouseLeaveElement(e)
					Catch
						Throw
					End Try
				Finally
					EventManager.DecrementInProgress(TabbedMdiEventIds.MouseLeaveElement)
				End Try
			End If
		End Sub


		''' <summary>
		''' Protected raiser: it rejects Nothing with ArgumentNullException, then calls the handlers
		''' stored under the event's key with the manager as sender. A subclass that overrides a
		''' raiser without calling the base prevents the public event's handlers from running
		''' through that raiser.
		''' </summary>
		Protected Overridable Sub OnInitializeContextMenu(ByVal e As MdiTabContextMenuEventArgs)
			If e Is Nothing Then
				Throw New System.ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_30"), SR.GetString(Nothing, "LE_V2_Exception_49"))
			End If

			Dim eh As MdiTabContextMenuEventHandler = CType(Me.Events(UltraTabbedMdiManager.EventInitializeContextMenu), MdiTabContextMenuEventHandler)

			If Not eh Is Nothing Then
				eh(Me, e)
			End If
		End Sub

		''' <summary>
		''' Uses the same raiser pattern as OnInitializeContextMenu, with the InitializeTab key and
		''' MdiTabEventArgs.
		''' </summary>
		Protected Overridable Sub OnInitializeTab(ByVal e As MdiTabEventArgs)
			If e Is Nothing Then
				Throw New System.ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_30"), SR.GetString(Nothing, "LE_V2_Exception_50"))
			End If

			Dim eh As MdiTabEventHandler = CType(Me.Events(UltraTabbedMdiManager.EventInitializeTab), MdiTabEventHandler)

			If Not eh Is Nothing Then
				eh(Me, e)
			End If
		End Sub

		''' <summary>
		''' Uses the same raiser pattern for the InitializeTabGroup key; a Nothing argument throws
		''' before any handler is looked up.
		''' </summary>
		Protected Overridable Sub OnInitializeTabGroup(ByVal e As MdiTabGroupEventArgs)
			If e Is Nothing Then
				Throw New System.ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_30"), SR.GetString(Nothing, "LE_V2_Exception_51"))
			End If

			Dim eh As MdiTabGroupEventHandler = CType(Me.Events(UltraTabbedMdiManager.EventInitializeTabGroup), MdiTabGroupEventHandler)

			If Not eh Is Nothing Then
				eh(Me, e)
			End If
		End Sub

		''' <summary>
		''' Uses the same raiser pattern for the RestoreTab key and RestoreTabEventArgs.
		''' </summary>
		Protected Overridable Sub OnRestoreTab(ByVal e As RestoreTabEventArgs)
			If e Is Nothing Then
				Throw New System.ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_30"), SR.GetString(Nothing, "LE_V2_Exception_52"))
			End If

			Dim eh As RestoreTabEventHandler = CType(Me.Events(UltraTabbedMdiManager.EventRestoreTab), RestoreTabEventHandler)

			If Not eh Is Nothing Then
				eh(Me, e)
			End If
		End Sub

		''' <summary>
		''' Uses the same raiser pattern for TabClosing. Handlers get the cancelable arguments
		''' object itself, so whatever they set on it is visible to the caller once this method
		''' returns.
		''' </summary>
		Protected Overridable Sub OnTabClosing(ByVal e As CancelableMdiTabEventArgs)
			If e Is Nothing Then
				Throw New System.ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_30"), SR.GetString(Nothing, "LE_V2_Exception_53"))
			End If

			Dim eh As CancelableMdiTabEventHandler = CType(Me.Events(UltraTabbedMdiManager.EventTabClosing), CancelableMdiTabEventHandler)

			If Not eh Is Nothing Then
				eh(Me, e)
			End If
		End Sub

		''' <summary>
		''' Uses the same raiser pattern for TabClosed, with plain MdiTabEventArgs.
		''' </summary>
		Protected Overridable Sub OnTabClosed(ByVal e As MdiTabEventArgs)
			If e Is Nothing Then
				Throw New System.ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_30"), SR.GetString(Nothing, "LE_V2_Exception_50"))
			End If

			Dim eh As MdiTabEventHandler = CType(Me.Events(UltraTabbedMdiManager.EventTabClosed), MdiTabEventHandler)

			If Not eh Is Nothing Then
				eh(Me, e)
			End If
		End Sub

		''' <summary>
		''' Uses the same raiser pattern for TabDragging; as with TabClosing, changes that handlers
		''' make to the cancelable arguments reach the caller.
		''' </summary>
		Protected Overridable Sub OnTabDragging(ByVal e As CancelableMdiTabEventArgs)
			If e Is Nothing Then
				Throw New System.ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_30"), SR.GetString(Nothing, "LE_V2_Exception_53"))
			End If

			Dim eh As CancelableMdiTabEventHandler = CType(Me.Events(UltraTabbedMdiManager.EventTabDragging), CancelableMdiTabEventHandler)

			If Not eh Is Nothing Then
				eh(Me, e)
			End If
		End Sub

		''' <summary>
		''' Uses the same raiser pattern for TabDropped and MdiTabDroppedEventArgs.
		''' </summary>
		Protected Overridable Sub OnTabDropped(ByVal e As MdiTabDroppedEventArgs)
			If e Is Nothing Then
				Throw New System.ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_30"), SR.GetString(Nothing, "LE_V2_Exception_54"))
			End If

			Dim eh As MdiTabDroppedEventHandler = CType(Me.Events(UltraTabbedMdiManager.EventTabDropped), MdiTabDroppedEventHandler)

			If Not eh Is Nothing Then
				eh(Me, e)
			End If
		End Sub

#End Region 'Event Methods

    End Class
End Namespace
