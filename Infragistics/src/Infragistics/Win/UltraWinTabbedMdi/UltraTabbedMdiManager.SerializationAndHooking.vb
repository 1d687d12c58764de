' Restores the tabbed MDI manager from a stream and builds the persisted data that a save writes,
' and it also attaches the manager to an MDI parent form and its MdiClient. Load deserializes an
' ObjectStreamer while layout is suspended. InitializeFrom copies each keyed entry into the
' manager's fields, and InitializeDeserializedTabs then reattaches the restored tabs and groups to
' the live MDI child forms. CreateObjectStreamer writes the same keys that InitializeFrom reads,
' but only for non-default values, because loading first resets everything to defaults.
' HookMdiParent registers the manager, wires form events, hooks the MdiClient and subclasses its
' window once a handle exists; UnhookMdiParent undoes these steps.
#Region "Imports"
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.Drawing.Design
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization
Imports System.Security.Permissions

Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports Infragistics.Win
Imports Infragistics.Win.Design
Imports Infragistics.Win.UltraWinTabs
Imports Infragistics.Win.UltraWinTabbedMdi.Design

#End Region ' Imports

Namespace Infragistics.Win.UltraWinTabbedMdi

#Region "UltraTabbedMdiManager"
	Partial Public Class UltraTabbedMdiManager
		Inherits UltraComponentControlManagerBase


#Region "Serialization"


#Region "Restore settings from a previously persisted location"


