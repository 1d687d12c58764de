' Represents one MDI child form as a tab item that a tab group or the tabbed MDI manager can lay
' out, draw, move and close. The tab reaches its group and manager through a single owner
' reference set by InitializeOwner. Whenever a form is assigned, the tab hooks that form's events
' and forwards text, enabled, visibility, position and closing changes to the group or the
' manager. Appearance is merged in a fixed order of states (active, hot-track, selected, normal,
' then the manager's own appearance). Within each state it merges tab, group and manager settings
' and then group defaults, with the form's icon as a last-chance image. Key, settings, persisted
' info, text, tooltip and tag are written only when non-default, and the settings change handler
' is rewired after deserialization completes.
Imports System
Imports System.ComponentModel
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Windows.Forms
Imports System.Runtime.Serialization
Imports System.Globalization
Imports System.Security.Permissions

Imports Infragistics.Win.UltraWinTabs
Imports Infragistics.Shared
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinTabbedMdi

	''' <summary>
	''' Serializable through ISerializable and the protected constructor below.
	''' ExpandableObjectConverter lets a property grid expand the tab's properties in place.
	''' </summary>
	<Serializable(), TypeConverter(GetType(ExpandableObjectConverter))> _
	Public Class MdiTab
		Inherits KeyedSubObjectBase
		Implements ISerializable, IDeserializationCallback, ITabItem

#Region "Implementation"

#Region "Infrastructure"

		''' <summary>
		''' Selects which appearance ResolveAppearancePhase merges. Final reads the manager's own
		''' Appearance rather than one of the tab-settings appearances. ResolveAppearance and
		''' ResolveTabFontAppearance call the phases in the sequence Active, HotTrack, Selected,
		''' Tab, Final, and that call sequence decides which phase fills a property first.
		''' </summary>
		Protected Friend Enum AppearanceResolutionPhase As Integer
			Active			'This must remain lowest number (aka higher priority than tab setting)
			Selected
			HotTrack
			Tab
			Final			'manager appearance
		End Enum

#End Region	'Infrastructure


#Region "Member Variables"

		''' <summary>
		''' Created lazily by the Settings getter. While non-null, its SubObjectPropChanged event is
		''' hooked to this tab, and OnDispose unhooks and disposes it. Code that must not create
		''' settings tests this field through HasSettings.
		''' </summary>
		Private _settings As MdiTabSettings = Nothing
		''' <summary>
		''' Created lazily by SettingsResolved and never cleared in this class, so one
		''' resolved-settings object serves the tab for its whole lifetime.
		''' </summary>
		Private _settingsResolved As MdiTabSettingsResolved = Nothing
		Private _form As System.Windows.Forms.Form = Nothing
		''' <summary>
		''' Opaque caller data. It is written through the object-serialization path rather than the
		''' typed property path used for Key, Text and ToolTip.
		''' </summary>
		Private _persistedInfo As Object = Nothing
		Private _text As String = Nothing
		Private _tooltip As String = Nothing
		''' <summary>
		''' Backing store for ITabItem.Tag only. It is neither serialized nor reported through
		''' change notifications, unlike the Tag handled by SerializeTag and DeserializeTag.
		''' </summary>
		Private tabItemTag As Object = Nothing
		''' <summary>
		''' Either an MdiTabGroup, when the tab is shown in a group, or the UltraTabbedMdiManager,
		''' when the tab is hidden. TabGroup, Manager and Index test its runtime type to decide
		''' which context applies. It is Nothing until InitializeOwner is called.
		''' </summary>
		Private owner As Object = Nothing
		''' <summary>
		''' Backup of the child form's settings, taken by InitializeTabFormSettings and restored by
		''' RestoreTabFormSettings. It is dropped when another form is assigned so the new form gets
		''' its own backup.
		''' </summary>
		Private formSettings As MdiChildSettings = Nothing
		''' <summary>
		''' The Icon instance that iconImage was built from. CreateFormIcon compares the form's
		''' current Icon to it by reference and skips rebuilding while the instance is unchanged.
		''' </summary>
		Private icon As Icon = Nothing
		''' <summary>
		''' Image made from the form's icon and owned by this tab. It is disposed in
		''' DisposeIconImage, which runs when the form is unhooked, the icon changes, or the tab is
		''' disposed.
		''' </summary>
		Private iconImage As Image = Nothing
		''' <summary>
		''' Kept open alongside iconImage because an image loaded with Image.FromStream needs its
		''' stream for as long as the image lives. DisposeIconImage closes it only after disposing
		''' the image.
		''' </summary>
		Private iconStream As Stream = Nothing
		''' <summary>
		''' Last known position in the owning collection, or -1 when there is none. Index checks it
		''' against the collection on every read and rescans only when it no longer points at this
		''' tab.
		''' </summary>
		Private cachedIndex As Integer = -1
		''' <summary>
		''' True only while Close is running. It lets the form's Closing and Closed handlers return
		''' early, so TabClosing and TabClosed are raised once per close instead of twice.
		''' </summary>
		Private isClosingTab As Boolean = False
		''' <summary>
		''' Created on first read of AccessibilityObject through the owning group, then reused.
		''' </summary>
		Private _accessibilityObject As AccessibleObject = Nothing

#End Region	'Member Variables

#Region "Constructors"

		''' <summary>
		''' Assigning through MdiChild rather than the field makes construction hook the form's
		''' events. A Nothing form leaves the tab unhooked.
		''' </summary>
		Protected Friend Sub New(ByVal form As System.Windows.Forms.Form)
			MyClass.MdiChild = form
		End Sub

		''' <summary>
		''' Reads entries by name and ignores names it does not know, so entry order and extra
		''' entries do not matter. Settings is stored straight into the field, without an owner and
		''' without its change handler. IDeserializationCallback_OnDeserialization finishes that
		''' wiring once the whole graph exists. The form is not part of the stream, so a
		''' deserialized tab has no form until MdiChild is set.
		''' </summary>
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			For Each entry As SerializationEntry In info
				Select Case entry.Name
					Case "Key"
						Me.Key = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(String), Me.Key), String)
					Case "Settings"
						Me._settings = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(MdiTabSettings), Nothing), MdiTabSettings)
					Case "PersistedInfo"
						Me._persistedInfo = Infragistics.Shared.Serialization.Utils.DeserializeObjectProperty(entry)
					Case "ToolTip"
						Me._tooltip = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(String), Me._tooltip), String)
					Case "Text"
						Me._text = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(String), Me._text), String)
					' The tag is read by DeserializeTag, the counterpart of SerializeTag in
					' ISerializable_GetObjectData, under the same entry name.
					Case TagSerializationName
						Me.DeserializeTag(entry)
				End Select
			Next
		End Sub

#End Region	'Constructors

#End Region	'Implementation

#Region "Public Properties"

#Region "TabGroup"

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property TabGroup() As MdiTabGroup
			Get
				' Returns Nothing when the owner is the manager (a hidden tab) or when no owner
				' has been set yet.
				Return TryCast(owner, MdiTabGroup)
			End Get
		End Property

#End Region	'TabGroup

#Region "Settings"

		''' <summary>
		''' Settings for this tab
		''' </summary>
		''' <remarks>
		''' <p class="body">If the Settings object has not been created yet, accessing this property will cause it to be created.</p>
		''' </remarks>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public ReadOnly Property Settings() As MdiTabSettings
			Get
				' Creating and hooking the object here means that merely reading Settings makes
				' HasSettings true. Code that only inspects settings should test HasSettings
				' first, as ShouldSerializeSettings, ResetSettings and ResolveAppearance do.
				If Me._settings Is Nothing Then
					Me._settings = New MdiTabSettings(Me)
					AddHandler Me._settings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If
				Return Me._settings
			End Get
		End Property

		Protected Function ShouldSerializeSettings() As Boolean
			' Uses the field rather than the Settings property, so asking whether to serialize
			' never creates an empty settings object.
			Return (Not Me._settings Is Nothing AndAlso Me._settings.ShouldSerialize())
		End Function

		<Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasSettings() As Boolean
			Get
				Return (Not Me._settings Is Nothing)
			End Get
		End Property

		Public Sub ResetSettings()
			' The guard keeps a reset from creating a settings object that would exist only to
			' hold defaults. An existing object is reset but kept, so HasSettings stays true
			' afterwards.
			If Me.HasSettings Then
				Me.Settings.Reset()
			End If
		End Sub

