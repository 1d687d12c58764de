#Region " Imports "
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Shared
#End Region

Namespace Infragistics.Win.UltraWinTabs
#Region " TabInfo class "

	''' <summary>
	''' Holds the all of the necessary information for either the tabs, the settings and/or the <see cref="TabsUIElement"/>.
	''' </summary>
	<TypeConverter(GetType(ExpandableObjectConverter))> _
	Public Class TabInfo
		Inherits TabManager
		Implements ITabProvider

#Region " Private "

		''' <summary>
		''' -1 marks "no tab". Any index outside 0 to Count - 1 is treated as no tab.
		''' </summary>
		Private Const DefaultIndex As Integer = -1

		Private selectedIndex As Integer = DefaultIndex
		Private firstDisplayedIndex As Integer = DefaultIndex

		Private _settings As TabSettings = Nothing
		Private _tabs As TabItemsCollection = Nothing

		' Size of the area available to the tabs, used for resolving the size of the 
		' <see cref="TabItem"/>.
		'
		Private _availableSize As Size = Size.Empty

		Private _control As Control = Nothing
		Private _baseFont As Font = Nothing

#End Region

#Region " Constructor/Destructor "

		''' <summary>
		''' Initializes a new <see cref="TabInfo"/> class.
		''' </summary>
		Public Sub New()
			MyBase.New(Nothing)
		End Sub

#End Region

#Region " ITabProvider Interface "

#Region " Properties "

		Private ReadOnly Property ITabProvider_AllowTabMoving() As Boolean Implements ITabProvider.AllowTabMoving
			Get
				' Tab moving is allowed only at design time, when the associated control is sited
				' in a designer. With no control or no site the result is False.
				Dim designMode As Boolean = Me.AssociatedControl IsNot Nothing AndAlso
					Me.AssociatedControl.Site IsNot Nothing AndAlso Me.AssociatedControl.Site.DesignMode

				' return whether or not this is DesignMode, if not return false.
				'
				Return designMode
			End Get
		End Property

		''' <summary>
		''' These members read _settings directly rather than through Settings. They rely on
		''' Settings having been read or assigned first, because the Settings getter is what creates
		''' the object.
		''' </summary>
		Private ReadOnly Property ITabProvider_AutoSelect() As Boolean Implements ITabProvider.AutoSelect
			Get
				Return Me._settings.AutoSelectResolved
			End Get
		End Property

		Private ReadOnly Property ITabProvider_AutoSelectDelay() As Integer Implements ITabProvider.AutoSelectDelay
			Get
				Return Me._settings.AutoSelectDelay
			End Get
		End Property

		Private ReadOnly Property ITabProvider_HotkeyPrefix() As System.Drawing.Text.HotkeyPrefix Implements ITabProvider.HotkeyPrefix
			Get
				Return Me._settings.HotkeyPrefix
			End Get
		End Property

		Private ReadOnly Property ITabProvider_HotTrack() As Boolean Implements ITabProvider.HotTrack
			Get
				Return Me._settings.HotTracking
			End Get
		End Property

		Private ReadOnly Property ITabProvider_ImageList() As System.Windows.Forms.ImageList Implements ITabProvider.ImageList
			Get
				Return Me._settings.ImageList
			End Get
		End Property

		Private ReadOnly Property ITabProvider_ImageSize() As System.Drawing.Size Implements ITabProvider.ImageSize
			Get
				Return Me._settings.ImageSize
			End Get
		End Property

		Private ReadOnly Property ITabProvider_ImageTransparentColor() As System.Drawing.Color Implements ITabProvider.ImageTransparentColor
			Get
				' The transparent color is fixed here and is not taken from the settings.
				Return Color.Transparent
			End Get
		End Property

		Private ReadOnly Property ITabProvider_InterRowSpacing() As DefaultableInteger Implements ITabProvider.InterRowSpacing
			Get
				Return DefaultableInteger.Default
			End Get
		End Property

		Private ReadOnly Property ITabProvider_InterTabSpacing() As DefaultableInteger Implements ITabProvider.InterTabSpacing
			Get
				Return Me._settings.InterTabSpacing
			End Get
		End Property

		Private ReadOnly Property ITabProvider_MaxAvailableTabAreaSize() As System.Drawing.Size Implements ITabProvider.MaxAvailableTabAreaSize
			Get
				Return Me.AvailableSize
			End Get
		End Property

		Private ReadOnly Property ITabProvider_MaxTabWidth() As Integer Implements ITabProvider.MaxTabWidth
			Get
				Return Me._settings.MaxTabWidth
			End Get
		End Property

		Private ReadOnly Property ITabProvider_MaxVisibleTabRows() As Integer Implements ITabProvider.MaxVisibleTabRows
			Get
				' Layout is always a single row, which matches the SingleRow values returned by
				' TabLayoutStyle.
				Return 1
			End Get
		End Property

		Private ReadOnly Property ITabProvider_MinTabWidth() As Integer Implements ITabProvider.MinTabWidth
			Get
				Return 0
			End Get
		End Property

		Private ReadOnly Property ITabProvider_MultiRowSelectionStyle() As MultiRowSelectionStyle Implements ITabProvider.MultiRowSelectionStyle
			Get
				Return MultiRowSelectionStyle.SwapRow
			End Get
		End Property

		Private ReadOnly Property ITabProvider_ScaleImages() As ScaleImage Implements ITabProvider.ScaleImages
			Get
				Return Me._settings.ScaleImages
			End Get
		End Property

		Private ReadOnly Property ITabProvider_ScrollButtons() As TabScrollButtons Implements ITabProvider.ScrollButtons
			Get
				Return Me._settings.ScrollButtons
			End Get
		End Property

		Private ReadOnly Property ITabProvider_ScrollButtonTypes() As ScrollButtonTypes Implements ITabProvider.ScrollButtonTypes
			Get
				Return ScrollButtonTypes.NextPrevious
			End Get
		End Property

		Private ReadOnly Property ITabProvider_ScrollArrowStyle() As ScrollArrowStyle Implements ITabProvider.ScrollArrowStyle
			Get
				Return Me._settings.ScrollArrowStyle
			End Get
		End Property

		Private ReadOnly Property ITabProvider_ScrollButtonStyle() As UIElementButtonStyle Implements ITabProvider.ScrollButtonStyle
			Get
				Return Me._settings.ButtonStyle
			End Get
		End Property

		Private ReadOnly Property ITabProvider_ScrollTrackExtent() As Integer Implements ITabProvider.ScrollTrackExtent
			Get
				Return 0
			End Get
		End Property

		Private ReadOnly Property ITabProvider_ShowButtonSeparators() As Boolean Implements ITabProvider.ShowButtonSeparators
			Get
				Return Me._settings.ShowButtonSeparators
			End Get
		End Property

		Private ReadOnly Property ITabProvider_ShowCloseButton() As Boolean Implements ITabProvider.ShowCloseButton
			Get
				Return Me._settings.ShowCloseButton
			End Get
		End Property

		Private ReadOnly Property ITabProvider_ShowFocus() As Boolean Implements ITabProvider.ShowFocus
			Get
				Return False
			End Get
		End Property

		Private ReadOnly Property ITabProvider_ShowToolTips() As Boolean Implements ITabProvider.ShowToolTips
			Get
				Return Me._settings.ShowToolTips
			End Get
		End Property

		Private ReadOnly Property ITabProvider_Style() As Infragistics.Win.UltraWinTabs.TabStyle Implements ITabProvider.Style
			Get
				Return Me._settings.TabStyleResolved
			End Get
		End Property

		Private ReadOnly Property ITabProvider_TabButtonStyle() As UIElementButtonStyle Implements ITabProvider.TabButtonStyle
			Get
				Return Me._settings.TabButtonStyle
			End Get
		End Property

		Private ReadOnly Property ITabProvider_TabLayoutStyle() As TabLayoutStyle Implements ITabProvider.TabLayoutStyle
			Get
				Dim layoutStyle As TabLayoutStyle

				' Translate the new TabSizing into new enums
				'
				Select Case Me._settings.TabSizingResolved

					Case TabSizing.Fixed
						layoutStyle = TabLayoutStyle.SingleRowFixed

					Case TabSizing.Justified
						layoutStyle = TabLayoutStyle.SingleRowJustified

					Case TabSizing.AutoSize
						layoutStyle = TabLayoutStyle.SingleRowAutoSize

					Case TabSizing.Compressed
						layoutStyle = TabLayoutStyle.SingleRowCompressed

					Case TabSizing.TabsPerRow
						layoutStyle = TabLayoutStyle.SingleRowTabsPerRow

					Case TabSizing.SizeToFit
						layoutStyle = TabLayoutStyle.SingleRowSizeToFit

					Case Else
						Debug.Assert(False)
						layoutStyle = TabLayoutStyle.SingleRowAutoSize
				End Select

				Return layoutStyle
			End Get
		End Property

		Private ReadOnly Property ITabProvider_TabOrientation() As TabOrientation Implements ITabProvider.TabOrientation
			Get
				Dim orientation As Infragistics.Win.UltraWinTabs.TabOrientation

				' Top, and any other location value, maps to TopLeft.
				Select Case Me._settings.TabLocation
					Case Infragistics.Win.UltraWinTabs.TabLocation.Bottom
						orientation = Infragistics.Win.UltraWinTabs.TabOrientation.BottomLeft
					Case Infragistics.Win.UltraWinTabs.TabLocation.Left
						orientation = Infragistics.Win.UltraWinTabs.TabOrientation.LeftBottom
					Case Infragistics.Win.UltraWinTabs.TabLocation.Right
						orientation = Infragistics.Win.UltraWinTabs.TabOrientation.RightTop
					Case Else
						orientation = Infragistics.Win.UltraWinTabs.TabOrientation.TopLeft
				End Select

				Return orientation
			End Get
		End Property

		Private ReadOnly Property ITabProvider_TabPadding() As System.Drawing.Size Implements ITabProvider.TabPadding
			Get
				Return Me._settings.Padding
			End Get
		End Property

		Private ReadOnly Property ITabProvider_Tabs() As System.Collections.IList Implements ITabProvider.Tabs
			Get
				Return Me.Tabs
			End Get
		End Property

		Private ReadOnly Property ITabProvider_TabSize() As System.Drawing.Size Implements ITabProvider.TabSize
			Get
				Return New Size(Me._settings.TabWidth, Me._settings.TabHeight)
			End Get
		End Property

		Private ReadOnly Property ITabProvider_TabsPerRow() As Integer Implements ITabProvider.TabsPerRow
			Get
				Return Me._settings.TabsPerRow
			End Get
		End Property

		Private ReadOnly Property ITabProvider_TextOrientation() As TextOrientation Implements ITabProvider.TextOrientation
			Get
				' The enum conversion goes by underlying value, so CaptionOrientation and
				' TextOrientation members must keep matching numbers.
				Return CType(Me._settings.CaptionOrientation, Infragistics.Win.UltraWinTabs.TextOrientation)
			End Get
		End Property

		Private ReadOnly Property ITabProvider_VisibleTabsCount() As Integer Implements ITabProvider.VisibleTabsCount
			Get
				Return Me.Tabs.VisibleItemsCount
			End Get
		End Property

