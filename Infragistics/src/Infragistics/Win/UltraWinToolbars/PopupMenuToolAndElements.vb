' Implements a menu tool whose child tools open as a drop down, plus two UI elements that draw a
' tool and a popup tool's drop down arrow. Child tools live in a lazily created ToolsCollection,
' and menu settings live in extra shared props owned by the root tool. Each change to the tools
' bumps the collection's version. The drop down is built into a menu agent and records that
' version, so a later mismatch triggers a rebuild. Deserialized tools and settings are held until
' Initialize attaches them to this tool and hooks their change events. Non-root copies defer
' settings to the root or underlying tool.
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports System.Windows.Forms
Imports System.Drawing
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Shared.Serialization

Namespace Infragistics.Win.UltraWinToolbars

	''' <summary>
	''' PopupMenuTool class.
	''' </summary>
	<Serializable()> _
	<TypeConverter(GetType(PopupMenuTool.PopupMenuToolConverter))> _
	Public Class PopupMenuTool
		Inherits TearawayToolBase
		Implements System.Runtime.Serialization.ISerializable, IToolsCollectionOwner

#Region "Private Vars"

		''' <summary>
		''' Tools.Version captured when the drop down was last filled;
		''' RefreshDropDownIfToolsWereChanged compares it with the live version to decide whether to
		''' rebuild.
		''' </summary>
		Private dropDownToolsVersion As Integer
		''' <summary>
		''' Instance props saved when an underlying tool is attached, restored by
		''' OnSetUnderlyingTool when that tool is detached.
		''' </summary>
		Private originalInstanceProps As InstanceProps
		Private _tools As ToolsCollection = Nothing
		Private _isMdiChildMenu As Boolean = False
		''' <summary>
		''' Read through IsReplacedByMdiChildMenu, which for a non-root tool with a root tool
		''' consults the root's copy of this field.
		''' </summary>
		Private _isReplacedByMdiChildMenu As Boolean = False
		''' <summary>
		''' Settings read by the deserialization constructor, parked here until Initialize moves
		''' them into the extra shared props.
		''' </summary>
		Private serializedSettings As MenuSettings = Nothing
		''' <summary>
		''' Guards Initialize so the deserialized tools collection is initialized and hooked to the
		''' change handler only once.
		''' </summary>
		Private initialized As Boolean = False

#End Region

#Region "Constructors"

		''' <summary>
		'''  Creates a new PopupMenuTool
		''' </summary>
		''' <param name="key">The key of the new tool</param>
		Public Sub New(key As String)
			MyBase.New(key)
		End Sub

		''' <summary>
		''' Constructor used during deserialization.
		''' </summary>
		Protected Sub New(info As SerializationInfo, context As StreamingContext)
			' Entries are matched by name, and names not listed below are ignored. These names
			' must stay identical to those written in GetObjectData.
			MyBase.New(info, context)

			Dim entry As SerializationEntry
			Dim enumerator As SerializationInfoEnumerator = info.GetEnumerator()

			While enumerator.MoveNext()
				entry = enumerator.Current

				Select Case entry.Name
					Case "IsMdiChildMenu"
						Me._isMdiChildMenu = CBool(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Boolean), Me._isMdiChildMenu))
					Case "Settings"
						Me.serializedSettings = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(MenuSettings), Nothing), MenuSettings)
					Case "Tools"
						' The collection is stored as read; its owner and change handler are
						' attached later in Initialize.
						Me._tools = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(ToolsCollection), Nothing), ToolsCollection)
				End Select
			End While
		End Sub

#End Region

		Private Sub ISerializable_GetObjectData(info As SerializationInfo, context As StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
			' Routes the explicit interface call to the overridable GetObjectData so derived tools
			' add their own entries.
			Me.GetObjectData(info, context)
		End Sub

#Region "Properties"

		''' <summary>
		''' Returns the settings of the menu.
		''' </summary>
		<LocalizedCategory("LC_Data")> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		<LocalizedDescription("LD_PopupMenuTool_P_Settings")> _
		Public ReadOnly Property Settings() As MenuSettings
			Get
				' A copy standing in for another menu (for example an MDI child menu) reports that
				' menu's settings. Note that SettingsResolved below delegates only when
				' IsMdiChildMenu is set.
				If Not Me.UnderlyingTool Is Nothing AndAlso Me.UnderlyingTool IsNot Me Then
					Return DirectCast(Me.UnderlyingTool, PopupMenuTool).Settings
				End If

				' Reading ExtraSharedProps creates the props on first use, and Settings then
				' creates a MenuSettings if none exists.
				Return Me.ExtraSharedProps.Settings
			End Get
		End Property

		Protected Friend Function ShouldSerializeSettings() As Boolean
			' Task pane toolbar menus serialize non-default settings whether or not they are the
			' root tool; other menus only do so as the root, so shared settings are written once.
			If TypeOf Me Is TaskPaneToolbarMenuTool Then
				Return Me.ExtraSharedProps.HasSettings AndAlso Me.ExtraSharedProps.Settings.ShouldSerialize()
			End If

			Return Me.IsRootTool AndAlso Me.ExtraSharedProps.HasSettings AndAlso Me.ExtraSharedProps.Settings.ShouldSerialize()
		End Function

		''' <summary>
		''' Resets the settings of the menu.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetSettings()
			' Checks HasSettings first so resetting never creates a MenuSettings object just to
			' reset it.
			If Me.ExtraSharedProps.HasSettings Then
				Me.ExtraSharedProps.Settings.Reset()
			End If
		End Sub

		''' <summary>
		''' Returns the resolved settings of the menu.
		''' </summary>
		<Browsable(False)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property SettingsResolved() As MenuSettingsResolved
			Get
				' Resolved values come from the underlying menu only for MDI child menus;
				' otherwise this tool resolves its own shared settings.
				If Me.IsMdiChildMenu AndAlso Me.UnderlyingTool IsNot Me AndAlso Not Me.UnderlyingTool Is Nothing Then
					Return DirectCast(Me.UnderlyingTool, PopupMenuTool).SettingsResolved
				End If

				Return Me.ExtraSharedProps.SettingsResolved
			End Get
		End Property

		''' <summary>
		''' Returns the collection of tools on the menu.
		''' </summary>
		<LocalizedDescription("LD_PopupMenuTool_P_Tools")> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		<LocalizedCategory("LC_Data")> _
		Public ReadOnly Property Tools() As ToolsCollection
			Get
				' Created on first access and hooked to the change handler, so sub-object changes
				' reach OnSubObjectPropChanged.
				If Me._tools Is Nothing Then
					Me._tools = New ToolsCollection(Me)
					AddHandler Me._tools.SubObjectPropChanged, Me.GetSubObjectPropChangeHandler()
				End If

				Return Me._tools
			End Get
		End Property

		<EditorBrowsable(EditorBrowsableState.Never)> _
		Protected Function ShouldSerializeTools() As Boolean
			' A root menu persists its tools when it has any. Because the Tools getter creates the
			' collection, this check can allocate an empty one.
			If Me.IsRootTool AndAlso Not Me.Tools Is Nothing AndAlso Me.Tools.Count > 0 AndAlso Not Me.IsMdiChildMenu Then
				Return True
			End If

			' A non-root copy persists its own tools only when they exist, are non-empty, and a
			' tearaway toolbar was torn from one of its descendant menus. Using the field here
			' avoids creating a collection.
			Return Not Me.IsRootTool AndAlso Not Me._tools Is Nothing AndAlso Me._tools.Count > 0 AndAlso Not Me.IsMdiChildMenu AndAlso Me.IsTearawayToolbarAncestor()
		End Function

		''' <summary>
		''' Removes all tools from the menu.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetTools()
			Me.Tools.Clear()
		End Sub

		Friend Property IsMdiChildMenu() As Boolean
			Get
				' True when either this tool's own flag or the root's replaced flag is set.
				Return Me._isMdiChildMenu OrElse Me.IsReplacedByMdiChildMenu
			End Get
			Set(value As Boolean)
				Me._isMdiChildMenu = value
			End Set
		End Property

		Friend Property IsReplacedByMdiChildMenu() As Boolean
			Get
				' The replaced flag is effectively owned by the root tool: non-root tools read it
				' from their root when one exists and fall back to their own field otherwise.
				If Me.IsRootTool Then
					Return Me._isReplacedByMdiChildMenu
				End If

				If Not Me.SharedProps.RootTool Is Nothing Then
					Return DirectCast(Me.SharedProps.RootTool, PopupMenuTool)._isReplacedByMdiChildMenu
				End If

				Return Me._isReplacedByMdiChildMenu
			End Get
			Set(value As Boolean)
				Me._isReplacedByMdiChildMenu = value
			End Set
		End Property

		Friend ReadOnly Property HasToolsCollectionBeenCreated() As Boolean
			Get
				' Lets callers test for tools without triggering the lazy creation in Tools.
				Return Not Me._tools Is Nothing
			End Get
		End Property