#End Region	'Settings

#Region "SettingsResolved"

		<Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property SettingsResolved() As MdiTabSettingsResolved
			Get
				' Built on first use with this tab as its source, and cached from then on.
				If Me._settingsResolved Is Nothing Then
					Me._settingsResolved = New MdiTabSettingsResolved(Me)
				End If
				Return Me._settingsResolved
			End Get
		End Property
#End Region	'SettingsResolved

#Region "Form"

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), [ReadOnly](True)> _
		Public ReadOnly Property Form() As System.Windows.Forms.Form
			Get
				Return Me._form
			End Get
		End Property

#End Region	'Form

#Region "Manager"

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property Manager() As UltraTabbedMdiManager
			Get
				' A grouped tab reaches the manager through its group, while a hidden tab's owner
				' is the manager itself. Any other owner, or none, yields Nothing.
				If TypeOf Me.owner Is MdiTabGroup Then
					Return DirectCast(Me.owner, MdiTabGroup).Manager
				End If

				Return TryCast(Me.owner, UltraTabbedMdiManager)
			End Get
		End Property

#End Region	'Manager

#Region "IsFormActive"

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property IsFormActive() As Boolean
			Get
				Dim mgr As UltraTabbedMdiManager = Me.Manager

				' This is a reference comparison, so only the manager's current ActiveTab reports
				' True. Without a manager the result is False.
				Return Not mgr Is Nothing AndAlso Me Is mgr.ActiveTab
			End Get
		End Property

#End Region	' IsFormActive

#Region "IsFormEnabled"

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property IsFormEnabled() As Boolean
			Get
				Dim child As System.Windows.Forms.Form = Me.Form

				Return Not child Is Nothing AndAlso child.Enabled
			End Get
		End Property

#End Region	'IsFormEnabled

#Region "IsFormVisible"

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property IsFormVisible() As Boolean
			Get
				Dim child As System.Windows.Forms.Form = Me.Form

				' Also treats a disposed form as invisible. ITabItem.Visible reports this value,
				' so the tab control hides tabs whose forms are hidden or gone.
				Return Not child Is Nothing AndAlso child.Visible AndAlso Not child.IsDisposed
			End Get
		End Property

#End Region	' IsFormVisible

#Region "PersistedInfo"

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property PersistedInfo() As Object
			Get
				Return Me._persistedInfo
			End Get
			Set
				' The comparison is by reference. Assigning a different object with equal contents
				' still stores it and raises a PersistedInfo notification.
				If value Is Me._persistedInfo Then
					Return
				End If

				Me._persistedInfo = value
				Me.NotifyPropChange(TabbedMdiPropertyIds.PersistedInfo)
			End Set
		End Property

		Protected Function ShouldSerializePersistedInfo() As Boolean
			Return Not Me.PersistedInfo Is Nothing
		End Function

		Public Sub ResetPersistedInfo()
			Me.PersistedInfo = Nothing
		End Sub

#End Region	'PersistedInfo

#Region "IsSelected"

		''' <summary>
		''' Indicates if the tab item is selected.
		''' </summary>
		<Browsable(False), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property IsSelected() As Boolean
			Get
				' A hidden tab has no group and so is never selected.
				Dim group As MdiTabGroup = Me.TabGroup

				If group Is Nothing Then
					Return False
				End If

				Return Me Is group.SelectedTab
			End Get
		End Property

#End Region	' IsSelected

#Region "Text"

		Public Property Text() As String
			Get
				Return Me._text
			End Get
			Set
				' The shared String.Equals treats two Nothing values as equal but Nothing and an
				' empty string as different. Replacing Nothing with an empty string therefore
				' still dirties the tab and raises a notification.
				If String.Equals(value, Me._text) Then
					Return
				End If

				Me._text = value

				Dim group As MdiTabGroup = Me.TabGroup
				If group IsNot Nothing Then
					' Uses the same arguments as OnMdiChildTextChanged, because both cases change
					' the text the tab displays. A hidden tab has no group to refresh and only
					' raises the notification.
					group.DirtyTabItem(Me, True, True, False)
				End If

				Me.NotifyPropChange(TabbedMdiPropertyIds.Text)
			End Set
		End Property

		Protected Function ShouldSerializeText() As Boolean
			' Only Nothing counts as default. An explicit empty string is persisted and, through
			' TextResolved, blanks the tab instead of falling back to the form caption.
			Return Not Me.Text Is Nothing
		End Function

		Public Sub ResetText()
			Me.Text = Nothing
		End Sub

#End Region	'Text

#Region "TextResolved"

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property TextResolved() As String
            Get
                ' Resolution order is explicit Text, then the custom form's Text, then the form's
                ' caption, then an empty string. Example: Text is Nothing, the form does not
                ' implement ICustomMdiTab, and its caption is "Report", so the result is "Report".
                ' With Text set to an empty string, the empty string is returned and no fallback
                ' happens.
                If Me.Text IsNot Nothing Then
                    Return Me.Text
                End If

                Dim s As String = Nothing

                If Me.IsCustomTab Then
                    s = Me.CustomMdiTab.Text
                End If

                If s IsNot Nothing Then
                    Return s
                End If

                If Me.Form IsNot Nothing Then
                    Return Me.Form.Text
                End If

                Return String.Empty
            End Get
        End Property

#End Region	'TextResolved

#Region "ToolTip"

		Public Property ToolTip() As String
			Get
				Return Me._tooltip
			End Get
			Set
				If String.Equals(Me._tooltip, value) Then
					Return
				End If

				Me._tooltip = value
				Me.NotifyPropChange(TabbedMdiPropertyIds.ToolTip)
			End Set
		End Property

		Protected Function ShouldSerializeToolTip() As Boolean
			Return Not Me.ToolTip Is Nothing
		End Function

		Public Sub ResetToolTip()
			Me.ToolTip = Nothing
		End Sub

#End Region	'ToolTip

#Region "ToolTipResolved"

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property ToolTipResolved() As String
            Get
                ' Unlike TextResolved, there is no fallback to the form itself. A plain form with
                ' no explicit tooltip yields Nothing, and a custom form's ToolTip is returned even
                ' when it is Nothing.
                If Me.ToolTip IsNot Nothing Then
                    Return Me.ToolTip
                End If

                If Me.IsCustomTab Then
                    Return Me.CustomMdiTab.ToolTip
                End If

                Return Nothing
            End Get
        End Property

#End Region	'ToolTipResolved

#Region "UIElement"

		''' <summary>
		''' Gets the UIElement which provides the visuals
		''' for this item
		''' </summary>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property UIElement() As UIElement
			Get
				' The manager owns the element tree and looks up this tab's element. A tab without
				' a manager has no element.
				Dim mgr As UltraTabbedMdiManager = Me.Manager

				If Not mgr Is Nothing Then
					Return mgr.GetUIElement(Me)
				End If

				Return Nothing
			End Get
		End Property

#End Region	'UIElement

#Region "IsCustomTab"

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property IsCustomTab() As Boolean
			Get
				' True when the form implements ICustomMdiTab. The form then supplies its own
				' text, tooltip, appearance, image flag and close behavior.
				Return Not Me.CustomMdiTab Is Nothing
			End Get
		End Property

#End Region	'IsCustomTab

#Region "Index"

		''' <summary>
		''' Returns the tab's index within the appropriate tabs collection or -1.
		''' </summary>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property Index() As Integer
			Get
				' The collection searched depends on the owner: the group's Tabs when grouped,
				' otherwise the manager's HiddenTabs. Example: cachedIndex is 2 and the collection
				' now holds only 2 items, so the cache is out of range and IndexOf rescans. If
				' item 2 is still this tab, no scan happens.
				Dim tabItems As MdiTabsBaseCollection = Nothing

				If Not Me.TabGroup Is Nothing Then
					tabItems = Me.TabGroup.Tabs
				ElseIf Not Me.Manager Is Nothing Then
					tabItems = Me.Manager.HiddenTabs
				End If

				If tabItems Is Nothing Then
					' There's no tabs collection for obtain an index from, so 
					' set it to -1 and return it.
					Me.cachedIndex = -1
				ElseIf Me.cachedIndex < 0 OrElse Me.cachedIndex >= tabItems.Count OrElse Not Me Is tabItems(Me.cachedIndex) Then
					' If the cachedIndex is out of range or the tab in the collection
					' at the specified index position is not this tab then update the 
					' cachedIndex.
					Me.cachedIndex = tabItems.IndexOf(Me)
				End If

				' This can still be -1 when a collection exists but IndexOf does not find the tab
				' in it.
				Return Me.cachedIndex
			End Get
		End Property