#End Region

#Region " Methods "

		Private Function ITabProvider_CreateMetricsFont() As System.Drawing.Font Implements ITabProvider.CreateMetricsFont
			' The metrics font falls back from BaseFont to the associated control's font, then to
			' Control.DefaultFont, so it is never Nothing.
			Dim metricsFont As Font = Me._baseFont

			If metricsFont Is Nothing AndAlso Not Me.AssociatedControl Is Nothing Then
				metricsFont = Me.AssociatedControl.Font
			End If

			If metricsFont Is Nothing Then
				metricsFont = System.Windows.Forms.Control.DefaultFont
			End If

			' A clone is returned, so the caller gets its own Font; disposing it leaves the shared
			' font untouched.
			Return TryCast(metricsFont.Clone(), Font)
		End Function

		Private Sub ITabProvider_ResolveClientAreaAppearance(ByRef appearance As AppearanceData, _
			ByRef requestedProps As AppearancePropFlags) Implements ITabProvider.ResolveClientAreaAppearance

			' The client area and the default appearance both resolve from the tab area
			' appearance.
			Me.ResolveTabItemAreaAppearance(appearance, requestedProps)

		End Sub

		Private Sub ITabProvider_ResolveDefaultAppearance(ByRef appearance As AppearanceData, _
			ByRef requestedProps As AppearancePropFlags) Implements ITabProvider.ResolveDefaultAppearance

			Me.ResolveTabItemAreaAppearance(appearance, requestedProps)

		End Sub

		Private Sub ITabProvider_ResolveScrollButtonAppearance(ByRef appearance As AppearanceData, _
			ByRef requestedProps As AppearancePropFlags) Implements ITabProvider.ResolveScrollButtonAppearance
			' No opp
		End Sub

		Private Sub ITabProvider_ResolveScrollTrackAppearance(ByRef appearance As AppearanceData, _
			ByRef requestedProps As AppearancePropFlags) Implements ITabProvider.ResolveScrollTrackAppearance
			' No opp
		End Sub

		''' <summary>
		''' Hot is added only when hot tracking is on and the tab is the hot-tracked one. Active is
		''' never set here.
		''' </summary>
		Private Function ITabProvider_GetTabItemState(ByVal tab As ITabItem) As TabState Implements ITabProvider.GetTabItemState
			Dim state As TabState = TabState.Normal

			' Add in hot state if it applies.
			'
			If Me.Settings.HotTracking AndAlso tab Is Me.HotTrackTabItem Then
				state = state Or TabState.Hot
			End If

			If Me.SelectedTabItem Is tab Then
				state = state Or TabState.Selected
			End If

			Return state
		End Function

		Private Function ITabProvider_GetMarshallingControl() As System.Windows.Forms.Control Implements ITabProvider.GetMarshallingControl
			Return Me._control
		End Function

		Private Function ITabProvider_GetTabParentAccessibleObject() As System.Windows.Forms.AccessibleObject Implements ITabProvider.GetTabParentAccessibleObject
			' Requires an associated control; returns Nothing when that control is not accessible.
			If Me._control.IsAccessible Then
				Return Me._control.AccessibilityObject
			End If

			Return Nothing
		End Function

#End Region

#End Region

