' Holds the look and display settings that a toolbars manager, a toolbar or a popup menu tool
' shares among its tools: five optional appearances and a tool display style. Each appearance
' lives in a lazily created AppearanceHolder that is bound to the manager's Appearances collection
' once an owner leads to a manager. Change events from those holders come back through
' OnSubObjectPropChanged and are passed on under the matching property id. Serialization writes
' only non-default values, and the deserializing constructor restores them by entry name. After
' deserialization, Initialize must be called to attach the owner, bind the holders and hook their
' events.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports System.Runtime.Serialization
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars


Namespace Infragistics.Win.UltraWinToolbars

#Region "SettingsBase Class"

	''' <summary>
    ''' SettingsBase is an object that defines UltraToolbarsManager level object.
    ''' </summary>
    Public MustInherit Class SettingsBase
        Inherits SubObjectBase

#Region "Private Vars"
        ''' <summary>
        ''' The manager, toolbar or tool that owns these settings. It is set by the Friend
        ''' constructor or by Initialize, and ToolbarsManager resolves the manager from it on every
        ''' access.
        ''' </summary>
        Private owner As Object = Nothing
		''' <summary>
		''' Each holder below stays Nothing until its property is read or assigned, or until
		''' deserialization fills it. The Has*, ShouldSerialize* and Reset* members treat Nothing as
		''' "no appearance set".
		''' </summary>
		Private appearanceHolder As AppearanceHolder = Nothing                'ap
        Private editAppearanceHolder As AppearanceHolder = Nothing            'ap
        Private hotTrackAppearanceHolder As AppearanceHolder = Nothing        'ap
        Private pressedAppearanceHolder As AppearanceHolder = Nothing         'ap
        Private toolAppearanceHolder As AppearanceHolder = Nothing            'ap
		''' <summary>
		''' Default is the unset state. ShouldSerializeToolDisplayStyle compares against it, so any
		''' other value gets persisted.
		''' </summary>
		Private toolDisplayStyleValue As ToolDisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.Default

#End Region
		' made ctor internal 
        Friend Sub New(ByVal owner As Object)
            ' Unlike Initialize, this only stores the owner. Holders are created later, so there
            ' is nothing to bind or hook yet.
            Me.owner = owner
        End Sub

        ''' <summary>
        ''' Deserializing constructor. It restores the holders and the display style but sets no
        ''' owner and adds no event handlers. A later Initialize call binds the holders to the
        ''' manager's collection and subscribes to their change events.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            Dim entry As SerializationEntry
            ' Entries are walked in whatever order they were written. A name that matches no case
            ' is skipped, so older or newer streams with extra entries still load.
            Dim e As SerializationInfoEnumerator = info.GetEnumerator

            While e.MoveNext()
                entry = e.Current()

                ' These names must match the ones GetObjectData writes, or a value will be written
                ' but never read back.
                Select Case entry.Name
                    Case "Appearance"           'ap
                        ' The current field is passed as the fallback value for
                        ' DeserializeProperty. At this point it is always Nothing, because fields
                        ' start that way.
                        appearanceHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), appearanceHolder), AppearanceHolder)
                    Case "EditAppearance"       'ap
                        editAppearanceHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), editAppearanceHolder), AppearanceHolder)
                    Case "HotTrackAppearance"   'ap
                        hotTrackAppearanceHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), hotTrackAppearanceHolder), AppearanceHolder)
                    Case "PressedAppearance"    'ap
                        pressedAppearanceHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), pressedAppearanceHolder), AppearanceHolder)
                    Case "ToolAppearance"       'ap
                        toolAppearanceHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), toolAppearanceHolder), AppearanceHolder)
                    ' The tag entry goes to the base class helper, which pairs with SerializeTag
                    ' in GetObjectData.
                    Case TagSerializationName
                        DeserializeTag(entry)
                    Case "ToolDisplayStyle"
                        Me.toolDisplayStyleValue = CType(Utils.DeserializeProperty(entry, GetType(ToolDisplayStyle), Me.toolDisplayStyleValue), ToolDisplayStyle)
                End Select
            End While
        End Sub

        ''' <summary>
        ''' Writes only the parts whose ShouldSerialize* check passes, so a settings object left at
        ''' its defaults produces just the tag entry, if any. Overriding classes can add their own
        ''' entries.
        ''' </summary>
        Protected Overridable Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            If Me.ShouldSerializeAppearance() Then                  'ap
                Utils.SerializeProperty(info, "Appearance", Me.appearanceHolder)
            End If

            If Me.ShouldSerializeEditAppearance() Then              'ap
                Utils.SerializeProperty(info, "EditAppearance", Me.editAppearanceHolder)
            End If

            If Me.ShouldSerializeHotTrackAppearance() Then          'ap
                Utils.SerializeProperty(info, "HotTrackAppearance", Me.hotTrackAppearanceHolder)
            End If

            If Me.ShouldSerializePressedAppearance() Then           'ap
                Utils.SerializeProperty(info, "PressedAppearance", Me.pressedAppearanceHolder)
            End If

            If Me.ShouldSerializeToolAppearance() Then              'ap
                Utils.SerializeProperty(info, "ToolAppearance", Me.toolAppearanceHolder)
            End If

            If ShouldSerializeToolDisplayStyle() Then
                Utils.SerializeProperty(info, "ToolDisplayStyle", Me.toolDisplayStyleValue)
            End If

            ' The tag is handed to the base class helper without a local check; any filtering
            ' happens there.
            SerializeTag(info)
        End Sub

        ''' <summary>
        ''' Maps a change raised by one of the five root appearances to that appearance's property
        ''' id and re-raises it from this object. Checks run in a fixed order and stop at the first
        ''' match. A change from any other source is dropped, because the base implementation is not
        ''' called.
        ''' </summary>
        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)
            If Me.HasAppearance AndAlso _
                Me.appearanceHolder.RootAppearance Is propChange.Source Then
                Me.NotifyPropChange(PropertyIds.Appearance, propChange)
                Return
            End If

            If Me.HasEditAppearance AndAlso _
                Me.editAppearanceHolder.RootAppearance Is propChange.Source Then
                Me.NotifyPropChange(PropertyIds.EditAppearance, propChange)
                Return
            End If

            If Me.HasHotTrackAppearance AndAlso _
                Me.hotTrackAppearanceHolder.RootAppearance Is propChange.Source Then
                Me.NotifyPropChange(PropertyIds.HotTrackAppearance, propChange)
                Return
            End If

            If Me.HasPressedAppearance AndAlso _
                Me.pressedAppearanceHolder.RootAppearance Is propChange.Source Then
                Me.NotifyPropChange(PropertyIds.PressedAppearance, propChange)
                Return
            End If

            If Me.HasToolAppearance AndAlso _
                Me.toolAppearanceHolder.RootAppearance Is propChange.Source Then
                Me.NotifyPropChange(PropertyIds.ToolAppearance, propChange)
                Return
            End If
        End Sub

        ''' <summary>
        ''' An empty string makes the object show no text wherever it is displayed through ToString.
        ''' </summary>
        Public Overrides Function ToString() As String
            ' Shouldn't be allowed to select objects in the collection
            Return String.Empty
        End Function

#Region "Appearance"

		''' <summary>
		''' The getter creates the holder on first access, so merely reading the property allocates
		''' it and subscribes this object to its change events.
		''' </summary>
		<LocalizedDescription("LD_SettingsBase_P_Appearance") _
		, LocalizedCategory("LC_Appearance") _
		, DesignerSerializationVisibility(DesignerSerializationVisibility.Visible) _
		> _
		Public Property Appearance() As AppearanceBase
			Get
				If Me.appearanceHolder Is Nothing Then
					Me.appearanceHolder = New AppearanceHolder
					AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If
				' The collection is re-bound on every read, because the owner may only have led to
				' a manager after the holder was created.
				If Not Me.ToolbarsManager Is Nothing Then
					Me.appearanceHolder.Collection = Me.ToolbarsManager.Appearances
				End If
				Return Me.appearanceHolder.Appearance
			End Get
			Set(ByVal value As AppearanceBase)
				' The assignment is skipped only when a holder exists, already has an appearance,
				' and that appearance is the same object as value. Assigning the current
				' appearance again therefore raises no notification. Assigning Nothing to an empty
				' holder still goes through and notifies.
				If Me.appearanceHolder Is Nothing OrElse Not Me.appearanceHolder.HasAppearance OrElse Not value Is Me.appearanceHolder.Appearance Then
					If Me.appearanceHolder Is Nothing Then
						Me.appearanceHolder = New AppearanceHolder
						AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If
					If Not Me.ToolbarsManager Is Nothing Then
						Me.appearanceHolder.Collection = Me.ToolbarsManager.Appearances
					End If
					' Binding the collection before assigning lets the holder resolve value
					' against the manager's Appearances when a manager is available.
					Me.appearanceHolder.Appearance = value
					Me.NotifyPropChange(PropertyIds.Appearance)
				End If
			End Set
		End Property

		''' <summary>
		''' True only when a holder exists and reports an appearance. A holder created just by
		''' reading the getter does not by itself make this true here.
		''' </summary>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasAppearance() As Boolean
			Get
				Return ((Not Me.appearanceHolder Is Nothing) AndAlso Me.appearanceHolder.HasAppearance)
			End Get
		End Property

		''' <summary>
		''' Requires both an appearance and the holder's own ShouldSerialize, so an appearance that
		''' holds no non-default data is not written.
		''' </summary>
		Protected Function ShouldSerializeAppearance() As Boolean
			Return Me.HasAppearance AndAlso Me.appearanceHolder.ShouldSerialize
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetAppearance()
			' Returning early avoids raising a change notification when there is nothing to clear.
			If Not Me.HasAppearance Then
				Return
			End If
			Me.appearanceHolder.Reset()
            Me.NotifyPropChange(PropertyIds.Appearance)
		End Sub

		''' <summary>
		''' Follows the same lazy-create, re-bind and identity-check pattern as Appearance, using
		''' its own holder and property id.
		''' </summary>
		<LocalizedDescription("LD_SettingsBase_P_EditAppearance") _
		, LocalizedCategory("LC_Appearance") _
		, DesignerSerializationVisibility(DesignerSerializationVisibility.Visible) _
		> _
		Public Property EditAppearance() As AppearanceBase
			Get
				If Me.editAppearanceHolder Is Nothing Then
					Me.editAppearanceHolder = New AppearanceHolder
					AddHandler Me.editAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If
				If (Not Me.ToolbarsManager Is Nothing) Then
					Me.editAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
				End If
				Return Me.editAppearanceHolder.Appearance
			End Get
			Set(ByVal value As AppearanceBase)
				If Me.editAppearanceHolder Is Nothing OrElse Not Me.editAppearanceHolder.HasAppearance OrElse Not value Is Me.editAppearanceHolder.Appearance Then
					If Me.editAppearanceHolder Is Nothing Then
						Me.editAppearanceHolder = New AppearanceHolder
						AddHandler Me.editAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If
					If (Not Me.ToolbarsManager Is Nothing) Then
						Me.editAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
					End If
					Me.editAppearanceHolder.Appearance = value
					Me.NotifyPropChange(PropertyIds.EditAppearance)
				End If
			End Set
		End Property

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasEditAppearance() As Boolean
			Get
				Return ((Not Me.editAppearanceHolder Is Nothing) AndAlso Me.editAppearanceHolder.HasAppearance)
			End Get
		End Property

		Protected Function ShouldSerializeEditAppearance() As Boolean
			Return (Me.HasEditAppearance AndAlso Me.editAppearanceHolder.ShouldSerialize)
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetEditAppearance()
			If Not Me.HasEditAppearance Then
				Return
			End If
			Me.editAppearanceHolder.Reset()
            Me.NotifyPropChange(PropertyIds.EditAppearance)
		End Sub

		''' <summary>
		''' Indicates to serialize regardless of default (i.e,an exact 
		''' recreate is occurring).
		''' </summary>
		<DefaultValue(False) _
		, EditorBrowsable(EditorBrowsableState.Never) _
		, Browsable(False) _
		, DesignerSerializationVisibility(DesignerSerializationVisibility.Visible) _
		> _
		Public Property ForceSerialization() As Boolean
			Get
                ' Reports True only in one case: the designer is loading an inherited manager, and
                ' this object is that manager's MenuSettings or ToolbarSettings while still at its
                ' defaults.
                Dim manager As UltraToolbarsManager = Me.ToolbarsManager

                If Not manager Is Nothing AndAlso manager.IsDesignMode Then
                    ' Reference checks restrict this to the two top-level settings objects.
                    ' Settings owned by a toolbar or tool always report False.
                    If Object.ReferenceEquals(Me, manager.MenuSettings) OrElse Object.ReferenceEquals(Me, manager.ToolbarSettings) Then
                        Dim attr As InheritanceAttribute = Utilities.GetInheritanceAttribute(manager)
                        ' Inherited means the manager comes from a base form or control. In that
                        ' case default-valued settings must still be written so that the derived
                        ' designer recreates them exactly.
                        If Not attr Is Nothing AndAlso attr.InheritanceLevel = InheritanceLevel.Inherited Then
                            ' For example, an inherited manager whose ToolbarSettings has no
                            ' appearance, no tag and the Default display style makes
                            ' ShouldSerialize False, so this returns True.
                            Return Not Me.ShouldSerialize()
                        End If
                    End If
                End If

                ' Outside design mode, for non-inherited managers, or for any other settings
                ' object, nothing is forced.
                Return False
			End Get
			Set(ByVal Value As Boolean)
			End Set
		End Property

		''' <summary>
		''' Same lazy-create, re-bind and identity-check pattern as Appearance, for the hot-track
		''' holder and property id.
		''' </summary>
		<LocalizedDescription("LD_SettingsBase_P_HotTrackAppearance") _
		, LocalizedCategory("LC_Appearance") _
		, DesignerSerializationVisibility(DesignerSerializationVisibility.Visible) _
		> _
		Public Property HotTrackAppearance() As AppearanceBase
			Get
				If Me.hotTrackAppearanceHolder Is Nothing Then
					Me.hotTrackAppearanceHolder = New AppearanceHolder
					AddHandler Me.hotTrackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If
				If Not Me.ToolbarsManager Is Nothing Then
					Me.hotTrackAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
				End If
				Return Me.hotTrackAppearanceHolder.Appearance
			End Get
			Set(ByVal value As AppearanceBase)
				If Me.hotTrackAppearanceHolder Is Nothing OrElse Not Me.hotTrackAppearanceHolder.HasAppearance OrElse Not value Is Me.hotTrackAppearanceHolder.Appearance Then
					If Me.hotTrackAppearanceHolder Is Nothing Then
						Me.hotTrackAppearanceHolder = New AppearanceHolder
						AddHandler Me.hotTrackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If
					If Not Me.ToolbarsManager Is Nothing Then
						Me.hotTrackAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
					End If
					Me.hotTrackAppearanceHolder.Appearance = value
					Me.NotifyPropChange(PropertyIds.HotTrackAppearance)
				End If
			End Set
		End Property

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasHotTrackAppearance() As Boolean
			Get
				Return ((Not Me.hotTrackAppearanceHolder Is Nothing) AndAlso Me.hotTrackAppearanceHolder.HasAppearance)
			End Get
		End Property

		Protected Function ShouldSerializeHotTrackAppearance() As Boolean
			Return Me.HasHotTrackAppearance AndAlso Me.hotTrackAppearanceHolder.ShouldSerialize
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetHotTrackAppearance()
			If Not Me.HasHotTrackAppearance Then
				Return
			End If
			Me.hotTrackAppearanceHolder.Reset()
            Me.NotifyPropChange(PropertyIds.HotTrackAppearance)
		End Sub

		''' <summary>
		''' Same pattern as Appearance, for the pressed holder and property id.
		''' </summary>
		<LocalizedDescription("LD_SettingsBase_P_PressedAppearance") _
		, LocalizedCategory("LC_Appearance") _
		, DesignerSerializationVisibility(DesignerSerializationVisibility.Visible) _
		> _
		Public Property PressedAppearance() As AppearanceBase
			Get
				If Me.pressedAppearanceHolder Is Nothing Then
					Me.pressedAppearanceHolder = New AppearanceHolder
					AddHandler Me.pressedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If
				If (Not Me.ToolbarsManager Is Nothing) Then
					Me.pressedAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
				End If
				Return Me.pressedAppearanceHolder.Appearance
			End Get
			Set(ByVal value As AppearanceBase)
				If Me.pressedAppearanceHolder Is Nothing OrElse Not Me.pressedAppearanceHolder.HasAppearance OrElse Not value Is Me.pressedAppearanceHolder.Appearance Then
					If Me.pressedAppearanceHolder Is Nothing Then
						Me.pressedAppearanceHolder = New AppearanceHolder
						AddHandler Me.pressedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If
					If Not Me.ToolbarsManager Is Nothing Then
						Me.pressedAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
					End If
					Me.pressedAppearanceHolder.Appearance = value
					Me.NotifyPropChange(PropertyIds.PressedAppearance)
				End If
			End Set
		End Property

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasPressedAppearance() As Boolean
			Get
				Return ((Not Me.pressedAppearanceHolder Is Nothing) AndAlso Me.pressedAppearanceHolder.HasAppearance)
			End Get
		End Property

		Protected Function ShouldSerializePressedAppearance() As Boolean
			Return (Me.HasPressedAppearance AndAlso Me.pressedAppearanceHolder.ShouldSerialize)
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetPressedAppearance()
			If Not Me.HasPressedAppearance Then
				Return
			End If
			Me.pressedAppearanceHolder.Reset()
            Me.NotifyPropChange(PropertyIds.PressedAppearance)
		End Sub

		''' <summary>
		''' Same pattern as Appearance, for the tool holder and property id.
		''' </summary>
		<LocalizedDescription("LD_SettingsBase_P_ToolAppearance") _
		, LocalizedCategory("LC_Appearance") _
		, DesignerSerializationVisibility(DesignerSerializationVisibility.Visible) _
		> _
		Public Property ToolAppearance() As AppearanceBase
			Get
				If Me.toolAppearanceHolder Is Nothing Then
					Me.toolAppearanceHolder = New AppearanceHolder
					AddHandler Me.toolAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If
				If (Not Me.ToolbarsManager Is Nothing) Then
					Me.toolAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
				End If
				Return Me.toolAppearanceHolder.Appearance
			End Get
			Set(ByVal value As AppearanceBase)
				If Me.toolAppearanceHolder Is Nothing OrElse Not Me.toolAppearanceHolder.HasAppearance OrElse Not value Is Me.toolAppearanceHolder.Appearance Then
					If Me.toolAppearanceHolder Is Nothing Then
						Me.toolAppearanceHolder = New AppearanceHolder
						AddHandler Me.toolAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If
					If Not Me.ToolbarsManager Is Nothing Then
						Me.toolAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
					End If
					Me.toolAppearanceHolder.Appearance = value
					Me.NotifyPropChange(PropertyIds.ToolAppearance)
				End If
			End Set
		End Property

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
		Public ReadOnly Property HasToolAppearance() As Boolean
			Get
				Return ((Not Me.toolAppearanceHolder Is Nothing) AndAlso Me.toolAppearanceHolder.HasAppearance)
			End Get
		End Property

		Protected Function ShouldSerializeToolAppearance() As Boolean
			Return (Me.HasToolAppearance AndAlso Me.toolAppearanceHolder.ShouldSerialize)
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetToolAppearance()
			If Not Me.HasToolAppearance Then
				Return
			End If
			Me.toolAppearanceHolder.Reset()
            Me.NotifyPropChange(PropertyIds.ToolAppearance)
        End Sub

#End Region	' Appearance

        ''' <summary>
        ''' Resolves the manager from the owner each time it is called, so there is no cached
        ''' manager to keep in sync when Initialize changes the owner.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property ToolbarsManager() As UltraToolbarsManager
            Get
                ' A manager owner is returned as is, and a toolbar owner leads to its own manager.
                If TypeOf Me.owner Is UltraToolbarsManager Then
                    Return CType(Me.owner, UltraToolbarsManager)
                ElseIf TypeOf Me.owner Is UltraToolbar Then
                    Return CType(Me.owner, UltraToolbar).ToolbarsManager
                ElseIf TypeOf Me.owner Is ToolBase Then
                    Dim tool As ToolBase = TryCast(Me.owner, ToolBase)

                    ' A tool owner yields a manager only when its UnderlyingTool is a
                    ' PopupMenuTool. Any other tool gives Nothing.
                    If Not tool Is Nothing AndAlso TypeOf tool.UnderlyingTool Is PopupMenuTool Then
                        Return DirectCast(CObj(tool), PopupMenuTool).ToolbarsManager
                    End If
                End If

                ' Also reached when the owner is Nothing, for example after deserialization and
                ' before Initialize. In that case appearance holders stay unbound from the
                ' manager's collection.
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Unlike the appearance properties, this value is held directly and has no holder or lazy
        ''' creation.
        ''' </summary>
        <LocalizedDescription("LD_SettingsBase_P_ToolDisplayStyle") _
        , LocalizedCategory("LC_Appearance")>
        Public Property ToolDisplayStyle() As ToolDisplayStyle
            Get
                Return Me.toolDisplayStyleValue
            End Get
            Set(ByVal value As ToolDisplayStyle)
                ' Assigning the current value returns before any check. It therefore never throws,
                ' even when the owning toolbar cannot be modified.
                If value = Me.toolDisplayStyleValue Then
                    Return
                End If

                ' Runs before the enum check, so a toolbar that cannot be modified rejects the
                ' change whether or not the value is valid.
                Me.VerifyCanBeModified()

                ' Rejects an integer cast to ToolDisplayStyle that matches no declared member,
                ' before it is stored.
                If Not System.Enum.IsDefined(GetType(ToolDisplayStyle), value) Then
                    Throw New InvalidEnumArgumentException(SR.GetString("LE_V2_Exception_45"))
                End If

                Me.toolDisplayStyleValue = value

                Me.NotifyPropChange(PropertyIds.ToolDisplayStyle)
            End Set
        End Property

        ''' <summary>
        ''' Any value other than Default is persisted. Default is left out, and the constructor's
        ''' initial field value restores it.
        ''' </summary>
        Protected Function ShouldSerializeToolDisplayStyle() As Boolean
			Return (Not Me.toolDisplayStyleValue = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.[Default])
        End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetToolDisplayStyle()
			' Goes through the property setter, so it raises a notification only when the value
			' actually changes. In that case it can also throw if the owning toolbar cannot be
			' modified.
			Me.ToolDisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.[Default]
		End Sub

		''' <summary>
		''' Clears every part that ShouldSerialize checks. Each Reset* call returns early, without
		''' notifying, for parts already at their default, so calling Reset on a default object
		''' raises no change.
		''' </summary>
		Public Overridable Sub Reset()
			Me.ResetAppearance()
			Me.ResetEditAppearance()
			Me.ResetHotTrackAppearance()
			Me.ResetPressedAppearance()
			Me.ResetTag()
			Me.ResetToolAppearance()
			Me.ResetToolDisplayStyle()
		End Sub

		''' <summary>
		''' Attaches or re-attaches the owner. When that owner leads to a manager, each existing
		''' holder is bound to the manager's Appearances and subscribed to change events. Holders
		''' that are still Nothing are left alone and get bound lazily by their property getters.
		''' </summary>
		Protected Friend Overridable Sub Initialize(ByVal owner As Object)
			Me.owner = owner

			' With no resolvable manager, only the owner is stored. The holders keep their current
			' binding and subscriptions until a later call finds a manager.
			If Not Me.ToolbarsManager Is Nothing Then

				If Not Me.appearanceHolder Is Nothing Then
					Me.appearanceHolder.Collection = Me.ToolbarsManager.Appearances
					' Removing the handler before adding it keeps exactly one subscription, both
					' for holders hooked earlier by a getter or setter and for freshly
					' deserialized holders that were never hooked.
					RemoveHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If Not Me.editAppearanceHolder Is Nothing Then
					Me.editAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
					RemoveHandler Me.editAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					AddHandler Me.editAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If Not Me.hotTrackAppearanceHolder Is Nothing Then
					Me.hotTrackAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
					RemoveHandler Me.hotTrackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					AddHandler Me.hotTrackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If Not Me.pressedAppearanceHolder Is Nothing Then
					Me.pressedAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
					RemoveHandler Me.pressedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					AddHandler Me.pressedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If Not Me.toolAppearanceHolder Is Nothing Then
					Me.toolAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
					RemoveHandler Me.toolAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					AddHandler Me.toolAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

			End If

		End Sub

		''' <summary>
		''' True when any single part differs from its default. ForceSerialization depends on this,
		''' and overriding classes can add their own parts.
		''' </summary>
		Protected Friend Overridable Function ShouldSerialize() As Boolean
			Return (ShouldSerializeAppearance() OrElse _
					ShouldSerializeEditAppearance() OrElse _
					ShouldSerializeHotTrackAppearance() OrElse _
					ShouldSerializePressedAppearance() OrElse _
					ShouldSerializeTag() OrElse _
					ShouldSerializeToolAppearance() OrElse _
                    ShouldSerializeToolDisplayStyle())
		End Function

        ''' <summary>
        ''' Only a toolbar owner can refuse changes here. For a manager, a tool or no owner, this
        ''' returns without checking anything.
        ''' </summary>
        Friend Sub VerifyCanBeModified()
            Dim t As UltraToolbar = TryCast(Me.owner, UltraToolbar)

            If Not t Is Nothing Then
                t.VerifyCanBeModified()
            End If

        End Sub

    End Class

#End Region	' SettingsBase Class

End Namespace