#End Region	' Index

#End Region	'Public Properties

#Region "Private Properties"

#Region "MdiChild"

		Friend Property MdiChild() As System.Windows.Forms.Form
			Get
				Return Me._form
			End Get
			Set
				' Assigning the same instance again returns early, so the form's handlers are
				' never added twice.
				If value Is Me._form Then
					Return
				End If

				' This must run before the field changes. UnhookForm works on _form, so it removes
				' handlers from, restores settings of, and drops the icon cache of the outgoing
				' form.
				Me.UnhookForm()

				Me._form = value

				' The backup belongs to the previous form. Clearing it makes
				' InitializeTabFormSettings build a fresh backup for the new form.
				Me.formSettings = Nothing

				Me.HookForm()
			End Set
		End Property

#End Region	'MdiChild

#Region "IsFormInitialized"

		Friend ReadOnly Property IsFormInitialized() As Boolean
			Get
				' False both when no backup exists and when a backup exists but has not been
				' initialized. RestoreTabFormSettings does nothing in either case.
				Return Not Me.formSettings Is Nothing AndAlso Me.formSettings.IsInitialized
			End Get
		End Property

#End Region	'IsFormInitialized

#Region "CustomMdiTab"

		Friend ReadOnly Property CustomMdiTab() As ICustomMdiTab
			Get
				' Nothing when there is no form or when the form does not implement ICustomMdiTab.
				Return TryCast(Me.Form, ICustomMdiTab)
			End Get
		End Property

#End Region	'CustomMdiTab

#Region "CanActivate"

		Friend ReadOnly Property CanActivate() As Boolean
			Get
				' Checks both Disposing and IsDisposed, so a form in the middle of disposal is not
				' treated as activatable. OnMdiChildEnter relies on this before asking the manager
				' to activate.
				Return Not Me._form Is Nothing _
					AndAlso Me._form.Visible _
					AndAlso Not Me._form.Disposing _
					AndAlso Not Me._form.IsDisposed
			End Get
		End Property

#End Region	'CanActivate

#Region "IsHotTrackTab"

		Private ReadOnly Property IsHotTrackTab() As Boolean
			Get
				Dim group As MdiTabGroup = Me.TabGroup

				' A reference comparison with the group's HotTrackTab. A hidden tab is never
				' hot-tracked.
				Return Not group Is Nothing AndAlso Me Is group.HotTrackTab
			End Get
		End Property

#End Region	'IsHotTrackTab

#Region "DoesFormHaveIcon"

		Private ReadOnly Property DoesFormHaveIcon() As Boolean
			Get
				Dim child As System.Windows.Forms.Form = Me._form

				' Used by ImageSize to decide whether space for the form icon must be reserved.
				Return Not child Is Nothing AndAlso Not child.Icon Is Nothing
			End Get
		End Property

#End Region	'DoesFormHaveIcon

#Region "FormIcon"

		Friend ReadOnly Property FormIcon() As Image
			Get
				' Rebuilds the cached image only when the form's Icon instance has changed. The
				' result is Nothing when there is no form, no icon, or the form is being disposed.
				Me.CreateFormIcon()
				Return Me.iconImage
			End Get
		End Property

#End Region	'FormIcon

#End Region	'Private Properties