#Region " Properties "

		''' <summary>
		''' Gets/Sets the <see cref="TabSettings"/> object.
		''' </summary>
		<LocalizedCategory("LC_Appearance")> _
		<LocalizedDescription("LD_TabInfo_P_Settings")> _
		Public Property Settings() As TabSettings
			Get
				' Created and subscribed lazily on first read, so reading Settings after it was
				' set to Nothing yields a new default object.
				If Me._settings Is Nothing Then
					Me._settings = New TabSettings

					AddHandler Me._settings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				Return Me._settings
			End Get
			Set(ByVal value As TabSettings)
				If Me._settings Is value Then
					Exit Property
				End If

				' The old settings are unsubscribed before the swap, so their later changes no
				' longer reach this object.
				If Not Me._settings Is Nothing Then
					RemoveHandler Me._settings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				Me._settings = value

				If Not Me._settings Is Nothing Then
					AddHandler Me._settings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				Me.NotifyPropChange(TabPropertyIds.Settings)
			End Set
		End Property

		''' <summary>
		''' Returns true if the <see cref="Settings"/> should be serialized. This method is called by the serialization code gen to determine if
		''' the property should be serialized.
		''' </summary>
		Public Function ShouldSerializeSettings() As Boolean

			' Checks the field rather than Settings, so asking about serialization never creates a
			' settings object.
			Return Not (Me._settings Is Nothing) AndAlso Me._settings.ShouldSerialize()
		End Function

		''' <summary>
		''' Resets <see cref="Settings"/> to its default state and causes a repaint if necessary.
		''' </summary>
		Public Sub ResetSettings()
			If Me._settings Is Nothing Then
				Exit Sub
			End If

			Me._settings.Reset()

			Me.NotifyPropChange(TabPropertyIds.Settings)
		End Sub

		''' <summary>
		''' Gets the collection of <see cref="TabItem"/>'s.
		''' </summary>
		<LocalizedCategory("LC_Collection"), LocalizedDescription("LD_TabInfo_P_Tabs")> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public ReadOnly Property Tabs() As TabItemsCollection
			Get
				If Me._tabs Is Nothing Then
					Me._tabs = New TabItemsCollection(Me)

					AddHandler Me._tabs.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				Return Me._tabs
			End Get
		End Property

		''' <summary>
		''' Returns true if the <see cref="Tabs"/> should be serialized. This method is called by the serialization code gen to determine if
		''' the property should be serialized.
		''' </summary>
		Public Function ShouldSerializeTabs() As Boolean
			' An empty or never-created collection is not serialized.
			Return Not (Me._tabs Is Nothing) AndAlso Me._tabs.Count > 0
		End Function

		''' <summary>
		''' Resets <see cref="Tabs"/> to its default state and causes a repaint if necessary.
		''' </summary>
		Public Sub ResetTabs()
			If Not Me._tabs Is Nothing Then
				' Clear raises the change notification itself.
				Me._tabs.Clear()
			End If
		End Sub

		''' <summary>
		''' Gets/sets the size of the 'tab area'.  This is the area remaining after the scroll
		''' buttons and the additional <see cref="TabItem"/>'s are displayed in the scroll track.
		''' </summary>
		<Browsable(False), EditorBrowsable(EditorBrowsableState.Advanced), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Property AvailableSize() As Size
			Get
				Return Me._availableSize
			End Get
			Set(ByVal value As Size)
				' An unchanged size returns early, so no re-layout is requested.
				If Me._availableSize = value Then
					Exit Property
				End If

				Me._availableSize = value

				Me.Dirty(True, False, True)
			End Set
		End Property

		''' <summary>
		''' Gets or sets to the <see cref="Control"/> with which this <see cref="TabInfo"/>
		''' is associated.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
		Public Property AssociatedControl() As Control
			Get
				Return Me._control
			End Get
			Set(ByVal value As Control)
				If Me._control Is value Then
					Exit Property
				End If

				Me._control = value

				' The metrics font falls back to the control's font, so a different control
				' invalidates the cached font.
				Me.DirtyFont()
			End Set
		End Property

		''' <summary>
		''' Gets/sets the metrics font to use when measuring text dimensions.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
		Public Property BaseFont() As Font
			Get
				Return Me._baseFont
			End Get
			Set(ByVal value As Font)
				If Me._baseFont Is value Then
					Exit Property
				End If

				Me._baseFont = value

				' BaseFont is the first choice of CreateMetricsFont, so changing it dirties the
				' font.
				Me.DirtyFont()
			End Set
		End Property

#End Region

#Region " Methods "

		''' <summary>
		''' Returns the first visible <see cref="TabItem"/>.
		''' </summary>
		''' <param name="ensureTabIsEnabled">If true will return the first enabled and visible tab.</param>
		Public Function GetFirstVisibleTab(ByVal ensureTabIsEnabled As Boolean) As ITabItem
			Dim tab As ITabItem

			For i As Integer = 0 To Me.Tabs.Count - 1
				tab = Me.Tabs(i)

				' Make sure the tab is visible
				'
				If ensureTabIsEnabled AndAlso Not tab.Enabled Then
					Continue For
				End If

				If tab.Visible Then
					Return tab
				End If
			Next

			Return Nothing
		End Function

		''' <summary>
		''' Returns the last visible <see cref="TabItem"/>.
		''' </summary>
		''' <param name="ensureTabIsEnabled">If true will return the last enabled and visible tab.</param>
		Public Function GetLastVisibleTab(ByVal ensureTabIsEnabled As Boolean) As ITabItem
			Dim tab As ITabItem

			For i As Integer = Me.Tabs.Count - 1 To 0 Step -1
				tab = Me.Tabs(i)

				' Make sure the tab is visible
				'
				If ensureTabIsEnabled AndAlso Not tab.Enabled Then
					Continue For
				End If

				If tab.Visible Then
					Return tab
				End If
			Next

			Return Nothing
		End Function

		''' <summary>
		''' Returns the next visible <see cref="TabItem"/>.
		''' </summary>
		''' <param name="tab">The first tab after which to inspect.</param>
		''' <param name="ensureTabIsEnabled">If true will return the next enabled and visible tab.</param>
		Public Function GetNextVisibleTab(ByVal tab As ITabItem, ByVal ensureTabIsEnabled As Boolean) As ITabItem
			If tab Is Nothing Then
				Return Nothing
			End If

			Dim tabIndex As Integer = Me.Tabs.IndexOf(tab)

			' A tab that is not in the collection yields Nothing, as does a tab with no qualifying
			' tab after it.
			If tabIndex >= 0 Then
				Dim nextTab As ITabItem

				For i As Integer = tabIndex + 1 To Me.Tabs.Count - 1
					nextTab = Me.Tabs(i)

					' Make sure the tab is visible
					'
					If ensureTabIsEnabled AndAlso Not nextTab.Enabled Then
						Continue For
					End If

					If nextTab.Visible Then
						Return nextTab
					End If
				Next
			End If

			Return Nothing
		End Function

		''' <summary>
		''' Returns the previous visible <see cref="TabItem"/>.
		''' </summary>
		''' <param name="tab">The first tab before which to inspect.</param>
		''' <param name="ensureTabIsEnabled">If true will return the previous enabled and visible tab.</param>
		Public Function GetPreviousVisibleTab(ByVal tab As ITabItem, ByVal ensureTabIsEnabled As Boolean) As ITabItem
			If tab Is Nothing Then
				Return Nothing
			End If

			Dim tabIndex As Integer = Me.Tabs.IndexOf(tab)

			If tabIndex >= 0 Then
				Dim previousTab As ITabItem

				For i As Integer = tabIndex - 1 To 0 Step -1
					previousTab = Me.Tabs(i)

					' Make sure the tab is visible
					'
					If ensureTabIsEnabled AndAlso Not previousTab.Enabled Then
						Continue For
					End If

					If previousTab.Visible Then
						Return previousTab
					End If
				Next
			End If

			Return Nothing
		End Function

		''' <summary>
		''' Resolves the <see cref="AppearanceData"/> with the <see cref="TabSettings.TabAreaAppearance"/>.
		''' </summary>
		''' <param name="appearance"><see cref="AppearanceData"/> to resolve.</param>
		''' <param name="requestedProps"><see cref="AppearancePropFlags"/> of the <paramref name="appearance"/> object.</param>
		Public Overridable Sub ResolveTabItemAreaAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

			' Only merge if the control has an associated appearance to merge with.
			'
			If Me.Settings.HasTabAreaAppearance Then
				Me.Settings.TabAreaAppearance.MergeData(appearance, requestedProps)
			End If
		End Sub

		''' <summary>
		''' Resets the <see cref="Tabs"/> and <see cref="Settings"/> to there default state.  Used in serialization code.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub Reset()
			If Not Me._settings Is Nothing Then
				Me._settings.Reset()
			End If

			If Not Me._tabs Is Nothing Then
				Me._tabs.Clear()
			End If

			' These setters return early on unchanged values, so a second Reset leaves them with
			' nothing to do.
			Me.AssociatedControl = Nothing
			Me.BaseFont = Nothing
			Me.AvailableSize = Size.Empty
		End Sub

		''' <summary>
		''' Returns true if the <see cref="Settings"/> or <see cref="Tabs"/> should be serialized. This method is called by the serialization code gen to determine if
		''' the property should be serialized.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Function ShouldSerialize() As Boolean
			' The Tag also counts, so a TabInfo with only a Tag set is still serialized.
			Return Me.ShouldSerializeSettings() OrElse _
					Me.ShouldSerializeTabs() OrElse _
					Me.ShouldSerializeTag()
		End Function

		''' <summary>
		''' Selects the <see cref="TabItem"/> based on the specified direction.  
		''' This method insures that the tab that is selected is both, visible and enabled.
		''' </summary>
		''' <param name="direction">Specifies which tab to select.</param>
		Public Sub SelectTab(ByVal direction As SelectTabDirection)
			Dim tab As ITabItem = Me.SelectedTabItem

			' Make sure there is a selected tab.
			'
			If tab Is Nothing Then
				' With no selection, every direction starts from the first visible, enabled tab.
				direction = SelectTabDirection.FirstVisibleTab
			End If

			' When no qualifying tab is found, the selection becomes Nothing; e.g. NextVisibleTab
			' on the last enabled tab clears it.
			Select Case direction
				Case SelectTabDirection.FirstVisibleTab
					Me.SelectedTabItem = Me.GetFirstVisibleTab(True)

				Case SelectTabDirection.LastVisibleTab
					Me.SelectedTabItem = Me.GetLastVisibleTab(True)

				Case SelectTabDirection.NextVisibleTab
					Me.SelectedTabItem = Me.GetNextVisibleTab(tab, True)

				Case SelectTabDirection.PreviousVisibleTab
					Me.SelectedTabItem = Me.GetPreviousVisibleTab(tab, True)

			End Select
		End Sub

		''' <summary>
		''' Sorts the <see cref="Tabs"/> according to the specified comparer.
		''' </summary>
		Public Sub Sort(ByVal comparer As IComparer)
			' Sorting goes through the collection's Friend Sort, which raises no change
			' notification.
			Me.Tabs.Sort(comparer)
		End Sub

#End Region

#Region " Overrides "

		''' <summary>
		''' Called when a 'sub' object has its property changed.
		''' </summary>
		''' <param name="propChange"><see cref="PropChangeInfo"/></param>
		Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
			' A change of tab sizing can move tabs out of view, so the items in view are verified
			' before the layout is dirtied.
			If propChange.FindPropId(TabPropertyIds.TabSizing) IsNot Nothing Then
				Me.VerifyAllItemsInView()
			End If

			Me.Dirty(True, False, False)

			If Me._tabs Is propChange.Source Then

				' No trigger means the collection itself changed rather than a property of one of
				' its tabs. Only such direct changes get the wider Dirty call.
				If propChange.Trigger Is Nothing Then
					Me.Dirty(True, True, True)
				End If

				Me.NotifyPropChange(TabPropertyIds.Tabs, propChange)
			ElseIf Me._settings Is propChange.Source Then

				If propChange.Trigger Is Nothing Then
					Me.Dirty(True, False, True)
				End If

				Me.NotifyPropChange(TabPropertyIds.Settings, propChange)
			End If

			' Calls base method.
			'
			MyBase.OnSubObjectPropChanged(propChange)
		End Sub

#End Region

#Region " Utility "

		Private Sub SynchronizeSelectedTab()
			' Make sure the index is in valid
			'
			If Me.selectedIndex >= 0 AndAlso Me.selectedIndex < Me.Tabs.Count Then
				Me.SelectedTabItem = Me.Tabs(Me.selectedIndex)
			Else
				Me.SelectedTabItem = Nothing
			End If
		End Sub

		Private Sub SynchronizeFirstDisplayedTab()
			' Make sure the index is in valid
			'
			If Me.firstDisplayedIndex >= 0 AndAlso Me.firstDisplayedIndex < Me.Tabs.Count Then
				Me.FirstDisplayedTabItem = Me.Tabs(Me.firstDisplayedIndex)
			Else
				Me.FirstDisplayedTabItem = Nothing
			End If
		End Sub

#End Region

	End Class

#End Region

#Region " TabItemButtonUIElement class "

	''' <summary>
	''' Toggle-button element that draws one tab and forwards its mouse, click, double-click and
	''' hover input to the owning TabManager. It also runs the delayed auto-select timer while the
	''' mouse rests on the tab.
	''' </summary>
	Public Class TabItemButtonUIElement
		Inherits ImageAndTextButtonExUIElement

