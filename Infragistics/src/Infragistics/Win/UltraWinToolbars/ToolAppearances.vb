' Keeps the appearance settings of a single tool: a base, a menu-only and a toolbar-only
' appearance, each in a normal, hot-tracked and pressed state, plus a Tag, with each appearance
' held in a lazily created AppearanceHolder. Each holder is created on first get or set, hooked to
' the inherited sub-object change handler, and bound to the Appearances collection of the toolbars
' manager reached through the owning ToolPropsBase and its Tool. When a holder's root appearance
' changes, OnSubObjectPropChanged turns it into a change notification tagged with the matching
' PropertyIds value. Serialization writes only holders that report something worth saving, under
' fixed entry names, and the deserialization constructor maps those names back through a shared
' name-to-id table. A deserialized instance has no owner until Initialize is called, and
' InitializeFrom copies cloned appearances from another instance with setter notifications
' suppressed.
#Region "Imports"
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization

Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports Infragistics.Win
#End Region


Namespace Infragistics.Win.UltraWinToolbars

	''' <summary>
	''' ExpandableObjectConverter lets a property grid expand this object into its nine appearance
	''' properties; ToString returning an empty string keeps the collapsed row's value text blank.
	''' </summary>
	<Serializable(), TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
	Public Class ToolAppearances
		Inherits Infragistics.Shared.SubObjectBase
		Implements ISerializable

#Region "Private Vars"

		''' <summary>
		''' Owner used to resolve Tool and ToolbarsManager; it stays Nothing after deserialization
		''' until Initialize supplies it, so no holder can be bound to a collection before then.
		''' </summary>
		Private toolPropsBase As ToolPropsBase = Nothing
		''' <summary>
		''' Each holder field stays Nothing until its property is read or written, or
		''' deserialization fills it; every Has* property treats Nothing as "no appearance set", so
		''' a missing holder is never dereferenced.
		''' </summary>
		Private appearanceHolder As AppearanceHolder = Nothing
		Private appearanceOnMenuHolder As AppearanceHolder = Nothing
		Private appearanceOnToolbarHolder As AppearanceHolder = Nothing
		Private hotTrackAppearanceHolder As AppearanceHolder = Nothing
		Private hotTrackAppearanceOnMenuHolder As AppearanceHolder = Nothing
		Private hotTrackAppearanceOnToolbarHolder As AppearanceHolder = Nothing
		Private pressedAppearanceHolder As AppearanceHolder = Nothing
		Private pressedAppearanceOnMenuHolder As AppearanceHolder = Nothing
		Private pressedAppearanceOnToolbarHolder As AppearanceHolder = Nothing
		''' <summary>
		''' While True, the nine setters store values without calling NotifyPropChange; only
		''' InitializeFrom sets it, and the Reset methods notify regardless of it.
		''' </summary>
		Private isInitializing As Boolean = False

		''' <summary>
		''' Name-to-id table shared by all instances, built by the first deserialization constructor
		''' and then reused; its keys must match the entry names written in GetObjectData.
		''' </summary>
		Private Shared valueToIdMap As System.Collections.Hashtable = Nothing

#End Region 		' Private Vars

#Region "Constructor"

		''' <summary>
		''' Only records the owner; no holder is created until a property is touched, so a fresh
		''' instance serializes nothing.
		''' </summary>
		Friend Sub New(ByVal toolPropsBase As ToolPropsBase)
			Me.toolPropsBase = toolPropsBase
		End Sub


		''' <summary>
		''' Deserialization constructor.
		''' </summary>
		''' <param name="info"></param>
		''' <param name="context"></param>
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			' initialize the map
			If valueToIdMap Is Nothing Then
				' The map is filled in a local variable and only then published to the shared
				' field, so no other instance ever reads a partly filled table; 20 slots with load
				' factor 0.5 leave room for the ten keys.
				Dim map As New System.Collections.Hashtable(20, 0.5F)
				map.Add("Appearance", 0)
				map.Add("AppearanceOnMenu", 1)
				map.Add("AppearanceOnToolbar", 2)
				map.Add("HotTrackAppearance", 3)
				map.Add("HotTrackAppearanceOnMenu", 4)
				map.Add("HotTrackAppearanceOnToolbar", 5)
				map.Add("PressedAppearance", 6)
				map.Add("PressedAppearanceOnMenu", 7)
				map.Add("PressedAppearanceOnToolbar", 8)
				' The Tag entry name comes from the base class so that the name written by
				' SerializeTag and the one read here stay the same; its id 9 routes to
				' DeserializeTag.
				map.Add(TagSerializationName, 9)
				valueToIdMap = map
			End If

			' initialize the properties
			Me.toolPropsBase = Nothing
			' The owner is left Nothing on purpose: ToolbarsManager then returns Nothing, so
			' holders read here carry no collection until Initialize binds them.
			Me.appearanceHolder = Nothing
			Me.appearanceOnMenuHolder = Nothing
			Me.appearanceOnToolbarHolder = Nothing
			Me.hotTrackAppearanceHolder = Nothing
			Me.hotTrackAppearanceOnMenuHolder = Nothing
			Me.hotTrackAppearanceOnToolbarHolder = Nothing
			Me.pressedAppearanceHolder = Nothing
			Me.pressedAppearanceOnMenuHolder = Nothing
			Me.pressedAppearanceOnToolbarHolder = Nothing
			Me.isInitializing = False

			Dim e As SerializationEntry
			' deserialize properties and collections
			Dim enumerator As SerializationInfoEnumerator = info.GetEnumerator()
			' Entries may arrive in any order; each is matched by name alone, so the order written
			' by GetObjectData does not matter here.
			While enumerator.MoveNext()
				e = enumerator.Current
				Dim entryName As String = e.Name
				If Not entryName Is Nothing Then
					' The Hashtable indexer yields Nothing for an unknown key instead of throwing,
					' so entries whose names are not in the map are skipped silently.
					Dim propId As Object = valueToIdMap.Item(entryName)
					If Not propId Is Nothing Then
						' The map stores boxed Integers; CInt unboxes them for the Select Case.
						Select Case CInt(propId)
							Case 0 ' Appearance
								' A holder restored here is not hooked to
								' SubObjectPropChangeHandler, and the getters only hook newly
								' created holders, so its changes are not relayed until Initialize
								' runs with a toolbars manager present.
								Me.appearanceHolder = CType(Utils.DeserializeProperty(e, GetType(AppearanceHolder), Nothing), AppearanceHolder)
							Case 1 ' AppearanceOnMenu
								Me.appearanceOnMenuHolder = CType(Utils.DeserializeProperty(e, GetType(AppearanceHolder), Nothing), AppearanceHolder)
							Case 2 ' AppearanceOnToolbar
								Me.appearanceOnToolbarHolder = CType(Utils.DeserializeProperty(e, GetType(AppearanceHolder), Nothing), AppearanceHolder)
							Case 3 ' HotTrackAppearance
								Me.hotTrackAppearanceHolder = CType(Utils.DeserializeProperty(e, GetType(AppearanceHolder), Nothing), AppearanceHolder)
							Case 4 ' HotTrackAppearanceOnMenu
								Me.hotTrackAppearanceOnMenuHolder = CType(Utils.DeserializeProperty(e, GetType(AppearanceHolder), Nothing), AppearanceHolder)
							Case 5 ' HotTrackAppearanceOnToolbar
								Me.hotTrackAppearanceOnToolbarHolder = CType(Utils.DeserializeProperty(e, GetType(AppearanceHolder), Nothing), AppearanceHolder)
							Case 6 ' PressedAppearance
								Me.pressedAppearanceHolder = CType(Utils.DeserializeProperty(e, GetType(AppearanceHolder), Nothing), AppearanceHolder)
							Case 7 ' PressedAppearanceOnMenu
								Me.pressedAppearanceOnMenuHolder = CType(Utils.DeserializeProperty(e, GetType(AppearanceHolder), Nothing), AppearanceHolder)
							Case 8 ' PressedAppearanceOnToolbar
								Me.pressedAppearanceOnToolbarHolder = CType(Utils.DeserializeProperty(e, GetType(AppearanceHolder), Nothing), AppearanceHolder)
							Case 9 ' Tag
								' The Tag entry is delegated to the base class, which knows its
								' own format.
								DeserializeTag(e)

						End Select
					End If
				End If
			End While
		End Sub