#Region "Load"

		''' <summary>
		''' Loads the state of the UltraTabbedMdiManager from the stream xml or binary.
		''' </summary>
		''' <param name="stream">The stream to load from.</param>
		''' <param name="xml"><c>True</c> to load from xml; otherwise binary.</param>
		Private Sub Load(ByVal stream As Stream, ByVal xml As Boolean)
			' A null stream is rejected before any formatter or layout work starts.
			If stream Is Nothing Then
				Throw New ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_39"), SR.GetString(Nothing, "LE_V2_Exception_40"))
			End If

			' The xml flag picks the formatter. The package's own Binder resolves the serialized
			' types while the stream is read.
			Dim formatter As IFormatter = CreateFormatter(xml)
			formatter.Binder = New Infragistics.Win.UltraWinTabbedMdi.Serialization.Binder()

			' Deserialization runs before any layout is suspended, so an unreadable stream throws
			' without leaving the parent, client or manager suspended.
			Dim streamer As ObjectStreamer = TryCast(formatter.Deserialize(stream), ObjectStreamer)

			Try

				' Suspending layout on the parent form, the MdiClient and the manager stops the
				' many tab and group changes in LoadHelper from each causing a layout pass.
				If Me.MdiParent IsNot Nothing Then
					Me.MdiParent.SuspendLayout()
				End If

				If Me.mdiClient IsNot Nothing Then
					Me.mdiClient.SuspendLayout()
				End If

				Me.SuspendLayout()

				Me.LoadHelper(streamer)
			Finally
				' The Finally block always resumes layout, even when LoadHelper throws. Without it
				' the parent and client would stay suspended.
				If Me.MdiParent IsNot Nothing Then
					Me.MdiParent.ResumeLayout(False)
				End If

				If Me.mdiClient IsNot Nothing Then
					Me.mdiClient.ResumeLayout(False)
				End If

				' Only the manager resumes with a layout pass. The parent and client resume with
				' False, so their pending layout waits for their next natural layout.
				Me.ResumeLayout(True)
			End Try
		End Sub

		''' <summary>
		''' Clears the current tabs, applies the streamed settings, drops cached tab references and
		''' then matches the restored tabs to forms. It needs all of these steps in this order.
		''' </summary>
		Private Sub LoadHelper(ByVal streamer As ObjectStreamer)
			Try
				' Reset the state of the Manager.
				Me.ReleaseMdiTabsAndForms()

				' The flag is set only while InitializeFrom runs. The Finally block clears it, so
				' a malformed stream cannot leave the manager marked as initializing.
				Me._isInitializing = True

				' Now deserialize the state.
				Me.InitializeFrom(streamer)
			Finally
				Me._isInitializing = False
			End Try

			' Dirty all tab groups.
			'
			Me.TabGroupManager.DirtyAllTabGroups()

			' Get rid of any cached stuff.
			'
			Me.lastActiveTabGroup = Nothing
			' These cached references point at tabs and groups from the state just released.
			' Keeping them would leave the manager pointing at tabs and groups that are no longer
			' in use.
			Me.cachedActiveTab = Nothing
			Me.lastActivatedTab = Nothing
			Me._maximizedTabGroup = Nothing

			' If we don't have a MdiParent, release the tabs and forms.
			' Otherwise, initialize the deserialized tabs and tab groups.
			'
			If Me.MdiParent Is Nothing Then
				' Without an MDI parent there are no child forms to bind to, so the freshly
				' deserialized tabs are released instead of being kept formless.
				Me.ReleaseMdiTabsAndForms()
			Else
				Me.InitializeDeserializedTabs()
			End If

			' The border refresh only matters when the MdiClient window is subclassed, because the
			' subclasser is what paints the border.
			If Me.IsMdiClientSubclassed Then
				Me.UpdateBorderStyle()

				If Me.mdiClientSubclasser IsNot Nothing Then
					Me.mdiClientSubclasser.BorderColorChanged()
				End If
			End If
		End Sub

		''' <summary>
		''' Binds the deserialized tabs to live child forms, then prunes and reshuffles them. Tabs
		''' without a form are dropped, and tabs with hidden forms are parked in HiddenTabs. Any
		''' child form still lacking a tab gets a new one. LoadHelper calls it only when MdiParent
		''' is set, which the MdiChildren access below relies on.
		''' </summary>
		Private Sub InitializeDeserializedTabs()
			Try
				Dim i As Integer

				' Initialize any previously created tabs - i.e. these one's that were contained in 
				' a tab group.
				'
				If Me.HasMdiTabs Then

					' Restore hidden tabs first. Otherwise, we may introduce some empty tab groups.
					'
					If Me.HasHiddenTabs Then
						' Hidden tabs are bound before the groups, so RestoreTabs (through
						' FindMatchingForm) hands a matching form to a hidden tab before any group
						' tab can take it.
						Me.RestoreTabs(Me.HiddenTabs)
					End If

					' Restore the tab groups.
					'
					Me.RestoreTabGroups()

					If Me.HasTabGroups Then
						For Each tabGroup As MdiTabGroup In Me.TabGroups.GetNestedTabGroups(True)

							' Remove tabs that have a null form. Otherwise, we end up with leaf tab groups
							' that contain tabs with null forms.
							'
							For i = tabGroup.Tabs.Count - 1 To 0 Step -1
								' The loop runs from the end so RemoveAt does not shift tabs that
								' have not been visited yet. Each tab is detached from its owner
								' before removal.
								If tabGroup.Tabs(i).Form Is Nothing Then
									tabGroup.Tabs(i).InitializeOwner(Nothing)
									tabGroup.Tabs.RemoveAt(i)
								End If
							Next i
						Next tabGroup
					End If


					' Remove hidden tabs whose forms were closed.
					'
					If Me.HasHiddenTabs Then
						' Hidden tabs still without a form after RestoreTabs are detached and
						' dropped. The backward loop keeps the indices valid, as in the group loop
						' above.
						For i = Me.HiddenTabs.Count - 1 To 0 Step -1
							If Me.HiddenTabs(i).Form Is Nothing Then
								Me.HiddenTabs(i).InitializeOwner(Nothing)
								Me.HiddenTabs.RemoveAt(i)
							End If
						Next i
					End If

					' Move tabs with "invisible" forms into the ui layer's hidden tabs collection. We will
					' try to move them back into their original parents later. Should improve performance some.
					'
					If Me.HasTabGroups Then
						For Each tabGroup As MdiTabGroup In Me.TabGroups.GetNestedTabGroups(True)

							' This walks backward while removing. A group with tabs at 0..2 where
							' tab 1's form is invisible ends with tabs 0 and 2, and tab 1 moves to
							' HiddenTabs.
							For i = tabGroup.Tabs.Count - 1 To 0 Step -1
								Dim tab As MdiTab = tabGroup.Tabs(i)

								If Not tab.IsFormVisible Then
									tabGroup.Tabs.RemoveAt(i)
									Me.HiddenTabs.Add(tab)
									' The manager becomes the owner of the moved tab, matching how
									' hidden tabs loaded from the stream are owned.
									tab.InitializeOwner(Me)
								End If
							Next i

						Next tabGroup
					End If

					' Now try to move the previously hidden tabs back to their original parent. 
					'
					If Me.HasHiddenTabs Then
						' This sees the tabs that were just parked as well as the deserialized
						' hidden ones. Only tabs whose form is now visible go through
						' AddTabToTabGroup, and the others stay hidden.
						For i = Me.HiddenTabs.Count - 1 To 0 Step -1

							Dim tab As MdiTab = Me.HiddenTabs(i)
							If tab.IsFormVisible Then
								Me.AddTabToTabGroup(tab)
							End If
						Next i
					End If

					' The removals and moves above can leave leaf groups with no tabs, so empty
					' groups are cleaned up last.
					Me.RemoveEmptyTabGroups()
				End If

				' Now create tabs for any forms that don't have tabs yet.
				'
				If Me.MdiParent.MdiChildren.Length > 0 Then
					' Child forms without a tab are collected first, for example forms with no
					' matching persisted id, and then tabbed in one CreateTabsForForms call.
					Dim formsWithoutTab As New ArrayList()

					For Each mdiChild As Form In Me.MdiParent.MdiChildren
						If GetTabFromForm(mdiChild, False, False, False) Is Nothing Then
							formsWithoutTab.Add(mdiChild)
						End If
					Next mdiChild

					If formsWithoutTab.Count > 0 Then
						' ToArray with GetType(Form) builds a typed Form array, which the
						' DirectCast to Form() requires. An untyped object array would fail the
						' cast.
						Me.CreateTabsForForms(DirectCast(formsWithoutTab.ToArray(GetType(Form)), Form()))
					End If
				End If
			Finally
				' Cache the active tab group.
				'
				Me.CacheLastActiveTabGroup()

				' Cache the active tab.
				'
				Me.cachedActiveTab = Me.ActiveTab
				' The last activated tab starts out equal to the tab that is active after the
				' restore.
				Me.lastActivatedTab = Me.cachedActiveTab
				If Me.IsActiveTabGroupMaximized Then
					' When the restored state says the active group is maximized, the group of the
					' last activated tab is maximized. With no active tab, Nothing is passed.
					Me.MaximizeTabGroup(If(Me.lastActivatedTab Is Nothing, Nothing, Me.lastActivatedTab.TabGroup), False)
				End If


				' Metrics are dirtied after all the moves so the extents computed next reflect the
				' final tab membership.
				Me.DirtyTabGroups(MdiTabGroup.TabManagerChangeType.AllMetrics)

				' Now make sure that all of the rects are correct.
				'
				Me.InitializeTabGroupExtents(True)

				' Every nested group is visited so each one ends with a selected tab after tabs
				' were removed or moved.
				For Each tabGroup As MdiTabGroup In Me.TabGroups.GetNestedTabGroups(True)
					Me.EnsureTabIsSelected(tabGroup, False)
				Next tabGroup

			End Try
		End Sub

		''' <summary>
		''' An empty TabGroups collection returns at once. Otherwise the top level is restored using
		''' the index read from the ActiveTabGroupIndex entry.
		''' </summary>
		Private Sub RestoreTabGroups()
			If Me.TabGroups.Count = 0 Then
				Return
			End If


			Me.RestoreTabGroups(Me.TabGroups, Me.serializedActiveTabGroupIndex)

		End Sub

		''' <summary>
		''' Restores each group in the collection, leaving the active one for last. Its tab
		''' activation therefore happens after all the others. For example, with 3 groups and index
		''' 1 the order is 0, 2, 1.
		''' </summary>
		Private Sub RestoreTabGroups(ByVal tabGroups As MdiTabGroupsCollection, ByVal serializedActiveTabGroupIndex As Integer)
			Dim idx As Integer = serializedActiveTabGroupIndex
			Dim count As Integer = tabGroups.Count

			' An index outside 0..count-1, including the -1 used when no ActiveTabGroupIndex entry
			' was read, becomes -1. All groups are then restored in plain order, so index 5 with 3
			' groups gives 0, 1, 2.
			If (idx < 0 OrElse idx >= count) Then
				idx = -1
			End If

			For i As Integer = 0 To count - 1

				Dim tabGroup As MdiTabGroup = tabGroups(i)

				If (i <> idx) Then
					Me.RestoreTabGroup(tabGroup)
				End If

			Next i

			If (idx >= 0 AndAlso idx < tabGroups.Count) Then
				Dim tabGroup As MdiTabGroup = tabGroups(idx)
				Me.RestoreTabGroup(tabGroup)
			End If

		End Sub

		''' <summary>
		''' A group that holds nested groups recurses with its own serialized active index, so the
		''' same active-last ordering applies at each level. Only leaf groups restore tabs.
		''' </summary>
		Private Sub RestoreTabGroup(ByVal tabGroup As MdiTabGroup)

			If tabGroup.HasTabGroups Then
				Me.RestoreTabGroups(tabGroup.TabGroups, tabGroup.SerializedActiveTabGroupIndex)
				Return
			End If

			' The restoringTabGroup flag is set for the tab restore and activation below, and the
			' Finally block always clears it.
			Me.restoringTabGroup = True
			Try
				' The serialized first-displayed and selected tabs are read before RestoreTabs
				' runs on the group's tabs.
				Dim selectedTab As MdiTab = tabGroup.SerializedSelectedTab
				Dim firstDisplayedTab As MdiTab = tabGroup.SerializedFirstDisplayedTab


				' Restore the tabs in the chunk.
				'
				Me.RestoreTabs(tabGroup.Tabs)

				' The first-displayed tab is applied only if it got a form, is visible and still
				' belongs to this group. A tab left without a form is skipped, and the group keeps
				' its current scroll position.
				If firstDisplayedTab IsNot Nothing AndAlso firstDisplayedTab.Form IsNot Nothing AndAlso CType(firstDisplayedTab, ITabItem).Visible AndAlso tabGroup.Tabs.Contains(firstDisplayedTab) Then
					tabGroup.FirstDisplayedTab = firstDisplayedTab
				End If


				' The same checks guard activation. Because the active group is restored last, its
				' selected tab is the last one activated.
				If selectedTab IsNot Nothing AndAlso selectedTab.Form IsNot Nothing AndAlso CType(selectedTab, ITabItem).Visible AndAlso tabGroup.Tabs.Contains(selectedTab) Then
					selectedTab.Activate()
				End If
			Finally
				Me.restoringTabGroup = False
			End Try
		End Sub