#Region " Private "

		Private _tabItem As ITabItem = Nothing
		Private _tabManager As TabManager = Nothing

		''' <summary>
		''' Non-null only while an auto-select delay is pending; StopTimer disposes it and sets it
		''' back to Nothing.
		''' </summary>
		Private _timer As System.Windows.Forms.Timer = Nothing

#End Region

#Region " Constructor/Destructor "

		''' <summary>
		''' Initializes a new <see cref="TabItemButtonUIElement"/> class.
		''' </summary>
		''' <param name="parent"><see cref="Infragistics.Win.UltraWinTabs.TabsUIElement"/></param>
		''' <param name="tab"><see cref="TabItem"/></param>
		''' <param name="tabManager"><see cref="TabManager"/></param>
		Public Sub New(ByVal parent As UIElement, ByVal tab As ITabItem, ByVal tabManager As TabManager)
			MyBase.New(parent)

			Me._tabManager = tabManager

			Me.TabItem = tab
			' As a two-state toggle, a click changes the check state, and OnCheckStateChange turns
			' that change into a tab selection.
			Me.ButtonType = UIElementButtonType.Toggle
			Me.ThreeState = False
		End Sub

#End Region

#Region " Properties "

		''' <summary>
		''' Gets/sets the <see cref="TabItem"/> for this <see cref="TabItemButtonUIElement"/>.
		''' </summary>
		Public Property TabItem() As ITabItem
			Get
				Return Me._tabItem
			End Get
			Set(ByVal value As ITabItem)
				If Me._tabItem Is value Then
					Exit Property
				End If

				Me._tabItem = value

				' sets the PrimaryContext to the TabItem
				'
				Me.PrimaryContext = value

				' dirties all of the child elements
				'
				If Not Me.IsDrawing Then
					Me.DirtyChildElements()
				End If
			End Set
		End Property

		''' <summary>
		''' Gets a reference to the owner <see cref="TabManager"/>.
		''' </summary>
		Public ReadOnly Property TabManager() As TabManager
			Get
				Return Me._tabManager
			End Get
		End Property

		''' <summary>
		''' Returns the <see cref="TabProvider.TabButtonStyle"/> of the <see cref="TabItem"/>.
		''' </summary>
		Public Overrides ReadOnly Property ButtonStyle() As UIElementButtonStyle
			Get
				Return Me._tabManager.TabProvider.TabButtonStyle
			End Get
		End Property

		''' <summary>
		''' Gets whether button capture should be aborted if the user presses the ESC key.
		''' </summary>
		Public Overrides ReadOnly Property CancelCaptureOnEscape() As Boolean
			Get
				' Pressing Escape does not end mouse capture on a tab button.
				Return False
			End Get
		End Property

		''' <summary>
		''' Overridden. Will return true. Indicate that this element is interested in receiving MouseHover messages
		''' </summary>
		Protected Overrides ReadOnly Property WantsMouseHoverNotification() As Boolean
			Get
				Return True
			End Get
		End Property

		''' <summary>
		''' Returns the enabled state of the <see cref="TabItem"/>.
		''' </summary>
		Public Overrides Property Enabled() As Boolean
			Get
				' The button should not be enabled if its TabItem is disabled
				'
				Dim retValue As Boolean = MyBase.Enabled

				' A button with no TabItem reports disabled even if the base element is enabled.
				' With a TabItem, the tab's own Enabled value decides, but only while the base
				' element is enabled.
				If retValue Then
					Dim tab As ITabItem = Me.TabItem
					If Not tab Is Nothing Then
						Return tab.Enabled
					End If
				End If

				Return False
			End Get
			Set(ByVal value As Boolean)
				MyBase.Enabled = value
			End Set
		End Property

		Protected Overrides ReadOnly Property CanClickButton() As Boolean
			Get
				Dim canClick As Boolean = MyBase.CanClickButton

				If Not canClick Then Return False

				Dim tab As ITabItem = Me.TabItem

				' Only a tab other than the current selection can be clicked. This keeps a second
				' click from pushing the selected tab's toggle button back up. With no TabItem the
				' result is False.
				If Not tab Is Nothing AndAlso tab IsNot Me._tabManager.SelectedTabItem Then
					Return True
				End If

				Return False
			End Get
		End Property

		''' <summary>
		''' Gets <see cref="System.Windows.Forms.Border3DSide"/> flags to draw.
		''' </summary>
		Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
			Get
				Return Me._tabManager.TabBorderSides
			End Get
		End Property

		Protected Overrides ReadOnly Property DrawsFocusRect() As Boolean
			Get
				' Only display the focus rect if the active flag is set
				'
				Dim tm As TabManager = Me._tabManager
				' TabInfo always reports ShowFocus as False, and its GetTabItemState never adds
				' TabState.Active. With TabInfo as the provider, no focus rectangle is drawn.
				Return tm.TabProvider.ShowFocus AndAlso (tm.GetTabItemState(Me._tabItem) And TabState.Active) = TabState.Active
			End Get
		End Property

		Protected Overrides Sub DrawFocus(ByRef drawParams As UIElementDrawParams)

			Dim rect As Rectangle = Me.RectInsideButtonBorders
			' Shrinks the rectangle by 2 px on every side, e.g. 100 x 20 inside the borders
			' becomes 96 x 16, offset by (2, 2).
			rect.Inflate(New Size(-2, -2))

			drawParams.DrawFocusRectangle(rect)
		End Sub

#End Region

#Region " Methods "

		''' <summary>
		''' Returns the <see cref="UIElementBorderWidths"/>.
		''' </summary>
		''' <param name="style">Specifies which type of border to retrieve.</param>
		''' <param name="sides">Specifies from which side to retrieve.</param>
		''' <returns>The border width.</returns>
		Public Overrides Function GetBorderWidths(ByVal style As UIElementBorderStyle, ByVal sides As System.Windows.Forms.Border3DSide) As UIElementBorderWidths
			' Only ask the TabManager while it is not disposed.
			' 
			If Not Me._tabManager.Disposed Then
				Return Me._tabManager.TabBorderWidths
			End If

			Return MyBase.GetBorderWidths(style, sides)
		End Function

		''' <summary>
		''' Initializes appearance object with info
		''' </summary>
		''' <param name="appearance"><see cref="AppearanceData"/> structure to populate</param>
		''' <param name="requestedProps">Flags used to determine which properties to populate</param>
		''' <remarks>When an element's InitAppearance method is called, it should set the members of the
		''' AppearanceData passed in according to the AppearancePropFlags value that is also passed in.
		''' This is typically done using the AppearanceData.MergeData method. It is important to note
		''' that the members of the AppearanceData structure that are populated should only be those
		''' that are requested or unresolved. This is necessary because the UI Element architecture
		''' calls each element's InitAppearance method in a cascading fashion, from parent to child.
		''' The reason for this is that a child element should not be able to specify a value for a
		''' a property if its parent has already resolved that property.
		''' </remarks>
		Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

			Dim tab As ITabItem = Me.TabItem

			If Not tab Is Nothing Then
				Dim tm As TabManager = Me._tabManager

				' Get the state of the element.
				'
				Dim state As TabState = tm.GetTabItemState(tab)

				' Update the appearance
				'
				tab.ResolveAppearance(state, appearance, requestedProps)

			End If

			' Calls base method.
			'
			MyBase.InitAppearance(appearance, requestedProps)
		End Sub

		''' <summary>
		''' Actions to take when the mouse enters the element's rect
		''' </summary>
		''' <remarks>When this method is called, invalidation normally will already have been
		''' turned on for this element to handle any drawing required due to the change in
		''' state.</remarks>
		Protected Overrides Sub OnMouseEnter()

			Debug.Assert(Me._tabItem IsNot Nothing)

			'Make sure the base implementation is called first
			MyBase.OnMouseEnter()

			' Hot tracking for an auto-hide tab does not show the tab and therefore, 
			' we start the timer for selecting the tab if necessary
			StartTimer()

			' Let the TabManager process the event
			'
			If Not Me._tabManager.Disposed Then
				Me._tabManager.InternalMouseEnterTab(Me.TabItem)

				' If hot tracking is enabled, dirty all of the child elements
				'
				If Me._tabManager.TabProvider.HotTrack AndAlso Not Me.IsDrawing Then
					Me.DirtyChildElements()
				End If
			End If
		End Sub

		''' <summary>
		''' Actions to take when the mouse leaves the element's rect
		''' </summary>
		''' <remarks>When this method is called, invalidation normally will already have been
		''' turned on for this element to handle any drawing required due to the change in
		''' state.</remarks>
		Protected Overrides Sub OnMouseLeave()

			Debug.Assert(Me._tabItem IsNot Nothing)

			'Make sure the base implementation is called first
			MyBase.OnMouseLeave()
			' Leaving the tab before the delay elapses cancels the pending auto-select.
			StopTimer()

			' Allow the TabManager to process this first.
			'
			If Not Me._tabManager.Disposed Then
				Me._tabManager.InternalMouseLeaveTab(Me.TabItem)

				' If hot tracking is enabled, dirty all of the child elements
				'
				If Me._tabManager.TabProvider.HotTrack AndAlso Not Me.IsDrawing Then
					Me.DirtyChildElements()
				End If
			End If
		End Sub

#Region "Start/Stop/OnTimerTick"
		Private Sub StartTimer()
			' Any earlier timer is stopped, unhooked and disposed first. Repeated calls therefore
			' never leave two live timers that could each auto-select the tab.
			Me.StopTimer()

			If Me.TabItem Is Nothing OrElse Me._tabManager.Disposed Then
				Return
			End If

			If Me._tabManager.TabProvider.AutoSelect = False Then
				Return
			End If

			' No auto-select timer is started while a drag is in progress.
			If Me._tabManager.IsDragging Then
				Return
			End If

			' Start the timer is auto selecting is enabled.
			'
			Me._timer = Utilities.CreateTimer()

			AddHandler Me._timer.Tick, AddressOf OnTimerTick

			Dim interval As Integer = Me._tabManager.TabProvider.AutoSelectDelay

			If interval < 1 Then
				' Windows Forms Timer throws ArgumentOutOfRangeException for an Interval below 1.
				' A delay of 0 or less is therefore raised to 1 ms, and auto-select then fires
				' almost at once.
				interval = 1 ' Avoid E_INVALIDPROPERTY
			End If

			Me._timer.Interval = interval
			Me._timer.Start()
		End Sub

		Private Sub OnTimerTick(ByVal sender As Object, ByVal e As EventArgs)
			' Stopping before any other check makes the timer one-shot. Each mouse-enter leads to
			' at most one auto-select attempt, even when the checks below return early.
			Me.StopTimer()

			' The tick can arrive after the hosting control has been disposed; nothing is selected
			' then.
			If Me.Control Is Nothing OrElse Me.Control.IsDisposed Then
				Return
			End If

			' If we're currently dragging, don't auto select.
			'
			If Me._tabManager Is Nothing OrElse Me._tabManager.IsDragging Then
				Return
			End If

			' Allow the TabManager to process this.
			'
			Me._tabManager.InternalAutoSelectTab(Me.TabItem)
		End Sub

		Private Sub StopTimer()
			If Me._timer Is Nothing Then
				Return
			End If

			Me._timer.Stop()

			RemoveHandler Me._timer.Tick, AddressOf OnTimerTick
			Me._timer.Dispose()
			Me._timer = Nothing
		End Sub
#End Region

		Protected Overrides Sub OnDispose()
			' The timer holds a handler on this element, so it is released before disposal;
			' otherwise a tick could reach a disposed element.
			Me.StopTimer()
			MyBase.OnDispose()
		End Sub

		''' <summary>
		''' Actions to take when the mouse hovers over the element's rect
		''' </summary>
		''' <remarks>To enable this notification, set the
		''' <see cref="UIElement.WantsMouseHoverNotification">UIElement.WantsMouseHoverNotification</see>
		''' property to true in this element's OnInitialize method.</remarks>
		Protected Overrides Sub OnMouseHover()

			Debug.Assert(Me._tabItem IsNot Nothing)

			' Get the TabItem.
			'
			Dim tab As ITabItem = Me.TabItem

			If Not tab Is Nothing Then
				If Me._tabManager.Disposed Then
					Return
				End If

				' Resolve the IsTextTruncted property for the TabItem.
				'
				Dim isTruncated As Boolean = If(Not tab.Text Is Nothing, tab.Text.Length <> ImageAndTextElement.TextElement.CharactersRendered, False)

				' Allow TabInfo to process InternalMouseHoverTab.
				'
				Me._tabManager.InternalMouseHoverTab(Me, tab, isTruncated)
			End If
		End Sub

		''' <summary>
		''' Called when the check state of the button changes.
		''' </summary>
		Protected Overrides Sub OnCheckStateChange()

			' A real click already selects the tab, so the pending auto-select is cancelled and
			' cannot select it a second time.
			Me.StopTimer()

			' If the element is enabled perform the selection.
			'
			If Me.Enabled Then
				Me._tabManager.InternalTabClick(Me.TabItem)
			End If

			' Calls base method.
			'
			MyBase.OnCheckStateChange()

		End Sub

		''' <summary>
		''' Draw element borders
		''' </summary>
		''' <param name="drawParams">this should be of type UIElementDrawParams</param>
		''' <remarks><p class="body">All elements that have borders should implement this method.</p></remarks>
		Protected Overrides Sub DrawBorders(ByRef drawParams As UIElementDrawParams)
			' Allow the TabManager to draw its borders first.
			'
			If Me._tabManager.DrawTabBorders(Me.TabItem, drawParams) Then
				Return
			End If

			MyBase.DrawBorders(drawParams)
		End Sub

		''' <summary>
		''' Actions to take when the element is double clicked
		''' </summary>
		''' <param name="adjustableArea">Returns True if the double click occurred in the border area of the element</param>
		Protected Overrides Sub OnDoubleClick( _
			ByVal adjustableArea As Boolean)

			Debug.Assert(Me._tabItem IsNot Nothing)

			Dim tab As ITabItem = Me.TabItem

			If Not tab Is Nothing Then
				If Me._tabManager.Disposed Then
					Return
				End If

				' Allow the TabInfo to process this first.
				'
				Me._tabManager.InternalDoubleClickTab(Me, tab)
			End If

			' The base handling also runs when there is no TabItem; only a disposed manager
			' returns before it.
			MyBase.OnDoubleClick( _
				adjustableArea)
		End Sub

		''' <summary>
		''' Actions to take when the mouse moves over this element
		''' </summary>
		''' <param name="e">An mouse event args</param>
		''' <remarks><p class="body">When this method is called, invalidation normally will already have been turned on for this element to handle any drawing required due to the change in state.</p></remarks>
		Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
			Debug.Assert(Me._tabItem IsNot Nothing)

			MyBase.OnMouseMove(e)

			Dim tab As ITabItem = Me.TabItem

			If Not tab Is Nothing Then
				If Me._tabManager.Disposed Then
					Return
				End If

				' Allow the TabManager to process this first.
				'
				Me._tabManager.MouseMoveTab(Me, tab, e)
			End If
		End Sub

		''' <summary>
		''' Called when the mouse is released over the element
		''' </summary>
		''' <param name="e">Mouse event arguments</param>
		''' <returns><c>True</c> if the element's state was changed in response to the mouse-up; otherwise <c>False</c></returns>
		Protected Overrides Function OnMouseUp(ByVal e As MouseEventArgs) As Boolean

			' The base runs first so the button's own state change happens. The manager may still
			' claim the mouse-up and force a True result.
			Dim retValue As Boolean = MyBase.OnMouseUp(e)

			Dim tab As ITabItem = Me.TabItem

			If Not tab Is Nothing AndAlso _
				Not Me._tabManager.Disposed Then

				' Allow the TabManager to process this first.
				'
				If Me._tabManager.MouseUpTab(Me, tab, e) Then
					Return True
				End If
			End If

			Return retValue
		End Function

		''' <summary>
		''' Called when the mouse is clicked
		''' </summary>
		''' <remarks>This method is called both w/ the mouse-based and keyboard-based input system. If the former, the mouse paramaters transmitted on the mouse-down will have been transmitted here. If the latter, a value of 0 will be transmitted.</remarks>
		Protected Overrides Sub OnClick()

			Debug.Assert(Me._tabItem IsNot Nothing)

			MyBase.OnClick()

			Dim tab As ITabItem = Me.TabItem

			If Not tab Is Nothing Then
				If Me._tabManager.Disposed Then
					Return
				End If

				' Allow the TabInfo object to process this first.
				'
				Me._tabManager.ClickTab(Me, tab)
			End If
		End Sub

		''' <summary>
		''' Actions to take when the mouse goes down in this element
		''' </summary>
		''' <param name="e">This identifies information about this method call.</param>
		''' <param name="adjustableArea">Returns True if the mouse down occurred in the border area of the element</param>
		''' <param name="captureMouseForElement">Based on the mouse event, the element can request mouse capture indicating it wants the mouse messages captured. Depending on the multi-threading model used, the default setting for this parameter is either the visible UIElement or nothing.</param>
		''' <returns><c>True</c> if the element's state was changed in response to the mouse-down; otherwise <c>False</c></returns>
		''' <remarks><p class="body">When this method is called, invalidation normally will already have been turned on for this element to handle any drawing required due to the change in state.</p></remarks>
		Protected Overrides Function OnMouseDown( _
			ByVal e As MouseEventArgs, _
			ByVal adjustableArea As Boolean, _
			ByRef captureMouseForElement As UIElement) As Boolean

			Debug.Assert(Me._tabItem IsNot Nothing)

			Dim tab As ITabItem = Me.TabItem

			' Allow the TabManager to process this first.
			'
			If Not tab Is Nothing AndAlso _
				Not Me._tabManager.Disposed AndAlso _
				Me._tabManager.InternalMouseDownTab(Me, tab, e) Then
				Return True
			End If

			' The after-mouse-down hook runs only for a visible tab, and only when the manager did
			' not already claim the press.
			If Not tab Is Nothing AndAlso tab.Visible AndAlso Me._tabManager.InternalAfterMouseDownTab(Me, tab, e) Then
				Return True
			End If

			Return MyBase.OnMouseDown( _
				e, _
				adjustableArea, _
				captureMouseForElement)
		End Function

		Protected Overrides Sub PositionChildElements()

			Dim manager As TabManager = Me.TabManager
			Dim tab As ITabItem = Me.TabItem

			If Not tab Is Nothing AndAlso Not manager Is Nothing Then

				Dim element As ImageAndTextUIElementEx = Me.ImageAndTextElement

				If Not element Is Nothing Then
					Dim _verticalText As Boolean = manager.IsVerticalText
					Dim _rotatedText As Boolean = manager.IsRotatedText
					Dim isCompressed As Boolean = manager.TabProvider.TabLayoutStyle = TabLayoutStyle.SingleRowCompressed

					' resolve the state
					'
					Dim state As TabState = manager.GetTabItemState(tab)
					' Selected is tested as a flag because the same state can also carry Hot.
					Dim isSelected As Boolean = (state And TabState.Selected) <> 0

					' resolve the appearance
					'
					Dim appearance As AppearanceData = New AppearanceData
					' A fresh AppearanceData requesting AllRender is resolved here, apart from the
					' InitAppearance cascade, to obtain the alignment and image values used for
					' layout.
					Dim requestedProps As AppearancePropFlags = AppearancePropFlags.AllRender

					tab.ResolveAppearance(state, appearance, requestedProps)

					' translate the text and image alignments if necessary
					'
					Dim textHorz As HAlign = appearance.TextHAlign
					Dim textVert As VAlign = appearance.TextVAlign
					Dim imageHorz As HAlign = appearance.ImageHAlign
					Dim imageVert As VAlign = appearance.ImageVAlign
					' Text and image alignments are mapped for vertical or rotated text before
					' they are assigned to the child element below.
					Infragistics.Win.UltraWinTabs.TabManager.TranslateAlignment(textHorz, textVert, _verticalText, _rotatedText)
					Infragistics.Win.UltraWinTabs.TabManager.TranslateAlignment(imageHorz, imageVert, _verticalText, _rotatedText)

					AppearanceData.ContentAlignmentFromHVAlign(imageHorz, imageVert)

					' Get the resolved image list based on the image(s) specified in the appearance
					'
					Dim images As System.Windows.Forms.ImageList = manager.InternalGetImageList(tab)

					element.Image = appearance.GetImage(images)

					element.ImageElement.ColorMaps = manager.InternalGetImageColorMapTable(tab, appearance.Image)

					element.Padding = manager.TabProvider.TabPadding

					' Adjusted size based on ScaleImage setting
					'
					element.ScaledImageSize = manager.TabProvider.ImageSize
					element.ScaleImage = manager.TabProvider.ScaleImages

					' do not allow the default code to reposition the text and/or the image
					element.UseTextPlacement = False


					' In compressed layout only the selected tab shows its caption; every other
					' tab shows just its image.
					If isCompressed AndAlso Not isSelected Then
						element.Text = Nothing
					Else
						element.Text = tab.Text
					End If

					element.TextHAlign = textHorz
					element.TextVAlign = textVert
					element.ImageHAlign = imageHorz
					element.ImageVAlign = imageVert

					' Turn on the TrackCharactesRendered flag for the TextUIElement
					' so we can detect if it is truncated
					'
					element.TextElement.TrackCharactersRendered = True

					element.TextElement.FocusableMouseButtons = MouseButtons.Left

					element.RotateText = _rotatedText
					element.Vertical = _verticalText

					element.HotkeyPrefix = manager.TabProvider.HotkeyPrefix
				End If

			End If

			MyBase.PositionChildElements()
		End Sub

		Protected Overrides Sub OnCaptureAborted()
			MyBase.OnCaptureAborted()

			If Me._tabManager IsNot Nothing Then
				Me._tabManager.ElementCaptureAborted(Me)
			End If
		End Sub

#End Region

#Region " Overrides "

		Protected Overrides Sub OnButtonStateChange()
			Dim _selected As Boolean = Me.TabManager IsNot Nothing AndAlso Me.TabManager.SelectedTabItem Is Me._tabItem

			' The pressed state and the manager's selection can disagree, e.g. while the button is
			' held down on a tab that is not selected. The parent's children are then dirtied so
			' every tab button is rebuilt with the current state.
			If Not Me.Parent Is Nothing AndAlso _selected <> Me.IsStateButtonDown Then
				Me.Parent.DirtyChildElements(True)
			End If

			MyBase.OnButtonStateChange()
		End Sub
#End Region

	End Class

#End Region

#Region " TabItemsCollection class "

	''' <summary>
	''' Class that represents a collection of <see cref="TabItem"/> objects
	''' </summary>
	<TypeConverter(GetType(ExpandableObjectConverter)), ListBindable(False)> _
	Public Class TabItemsCollection
		Inherits Infragistics.Shared.DisposableObjectCollectionBase
		Implements IList