#End Region 		' Constructor

		''' <summary>
		''' Each holder is written only when its ShouldSerialize check passes, so a property left at
		''' its default produces no entry and comes back as a Nothing field after deserialization;
		''' the entry names must equal the keys in valueToIdMap.
		''' </summary>
		Private Shadows Sub System_Runtime_Serialization_ISerializable_GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
			' serialize the Appearance property, only if it has been set
			If Me.ShouldSerializeAppearance() Then
				Utils.SerializeProperty(info, "Appearance", Me.appearanceHolder)
			End If

			' serialize the AppearanceOnMenu property, only if it has been set
			If Me.ShouldSerializeAppearanceOnMenu() Then
				Utils.SerializeProperty(info, "AppearanceOnMenu", Me.appearanceOnMenuHolder)
			End If

			' serialize the AppearanceOnToolbar property, only if it has been set
			If Me.ShouldSerializeAppearanceOnToolbar() Then
				Utils.SerializeProperty(info, "AppearanceOnToolbar", Me.appearanceOnToolbarHolder)
			End If

			' serialize the HotTrackAppearance property, only if it has been set
			If Me.ShouldSerializeHotTrackAppearance() Then
				Utils.SerializeProperty(info, "HotTrackAppearance", Me.hotTrackAppearanceHolder)
			End If

			' serialize the HotTrackAppearanceOnMenu property, only if it has been set
			If Me.ShouldSerializeHotTrackAppearanceOnMenu() Then
				Utils.SerializeProperty(info, "HotTrackAppearanceOnMenu", Me.hotTrackAppearanceOnMenuHolder)
			End If

			' serialize the HotTrackAppearanceOnToolbar property, only if it has been set
			If Me.ShouldSerializeHotTrackAppearanceOnToolbar() Then
				Utils.SerializeProperty(info, "HotTrackAppearanceOnToolbar", Me.hotTrackAppearanceOnToolbarHolder)
			End If

			' serialize the PressedAppearance property, only if it has been set
			If Me.ShouldSerializePressedAppearance() Then
				Utils.SerializeProperty(info, "PressedAppearance", Me.pressedAppearanceHolder)
			End If

			' serialize the PressedAppearanceOnMenu property, only if it has been set
			If Me.ShouldSerializePressedAppearanceOnMenu() Then
				Utils.SerializeProperty(info, "PressedAppearanceOnMenu", Me.pressedAppearanceOnMenuHolder)
			End If

			' serialize the PressedAppearanceOnToolbar property, only if it has been set
			If Me.ShouldSerializePressedAppearanceOnToolbar() Then
				Utils.SerializeProperty(info, "PressedAppearanceOnToolbar", Me.pressedAppearanceOnToolbarHolder)
			End If

			' Call SerializeTag to serialize the Tag property.
			'
			Me.SerializeTag(info)
		End Sub

#Region "OnSubObjectPropChanged"

		''' <summary>
		''' The changed object is compared by reference with each holder's RootAppearance in a fixed
		''' order, and only the first match is reported; for example, if one AppearanceBase is
		''' assigned to both Appearance and PressedAppearance, a change to it raises only
		''' PropertyIds.Appearance. A source matching no holder is dropped. Each Has* check comes
		''' first so an empty holder is never read.
		''' </summary>
		Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)
			If Me.HasAppearance AndAlso Me.appearanceHolder.RootAppearance Is propChange.Source Then
				' Passing propChange along nests the original change inside this notification, so
				' listeners can see what changed inside the appearance.
				Me.NotifyPropChange(PropertyIds.Appearance, propChange)
			ElseIf Me.HasAppearanceOnMenu AndAlso Me.appearanceOnMenuHolder.RootAppearance Is propChange.Source Then
				Me.NotifyPropChange(PropertyIds.AppearanceOnMenu, propChange)
			ElseIf Me.HasAppearanceOnToolbar AndAlso Me.appearanceOnToolbarHolder.RootAppearance Is propChange.Source Then
				Me.NotifyPropChange(PropertyIds.AppearanceOnToolbar, propChange)
			ElseIf Me.HasHotTrackAppearance AndAlso Me.hotTrackAppearanceHolder.RootAppearance Is propChange.Source Then
				Me.NotifyPropChange(PropertyIds.HotTrackAppearance, propChange)
			ElseIf Me.HasHotTrackAppearanceOnMenu AndAlso Me.hotTrackAppearanceOnMenuHolder.RootAppearance Is propChange.Source Then
				Me.NotifyPropChange(PropertyIds.HotTrackAppearanceOnMenu, propChange)
			ElseIf Me.HasHotTrackAppearanceOnToolbar AndAlso Me.hotTrackAppearanceOnToolbarHolder.RootAppearance Is propChange.Source Then
				Me.NotifyPropChange(PropertyIds.HotTrackAppearanceOnToolbar, propChange)
			ElseIf Me.HasPressedAppearance AndAlso Me.pressedAppearanceHolder.RootAppearance Is propChange.Source Then
				Me.NotifyPropChange(PropertyIds.PressedAppearance, propChange)
			ElseIf Me.HasPressedAppearanceOnMenu AndAlso Me.pressedAppearanceOnMenuHolder.RootAppearance Is propChange.Source Then
				Me.NotifyPropChange(PropertyIds.PressedAppearanceOnMenu, propChange)
			ElseIf Me.HasPressedAppearanceOnToolbar AndAlso Me.pressedAppearanceOnToolbarHolder.RootAppearance Is propChange.Source Then
				Me.NotifyPropChange(PropertyIds.PressedAppearanceOnToolbar, propChange)
			End If
		End Sub