#End Region ' Load

#Region "Initialize from a persistence stream"
		''' <summary>
		''' Initializes the UltraTabbedMdiManager off the data stored in the object streamer passed in.
		''' </summary>
		''' <param name="streamer">An Infragistics.Shared.ObjectStreamer that contains the data used to initialize the object.</param>
		Private Sub InitializeFrom(ByVal streamer As ObjectStreamer)

			' Streams that were not written for this component are rejected. The check is a
			' substring match, so any assembly name containing the text passes.
			If streamer.AssemblyName Is Nothing OrElse _
				streamer.AssemblyName.IndexOf("Infragistics.Win.UltraWinTabbedMdi") < 0 Then
				Throw New InvalidCastException(SR.GetString(Nothing, "LE_V2_Exception_41"))
			End If

			' Resetting first matters because CreateObjectStreamer omits default values. Any key
			' missing from the stream must end up at its default, not at the value it held before
			' the load.
			Me.ResetComponent(True)

			' Values that are not SerializationEntry objects are skipped, and keys that no Case
			' names are ignored, so unknown entries do not stop the load.
			For Each de As System.Collections.DictionaryEntry In streamer.Dictionary
				If Not TypeOf de.Value Is SerializationEntry Then
					Continue For
				End If

				Dim se As SerializationEntry = DirectCast(de.Value, SerializationEntry)
				Dim keyName As String = se.Name

				Select Case keyName
					Case "AllowHorizontalTabGroups"
						Me._allowHorizontalTabGroups = CBool(Utils.DeserializeProperty(se, GetType(Boolean), Me._allowHorizontalTabGroups))
					Case "AllowVerticalTabGroups"
						Me._allowVerticalTabGroups = CBool(Utils.DeserializeProperty(se, GetType(Boolean), Me._allowVerticalTabGroups))
					Case "Appearance"
						' An existing appearance holder copies the loaded values into itself, so
						' references and handlers already attached to it stay valid. Only when
						' there is none is the loaded one adopted and hooked.
						Dim ah As AppearanceHolder = DirectCast(Utils.DeserializeProperty(se, GetType(AppearanceHolder), Me.appearanceHolder), AppearanceHolder)
						If Me.appearanceHolder IsNot Nothing Then
							Me.appearanceHolder.InitializeFrom(ah)
						Else
							Me.appearanceHolder = ah
							If Me.appearanceHolder IsNot Nothing Then
								AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
							End If
						End If
					Case "SplitterAppearance"
						Dim ah As AppearanceHolder = DirectCast(Utils.DeserializeProperty(se, GetType(AppearanceHolder), Me.splitterAppearanceHolder), AppearanceHolder)
						If (Me.splitterAppearanceHolder IsNot Nothing) Then
							Me.splitterAppearanceHolder.InitializeFrom(ah)
						Else
							Me.splitterAppearanceHolder = ah
							If Me.splitterAppearanceHolder IsNot Nothing Then
								AddHandler Me.splitterAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
							End If
						End If

					Case "Appearances"

						' The old collection is unhooked before it is replaced, so it stops
						' raising change notifications into the manager.
						If Me._appearances IsNot Nothing Then
							'unhook the previously attached Notification Handler
							RemoveHandler Me._appearances.SubObjectPropChanged, Me.SubObjectPropChangeHandler
							Me._appearances = Nothing
						End If


						' The field is Nothing at this point, so Nothing is also the fallback
						' passed to DeserializeProperty.
						Me._appearances = DirectCast(Utils.DeserializeProperty(se, GetType(AppearancesCollection), Me._appearances), AppearancesCollection)
						If Me._appearances IsNot Nothing Then
							' Associate the collection with its owner.
							'
							Me._appearances.Initialize(Me)

							AddHandler Me._appearances.SubObjectPropChanged, Me.SubObjectPropChangeHandler
						End If
					Case "TabSettings"
						' TabSettings follows the same rule as the appearance holders. The loaded
						' object is adopted and given its owner only when no settings exist, and
						' otherwise the existing settings copy from it.
						Dim settings As MdiTabSettings = DirectCast(Utils.DeserializeProperty(se, GetType(MdiTabSettings), Me._tabSettings), MdiTabSettings)
						If (Me._tabSettings Is Nothing) Then
							Me._tabSettings = settings
							If Me._tabSettings IsNot Nothing Then
								Me._tabSettings.InitializeOwner(Me)
								AddHandler Me._tabSettings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
							End If
						Else
							Me._tabSettings.InitializeFrom(settings)
						End If
					Case "TabGroupSettings"
						Dim t As MdiTabGroupSettings = DirectCast(Utils.DeserializeProperty(se, GetType(MdiTabGroupSettings), Me._tabGroupSettings), MdiTabGroupSettings)
						If (Me._tabGroupSettings Is Nothing) Then
							Me._tabGroupSettings = t
							If Me._tabGroupSettings IsNot Nothing Then
								Me._tabGroupSettings.InitializeOwner(Me)
								AddHandler Me._tabGroupSettings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
							End If
						Else
							Me._tabGroupSettings.InitializeFrom(t)
						End If
					Case "TabGroups"

						If Me._tabGroups IsNot Nothing Then
							'unhook the previously attached Notification Handler
							RemoveHandler Me._tabGroups.SubObjectPropChanged, Me.SubObjectPropChangeHandler
							Me._tabGroups = Nothing
						End If


						' After deserialization each top-level group gets a reference back to this
						' manager and is hooked for change notifications.
						Me._tabGroups = DirectCast(Utils.DeserializeProperty(se, GetType(MdiTabGroupsCollection), Me._tabGroups), MdiTabGroupsCollection)
						If Me._tabGroups IsNot Nothing Then
							AddHandler Me._tabGroups.SubObjectPropChanged, Me.SubObjectPropChangeHandler

							For Each tabGroup As MdiTabGroup In Me._tabGroups
								tabGroup.InitializeTabbedMdiManager(Me)
							Next tabGroup
						End If
					Case "ShowToolTips"
						Me._showToolTips = CBool(Utils.DeserializeProperty(se, GetType(Boolean), Me._showToolTips))
					Case "UseMnemonics"
						Me._useMnemonics = CBool(Utils.DeserializeProperty(se, GetType(Boolean), Me._useMnemonics))
					Case "Orientation"
						Me._orientation = CType(Utils.DeserializeProperty(se, GetType(System.Windows.Forms.Orientation), Me._orientation), System.Windows.Forms.Orientation)
					Case "SplitterBorderStyle"
						Me._splitterBorderStyle = CType(Utils.DeserializeProperty(se, GetType(UIElementBorderStyle), Me._splitterBorderStyle), UIElementBorderStyle)
					Case "MaxTabGroups"
						Me._maxTabGroups = CInt(Utils.DeserializeProperty(se, GetType(Integer), Me._maxTabGroups))
					Case "ImageSize"
						Me._imageSize = CType(Utils.DeserializeProperty(se, GetType(Size), Me._imageSize), Size)
					Case "ImageTransparentColor"
						Me._imageTransparentColor = CType(Utils.DeserializeProperty(se, GetType(Color), Me._imageTransparentColor), Color)
					Case "AlphaBlendMode"
						Me.AlphaBlendMode = CType(Utils.DeserializeProperty(se, GetType(Infragistics.Win.AlphaBlendMode), Me.AlphaBlendMode), Infragistics.Win.AlphaBlendMode)
					Case "Enabled"
						Me.Enabled = CBool(Utils.DeserializeProperty(se, GetType(Boolean), Me.Enabled))
					Case "FlatMode"
						Me.FlatMode = CBool(Utils.DeserializeProperty(se, GetType(Boolean), Me.FlatMode))
					Case "SupportThemes"
						Me.SupportThemes = CBool(Utils.DeserializeProperty(se, GetType(Boolean), Me.SupportThemes))

					Case "HiddenTabs"
						If Me._hiddenTabs IsNot Nothing Then
							'unhook the previously attached Notification Handler
							RemoveHandler Me._hiddenTabs.SubObjectPropChanged, Me.SubObjectPropChangeHandler
							Me._hiddenTabs = Nothing
						End If


						' Each loaded hidden tab has its owner set to this manager, the same
						' ownership that InitializeDeserializedTabs gives tabs it moves into
						' HiddenTabs.
						Me._hiddenTabs = DirectCast(Utils.DeserializeProperty(se, GetType(HiddenMdiTabsCollection), Me._hiddenTabs), HiddenMdiTabsCollection)

						If Me._hiddenTabs IsNot Nothing Then
							AddHandler Me._hiddenTabs.SubObjectPropChanged, Me.SubObjectPropChangeHandler

							For Each tab As MdiTab In Me._hiddenTabs
								tab.InitializeOwner(Me)
							Next tab
						End If
					Case "SplitterWidth"
						' The current SplitterWidth value serves as the fallback value for this
						' entry.
						Me._splitterWidth = CInt(Utils.DeserializeProperty(se, GetType(Integer), Me.SplitterWidth))
					Case "ActiveTabGroupIndex"
						' The fallback of -1 means no active group. RestoreTabGroups then restores
						' groups in plain order.
						Me.serializedActiveTabGroupIndex = CInt(Utils.DeserializeProperty(se, GetType(Integer), -1))
					Case "BorderStyle"
						Me._borderStyle = CType(Utils.DeserializeProperty(se, GetType(MdiClientBorderStyle), Me._borderStyle), MdiClientBorderStyle)
					Case "BorderColor"
						' Color.Empty as the fallback matches the saving side, which writes
						' BorderColor only when it is not empty.
						Me._borderColor = CType(Utils.DeserializeProperty(se, GetType(Color), Color.Empty), Color)
					Case "ViewStyle"
						Me._viewStyle = CType(Utils.DeserializeProperty(se, GetType(Infragistics.Win.UltraWinTabbedMdi.ViewStyle), Infragistics.Win.UltraWinTabbedMdi.ViewStyle.Standard), Infragistics.Win.UltraWinTabbedMdi.ViewStyle)
					Case "AllowNestedTabGroups"
						Me._allowNestedTabGroups = CType(Utils.DeserializeProperty(se, GetType(DefaultableBoolean), DefaultableBoolean.Default), DefaultableBoolean)
					Case "MaximizedTabGroupDisplayStyle"
						Me._maximizedTabGroupDisplayStyle = CType(Utils.DeserializeProperty(se, GetType(MaximizedMdiTabGroupDisplayStyle), MaximizedMdiTabGroupDisplayStyle.CompressUnmaximizedGroups), MaximizedMdiTabGroupDisplayStyle)
					Case "IsActiveTabGroupMaximized"
						Me._isActiveTabGroupMaximized = CBool(Utils.DeserializeProperty(se, GetType(Boolean), False))
					Case "AllowMaximize"
						Me._allowMaximize = CBool(Utils.DeserializeProperty(se, GetType(Boolean), False))
				End Select
			Next de

		End Sub