#Region "Public Methods"

		''' <summary>
		''' Activates the tab and, therefore, the associated form if the form is visible.
		''' </summary>
		''' <seealso cref="Show"/>
		Public Overridable Sub Activate()
			' Does nothing without a form or a manager, for example on a freshly deserialized tab
			' with no form assigned.
			If Me.Form Is Nothing OrElse Me.Manager Is Nothing Then
				Return
			End If

			Dim oldSelected As Boolean = Me.IsSelected

			' The second and third arguments are True only when the tab was not already selected.
			' The last two are always True here, which differs from OnMdiChildEnter, where the
			' fourth is False.
			Me.Manager.ActivateMdiChild(Me, Not oldSelected, Not oldSelected, True, True)
		End Sub

		''' <summary>
		''' Closes the form. The form is not force-closed. The form can be canceled by handling the closing event.
		''' </summary>
		Public Overridable Sub Close()
			' A tab with no form has nothing to close, so no events are raised.
			If Me.Form Is Nothing Then
				Return
			End If

			' Set the isClosingTab flag to true when we are closing the tab.
			' 
			Me.isClosingTab = True
			' The flag is set before TabClosing so the form's own Closing and Closed handlers,
			' which fire inside Form.Close, return early. Finally clears the flag on every exit,
			' including the early Return on cancel and any exception.
			Try
			Dim mgr As UltraTabbedMdiManager = Me.Manager
			If mgr IsNot Nothing Then
				Dim e As New CancelableMdiTabEventArgs(Me)
				mgr.InvokeEvent(TabbedMdiEventIds.TabClosing, e)

				' A cancel skips both the close action and TabClosed.
				If e.Cancel Then
					Return
				End If
			End If

			' Close the Form only when it's not a Custom tab.
			If Me.IsCustomTab Then
				' A custom form decides for itself how to close, and TabCloseAction is not
				' consulted.
				Me.CustomMdiTab.Close()
			Else
				' Hide keeps the form alive but hidden, and None leaves it open. Any other action
				' calls Form.Close. TabClosed below is raised after every branch, including None.
				Select Case Me.SettingsResolved.TabCloseAction
					Case MdiTabCloseAction.Hide
						Me.Form.Hide()
					Case MdiTabCloseAction.None
						' nothing
					Case Else
						Me.Form.Close()
				End Select
			End If

			If mgr IsNot Nothing Then
				Dim e As New MdiTabEventArgs(Me)
				' Raised here rather than by OnMdiChildClosed, since that handler returns early
				' while isClosingTab is True.
				mgr.InvokeEvent(TabbedMdiEventIds.TabClosed, e)
			End If
			Finally
				' Reset the isClosingTab flag to false.
				' 
				Me.isClosingTab = False
			End Try
		End Sub

		''' <summary>
		''' Scrolls tab items so the tab is visible.
		''' </summary>
		Public Overridable Sub EnsureTabInView()
			' A hidden tab has no tab strip to scroll, so nothing happens.
			If Not Me.TabGroup Is Nothing Then
				Me.TabGroup.TabManager.EnsureTabItemInView(Me)
			End If
		End Sub

		''' <summary>
		''' Moves the tab into a group identified by that group's <b>relativePosition</b> relative to this tab's group.
		''' </summary>
		Public Function MoveToGroup(ByVal relativePosition As MdiTabGroupPosition) As Boolean
			' Every move and reposition method uses the same pattern. A manager is required (the
			' tab may be grouped or hidden), and a tab with no owner throws
			' InvalidOperationException. All validation of the target and the result come from the
			' manager.
			Dim mgr As UltraTabbedMdiManager = Me.Manager
			If mgr Is Nothing Then
				Throw New InvalidOperationException(SR.GetString(Nothing, "LE_V2_Exception_5"))
			End If

			Return mgr.MoveToGroup(Me, relativePosition)
		End Function

		''' <summary>
		''' Moves the tab into the group.
		''' </summary>
		Public Function MoveToGroup(ByVal group As MdiTabGroup) As Boolean
			Dim mgr As UltraTabbedMdiManager = Me.Manager
			If mgr Is Nothing Then
				Throw New InvalidOperationException(SR.GetString(Nothing, "LE_V2_Exception_5"))
			End If

			' Moves into an existing group. The Boolean result is passed straight through from the
			' manager.
			Return mgr.MoveToGroup(Me, group)
		End Function

		''' <summary>
		''' Moves the tab into the group.
		''' </summary>
		Public Function MoveToGroup(ByVal group As MdiTabGroup, ByVal tabIndex As Integer) As Boolean
			Dim mgr As UltraTabbedMdiManager = Me.Manager
			If mgr Is Nothing Then
				Throw New InvalidOperationException(SR.GetString(Nothing, "LE_V2_Exception_5"))
			End If

			' tabIndex is passed through unchecked, so range handling is the manager's.
			Return mgr.MoveToGroup(Me, group, tabIndex)
		End Function

		''' <summary>
		''' Moves the tab into a new group.
		''' </summary>
		Public Function MoveToNewGroup() As MdiTabGroup
			Dim mgr As UltraTabbedMdiManager = Me.Manager
			If mgr Is Nothing Then
				Throw New InvalidOperationException(SR.GetString(Nothing, "LE_V2_Exception_5"))
			End If

			' Returns whatever group the manager's MoveToNewGroup creates or returns.
			Return mgr.MoveToNewGroup(Me)
		End Function

		''' <summary>
		''' Moves the tab into a new group.
		''' </summary>
		Public Function MoveToNewGroup(ByVal relativePosition As MdiTabGroupPosition) As MdiTabGroup
			Dim mgr As UltraTabbedMdiManager = Me.Manager
			If mgr Is Nothing Then
				Throw New InvalidOperationException(SR.GetString(Nothing, "LE_V2_Exception_5"))
			End If

			' Positions the new group relative to this tab's own group by relativePosition.
			Return mgr.MoveToNewGroup(Me, relativePosition)
		End Function

		''' <summary>
		''' Moves the tab into a new group.
		''' </summary>
		Public Function MoveToNewGroup(ByVal relativeTabGroup As MdiTabGroup, ByVal relativePosition As RelativePosition) As MdiTabGroup
			Dim mgr As UltraTabbedMdiManager = Me.Manager
			If mgr Is Nothing Then
				Throw New InvalidOperationException(SR.GetString(Nothing, "LE_V2_Exception_5"))
			End If

			' Positions the new group next to relativeTabGroup rather than next to this tab's
			' group.
			Return mgr.MoveToNewGroup(Me, relativeTabGroup, relativePosition)
		End Function

		''' <summary>
		''' Moves the tab into a new group.
		''' </summary>
		Public Function MoveToNewGroup(ByVal relativeTabGroup As MdiTabGroup, ByVal relativePosition As RelativePosition, ByVal orientation As Orientation) As MdiTabGroup
			Dim mgr As UltraTabbedMdiManager = Me.Manager
			If mgr Is Nothing Then
				Throw New InvalidOperationException(SR.GetString(Nothing, "LE_V2_Exception_5"))
			End If

			' Same as the overload above, with orientation also passed to the manager.
			Return mgr.MoveToNewGroup(Me, relativeTabGroup, relativePosition, orientation)
		End Function

		''' <summary>
		''' Moves the tab item to a new position within the group.
		''' </summary>
		''' <param name="relativeTab">The tab that the tab specified is moving next to.</param>
		''' <param name="relativePosition">The relative position of the tab being moved relative to the second tab.</param>
		Public Sub Reposition(ByVal relativeTab As MdiTab, ByVal relativePosition As MdiTabPosition)
			Dim mgr As UltraTabbedMdiManager = Me.Manager
			If mgr Is Nothing Then
				Throw New InvalidOperationException(SR.GetString(Nothing, "LE_V2_Exception_5"))
			End If

			' Validation of relativeTab, including whether it shares this tab's group, is left to
			' the manager.
			mgr.RepositionTab(Me, relativeTab, relativePosition)
		End Sub

		''' <summary>
		''' Shows the tab and, therefore, the associated form.
		''' </summary>
		''' <seealso cref="Activate"/>
		Public Overridable Sub Show()
			' Unlike the move methods, only a form is required, and a missing form throws
			' NotSupportedException. The resulting visibility change reaches the manager through
			' OnMdiChildVisibleChanged.
			If Me.Form Is Nothing Then
				Throw New NotSupportedException(SR.GetString(Nothing, "LE_V2_Exception_6"))
			End If

			Me.Form.Show()
		End Sub

#End Region	'Public Methods

#Region "Base Class Overrides"

#Region "Reset"

        ''' <summary>
        ''' Resets all properties to default values.
        ''' </summary>
        Public Sub Reset()
            ' Each reset goes through the matching property setter or Reset method. Text, tooltip
            ' and persisted info therefore raise notifications only when their values actually
            ' change, and an existing Settings object is reset, not removed.
            Me.ResetKey()
            Me.ResetSettings()
            Me.ResetTag()
            Me.ResetPersistedInfo()
            Me.ResetText()
            Me.ResetToolTip()
        End Sub

#End Region	'Reset

#Region "ShouldSerialize"

        ''' <summary>
        ''' Returns true if any property requires persisitence.
        ''' </summary>
        Public Function ShouldSerialize() As Boolean

            ' check each property and return true if any property 
            ' contains a non-default value.
            '
            Return ShouldSerializePersistedInfo() OrElse _
                Me.ShouldSerializeKey() OrElse _
                Me.ShouldSerializeSettings() OrElse _
                Me.ShouldSerializeText() OrElse _
                Me.ShouldSerializeToolTip() OrElse _
                Me.ShouldSerializeTag()
        End Function

#End Region	'ShouldSerialize

#Region "ToString"

		Public Overrides Function ToString() As String

			' Example: Key "doc1" and TextResolved "Report" give "MdiTab Key='doc1',
			' Text='Report'". With no key, Text Nothing and no form, both tests fail and the
			' result is "MdiTab".
			Dim tabText As String = Me.TextResolved
			Dim containsKey As Boolean = Me.Key IsNot Nothing AndAlso Me.Key.Length > 0
			Dim containsText As Boolean = tabText IsNot Nothing AndAlso tabText.Length > 0

			If containsKey Then
				If containsText Then
					Return String.Format(Nothing, "MdiTab Key='{0}', Text='{1}'", Me.Key, Me.TextResolved)
				Else
					Return String.Format(Nothing, "MdiTab Key='{0}'", Me.Key)
				End If
			ElseIf containsText Then
				Return String.Format(Nothing, "MdiTab Text='{0}'", Me.TextResolved)
			Else
				Return "MdiTab"
			End If
		End Function

#End Region	'ToString