#End Region ' OnSubObjectPropChanged

#Region "ToString"

		''' <summary>
		''' An empty string rather than the type name is shown as the value text of the expandable
		''' node in a property grid.
		''' </summary>
		Public Overrides Function ToString() As String
			Return String.Empty
		End Function

#End Region 		' ToString

#Region "Appearance"

		' Appearance
		'
		<LocalizedCategory("LC_Appearance"), _
		LocalizedDescription("LD_ToolAppearances_P_Appearance"), _
		System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property Appearance() As AppearanceBase
			Get
				' Reading the property creates and hooks the holder, but HasAppearance stays False
				' until the holder itself reports an appearance, so a plain read does not make the
				' property serialize.
				If Me.appearanceHolder Is Nothing Then
					Me.appearanceHolder = New AppearanceHolder()
					AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				' ToolbarsManager walks owner, then Tool, then manager, and yields Nothing if any
				' link is missing; the holder is re-bound on every read so it follows the tool's
				' current manager.
				If Not Me.ToolbarsManager Is Nothing Then
					Me.appearanceHolder.Collection = Me.ToolbarsManager.Appearances
				End If

				Return Me.appearanceHolder.Appearance
			End Get
			Set(ByVal Value As AppearanceBase)
				' The assignment is skipped only when the holder exists, already has an appearance
				' and Value is that same object. Setting the same instance twice does nothing the
				' second time; with a holder that has no appearance, even assigning Nothing goes
				' through and raises a notification.
				If Me.appearanceHolder Is Nothing OrElse Me.appearanceHolder.HasAppearance = False OrElse Not Value Is Me.appearanceHolder.Appearance Then
					If Me.appearanceHolder Is Nothing Then
						Me.appearanceHolder = New AppearanceHolder()
						AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					If Not Me.ToolbarsManager Is Nothing Then
						Me.appearanceHolder.Collection = Me.ToolbarsManager.Appearances
					End If

					' The collection is bound before the value is handed over, so the holder
					' already has the manager's collection when it receives Value.
					Me.appearanceHolder.Appearance = Value

					' Suppressed only during InitializeFrom, which copies values without raising
					' one notification per property.
					If Not Me.isInitializing Then
						Me.NotifyPropChange(PropertyIds.Appearance)
					End If
				End If
			End Set
		End Property

		<Browsable(False), _
		DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasAppearance() As Boolean
			Get
				' AndAlso short-circuits, so an unset holder reports False without being touched.
				Return Not Me.appearanceHolder Is Nothing AndAlso Me.appearanceHolder.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializeAppearance() As Boolean
			' Requires both an assigned appearance and the holder's own ShouldSerialize, so an
			' appearance the holder does not consider worth saving is skipped by GetObjectData.
			Return Me.HasAppearance AndAlso Me.appearanceHolder.ShouldSerialize()
		End Function

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
		Public Sub ResetAppearance()
			' Resetting an unset appearance returns early and raises no notification; otherwise
			' the holder object is kept and only its content is reset.
			If Not Me.HasAppearance Then
				Return
			End If

			Me.appearanceHolder.Reset()
			Me.NotifyPropChange(PropertyIds.Appearance)
		End Sub


#End Region 		' Appearance

