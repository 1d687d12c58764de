#Region "Imports"

Imports Infragistics.Shared
Imports Infragistics.Win
Imports System.ComponentModel
Imports System.Runtime.Serialization

#End Region ' Imports

Namespace Infragistics.Win.UltraWinDock

#Region "PaneSettings"

	''' <summary>
	''' Property bag for pane behaviour and look. Every member starts at a "Default" value that
	''' means "inherit", and only members changed from that value are saved, either by binary
	''' serialization or by the designer. Per the warning above the serialization region, adding a
	''' member means updating the deserialization constructor, GetObjectData, ShouldSerialize,
	''' Reset, InitializeFrom and the holder handler hooks together.
	''' </summary>
	<Serializable(), TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
	Public Class PaneSettings
		Inherits SubObjectBase
		Implements ISerializable
		Implements IDeserializationCallback


		''' <summary>
		''' -1 means "not set, use the default". The setters accept -1 and anything larger, so 0 is
		''' a valid explicit padding. A padding left at -1 is not serialized and does not make
		''' ShouldSerialize return True.
		''' </summary>
		Friend Const PaddingDefault As Integer = -1
		''' <summary>
		''' Lowest value the padding setters accept. -1 passes and -2 throws
		''' ArgumentOutOfRangeException.
		''' </summary>
		Private Const PaddingMinimum As Integer = -1
		''' <summary>
		''' -1 means "not set, use the default tab width". Any width of -1 or above is accepted.
		''' </summary>
		Friend Const TabWidthDefault As Integer = -1
		''' <summary>
		''' Lowest value the TabWidth setter accepts. Passing -2 throws.
		''' </summary>
		Private Const TabWidthMinimum As Integer = -1

		'Extra AppearanceHolders
		Private selectedTabAppearanceHolder As AppearanceHolder
		''' <summary>
		''' Declared apart from the other holder fields but handled the same way. It stays Nothing
		''' until SelectedSlidingGroupAppearance is read or set, or until a
		''' "SelectedSlidingGroupAppearance" entry is loaded. HasSelectedSlidingGroupAppearance
		''' treats Nothing as holding no appearance.
		''' </summary>
		Private selectedSlidingGroupAppearanceHolder As AppearanceHolder

#Region "Memebers"

		''' <summary>
		''' Stays Nothing until InitControl assigns a manager, and is cleared again in OnDispose.
		''' While it is Nothing, the holder getters and setters leave each holder's Collection
		''' untouched.
		''' </summary>
		Private manager As UltraDockManager = Nothing

		' These members are for Holders
		Private appearanceHolderValue As AppearanceHolder = Nothing
		''' <summary>
		''' The holder fields stay Nothing until their property getter or setter first runs, or
		''' until the deserialization constructor loads a matching entry. The Has, ShouldSerialize
		''' and Reset members test for Nothing before touching a holder, so a holder that was never
		''' touched is neither saved nor reset.
		''' </summary>
		Private activeCaptionAppearanceHolder As AppearanceHolder = Nothing
		''' <summary>
		''' Holder behind ActivePaneAppearance. OnSubObjectPropChanged re-raises changes whose
		''' source is this holder's RootAppearance as PropertyIds.ActivePaneAppearance.
		''' </summary>
		Private activePaneAppearanceHolder As AppearanceHolder = Nothing
		''' <summary>
		''' Holder behind ActiveTabAppearance. It is saved under "ActiveTabAppearance" only when
		''' ShouldSerializeActiveTabAppearance returns True.
		''' </summary>
		Private activeTabAppearanceHolder As AppearanceHolder = Nothing

		' These members are for default-able properties
		Private allowPinValue As DefaultableBoolean = DefaultableBoolean.Default
		''' <summary>
		''' Each DefaultableBoolean field starts at DefaultableBoolean.Default. GetObjectData writes
		''' it, and ShouldSerialize counts it, only once it holds some other member of the enum.
		''' </summary>
		Private allowDraggingValue As DefaultableBoolean = DefaultableBoolean.Default
		''' <summary>
		''' The side-docking flags are independent of one another. Setting AllowDockLeft to False
		''' leaves the top, right and bottom flags at Default, and only the left flag produces an
		''' entry when saved.
		''' </summary>
		Private allowDockLeftValue As DefaultableBoolean = DefaultableBoolean.Default
		Private allowDockTopValue As DefaultableBoolean = DefaultableBoolean.Default
		Private allowDockRightValue As DefaultableBoolean = DefaultableBoolean.Default
		Private allowDockBottomValue As DefaultableBoolean = DefaultableBoolean.Default
		''' <summary>
		''' GetObjectData reads this through the AllowClose getter, which returns the field
		''' unchanged, so the saved value and the field agree.
		''' </summary>
		Private allowCloseValue As DefaultableBoolean = DefaultableBoolean.Default
		Private allowFloatingValue As DefaultableBoolean = DefaultableBoolean.Default
		Private allowMaximizeValue As DefaultableBoolean = DefaultableBoolean.Default
		Private allowMinimizeValue As DefaultableBoolean = DefaultableBoolean.Default
		Private allowResizeValue As DefaultableBoolean = DefaultableBoolean.Default
		''' <summary>
		''' Both border styles use UIElementBorderStyle.Default as their unset marker. Any other
		''' defined member of the enum is saved, and the setters refuse integers that name no
		''' member.
		''' </summary>
		Private borderStylePaneValue As UIElementBorderStyle = UIElementBorderStyle.Default
		Private borderStyleCaptionValue As UIElementBorderStyle = UIElementBorderStyle.Default
		''' <summary>
		''' The caption holders sit among the default-able fields but follow the same lazy holder
		''' rules as the holders declared above.
		''' </summary>
		Private captionAppearanceHolder As AppearanceHolder = Nothing
		Private hotTrackingCaptionAppearanceHolder As AppearanceHolder = Nothing
		Private hotTrackingTabAppearanceHolder As AppearanceHolder = Nothing
		''' <summary>
		''' ShowCaption is placed in the Appearance category rather than Behavior, but it is stored,
		''' validated and saved exactly like the Allow flags.
		''' </summary>
		Private showCaptionValue As DefaultableBoolean = DefaultableBoolean.Default

		' These members are for value-types
		Private paddingLeftValue As Integer = PaddingDefault
		''' <summary>
		''' All four paddings start at PaddingDefault. For example, PaddingRight = 4 is stored,
		''' raises PropertyIds.PaddingRight and is saved, while PaddingRight = -1 returns it to the
		''' unsaved state.
		''' </summary>
		Private paddingRightValue As Integer = PaddingDefault
		Private paddingTopValue As Integer = PaddingDefault
		Private paddingBottomValue As Integer = PaddingDefault

		''' <summary>
		''' The pane and tab holders, like the others, are bound to the manager's Appearances
		''' collection only when their property is read or set while a manager is attached.
		''' </summary>
		Private paneAppearanceHolder As AppearanceHolder = Nothing
		Private tabAppearanceHolder As AppearanceHolder = Nothing

		''' <summary>
		''' Starts at TabWidthDefault. A loaded "TabWidth" entry is assigned straight to this field,
		''' not through the TabWidth setter.
		''' </summary>
		Private tabWidthValue As Integer = TabWidthDefault
		''' <summary>
		''' The sliding-group holders are created, hooked, saved and reset in the same way as the
		''' pane and tab holders. Only their PropertyIds and serialization keys differ.
		''' </summary>
		Private activeSlidingGroupAppearanceHolder As AppearanceHolder = Nothing

		Private hotTrackingSlidingGroupAppearanceHolder As AppearanceHolder = Nothing
		''' <summary>
		''' Holder behind SlidingGroupAppearance. OnSubObjectPropChanged tests it after the
		''' hot-tracking sliding-group holder and before the selected holders.
		''' </summary>
		Private slidingGroupAppearanceHolder As AppearanceHolder = Nothing

		' These members are for enums
		Private doubleClickActionValue As PaneDoubleClickAction = PaneDoubleClickAction.Default

		''' <summary>
		''' GetObjectData and InitializeFrom read this field directly instead of going through
		''' CanDisplayAsMdiChild. The getter returns the field unchanged, so both paths see the same
		''' value.
		''' </summary>
		Private canDisplayAsMdiChildValue As DefaultableBoolean = DefaultableBoolean.Default


		''' <summary>
		''' Declared last among the fields and written last among the enum entries in GetObjectData,
		''' just before the subclass hook runs.
		''' </summary>
		Private allowDockAsTabValue As DefaultableBoolean = DefaultableBoolean.Default

#End Region 'Memebers

#Region "Constructors"

		''' <summary>
		''' Leaves every field at its initializer: no holders are allocated, there is no manager,
		''' and every enum and integer sits at its Default marker. ShouldSerialize on a fresh object
		''' therefore depends only on ShouldSerializeTag.
		''' </summary>
		Public Sub New()
		End Sub

		''' <summary>
		''' Deserialization constructor. Every member is first put back to its default. Only the
		''' entries present in the SerializationInfo then override those defaults, so missing keys
		''' leave defaults in place and unknown keys are ignored. Change handlers are not hooked
		''' here; that happens in IDeserializationCallback_OnDeserialization once the whole object
		''' graph is complete.
		''' </summary>
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

			' this members for Holders
			Me.manager = Nothing
			' The holders start as Nothing here and are recreated only by matching entries below.
			' A holder with no entry stays Nothing, so its Has property reads False after loading.
			Me.appearanceHolderValue = Nothing
			Me.activeCaptionAppearanceHolder = Nothing
			Me.activePaneAppearanceHolder = Nothing
			Me.activeTabAppearanceHolder = Nothing

			' this members for default-able properties
			Me.allowPinValue = DefaultableBoolean.Default
			Me.allowDraggingValue = DefaultableBoolean.Default
			Me.allowDockLeftValue = DefaultableBoolean.Default
			Me.allowDockTopValue = DefaultableBoolean.Default
			Me.allowDockRightValue = DefaultableBoolean.Default
			Me.allowDockBottomValue = DefaultableBoolean.Default
			Me.allowCloseValue = DefaultableBoolean.Default
			Me.allowFloatingValue = DefaultableBoolean.Default
			Me.allowMaximizeValue = DefaultableBoolean.Default
			Me.allowMinimizeValue = DefaultableBoolean.Default
			Me.allowResizeValue = DefaultableBoolean.Default
			Me.borderStylePaneValue = UIElementBorderStyle.Default
			' The border styles are set to Default before any entry is read. A stream without a
			' border entry therefore yields Default for that style.
			Me.borderStyleCaptionValue = UIElementBorderStyle.Default
			Me.captionAppearanceHolder = Nothing
			Me.hotTrackingCaptionAppearanceHolder = Nothing
			Me.hotTrackingTabAppearanceHolder = Nothing
			Me.showCaptionValue = DefaultableBoolean.Default

			' this members for value-types
			Me.paddingLeftValue = PaddingDefault
			Me.paddingRightValue = PaddingDefault
			Me.paddingTopValue = PaddingDefault
			Me.paddingBottomValue = PaddingDefault

			Me.paneAppearanceHolder = Nothing
			Me.tabAppearanceHolder = Nothing

			Me.tabWidthValue = TabWidthDefault
			Me.activeSlidingGroupAppearanceHolder = Nothing

			Me.hotTrackingSlidingGroupAppearanceHolder = Nothing
			Me.slidingGroupAppearanceHolder = Nothing

			' this members for enums
			Me.doubleClickActionValue = PaneDoubleClickAction.Default
			Me.canDisplayAsMdiChildValue = DefaultableBoolean.Default
			Me.allowDockAsTabValue = DefaultableBoolean.Default


			' Holds the current name and value pair. Only its Name is inspected in this
			' constructor; the entry itself is passed on unchanged to the shared Utils helper or
			' to DeserializeTag.
			Dim entry As SerializationEntry
			' Entries are matched by name, not by position, so the order they were written in does
			' not matter. If a name appears twice, the later entry wins because it is assigned
			' last.
			Dim enumerator As SerializationInfoEnumerator = info.GetEnumerator()

			' Visits each entry in the SerializationInfo once. An info with no entries skips the
			' loop entirely and keeps all the defaults set above.
			While enumerator.MoveNext
				entry = enumerator.Current

				' There is no Case Else, so an entry with an unrecognised name is skipped here.
				' That includes anything a subclass adds through its GetObjectData hook.
				Select Case entry.Name

					' Holders
					Case "Appearance"
						' Each holder case passes the entry, the expected type and the field's
						' current value, which is still Nothing at this point, to
						' DeserializeProperty. The result is cast back to AppearanceHolder. The
						' new holder is not hooked to SubObjectPropChanged until the
						' deserialization callback runs.
						Me.appearanceHolderValue = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.appearanceHolderValue), AppearanceHolder)
					Case "ActiveCaptionAppearance"
						Me.activeCaptionAppearanceHolder = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.activeCaptionAppearanceHolder), AppearanceHolder)
					Case "ActivePaneAppearance"
						Me.activePaneAppearanceHolder = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.activePaneAppearanceHolder), AppearanceHolder)
					Case "ActiveTabAppearance"
						Me.activeTabAppearanceHolder = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.activeTabAppearanceHolder), AppearanceHolder)

						' Objects
					Case "CaptionAppearance"
						' Same routine as the Appearance case. The field it fills is the one
						' CaptionAppearance, HasCaptionAppearance and ResetCaptionAppearance later
						' work with.
						Me.captionAppearanceHolder = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.captionAppearanceHolder), AppearanceHolder)
					Case "HotTrackingCaptionAppearance"
						Me.hotTrackingCaptionAppearanceHolder = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.hotTrackingCaptionAppearanceHolder), AppearanceHolder)
					Case "HotTrackingTabAppearance"
						Me.hotTrackingTabAppearanceHolder = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.hotTrackingTabAppearanceHolder), AppearanceHolder)
					Case "PaneAppearance"
						Me.paneAppearanceHolder = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.paneAppearanceHolder), AppearanceHolder)
					Case "TabAppearance"
						Me.tabAppearanceHolder = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.tabAppearanceHolder), AppearanceHolder)
					' The Tag entry is read by the base class, under the key name the base class
					' defines.
					Case SubObjectBase.TagSerializationName
						' DeserializeTag belongs to the base class. This constructor only routes
						' the entry whose name equals TagSerializationName to it, so the Tag
						' round-trips without a field of its own in this class.
						Me.DeserializeTag(entry)

						' Enumerations
					Case "AllowClose"
						' The enum cases use the same helper with the enum type. A saved
						' AllowClose of True is assigned straight to the field, without going
						' through the property setter and its IsDefined check.
						Me.allowCloseValue = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me.allowCloseValue), DefaultableBoolean)
					' Bottom docking is stored as "AllowDockBottom", unlike the other three sides,
					' which use "AllowDocking...". Keep this key paired with GetObjectData.
					Case "AllowDockBottom"
						Me.allowDockBottomValue = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me.allowDockBottomValue), DefaultableBoolean)
					' The stored keys for the side-docking flags are "AllowDockingLeft",
					' "AllowDockingRight" and "AllowDockingTop", not the property names. They must
					' stay identical to the keys GetObjectData writes. Renaming them on either
					' side alone makes saved settings silently fall back to Default.
					Case "AllowDockingLeft"
						Me.allowDockLeftValue = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me.allowDockLeftValue), DefaultableBoolean)
					Case "AllowDockingRight"
						Me.allowDockRightValue = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me.allowDockRightValue), DefaultableBoolean)
					Case "AllowDockingTop"
						Me.allowDockTopValue = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me.allowDockTopValue), DefaultableBoolean)
					Case "AllowMinimize"
						Me.allowMinimizeValue = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me.allowMinimizeValue), DefaultableBoolean)
					Case "AllowMaximize"
						Me.allowMaximizeValue = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me.allowMaximizeValue), DefaultableBoolean)
					Case "AllowPin"
						Me.allowPinValue = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me.allowPinValue), DefaultableBoolean)
					Case "AllowDragging"
						Me.allowDraggingValue = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me.allowDraggingValue), DefaultableBoolean)
					Case "AllowFloating"
						Me.allowFloatingValue = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me.allowFloatingValue), DefaultableBoolean)
					Case "AllowResize"
						Me.allowResizeValue = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me.allowResizeValue), DefaultableBoolean)
					Case "ShowCaption"
						Me.showCaptionValue = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me.showCaptionValue), DefaultableBoolean)
					Case "BorderStyleCaption"
						Me.borderStyleCaptionValue = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(UIElementBorderStyle), Me.borderStyleCaptionValue), UIElementBorderStyle)
					Case "BorderStylePane"
						Me.borderStylePaneValue = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(UIElementBorderStyle), Me.borderStylePaneValue), UIElementBorderStyle)

						' Value-types
					Case "PaddingBottom"
						' The padding and tab width entries are cast to Int32 and assigned to
						' their fields directly. The range check in the property setters is not
						' applied on this path.
						Me.paddingBottomValue = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(System.Int32), Me.paddingBottomValue), Int32)
					Case "PaddingLeft"
						Me.paddingLeftValue = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(System.Int32), Me.paddingLeftValue), Int32)
					Case "PaddingRight"
						Me.paddingRightValue = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(System.Int32), Me.paddingRightValue), Int32)
					Case "PaddingTop"
						Me.paddingTopValue = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(System.Int32), Me.paddingTopValue), Int32)
					Case "TabWidth"
						Me.tabWidthValue = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(System.Int32), Me.tabWidthValue), Int32)

						' Holders
					Case "ActiveSlidingGroupAppearance"
						' Loaded like the other holders. It becomes reachable through
						' ActiveSlidingGroupAppearance and is hooked by the deserialization
						' callback once the graph is complete.
						Me.activeSlidingGroupAppearanceHolder = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.activeSlidingGroupAppearanceHolder), AppearanceHolder)
					Case "HotTrackingSlidingGroupAppearance"
						Me.hotTrackingSlidingGroupAppearanceHolder = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.hotTrackingSlidingGroupAppearanceHolder), AppearanceHolder)
					Case "SlidingGroupAppearance"
						Me.slidingGroupAppearanceHolder = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.slidingGroupAppearanceHolder), AppearanceHolder)

						' Enumeration
					Case "DoubleClickAction"
						' Restored like the DefaultableBoolean flags, but with the
						' PaneDoubleClickAction type passed to the helper.
						Me.doubleClickActionValue = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(PaneDoubleClickAction), Me.doubleClickActionValue), PaneDoubleClickAction)

					Case "CanDisplayAsMdiChild"
						Me.canDisplayAsMdiChildValue = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me.canDisplayAsMdiChildValue), DefaultableBoolean)
					Case "SelectedSlidingGroupAppearance"
						' The selected holders are read under their own keys and, like every
						' holder here, remain unhooked until
						' IDeserializationCallback_OnDeserialization runs.
						Me.selectedSlidingGroupAppearanceHolder = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.selectedSlidingGroupAppearanceHolder), AppearanceHolder)
					Case "SelectedTabAppearance"
						Me.selectedTabAppearanceHolder = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.selectedTabAppearanceHolder), AppearanceHolder)
					Case "AllowDockAsTab"
						Me.allowDockAsTabValue = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me.allowDockAsTabValue), DefaultableBoolean)
				End Select
			End While
		End Sub

#End Region 'Constructors


		' WARNING: if new members are added to this property bag make sure to
		' update the following methods:
		'      (1) ShouldSerialize() 
		'      (2) Reset()
#Region "Serialization"

		''' <summary>
		''' Writes only members that differ from their defaults, so a default value produces no
		''' entry. The deserialization constructor then restores it from its own reset. Every key
		''' here must match a Case in that constructor, or the value is lost on load.
		''' </summary>
		Private Sub ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData


			' Holders
			If Me.ShouldSerializeAppearance Then
				' A holder entry passes the holder object itself, not its AppearanceBase, to
				' SerializeProperty. The deserialization constructor reads it back as an
				' AppearanceHolder under the same key.
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Appearance", Me.appearanceHolderValue)
			End If

			If Me.ShouldSerializeActiveCaptionAppearance Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ActiveCaptionAppearance", Me.activeCaptionAppearanceHolder)
			End If

			If Me.ShouldSerializeActivePaneAppearance Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ActivePaneAppearance", Me.activePaneAppearanceHolder)
			End If

			If Me.ShouldSerializeActiveTabAppearance Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ActiveTabAppearance", Me.activeTabAppearanceHolder)
			End If

			' Objects
			If Me.ShouldSerializeCaptionAppearance Then
				' Guarded by ShouldSerializeCaptionAppearance, the same test ShouldSerialize uses.
				' A caption holder that exists but holds no appearance produces no entry.
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "CaptionAppearance", Me.captionAppearanceHolder)
			End If

			If Me.ShouldSerializeHotTrackingCaptionAppearance Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "HotTrackingCaptionAppearance", Me.hotTrackingCaptionAppearanceHolder)
			End If

			If Me.ShouldSerializeHotTrackingTabAppearance Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "HotTrackingTabAppearance", Me.hotTrackingTabAppearanceHolder)
			End If

			If Me.ShouldSerializePaneAppearance Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "PaneAppearance", Me.paneAppearanceHolder)
			End If

			If Me.ShouldSerializeTabAppearance Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "TabAppearance", Me.tabAppearanceHolder)
			End If

			' Called without a check, because the base class decides whether there is a Tag worth
			' writing.
			Me.SerializeTag(info)

			' Enumerations
			If Me.AllowClose <> DefaultableBoolean.Default Then
				' The enum and integer members are compared through their getters, each of which
				' returns its field unchanged, against the same Default markers ShouldSerialize
				' checks. The set of entries written therefore matches what ShouldSerialize
				' counts.
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "AllowClose", Me.AllowClose)
			End If

			If Me.AllowDockBottom <> DefaultableBoolean.Default Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "AllowDockBottom", Me.AllowDockBottom)
			End If

			If Me.AllowDockLeft <> DefaultableBoolean.Default Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "AllowDockingLeft", Me.AllowDockLeft)
			End If

			If Me.AllowDockRight <> DefaultableBoolean.Default Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "AllowDockingRight", Me.AllowDockRight)
			End If

			If Me.AllowDockTop <> DefaultableBoolean.Default Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "AllowDockingTop", Me.AllowDockTop)
			End If

			If Me.AllowMinimize <> DefaultableBoolean.Default Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "AllowMinimize", Me.AllowMinimize)
			End If

			If Me.AllowMaximize <> DefaultableBoolean.Default Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "AllowMaximize", Me.AllowMaximize)
			End If

			If Me.AllowPin <> DefaultableBoolean.Default Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "AllowPin", Me.AllowPin)
			End If

			If Me.AllowDragging <> DefaultableBoolean.Default Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "AllowDragging", Me.AllowDragging)
			End If

			If Me.AllowFloating <> DefaultableBoolean.Default Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "AllowFloating", Me.AllowFloating)
			End If

			If Me.AllowResize <> DefaultableBoolean.Default Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "AllowResize", Me.AllowResize)
			End If

			If Me.ShowCaption <> DefaultableBoolean.Default Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ShowCaption", Me.ShowCaption)
			End If

			If Me.BorderStyleCaption <> UIElementBorderStyle.Default Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "BorderStyleCaption", Me.BorderStyleCaption)
			End If

			If Me.BorderStylePane <> UIElementBorderStyle.Default Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "BorderStylePane", Me.BorderStylePane)
			End If

			' Value-types
			If Me.PaddingBottom <> PaneSettings.PaddingDefault Then
				' Example: PaddingBottom = 0 differs from PaddingDefault, so "PaddingBottom" is
				' written with 0 and loading restores 0. With PaddingBottom at -1 nothing is
				' written, and loading keeps the constructor's -1.
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "PaddingBottom", Me.PaddingBottom)
			End If

			If Me.PaddingLeft <> PaneSettings.PaddingDefault Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "PaddingLeft", Me.PaddingLeft)
			End If

			If Me.PaddingRight <> PaneSettings.PaddingDefault Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "PaddingRight", Me.PaddingRight)
			End If

			If Me.PaddingTop <> PaneSettings.PaddingDefault Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "PaddingTop", Me.PaddingTop)
			End If

			If Me.TabWidth <> PaneSettings.TabWidthDefault Then
				' Example: TabWidth = 80 writes a "TabWidth" entry of 80. TabWidth = -1 writes
				' nothing.
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "TabWidth", Me.TabWidth)
			End If


			' Holders
			If Me.ShouldSerializeActiveSlidingGroupAppearance Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ActiveSlidingGroupAppearance", Me.activeSlidingGroupAppearanceHolder)
			End If

			If Me.ShouldSerializeHotTrackingSlidingGroupAppearance Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "HotTrackingSlidingGroupAppearance", Me.hotTrackingSlidingGroupAppearanceHolder)
			End If

			If Me.ShouldSerializeSlidingGroupAppearance Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "SlidingGroupAppearance", Me.slidingGroupAppearanceHolder)
			End If

			' Enumeration
			If Me.DoubleClickAction <> PaneDoubleClickAction.Default Then
				' Written only for a defined PaneDoubleClickAction other than Default. The setter
				' has already refused undefined values.
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "DoubleClickAction", Me.DoubleClickAction)
			End If

			If Me.CanDisplayAsMdiChild <> DefaultableBoolean.Default Then
				' Writes the field instead of the property. Both hold the same value, since the
				' getter returns the field unchanged.
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "CanDisplayAsMdiChild", Me.canDisplayAsMdiChildValue)
			End If

			If Me.ShouldSerializeSelectedSlidingGroupAppearance Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "SelectedSlidingGroupAppearance", Me.selectedSlidingGroupAppearanceHolder)
			End If

			If Me.ShouldSerializeSelectedTabAppearance Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "SelectedTabAppearance", Me.selectedTabAppearanceHolder)
			End If

			' Enumerations
			If Me.AllowDockAsTab <> DefaultableBoolean.Default Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "AllowDockAsTab", Me.AllowDockAsTab)
			End If

			' Subclasses add their own entries through this overridable hook. It runs after all of
			' this class's entries are written, so a subclass must not reuse any of the key names
			' above.
			Me.GetObjectData(info, context)
		End Sub

		''' <summary>
		''' The copy starts with no manager, because New() leaves it Nothing and InitializeFrom does
		''' not copy it. Call InitControl before relying on shared appearances.
		''' </summary>
		Public Function Clone() As Object
			' New() gives an empty object with no manager and no holders. InitializeFrom then
			' resets it and copies each holder's content and each simple value from Me.
			Dim newPaneSettings As New PaneSettings
			newPaneSettings.InitializeFrom(Me)
			Return newPaneSettings
		End Function