#End Region ' Initialize from a persistence stream

#End Region ' Restore the settings from a previously persisted location

#Region "Create ObjectStreamer"
		''' <summary>
		''' Creates an ObjectStreamer containing the persisted data.
		''' </summary>
		Private Function CreateObjectStreamer() As Infragistics.Shared.Serialization.ObjectStreamer

			' The key names written below must match the Case labels in InitializeFrom, and the
			' assembly name given here must pass its substring check.
			Dim os As ObjectStreamer = New ObjectStreamer("Infragistics.Win.UltraWinTabbedMdi", 25)
			' Each value is added only when it differs from its default. This works only because
			' InitializeFrom resets the component before reading.
			Dim d As IDictionary = os.Dictionary

			' Some serialization is dependent on other serialization. The sequence is important.
			'

			If Me.ShouldSerializeAllowHorizontalTabGroups() Then
				d.Add("AllowHorizontalTabGroups", Me.AllowHorizontalTabGroups)
			End If

			If Me.ShouldSerializeAllowVerticalTabGroups() Then
				d.Add("AllowVerticalTabGroups", Me.AllowVerticalTabGroups)
			End If

			If Me.ShouldSerializeAppearance() Then
				d.Add("Appearance", Me.appearanceHolder)
			End If

			If Me.ShouldSerializeSplitterAppearance() Then
				d.Add("SplitterAppearance", Me.splitterAppearanceHolder)
			End If

			If Me.ShouldSerializeAppearances() Then
				d.Add("Appearances", Me.Appearances)
			End If

			If Me.ShouldSerializeTabSettings() Then
				d.Add("TabSettings", Me.TabSettings)
			End If

			If Me.ShouldSerializeTabGroupSettings() Then
				d.Add("TabGroupSettings", Me.TabGroupSettings)
			End If

			If Me.ShouldSerializeTabGroups() Then
				d.Add("TabGroups", Me.TabGroups)
			End If

			If Me.ShouldSerializeShowToolTips() Then
				d.Add("ShowToolTips", Me.ShowToolTips)
			End If

			If Me.ShouldSerializeUseMnemonics() Then
				d.Add("UseMnemonics", Me.UseMnemonics)
			End If

			If Me.ShouldSerializeOrientation() Then
				d.Add("Orientation", Me.Orientation)
			End If

			If Me.ShouldSerializeSplitterBorderStyle() Then
				d.Add("SplitterBorderStyle", Me.SplitterBorderStyle)
			End If

			If Me.ShouldSerializeMaxTabGroups() Then
				d.Add("MaxTabGroups", Me.MaxTabGroups)
			End If

			If Me.ShouldSerializeSplitterWidth() Then
				d.Add("SplitterWidth", Me.SplitterWidth)
			End If

			If Me.ShouldSerializeImageSize() Then
				d.Add("ImageSize", Me.ImageSize)
			End If

			If Me.ShouldSerializeImageTransparentColor() Then
				d.Add("ImageTransparentColor", Me.ImageTransparentColor)
			End If

			' Properties without a ShouldSerialize method compare against the default inline. For
			' example, AlphaBlendMode is written only when it is not Optimized, and Enabled only
			' when it is False.
			If Me.AlphaBlendMode <> Infragistics.Win.AlphaBlendMode.Optimized Then
				d.Add("AlphaBlendMode", Me.AlphaBlendMode)
			End If

			If Not Me.Enabled Then
				d.Add("Enabled", Me.Enabled)
			End If

			If Me.FlatMode Then
				d.Add("FlatMode", Me.FlatMode)
			End If

			If Not Me.SupportThemes Then
				d.Add("SupportThemes", Me.SupportThemes)
			End If

			' HiddenTabs is written only when there are hidden tabs. An empty collection is left
			' out and comes back from the reset.
			If Me.HasHiddenTabs Then
				d.Add("HiddenTabs", Me.HiddenTabs)
			End If

			Dim activeTab As MdiTab = Me.ActiveTab

			' The active group index is saved only when the active tab sits in a group. With no
			' active tab the key is absent, and loading treats that as -1.
			If activeTab IsNot Nothing AndAlso activeTab.TabGroup IsNot Nothing Then
				d.Add("ActiveTabGroupIndex", Me.GetTabGroupIndex(Me.ActiveTab, Nothing))
			End If

			If Me.BorderStyle <> MdiClientBorderStyle.None Then
				d.Add("BorderStyle", Me.BorderStyle)
			End If

			If Not Me.BorderColor.IsEmpty Then
				d.Add("BorderColor", Me.BorderColor)
			End If

			If Me.ShouldSerializeViewStyle() Then
				d.Add("ViewStyle", Me.ViewStyle)
			End If

			If Me.ShouldSerializeAllowNestedTabGroups() Then
				d.Add("AllowNestedTabGroups", Me.AllowNestedTabGroups)
			End If

			If Me.ShouldSerializeMaximizedTabGroupDisplayStyle() Then
				d.Add("MaximizedTabGroupDisplayStyle", Me.MaximizedTabGroupDisplayStyle)
			End If

			If Me.ShouldSerializeIsActiveTabGroupMaximized() Then
				d.Add("IsActiveTabGroupMaximized", Me.IsActiveTabGroupMaximized)
			End If

			If Me.ShouldSerializeAllowMaximize() Then
				d.Add("AllowMaximize", Me.AllowMaximize)
			End If

			Return os

		End Function

#End Region ' Create ObjectStreamer

#Region "RestoreTabs"
		''' <summary>
		''' For each tab, a likely form is proposed from the persisted id and the RestoreTab event
		''' is raised so handlers can supply or change the form. The chosen form is then bound to
		''' the tab. _isRestoringTabs is set for the whole loop and cleared in the Finally block.
		''' </summary>
		Private Sub RestoreTabs(ByVal tabs As MdiTabsBaseCollection)
			Me._isRestoringTabs = True

			Try

				' The event args are told whether the collection is a plain MdiTabsCollection. The
				' hidden-tabs pass and the group pass can therefore be told apart.
				Dim autoRefToTabGroup As Boolean = TypeOf tabs Is MdiTabsCollection

				For Each tab As MdiTab In tabs
					Dim e As New RestoreTabEventArgs(tab, autoRefToTabGroup)

					If tab.PersistedInfo IsNot Nothing Then
						' The proposed form is filled in only for tabs that carry persisted info.
						' A handler may still set a form for tabs without it.
						e.Form = FindMatchingForm(tab)
					End If

					Me.InvokeEvent(TabbedMdiEventIds.RestoreTab, e)

					If e.Form IsNot Nothing Then

						' Make sure the form isn't already assigned to a tab.
						'
						Dim oldTab As MdiTab = GetTabFromForm(e.Form, False, False, False)

						' A form can back only one tab, so a tab that already holds the chosen
						' form loses it before the form is given to this tab.
						If oldTab IsNot Nothing Then
							oldTab.MdiChild = Nothing
						End If

						tab.MdiChild = e.Form
						Me.InitializeTabFormSettings(tab)
					End If

				Next tab
			Finally
				Me._isRestoringTabs = False
			End Try

		End Sub