#Region "AppearanceOnMenu"

		' AppearanceOnMenu
		'
		<LocalizedCategory("LC_Appearance"), _
		LocalizedDescription("LD_ToolAppearances_P_AppearanceOnMenu"), _
		System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property AppearanceOnMenu() As AppearanceBase
			Get
				' Same lazy-create, hook and bind sequence as Appearance, applied to the menu
				' holder.
				If Me.appearanceOnMenuHolder Is Nothing Then
					Me.appearanceOnMenuHolder = New AppearanceHolder()
					AddHandler Me.appearanceOnMenuHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If Not Me.ToolbarsManager Is Nothing Then
					Me.appearanceOnMenuHolder.Collection = Me.ToolbarsManager.Appearances
				End If

				Return Me.appearanceOnMenuHolder.Appearance
			End Get
			Set(ByVal Value As AppearanceBase)
				' Same identity guard as Appearance: re-assigning the current menu appearance is a
				' no-op and raises no notification.
				If Me.appearanceOnMenuHolder Is Nothing OrElse Me.appearanceOnMenuHolder.HasAppearance = False OrElse Not Value Is Me.appearanceOnMenuHolder.Appearance Then
					If Me.appearanceOnMenuHolder Is Nothing Then
						Me.appearanceOnMenuHolder = New AppearanceHolder()
						AddHandler Me.appearanceOnMenuHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					If Not Me.ToolbarsManager Is Nothing Then
						Me.appearanceOnMenuHolder.Collection = Me.ToolbarsManager.Appearances
					End If

					Me.appearanceOnMenuHolder.Appearance = Value

					If Not Me.isInitializing Then
						' Listeners receive PropertyIds.AppearanceOnMenu, the same id
						' OnSubObjectPropChanged uses for edits inside this appearance.
						Me.NotifyPropChange(PropertyIds.AppearanceOnMenu)
					End If
				End If
			End Set
		End Property

		<Browsable(False), _
		DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasAppearanceOnMenu() As Boolean
			Get
				' False when the menu holder was never created or holds no appearance.
				Return Not Me.appearanceOnMenuHolder Is Nothing AndAlso Me.appearanceOnMenuHolder.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializeAppearanceOnMenu() As Boolean
			Return Me.HasAppearanceOnMenu AndAlso Me.appearanceOnMenuHolder.ShouldSerialize()
		End Function

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
		Public Sub ResetAppearanceOnMenu()
			' No-op when no menu appearance is set, so Reset raises nothing for untouched slots.
			If Not Me.HasAppearanceOnMenu Then
				Return
			End If

			Me.appearanceOnMenuHolder.Reset()
			Me.NotifyPropChange(PropertyIds.AppearanceOnMenu)
		End Sub


#End Region 		' AppearanceOnMenu

#Region "AppearanceOnToolbar"

		' AppearanceOnToolbar
		'
		<LocalizedCategory("LC_Appearance"), _
		LocalizedDescription("LD_ToolAppearances_P_AppearanceOnToolbar"), _
		System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property AppearanceOnToolbar() As AppearanceBase
			Get
				' The toolbar holder is created and hooked on first read, then re-bound to the
				' current manager's collection on every read.
				If Me.appearanceOnToolbarHolder Is Nothing Then
					Me.appearanceOnToolbarHolder = New AppearanceHolder()
					AddHandler Me.appearanceOnToolbarHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If Not Me.ToolbarsManager Is Nothing Then
					Me.appearanceOnToolbarHolder.Collection = Me.ToolbarsManager.Appearances
				End If

				Return Me.appearanceOnToolbarHolder.Appearance
			End Get
			Set(ByVal Value As AppearanceBase)
				' Skips only a repeat assignment of the same instance while the holder already has
				' an appearance.
				If Me.appearanceOnToolbarHolder Is Nothing OrElse Me.appearanceOnToolbarHolder.HasAppearance = False OrElse Not Value Is Me.appearanceOnToolbarHolder.Appearance Then
					If Me.appearanceOnToolbarHolder Is Nothing Then
						Me.appearanceOnToolbarHolder = New AppearanceHolder()
						AddHandler Me.appearanceOnToolbarHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					If Not Me.ToolbarsManager Is Nothing Then
						Me.appearanceOnToolbarHolder.Collection = Me.ToolbarsManager.Appearances
					End If

					Me.appearanceOnToolbarHolder.Appearance = Value

					If Not Me.isInitializing Then
						' Notification uses PropertyIds.AppearanceOnToolbar, matching the id
						' raised for changes inside the appearance.
						Me.NotifyPropChange(PropertyIds.AppearanceOnToolbar)
					End If
				End If
			End Set
		End Property

		<Browsable(False), _
		DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasAppearanceOnToolbar() As Boolean
			Get
				Return Not Me.appearanceOnToolbarHolder Is Nothing AndAlso Me.appearanceOnToolbarHolder.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializeAppearanceOnToolbar() As Boolean
			Return Me.HasAppearanceOnToolbar AndAlso Me.appearanceOnToolbarHolder.ShouldSerialize()
		End Function

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
		Public Sub ResetAppearanceOnToolbar()
			' Returns early when nothing is set, so no notification is raised.
			If Not Me.HasAppearanceOnToolbar Then
				Return
			End If

			Me.appearanceOnToolbarHolder.Reset()
			Me.NotifyPropChange(PropertyIds.AppearanceOnToolbar)
		End Sub

#End Region 		' AppearanceOnToolbar