#Region " Private Members "

		''' <summary>
		''' Read only through the InitialCapacity override; the second constructor replaces it
		''' without a range check.
		''' </summary>
		Private _initialCapacity As Integer = 5
		Private _tabInfo As TabInfo = Nothing

#End Region

#Region " Constructor "
		''' <summary>
		''' Creates a new TabItemsCollection object
		''' </summary>
		''' <param name="tabInfo">The associated TabInfo object</param>
		Public Sub New(ByVal tabInfo As TabInfo)
			If tabInfo Is Nothing Then
				Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_158"))
			End If

			Me._tabInfo = tabInfo
		End Sub

		''' <summary>
		''' Creates a new TabItemsCollection object
		''' </summary>
		''' <param name="tabInfo">The associated TabInfo object</param>
		''' <param name="initialCapacity">The initial capacity of the list</param>
		Public Sub New(ByVal tabInfo As TabInfo, ByVal initialCapacity As Integer)
			Me.New(tabInfo)

			Me._initialCapacity = initialCapacity
		End Sub
#End Region

#Region " Private Properties "

		Private Function IListAdd(ByVal value As Object) As Integer Implements System.Collections.IList.Add
			' An object that is not an ITabItem becomes Nothing here and is rejected by
			' InternalInsertTab with ArgumentNullException.
			Return Me.Add(TryCast(value, ITabItem))
		End Function

		Private Sub IListInsert(ByVal index As Integer, ByVal value As Object) Implements System.Collections.IList.Insert
			' IList passes the index first, while the public Insert takes the tab first.
			Me.Insert(TryCast(value, ITabItem), index)
		End Sub

		Private Sub IListRemove(ByVal value As Object) Implements System.Collections.IList.Remove
			Me.Remove(TryCast(value, ITabItem))
		End Sub

		Private ReadOnly Property IListIsFixedSize() As Boolean Implements System.Collections.IList.IsFixedSize
			Get
				Return False
			End Get
		End Property

		Private Property IListItem(ByVal index As Integer) As Object Implements System.Collections.IList.Item
			Get
				Return Me.List(index)
			End Get
			Set(ByVal value As Object)
				Me.List(index) = value
			End Set
		End Property

#End Region

#Region " Public Properties "
		''' <summary>
		''' Returns the associated TabInfo object
		''' </summary>
		<Browsable(False)> _
		Public ReadOnly Property TabInfo() As TabInfo
			Get
				Return Me._tabInfo
			End Get
		End Property

		Public Overrides ReadOnly Property IsReadOnly() As Boolean
			Get
				Return False
			End Get
		End Property

		Protected Overrides ReadOnly Property InitialCapacity() As Integer
			Get
				Return Me._initialCapacity
			End Get
		End Property

		''' <summary>
		''' Returns the <see cref="TabItem"/> at the specified index.
		''' </summary>
		Public Shadows Default ReadOnly Property Item(ByVal index As Integer) As ITabItem
			Get
				Return TryCast(Me.GetItem(index), ITabItem)
			End Get
		End Property

		''' <summary>
		''' Returns the total number of visible tabs.
		''' </summary>
		<Browsable(False)> _
		Public ReadOnly Property VisibleItemsCount() As Integer
			Get
				' Counted on every read by walking the whole list.
				Dim items As Integer = 0
				For Each tab As ITabItem In Me
					' Retrieves only visible tabs.
					'
					If tab.Visible Then
						items += 1
					End If
				Next

				Return items
			End Get
		End Property