#End Region

#Region "Tools"

		''' <summary>
		''' Infragistics Internal Use Only. Resets all property values.
		''' </summary>
		Public Overrides Sub Reset()
			' Base reset runs first, then settings and tools; ResetTools clears the collection,
			' creating it if needed.
			MyBase.Reset()
			Me.ResetSettings()
			Me.ResetTools()
		End Sub

		''' <summary>
		''' Resets the version of the tools that the drop down was built from.
		''' </summary>
		Friend Sub ResetDropDownVersion()
			' Puts the saved version out of step with Tools.Version, so the next
			' RefreshDropDownIfToolsWereChanged sees a mismatch and calls RefreshDropDownContents.
			Me.dropDownToolsVersion = -1
		End Sub

		''' <summary>
		''' Sets the Tools ToolsCollection, setting us as the owner
		''' </summary>
		''' <param name="tools"></param>
		Friend Sub InternalSetTools(tools As ToolsCollection)
			' The old collection is unhooked before replacement so it stops raising changes into
			' this tool. The new collection must not be Nothing because a handler is attached to
			' it.
			If Not (Me._tools Is Nothing) Then
				RemoveHandler Me._tools.SubObjectPropChanged, Me.GetSubObjectPropChangeHandler()
			End If
			Me._tools = tools
			AddHandler Me._tools.SubObjectPropChanged, Me.GetSubObjectPropChangeHandler()
		End Sub

		Friend Sub InternalSetMenuSettings(settings As MenuSettings, initializeOwner As Boolean)
			' Unhooks the previous settings object before it is replaced.
			If Not Me.ExtraSharedProps._settings Is Nothing Then
				RemoveHandler Me.ExtraSharedProps._settings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If

			Me.ExtraSharedProps._settings = settings

			' When initializeOwner is False the settings are stored as is, without setting their
			' owner or hooking their change events.
			If initializeOwner Then
				Me.ExtraSharedProps._settings.Initialize(Me)
				AddHandler Me.ExtraSharedProps._settings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If
		End Sub

		''' <summary>
		''' Returns true if any tool on this menu other than the specified tool is drawn as active.
		''' </summary>
		Friend Function IsAnyOtherToolOnMenuActive(excludeTool As PopupMenuTool) As Boolean
			' Sibling popup menus are tested with GetDrawAsActiveHelper(False). This avoids
			' calling back into this method, which GetDrawAsActiveHelper(True) would do and which
			' could bounce between two open siblings.
			For Each t As ToolBase In Me.Tools
				If Not t.Equals(excludeTool) Then

					If TypeOf t Is PopupMenuTool Then
						If (CType(t, PopupMenuTool).GetDrawAsActiveHelper(False)) Then
							Return True
						End If
					Else
						If (t.DrawAsActive) Then
							Return True
						End If
					End If
				End If
			Next t

			Return False

		End Function 'IsAnyOtherToolOnMenuActive

		Friend Overloads Sub HookupToolsSharedProps()
			' Without a toolbars manager there is no root tool to resolve, so nothing is hooked
			' up.
			If Me.ToolbarsManager Is Nothing Then
				Return
			End If

			Dim index As Integer
			Dim tool As ToolBase

			index = 0
			Do While index < Me.Tools.Count
				tool = Me.Tools(index)

				' Each child is bound to the shared props of its root tool. Children whose root
				' tool cannot be found are removed from the menu.
				Dim rootTool As ToolBase = Me.ToolbarsManager.GetRootTool(tool)

				If Not rootTool Is Nothing Then

					tool.InternalSetSharedProps(rootTool.SharedProps)

					If Not Me.IsRootTool Then

						' For a non-root menu, each child is paired with the child at the same
						' index on the root menu, so the two lists are expected to line up.
						Dim rootPopupTool As PopupMenuTool = TryCast(Me.SharedProps.RootTool, PopupMenuTool)

						If Not rootPopupTool Is Nothing Then
							Dim toolOnToolbar As ToolBase = rootPopupTool.Tools(index)

							' When both share props but hold different instance props, one object
							' is kept for both. This copy's props win only if they have values to
							' serialize and the root's do not; otherwise this copy adopts the
							' root's props.
							If toolOnToolbar.SharedProps Is tool.SharedProps AndAlso toolOnToolbar.InstanceProps IsNot tool.InstanceProps Then
								If Not tool.InstanceProps Is Nothing AndAlso tool.InstanceProps.ShouldSerialize() AndAlso Not toolOnToolbar.InstanceProps.ShouldSerialize() Then
									toolOnToolbar.InternalSetInstanceProps(tool.InstanceProps)
								Else
									tool.InternalSetInstanceProps(toolOnToolbar.InstanceProps)
								End If
							End If
						End If

					End If
				Else
					' Decrementing after RemoveAt cancels the increment below, so the tool that
					' slid into this slot is checked next. Example: with tools at 0,1,2 and index
					' 1 removed, index goes to 0 then back to 1, now the former index 2.
					Me.Tools.RemoveAt(index)
					index -= 1
				End If

				index += 1
			Loop

			' Bumped after rebinding so open or cached drop downs notice the change and rebuild.
			Me.Tools.BumpVersion()

		End Sub 'HookupToolsSharedProps

		Friend Sub OnSetUnderlyingTool(underlyingPopupTool As PopupMenuTool)
			' Attaching an underlying tool remembers this tool's own instance props; detaching
			' (Nothing) restores them and clears the saved copy. If there were no instance props
			' when attaching, the restore sets whatever was saved before, possibly Nothing.
			If Not (underlyingPopupTool Is Nothing) Then
				If Me.HasInstanceProps Then
					Me.originalInstanceProps = Me.InstanceProps
				End If
			Else
				Me.InternalSetInstanceProps(Me.originalInstanceProps)
				Me.originalInstanceProps = Nothing
			End If
		End Sub 'OnSetUnderlyingTool

		Friend Sub RefreshDropDownIfToolsWereChanged()
			Dim tc As Integer = Me.Tools.Count

			' Rebuilds only when the tools changed since AddMenuItemsToAgent last recorded the
			' version.
			If Me.dropDownToolsVersion <> Me.Tools.Version Then
				Me.RefreshDropDownContents()
			End If
		End Sub 'RefreshDropDownIfToolsWereChanged

		' Removes the tearaway toolbars that were torn off from this menu
		' or from one of its descendants.
		'
		Friend Sub RemoveDescendantTearawayToolbars()
			If Me.ToolbarsManager Is Nothing Then
				Return
			End If

			With Me.ToolbarsManager

				' Iterates over a snapshot array so removing toolbars inside the loop does not
				' disturb the enumeration.
				Dim toolbarArray As Object() = .Toolbars.All

				For Each toolbar As UltraToolbar In toolbarArray

					If Infragistics.Win.UltraWinToolbars.ToolbarType.Tearaway = toolbar.ToolbarType Then

						' The IndexOf check skips toolbars that are no longer in the collection by
						' the time they are reached.
						If .Toolbars.IndexOf(toolbar) >= 0 Then
							If Me.IsTearawayToolbarAncestor(toolbar) Then
								Me.ToolbarsManager.Toolbars.Remove(toolbar)
							End If
						End If

					End If

				Next toolbar

			End With

		End Sub 'RemoveDescendantTearawayToolbars

#End Region

#Region "Menu Support Methods"

		''' <summary>
		''' Raised when the tool's menu is being populated.
		''' </summary>
		Protected Overridable Sub OnPopulate()
		End Sub 'OnPopulate

		Private Sub AddMenuItemsToAgent(menuAgent As MenuAgentBase)

			' Only the menu popup style fills items here; toolbar-style popups are refreshed
			' through the popup menu agent instead.
			If menuAgent Is Nothing OrElse Me.SettingsResolved.PopupStyleResolved <> PopupStyle.Menu Then
				Return
			End If

			' OnPopulate runs before the items are cleared and rebuilt, so tools added or removed
			' in an override appear in this drop down.
			Me.OnPopulate()

			menuAgent.MenuItems.Clear()

			Dim menuItem As MenuItemBase

			For Each t As ToolBase In Me.Tools

				If t.VisibleResolved Then

					menuItem = Nothing

					' Outside customize mode, a list tool adds its own entries directly and no
					' ToolMenuItem is created for it. The last argument is True only for an MDI
					' window list while the manager is in tabbed MDI mode.
					If Not t.UnderlyingTool Is Nothing AndAlso TypeOf t.UnderlyingTool Is ListTool AndAlso Not Me.ToolbarsManager.Customizing Then

						Dim lt As ListTool = TryCast(t.UnderlyingTool, ListTool)

						lt.AddListItemsToAgent(menuAgent, t, TypeOf t.UnderlyingTool Is MdiWindowListTool AndAlso Me.ToolbarsManager.IsTabbedMdi)

					ElseIf TypeOf t Is TaskPaneTool OrElse TypeOf t.UnderlyingTool Is TaskPaneTool Then
						menuItem = New TaskPaneToolMenuItem(t)

						menuAgent.MenuItems.Add(menuItem)
					Else
						menuItem = New ToolMenuItem(t)

						menuAgent.MenuItems.Add(menuItem)
					End If
				End If

			Next t

			' The placeholder for a new tool is appended after the real tools, so it is always the
			' last item.
			If Not Me.Tools.NewToolPlaceHolder Is Nothing Then

				menuAgent.MenuItems.Add(New ToolMenuItem(Me.Tools.NewToolPlaceHolder))

			End If

			' Show an empty item when the menu has no items.
			'
			If menuAgent.MenuItems.Count < 1 Then
				Dim emi As New EmptyMenuItem(Me)

				menuAgent.MenuItems.Add(emi)
			End If

			' Save off the ToolsVersion. If the Tools get changed, then
			' the ToolsVersion will be bumped. When the tools version
			' that we save off here gets out of sync with the ToolsVersion,
			' then we know that the Tools have changed and that the
			' drop down needs to be refreshed.
			'
			Me.dropDownToolsVersion = Me.Tools.Version
		End Sub 'AddMenuItemsToAgent

		Private Function GetDrawAsActiveHelper(checkOtherTools As Boolean) As Boolean

			' Checks run in priority order. A disabled tool never looks active, and a menu open
			' from a toolbar is drawn by its open state, not as active.
			If Not Me.EnabledResolved Then
				Return False
			End If

			If Me.IsOpen AndAlso Me.OwnerIsToolbarInternal Then
				Return False
			End If

			' In auto drop down mode on a toolbar, the tool is not drawn active unless the manager
			' allows releasing the toolbar's capture.
			If Me.OwnerIsToolbarInternal AndAlso Not Me.ToolbarsManager Is Nothing AndAlso Me.OwningToolbarInternal.AutoDropDownMode AndAlso Not Me.ToolbarsManager.AllowToolbarCaptureRelease Then
				Return False
			End If

			If Me.IsActiveTool Then
				Return True
			End If

			' An open submenu on a menu stays highlighted unless checkOtherTools is True and
			' another item on the same menu is active, so only one item looks active.
			If Me.OwnerIsMenuInternal AndAlso Me.IsOpen Then

				If checkOtherTools AndAlso Me.OwningMenuInternal.IsAnyOtherToolOnMenuActive(Me) Then
					Return False
				Else
					Return True
				End If

			End If

			Return False
		End Function

		''' <summary>
		''' Returns true if we have a tearaway toolbar that is an ancestor of ours. 
		''' </summary>
		''' <returns></returns>
		Private Function IsTearawayToolbarAncestor() As Boolean
			' Scans every toolbar and stops at the first tearaway torn from a descendant menu of
			' this tool.
			If Not Me.ToolbarsManager Is Nothing Then

				For Each toolbar As UltraToolbar In Me.ToolbarsManager.Toolbars
					If Me.IsTearawayToolbarAncestor(toolbar) Then

						Return True

					End If
				Next toolbar

			End If

			Return False

		End Function

		''' <summary>
		''' Returns true if the specified tearaway toolbar contains me in it's ancestor chain.
		''' </summary>
		''' <param name="toolbar">The toolbar</param>
		''' <returns>True if the specified tearaway toolbar contains me in it's ancestor chain.</returns>
		Private Function IsTearawayToolbarAncestor(toolbar As UltraToolbar) As Boolean

			If Not toolbar.ToolbarType = Infragistics.Win.UltraWinToolbars.ToolbarType.Tearaway Then
				Return False
			End If

			' The menu a toolbar was torn from is not its own ancestor, so it returns False.
			' Example: outer menu holding a submenu, toolbar torn from the submenu. The submenu
			' gets False; the walk from the submenu reaches the outer menu, which gets True.
			Dim t As ToolBase = toolbar.TearawayToolOwner
			If t Is Me Then
				Return False
			End If
			' Walks up while each tool is owned by a menu; the walk stops at the first tool owned
			' by something else.
			Do While Not t Is Nothing AndAlso _
				t.OwnerIsMenuInternal

				t = t.OwningMenuInternal

				If t Is Me Then
					Return True
				End If
			Loop

			Return False
		End Function

#End Region

#Region "MenuInternal"

		Protected Overrides ReadOnly Property AccessibleChildCount() As Integer
			Get
				' Accessibility children map one-to-one to the tools in the Tools collection, in
				' the same order used by GetAccessibleChild.
				Return Me.Tools.Count
			End Get
		End Property

#End Region

#Region "Abstract Tool Initializers"

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		<Browsable(False)> _
		Protected Friend Overrides ReadOnly Property CanSetDisplayStyle() As Boolean
			Get
				' Display style can be set only when the arrow is drawn as a separate segment.
				Return Me.IsSegmentedDropDownArrowStyle
			End Get
		End Property

#End Region

#Region "ICloneable Implementation"

		''' <summary>
		''' Creates an identical copy of this tool.
		''' </summary>
		''' <param name="cloneNewInstance">Determines if the instance props are also cloned.</param>
		''' <returns>The new tool</returns>
		Protected Friend Overrides Function Clone(cloneNewInstance As Boolean) As ToolBase

			' The new tool gets only the key; InitializeFrom copies the rest, and cloneNewInstance
			' decides whether settings and child tools are shared or copied.
			Dim newTool As New PopupMenuTool(Me.Key)

			newTool.InitializeFrom(Me, cloneNewInstance)

			Return newTool

		End Function