#Region "HotTrackAppearance"

		' HotTrackAppearance
		'
		<LocalizedCategory("LC_Appearance"), _
		LocalizedDescription("LD_ToolAppearances_P_HotTrackAppearance"), _
		System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property HotTrackAppearance() As AppearanceBase
			Get
				' Hot-track holder: same lazy creation, handler hookup and collection binding as
				' the other getters.
				If Me.hotTrackAppearanceHolder Is Nothing Then
					Me.hotTrackAppearanceHolder = New AppearanceHolder()
					AddHandler Me.hotTrackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If Not Me.ToolbarsManager Is Nothing Then
					Me.hotTrackAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
				End If

				Return Me.hotTrackAppearanceHolder.Appearance
			End Get
			Set(ByVal Value As AppearanceBase)
				' Identity guard as in the other setters; a different instance or a first
				' assignment always passes.
				If Me.hotTrackAppearanceHolder Is Nothing OrElse Me.hotTrackAppearanceHolder.HasAppearance = False OrElse Not Value Is Me.hotTrackAppearanceHolder.Appearance Then
					If Me.hotTrackAppearanceHolder Is Nothing Then
						Me.hotTrackAppearanceHolder = New AppearanceHolder()
						AddHandler Me.hotTrackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					If Not Me.ToolbarsManager Is Nothing Then
						Me.hotTrackAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
					End If

					Me.hotTrackAppearanceHolder.Appearance = Value

					If Not Me.isInitializing Then
						' Raises PropertyIds.HotTrackAppearance unless InitializeFrom is copying.
						Me.NotifyPropChange(PropertyIds.HotTrackAppearance)
					End If
				End If
			End Set
		End Property

		<Browsable(False), _
		DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasHotTrackAppearance() As Boolean
			Get
				Return Not Me.hotTrackAppearanceHolder Is Nothing AndAlso Me.hotTrackAppearanceHolder.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializeHotTrackAppearance() As Boolean
			' Both the Has check and the holder's ShouldSerialize must be True for GetObjectData
			' to write this entry.
			Return Me.HasHotTrackAppearance AndAlso Me.hotTrackAppearanceHolder.ShouldSerialize()
		End Function

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
		Public Sub ResetHotTrackAppearance()
			If Not Me.HasHotTrackAppearance Then
				Return
			End If

			' Only the holder's content is reset; the holder object and its handler stay in place.
			Me.hotTrackAppearanceHolder.Reset()
			Me.NotifyPropChange(PropertyIds.HotTrackAppearance)
		End Sub


#End Region 		' HotTrackAppearance

#Region "HotTrackAppearanceOnMenu"

		' HotTrackAppearanceOnMenu
		'
		<LocalizedCategory("LC_Appearance"), _
		LocalizedDescription("LD_ToolAppearances_P_HotTrackAppearanceOnMenu"), _
		System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property HotTrackAppearanceOnMenu() As AppearanceBase
			Get
				' Menu hot-track holder: same lazy creation and binding sequence.
				If Me.hotTrackAppearanceOnMenuHolder Is Nothing Then
					Me.hotTrackAppearanceOnMenuHolder = New AppearanceHolder()
					AddHandler Me.hotTrackAppearanceOnMenuHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If Not Me.ToolbarsManager Is Nothing Then
					Me.hotTrackAppearanceOnMenuHolder.Collection = Me.ToolbarsManager.Appearances
				End If

				Return Me.hotTrackAppearanceOnMenuHolder.Appearance
			End Get
			Set(ByVal Value As AppearanceBase)
				' Same-instance re-assignment is ignored once the holder has an appearance.
				If Me.hotTrackAppearanceOnMenuHolder Is Nothing OrElse Me.hotTrackAppearanceOnMenuHolder.HasAppearance = False OrElse Not Value Is Me.hotTrackAppearanceOnMenuHolder.Appearance Then
					If Me.hotTrackAppearanceOnMenuHolder Is Nothing Then
						Me.hotTrackAppearanceOnMenuHolder = New AppearanceHolder()
						AddHandler Me.hotTrackAppearanceOnMenuHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					If Not Me.ToolbarsManager Is Nothing Then
						Me.hotTrackAppearanceOnMenuHolder.Collection = Me.ToolbarsManager.Appearances
					End If

					Me.hotTrackAppearanceOnMenuHolder.Appearance = Value

					If Not Me.isInitializing Then
						' Notifies with PropertyIds.HotTrackAppearanceOnMenu.
						Me.NotifyPropChange(PropertyIds.HotTrackAppearanceOnMenu)
					End If
				End If
			End Set
		End Property

		<Browsable(False), _
		DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasHotTrackAppearanceOnMenu() As Boolean
			Get
				Return Not Me.hotTrackAppearanceOnMenuHolder Is Nothing AndAlso Me.hotTrackAppearanceOnMenuHolder.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializeHotTrackAppearanceOnMenu() As Boolean
			Return Me.HasHotTrackAppearanceOnMenu AndAlso Me.hotTrackAppearanceOnMenuHolder.ShouldSerialize()
		End Function

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
		Public Sub ResetHotTrackAppearanceOnMenu()
			' Early return keeps Reset silent for an unset slot.
			If Not Me.HasHotTrackAppearanceOnMenu Then
				Return
			End If

			Me.hotTrackAppearanceOnMenuHolder.Reset()
			Me.NotifyPropChange(PropertyIds.HotTrackAppearanceOnMenu)
		End Sub


#End Region 		' HotTrackAppearanceOnMenu