#Region "ResolveAppearance"

		Public Sub ResolveAppearance(ByRef appearance As AppearanceData)
			' Requests every render and cursor property.
			Dim flags As AppearancePropFlags = AppearancePropFlags.AllRenderAndCursor

			Me.ResolveAppearance(appearance, flags)
		End Sub

		Public Sub ResolveAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			' The group reports the tab's state through ITabProvider. A hidden tab is treated as
			' Normal, so only the Tab and Final phases apply to it.
			Dim state As TabState = If(Me.TabGroup Is Nothing, TabState.Normal, DirectCast(Me.TabGroup, ITabProvider).GetTabItemState(Me))

			Me.ResolveAppearance(appearance, requestedProps, state)
		End Sub

		''' <summary>
		''' requestedProps is ByRef, and the checks against zero rely on each merge removing the
		''' flags it fills. The first source to supply a property wins, later sources only fill what
		''' remains, and every remaining block is skipped once nothing is left. Callers get back the
		''' flags still unresolved.
		''' </summary>
		Protected Sub ResolveAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal tabState As TabState)
			Dim group As MdiTabGroup = Me.TabGroup
			Dim hasTabSettings As Boolean = Me.HasSettings
			' Each settings object is fetched only if it already exists. Resolving an appearance
			' therefore never creates empty settings on the tab, the group or the manager.
			Dim hasGroupSettings As Boolean = If(Not group Is Nothing, group.HasTabSettings, False)
			Dim hasManagerSettings As Boolean = If(Not Me.Manager Is Nothing, Me.Manager.HasTabSettings, False)
			Dim tabSettings As MdiTabSettings = If(hasTabSettings, Me.Settings, Nothing)
			Dim groupSettings As MdiTabSettings = If(hasGroupSettings, group.TabSettings, Nothing)
			Dim managerSettings As MdiTabSettings = If(hasManagerSettings, Me.Manager.TabSettings, Nothing)
			' Captured before any merging, because later steps may clear the Image flag and the
			' icon cleanup at the end needs the original request.
			Dim queryingForImage As Boolean = (requestedProps And AppearancePropFlags.Image) <> 0
			Dim customTab As Boolean = Me.IsCustomTab
			' tabState is a flag set, so a tab can be Active, Hot and Selected at once, and each
			' matching block runs.
			Dim isActive As Boolean = (tabState And TabState.Active) <> 0

			' Resolve using appearances from lowest- to highest-priority.
			If isActive AndAlso requestedProps <> 0 Then
				' Within each state the custom form is asked first, so its appearance beats the
				' tab, group and manager settings for that state.
				If customTab Then
					Me.CustomMdiTab.ResolveAppearance(TabState.Active, appearance, requestedProps)
				End If

				MdiTab.ResolveAppearanceHelper(appearance, requestedProps, AppearanceResolutionPhase.Active, tabSettings, groupSettings, managerSettings, group, tabState)
			End If

			' Example: a tab that is both active and selected, with a red ActiveTabAppearance back
			' color and a blue SelectedTabAppearance back color, resolves to red. The Active block
			' runs first and fills the back color before the Selected block sees it.
			If requestedProps <> 0 AndAlso (tabState And TabState.Hot) <> 0 Then
				If customTab Then
					Me.CustomMdiTab.ResolveAppearance(TabState.Hot, appearance, requestedProps)
				End If

				MdiTab.ResolveAppearanceHelper(appearance, requestedProps, AppearanceResolutionPhase.HotTrack, tabSettings, groupSettings, managerSettings, group, tabState)
			End If

			If requestedProps <> 0 AndAlso (tabState And TabState.Selected) <> 0 Then
				If customTab Then
					Me.CustomMdiTab.ResolveAppearance(TabState.Selected, appearance, requestedProps)
				End If

				MdiTab.ResolveAppearanceHelper(appearance, requestedProps, AppearanceResolutionPhase.Selected, tabSettings, groupSettings, managerSettings, group, tabState)
			End If

			' Runs for every state, so normal tab appearances fill whatever the state-specific
			' appearances left unset.
			If requestedProps <> 0 Then
				If customTab Then
					Me.CustomMdiTab.ResolveAppearance(TabState.Normal, appearance, requestedProps)
				End If

				MdiTab.ResolveAppearanceHelper(appearance, requestedProps, AppearanceResolutionPhase.Tab, tabSettings, groupSettings, managerSettings, group, tabState)
			End If

			' The custom form is not consulted in the Final phase, which only offers the manager's
			' own Appearance.
			If requestedProps <> 0 Then
				MdiTab.ResolveAppearanceHelper(appearance, requestedProps, AppearanceResolutionPhase.Final, tabSettings, groupSettings, managerSettings, group, tabState)
			End If

			' The form icon is a last resort. It is used only when the Image is still wanted after
			' every phase and DisplayFormIcon is on, so an image from a custom form or any
			' settings wins.
			If Utilities.ShouldSetAppearanceProperty(appearance, requestedProps, AppearancePropFlags.Image) AndAlso SettingsResolved.DisplayFormIcon Then
				' Get the IMAGE and clear it from being requested since that suppresses
				' the call to those who've not yet been checked for a value.
				appearance.Image = Me.FormIcon

				' When the form has no usable icon, Image stays requested so the caller can still
				' look elsewhere.
				If Not appearance.Image Is Nothing Then
					requestedProps = requestedProps And Not AppearancePropFlags.Image
				End If
			ElseIf queryingForImage AndAlso Not Me.iconImage Is Nothing Then
				Me.DisposeIconImage()
			End If
		End Sub

		''' <summary>
		''' Merges one settings object's appearance for one phase. Appearances whose Has check is
		''' False are skipped without being created.
		''' </summary>
		Protected Shared Sub ResolveAppearancePhase(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal phase As AppearanceResolutionPhase, ByVal settings As MdiTabSettings)
			Select Case phase
				Case AppearanceResolutionPhase.Active
					If Not settings Is Nothing AndAlso settings.HasActiveTabAppearance Then
						settings.ActiveTabAppearance.MergeData(appearance, requestedProps)
					End If

				Case AppearanceResolutionPhase.HotTrack
					If Not settings Is Nothing AndAlso settings.HasHotTrackTabAppearance Then
						settings.HotTrackTabAppearance.MergeData(appearance, requestedProps)
					End If

				Case AppearanceResolutionPhase.Selected
					If Not settings Is Nothing AndAlso settings.HasSelectedTabAppearance Then
						settings.SelectedTabAppearance.MergeData(appearance, requestedProps)
					End If

				Case AppearanceResolutionPhase.Tab
					If Not settings Is Nothing AndAlso settings.HasTabAppearance Then
						settings.TabAppearance.MergeData(appearance, requestedProps)
					End If

				Case AppearanceResolutionPhase.Final
					' In Final, the manager is reached through the settings object itself.
					' ResolveAppearanceHelper calls this once for each non-null settings object,
					' so with no tab, group or manager settings this phase merges nothing here.
					Dim mgr As UltraTabbedMdiManager = If(settings Is Nothing, Nothing, settings.Manager)
					If Not mgr Is Nothing AndAlso mgr.HasAppearance Then
						mgr.Appearance.MergeData(appearance, requestedProps)
					End If

			End Select
		End Sub

#End Region	'ResolveAppearance

#Region "OnDispose"

		Protected Overrides Sub OnDispose()
			' release resources
			'
			DisposeIconImage()

			' The handler is removed before the settings are disposed, so notifications raised
			' during disposal are not forwarded through this tab.
			If Not Me._settings Is Nothing Then
				RemoveHandler Me._settings.SubObjectPropChanged, Me.SubObjectPropChangeHandler

				Me._settings.Dispose()
				Me._settings = Nothing
			End If

			' Base cleanup runs last, after this tab's own resources are released.
			MyBase.OnDispose()
		End Sub

#End Region	'OnDispose

#End Region	'Base Class Overrides

#Region "Event Handlers"

#Region "OnSubObjectPropChanged"

		Protected Overrides Sub OnSubObjectPropChanged(ByVal propChangeInfo As Infragistics.Shared.PropChangeInfo)
			' propagate Settings change notifications
			' through this object
			'
			If Me.HasSettings AndAlso propChangeInfo.Source Is Me._settings Then
				' Only notifications from this tab's own settings are re-raised as a Settings
				' change, with the original change info chained. The base handler still runs for
				' every source.
				Me.NotifyPropChange(TabbedMdiPropertyIds.Settings, propChangeInfo)
			End If

			MyBase.OnSubObjectPropChanged(propChangeInfo)
		End Sub

#End Region	'OnSubObjectPropChanged

#End Region	'Event Handlers

#Region "Virtual Methods"

#Region "GetObjectData"

		''' <summary>
		''' GetObjectData override; Override this to add custom values to the serialization info
		''' </summary>
		''' <param name="info">The SerializationInfo to add values to</param>
		''' <param name="context">The StreamingContext to use when serializing</param>
		''' <remarks>
		''' Override this and call MyBase.GetObjectData first to ensure that base properties are serialized as well
		''' </remarks>
		Protected Overridable Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
		End Sub

#End Region	'GetObjectData