#End Region

#Region "MenuSupport"

		Friend Overrides Function CreateMenuAgent() As MenuAgentBase
			Dim agent As MenuAgentBase = New PopupMenuAgent(Me)

			' With the toolbar popup style the agent starts empty. AddMenuItemsToAgent also fills
			' items only for the menu style.
			If Me.SettingsResolved.PopupStyleResolved <> PopupStyle.Toolbar Then
				Me.AddMenuItemsToAgent(agent)
			End If

			Return agent
		End Function

#End Region

#Region "Base Overrides"

		Protected Overrides ReadOnly Property DefaultAccessibleRole() As System.Windows.Forms.AccessibleRole
			Get
				Return System.Windows.Forms.AccessibleRole.MenuItem
			End Get
		End Property

		Protected Overrides ReadOnly Property DefaultDropDownArrowStyle() As DropDownArrowStyle
			Get
				Return DropDownArrowStyle.Standard
			End Get
		End Property

		Protected Friend Overrides ReadOnly Property DefaultInstanceDisplaysTextOnToolbars() As Boolean
			Get
				' Segmented arrow menus default to showing an image on toolbars; other menus
				' default to showing text.
				Return Not Me.IsSegmentedDropDownArrowStyle
			End Get
		End Property

		Protected Friend Overrides ReadOnly Property DefaultInstanceDisplaysImageOnToolbars() As Boolean
			Get
				Return Me.IsSegmentedDropDownArrowStyle
			End Get
		End Property

		Protected Friend Overrides ReadOnly Property DefaultMergeType() As MenuMergeType
			Get
				Return MenuMergeType.MergeItems
			End Get
		End Property

		Protected Friend Overrides ReadOnly Property DrawAsActive() As Boolean

			Get

				' Passing True makes an open submenu yield to any other active item on its menu.
				Return Me.GetDrawAsActiveHelper(True)

			End Get
		End Property

		''' <summary>
		''' Overridden. Returns a <see cref="System.Windows.Forms.AccessibleObject"/> that corresponds to the specified index.
		''' </summary>
		''' <param name="index">The index of the child to get.</param>
		''' <returns>The accessible object of the tool at the index or <b>null</b> if the index is invalid.</returns>
		Protected Overrides Function GetAccessibleChild(index As Integer) As System.Windows.Forms.AccessibleObject

			' Out-of-range indexes, including negative ones, return Nothing instead of throwing.
			If index >= 0 AndAlso index < Me.Tools.Count Then
				Return Me.Tools(index).AccessibilityObject
			End If

			Return Nothing

		End Function

		''' <summary>
		''' Infragistics Internal Use Only.
		''' </summary>
		Protected Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
			MyBase.GetObjectData(info, context)

			' Only non-default data is written. The entry names must match those read by the
			' deserialization constructor.
			If Me.ShouldSerializeSettings() Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Settings", Me.Settings)
			End If

			If ShouldSerializeTools() Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Tools", Me._tools)
			End If

			' Only this tool's own MDI flag is written; the replaced-by-MDI state is not
			' persisted.
			If Me._isMdiChildMenu Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "IsMdiChildMenu", Me._isMdiChildMenu)
			End If

		End Sub 'GetObjectData

		Protected Friend Overrides Sub Initialize(parentCollection As ToolsCollectionBase)
			MyBase.Initialize(parentCollection)

			' Initialize the Tools collection
			'
			If Not Me._tools Is Nothing AndAlso Not Me.initialized Then
				' Set before initializing, so a later call to Initialize skips this block and no
				' second handler is attached.
				Me.initialized = True
				Me._tools.Initialize(Me)
				AddHandler Me._tools.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				' The version is bumped so any drop down built earlier is rebuilt with the
				' restored tools.
				Me._tools.BumpVersion()
			End If

			' MDI child menus bump on every Initialize, not just the first.
			If Not Me._tools Is Nothing AndAlso Me._isMdiChildMenu Then
				Me.Tools.BumpVersion()
			End If

			' Deserialized settings are installed into the extra shared props once, hooked to
			' change events, and the pending field is cleared so the swap is not repeated.
			If Not Me.serializedSettings Is Nothing Then
				Me.ExtraSharedProps._settings = Me.serializedSettings
				Me.ExtraSharedProps._settings.Initialize(Me)
				AddHandler Me.ExtraSharedProps._settings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				Me.serializedSettings = Nothing
			End If

		End Sub

		''' <summary>
		''' Infragistics Internal Use Only. Initializes a newly instantiated tool by copying the property settings of an existing tool. If a derived class adds new properties, it should override this method and initialize the new properties if toolSrc is a derived tool.
		''' </summary>
		''' <param name="sourceTool">The source tool</param>
		''' <param name="cloneNewInstance">Whether to clone the instance props of the source tool</param>
		Protected Friend Overrides Sub InitializeFrom(sourceTool As ToolBase, cloneNewInstance As Boolean)
			Dim source As PopupMenuTool = TryCast(sourceTool, PopupMenuTool)

			' Copy the ismdichildmenu property since this isn't exposed
			' on the toolbar designers.
			If source IsNot Nothing Then
				' Copied before the base call so base initialization sees the MDI flag; the
				' designers do not expose this flag.
				Me._isMdiChildMenu = source._isMdiChildMenu
			End If

			MyBase.InitializeFrom(sourceTool, cloneNewInstance)

			If Not cloneNewInstance AndAlso source IsNot Nothing Then

				' This assigns a reference: the new tool uses the same MenuSettings object as the
				' source, and the source's Settings getter creates one if it had none.
				Me.ExtraSharedProps._settings = source.ExtraSharedProps.Settings

				' Each child is cloned with its instance props, so later changes to one menu's
				' children do not affect the other's.
				For index As Integer = 0 To DirectCast(sourceTool, PopupMenuTool).Tools.Count - 1
					Me.Tools.Add(DirectCast(sourceTool, PopupMenuTool).Tools(index).Clone(True))
				Next index

			End If

		End Sub

		Protected Overrides Sub OnSubObjectPropChanged(propChange As Infragistics.Shared.PropChangeInfo)
			If propChange.Source Is Me.ExtraSharedProps.Settings Then
				' A change to the popup style closes the drop down of every instance sharing these
				' props, because an open drop down was built for the old style.
				Dim change As Infragistics.Shared.PropChangeInfo = propChange.FindPropId(PropertyIds.PopupStyle)

				If Not change Is Nothing Then
					For Each tool As ToolBase In Me.SharedProps.ToolInstances

						Dim pop As PopupMenuTool = TryCast(tool, PopupMenuTool)

						If Not pop Is Nothing Then
							pop.CloseDropDown()
						End If
					Next tool
				End If

				' Settings changes are re-raised under the MenuSettings id so listeners see a
				' single property for all settings changes.
				Me.NotifyPropChange(PropertyIds.MenuSettings, propChange)

			ElseIf propChange.Source Is Me._tools Then

				' bump the version for the root toolbar
				'
				If Me.IsRootTool Then
					' Only the root tool bumps here; children of other copies change version
					' through their own collection.
					Me._tools.BumpVersion()
				End If

				Me.NotifyPropChange(PropertyIds.Tools, propChange)

			Else
				MyBase.OnSubObjectPropChanged(propChange)
			End If

		End Sub

		''' <summary>
		''' Repopulates the tool's drop down list.
		''' </summary>
		Protected Friend Overrides Sub RefreshDropDownContents()
			Try

				If Me.SettingsResolved.PopupStyleResolved = PopupStyle.Menu Then
					' The active item is remembered before ReInitialize, so the selection can be
					' restored after the items are rebuilt.
					Dim selectedMenuItem As MenuItemBase = Me.MenuAgent.ActiveMenuItem
					Me.MenuAgent.ReInitialize()
					Me.AddMenuItemsToAgent(Me.MenuAgent)

					' If the menu is open, we should restore the selection.
					'
					If Me.IsOpen Then
						' Selection is restored only when nothing is active after rebuilding. The
						' first item that IsSameMenuItem matches is activated.
						If Not selectedMenuItem Is Nothing AndAlso Me.MenuAgent.ActiveMenuItem Is Nothing Then
							For Each m As MenuItemBase In Me.MenuAgent.MenuItems
								If m.IsSameMenuItem(selectedMenuItem) Then
									m.Activate()
									Exit For
								End If
							Next m
						End If

						' After items change, the size is recalculated, then child elements are
						' dirtied and the popup repainted so the open menu shows the new contents
						' at once.
						Me.MenuAgent.RecalculateDropdownSize()

						Me.MenuAgent.PopupControl.ControlElement.DirtyChildElements(True)
						Me.MenuAgent.PopupControl.Update()
					End If

				ElseIf Me.IsOpen Then
					' For the toolbar popup style, nothing is done while closed; when open, the
					' popup menu agent rebuilds its toolbar contents.
					Dim agent As PopupMenuAgent = TryCast(Me.MenuAgent, PopupMenuAgent)

					If Not agent Is Nothing Then
						Me.MenuAgent.ReInitialize()

						agent.RefreshContentsForPopupStyleToolbar()
					End If
				End If

			Catch
			End Try
		End Sub