#Region "HotTrackAppearanceOnToolbar"

		' HotTrackAppearanceOnToolbar
		'
		<LocalizedCategory("LC_Appearance"), _
		LocalizedDescription("LD_ToolAppearances_P_HotTrackAppearanceOnToolbar"), _
		System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property HotTrackAppearanceOnToolbar() As AppearanceBase
			Get
				' Toolbar hot-track holder: same lazy creation and binding sequence.
				If Me.hotTrackAppearanceOnToolbarHolder Is Nothing Then
					Me.hotTrackAppearanceOnToolbarHolder = New AppearanceHolder()
					AddHandler Me.hotTrackAppearanceOnToolbarHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If Not Me.ToolbarsManager Is Nothing Then
					Me.hotTrackAppearanceOnToolbarHolder.Collection = Me.ToolbarsManager.Appearances
				End If

				Return Me.hotTrackAppearanceOnToolbarHolder.Appearance
			End Get
			Set(ByVal Value As AppearanceBase)
				' Same identity guard as the other setters.
				If Me.hotTrackAppearanceOnToolbarHolder Is Nothing OrElse Me.hotTrackAppearanceOnToolbarHolder.HasAppearance = False OrElse Not Value Is Me.hotTrackAppearanceOnToolbarHolder.Appearance Then
					If Me.hotTrackAppearanceOnToolbarHolder Is Nothing Then
						Me.hotTrackAppearanceOnToolbarHolder = New AppearanceHolder()
						AddHandler Me.hotTrackAppearanceOnToolbarHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					If Not Me.ToolbarsManager Is Nothing Then
						Me.hotTrackAppearanceOnToolbarHolder.Collection = Me.ToolbarsManager.Appearances
					End If

					Me.hotTrackAppearanceOnToolbarHolder.Appearance = Value

					If Not Me.isInitializing Then
						' Notifies with PropertyIds.HotTrackAppearanceOnToolbar unless copying.
						Me.NotifyPropChange(PropertyIds.HotTrackAppearanceOnToolbar)
					End If
				End If
			End Set
		End Property

		<Browsable(False), _
		DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasHotTrackAppearanceOnToolbar() As Boolean
			Get
				Return Not Me.hotTrackAppearanceOnToolbarHolder Is Nothing AndAlso Me.hotTrackAppearanceOnToolbarHolder.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializeHotTrackAppearanceOnToolbar() As Boolean
			Return Me.HasHotTrackAppearanceOnToolbar AndAlso Me.hotTrackAppearanceOnToolbarHolder.ShouldSerialize()
		End Function

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
		Public Sub ResetHotTrackAppearanceOnToolbar()
			' No-op when unset.
			If Not Me.HasHotTrackAppearanceOnToolbar Then
				Return
			End If

			Me.hotTrackAppearanceOnToolbarHolder.Reset()
			Me.NotifyPropChange(PropertyIds.HotTrackAppearanceOnToolbar)
		End Sub

#End Region 		' HotTrackAppearanceOnToolbar

#Region "PressedAppearance"

		' PressedAppearance
		'
		<LocalizedCategory("LC_Appearance"), _
		LocalizedDescription("LD_ToolAppearances_P_PressedAppearance"), _
		System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property PressedAppearance() As AppearanceBase
			Get
				' Pressed-state holder: same lazy creation and binding sequence.
				If Me.pressedAppearanceHolder Is Nothing Then
					Me.pressedAppearanceHolder = New AppearanceHolder()
					AddHandler Me.pressedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If Not Me.ToolbarsManager Is Nothing Then
					Me.pressedAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
				End If

				Return Me.pressedAppearanceHolder.Appearance
			End Get
			Set(ByVal Value As AppearanceBase)
				' Same identity guard; assigning a new instance always stores it and notifies.
				If Me.pressedAppearanceHolder Is Nothing OrElse Me.pressedAppearanceHolder.HasAppearance = False OrElse Not Value Is Me.pressedAppearanceHolder.Appearance Then
					If Me.pressedAppearanceHolder Is Nothing Then
						Me.pressedAppearanceHolder = New AppearanceHolder()
						AddHandler Me.pressedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					If Not Me.ToolbarsManager Is Nothing Then
						Me.pressedAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
					End If

					Me.pressedAppearanceHolder.Appearance = Value

					If Not Me.isInitializing Then
						' Notifies with PropertyIds.PressedAppearance unless copying.
						Me.NotifyPropChange(PropertyIds.PressedAppearance)
					End If
				End If
			End Set
		End Property

		<Browsable(False), _
		DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasPressedAppearance() As Boolean
			Get
				Return Not Me.pressedAppearanceHolder Is Nothing AndAlso Me.pressedAppearanceHolder.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializePressedAppearance() As Boolean
			' Written by GetObjectData under the name "PressedAppearance" only when this returns
			' True.
			Return Me.HasPressedAppearance AndAlso Me.pressedAppearanceHolder.ShouldSerialize()
		End Function

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
		Public Sub ResetPressedAppearance()
			If Not Me.HasPressedAppearance Then
				Return
			End If

			' Only the content is reset; the holder stays hooked.
			Me.pressedAppearanceHolder.Reset()
			Me.NotifyPropChange(PropertyIds.PressedAppearance)
		End Sub


#End Region 		' PressedAppearance

#Region "PressedAppearanceOnMenu"

		' PressedAppearanceOnMenu
		'
		<LocalizedCategory("LC_Appearance"), _
		LocalizedDescription("LD_ToolAppearances_P_PressedAppearanceOnMenu"), _
		System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property PressedAppearanceOnMenu() As AppearanceBase
			Get
				' Menu pressed-state holder: same lazy creation and binding sequence.
				If Me.pressedAppearanceOnMenuHolder Is Nothing Then
					Me.pressedAppearanceOnMenuHolder = New AppearanceHolder()
					AddHandler Me.pressedAppearanceOnMenuHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If Not Me.ToolbarsManager Is Nothing Then
					Me.pressedAppearanceOnMenuHolder.Collection = Me.ToolbarsManager.Appearances
				End If

				Return Me.pressedAppearanceOnMenuHolder.Appearance
			End Get
			Set(ByVal Value As AppearanceBase)
				' Same identity guard as the other setters.
				If Me.pressedAppearanceOnMenuHolder Is Nothing OrElse Me.pressedAppearanceOnMenuHolder.HasAppearance = False OrElse Not Value Is Me.pressedAppearanceOnMenuHolder.Appearance Then
					If Me.pressedAppearanceOnMenuHolder Is Nothing Then
						Me.pressedAppearanceOnMenuHolder = New AppearanceHolder()
						AddHandler Me.pressedAppearanceOnMenuHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					If Not Me.ToolbarsManager Is Nothing Then
						Me.pressedAppearanceOnMenuHolder.Collection = Me.ToolbarsManager.Appearances
					End If

					Me.pressedAppearanceOnMenuHolder.Appearance = Value

					If Not Me.isInitializing Then
						' Notifies with PropertyIds.PressedAppearanceOnMenu unless copying.
						Me.NotifyPropChange(PropertyIds.PressedAppearanceOnMenu)
					End If
				End If
			End Set
		End Property

		<Browsable(False), _
		DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasPressedAppearanceOnMenu() As Boolean
			Get
				Return Not Me.pressedAppearanceOnMenuHolder Is Nothing AndAlso Me.pressedAppearanceOnMenuHolder.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializePressedAppearanceOnMenu() As Boolean
			Return Me.HasPressedAppearanceOnMenu AndAlso Me.pressedAppearanceOnMenuHolder.ShouldSerialize()
		End Function

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
		Public Sub ResetPressedAppearanceOnMenu()
			' No-op when unset.
			If Not Me.HasPressedAppearanceOnMenu Then
				Return
			End If

			Me.pressedAppearanceOnMenuHolder.Reset()
			Me.NotifyPropChange(PropertyIds.PressedAppearanceOnMenu)
		End Sub