#Region "OnDeserialization"

		''' <summary>
		''' Called when the object is being deserialized.
		''' </summary>
		Protected Overridable Sub OnDeserialization(ByVal sender As Object)
		End Sub

#End Region	'OnDeserialization

#End Region	'Virtual Methods

#Region "Private Methods"

#Region "Form Event Routines"

#Region "Hook/UnHookForm"

		''' <summary>
		''' Every handler added here has a matching RemoveHandler in UnhookForm. Adding a form event
		''' in one place requires the same in the other, or a replaced form would keep calling this
		''' tab.
		''' </summary>
		Private Sub HookForm()
			Dim child As System.Windows.Forms.Form = Me._form

			If child Is Nothing Then
				Return
			End If

			AddHandler child.EnabledChanged, AddressOf Me.OnMdiChildEnabledChanged
			AddHandler child.VisibleChanged, AddressOf Me.OnMdiChildVisibleChanged
			AddHandler child.TextChanged, AddressOf Me.OnMdiChildTextChanged
			AddHandler child.LocationChanged, AddressOf Me.OnMdiChildLocationChanged
			AddHandler child.SizeChanged, AddressOf Me.OnMdiChildSizeChanged

			AddHandler child.Closing, AddressOf Me.OnMdiChildClosing
			AddHandler child.Closed, AddressOf Me.OnMdiChildClosed

			AddHandler child.Enter, AddressOf Me.OnMdiChildEnter
		End Sub

		''' <summary>
		''' Besides removing handlers, this restores the form's backed-up settings and drops the
		''' icon cache, since both belong to the form being released.
		''' </summary>
		Private Sub UnhookForm()
			Dim child As System.Windows.Forms.Form = Me._form

			If child Is Nothing Then
				Return
			End If

			RemoveHandler child.EnabledChanged, AddressOf Me.OnMdiChildEnabledChanged
			RemoveHandler child.VisibleChanged, AddressOf Me.OnMdiChildVisibleChanged
			RemoveHandler child.TextChanged, AddressOf Me.OnMdiChildTextChanged
			RemoveHandler child.LocationChanged, AddressOf Me.OnMdiChildLocationChanged
			RemoveHandler child.SizeChanged, AddressOf Me.OnMdiChildSizeChanged

			RemoveHandler child.Closing, AddressOf Me.OnMdiChildClosing
			RemoveHandler child.Closed, AddressOf Me.OnMdiChildClosed

			RemoveHandler child.Enter, AddressOf Me.OnMdiChildEnter

			' Runs after the handlers are gone, so changes made while restoring are not forwarded
			' back through this tab's handlers.
			Me.RestoreTabFormSettings()
			Me.DisposeIconImage()
		End Sub

#End Region	'Hook/UnHookForm

#Region "OnMdiChildEnabledChanged"

		Private Sub OnMdiChildEnabledChanged(ByVal sender As Object, ByVal e As EventArgs)
			Dim group As MdiTabGroup = Me.TabGroup

			If Not group Is Nothing Then
				' Asks the group to refresh this tab so it reflects the form's enabled state,
				' which ITabItem.Enabled reports. Hidden tabs have no group, so nothing is
				' refreshed.
				group.DirtyTabItem(Me, True, False, False)
			End If
		End Sub

#End Region	'OnMdiChildEnabledChanged

#Region "OnMdiChildVisibleChanged"

		Private Sub OnMdiChildVisibleChanged(ByVal sender As Object, ByVal e As EventArgs)
			Dim mgr As UltraTabbedMdiManager = Me.Manager

			If Not mgr Is Nothing Then
				' Goes to the manager rather than the group, so it also reaches hidden tabs. That
				' lets the manager react when a hidden tab's form becomes visible.
				mgr.MdiChildVisibilityChanged(Me)
			End If
		End Sub

#End Region	'OnMdiChildVisibleChanged

#Region "OnMdiChildTextChanged"

		Private Sub OnMdiChildTextChanged(ByVal sender As Object, ByVal e As EventArgs)
			Dim group As MdiTabGroup = Me.TabGroup

			If Not group Is Nothing Then
				group.DirtyTabItem(Me, True, True, False)
			End If
		End Sub

#End Region	'OnMdiChildTextChanged

#Region "OnMdiChildLocationChanged"

		Private Sub OnMdiChildLocationChanged(ByVal sender As Object, ByVal e As EventArgs)
			Dim mgr As UltraTabbedMdiManager = Me.Manager

			If Not mgr Is Nothing Then
				' Location and size changes are both sent to ResetFormPosition, so the manager can
				' reassert the form's position and size.
				mgr.ResetFormPosition(Me)
			End If
		End Sub

#End Region	' OnMdiChildLocationChanged

#Region "OnMdiChildSizeChanged"

		Private Sub OnMdiChildSizeChanged(ByVal sender As Object, ByVal e As EventArgs)
			Dim mgr As UltraTabbedMdiManager = Me.Manager

			If Not mgr Is Nothing Then
				mgr.ResetFormPosition(Me)
			End If
		End Sub

#End Region	' OnMdiChildSizeChanged

#Region "OnMdiChildClosing"

		''' <summary>
		''' Handles closes started outside Close, such as the form's close box or code calling
		''' Form.Close. When Close is the caller, it has already raised TabClosing, so this handler
		''' returns early.
		''' </summary>
		Private Sub OnMdiChildClosing(ByVal sender As Object, ByVal e As CancelEventArgs)
			If Me.isClosingTab Then
				Return
			End If

			Dim mgr As UltraTabbedMdiManager = Me.Manager

			If Not mgr Is Nothing Then
				Dim cea As New CancelableMdiTabEventArgs(Me)
				mgr.InvokeEvent(TabbedMdiEventIds.TabClosing, cea)

				If cea.Cancel Then
					' Only ever sets Cancel. A cancel from another Closing handler is never
					' cleared here.
					e.Cancel = True
				End If
			End If
		End Sub

#End Region	' OnMdiChildClosing

#Region "OnMdiChildClosed"

		Private Sub OnMdiChildClosed(ByVal sender As Object, ByVal e As EventArgs)
			' Same suppression as OnMdiChildClosing, so a close started by Close raises TabClosed
			' only once.
			If Me.isClosingTab Then
				Return
			End If

			Dim mgr As UltraTabbedMdiManager = Me.Manager

			If Not mgr Is Nothing Then
				Dim closedArgs As New MdiTabEventArgs(Me)
				mgr.InvokeEvent(TabbedMdiEventIds.TabClosed, closedArgs)
			End If
		End Sub

#End Region	' OnMdiChildClosed

#Region "OnMdiChildEnter"

		Private Sub OnMdiChildEnter(ByVal sender As Object, ByVal e As EventArgs)
			Dim child As System.Windows.Forms.Form = TryCast(sender, System.Windows.Forms.Form)

			' Activates through the manager only when focus has moved into an MDI child that the
			' parent does not yet consider its active child. Entering the child that is already
			' active does not rerun activation.
			If Me.CanActivate AndAlso child.ContainsFocus AndAlso child.IsMdiChild AndAlso Not Me.Manager Is Nothing _
			AndAlso Not child Is child.MdiParent.ActiveMdiChild Then
				Me.Manager.ActivateMdiChild(Me, True, True, False, True)
			End If
		End Sub

#End Region	' OnMdiChildEnter

#End Region	'Form Event Routines

#Region "ResolveAppearanceHelper"

		''' <summary>
		''' For a single phase, merges the tab's settings, then the group's, then the manager's,
		''' then the group's built-in defaults, so earlier sources take precedence. Example: the
		''' group's TabAppearance sets ForeColor, and the manager's sets ForeColor and BackColor.
		''' The result takes ForeColor from the group and BackColor from the manager.
		''' </summary>
		Private Shared Sub ResolveAppearanceHelper(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, _
		   ByVal phase As AppearanceResolutionPhase, ByVal tabSettings As MdiTabSettings, _
		   ByVal groupSettings As MdiTabSettings, ByVal managerSettings As MdiTabSettings, _
		   ByVal tabGroup As MdiTabGroup, ByVal tabState As TabState)
			If Not tabSettings Is Nothing Then
				' First resolve the appearance from the tab settings
				'
				ResolveAppearancePhase(appearance, requestedProps, phase, tabSettings)
			End If

			If Not groupSettings Is Nothing Then
				' Then resolve the appearance from the group tab settings
				'
				ResolveAppearancePhase(appearance, requestedProps, phase, groupSettings)
			End If

			If Not managerSettings Is Nothing Then
				' Now, after the tab settings, resolve the appearance from the manager tab settings
				'
				ResolveAppearancePhase(appearance, requestedProps, phase, managerSettings)
			End If

			' Built-in defaults come only from a group, so a hidden tab gets only what explicit
			' settings and the manager's Appearance give it.
			If Not tabGroup Is Nothing Then
				tabGroup.ResolveDefaultTabPhaseAppearance(appearance, requestedProps, phase, tabState)
			End If
		End Sub

#End Region	'ResolveAppearanceHelper

#Region "HasTabImage"

		''' <summary>
		''' Reports whether an image could come from this settings object, either as an explicitly
		''' set Image in any of its four state appearances or from a custom form that reports one.
		''' Settings passed as Nothing return False before the custom form is checked.
		''' </summary>
		Private Function HasTabImage(ByVal tabSettings As MdiTabSettings) As Boolean
			If tabSettings Is Nothing Then
				Return False
			End If

			If Me.IsCustomTab AndAlso Me.CustomMdiTab.HasTabImage Then
				Return True
			End If

			Const requestedProps As AppearancePropFlags = AppearancePropFlags.Image

			If tabSettings.HasActiveTabAppearance AndAlso tabSettings.ActiveTabAppearance.HasPropertyBeenSet(requestedProps) Then
				Return True
			End If

			If tabSettings.HasSelectedTabAppearance AndAlso tabSettings.SelectedTabAppearance.HasPropertyBeenSet(requestedProps) Then
				Return True
			End If

			If tabSettings.HasHotTrackTabAppearance AndAlso tabSettings.HotTrackTabAppearance.HasPropertyBeenSet(requestedProps) Then
				Return True
			End If

			If tabSettings.HasTabAppearance AndAlso tabSettings.TabAppearance.HasPropertyBeenSet(requestedProps) Then
				Return True
			End If

			Return False
		End Function