#End Region

#Region "IToolsCollectionOwner Members"

		Private Function IToolsCollectionOwner_AllowDuplicateKeysInCollection(toolsCollection As ToolsCollectionBase) As Boolean Implements IToolsCollectionOwner.AllowDuplicateKeysInCollection
			' Duplicate keys are allowed, so the same tool can appear on a menu more than once.
			Return True
		End Function

		Private Function IToolsCollectionOwner_AllowEmptyKeysInCollection(toolsCollection As ToolsCollectionBase) As Boolean Implements IToolsCollectionOwner.AllowEmptyKeysInCollection
			Return False
		End Function

		Private Function IToolsCollectionOwner_CloneToolsWhenAddedToCollection(toolsCollection As ToolsCollectionBase) As Boolean Implements IToolsCollectionOwner.CloneToolsWhenAddedToCollection
			' Tools added to the menu are cloned, so the menu holds its own instances rather than
			' the ones passed in.
			Return True
		End Function

		Private Function IToolsCollectionOwner_CollectionIsReadOnly(toolsCollection As ToolsCollectionBase) As Boolean Implements IToolsCollectionOwner.CollectionIsReadOnly
			Return False
		End Function 'IToolsCollectionOwner_CollectionIsReadOnly

		Private ReadOnly Property IToolsCollectionOwner_ToolbarsManager() As UltraToolbarsManager Implements IToolsCollectionOwner.ToolbarsManager
			Get
				Return Me.ToolbarsManager
			End Get
		End Property

		Private ReadOnly Property IToolsCollectionOwner_Object() As Object Implements IToolsCollectionOwner.[Object]
			Get
				Return Me
			End Get
		End Property

		Private Sub IToolsCollectionOwner_OnToolAddedToCollection(tool As ToolBase, toolsCollection As ToolsCollectionBase) Implements IToolsCollectionOwner.OnToolAddedToCollection
		End Sub 'IToolsCollectionOwner_OnToolAddedToCollection

		Private Sub IToolsCollectionOwner_OnBeforeToolRemovedFromCollection(tool As ToolBase, toolsCollection As ToolsCollectionBase) Implements IToolsCollectionOwner.OnBeforeToolRemovedFromCollection
		End Sub 'IToolsCollectionOwner_OnBeforeToolRemovedFromCollection

		Private Sub IToolsCollectionOwner_OnToolRemovedFromCollection(tool As ToolBase, toolsCollection As ToolsCollectionBase) Implements IToolsCollectionOwner.OnToolRemovedFromCollection
		End Sub 'IToolsCollectionOwner_OnToolRemovedFromCollection

		Private Function IToolsCollectionOwner_CanAddType(type As System.Type, toolsCollection As ToolsCollectionBase) As Boolean Implements IToolsCollectionOwner.CanAddType
			' IsSubclassOf is False for ToolBase itself, so only derived tool types may be added.
			Return type.IsSubclassOf(GetType(ToolBase))
		End Function