#End Region ' RestoreTabs

#Region "FindMatchingForm"

		''' <summary>
		''' Returns the first child form that implements ICustomMdiTab, whose UniqueId equals the
		''' tab's persisted info and that has no tab yet. If two persisted tabs share an id and only
		''' one such form exists, the second tab gets Nothing.
		''' </summary>
		Private Function FindMatchingForm(ByVal tab As MdiTab) As Form
			If tab Is Nothing OrElse tab.PersistedInfo Is Nothing OrElse Me._mdiParent Is Nothing Then
				Return Nothing
			End If

			For Each form As Form In Me.MdiParent.MdiChildren
				Dim iTab As ICustomMdiTab = TryCast(form, ICustomMdiTab)

				' Object.Equals compares by value for boxed values and strings, so an id restored
				' from the stream can match the live form's id even though they are different
				' instances.
				If iTab IsNot Nothing AndAlso Object.Equals(iTab.UniqueId, tab.PersistedInfo) Then
					If Me.GetTabFromForm(form, False, False, False) Is Nothing Then
						Return form
					End If
				End If
			Next form

			Return Nothing
		End Function
#End Region ' FindMatchingForm

#End Region ' Serialization

#Region "Methods"

#Region "Private"

#Region "EnsureOnlyOneTabbedMdiManager"
		''' <summary>
		''' Throws when a different manager is already registered for the form. Design mode and a
		''' null form are let through without any check.
		''' </summary>
		Private Sub EnsureOnlyOneTabbedMdiManager(ByVal form As Form)
			If Me.DesignMode Then Return

			If form Is Nothing Then
				Return
			End If

			Dim tm As ITabbedMdiManager = MdiParentManager.GetTabbedMdiManager(form)

			If tm IsNot Nothing AndAlso tm IsNot Me Then
				Throw New InvalidOperationException(SR.GetString(Nothing, "LE_V2_Exception_42"))
			End If
		End Sub

#End Region ' EnsureOnlyOneTabbedMdiManager

#Region "Hooking/Unhooking methods"

		''' <summary>
		''' Unhooks the MdiParent from this manager.
		''' </summary>
		Private Sub UnhookMdiParent()
			' Each guard returns early, so calling this when not hooked or in design mode does
			' nothing. The steps reverse HookMdiParent: unregister, remove events, unsubclass,
			' then unhook the client and release the tabs.
			If Me.DesignMode Then
				Return
			End If

			If Me._mdiParent Is Nothing Then
				Return
			End If

			If Not Me.hookedMdiParent Then
				Return
			End If


			' Unregister the manager for the mdi parent.
			'
			MdiParentManager.UnregisterTabbedMdiManager(Me, Me._mdiParent)

			' Unhook events.
			'
			RemoveHandler Me._mdiParent.ControlAdded, AddressOf OnMdiParentFormControlAdded
			RemoveHandler Me._mdiParent.ControlRemoved, AddressOf OnMdiParentFormControlRemoved
			RemoveHandler Me._mdiParent.MdiChildActivate, AddressOf OnMdiParentMdiChildActivated
			' The HandleCreated handler is removed even if HookMdiParent never added it, because
			' the handle already existed. RemoveHandler on a handler that is not attached has no
			' effect.
			RemoveHandler Me._mdiParent.HandleCreated, AddressOf OnMdiParentHandleCreated

			Me.UnsubclassMdiParent()

			Me.hookedMdiParent = False

			' Unhook the MdiClient that's on the MdiParent.
			'
			Me.UnhookMdiClient(Me.mdiClient)

			' The tabs and forms are released last, after every event is detached, so no handler
			' runs against tabs that are being released.
			Me.ReleaseMdiTabsAndForms()
		End Sub

		''' <summary>
		''' Hooks up the MdiParent.
		''' </summary>
		Private Sub HookMdiParent()
			' The order matters. The single-manager check runs before the already-hooked check, so
			' a conflicting manager is reported on every call. Events are wired before the client
			' is hooked and tabs are created for children that already exist.
			If Me.DesignMode Then
				Return
			End If

			If Me._mdiParent Is Nothing Then
				Return
			End If

			' Don't do anything if we are initializing.
			If Me.IsInitializing Then
				Return
			End If

			' This throws before anything is registered or wired, so a rejected call leaves the
			' parent untouched.
			Me.EnsureOnlyOneTabbedMdiManager(Me._mdiParent)

			' Check to see if we have already hooked the MdiParent.
			If Me.hookedMdiParent Then
				Return
			End If

			' Register the manager for the mdi parent.
			'
			MdiParentManager.RegisterTabbedMdiManager(Me, Me._mdiParent)

			' Hook events.
			'
			AddHandler Me._mdiParent.ControlAdded, AddressOf OnMdiParentFormControlAdded
			AddHandler Me._mdiParent.ControlRemoved, AddressOf OnMdiParentFormControlRemoved
			AddHandler Me._mdiParent.MdiChildActivate, AddressOf OnMdiParentMdiChildActivated

			Me.hookedMdiParent = True
			' Subclassing needs a window handle. Without one it waits for HandleCreated, and
			' otherwise the parent is subclassed now.
			If Not Me._mdiParent.IsHandleCreated Then
				AddHandler Me._mdiParent.HandleCreated, AddressOf OnMdiParentHandleCreated
			Else
				Me.SubclassMdiParent(Me._mdiParent)
			End If

			' Now hook up the MdiClient.
			'
			Me.HookMdiClient(Nothing)

			' Now, convert the forms to tabs if necessary.
			'
			If Me.mdiClient IsNot Nothing Then
				' Tabs are created for the existing children only once an MdiClient was found,
				' because HookMdiClient can return without finding one.
				Me.CreateTabsForForms(Me.MdiParent.MdiChildren)
			End If
		End Sub

		''' <summary>
		''' Hooks up the MdiClient.
		''' </summary>
		Private Sub HookMdiClient(ByVal mdiClient As MdiClient)
			' Returns early in design mode, while initializing, when already hooked or without a
			' parent. Otherwise it uses the given client or the first MdiClient among the parent's
			' controls, wires its events and subclasses it once its handle exists.
			If Me.DesignMode OrElse Me.IsInitializing Then
				Return
			End If

			' Don't hook up the MdiClient twice.
			If Me.hookedMdiClient Then
				Return
			End If

			If Me._mdiParent Is Nothing Then
				Return
			End If

			' Find the MdiClient child control that's on the Mdi Parent Form.
			'
			If mdiClient Is Nothing Then
				Dim ctl As Control

				For Each ctl In Me._mdiParent.Controls
					If TypeOf ctl Is MdiClient Then
						mdiClient = TryCast(ctl, MdiClient)
						Exit For
					End If
				Next ctl
			End If

			If mdiClient Is Nothing Then
				Return
			End If

			' Set a member to this ctl.
			Me.mdiClient = mdiClient

			AddHandler mdiClient.ControlAdded, AddressOf OnMdiClientControlAdded
			AddHandler mdiClient.ControlRemoved, AddressOf OnMdiClientControlRemoved
			AddHandler mdiClient.Resize, AddressOf OnMdiClientResize
			AddHandler mdiClient.LocationChanged, AddressOf OnMdiClientLocationChanged
			AddHandler mdiClient.Layout, AddressOf OnMdiClientLayout

			' HandleCreated is wired only when no handle exists yet. When one exists, the client
			' is subclassed at once below.
			If Not mdiClient.IsHandleCreated Then
				AddHandler mdiClient.HandleCreated, AddressOf OnMdiClientHandleCreated
			End If

			' The hooked flag is set before subclassing, so a SecurityException inside
			' SubclassMdiClient does not leave the client half hooked with the flag unset.
			Me.hookedMdiClient = True

			If mdiClient.IsHandleCreated Then
				Me.SubclassMdiClient(mdiClient)
			End If
		End Sub

		''' <summary>
		''' When no client is passed it searches the parent's controls, which relies on _mdiParent
		''' being set, as UnhookMdiParent checks before calling. All handlers are removed, including
		''' HandleCreated, which may never have been added.
		''' </summary>
		Private Sub UnhookMdiClient(ByVal mdiClient As MdiClient)
			If mdiClient Is Nothing Then
				Dim ctl As Control

				For Each ctl In Me._mdiParent.Controls
					If TypeOf ctl Is MdiClient Then
						mdiClient = TryCast(ctl, MdiClient)
						Exit For
					End If
				Next ctl
			End If

			If mdiClient Is Nothing Then
				Return
			End If

			RemoveHandler mdiClient.HandleCreated, AddressOf OnMdiClientHandleCreated

			RemoveHandler mdiClient.ControlAdded, AddressOf OnMdiClientControlAdded
			RemoveHandler mdiClient.ControlRemoved, AddressOf OnMdiClientControlRemoved
			RemoveHandler mdiClient.Resize, AddressOf OnMdiClientResize
			RemoveHandler mdiClient.LocationChanged, AddressOf OnMdiClientLocationChanged
			RemoveHandler mdiClient.Layout, AddressOf OnMdiClientLayout

			Me.hookedMdiClient = False

			' The window is unsubclassed before the field is cleared, while the client reference
			' is still available.
			Me.UnsubclassMdiClient()

			Me.mdiClient = Nothing
		End Sub

#End Region ' Hooking/Unhooking methods

#Region "Subclassing MdiClient"
		''' <summary>
		''' Returns early if the client is already subclassed or has no handle yet. An existing
		''' subclasser is reused when its Activate call returns True, and otherwise a new one is
		''' attached to the handle.
		''' </summary>
		Private Sub SubclassMdiClient(ByVal mdiClient As MdiClient)
			If Me.IsMdiClientSubclassed Then
				Return
			End If

			If Not mdiClient.IsHandleCreated Then
				Return
			End If

			Try
				Dim securityPermission As New SecurityPermission(SecurityPermissionFlag.UnmanagedCode)
				' The unmanaged-code permission is asserted before the subclasser touches the
				' window handle. A denied permission surfaces as the SecurityException caught
				' below.
				securityPermission.Assert()

				If Me.mdiClientSubclasser IsNot Nothing AndAlso Me.mdiClientSubclasser.Activate(Me, mdiClient) Then
					Return
				End If

				Me.SubclassMdiClientUnsafe(mdiClient)
			Catch ex As System.Security.SecurityException
				' Set this flag so rather than trying to subclass upon every Mdi Child
				' activation after the failed subclassing attempt, only do so if the
				' user resets this property again.
				'
				Me.hasUnmanagedCodeRights = False
			End Try
		End Sub

		''' <summary>
		''' Attaches a new subclasser to the client's window handle and stores it in
		''' mdiClientSubclasser, where later SubclassMdiClient calls try to reuse it through
		''' Activate.
		''' </summary>
		Private Sub SubclassMdiClientUnsafe(ByVal mdiClient As MdiClient)
			Dim subclassClasser As New MdiClientSubclasser(Me)
			subclassClasser.AssignHandle(mdiClient.Handle)
			Me.mdiClientSubclasser = subclassClasser
		End Sub
#End Region ' Subclassing MdiClient

#End Region ' Private

#End Region ' Methods

	End Class
#End Region ' UltraTabbedMdiManager 
End Namespace