#End Region 'Serialization

#Region "Properties"

#Region "Holders"

		' AppearanceBase
		<LocalizedDescription("LD_PaneSettings_P_Appearance"), _
		LocalizedCategory("LC_Appearance"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property Appearance() As AppearanceBase
			Get
				' The holder is created on first read and hooked to SubObjectPropChanged at that
				' moment. This means a plain read allocates a holder, but HasAppearance still
				' reports only whether the holder actually holds an appearance.
				If Me.appearanceHolderValue Is Nothing Then
					' Creating the holder here means that later Has, ShouldSerialize and Reset
					' calls get past the Nothing test and consult the holder's own HasAppearance.
					Me.appearanceHolderValue = New AppearanceHolder
					' Hooks the base class's SubObjectPropChangeHandler. Changes the holder raises
					' reach this object through it, and OnSubObjectPropChanged matches them to
					' PropertyIds.Appearance.
					AddHandler Me.appearanceHolderValue.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				' Re-pointed to the manager's collection on every read, so a holder created before
				' InitControl picks up the manager on its next access.
				If Not Me.manager Is Nothing Then
					' Example: a holder created while manager is Nothing gets no Collection. After
					' InitControl(m), the next read of Appearance sets its Collection to
					' m.Appearances.
					Me.appearanceHolderValue.Collection = Me.manager.Appearances
				End If

				Return Me.appearanceHolderValue.Appearance
			End Get
			Set(ByVal value As AppearanceBase)
				' Only allocate the holder if different from current value.
				If Me.appearanceHolderValue Is Nothing OrElse _
				   Not Me.appearanceHolderValue.HasAppearance OrElse _
				   Not value Is Me.appearanceHolderValue.Appearance Then
					' Same lazy creation as the getter, so a set on a fresh object also hooks the
					' change handler.
					If Me.appearanceHolderValue Is Nothing Then
						Me.appearanceHolderValue = New AppearanceHolder
						AddHandler Me.appearanceHolderValue.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					If Not Me.manager Is Nothing Then
						' The collection is set before the appearance is assigned, so the holder
						' already refers to the manager's Appearances when it receives value.
						Me.appearanceHolderValue.Collection = Me.manager.Appearances
					End If

					' Notification is raised only when the check above let the set through.
					' Assigning the appearance the holder already has does nothing.
					Me.appearanceHolderValue.Appearance = value
					' Raised after the holder has been updated, so a listener that reads
					' Appearance in response sees the new value.
					Me.NotifyPropChange(PropertyIds.Appearance)
				End If
			End Set
		End Property

		''' <summary>
		''' Hidden from the designer and the property grid. It is a query used by
		''' ShouldSerializeAppearance, ResetAppearance, InitializeFrom and OnSubObjectPropChanged,
		''' not a setting of its own.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		Browsable(False)> _
		Public ReadOnly Property HasAppearance() As Boolean
			Get
				' False both when the holder was never created and when it exists but holds no
				' appearance.
				Return Not Me.appearanceHolderValue Is Nothing AndAlso Me.appearanceHolderValue.HasAppearance
			End Get
		End Property

		''' <summary>
		''' ShouldSerializeAppearance and ResetAppearance follow the component-model naming
		''' convention the designer uses for Appearance. GetObjectData and ShouldSerialize call this
		''' method as well.
		''' </summary>
		Protected Function ShouldSerializeAppearance() As Boolean
			' Both conditions must hold. The holder's own ShouldSerialize is reached only when it
			' holds an appearance.
			Return Me.HasAppearance AndAlso Me.appearanceHolderValue.ShouldSerialize()
		End Function

		''' <summary>
		''' Unlike the getter, this never creates a holder. Resetting an Appearance that was never
		''' touched leaves the field Nothing.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetAppearance()
			' Nothing to clear when no appearance is held, so no notification is raised in that
			' case.
			If Me.HasAppearance Then
				' The holder is kept, not released. Only its content is cleared, and its
				' SubObjectPropChanged hook stays in place.
				Me.appearanceHolderValue.Reset()
				Me.NotifyPropChange(PropertyIds.Appearance)
			End If
		End Sub

		' AppearanceBase
		<LocalizedDescription("LD_PaneSettings_P_ActiveCaptionAppearance"), _
		LocalizedCategory("LC_Appearance"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property ActiveCaptionAppearance() As AppearanceBase
			Get
				' Same lazy-holder pattern as Appearance. Changes are reported as
				' PropertyIds.ActiveCaptionAppearance and saved under "ActiveCaptionAppearance".
				If Me.activeCaptionAppearanceHolder Is Nothing Then
					Me.activeCaptionAppearanceHolder = New AppearanceHolder
					AddHandler Me.activeCaptionAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If Not Me.manager Is Nothing Then
					Me.activeCaptionAppearanceHolder.Collection = Me.manager.Appearances
				End If

				Return Me.activeCaptionAppearanceHolder.Appearance
			End Get
			Set(ByVal value As AppearanceBase)
				' Only allocate the holder if different from current value.
				If Me.activeCaptionAppearanceHolder Is Nothing OrElse _
				   Not Me.activeCaptionAppearanceHolder.HasAppearance OrElse _
				   Not value Is Me.activeCaptionAppearanceHolder.Appearance Then
					' Worked cases for the check above. If the holder is Nothing, any value
					' passes. If the holder holds no appearance, even Nothing passes and raises
					' ActiveCaptionAppearance. If it holds A, assigning A again is skipped, while
					' assigning B goes through.
					If Me.activeCaptionAppearanceHolder Is Nothing Then
						Me.activeCaptionAppearanceHolder = New AppearanceHolder
						AddHandler Me.activeCaptionAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					If Not Me.manager Is Nothing Then
						Me.activeCaptionAppearanceHolder.Collection = Me.manager.Appearances
					End If

					Me.activeCaptionAppearanceHolder.Appearance = value
					Me.NotifyPropChange(PropertyIds.ActiveCaptionAppearance)
				End If
			End Set
		End Property

		''' <summary>
		''' HasActiveCaptionAppearance guards every direct use of activeCaptionAppearanceHolder in
		''' ShouldSerialize, Reset, InitializeFrom and OnSubObjectPropChanged.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		Browsable(False)> _
		Public ReadOnly Property HasActiveCaptionAppearance() As Boolean
			Get
				Return Not Me.activeCaptionAppearanceHolder Is Nothing AndAlso Me.activeCaptionAppearanceHolder.HasAppearance
			End Get
		End Property

		''' <summary>
		''' Consulted by both ShouldSerialize and GetObjectData, so the active caption appearance is
		''' either saved in both paths or in neither.
		''' </summary>
		Protected Function ShouldSerializeActiveCaptionAppearance() As Boolean
			Return Me.HasActiveCaptionAppearance AndAlso Me.activeCaptionAppearanceHolder.ShouldSerialize()
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetActiveCaptionAppearance()
			' Called from Reset. When the holder is Nothing, or holds no appearance, this does
			' nothing and raises no notification.
			If Me.HasActiveCaptionAppearance Then
				Me.activeCaptionAppearanceHolder.Reset()
				Me.NotifyPropChange(PropertyIds.ActiveCaptionAppearance)
			End If
		End Sub

		' AppearanceBase
		<LocalizedDescription("LD_PaneSettings_P_ActivePaneAppearance"), _
		LocalizedCategory("LC_Appearance"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property ActivePaneAppearance() As AppearanceBase
			Get
				' Same lazy-holder pattern as Appearance. Changes are reported as
				' PropertyIds.ActivePaneAppearance and saved under "ActivePaneAppearance".
				If Me.activePaneAppearanceHolder Is Nothing Then
					Me.activePaneAppearanceHolder = New AppearanceHolder
					AddHandler Me.activePaneAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If Not Me.manager Is Nothing Then
					Me.activePaneAppearanceHolder.Collection = Me.manager.Appearances
				End If

				Return Me.activePaneAppearanceHolder.Appearance
			End Get
			Set(ByVal value As AppearanceBase)
				' Only allocate the holder if different from current value.
				If Me.activePaneAppearanceHolder Is Nothing OrElse _
				   Not Me.activePaneAppearanceHolder.HasAppearance OrElse _
				   Not value Is Me.activePaneAppearanceHolder.Appearance Then
					' Same setter pattern as Appearance. The holder is created only when the check
					' above lets the assignment through.
					If Me.activePaneAppearanceHolder Is Nothing Then
						Me.activePaneAppearanceHolder = New AppearanceHolder
						AddHandler Me.activePaneAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					If Not Me.manager Is Nothing Then
						Me.activePaneAppearanceHolder.Collection = Me.manager.Appearances
					End If

					Me.activePaneAppearanceHolder.Appearance = value
					Me.NotifyPropChange(PropertyIds.ActivePaneAppearance)
				End If
			End Set
		End Property

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		Browsable(False)> _
		Public ReadOnly Property HasActivePaneAppearance() As Boolean
			Get
				' Short-circuits on Nothing, so reading this before ActivePaneAppearance has ever
				' been touched is valid and returns False.
				Return Not Me.activePaneAppearanceHolder Is Nothing AndAlso Me.activePaneAppearanceHolder.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializeActivePaneAppearance() As Boolean
			' GetObjectData writes "ActivePaneAppearance" only when this returns True.
			Return Me.HasActivePaneAppearance AndAlso Me.activePaneAppearanceHolder.ShouldSerialize()
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetActivePaneAppearance()
			If Me.HasActivePaneAppearance Then
				' Clears the holder's content but keeps the instance, so a later read of
				' ActivePaneAppearance reuses the same holder and the same hook.
				Me.activePaneAppearanceHolder.Reset()
				Me.NotifyPropChange(PropertyIds.ActivePaneAppearance)
			End If
		End Sub

		' AppearanceBase
		<LocalizedDescription("LD_PaneSettings_P_ActiveTabAppearance"), _
		LocalizedCategory("LC_Appearance"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property ActiveTabAppearance() As AppearanceBase
			Get
				' Same lazy-holder pattern as Appearance. Changes are reported as
				' PropertyIds.ActiveTabAppearance and saved under "ActiveTabAppearance".
				If Me.activeTabAppearanceHolder Is Nothing Then
					Me.activeTabAppearanceHolder = New AppearanceHolder
					AddHandler Me.activeTabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If Not Me.manager Is Nothing Then
					Me.activeTabAppearanceHolder.Collection = Me.manager.Appearances
				End If

				Return Me.activeTabAppearanceHolder.Appearance
			End Get
			Set(ByVal value As AppearanceBase)
				' Only allocate the holder if different from current value.
				If Me.activeTabAppearanceHolder Is Nothing OrElse _
				   Not Me.activeTabAppearanceHolder.HasAppearance OrElse _
				   Not value Is Me.activeTabAppearanceHolder.Appearance Then
					If Me.activeTabAppearanceHolder Is Nothing Then
						Me.activeTabAppearanceHolder = New AppearanceHolder
						AddHandler Me.activeTabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					' The holder is re-pointed to the manager's Appearances on every set as well
					' as every read, so it follows whichever manager is attached at that moment.
					If Not Me.manager Is Nothing Then
						Me.activeTabAppearanceHolder.Collection = Me.manager.Appearances
					End If

					Me.activeTabAppearanceHolder.Appearance = value
					Me.NotifyPropChange(PropertyIds.ActiveTabAppearance)
				End If
			End Set
		End Property

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		Browsable(False)> _
		Public ReadOnly Property HasActiveTabAppearance() As Boolean
			Get
				' False both for a holder that was never created and for one whose appearance has
				' been cleared by ResetActiveTabAppearance.
				Return Not Me.activeTabAppearanceHolder Is Nothing AndAlso Me.activeTabAppearanceHolder.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializeActiveTabAppearance() As Boolean
			Return Me.HasActiveTabAppearance AndAlso Me.activeTabAppearanceHolder.ShouldSerialize()
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetActiveTabAppearance()
			' Raises PropertyIds.ActiveTabAppearance only if there was an appearance to clear.
			If Me.HasActiveTabAppearance Then
				Me.activeTabAppearanceHolder.Reset()
				Me.NotifyPropChange(PropertyIds.ActiveTabAppearance)
			End If
		End Sub

		' AppearanceBase
		<LocalizedDescription("LD_PaneSettings_P_CaptionAppearance"), _
		LocalizedCategory("LC_Appearance"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property CaptionAppearance() As AppearanceBase
			Get
				' Same lazy-holder pattern as Appearance. Changes are reported as
				' PropertyIds.CaptionAppearance and saved under "CaptionAppearance".
				If Me.captionAppearanceHolder Is Nothing Then
					Me.captionAppearanceHolder = New AppearanceHolder
					AddHandler Me.captionAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If Not Me.manager Is Nothing Then
					Me.captionAppearanceHolder.Collection = Me.manager.Appearances
				End If

				Return Me.captionAppearanceHolder.Appearance
			End Get
			Set(ByVal value As AppearanceBase)
				' Only allocate the holder if different from current value.
				If Me.captionAppearanceHolder Is Nothing OrElse _
				   Not Me.captionAppearanceHolder.HasAppearance OrElse _
				   Not value Is Me.captionAppearanceHolder.Appearance Then
					If Me.captionAppearanceHolder Is Nothing Then
						Me.captionAppearanceHolder = New AppearanceHolder
						AddHandler Me.captionAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					' When manager is Nothing the Collection is left as it was, so a caption
					' holder created before InitControl has no collection until a later read or
					' set.
					If Not Me.manager Is Nothing Then
						Me.captionAppearanceHolder.Collection = Me.manager.Appearances
					End If

					Me.captionAppearanceHolder.Appearance = value
					Me.NotifyPropChange(PropertyIds.CaptionAppearance)
				End If
			End Set
		End Property

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		Browsable(False)> _
		Public ReadOnly Property HasCaptionAppearance() As Boolean
			Get
				' Used by InitializeFrom on the source object to decide whether to copy its
				' caption holder at all.
				Return Not Me.captionAppearanceHolder Is Nothing AndAlso Me.captionAppearanceHolder.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializeCaptionAppearance() As Boolean
			' Requires both an appearance and the holder's own ShouldSerialize to return True
			' before "CaptionAppearance" is written.
			Return Me.HasCaptionAppearance AndAlso Me.captionAppearanceHolder.ShouldSerialize()
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetCaptionAppearance()
			If Me.HasCaptionAppearance Then
				Me.captionAppearanceHolder.Reset()
				' Notifies under PropertyIds.CaptionAppearance, the same id the setter and
				' OnSubObjectPropChanged use for this holder.
				Me.NotifyPropChange(PropertyIds.CaptionAppearance)
			End If
		End Sub

		' AppearanceBase
		<LocalizedDescription("LD_PaneSettings_P_HotTrackingCaptionAppearance"), _
		LocalizedCategory("LC_Appearance"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property HotTrackingCaptionAppearance() As AppearanceBase
			Get
				' Same lazy-holder pattern as Appearance. Changes are reported as
				' PropertyIds.HotTrackingCaptionAppearance and saved under
				' "HotTrackingCaptionAppearance".
				If Me.hotTrackingCaptionAppearanceHolder Is Nothing Then
					Me.hotTrackingCaptionAppearanceHolder = New AppearanceHolder
					AddHandler Me.hotTrackingCaptionAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If Not Me.manager Is Nothing Then
					Me.hotTrackingCaptionAppearanceHolder.Collection = Me.manager.Appearances
				End If

				Return Me.hotTrackingCaptionAppearanceHolder.Appearance
			End Get
			Set(ByVal value As AppearanceBase)
				' Only allocate the holder if different from current value.
				If Me.hotTrackingCaptionAppearanceHolder Is Nothing OrElse _
				   Not Me.hotTrackingCaptionAppearanceHolder.HasAppearance OrElse _
				   Not value Is Me.hotTrackingCaptionAppearanceHolder.Appearance Then
					' Creating the holder inside the setter also hooks it, so change notifications
					' work even when HotTrackingCaptionAppearance is set before it is ever read.
					If Me.hotTrackingCaptionAppearanceHolder Is Nothing Then
						Me.hotTrackingCaptionAppearanceHolder = New AppearanceHolder
						AddHandler Me.hotTrackingCaptionAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					If Not Me.manager Is Nothing Then
						Me.hotTrackingCaptionAppearanceHolder.Collection = Me.manager.Appearances
					End If

					Me.hotTrackingCaptionAppearanceHolder.Appearance = value
					Me.NotifyPropChange(PropertyIds.HotTrackingCaptionAppearance)
				End If
			End Set
		End Property

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		Browsable(False)> _
		Public ReadOnly Property HasHotTrackingCaptionAppearance() As Boolean
			Get
				' Guards the RootAppearance comparison in OnSubObjectPropChanged, so a holder that
				' is Nothing is never dereferenced there.
				Return Not Me.hotTrackingCaptionAppearanceHolder Is Nothing AndAlso Me.hotTrackingCaptionAppearanceHolder.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializeHotTrackingCaptionAppearance() As Boolean
			Return Me.HasHotTrackingCaptionAppearance AndAlso Me.hotTrackingCaptionAppearanceHolder.ShouldSerialize()
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetHotTrackingCaptionAppearance()
			If Me.HasHotTrackingCaptionAppearance Then
				Me.hotTrackingCaptionAppearanceHolder.Reset()
				' Reset calls this among the holder resets; with no appearance held it stays
				' silent.
				Me.NotifyPropChange(PropertyIds.HotTrackingCaptionAppearance)
			End If
		End Sub

		' AppearanceBase
		<LocalizedDescription("LD_PaneSettings_P_HotTrackingTabAppearance"), _
		LocalizedCategory("LC_Appearance"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property HotTrackingTabAppearance() As AppearanceBase
			Get
				' Same lazy-holder pattern as Appearance. Changes are reported as
				' PropertyIds.HotTrackingTabAppearance and saved under "HotTrackingTabAppearance".
				If Me.hotTrackingTabAppearanceHolder Is Nothing Then
					Me.hotTrackingTabAppearanceHolder = New AppearanceHolder
					AddHandler Me.hotTrackingTabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If Not Me.manager Is Nothing Then
					Me.hotTrackingTabAppearanceHolder.Collection = Me.manager.Appearances
				End If

				Return Me.hotTrackingTabAppearanceHolder.Appearance
			End Get
			Set(ByVal value As AppearanceBase)
				' Only allocate the holder if different from current value.
				If Me.hotTrackingTabAppearanceHolder Is Nothing OrElse _
				   Not Me.hotTrackingTabAppearanceHolder.HasAppearance OrElse _
				   Not value Is Me.hotTrackingTabAppearanceHolder.Appearance Then
					If Me.hotTrackingTabAppearanceHolder Is Nothing Then
						Me.hotTrackingTabAppearanceHolder = New AppearanceHolder
						AddHandler Me.hotTrackingTabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					' Same manager binding as the other holders. The binding is repeated on every
					' access rather than done once in InitControl.
					If Not Me.manager Is Nothing Then
						Me.hotTrackingTabAppearanceHolder.Collection = Me.manager.Appearances
					End If

					Me.hotTrackingTabAppearanceHolder.Appearance = value
					Me.NotifyPropChange(PropertyIds.HotTrackingTabAppearance)
				End If
			End Set
		End Property

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		Browsable(False)> _
		Public ReadOnly Property HasHotTrackingTabAppearance() As Boolean
			Get
				' False after ResetHotTrackingTabAppearance only insofar as the holder's own
				' HasAppearance reports False after its Reset.
				Return Not Me.hotTrackingTabAppearanceHolder Is Nothing AndAlso Me.hotTrackingTabAppearanceHolder.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializeHotTrackingTabAppearance() As Boolean
			' Counted in ShouldSerialize, so a hot-tracking tab appearance alone is enough to make
			' the whole object worth saving.
			Return Me.HasHotTrackingTabAppearance AndAlso Me.hotTrackingTabAppearanceHolder.ShouldSerialize()
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetHotTrackingTabAppearance()
			If Me.HasHotTrackingTabAppearance Then
				Me.hotTrackingTabAppearanceHolder.Reset()
				Me.NotifyPropChange(PropertyIds.HotTrackingTabAppearance)
			End If
		End Sub

		' AppearanceBase
		<LocalizedDescription("LD_PaneSettings_P_PaneAppearance"), _
		LocalizedCategory("LC_Appearance"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property PaneAppearance() As AppearanceBase
			Get
				' Same lazy-holder pattern as Appearance. Changes are reported as
				' PropertyIds.PaneAppearance and saved under "PaneAppearance".
				If Me.paneAppearanceHolder Is Nothing Then
					Me.paneAppearanceHolder = New AppearanceHolder
					AddHandler Me.paneAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If Not Me.manager Is Nothing Then
					Me.paneAppearanceHolder.Collection = Me.manager.Appearances
				End If

				Return Me.paneAppearanceHolder.Appearance
			End Get
			Set(ByVal value As AppearanceBase)
				' Only allocate the holder if different from current value.
				If Me.paneAppearanceHolder Is Nothing OrElse _
				   Not Me.paneAppearanceHolder.HasAppearance OrElse _
				   Not value Is Me.paneAppearanceHolder.Appearance Then
					' Same lazy creation as in the getter, so a freshly constructed object can
					' take a PaneAppearance by assignment without any prior read.
					If Me.paneAppearanceHolder Is Nothing Then
						Me.paneAppearanceHolder = New AppearanceHolder
						AddHandler Me.paneAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					If Not Me.manager Is Nothing Then
						Me.paneAppearanceHolder.Collection = Me.manager.Appearances
					End If

					Me.paneAppearanceHolder.Appearance = value
					Me.NotifyPropChange(PropertyIds.PaneAppearance)
				End If
			End Set
		End Property

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		Browsable(False)> _
		Public ReadOnly Property HasPaneAppearance() As Boolean
			Get
				' Checked by InitializeFrom on both objects: on the source to decide whether to
				' copy, and on the target to decide whether to clear.
				Return Not Me.paneAppearanceHolder Is Nothing AndAlso Me.paneAppearanceHolder.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializePaneAppearance() As Boolean
			Return Me.HasPaneAppearance AndAlso Me.paneAppearanceHolder.ShouldSerialize()
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetPaneAppearance()
			If Me.HasPaneAppearance Then
				Me.paneAppearanceHolder.Reset()
				' Notifies under PropertyIds.PaneAppearance after the holder has been cleared.
				Me.NotifyPropChange(PropertyIds.PaneAppearance)
			End If
		End Sub

		' AppearanceBase
		<LocalizedDescription("LD_PaneSettings_P_TabAppearance"), _
		LocalizedCategory("LC_Appearance"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property TabAppearance() As AppearanceBase
			Get
				' Same lazy-holder pattern as Appearance. Changes are reported as
				' PropertyIds.TabAppearance and saved under "TabAppearance".
				If Me.tabAppearanceHolder Is Nothing Then
					Me.tabAppearanceHolder = New AppearanceHolder
					AddHandler Me.tabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If Not Me.manager Is Nothing Then
					Me.tabAppearanceHolder.Collection = Me.manager.Appearances
				End If

				Return Me.tabAppearanceHolder.Appearance
			End Get
			Set(ByVal value As AppearanceBase)
				' Only allocate the holder if different from current value.
				If Me.tabAppearanceHolder Is Nothing OrElse _
				   Not Me.tabAppearanceHolder.HasAppearance OrElse _
				   Not value Is Me.tabAppearanceHolder.Appearance Then
					If Me.tabAppearanceHolder Is Nothing Then
						Me.tabAppearanceHolder = New AppearanceHolder
						AddHandler Me.tabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					' The tab holder takes the manager's Appearances before value is assigned,
					' matching the order used by the other holder setters.
					If Not Me.manager Is Nothing Then
						Me.tabAppearanceHolder.Collection = Me.manager.Appearances
					End If

					Me.tabAppearanceHolder.Appearance = value
					Me.NotifyPropChange(PropertyIds.TabAppearance)
				End If
			End Set
		End Property

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		Browsable(False)> _
		Public ReadOnly Property HasTabAppearance() As Boolean
			Get
				' OnSubObjectPropChanged tests this before HasPaneAppearance, so a source matching
				' both holders is reported as TabAppearance.
				Return Not Me.tabAppearanceHolder Is Nothing AndAlso Me.tabAppearanceHolder.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializeTabAppearance() As Boolean
			Return Me.HasTabAppearance AndAlso Me.tabAppearanceHolder.ShouldSerialize()
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetTabAppearance()
			If Me.HasTabAppearance Then
				' The holder instance survives the reset, together with its SubObjectPropChanged
				' hook.
				Me.tabAppearanceHolder.Reset()
				Me.NotifyPropChange(PropertyIds.TabAppearance)
			End If
		End Sub

		' AppearanceBase
		<LocalizedDescription("LD_PaneSettings_P_ActiveSlidingGroupAppearance"), _
		LocalizedCategory("LC_Appearance"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property ActiveSlidingGroupAppearance() As AppearanceBase
			Get
				' Same lazy-holder pattern as Appearance. Changes are reported as
				' PropertyIds.ActiveSlidingGroupAppearance and saved under
				' "ActiveSlidingGroupAppearance".
				If Me.activeSlidingGroupAppearanceHolder Is Nothing Then
					Me.activeSlidingGroupAppearanceHolder = New AppearanceHolder
					AddHandler Me.activeSlidingGroupAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If Not Me.manager Is Nothing Then
					Me.activeSlidingGroupAppearanceHolder.Collection = Me.manager.Appearances
				End If

				Return Me.activeSlidingGroupAppearanceHolder.Appearance
			End Get
			Set(ByVal value As AppearanceBase)
				' Only allocate the holder if different from current value.
				If Me.activeSlidingGroupAppearanceHolder Is Nothing OrElse _
				   Not Me.activeSlidingGroupAppearanceHolder.HasAppearance OrElse _
				   Not value Is Me.activeSlidingGroupAppearanceHolder.Appearance Then
					' Sliding-group holders are created here on first assignment and hooked to the
					' same SubObjectPropChangeHandler as every other holder.
					If Me.activeSlidingGroupAppearanceHolder Is Nothing Then
						Me.activeSlidingGroupAppearanceHolder = New AppearanceHolder
						AddHandler Me.activeSlidingGroupAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					If Not Me.manager Is Nothing Then
						Me.activeSlidingGroupAppearanceHolder.Collection = Me.manager.Appearances
					End If

					Me.activeSlidingGroupAppearanceHolder.Appearance = value
					Me.NotifyPropChange(PropertyIds.ActiveSlidingGroupAppearance)
				End If
			End Set
		End Property

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		Browsable(False)> _
		Public ReadOnly Property HasActiveSlidingGroupAppearance() As Boolean
			Get
				' False until an active sliding-group appearance has been assigned or loaded into
				' a holder.
				Return Not Me.activeSlidingGroupAppearanceHolder Is Nothing AndAlso Me.activeSlidingGroupAppearanceHolder.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializeActiveSlidingGroupAppearance() As Boolean
			' Its result decides whether GetObjectData writes "ActiveSlidingGroupAppearance".
			Return Me.HasActiveSlidingGroupAppearance AndAlso Me.activeSlidingGroupAppearanceHolder.ShouldSerialize()
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetActiveSlidingGroupAppearance()
			If Me.HasActiveSlidingGroupAppearance Then
				Me.activeSlidingGroupAppearanceHolder.Reset()
				Me.NotifyPropChange(PropertyIds.ActiveSlidingGroupAppearance)
			End If
		End Sub

		' AppearanceBase
		<LocalizedDescription("LD_PaneSettings_P_HotTrackingSlidingGroupAppearance"), _
		LocalizedCategory("LC_Appearance"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property HotTrackingSlidingGroupAppearance() As AppearanceBase
			Get
				' Same lazy-holder pattern as Appearance. Changes are reported as
				' PropertyIds.HotTrackingSlidingGroupAppearance and saved under
				' "HotTrackingSlidingGroupAppearance".
				If Me.hotTrackingSlidingGroupAppearanceHolder Is Nothing Then
					Me.hotTrackingSlidingGroupAppearanceHolder = New AppearanceHolder
					AddHandler Me.hotTrackingSlidingGroupAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If Not Me.manager Is Nothing Then
					Me.hotTrackingSlidingGroupAppearanceHolder.Collection = Me.manager.Appearances
				End If

				Return Me.hotTrackingSlidingGroupAppearanceHolder.Appearance
			End Get
			Set(ByVal value As AppearanceBase)
				' Only allocate the holder if different from current value.
				If Me.hotTrackingSlidingGroupAppearanceHolder Is Nothing OrElse _
				   Not Me.hotTrackingSlidingGroupAppearanceHolder.HasAppearance OrElse _
				   Not value Is Me.hotTrackingSlidingGroupAppearanceHolder.Appearance Then
					' Same creation and hook order as the getter: the holder is created, then
					' hooked, then bound to the manager's collection.
					If Me.hotTrackingSlidingGroupAppearanceHolder Is Nothing Then
						Me.hotTrackingSlidingGroupAppearanceHolder = New AppearanceHolder
						AddHandler Me.hotTrackingSlidingGroupAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					If Not Me.manager Is Nothing Then
						Me.hotTrackingSlidingGroupAppearanceHolder.Collection = Me.manager.Appearances
					End If

					Me.hotTrackingSlidingGroupAppearanceHolder.Appearance = value
					Me.NotifyPropChange(PropertyIds.HotTrackingSlidingGroupAppearance)
				End If
			End Set
		End Property

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		Browsable(False)> _
		Public ReadOnly Property HasHotTrackingSlidingGroupAppearance() As Boolean
			Get
				' Short-circuits on Nothing before asking the holder for HasAppearance.
				Return Not Me.hotTrackingSlidingGroupAppearanceHolder Is Nothing AndAlso Me.hotTrackingSlidingGroupAppearanceHolder.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializeHotTrackingSlidingGroupAppearance() As Boolean
			Return Me.HasHotTrackingSlidingGroupAppearance AndAlso Me.hotTrackingSlidingGroupAppearanceHolder.ShouldSerialize()
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetHotTrackingSlidingGroupAppearance()
			If Me.HasHotTrackingSlidingGroupAppearance Then
				' The hook stays attached after this reset, so later changes to a new appearance
				' on this holder are still reported.
				Me.hotTrackingSlidingGroupAppearanceHolder.Reset()
				Me.NotifyPropChange(PropertyIds.HotTrackingSlidingGroupAppearance)
			End If
		End Sub

		' AppearanceBase
		<LocalizedDescription("LD_PaneSettings_P_SlidingGroupAppearance"), _
		LocalizedCategory("LC_Appearance"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property SlidingGroupAppearance() As AppearanceBase
			Get
				' Same lazy-holder pattern as Appearance. Changes are reported as
				' PropertyIds.SlidingGroupAppearance and saved under "SlidingGroupAppearance".
				If Me.slidingGroupAppearanceHolder Is Nothing Then
					Me.slidingGroupAppearanceHolder = New AppearanceHolder
					AddHandler Me.slidingGroupAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If Not Me.manager Is Nothing Then
					Me.slidingGroupAppearanceHolder.Collection = Me.manager.Appearances
				End If

				Return Me.slidingGroupAppearanceHolder.Appearance
			End Get
			Set(ByVal value As AppearanceBase)
				' Only allocate the holder if different from current value.
				If Me.slidingGroupAppearanceHolder Is Nothing OrElse _
				   Not Me.slidingGroupAppearanceHolder.HasAppearance OrElse _
				   Not value Is Me.slidingGroupAppearanceHolder.Appearance Then
					' Identical to the other holder setters. Changes raise
					' PropertyIds.SlidingGroupAppearance.
					If Me.slidingGroupAppearanceHolder Is Nothing Then
						Me.slidingGroupAppearanceHolder = New AppearanceHolder
						AddHandler Me.slidingGroupAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					If Not Me.manager Is Nothing Then
						Me.slidingGroupAppearanceHolder.Collection = Me.manager.Appearances
					End If

					Me.slidingGroupAppearanceHolder.Appearance = value
					Me.NotifyPropChange(PropertyIds.SlidingGroupAppearance)
				End If
			End Set
		End Property

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		Browsable(False)> _
		Public ReadOnly Property HasSlidingGroupAppearance() As Boolean
			Get
				Return Not Me.slidingGroupAppearanceHolder Is Nothing AndAlso Me.slidingGroupAppearanceHolder.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializeSlidingGroupAppearance() As Boolean
			' Both conditions must hold before "SlidingGroupAppearance" is written.
			Return Me.HasSlidingGroupAppearance AndAlso Me.slidingGroupAppearanceHolder.ShouldSerialize()
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetSlidingGroupAppearance()
			If Me.HasSlidingGroupAppearance Then
				Me.slidingGroupAppearanceHolder.Reset()
				Me.NotifyPropChange(PropertyIds.SlidingGroupAppearance)
			End If
		End Sub

		' AppearanceBase
		<LocalizedDescription("LD_PaneSettings_P_SelectedTabAppearance"), _
		LocalizedCategory("LC_Appearance"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property SelectedTabAppearance() As AppearanceBase
			Get
				' Same lazy-holder pattern as Appearance. Changes are reported as
				' PropertyIds.SelectedTabAppearance and saved under "SelectedTabAppearance".
				If Me.selectedTabAppearanceHolder Is Nothing Then
					Me.selectedTabAppearanceHolder = New AppearanceHolder
					AddHandler Me.selectedTabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If Not Me.manager Is Nothing Then
					Me.selectedTabAppearanceHolder.Collection = Me.manager.Appearances
				End If

				Return Me.selectedTabAppearanceHolder.Appearance
			End Get
			Set(ByVal value As AppearanceBase)
				' Only allocate the holder if different from current value.
				If Me.selectedTabAppearanceHolder Is Nothing OrElse _
				   Not Me.selectedTabAppearanceHolder.HasAppearance OrElse _
				   Not value Is Me.selectedTabAppearanceHolder.Appearance Then
					' The selected tab holder follows the same lazy creation and hook as the other
					' holders, even though its field is declared outside the Members region.
					If Me.selectedTabAppearanceHolder Is Nothing Then
						Me.selectedTabAppearanceHolder = New AppearanceHolder
						AddHandler Me.selectedTabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					If Not Me.manager Is Nothing Then
						Me.selectedTabAppearanceHolder.Collection = Me.manager.Appearances
					End If

					Me.selectedTabAppearanceHolder.Appearance = value
					Me.NotifyPropChange(PropertyIds.SelectedTabAppearance)
				End If
			End Set
		End Property

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		Browsable(False)> _
		Public ReadOnly Property HasSelectedTabAppearance() As Boolean
			Get
				' Used by OnSubObjectPropChanged before the SelectedSlidingGroupAppearance test.
				Return Not Me.selectedTabAppearanceHolder Is Nothing AndAlso Me.selectedTabAppearanceHolder.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializeSelectedTabAppearance() As Boolean
			Return Me.HasSelectedTabAppearance AndAlso Me.selectedTabAppearanceHolder.ShouldSerialize()
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetSelectedTabAppearance()
			If Me.HasSelectedTabAppearance Then
				' Reset calls this near its very end, after all the simple members.
				Me.selectedTabAppearanceHolder.Reset()
				Me.NotifyPropChange(PropertyIds.SelectedTabAppearance)
			End If
		End Sub

		' AppearanceBase
		<LocalizedDescription("LD_PaneSettings_P_SelectedSlidingGroupAppearance"), _
		LocalizedCategory("LC_Appearance"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property SelectedSlidingGroupAppearance() As AppearanceBase
			Get
				' Same lazy-holder pattern as Appearance. Changes are reported as
				' PropertyIds.SelectedSlidingGroupAppearance and saved under
				' "SelectedSlidingGroupAppearance".
				If Me.selectedSlidingGroupAppearanceHolder Is Nothing Then
					Me.selectedSlidingGroupAppearanceHolder = New AppearanceHolder
					AddHandler Me.selectedSlidingGroupAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If Not Me.manager Is Nothing Then
					Me.selectedSlidingGroupAppearanceHolder.Collection = Me.manager.Appearances
				End If

				Return Me.selectedSlidingGroupAppearanceHolder.Appearance
			End Get
			Set(ByVal value As AppearanceBase)
				' Only allocate the holder if different from current value.
				If Me.selectedSlidingGroupAppearanceHolder Is Nothing OrElse _
				   Not Me.selectedSlidingGroupAppearanceHolder.HasAppearance OrElse _
				   Not value Is Me.selectedSlidingGroupAppearanceHolder.Appearance Then
					' Created and hooked on first assignment. Its serialization key is
					' "SelectedSlidingGroupAppearance".
					If Me.selectedSlidingGroupAppearanceHolder Is Nothing Then
						Me.selectedSlidingGroupAppearanceHolder = New AppearanceHolder
						AddHandler Me.selectedSlidingGroupAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					If Not Me.manager Is Nothing Then
						Me.selectedSlidingGroupAppearanceHolder.Collection = Me.manager.Appearances
					End If

					Me.selectedSlidingGroupAppearanceHolder.Appearance = value
					Me.NotifyPropChange(PropertyIds.SelectedSlidingGroupAppearance)
				End If
			End Set
		End Property

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		Browsable(False)> _
		Public ReadOnly Property HasSelectedSlidingGroupAppearance() As Boolean
			Get
				' Like the other Has properties, hidden from the designer and used only as a
				' query.
				Return Not Me.selectedSlidingGroupAppearanceHolder Is Nothing AndAlso Me.selectedSlidingGroupAppearanceHolder.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializeSelectedSlidingGroupAppearance() As Boolean
			Return Me.HasSelectedSlidingGroupAppearance AndAlso Me.selectedSlidingGroupAppearanceHolder.ShouldSerialize()
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetSelectedSlidingGroupAppearance()
			If Me.HasSelectedSlidingGroupAppearance Then
				Me.selectedSlidingGroupAppearanceHolder.Reset()
				' Raises PropertyIds.SelectedSlidingGroupAppearance only if the holder held an
				' appearance.
				Me.NotifyPropChange(PropertyIds.SelectedSlidingGroupAppearance)
			End If
		End Sub

#End Region 'Holders

#Region "DefaultableBooleans"

#Region "AllowPin"
		''' <summary>
		''' DefaultValue(Default) tells the designer that Default needs no generated code. This
		''' matches the test GetObjectData uses for AllowPin.
		''' </summary>
		<LocalizedDescription("LD_PaneSettings_P_AllowPin"), _
		LocalizedCategory("LC_Behavior"), _
		DefaultValue(DefaultableBoolean.Default)> _
		Public Property AllowPin() As DefaultableBoolean
			Get
				Return Me.allowPinValue
			End Get
			Set(ByVal Value As DefaultableBoolean)
				' The equality test comes before validation, so assigning the current value
				' returns silently and raises no notification. All the DefaultableBoolean, border
				' style and DoubleClickAction setters below follow this order.
				If Me.allowPinValue = Value Then
					Return
				End If

				' Values outside the DefaultableBoolean enum throw InvalidEnumArgumentException,
				' and the stored value stays unchanged.
				If Not System.Enum.IsDefined(GetType(DefaultableBoolean), Value) Then
					Throw New InvalidEnumArgumentException("value", CInt(Value), GetType(DefaultableBoolean))
				End If

				Me.allowPinValue = Value
				Me.NotifyPropChange(PropertyIds.AllowPin)
			End Set
		End Property
#End Region 'AllowPin

#Region "AllowDragging"

		''' <summary>
		''' Example: assigning AllowDragging = False from Default stores False and raises
		''' PropertyIds.AllowDragging. Assigning False again returns at the equality test with no
		''' second notification.
		''' </summary>
		<LocalizedDescription("LD_PaneSettings_P_AllowDragging"), _
				LocalizedCategory("LC_Behavior"), _
		DefaultValue(DefaultableBoolean.Default)> _
		Public Property AllowDragging() As DefaultableBoolean
			Get
				Return Me.allowDraggingValue
			End Get
			Set(ByVal Value As DefaultableBoolean)
				If Me.allowDraggingValue = Value Then
					Return
				End If

				If Not System.Enum.IsDefined(GetType(DefaultableBoolean), Value) Then
					Throw New InvalidEnumArgumentException("value", CInt(Value), GetType(DefaultableBoolean))
				End If

				Me.allowDraggingValue = Value
				Me.NotifyPropChange(PropertyIds.AllowDragging)
			End Set
		End Property
#End Region 'AllowDragging

#Region "AllowDockLeft"
		''' <summary>
		''' Reset restores this through the property. A non-default AllowDockLeft therefore raises
		''' one AllowDockLeft notification during Reset, and a Default one raises none.
		''' </summary>
		<LocalizedDescription("LD_PaneSettings_P_AllowDockLeft"), _
			LocalizedCategory("LC_Behavior"), _
		DefaultValue(DefaultableBoolean.Default)> _
		Public Property AllowDockLeft() As DefaultableBoolean
			Get
				Return Me.allowDockLeftValue
			End Get
			Set(ByVal Value As DefaultableBoolean)
				If Me.allowDockLeftValue = Value Then
					Return
				End If

				If Not System.Enum.IsDefined(GetType(DefaultableBoolean), Value) Then
					Throw New InvalidEnumArgumentException("value", CInt(Value), GetType(DefaultableBoolean))
				End If

				Me.allowDockLeftValue = Value
				Me.NotifyPropChange(PropertyIds.AllowDockLeft)
			End Set
		End Property
#End Region 'AllowDockLeft

#Region "AllowDockTop"
		''' <summary>
		''' InitializeFrom copies into this field directly rather than through this setter, so
		''' copying raises no AllowDockTop notification and skips the IsDefined check.
		''' </summary>
		<LocalizedDescription("LD_PaneSettings_P_AllowDockTop"), _
			LocalizedCategory("LC_Behavior"), _
		DefaultValue(DefaultableBoolean.Default)> _
		Public Property AllowDockTop() As DefaultableBoolean
			Get
				Return Me.allowDockTopValue
			End Get
			Set(ByVal Value As DefaultableBoolean)
				If Me.allowDockTopValue = Value Then
					Return
				End If

				If Not System.Enum.IsDefined(GetType(DefaultableBoolean), Value) Then
					Throw New InvalidEnumArgumentException("value", CInt(Value), GetType(DefaultableBoolean))
				End If

				Me.allowDockTopValue = Value
				Me.NotifyPropChange(PropertyIds.AllowDockTop)
			End Set
		End Property
#End Region 'AllowDockTop

#Region "AllowDockRight"
		''' <summary>
		''' Same setter order as AllowPin: equality test, then enum validation, then store and
		''' notify.
		''' </summary>
		<LocalizedDescription("LD_PaneSettings_P_AllowDockRight"), _
			LocalizedCategory("LC_Behavior"), _
		DefaultValue(DefaultableBoolean.Default)> _
		Public Property AllowDockRight() As DefaultableBoolean
			Get
				Return Me.allowDockRightValue
			End Get
			Set(ByVal Value As DefaultableBoolean)
				If Me.allowDockRightValue = Value Then
					Return
				End If

				If Not System.Enum.IsDefined(GetType(DefaultableBoolean), Value) Then
					Throw New InvalidEnumArgumentException("value", CInt(Value), GetType(DefaultableBoolean))
				End If

				Me.allowDockRightValue = Value
				Me.NotifyPropChange(PropertyIds.AllowDockRight)
			End Set
		End Property
#End Region 'AllowDockRight

#Region "AllowDockBottom"
		''' <summary>
		''' Example: assigning CType(7, DefaultableBoolean) while the flag is Default fails
		''' IsDefined. It throws InvalidEnumArgumentException naming "value" and 7, and
		''' AllowDockBottom stays Default.
		''' </summary>
		<LocalizedDescription("LD_PaneSettings_P_AllowDockBottom"), _
			LocalizedCategory("LC_Behavior"), _
		DefaultValue(DefaultableBoolean.Default)> _
		Public Property AllowDockBottom() As DefaultableBoolean
			Get
				Return Me.allowDockBottomValue
			End Get
			Set(ByVal Value As DefaultableBoolean)
				If Me.allowDockBottomValue = Value Then
					Return
				End If

				If Not System.Enum.IsDefined(GetType(DefaultableBoolean), Value) Then
					Throw New InvalidEnumArgumentException("value", CInt(Value), GetType(DefaultableBoolean))
				End If

				Me.allowDockBottomValue = Value
				Me.NotifyPropChange(PropertyIds.AllowDockBottom)
			End Set
		End Property
#End Region 'AllowDockBottom

#Region "AllowClose"
		''' <summary>
		''' GetObjectData checks AllowClose first among the enum members, so its entry follows the
		''' holder and Tag entries.
		''' </summary>
		<LocalizedDescription("LD_PaneSettings_P_AllowClose"), _
			LocalizedCategory("LC_Behavior"), _
		DefaultValue(DefaultableBoolean.Default)> _
		Public Property AllowClose() As DefaultableBoolean
			Get
				Return Me.allowCloseValue
			End Get
			Set(ByVal Value As DefaultableBoolean)
				If Me.allowCloseValue = Value Then
					Return
				End If

				If Not System.Enum.IsDefined(GetType(DefaultableBoolean), Value) Then
					Throw New InvalidEnumArgumentException("value", CInt(Value), GetType(DefaultableBoolean))
				End If

				Me.allowCloseValue = Value
				Me.NotifyPropChange(PropertyIds.AllowClose)
			End Set
		End Property
#End Region 'AllowClose

#Region "AllowFloating"
		''' <summary>
		''' Changes raise PropertyIds.AllowFloating. A value loaded from a stream is assigned
		''' without that notification.
		''' </summary>
		<LocalizedDescription("LD_PaneSettings_P_AllowFloating"), _
			LocalizedCategory("LC_Behavior"), _
		DefaultValue(DefaultableBoolean.Default)> _
		Public Property AllowFloating() As DefaultableBoolean
			Get
				Return Me.allowFloatingValue
			End Get
			Set(ByVal Value As DefaultableBoolean)
				If Me.allowFloatingValue = Value Then
					Return
				End If

				If Not System.Enum.IsDefined(GetType(DefaultableBoolean), Value) Then
					Throw New InvalidEnumArgumentException("value", CInt(Value), GetType(DefaultableBoolean))
				End If

				Me.allowFloatingValue = Value
				Me.NotifyPropChange(PropertyIds.AllowFloating)
			End Set
		End Property
#End Region 'AllowFloating

#Region "AllowMaximize"
		''' <summary>
		''' Counted by ShouldSerialize whenever it is not Default, whether it is True or False.
		''' </summary>
		<LocalizedDescription("LD_PaneSettings_P_AllowMaximize"), _
			LocalizedCategory("LC_Behavior"), _
		DefaultValue(DefaultableBoolean.Default)> _
		Public Property AllowMaximize() As DefaultableBoolean
			Get
				Return Me.allowMaximizeValue
			End Get
			Set(ByVal Value As DefaultableBoolean)
				If Me.allowMaximizeValue = Value Then
					Return
				End If

				If Not System.Enum.IsDefined(GetType(DefaultableBoolean), Value) Then
					Throw New InvalidEnumArgumentException("value", CInt(Value), GetType(DefaultableBoolean))
				End If

				Me.allowMaximizeValue = Value
				Me.NotifyPropChange(PropertyIds.AllowMaximize)
			End Set
		End Property
#End Region 'AllowMaximize

#Region "AllowMinimize"
		''' <summary>
		''' Validated against DefaultableBoolean before being stored. An undefined value never
		''' reaches the field through this setter.
		''' </summary>
		<LocalizedDescription("LD_PaneSettings_P_AllowMinimize"), _
			LocalizedCategory("LC_Behavior"), _
		DefaultValue(DefaultableBoolean.Default)> _
		Public Property AllowMinimize() As DefaultableBoolean
			Get
				Return Me.allowMinimizeValue
			End Get
			Set(ByVal Value As DefaultableBoolean)
				If Me.allowMinimizeValue = Value Then
					Return
				End If

				If Not System.Enum.IsDefined(GetType(DefaultableBoolean), Value) Then
					Throw New InvalidEnumArgumentException("value", CInt(Value), GetType(DefaultableBoolean))
				End If

				Me.allowMinimizeValue = Value
				Me.NotifyPropChange(PropertyIds.AllowMinimize)
			End Set
		End Property
#End Region 'AllowMinimize

#Region "AllowResize"
		''' <summary>
		''' Reset sets this back to Default along with the other flags, in the order shown there.
		''' </summary>
		<LocalizedDescription("LD_PaneSettings_P_AllowResize"), _
			LocalizedCategory("LC_Behavior"), _
		DefaultValue(DefaultableBoolean.Default)> _
		Public Property AllowResize() As DefaultableBoolean
			Get
				Return Me.allowResizeValue
			End Get
			Set(ByVal Value As DefaultableBoolean)
				If Me.allowResizeValue = Value Then
					Return
				End If

				If Not System.Enum.IsDefined(GetType(DefaultableBoolean), Value) Then
					Throw New InvalidEnumArgumentException("value", CInt(Value), GetType(DefaultableBoolean))
				End If

				Me.allowResizeValue = Value
				Me.NotifyPropChange(PropertyIds.AllowResize)
			End Set
		End Property
#End Region 'AllowResize

#Region "CanDisplayAsMdiChild"
		''' <summary>
		''' GetObjectData and InitializeFrom read canDisplayAsMdiChildValue directly. The getter
		''' adds nothing, so they see the same value this property returns.
		''' </summary>
		<LocalizedDescription("LD_PaneSettings_P_CanDisplayAsMdiChild"), _
			LocalizedCategory("LC_Behavior"), _
		DefaultValue(DefaultableBoolean.Default)> _
		Public Property CanDisplayAsMdiChild() As DefaultableBoolean
			Get
				Return Me.canDisplayAsMdiChildValue
			End Get
			Set(ByVal Value As DefaultableBoolean)
				If Me.canDisplayAsMdiChildValue = Value Then
					Return
				End If

				If Not System.Enum.IsDefined(GetType(DefaultableBoolean), Value) Then
					Throw New InvalidEnumArgumentException("value", CInt(Value), GetType(DefaultableBoolean))
				End If

				Me.canDisplayAsMdiChildValue = Value
				Me.NotifyPropChange(PropertyIds.CanDisplayAsMdiChild)
			End Set
		End Property
#End Region 'CanDisplayAsMdiChild

#Region "AllowDockAsTab"
		''' <summary>
		''' Saved under "AllowDockAsTab" and loaded by the matching Case in the deserialization
		''' constructor.
		''' </summary>
		<LocalizedDescription("LD_PaneSettings_P_AllowDockAsTab"), _
			LocalizedCategory("LC_Behavior"), _
		DefaultValue(DefaultableBoolean.Default)> _
		Public Property AllowDockAsTab() As DefaultableBoolean
			Get
				Return Me.allowDockAsTabValue
			End Get
			Set(ByVal Value As DefaultableBoolean)
				If Me.allowDockAsTabValue = Value Then
					Return
				End If

				If Not System.Enum.IsDefined(GetType(DefaultableBoolean), Value) Then
					Throw New InvalidEnumArgumentException("value", CInt(Value), GetType(DefaultableBoolean))
				End If

				Me.allowDockAsTabValue = Value
				Me.NotifyPropChange(PropertyIds.AllowDockAsTab)
			End Set
		End Property
#End Region 'AllowDockAsTab

#Region "ForceSerialization"
		''' <summary>
		''' The getter is computed from state and the setter discards its argument, so assigning
		''' ForceSerialization never changes anything this object stores.
		''' </summary>
		<Browsable(False), _
		DefaultValue(False), _
		EditorBrowsable(EditorBrowsableState.Never), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property ForceSerialization() As Boolean
			Get
				' Only in design mode, only for the manager's DefaultPaneSettings, and only when
				' the manager is inherited does this return something other than False. In that
				' case it returns True exactly when nothing else would be serialized. Because
				' DefaultValue is False, a True value makes the designer emit this object even
				' when every other member is at its default.
				If Not Me.manager Is Nothing AndAlso Me.manager.IsDesignMode AndAlso Me Is Me.manager.DefaultPaneSettings Then
					' The inheritance attribute can be Nothing, for example for a manager not
					' created through a designer. That case falls through to False.
					Dim inheritance As InheritanceAttribute = Infragistics.Win.Utilities.GetInheritanceAttribute(Me.manager)
					' Example: in design mode, with this object as manager.DefaultPaneSettings, an
					' Inherited inheritance level and every member at its default, ShouldSerialize
					' is False, so this returns True. Once AllowClose is True, ShouldSerialize is
					' True and this returns False.
					If Not inheritance Is Nothing AndAlso inheritance.InheritanceLevel = InheritanceLevel.Inherited Then
						Return Not Me.ShouldSerialize()
					End If
				End If

				' Every other combination, including a manager of Nothing or a settings object
				' other than DefaultPaneSettings, ends here with False.
				Return False
			End Get
			Set(ByVal Value As Boolean)
			End Set
		End Property
#End Region 'ForceSerialization

#Region "ShowCaption"
		<LocalizedDescription("LD_PaneSettings_P_ShowCaption"), _
			LocalizedCategory("LC_Appearance"), _
		DefaultValue(DefaultableBoolean.Default)> _
		Public Property ShowCaption() As DefaultableBoolean
			Get
				Return Me.showCaptionValue
			End Get
			Set(ByVal Value As DefaultableBoolean)
				If Me.showCaptionValue = Value Then
					Return
				End If

				If Not System.Enum.IsDefined(GetType(DefaultableBoolean), Value) Then
					Throw New InvalidEnumArgumentException("value", CInt(Value), GetType(DefaultableBoolean))
				End If

				Me.showCaptionValue = Value
				Me.NotifyPropChange(PropertyIds.ShowCaption)
			End Set
		End Property
#End Region 'ShowCaption

#End Region 'DefaultableBooleans

#Region "Window Styles"

#Region "BorderStylePane"
		''' <summary>
		''' Raises PropertyIds.BorderStylePane on a real change. Reset returns it to
		''' UIElementBorderStyle.Default through this setter.
		''' </summary>
		<LocalizedDescription("LD_PaneSettings_P_BorderStylePane"), _
			LocalizedCategory("LC_Appearance"), _
		DefaultValue(UIElementBorderStyle.Default)> _
		Public Property BorderStylePane() As UIElementBorderStyle
			Get
				Return Me.borderStylePaneValue
			End Get

			Set(ByVal Value As UIElementBorderStyle)
				If Me.borderStylePaneValue = Value Then
					Return
				End If

				' Rejects integers cast to UIElementBorderStyle that name no enum member.
				' UIElementBorderStyle.Default is a member and is what stops this value from being
				' serialized.
				If Not System.Enum.IsDefined(GetType(UIElementBorderStyle), Value) Then
					Throw New InvalidEnumArgumentException("value", CInt(Value), GetType(UIElementBorderStyle))
				End If

				Me.borderStylePaneValue = Value
				Me.NotifyPropChange(PropertyIds.BorderStylePane)
			End Set
		End Property
#End Region ' BorderStylePane

#Region "BorderStyleCaption"

		''' <summary>
		''' Example: setting BorderStyleCaption back to UIElementBorderStyle.Default from another
		''' style stores Default and raises BorderStyleCaption. After that, GetObjectData skips the
		''' "BorderStyleCaption" entry.
		''' </summary>
		<LocalizedDescription("LD_PaneSettings_P_BorderStyleCaption"), _
		LocalizedCategory("LC_Appearance"), _
		   DefaultValue(UIElementBorderStyle.Default)> _
		   Public Property BorderStyleCaption() As UIElementBorderStyle
			Get
				Return Me.borderStyleCaptionValue
			End Get

			Set(ByVal Value As UIElementBorderStyle)
				If Me.borderStyleCaptionValue = Value Then
					Return
				End If

				If Not System.Enum.IsDefined(GetType(UIElementBorderStyle), Value) Then
					Throw New InvalidEnumArgumentException("value", CInt(Value), GetType(UIElementBorderStyle))
				End If

				Me.borderStyleCaptionValue = Value
				Me.NotifyPropChange(PropertyIds.BorderStyleCaption)
			End Set
		End Property
#End Region ' BorderStyleCaption

#End Region ' Window Styles

#Region "ValueTypes"

#Region "PaddingLeft"
		''' <summary>
		''' PaddingDefault is a constant, so it can appear in DefaultValue. The designer then omits
		''' PaddingLeft while it holds -1.
		''' </summary>
		<DefaultValue(PaneSettings.PaddingDefault), _
		LocalizedDescription("LD_PaneSettings_P_PaddingLeft"), _
		LocalizedCategory("LC_Appearance")> _
		Public Property PaddingLeft() As Integer
			Get
				Return Me.paddingLeftValue
			End Get
			Set(ByVal Value As Integer)
				If Me.paddingLeftValue = Value Then
					Return
				End If

				' Only values below -1 are rejected. -1 itself is the "use default" marker, so it
				' is accepted and it stops the padding from being saved.
				If Value < PaneSettings.PaddingMinimum Then
					' The message text is formatted with the minimum, so it reports -1 as the
					' lowest allowed value.
					Throw New ArgumentOutOfRangeException(String.Format(SR.GetString("LE_V2_Exception_38"), PaneSettings.PaddingMinimum))
				End If

				Me.paddingLeftValue = Value
				Me.NotifyPropChange(PropertyIds.PaddingLeft)
			End Set
		End Property
#End Region 'PaddingLeft

#Region "PaddingRight"
		<LocalizedDescription("LD_PaneSettings_P_PaddingRight"), _
		LocalizedCategory("LC_Appearance"), _
		DefaultValue(PaneSettings.PaddingDefault)> _
		Public Property PaddingRight() As Integer
			Get
				Return Me.paddingRightValue
			End Get
			Set(ByVal Value As Integer)
				If Me.paddingRightValue = Value Then
					Return
				End If

				' Same rule as PaddingLeft. PaddingRight = 0 is accepted as an explicit zero,
				' while PaddingRight = -2 throws and keeps the old value.
				If Value < PaneSettings.PaddingMinimum Then
					Throw New ArgumentOutOfRangeException(String.Format(SR.GetString("LE_V2_Exception_38"), PaneSettings.PaddingMinimum))
				End If

				Me.paddingRightValue = Value
				Me.NotifyPropChange(PropertyIds.PaddingRight)
			End Set
		End Property
#End Region 'PaddingRight

#Region "PaddingTop"
		<LocalizedDescription("LD_PaneSettings_P_PaddingTop"), _
		LocalizedCategory("LC_Appearance"), _
		DefaultValue(PaneSettings.PaddingDefault)> _
		Public Property PaddingTop() As Integer
			Get
				Return Me.paddingTopValue
			End Get
			Set(ByVal Value As Integer)
				If Me.paddingTopValue = Value Then
					Return
				End If

				' The check runs after the equality test, so assigning the value already stored
				' never throws, even when it is -1.
				If Value < PaneSettings.PaddingMinimum Then
					Throw New ArgumentOutOfRangeException(String.Format(SR.GetString("LE_V2_Exception_38"), PaneSettings.PaddingMinimum))
				End If

				Me.paddingTopValue = Value
				Me.NotifyPropChange(PropertyIds.PaddingTop)
			End Set
		End Property
#End Region 'PaddingTop

#Region "PaddingBottom"
		<LocalizedDescription("LD_PaneSettings_P_PaddingBottom"), _
		LocalizedCategory("LC_Appearance"), _
		DefaultValue(PaneSettings.PaddingDefault)> _
		Public Property PaddingBottom() As Integer
			Get
				Return Me.paddingBottomValue
			End Get
			Set(ByVal Value As Integer)
				If Me.paddingBottomValue = Value Then
					Return
				End If

				' Rejects only values below PaddingMinimum. There is no upper bound, so any
				' positive Integer is stored.
				If Value < PaneSettings.PaddingMinimum Then
					Throw New ArgumentOutOfRangeException(String.Format(SR.GetString("LE_V2_Exception_38"), PaneSettings.PaddingMinimum))
				End If


				Me.paddingBottomValue = Value
				Me.NotifyPropChange(PropertyIds.PaddingBottom)
			End Set
		End Property
#End Region 'PaddingBottom

#Region "TabWidth"
		''' <summary>
		''' DefaultValue uses TabWidthDefault, so the designer emits TabWidth only when it differs
		''' from -1.
		''' </summary>
		<LocalizedDescription("LD_PaneSettings_P_TabWidth"), _
		LocalizedCategory("LC_Appearance"), _
		DefaultValue(PaneSettings.TabWidthDefault)> _
		Public Property TabWidth() As Integer
			Get
				Return Me.tabWidthValue
			End Get
			Set(ByVal Value As Integer)
				If Me.tabWidthValue = Value Then
					Return
				End If

				' Same range rule as the padding setters. -1 means default, and anything below -1
				' throws before the field changes.
				If Value < PaneSettings.TabWidthMinimum Then
					' Example: TabWidth = 0 is stored, raises PropertyIds.TabWidth and is saved.
					' TabWidth = -5 throws ArgumentOutOfRangeException and keeps the previous
					' width.
					Throw New System.ArgumentOutOfRangeException(String.Format(SR.GetString("LE_V2_Exception_38"), PaneSettings.TabWidthMinimum))
				End If

				Me.tabWidthValue = Value
				Me.NotifyPropChange(PropertyIds.TabWidth)
			End Set
		End Property

#End Region 'TabWidth

#End Region 'ValueTypes

#Region "Enumerations"

#Region "DoubleClickAction"
		''' <summary>
		''' Reset returns this to PaneDoubleClickAction.Default through the setter, raising one
		''' notification only if it was set.
		''' </summary>
		<LocalizedDescription("LD_PaneSettings_P_DoubleClickAction"), _
		LocalizedCategory("LC_Behavior"), _
		DefaultValue(PaneDoubleClickAction.Default)> _
		Public Property DoubleClickAction() As PaneDoubleClickAction
			Get
				Return Me.doubleClickActionValue
			End Get
			Set(ByVal Value As PaneDoubleClickAction)
				' Compared before validation, as in the other enum setters, so re-assigning the
				' current action is silent.
				If Value = Me.doubleClickActionValue Then
					Return
				End If

				' An undefined PaneDoubleClickAction value throws, and the stored action stays
				' unchanged.
				If Not System.Enum.IsDefined(GetType(PaneDoubleClickAction), Value) Then
					Throw New System.ComponentModel.InvalidEnumArgumentException("value", CInt(Value), GetType(PaneDoubleClickAction))
				End If

				Me.doubleClickActionValue = Value
				Me.NotifyPropChange(PropertyIds.DoubleClickAction)
			End Set
		End Property
#End Region ' DoubleClickAction

#End Region 'Enumeration

#End Region 'Properties

#Region "Methods"

		''' <summary>
		''' True as soon as any single member differs from its default. ForceSerialization relies on
		''' this to decide whether the designer would otherwise skip the object. A member left out
		''' of this list is never reported as changed.
		''' </summary>
		Public Function ShouldSerialize() As Boolean
			' OrElse short-circuits, so evaluation stops at the first member that differs. The
			' holder tests call the ShouldSerialize functions, which never create a holder.
			Return Me.ShouldSerializeTag OrElse _
				   Me.allowCloseValue <> DefaultableBoolean.Default OrElse _
				   Me.allowDockBottomValue <> DefaultableBoolean.Default OrElse _
				   Me.allowDockLeftValue <> DefaultableBoolean.Default OrElse _
				   Me.allowDockRightValue <> DefaultableBoolean.Default OrElse _
				   Me.allowDockTopValue <> DefaultableBoolean.Default OrElse _
				   Me.allowDraggingValue <> DefaultableBoolean.Default OrElse _
				   Me.allowFloatingValue <> DefaultableBoolean.Default OrElse _
				   Me.allowMaximizeValue <> DefaultableBoolean.Default OrElse _
				   Me.allowMinimizeValue <> DefaultableBoolean.Default OrElse _
				   Me.allowResizeValue <> DefaultableBoolean.Default OrElse _
				   Me.allowPinValue <> DefaultableBoolean.Default OrElse _
				   Me.borderStyleCaptionValue <> UIElementBorderStyle.Default OrElse _
				   Me.borderStylePaneValue <> UIElementBorderStyle.Default OrElse _
				   Me.paddingBottomValue <> PaneSettings.PaddingDefault OrElse _
				   Me.paddingLeftValue <> PaneSettings.PaddingDefault OrElse _
				   Me.paddingRightValue <> PaneSettings.PaddingDefault OrElse _
				   Me.paddingTopValue <> PaneSettings.PaddingDefault OrElse _
				   Me.tabWidthValue <> PaneSettings.TabWidthDefault OrElse _
				   Me.showCaptionValue <> DefaultableBoolean.Default OrElse _
				   Me.doubleClickActionValue <> PaneDoubleClickAction.Default OrElse _
					Me.canDisplayAsMdiChildValue <> DefaultableBoolean.Default OrElse _
				   Me.allowDockAsTabValue <> DefaultableBoolean.Default OrElse _
				   Me.ShouldSerializeActiveCaptionAppearance OrElse _
				   Me.ShouldSerializeActivePaneAppearance OrElse _
				   Me.ShouldSerializeActiveTabAppearance OrElse _
				   Me.ShouldSerializeCaptionAppearance OrElse _
				   Me.ShouldSerializeHotTrackingCaptionAppearance OrElse _
				   Me.ShouldSerializeHotTrackingTabAppearance OrElse _
				   Me.ShouldSerializePaneAppearance OrElse _
				   Me.ShouldSerializeTabAppearance OrElse _
				   Me.ShouldSerializeActiveSlidingGroupAppearance OrElse _
				   Me.ShouldSerializeHotTrackingSlidingGroupAppearance OrElse _
				   Me.ShouldSerializeSlidingGroupAppearance OrElse _
					Me.ShouldSerializeSelectedSlidingGroupAppearance OrElse _
					Me.ShouldSerializeSelectedTabAppearance OrElse _
				   Me.ShouldSerializeAppearance
		End Function

		''' <summary>
		''' Returns every member to its default. The simple members go through their setters, so
		''' each one that actually changes raises its own notification. A member already at its
		''' default stays silent because of the equality check in its setter.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub Reset()
			' Holders
			Me.ResetAppearance()
			' The holder resets go through the Reset methods, which do nothing for holders that
			' were never created or hold no appearance.
			Me.ResetActiveCaptionAppearance()
			Me.ResetActivePaneAppearance()
			Me.ResetActiveTabAppearance()
			Me.ResetCaptionAppearance()
			Me.ResetHotTrackingCaptionAppearance()
			Me.ResetHotTrackingTabAppearance()
			' Each holder reset raises a notification only if that holder actually held an
			' appearance.
			Me.ResetPaneAppearance()
			Me.ResetTabAppearance()
			Me.ResetActiveSlidingGroupAppearance()
			Me.ResetHotTrackingSlidingGroupAppearance()
			Me.ResetSlidingGroupAppearance()

			' Object
			Me.ResetTag()

			' Enumerations
			Me.AllowClose = DefaultableBoolean.Default
			' Each assignment goes through its setter. The equality test there makes it silent
			' when the member is already at Default, so only members that change raise a
			' notification.
			Me.AllowDockBottom = DefaultableBoolean.Default
			Me.AllowDockLeft = DefaultableBoolean.Default
			Me.AllowDockRight = DefaultableBoolean.Default
			Me.AllowDockTop = DefaultableBoolean.Default
			Me.AllowDragging = DefaultableBoolean.Default
			Me.AllowFloating = DefaultableBoolean.Default
			Me.AllowMaximize = DefaultableBoolean.Default
			Me.AllowMinimize = DefaultableBoolean.Default
			Me.AllowPin = DefaultableBoolean.Default
			Me.AllowResize = DefaultableBoolean.Default
			Me.ShowCaption = DefaultableBoolean.Default
			Me.AllowDockAsTab = DefaultableBoolean.Default
			Me.CanDisplayAsMdiChild = DefaultableBoolean.Default
			Me.BorderStyleCaption = UIElementBorderStyle.Default
			Me.BorderStylePane = UIElementBorderStyle.Default

			' ValueTypes
			Me.PaddingBottom = PaneSettings.PaddingDefault
			' Assigning -1 passes the range checks, because PaddingMinimum and TabWidthMinimum
			' both equal -1.
			Me.PaddingTop = PaneSettings.PaddingDefault
			Me.PaddingLeft = PaneSettings.PaddingDefault
			Me.PaddingRight = PaneSettings.PaddingDefault
			Me.TabWidth = PaneSettings.TabWidthDefault

			' Enumerations
			Me.DoubleClickAction = PaneDoubleClickAction.Default

			' Holders
			Me.ResetSelectedSlidingGroupAppearance()
			' The selected holders are reset after the simple members. Like the other holder
			' resets, they notify only if they held an appearance.
			Me.ResetSelectedTabAppearance()
		End Sub

		''' <summary>
		''' Assigning the same manager again is a no-op. Existing holders are not re-pointed here;
		''' each one takes the new manager's Appearances on its next property read.
		''' </summary>
		Friend Sub InitControl(ByVal manager As UltraDockManager)
			' Reference comparison. Passing Nothing while the manager is already Nothing also
			' returns here without change.
			If manager Is Me.manager Then
				Return
			End If

			' Passing Nothing detaches the manager. Holders keep whatever Collection they were
			' last given, because only a non-Nothing manager re-points them.
			Me.manager = manager
		End Sub

		''' <summary>
		''' Copies every setting from source into this object. Clone uses it to build an unattached
		''' copy.
		''' </summary>
		Protected Friend Sub InitializeFrom(ByVal source As PaneSettings)
			' Reset runs first, so every member is back at its default before copying. Each member
			' the reset changes raises its own notification. When source is Nothing the method
			' stops here, and the object is left in its fully reset state.
			Me.Reset()

			If source Is Nothing Then
				Return
			End If

			' Holders
			If source.HasAppearance Then
				' Reading the property is what creates the holder, hooks its change handler and
				' binds it to the manager's Appearances collection. Without this read the holder
				' can still be Nothing, and the InitializeFrom call on the next line would throw a
				' NullReferenceException. The same read comes before every holder copy below.
				Dim unused As AppearanceBase = Me.Appearance
				' Hands the source's holder to this holder's InitializeFrom. This object keeps its
				' own holder instance and its own hook.
				Me.appearanceHolderValue.InitializeFrom(source.appearanceHolderValue)
			ElseIf Me.HasAppearance Then
				' When the source holds no appearance, a holder here that still reports one is
				' cleared, so both objects agree.
				Me.appearanceHolderValue.Reset()
			End If

			If source.HasActiveCaptionAppearance Then
				Dim unused As AppearanceBase = Me.ActiveCaptionAppearance
				' Same pattern as Appearance: the property read creates, hooks and binds the
				' holder before its InitializeFrom is called.
				Me.activeCaptionAppearanceHolder.InitializeFrom(source.activeCaptionAppearanceHolder)
			ElseIf Me.HasActiveCaptionAppearance Then
				Me.activeCaptionAppearanceHolder.Reset()
			End If

			If source.HasActivePaneAppearance Then
				Dim unused As AppearanceBase = Me.ActivePaneAppearance
				Me.activePaneAppearanceHolder.InitializeFrom(source.activePaneAppearanceHolder)
			ElseIf Me.HasActivePaneAppearance Then
				Me.activePaneAppearanceHolder.Reset()
			End If

			If source.HasActiveSlidingGroupAppearance Then
				Dim unused As AppearanceBase = Me.ActiveSlidingGroupAppearance
				' The copy order of the holders here differs from their declaration order. Each
				' holder is independent, so the order only affects the sequence of any
				' notifications their copies raise.
				Me.activeSlidingGroupAppearanceHolder.InitializeFrom(source.activeSlidingGroupAppearanceHolder)
			ElseIf Me.HasActiveSlidingGroupAppearance Then
				Me.activeSlidingGroupAppearanceHolder.Reset()
			End If

			If source.HasActiveTabAppearance Then
				Dim unused As AppearanceBase = Me.ActiveTabAppearance
				Me.activeTabAppearanceHolder.InitializeFrom(source.activeTabAppearanceHolder)
			ElseIf Me.HasActiveTabAppearance Then
				Me.activeTabAppearanceHolder.Reset()
			End If

			If source.HasCaptionAppearance Then
				Dim unused As AppearanceBase = Me.CaptionAppearance
				Me.captionAppearanceHolder.InitializeFrom(source.captionAppearanceHolder)
			ElseIf Me.HasCaptionAppearance Then
				Me.captionAppearanceHolder.Reset()
			End If

			If source.HasHotTrackingCaptionAppearance Then
				Dim unused As AppearanceBase = Me.HotTrackingCaptionAppearance
				Me.hotTrackingCaptionAppearanceHolder.InitializeFrom(source.hotTrackingCaptionAppearanceHolder)
			ElseIf Me.HasHotTrackingCaptionAppearance Then
				Me.hotTrackingCaptionAppearanceHolder.Reset()
			End If

			If source.HasHotTrackingSlidingGroupAppearance Then
				Dim unused As AppearanceBase = Me.HotTrackingSlidingGroupAppearance
				Me.hotTrackingSlidingGroupAppearanceHolder.InitializeFrom(source.hotTrackingSlidingGroupAppearanceHolder)
			ElseIf Me.HasHotTrackingSlidingGroupAppearance Then
				Me.hotTrackingSlidingGroupAppearanceHolder.Reset()
			End If

			If source.HasHotTrackingTabAppearance Then
				Dim unused As AppearanceBase = Me.HotTrackingTabAppearance
				Me.hotTrackingTabAppearanceHolder.InitializeFrom(source.hotTrackingTabAppearanceHolder)
			ElseIf Me.HasHotTrackingTabAppearance Then
				Me.hotTrackingTabAppearanceHolder.Reset()
			End If

			If source.HasPaneAppearance Then
				Dim unused As AppearanceBase = Me.PaneAppearance
				Me.paneAppearanceHolder.InitializeFrom(source.paneAppearanceHolder)
			ElseIf Me.HasPaneAppearance Then
				Me.paneAppearanceHolder.Reset()
			End If

			If source.HasSlidingGroupAppearance Then
				Dim unused As AppearanceBase = Me.SlidingGroupAppearance
				Me.slidingGroupAppearanceHolder.InitializeFrom(source.slidingGroupAppearanceHolder)
			ElseIf Me.HasSlidingGroupAppearance Then
				Me.slidingGroupAppearanceHolder.Reset()
			End If

			If source.HasTabAppearance Then
				Dim unused As AppearanceBase = Me.TabAppearance
				' The target's holder is bound to the target's own manager by the property read,
				' not to the source's manager.
				Me.tabAppearanceHolder.InitializeFrom(source.tabAppearanceHolder)
			ElseIf Me.HasTabAppearance Then
				Me.tabAppearanceHolder.Reset()
			End If


			If source.HasSelectedSlidingGroupAppearance Then
				Dim unused As AppearanceBase = Me.SelectedSlidingGroupAppearance
				Me.selectedSlidingGroupAppearanceHolder.InitializeFrom(source.selectedSlidingGroupAppearanceHolder)
			ElseIf Me.HasSelectedSlidingGroupAppearance Then
				Me.selectedSlidingGroupAppearanceHolder.Reset()
			End If

			If source.HasSelectedTabAppearance Then
				Dim unused As AppearanceBase = Me.SelectedTabAppearance
				Me.selectedTabAppearanceHolder.InitializeFrom(source.selectedTabAppearanceHolder)
			ElseIf Me.HasSelectedTabAppearance Then
				Me.selectedTabAppearanceHolder.Reset()
			End If


			' Enumerations
			Me.allowCloseValue = source.AllowClose
			' From here on, fields are assigned directly instead of through the properties. No
			' range or IsDefined checks run and no per-member notifications are raised for these
			' copies.
			Me.allowPinValue = source.AllowPin
			Me.allowDraggingValue = source.AllowDragging
			Me.allowFloatingValue = source.AllowFloating
			Me.allowMaximizeValue = source.AllowMaximize
			Me.allowMinimizeValue = source.AllowMinimize
			Me.allowResizeValue = source.AllowResize
			Me.allowDockBottomValue = source.AllowDockBottom
			Me.allowDockLeftValue = source.AllowDockLeft
			Me.allowDockRightValue = source.AllowDockRight
			Me.allowDockTopValue = source.AllowDockTop
			Me.showCaptionValue = source.ShowCaption
			Me.borderStyleCaptionValue = source.BorderStyleCaption
			Me.borderStylePaneValue = source.BorderStylePane

			' Value-types
			Me.paddingBottomValue = source.PaddingBottom
			' Padding and tab width are copied as stored, including -1, so the copy also leaves
			' unset any padding the source left unset.
			Me.paddingLeftValue = source.PaddingLeft
			Me.paddingTopValue = source.PaddingTop
			Me.paddingRightValue = source.PaddingRight
			Me.tabWidthValue = source.TabWidth

			Me.doubleClickActionValue = source.DoubleClickAction
			' Reads source's private field directly, which is possible because both objects are
			' PaneSettings.
			Me.canDisplayAsMdiChildValue = source.canDisplayAsMdiChildValue
			Me.allowDockAsTabValue = source.AllowDockAsTab

			' Tag is copied only when the source would serialize one. Otherwise it keeps the value
			' ResetTag left in place. The manager reference is never copied, so the target stays
			' bound to whatever manager it already had.
			If source.ShouldSerializeTag() Then
				' tagValue is a base-class field and is written directly, bypassing the Tag
				' property.
				Me.tagValue = source.Tag
			End If
		End Sub

		''' <summary>
		''' Works out which holder raised the change by comparing the source with each holder's
		''' RootAppearance, then re-raises it under that holder's property id. The first match wins.
		''' A source that matches none of these is passed to the base without a property id of its
		''' own.
		''' </summary>
		Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
			' Match up the appearances to our property enum.
			If Me.HasAppearance AndAlso propChange.Source Is Me.appearanceHolderValue.RootAppearance Then
				' The Has check comes first, so a holder that is Nothing is never dereferenced.
				Me.NotifyPropChange(PropertyIds.Appearance, propChange)
			ElseIf Me.HasActiveCaptionAppearance AndAlso propChange.Source Is Me.activeCaptionAppearanceHolder.RootAppearance Then
				Me.NotifyPropChange(PropertyIds.ActiveCaptionAppearance, propChange)
			ElseIf Me.HasActivePaneAppearance AndAlso propChange.Source Is Me.activePaneAppearanceHolder.RootAppearance Then
				' Example: a change whose Source is activePaneAppearanceHolder.RootAppearance
				' fails the Appearance and ActiveCaptionAppearance tests, matches here, and is
				' re-raised as PropertyIds.ActivePaneAppearance carrying the original propChange.
				Me.NotifyPropChange(PropertyIds.ActivePaneAppearance, propChange)
			ElseIf Me.HasActiveTabAppearance AndAlso propChange.Source Is Me.activeTabAppearanceHolder.RootAppearance Then
				Me.NotifyPropChange(PropertyIds.ActiveTabAppearance, propChange)
			ElseIf Me.HasCaptionAppearance AndAlso propChange.Source Is Me.captionAppearanceHolder.RootAppearance Then
				Me.NotifyPropChange(PropertyIds.CaptionAppearance, propChange)
			ElseIf Me.HasHotTrackingCaptionAppearance AndAlso propChange.Source Is Me.hotTrackingCaptionAppearanceHolder.RootAppearance Then
				Me.NotifyPropChange(PropertyIds.HotTrackingCaptionAppearance, propChange)
			ElseIf Me.HasHotTrackingTabAppearance AndAlso propChange.Source Is Me.hotTrackingTabAppearanceHolder.RootAppearance Then
				Me.NotifyPropChange(PropertyIds.HotTrackingTabAppearance, propChange)
			ElseIf Me.HasTabAppearance AndAlso propChange.Source Is Me.tabAppearanceHolder.RootAppearance Then
				' TabAppearance is tested before PaneAppearance, the reverse of their declaration
				' order. The order matters only if two holders share one RootAppearance, in which
				' case the earlier branch wins.
				Me.NotifyPropChange(PropertyIds.TabAppearance, propChange)
			ElseIf Me.HasPaneAppearance AndAlso propChange.Source Is Me.paneAppearanceHolder.RootAppearance Then
				Me.NotifyPropChange(PropertyIds.PaneAppearance, propChange)
			ElseIf Me.HasActiveSlidingGroupAppearance AndAlso propChange.Source Is Me.activeSlidingGroupAppearanceHolder.RootAppearance Then
				Me.NotifyPropChange(PropertyIds.ActiveSlidingGroupAppearance, propChange)
			ElseIf Me.HasHotTrackingSlidingGroupAppearance AndAlso propChange.Source Is Me.hotTrackingSlidingGroupAppearanceHolder.RootAppearance Then
				Me.NotifyPropChange(PropertyIds.HotTrackingSlidingGroupAppearance, propChange)
			ElseIf Me.HasSlidingGroupAppearance AndAlso propChange.Source Is Me.slidingGroupAppearanceHolder.RootAppearance Then
				Me.NotifyPropChange(PropertyIds.SlidingGroupAppearance, propChange)
			ElseIf Me.HasSelectedTabAppearance AndAlso propChange.Source Is Me.selectedTabAppearanceHolder.RootAppearance Then
				Me.NotifyPropChange(PropertyIds.SelectedTabAppearance, propChange)
			ElseIf Me.HasSelectedSlidingGroupAppearance AndAlso propChange.Source Is Me.selectedSlidingGroupAppearanceHolder.RootAppearance Then
				Me.NotifyPropChange(PropertyIds.SelectedSlidingGroupAppearance, propChange)
			End If

			' Always runs, whether or not a holder matched, so the base class sees every
			' sub-object change.
			MyBase.OnSubObjectPropChanged(propChange)
		End Sub

		''' <summary>
		''' The manager reference is cleared first. Then each holder is unhooked before being reset,
		''' so its Reset raises no further notifications through this object. The base OnDispose runs
		''' last, after every holder reference is dropped.
		''' </summary>
		Protected Overrides Sub OnDispose()
			' Dropping the manager first means that any holder getter reached afterwards no longer
			' re-points holders to the manager's Appearances.
			Me.manager = Nothing

			'----- Holders -------------------------------------------------

			' Dispose of Holders.
			If Not Me.activeCaptionAppearanceHolder Is Nothing Then
				' Unhooking before Reset keeps the holder's reset from re-entering
				' OnSubObjectPropChanged on an object that is being disposed.
				RemoveHandler Me.activeCaptionAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				' Reset clears the holder's content while it is unhooked. The reference is then
				' dropped, so HasActiveCaptionAppearance reads False from here on.
				Me.activeCaptionAppearanceHolder.Reset()
				Me.activeCaptionAppearanceHolder = Nothing
			End If

			If Not Me.activePaneAppearanceHolder Is Nothing Then
				RemoveHandler Me.activePaneAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				Me.activePaneAppearanceHolder.Reset()
				Me.activePaneAppearanceHolder = Nothing
			End If

			If Not Me.activeTabAppearanceHolder Is Nothing Then
				RemoveHandler Me.activeTabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				Me.activeTabAppearanceHolder.Reset()
				Me.activeTabAppearanceHolder = Nothing
			End If

			If Not Me.captionAppearanceHolder Is Nothing Then
				RemoveHandler Me.captionAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				Me.captionAppearanceHolder.Reset()
				Me.captionAppearanceHolder = Nothing
			End If

			If Not Me.hotTrackingCaptionAppearanceHolder Is Nothing Then
				RemoveHandler Me.hotTrackingCaptionAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				Me.hotTrackingCaptionAppearanceHolder.Reset()
				Me.hotTrackingCaptionAppearanceHolder = Nothing
			End If

			If Not Me.hotTrackingTabAppearanceHolder Is Nothing Then
				RemoveHandler Me.hotTrackingTabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				Me.hotTrackingTabAppearanceHolder.Reset()
				Me.hotTrackingTabAppearanceHolder = Nothing
			End If

			If Not Me.paneAppearanceHolder Is Nothing Then
				RemoveHandler Me.paneAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				Me.paneAppearanceHolder.Reset()
				Me.paneAppearanceHolder = Nothing
			End If

			If Not Me.tabAppearanceHolder Is Nothing Then
				RemoveHandler Me.tabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				Me.tabAppearanceHolder.Reset()
				Me.tabAppearanceHolder = Nothing
			End If

			If Not Me.slidingGroupAppearanceHolder Is Nothing Then
				RemoveHandler Me.slidingGroupAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				Me.slidingGroupAppearanceHolder.Reset()
				Me.slidingGroupAppearanceHolder = Nothing
			End If

			If Not Me.activeSlidingGroupAppearanceHolder Is Nothing Then
				RemoveHandler Me.activeSlidingGroupAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				Me.activeSlidingGroupAppearanceHolder.Reset()
				Me.activeSlidingGroupAppearanceHolder = Nothing
			End If

			If Not Me.hotTrackingSlidingGroupAppearanceHolder Is Nothing Then
				RemoveHandler Me.hotTrackingSlidingGroupAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				Me.hotTrackingSlidingGroupAppearanceHolder.Reset()
				Me.hotTrackingSlidingGroupAppearanceHolder = Nothing
			End If

			' The main Appearance holder is released after the state-specific ones, following the
			' same unhook, reset and release sequence.
			If Not Me.appearanceHolderValue Is Nothing Then
				RemoveHandler Me.appearanceHolderValue.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				Me.appearanceHolderValue.Reset()
				Me.appearanceHolderValue = Nothing
			End If

			If Not Me.selectedTabAppearanceHolder Is Nothing Then
				RemoveHandler Me.selectedTabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				Me.selectedTabAppearanceHolder.Reset()
				Me.selectedTabAppearanceHolder = Nothing
			End If

			If Not Me.selectedSlidingGroupAppearanceHolder Is Nothing Then
				RemoveHandler Me.selectedSlidingGroupAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				Me.selectedSlidingGroupAppearanceHolder.Reset()
				Me.selectedSlidingGroupAppearanceHolder = Nothing
			End If

			' Runs after this class's own cleanup, so base disposal sees every holder field
			' already set to Nothing.
			MyBase.OnDispose()
		End Sub

		''' <summary>
		''' Empty hook for subclasses to add their own entries. It is called at the end of
		''' ISerializable_GetObjectData.
		''' </summary>
		Protected Overridable Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
		End Sub

		''' <summary>
		''' Empty hook for subclasses. It is called after all holder handlers have been re-hooked.
		''' </summary>
		Protected Overridable Sub OnDeserialization(ByVal sender As Object)
		End Sub

		''' <summary>
		''' Runs after the whole graph is deserialized. The deserialization constructor assigns
		''' holders without AddHandler, so without this step, appearance changes on loaded settings
		''' would not raise SubObjectPropChanged notifications. The manager is still Nothing here
		''' until InitControl is called.
		''' </summary>
		Private Sub IDeserializationCallback_OnDeserialization(ByVal sender As Object) Implements IDeserializationCallback.OnDeserialization
			' Hook into the holders for deserialized objects.
			If Not Me.activeCaptionAppearanceHolder Is Nothing Then
				' A hook is added only for a holder the constructor actually created from an
				' entry. Holders without an entry stay Nothing and are hooked later by their
				' getter or setter, if they are ever created.
				AddHandler Me.activeCaptionAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If

			If Not Me.activePaneAppearanceHolder Is Nothing Then
				AddHandler Me.activePaneAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If

			If Not Me.activeTabAppearanceHolder Is Nothing Then
				AddHandler Me.activeTabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If

			If Not Me.captionAppearanceHolder Is Nothing Then
				AddHandler Me.captionAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If

			If Not Me.hotTrackingCaptionAppearanceHolder Is Nothing Then
				AddHandler Me.hotTrackingCaptionAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If

			If Not Me.hotTrackingTabAppearanceHolder Is Nothing Then
				AddHandler Me.hotTrackingTabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If

			If Not Me.paneAppearanceHolder Is Nothing Then
				AddHandler Me.paneAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If

			If Not Me.tabAppearanceHolder Is Nothing Then
				AddHandler Me.tabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If

			If Not Me.slidingGroupAppearanceHolder Is Nothing Then
				AddHandler Me.slidingGroupAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If

			If Not Me.activeSlidingGroupAppearanceHolder Is Nothing Then
				AddHandler Me.activeSlidingGroupAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If

			If Not Me.hotTrackingSlidingGroupAppearanceHolder Is Nothing Then
				AddHandler Me.hotTrackingSlidingGroupAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If

			' The main Appearance holder is hooked like the rest, so after loading its changes
			' re-raise as PropertyIds.Appearance.
			If Not Me.appearanceHolderValue Is Nothing Then
				AddHandler Me.appearanceHolderValue.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If

			If Not Me.selectedSlidingGroupAppearanceHolder Is Nothing Then
				AddHandler Me.selectedSlidingGroupAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If

			If Not Me.selectedTabAppearanceHolder Is Nothing Then
				AddHandler Me.selectedTabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If


			' Subclasses get their deserialization callback only after every holder handler is
			' hooked.
			Me.OnDeserialization(sender)
		End Sub

#End Region 'Methods

	End Class 'PaneSettings

#End Region ' PaneSettings

End Namespace