#End Region

#Region "Extra Shared Props"

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		<Browsable(False)> _
		Protected Overrides ReadOnly Property ExtraSharedPropsCount() As Integer
			Get
				' Reserves one slot beyond the base class's slots; ExtraSharedProps uses the slot
				' at index MyBase.ExtraSharedPropsCount.
				Return MyBase.ExtraSharedPropsCount + 1
			End Get
		End Property

		Private ReadOnly Property ExtraSharedProps() As PopupMenuToolExtraSharedProps
			Get
				' Created on first access. The props are owned by the root tool when there is one,
				' so settings made through any copy belong to the root.
				If Me.GetExtraSharedProps(MyBase.ExtraSharedPropsCount) Is Nothing Then
					Dim props As PopupMenuToolExtraSharedProps

					If Not Me.SharedProps.RootTool Is Nothing Then
						props = New PopupMenuToolExtraSharedProps(TryCast(Me.SharedProps.RootTool, PopupMenuTool))
					Else
						props = New PopupMenuToolExtraSharedProps(Me)
					End If

					Me.SetExtraSharedProps(props, MyBase.ExtraSharedPropsCount)
				End If

				Return DirectCast(Me.GetExtraSharedProps(MyBase.ExtraSharedPropsCount), PopupMenuToolExtraSharedProps)
			End Get
		End Property

		Friend Shared ReadOnly DEFAULT_SIDESTRIP_WIDTH As Integer = 24
		Friend Shared ReadOnly DEFAULT_SIDESTRIP_IMAGE_PADDING As Integer = 2