#End Region	'HasTabImage

#Region "DisposeIconImage"

		Private Sub DisposeIconImage()
			' The Icon reference is only dropped, not disposed, because it belongs to the form.
			Me.icon = Nothing

			If Not iconImage Is Nothing Then
				iconImage.Dispose()
				iconImage = Nothing
			End If

			' Closed after the image is disposed, since an image loaded from a stream depends on
			' that stream while it lives.
			If Not iconStream Is Nothing Then
				iconStream.Close()
				iconStream = Nothing
			End If
		End Sub

#End Region	' DisposeIconImage

#Region "CreateFormIcon"

		Private Sub CreateFormIcon()
			Dim child As System.Windows.Forms.Form = Me._form

			' No usable icon means any old cache is released and FormIcon returns Nothing.
			If child Is Nothing OrElse child.Icon Is Nothing OrElse child.Disposing OrElse child.IsDisposed Then
				DisposeIconImage()
				Return
			End If

			' A reference check, so the same Icon instance reuses the cached image, while
			' assigning a new Icon object forces a rebuild.
			If child.Icon Is icon Then
				Return
			End If

			DisposeIconImage()

			icon = child.Icon
			iconStream = New MemoryStream()
			' The icon is written to memory and read back as an Image, and the position is rewound
			' because Save leaves the stream at its end.
			child.Icon.Save(iconStream)
			iconStream.Position = 0

			Try
				' If the stream cannot be read as an Image, the fallback uses Icon.ToBitmap and no
				' stream is kept.
				iconImage = Image.FromStream(Me.iconStream)
			Catch ex As ArgumentException
				' Create an image from the icon and then scale the image down so it conforms 
				' to the recommended small icon size for the OS.
				'
				iconStream.Close()
				iconStream = Nothing

				Dim bm As Bitmap = child.Icon.ToBitmap()

				Try
					' When the bitmap already matches the icon's size it becomes iconImage
					' directly. Setting bm to Nothing stops the Finally block from disposing it.
					If bm.Size = child.Icon.Size Then
						iconImage = bm
						bm = Nothing
					Else
						' Otherwise a scaled copy is made from bm to the icon's size, and the
						' unscaled bitmap is disposed in Finally.
						iconImage = DrawUtility.CreateScaledImage(bm, child.Icon.Size, New Rectangle(Point.Empty, bm.Size))
					End If
				Finally
					If Not bm Is Nothing Then
						bm.Dispose()
					End If
				End Try
			End Try
		End Sub

#End Region	'CreateFormIcon

#End Region	'Private Methods

#Region "Friend Methods"

#Region "ResolveTabFontAppearance"

		''' <summary>
		''' Resolves font data alone for a state, without any particular tab. Tab settings are
		''' always Nothing and no custom form is asked, so the result reflects only group settings,
		''' manager settings and group defaults. Phases run in the same order as ResolveAppearance,
		''' so active beats hot-track, which beats selected, which beats normal.
		''' </summary>
		Friend Shared Function ResolveTabFontAppearance(ByVal tabGroup As MdiTabGroup, ByVal tabState As TabState _
			, ByVal groupSettings As MdiTabSettings, ByVal managerSettings As MdiTabSettings) As AppearanceData

			Dim appearance As New AppearanceData()
			Dim requestedProps As AppearancePropFlags = AppearancePropFlags.FontData

			If (tabState And TabState.Active) <> 0 Then
				' First resolve the appearance from the group tab settings
				'
				ResolveAppearanceHelper(appearance, requestedProps, AppearanceResolutionPhase.Active, Nothing, groupSettings, managerSettings, tabGroup, tabState)
			End If

			' If the tab is hottracked then check the appearance with the HotTrackTabAppearance
			'
			If (tabState And TabState.Hot) <> 0 Then
				ResolveAppearanceHelper(appearance, requestedProps, AppearanceResolutionPhase.HotTrack, Nothing, groupSettings, managerSettings, tabGroup, tabState)
			End If

			' If the tab is selected then check the appearance with the SelectedTabAppearance
			'
			If (tabState And TabState.Selected) <> 0 Then
				ResolveAppearanceHelper(appearance, requestedProps, AppearanceResolutionPhase.Selected, Nothing, groupSettings, managerSettings, tabGroup, tabState)
			End If

			ResolveAppearanceHelper(appearance, requestedProps, AppearanceResolutionPhase.Tab, Nothing, groupSettings, managerSettings, tabGroup, tabState)

			ResolveAppearanceHelper(appearance, requestedProps, AppearanceResolutionPhase.Final, Nothing, groupSettings, managerSettings, tabGroup, tabState)

			Return appearance
		End Function

#End Region	'ResolveTabFontAppearance

#Region "Initialize/RestoreTabFormSettings"

		Friend Sub InitializeOwner(ByVal owner As Object)
			' No events or notifications are raised. Changing the owner switches what TabGroup,
			' Manager and Index report, and Index revalidates its cache on the next read.
			Me.owner = owner
		End Sub

		Friend Sub InitializeTabFormSettings()
			' Repeated calls after a successful initialize do nothing. A backup object that exists
			' but is not yet initialized is reused and initialized again.
			If Me.IsFormInitialized Then
				Return
			End If

			Dim child As System.Windows.Forms.Form = Me.MdiChild

			' create back-up
			'
			If child Is Nothing Then
				Return
			End If

			If Me.formSettings Is Nothing Then
				' The backup is tied to the form current at this moment. Assigning a different
				' form through MdiChild discards it.
				Me.formSettings = New MdiChildSettings(child)
			End If

			Me.formSettings.Initialize()
		End Sub

		Friend Sub RestoreTabFormSettings()
			If Not Me.IsFormInitialized Then
				Return
			End If

			' Restore is skipped when nothing was backed up, so calling this on a tab that was
			' never initialized is harmless.
			Me.formSettings.Restore()
		End Sub

#End Region	'Initialize/RestoreTabFormSettings

#End Region	'Friend Methods

#Region "Interface Implementations"

#Region "Non-Public Methods"