#End Region

#Region " Public Methods "
		''' <summary>
		''' Removes all the items.
		''' </summary>
		Public Shadows Sub Clear()
			Me.List.Clear()

			' Notifies even when the list was already empty.
			Me.NotifyPropChange(TabPropertyIds.TabItem)
		End Sub

		''' <summary>
		''' Retieves the index of a <see cref="TabItem"/>
		''' </summary>
		''' <param name="item"><see cref="TabItem"/></param>
		''' <returns>The index of the tab item</returns>
		Public Shadows Function IndexOf(ByVal item As ITabItem) As Integer
			Return MyBase.IndexOf(item)
		End Function

		''' <summary>
		''' Determines whether the specified tab exists in the collection.
		''' </summary>
		''' <param name="item"><see cref="TabItem"/></param>
		''' <returns>True if the item exists</returns>
		Public Shadows Function Contains(ByVal item As ITabItem) As Boolean
			Return MyBase.Contains(item)
		End Function

		''' <summary>
		''' Copies the collection to an array
		''' </summary>
		''' <param name="itemArray">the array to copy to</param>
		''' <param name="arrayIndex">starting index</param>
		Public Shadows Sub CopyTo(ByVal itemArray As ITabItem(), ByVal arrayIndex As Integer)
			MyBase.CopyTo(itemArray, arrayIndex)
		End Sub

		''' <summary>
		''' Adds a tab
		''' </summary>
		''' <param name="tab">the tab to add</param>
		''' <returns>index of the added tab</returns>
		Public Shadows Function Add(ByVal tab As ITabItem) As Integer
			' A tab already in the list keeps its place. Its existing index is returned and a
			' notification is still raised.
			Dim retValue As Integer = Me.InternalInsertTab(tab, Me.Count)

			Me.NotifyPropChange(TabPropertyIds.TabItem)

			Return retValue
		End Function

		''' <summary>
		''' Adds a range of tab items to the collection
		''' </summary>
		''' <param name="tabs">list of new tabs to add</param>
		Public Sub AddRange(ByVal tabs As ITabItem())
			' One notification is raised after the whole range. A Nothing entry throws part way,
			' leaving the earlier tabs added without any notification.
			For Each tab As ITabItem In tabs
				Me.InternalInsertTab(tab, Me.Count)
			Next

			Me.NotifyPropChange(TabPropertyIds.TabItem)
		End Sub

		''' <summary>
		''' Removes a tab from the collection.
		''' </summary>
		''' <param name="tab">the <see cref="TabItem"/> to remove.</param>
		Public Shadows Sub Remove(ByVal tab As ITabItem)
			' The notification is raised whether or not the tab was in the list.
			Me.List.Remove(tab)

			Me.NotifyPropChange(TabPropertyIds.TabItem)
		End Sub

		''' <summary>
		''' Removes a tab from the collection
		''' </summary>
		''' <param name="index">index of the tab to remove</param>
		Public Shadows Sub RemoveAt(ByVal index As Integer)
			Me.Remove(Me.Item(index))
		End Sub

		''' <summary>
		''' Inserts a tab at the specified index.
		''' </summary>
		''' <param name="tab"><see cref="TabItem"/> to insert.</param>
		''' <param name="index">The location to insert the <see cref="TabItem"/>.</param>
		Public Shadows Sub Insert(ByVal tab As ITabItem, ByVal index As Integer)
			Me.InternalInsertTab(tab, index)

			Me.NotifyPropChange(TabPropertyIds.TabItem)
		End Sub