#End Region

#Region "PopupMenuToolConverter"

		''' <summary>
		'''  TypeConverter for the PopupMenuTool class.
		''' </summary>
		Public Class PopupMenuToolConverter
			Inherits ExpandableObjectConverter

			Public Overrides Function CanConvertTo(context As ITypeDescriptorContext, destinationType As System.Type) As Boolean

				' Adding InstanceDescriptor lets the designer generate code that constructs the
				' tool.
				Return destinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) OrElse MyBase.CanConvertTo(context, destinationType)

			End Function

			Public Overrides Function ConvertTo(context As ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object, destinationType As System.Type) As Object

				If destinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) Then

					Dim pmt As PopupMenuTool = CType(value, PopupMenuTool)

					' The descriptor calls the String constructor with the tool's key. Passing
					' False for completeness tells the designer that the other properties must be
					' serialized separately.
					Dim ci As System.Reflection.ConstructorInfo = GetType(PopupMenuTool).GetConstructor(New Type() {GetType(String)})
					Return New InstanceDescriptor(ci, New Object() {pmt.Key}, False)
				End If
				Return MyBase.ConvertTo(context, culture, value, destinationType)
			End Function 'ConvertTo

			Public Sub New()
			End Sub

		End Class 'PopupMenuToolConverter

#End Region

#Region "PopupMenuToolExtraSharedProps"

		''' <summary>
		''' Holds a menu's settings and resolved settings. Both are created lazily and tied to the
		''' owning tool passed in, which ExtraSharedProps picks as the root tool when one exists.
		''' </summary>
		Private Class PopupMenuToolExtraSharedProps
			Inherits Infragistics.Shared.SubObjectBase

			Private owningTool As PopupMenuTool = Nothing
			Friend _settings As MenuSettings = Nothing
			Private _settingsResolved As MenuSettingsResolved = Nothing

			Friend Sub New(owningTool As PopupMenuTool)
				Me.owningTool = owningTool
			End Sub

			Friend ReadOnly Property Settings() As MenuSettings
				Get
					If Me._settings Is Nothing Then
						' A new MenuSettings is hooked to the owner's change handler so setting
						' changes reach OnSubObjectPropChanged.
						Me._settings = New MenuSettings(Me.owningTool)
						AddHandler Me._settings.SubObjectPropChanged, Me.owningTool.GetSubObjectPropChangeHandler()
					End If

					Return Me._settings
				End Get
			End Property

			Friend ReadOnly Property HasSettings() As Boolean
				Get
					Return Not Me._settings Is Nothing
				End Get
			End Property

			Friend ReadOnly Property SettingsResolved() As MenuSettingsResolved
				Get
					If Me._settingsResolved Is Nothing Then
						Me._settingsResolved = New MenuSettingsResolved(Me.owningTool)
					End If

					Return Me._settingsResolved
				End Get
			End Property

		End Class

#End Region

	End Class 'PopupMenuTool

#Region "UIElement Classes"

	''' <summary>
	''' UIElement that displays the drop down arrow of a popup tool.
	''' </summary>
	Public Class PopupToolDropDownButtonUIElement
		Inherits UIElement

		' The arrow element is cached and reinitialized because its size
		' depends on the large icon usage.
		Private _arrowElement As ArrowUIElement = Nothing

		Friend Sub New(parent As UIElement, tool As ToolBase)
			MyBase.New(parent)

			Me.PrimaryContext = tool
		End Sub

		Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
			Get
				If Not Me.Tool Is Nothing Then
					Dim pi As PopupToolBase = Me.Tool.PopupTool
					' When the popup is open or its arrow is not segmented, XP, 2003 and VS2005
					' styles take the parent's sides masked with &HE, which keeps Top, Right and
					' Bottom and drops Left. Example: a parent with all four sides (15) gives 14.
					If Not pi Is Nothing AndAlso (pi.IsOpen OrElse Not pi.DisplayDropDownArrowSegmented) Then

						If Me.Tool.ToolbarsManager.IsXpOr2003OrVS2005Style Then
							Return CType(CInt((Me.Parent.BorderSides)) And &HE, Border3DSide)
						End If
					End If
				End If

				Return MyBase.BorderSides
			End Get
		End Property

		Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
			Get
				Dim pi As PopupToolBase = Me.Tool.PopupTool

				If Me.ToolbarsManager Is Nothing Then
					' With no toolbars manager, the button simply uses its parent's border style.
					Return Me.Parent.BorderStyle
				End If

				If Not pi Is Nothing AndAlso pi.IsOpen Then

					' Only Office2000 changes the style: inset while open, raised while the tool
					' is active, and no border otherwise. Other styles use the parent's style.
					If Me.ToolbarsManager.Style = ToolbarStyle.Office2000 Then
						Return UIElementBorderStyle.InsetSoft
					Else
						Return Me.Parent.BorderStyle
					End If

				Else
					If Me.ToolbarsManager.Style = ToolbarStyle.Office2000 Then
						If Me.Tool.IsActiveTool Then
							Return UIElementBorderStyle.RaisedSoft
						Else
							Return UIElementBorderStyle.None
						End If
					Else
						Return Me.Parent.BorderStyle
					End If
				End If
			End Get
		End Property

		''' <summary>
		''' Draws no background of its own, so the parent's background shows behind the arrow.
		''' </summary>
		Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
		End Sub

		Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
		End Sub

		Protected Overrides Function OnMouseDown(e As System.Windows.Forms.MouseEventArgs, adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
			Dim popupParent As PopupToolUIElement = TryCast(Me.Parent, PopupToolUIElement)

			If Not popupParent Is Nothing Then
				' Mouse down on the arrow is handed to the parent popup tool element, so the
				' parent decides how to handle it.
				Return popupParent.ForwardOnMouseDown(e, adjustableArea, captureMouseForElement)
			End If

			Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
		End Function

		Protected Overrides Sub PositionChildElements()
			Dim r As Rectangle = Me.Rect
			Dim elementRect As New Rectangle(0, 0, 0, 0)

			' The arrow is recreated or reinitialized each time by ArrowElement, then centred in
			' this element.
			Me.ChildElements.Clear()

			elementRect.Size = Me.ArrowElement.Image.Size

			' Centring uses integer division. Example: Left 10, Width 20 and an arrow width of 6
			' give an X of 10 + (20 - 6) \ 2 = 17.
			elementRect.Offset(r.Left + (r.Width - elementRect.Width) \ 2, r.Top + (r.Height - elementRect.Height) \ 2)

			Me.ArrowElement.Rect = elementRect

			Me.ChildElements.Add(Me.ArrowElement)
		End Sub

#Region "Properties"

		Public ReadOnly Property Tool() As ToolBase
			Get
				Return TryCast(Me.PrimaryContext, ToolBase)
			End Get
		End Property

		Public ReadOnly Property ToolbarsManager() As UltraToolbarsManager
			Get
				Return Me.Tool.ToolbarsManager
			End Get
		End Property

		Friend ReadOnly Property ArrowElement() As ArrowUIElement
			Get
				Dim size As ArrowUIElement.ArrowSize

				If Not Me.Tool.PopupTool Is Nothing Then
					' The arrow size comes from the popup tool when there is one; otherwise large
					' images give the extra large arrow and the small arrow is used otherwise.
					size = Me.Tool.PopupTool.ArrowSize
				Else
					size = If(Me.Tool.UseLargeImagesOnToolbarResolved, ArrowUIElement.ArrowSize.ExtraLarge, ArrowUIElement.ArrowSize.Small)
				End If

				' The element is reused and reinitialized on each access, so a change to large
				' image use changes its size on the next layout.
				If Me._arrowElement Is Nothing Then
					Me._arrowElement = New ArrowUIElement(Me, Me.Tool.ToolbarsManager, ArrowUIElement.ArrowOrientation.Down, size)
				Else
					Me._arrowElement.Initialize(ArrowUIElement.ArrowOrientation.Down, size)
				End If

				Return Me._arrowElement
			End Get
		End Property

#End Region

#Region "Methods"

		Friend Sub InitializeElement(tool As ToolBase)
			Me.PrimaryContext = tool
		End Sub 'InitializeElement

#End Region

	End Class 'PopupToolDropDownButtonUIElement

	''' <summary>
	''' UIElement that displays a tool.
	''' </summary>
	Public Class ToolUIElement
		Inherits UIElement

		Friend Sub New(parent As UIElement, tool As ToolBase)
			MyBase.New(parent)

			Me.PrimaryContext = tool
		End Sub

		Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
			Get
				' Borders show only when the tool is drawn as active and ActiveBorders allows it.
				' Office2000 uses raised soft borders; other styles use solid ones.
				If Me.Tool.DrawAsActive AndAlso Me.ActiveBorders Then
					If Me.Tool.ToolbarsManager.Style = ToolbarStyle.Office2000 Then
						Return UIElementBorderStyle.RaisedSoft
					Else
						Return UIElementBorderStyle.Solid
					End If
				Else
					Return UIElementBorderStyle.None
				End If
			End Get
		End Property

		Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			' Appearance is resolved by the tool using its current active and pressed state.
			Me.Tool.ResolveAppearance(appearance, requestedProps, Me.Tool.DrawAsActive, Me.Tool.IsPressed)
		End Sub

		Protected Overrides Sub OnClick()
			MyBase.OnClick()

			' Check if the toolbars manager is customizing before executing a tool.
			'
			If Not Me.ToolbarsManager.Customizing Then

				' The click is counted first. OnToolClick runs only if the tool is the active tool
				' after trying to activate it, so a refused activation skips the click.
				Me.Tool.IncrementClickCount()
				If Me.ToolbarsManager.ActiveTool IsNot Me.Tool Then
					Me.ToolbarsManager.InternalSetActiveTool(Me.Tool, True, True, True)
				End If

				If Me.ToolbarsManager.ActiveTool Is Me.Tool Then
					Me.Tool.OnToolClick()
				End If

			End If
		End Sub

		Protected Overrides Sub OnDoubleClick(adjustableArea As Boolean)
			' A double click runs the same path as a single click, so the tool is executed again.
			Me.OnClick()
		End Sub

		Protected Overrides Sub OnMouseEnter()
			MyBase.OnMouseEnter()

			' Check if the toolbars manager is customizing before activating a tool.
			'
			If Not Me.ToolbarsManager.Customizing Then

				' Hovering activates the tool only when no tool is being edited.
				If Me.ToolbarsManager.ToolBeingEdited Is Nothing Then
					Me.ToolbarsManager.InternalSetActiveTool(Me.Tool, True, False)
				End If

			End If

		End Sub

		Protected Overrides Sub OnMouseLeave()

			MyBase.OnMouseLeave()

			' The manager can already be gone when the mouse leaves, so the method returns early.
			If Me.ToolbarsManager Is Nothing Then
				Return
			End If

			' Check if the toolbars manager is customizing before deactivating a tool.
			'
			If Not Me.ToolbarsManager.Customizing Then

				If Me.ToolbarsManager.ToolBeingEdited Is Nothing Then
					' Deactivates only if this tool, or the tool it stands in for, is the active
					' one. It is kept active when it sits on the toolbar that holds capture.
					If Me.ToolbarsManager.ActiveTool Is Me.Tool OrElse Me.ToolbarsManager.ActiveTool Is Me.Tool.UnderlyingTool Then

						If Not Me.Tool.OwnerIsToolbarInternal OrElse Me.Tool.OwningToolbarInternal IsNot Me.ToolbarsManager.ToolbarWithCapture Then
							Me.ToolbarsManager.InternalSetActiveTool(Me.Tool, False, False)
						End If

					End If
				End If
			End If
		End Sub