#End Region 		' PressedAppearanceOnMenu

#Region "PressedAppearanceOnToolbar"

		' PressedAppearanceOnToolbar
		'
		<LocalizedCategory("LC_Appearance"), _
		LocalizedDescription("LD_ToolAppearances_P_PressedAppearanceOnToolbar"), _
		System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property PressedAppearanceOnToolbar() As AppearanceBase
			Get
				' Toolbar pressed-state holder: same lazy creation and binding sequence.
				If Me.pressedAppearanceOnToolbarHolder Is Nothing Then
					Me.pressedAppearanceOnToolbarHolder = New AppearanceHolder()
					AddHandler Me.pressedAppearanceOnToolbarHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If Not Me.ToolbarsManager Is Nothing Then
					Me.pressedAppearanceOnToolbarHolder.Collection = Me.ToolbarsManager.Appearances
				End If

				Return Me.pressedAppearanceOnToolbarHolder.Appearance
			End Get
			Set(ByVal Value As AppearanceBase)
				' Same identity guard as the other setters.
				If Me.pressedAppearanceOnToolbarHolder Is Nothing OrElse Me.pressedAppearanceOnToolbarHolder.HasAppearance = False OrElse Not Value Is Me.pressedAppearanceOnToolbarHolder.Appearance Then
					If Me.pressedAppearanceOnToolbarHolder Is Nothing Then
						Me.pressedAppearanceOnToolbarHolder = New AppearanceHolder()
						AddHandler Me.pressedAppearanceOnToolbarHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					If Not Me.ToolbarsManager Is Nothing Then
						Me.pressedAppearanceOnToolbarHolder.Collection = Me.ToolbarsManager.Appearances
					End If

					Me.pressedAppearanceOnToolbarHolder.Appearance = Value

					If Not Me.isInitializing Then
						' Notifies with PropertyIds.PressedAppearanceOnToolbar unless copying.
						Me.NotifyPropChange(PropertyIds.PressedAppearanceOnToolbar)
					End If
				End If
			End Set
		End Property

		<Browsable(False), _
		DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasPressedAppearanceOnToolbar() As Boolean
			Get
				Return Not Me.pressedAppearanceOnToolbarHolder Is Nothing AndAlso Me.pressedAppearanceOnToolbarHolder.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializePressedAppearanceOnToolbar() As Boolean
			Return Me.HasPressedAppearanceOnToolbar AndAlso Me.pressedAppearanceOnToolbarHolder.ShouldSerialize()
		End Function

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
		Public Sub ResetPressedAppearanceOnToolbar()
			' No-op when unset.
			If Not Me.HasPressedAppearanceOnToolbar Then
				Return
			End If

			Me.pressedAppearanceOnToolbarHolder.Reset()
			Me.NotifyPropChange(PropertyIds.PressedAppearanceOnToolbar)
		End Sub


#End Region 		' PressedAppearanceOnToolbar

#Region "Properties"

		''' <summary>
		''' Nothing while the instance has no owner, for example right after deserialization and
		''' before Initialize.
		''' </summary>
		Friend ReadOnly Property Tool() As ToolBase
			Get
				If Not Me.toolPropsBase Is Nothing Then
					Return Me.toolPropsBase.Tool
				End If
				Return Nothing
			End Get
		End Property

		''' <summary>
		''' Recomputed on each call rather than cached, so getters and Initialize always see the
		''' tool's current manager; Nothing when the owner or tool is missing.
		''' </summary>
		Friend ReadOnly Property ToolbarsManager() As UltraToolbarsManager
			Get
				If Not Me.Tool Is Nothing Then
					Return Me.Tool.ToolbarsManager
				End If

				Return Nothing
			End Get
		End Property

#End Region ' Properties