#End Region

#Region " Private Methods "
		Private Function InternalInsertTab(ByVal tab As ITabItem, ByVal index As Integer) As Integer
			If tab Is Nothing Then
				Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_159"))
			End If

			' No need to add the item if it already exists.
			'
			If Me.Contains(tab) Then
				Return Me.IndexOf(tab)
			End If

			Debug.Assert(index >= 0 AndAlso index <= Me.Count)

			' Out-of-range indexes are clamped to 0 to Count after the debug assert, e.g. with 3
			' tabs, index 7 becomes 3 and -2 becomes 0.
			If index > Me.Count Then
				index = Me.Count
			ElseIf index < 0 Then
				index = 0
			End If

			Me.List.Insert(index, tab)
			Return index
		End Function
#End Region

#Region " Overrides "

		Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
			' Only changes coming from a tab are forwarded as a TabItem change; other sources go
			' straight to the base.
			If TypeOf propChange.Source Is ITabItem Then
				Me.NotifyPropChange(TabPropertyIds.TabItem, propChange)
			End If

			' Calls base method.
			'
			MyBase.OnSubObjectPropChanged(propChange)
		End Sub
#End Region

#Region " Internal Methods "

		''' <summary>
		''' Reorders in place and raises no notification, so a caller that needs a refresh has to
		''' request it.
		''' </summary>
		Friend Sub Sort(ByVal sortComparer As IComparer)
			Me.List.Sort(sortComparer)
		End Sub
#End Region
	End Class
#End Region

End Namespace