#Region "Properties"

		Public ReadOnly Property Tool() As ToolBase
			Get
				Return TryCast(Me.PrimaryContext, ToolBase)
			End Get
		End Property

		Public ReadOnly Property ToolbarsManager() As UltraToolbarsManager
			Get
				Return Me.Tool.ToolbarsManager
			End Get
		End Property

		Protected Friend Overridable ReadOnly Property ActiveBorders() As Boolean
			Get
				' No tool shows active borders while any tool is being edited, and only the active
				' tool qualifies.
				If Me.ToolbarsManager.ToolBeingEdited IsNot Nothing Then
					Return False
				End If

				' Check to see if this tool is the activetool
				'
				If Me.ToolbarsManager.ActiveTool IsNot Me.Tool Then
					Return False
				End If

				If Not Me.ToolbarsManager.ToolbarWithCapture Is Nothing Then

					' While a toolbar has capture, only tools on that toolbar, or on a popup
					' toolbar, get active borders.
					If Me.Tool.OwnerIsToolbarInternal AndAlso Me.Tool.OwningToolbarInternal Is Me.ToolbarsManager.ToolbarWithCapture Then
						Return True
					Else
						' Tools on a popup toolbar always get the active borders.
						If Me.Tool.OwnerIsToolbarInternal AndAlso Me.Tool.OwningToolbarInternal.ToolbarType = ToolbarType.Popup Then
							Return True

						Else
							Return False

						End If

					End If

				End If

				' The active tool always gets active borders when no toolbar holds capture.
				Return Me.ToolbarsManager.ToolbarWithCapture Is Nothing
			End Get
		End Property

#End Region

#Region "Methods"

		Friend Sub InitializeElement(tool As ToolBase)
			Me.PrimaryContext = tool
		End Sub

#End Region

	End Class

#End Region

End Namespace