#Region "Methods"

		''' <summary>
		''' Each step raises its own notification only if that slot had an appearance, so an
		''' untouched instance raises none; ResetTag runs last.
		''' </summary>
		Public Overridable Sub Reset()
			Me.ResetAppearance()
			Me.ResetAppearanceOnMenu()
			Me.ResetAppearanceOnToolbar()

			Me.ResetHotTrackAppearance()
			Me.ResetHotTrackAppearanceOnMenu()
			Me.ResetHotTrackAppearanceOnToolbar()

			Me.ResetPressedAppearance()
			Me.ResetPressedAppearanceOnMenu()
			Me.ResetPressedAppearanceOnToolbar()

			Me.ResetTag()
		End Sub

		''' <summary>
		''' True as soon as any one of the nine appearances or the Tag needs saving; OrElse stops at
		''' the first True.
		''' </summary>
		Protected Friend Overridable Function ShouldSerialize() As Boolean
			Return Me.ShouldSerializeAppearance() OrElse Me.ShouldSerializeAppearanceOnMenu() OrElse Me.ShouldSerializeAppearanceOnToolbar() _
				OrElse Me.ShouldSerializeHotTrackAppearance() OrElse Me.ShouldSerializeHotTrackAppearanceOnMenu() OrElse Me.ShouldSerializeHotTrackAppearanceOnToolbar() _
				OrElse Me.ShouldSerializePressedAppearance() OrElse Me.ShouldSerializePressedAppearanceOnMenu() OrElse Me.ShouldSerializePressedAppearanceOnToolbar() OrElse Me.ShouldSerializeTag()
		End Function

		''' <summary>
		''' The owner is replaced even when the new manager is Nothing; in that case holders keep
		''' their previous collection and handler state unchanged.
		''' </summary>
		Friend Sub Initialize(ByVal toolPropsBase As ToolPropsBase)
			Me.toolPropsBase = toolPropsBase

			' This initialize is called when the tool is added to the toolbar and
			' whenever the ToolbarsManager property on the tool changes.
			' We set the Collection property on the appearances.
			If Not Me.ToolbarsManager Is Nothing Then
				' Only existing holders are bound here; slots still Nothing are created and bound
				' later by their getters.
				If Not appearanceHolder Is Nothing Then
					Me.appearanceHolder.Collection = Me.ToolbarsManager.Appearances
					' Removing before adding leaves exactly one subscription whether the holder
					' was already hooked (created by a getter) or not (restored by
					' deserialization), so repeated Initialize calls never relay a change twice.
					RemoveHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If
				If Not appearanceOnMenuHolder Is Nothing Then
					Me.appearanceOnMenuHolder.Collection = Me.ToolbarsManager.Appearances
					RemoveHandler Me.appearanceOnMenuHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					AddHandler Me.appearanceOnMenuHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If
				If Not appearanceOnToolbarHolder Is Nothing Then
					Me.appearanceOnToolbarHolder.Collection = Me.ToolbarsManager.Appearances
					RemoveHandler Me.appearanceOnToolbarHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					AddHandler Me.appearanceOnToolbarHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If
				If Not hotTrackAppearanceHolder Is Nothing Then
					Me.hotTrackAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
					RemoveHandler Me.hotTrackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					AddHandler Me.hotTrackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If
				If Not hotTrackAppearanceOnMenuHolder Is Nothing Then
					Me.hotTrackAppearanceOnMenuHolder.Collection = Me.ToolbarsManager.Appearances
					RemoveHandler Me.hotTrackAppearanceOnMenuHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					AddHandler Me.hotTrackAppearanceOnMenuHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If
				If Not hotTrackAppearanceOnToolbarHolder Is Nothing Then
					Me.hotTrackAppearanceOnToolbarHolder.Collection = Me.ToolbarsManager.Appearances
					RemoveHandler Me.hotTrackAppearanceOnToolbarHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					AddHandler Me.hotTrackAppearanceOnToolbarHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If
				If Not pressedAppearanceHolder Is Nothing Then
					Me.pressedAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
					RemoveHandler Me.pressedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					AddHandler Me.pressedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If
				If Not pressedAppearanceOnMenuHolder Is Nothing Then
					Me.pressedAppearanceOnMenuHolder.Collection = Me.ToolbarsManager.Appearances
					RemoveHandler Me.pressedAppearanceOnMenuHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					AddHandler Me.pressedAppearanceOnMenuHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If
				If Not pressedAppearanceOnToolbarHolder Is Nothing Then
					Me.pressedAppearanceOnToolbarHolder.Collection = Me.ToolbarsManager.Appearances
					RemoveHandler Me.pressedAppearanceOnToolbarHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					AddHandler Me.pressedAppearanceOnToolbarHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If
			End If
		End Sub

		''' <summary>
		''' The flag is cleared in Finally so a failing Clone cannot leave notifications suppressed.
		''' Only slots set in source are copied; slots already set here but empty in source keep
		''' their values, and Tag is not copied.
		''' </summary>
		Friend Sub InitializeFrom(ByVal source As ToolAppearances)
			' Suppress change notifications while copying the appearances.
			Me.isInitializing = True
			Try
				If source.HasAppearance Then
					' The value is cloned so later edits to source's appearance do not affect this
					' instance; the setter still binds the holder to the current collection and
					' hooks its handler.
					Me.Appearance = DirectCast(source.Appearance.Clone(), AppearanceBase)
				End If
				If source.HasAppearanceOnMenu Then
					Me.AppearanceOnMenu = DirectCast(source.AppearanceOnMenu.Clone(), AppearanceBase)
				End If
				If source.HasAppearanceOnToolbar Then
					Me.AppearanceOnToolbar = DirectCast(source.AppearanceOnToolbar.Clone(), AppearanceBase)
				End If
				If source.HasHotTrackAppearance Then
					Me.HotTrackAppearance = DirectCast(source.HotTrackAppearance.Clone(), AppearanceBase)
				End If
				If source.HasHotTrackAppearanceOnMenu Then
					Me.HotTrackAppearanceOnMenu = DirectCast(source.HotTrackAppearanceOnMenu.Clone(), AppearanceBase)
				End If
				If source.HasHotTrackAppearanceOnToolbar Then
					Me.HotTrackAppearanceOnToolbar = DirectCast(source.HotTrackAppearanceOnToolbar.Clone(), AppearanceBase)
				End If
				If source.HasPressedAppearance Then
					Me.PressedAppearance = DirectCast(source.PressedAppearance.Clone(), AppearanceBase)
				End If
				If source.HasPressedAppearanceOnMenu Then
					Me.PressedAppearanceOnMenu = DirectCast(source.PressedAppearanceOnMenu.Clone(), AppearanceBase)
				End If
				If source.HasPressedAppearanceOnToolbar Then
					Me.PressedAppearanceOnToolbar = DirectCast(source.PressedAppearanceOnToolbar.Clone(), AppearanceBase)
				End If
			Finally
				Me.isInitializing = False
			End Try
		End Sub

#End Region 'Methods

	End Class


End Namespace