#Region "IsDescendantOf"

		''' <summary>
		''' Walks up the Parent chain starting with the tab's own group, so a group counts as its
		''' own descendant. Example: the tab is in G3, G3's parent is G2 and G2's parent is G1, so
		''' IsDescendantOf(G1) returns True on the third step. A hidden tab returns False at once.
		''' </summary>
		Friend Function IsDescendantOf(ByVal tabGroup As MdiTabGroup) As Boolean
			Dim parentTabGroup As MdiTabGroup = Me.TabGroup

			Do
				If parentTabGroup Is Nothing Then
					Return False
				End If

				If parentTabGroup Is tabGroup Then
					Return True
				End If

				parentTabGroup = parentTabGroup.Parent
			Loop
		End Function

#End Region	'IsDescendantOf

#End Region	' Non-Public Methods

#Region "ISerializable"

		''' <summary>
		''' Entry names match those read by the deserialization constructor. Each value is written
		''' only when non-default, so the constructor's defaults stand for missing entries. Derived
		''' classes add their values last through GetObjectData.
		''' </summary>
		Private Sub ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
			' serialize values if they are non-default
			If Me.ShouldSerializeKey() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Key", Me.Key)
			End If

			If Me.ShouldSerializeSettings() Then
                ' Reading Settings here creates nothing, because ShouldSerializeSettings is True
                ' only when the object already exists.
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Settings", Me.Settings)
			End If

			If Me.ShouldSerializePersistedInfo() Then
                Infragistics.Shared.Serialization.Utils.SerializeObjectProperty(info, "PersistedInfo", Me.PersistedInfo)
			End If

			If Me.ShouldSerializeToolTip() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ToolTip", Me.ToolTip)
			End If

			If Me.ShouldSerializeText() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Text", Me.Text)
			End If

			If Me.ShouldSerializeTag() Then
				Me.SerializeTag(info)
			End If

			' have derived class add custom properties
			Me.GetObjectData(info, context)
		End Sub

#End Region	'ISerializable

#Region "IDeserializationCallback"

		''' <summary>
		''' Runs after the whole graph is deserialized. It gives the settings read by the
		''' constructor this tab as owner and hooks their change event, the same wiring the Settings
		''' getter does for new objects. A stream without Settings leaves the field Nothing.
		''' </summary>
		Private Sub IDeserializationCallback_OnDeserialization(ByVal sender As Object) Implements IDeserializationCallback.OnDeserialization
			If Not Me._settings Is Nothing Then
				Me._settings.InitializeOwner(Me)
				AddHandler Me._settings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If

			' call virtual method of so derived classes can respond
			'
			Me.OnDeserialization(sender)
		End Sub

#End Region	'IDeserializationCallback

#Region "ITabItemImageProvider"

		Private Sub ITabItem_ResolveAppearance(ByVal state As TabState, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags) Implements ITabItem.ResolveAppearance
			' Here the tab control supplies the state, whereas the public overloads ask the group
			' for it.
			Me.ResolveAppearance(appearance, requestedProps, state)
		End Sub

#End Region	' ITabItemImageProvider

#Region "ITabItem"

		Private ReadOnly Property ITabItem_ToolTipText() As String Implements Infragistics.Win.UltraWinTabs.ITabItem.ToolTipText
			Get
				' Exposes the resolved tooltip, which may be Nothing when neither the tab nor a
				' custom form provides one.
				Return Me.ToolTipResolved
			End Get
		End Property

		Private ReadOnly Property ITabItem_Visible() As Boolean Implements Infragistics.Win.UltraWinTabs.ITabItem.Visible
			Get
				' The tab control shows the tab only while the form exists, is visible and is not
				' disposed.
				Return Me.IsFormVisible
			End Get
		End Property

		Private Property ITabItem_Tag() As Object Implements Infragistics.Win.UltraWinTabs.ITabItem.Tag
			Get
				' This value is neither persisted nor reported through notifications.
				Return Me.tabItemTag
			End Get
			Set
				Me.tabItemTag = value
			End Set
		End Property

		Private ReadOnly Property ITabItem_AllowMoving() As Boolean Implements Infragistics.Win.UltraWinTabs.ITabItem.AllowMoving
			Get
				' Any drag style other than None lets the tab strip move this tab.
				Return Me.SettingsResolved.AllowDrag <> MdiTabDragStyle.None
			End Get
		End Property

		Private ReadOnly Property ITabItem_Enabled() As Boolean Implements Infragistics.Win.UltraWinTabs.ITabItem.Enabled
			Get
				Return Me.IsFormEnabled
			End Get
		End Property

		Private ReadOnly Property ITabItem_ImageSize() As Size Implements Infragistics.Win.UltraWinTabs.ITabItem.ImageSize
			Get
				' Returns the manager's ImageSize when any source could give this tab an image,
				' and Size.Empty otherwise, so no image space is reserved. Sources are checked in
				' this order: custom form, tab settings, group settings, manager settings, then
				' the form icon. Example: no settings define an image, DisplayFormIcon is on and
				' the form has an Icon, so the manager's ImageSize is returned.
				Dim mgr As UltraTabbedMdiManager = Me.Manager

                If Not mgr Is Nothing Then
                    Dim group As MdiTabGroup = Me.TabGroup
                    Dim imageSize As Size = mgr.ImageSize

                    If Me.IsCustomTab AndAlso Me.CustomMdiTab.HasTabImage Then
                        Return imageSize
                    End If

                    If Me.HasSettings AndAlso Me.HasTabImage(Me.Settings) Then
                        Return imageSize
                    End If

                    ' Skipped for hidden tabs, which have no group. Their image space depends only
                    ' on the tab, manager and icon checks.
                    If Not group Is Nothing AndAlso group.HasTabSettings AndAlso Me.HasTabImage(group.TabSettings) Then
                        Return imageSize
                    End If

                    If mgr.HasTabSettings AndAlso Me.HasTabImage(mgr.TabSettings) Then
                        Return imageSize
                    End If

                    If Me.SettingsResolved.DisplayFormIcon AndAlso Me.DoesFormHaveIcon Then
                        Return imageSize
                    End If
                End If

				Return Size.Empty
			End Get
		End Property

		Private ReadOnly Property ITabItem_Index() As Integer Implements Infragistics.Win.UltraWinTabs.ITabItem.Index
			Get
				' Delegates to Index, so the tab control sees the same cached and revalidated
				' position.
				Return Me.Index
			End Get
		End Property

		Private ReadOnly Property ITabItem_HotTrack() As Boolean Implements Infragistics.Win.UltraWinTabs.ITabItem.HotTrack
			Get
				' Hot tracking and width come from the resolved settings, which already combine
				' tab, group and manager values.
				Return Me.SettingsResolved.HotTrack
			End Get
		End Property

		Private ReadOnly Property ITabItem_FixedWidth() As Integer Implements Infragistics.Win.UltraWinTabs.ITabItem.FixedWidth
			Get
				Return Me.SettingsResolved.TabWidth
			End Get
		End Property

		Private ReadOnly Property ITabItem_Text() As String Implements Infragistics.Win.UltraWinTabs.ITabItem.Text
			Get
				' The tab strip displays the resolved text, so a tab with no explicit Text shows
				' the custom form's text or the form caption.
				Return Me.TextResolved
			End Get
		End Property

		Private ReadOnly Property ITabItem_DrawString As IDrawString Implements ITabItem.DrawString
			Get
				' Text drawing is taken from the manager on every read.
				Return Me.Manager.DrawString
			End Get
		End Property

#End Region	'ITabItem

#End Region	'Interface Implementations

#Region "AccessibilityObject"

		''' <summary>
		''' 	<p class="body">Retrieves the Microsoft Active Accessibility object for the MdiTab.</p>
		''' </summary>
		<Browsable(False), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property AccessibilityObject As AccessibleObject Implements ITabItem.AccessibilityObject
			Get
				' Created through the group on first read and then reused. While the tab has no
				' group, Nothing is returned and a later read tries again.
				If Me._accessibilityObject Is Nothing Then
					Dim group As MdiTabGroup = Me.TabGroup

					If group IsNot Nothing Then
						Me._accessibilityObject = group.CreateTabAccessibilityInstance(Me)
					End If
				End If

				Return Me._accessibilityObject
			End Get
		End Property

#End Region	' AccessibilityObject

	End Class


End Namespace
