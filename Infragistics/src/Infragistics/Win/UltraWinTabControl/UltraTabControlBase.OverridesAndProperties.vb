' Routes keyboard, focus, paint, resize and design-time mouse behaviour for the tab control base,
' and defines its behaviour flags and appearance properties. Property changes that reach
' OnPropertyChanged are sorted into groups that dirty the tab manager in different ways, and then
' the tab pages are repositioned. Changes raised by sub-objects (the tabs, shared controls,
' appearances collection, margins and the appearance holders' root appearances) are mapped to a
' control-level property id in OnSubObjectPropChanged and passed on with NotifyPropChange. The
' firstDraw flag orders start-up: the first paint does the delayed initialization, positioning and
' shared-control reparenting. Until that paint has run, OnPropertyChanged does not invalidate tab
' pages. Each appearance property keeps its own lazily created AppearanceHolder, which is bound to
' the shared Appearances collection.
#Region "Imports"

Imports System.ComponentModel

Imports System.Drawing
Imports System.Windows.Forms

Imports Infragistics.Win
Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinTabs

#End Region

Namespace Infragistics.Win.UltraWinTabControl

	Partial Public MustInherit Class UltraTabControlBase
		Inherits Infragistics.Win.UltraControlBase
		Implements IImageListProvider, ISupportInitialize

#Region "IsInputKey"
		''' <summary>
		''' Arrow keys are claimed as input keys only along the axis the tabs run on, and multi-row
		''' layouts claim all four. For example, horizontal single-row tabs claim Left and Right,
		''' while Up and Down fall through to the base check and the key mappings. Vertical
		''' single-row tabs claim Up and Down instead.
		''' </summary>
		Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
			' Masking with KeyCode drops the modifier bits, so Shift+Left or Ctrl+Left is tested
			' here as plain Left.
			Dim pressedKey As Keys = keyData And Keys.KeyCode

			If Me.IsMultiRow OrElse Not Me.IsVerticalTabOrientation Then
				If pressedKey = Keys.Left Then
					Return True
				End If

				If pressedKey = Keys.Right Then
					Return True
				End If
			End If

			If Me.IsMultiRow OrElse Me.IsVerticalTabOrientation Then
				If pressedKey = Keys.Down Then
					Return True
				End If

				If pressedKey = Keys.Up Then
					Return True
				End If
			End If

			If MyBase.IsInputKey(keyData) Then
				Return True
			End If

			' The last check passes the full keyData, modifiers included, to the key action
			' mappings under the current state flags. Any mapped combination is therefore
			' delivered to the control as input.
			Return Me.KeyActionMappings.IsKeyMapped(keyData, CInt(Me.CurrentState))
		End Function
#End Region

#Region "IsPointDesignTimeActive"
		''' <summary>
		''' Decides whether the designer should hand a mouse point to the control. A bound control
		''' never takes design-time clicks, and a point with no element under it is not active.
		''' </summary>
		Protected Overrides Function IsPointDesignTimeActive(ByVal pt As Point) As Boolean
			If Me.IsBound Then
				Return False
			End If

			Dim element As UIElement = Me.mainElement.ElementFromPoint(pt)

			If element Is Nothing Then
				Return False
			End If

			' Scroll buttons, note-page ear marks and wizard navigation buttons, including the
			' children of those buttons, are active only while enabled.
			If TypeOf element Is ScrollButtonUIElement OrElse _
			   TypeOf element Is NotePageEarMarkUIElement OrElse _
			   TypeOf element Is WizardNavigationButtonUIElement OrElse _
			   TypeOf element.Parent Is WizardNavigationButtonUIElement Then
				Return element.Enabled
			End If

			' Any element that yields an ITabItem context counts as active whatever its enabled
			' state, so tabs can be clicked at design time.
			Dim tabItem As ITabItem = TryCast(element.GetContext(GetType(ITabItem), True), ITabItem)

			If Not tabItem Is Nothing Then
				Return True
			End If

			' Elements nested inside a tab scroll button are found through GetAncestor and are
			' active only when the hit element itself is enabled.
			Dim scrollButton As TabScrollButtonUIElement = TryCast(element.GetAncestor(GetType(TabScrollButtonUIElement)), TabScrollButtonUIElement)

			Return Not scrollButton Is Nothing AndAlso element.Enabled
		End Function
#End Region

#Region "OnCreateControl"
		''' <summary>
		''' The main element is sized to the client area before anything else. While
		''' ISupportInitialize initialization is in progress, the delayed initialization and page
		''' positioning are skipped here.
		''' </summary>
		Protected Overrides Sub OnCreateControl()
			MyBase.OnCreateControl()

			Me.mainElement.Rect = MyBase.ClientRectangle

			If Not Me.Initializing Then
				Me.PerformDelayedInitialize()
				Me.PositionTabPages()
			End If
		End Sub
#End Region

#Region "Focus Handling"
		''' <summary>
		''' Each focus transition (enter, leave, got and lost focus) repaints the active tab before
		''' the base handler runs, so the tab's drawn focus state follows the control's focus.
		''' </summary>
		Protected Overrides Sub OnEnter(ByVal e As EventArgs)
			Me.InvalidateActiveTab()
			MyBase.OnEnter(e)
		End Sub

		''' <summary>
		''' The base font change runs first, so InternalFontChanged sees the new font.
		''' </summary>
		Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
			MyBase.OnFontChanged(e)
			Me.InternalFontChanged()
		End Sub

		Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
			Me.InvalidateActiveTab()
			MyBase.OnGotFocus(e)
		End Sub

		Protected Overrides Sub OnLeave(ByVal e As EventArgs)
			Me.InvalidateActiveTab()
			MyBase.OnLeave(e)
		End Sub

		Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
			Me.InvalidateActiveTab()
			MyBase.OnLostFocus(e)
		End Sub
#End Region

#Region "OnPropertyChanged"
		''' <summary>
		''' Does nothing until the control is created. Known property ids fall into three groups
		''' that call Dirty on the tab manager with different argument sets. Only the second group,
		''' the layout-affecting properties, also switches PositionTabPages to its two-argument
		''' overload.
		''' </summary>
		Protected Overrides Sub OnPropertyChanged(ByVal e As Infragistics.Win.PropertyChangedEventArgs)
			MyBase.OnPropertyChanged(e)

			If MyBase.Created = False Then
				Return
			End If

			Dim layoutInvalid As Boolean = False

			' Ids that are not UltraTabControlPropertyId values, or any change arriving before a
			' tab manager exists, skip the dirtying. They still reach the element dirtying and
			' repositioning below.
			If Not Me._tabManager Is Nothing AndAlso TypeOf e.ChangeInfo.PropId Is UltraTabControlPropertyId Then

				Select Case CType(e.ChangeInfo.PropId, UltraTabControlPropertyId)

					Case UltraTabControlPropertyId.HotTrack, _
						 UltraTabControlPropertyId.DataSource, _
						 UltraTabControlPropertyId.DataMember, _
						 UltraTabControlPropertyId.TabKeyMember, _
						 UltraTabControlPropertyId.TabTextMember, _
						 UltraTabControlPropertyId.MultiRowSelectionStyle, _
						 UltraTabControlPropertyId.ShowButtonSeparators, _
						 UltraTabControlPropertyId.MaxTabWidth, _
						 UltraTabControlPropertyId.MinTabWidth, _
						 UltraTabControlPropertyId.InterTabSpacing, _
						 UltraTabControlPropertyId.ShowTabListButton, _
						 UltraTabControlPropertyId.ShowPartialTabs, _
						 UltraTabControlPropertyId.SpaceAfterTabs, _
						 UltraTabControlPropertyId.SpaceBeforeTabs, _
						 UltraTabControlPropertyId.ScaleImages, _
						 UltraTabControlPropertyId.TabsPerRow

						' Properties that change how tabs measure or display, without changing the
						' page area, share this Dirty(False, False, True) call.
						Me._tabManager.Dirty(False, False, True)

					Case UltraTabControlPropertyId.ScrollButtons, _
						 UltraTabControlPropertyId.TabPageMargins, _
						 UltraTabControlPropertyId.InterRowSpacing, _
						 UltraTabControlPropertyId.ScrollButtonTypes, _
						 UltraTabControlPropertyId.ImageList, _
						 UltraTabControlPropertyId.ImageSize, _
						 UltraTabControlPropertyId.TabLayoutStyle, _
						 UltraTabControlPropertyId.TabOrientation, _
						 UltraTabControlPropertyId.TextOrientation, _
						 UltraTabControlPropertyId.FixedWidth, _
						 UltraTabControlPropertyId.TabPadding, _
						 UltraTabControlPropertyId.ScrollTrackExtent, _
						 UltraTabControlPropertyId.Style, _
						 UltraTabControlPropertyId.MaxVisibleTabRows, _
						 UltraTabControlPropertyId.TabSize, _
						 UltraTabControlPropertyId.TabPageSize

						' These properties alter the tab area geometry or the page area, so the
						' layout is flagged and the pages are repositioned through the overload
						' that takes the Initialized state.
						layoutInvalid = True
						Me._tabManager.Dirty(True, False, True)

					Case UltraTabControlPropertyId.SortDirection, _
						 UltraTabControlPropertyId.SortMember

						' Sort settings only call Dirty(False, True, False) and leave layout
						' alone.
						Me._tabManager.Dirty(False, True, False)

				End Select

			End If

			' Runs for every change after creation, including ids matched by none of the groups
			' above.
			Me.mainElement.DirtyChildElements(True)

			If layoutInvalid Then
				Me.PositionTabPages(False, Me.Initialized)
			Else
				Me.PositionTabPages()
			End If

			' --------------------------------------------------------------------
			' Whenever we resize, we invalidate things that need to be redrawn
			' (i.e. the TabPage, which the TabSharedControls control needs to
			' redraw). However, we don't want to do this while loading xml. There
			' is a timing problem because the tab won't let the reparenting code
			' run until after we have drawn the form once...because this code
			' will cause a paint message, resulting it the base tab control
			' reparenting the control back to the tab. By not invalidating if
			' we aren't drawn yet, we avoid the tab/tabpage reparenting code.
			' --------------------------------------------------------------------
			If Me.firstDraw = False Then
				' The selected tab's page is invalidated when there is one. Otherwise the shared
				' controls page is invalidated, if it exists.
				Dim selTab As UltraTab = Me.SelectedTab
				If Not selTab Is Nothing AndAlso Not selTab.TabPage Is Nothing Then
					selTab.TabPage.Invalidate()
				ElseIf Not Me.sharedControlsPage Is Nothing Then
					Me.sharedControlsPage.Invalidate()
				End If
			End If
		End Sub

		''' <summary>
		''' Identity checks (Is) pick the sub-object that raised the change, in a fixed order.
		''' Appearance holders are tested only when their Has property is true. A source matching
		''' nothing returns without notifying.
		''' </summary>
		Protected Sub OnSubObjectPropChanged(ByVal propChangeInfo As Infragistics.Shared.PropChangeInfo)
			If (Not MyBase.Created) Then
				Return
			End If

			Dim propId As UltraTabControlPropertyId
			Dim invalidateTabZero As Boolean = False

			If propChangeInfo.Source Is Me._tabs Then
				propId = UltraTabControlPropertyId.Tabs

			ElseIf propChangeInfo.Source Is Me.sharedControls Then
				propId = UltraTabControlPropertyId.SharedControls

			ElseIf propChangeInfo.Source Is Me._appearances Then
				propId = UltraTabControlPropertyId.Appearances

			ElseIf propChangeInfo.Source Is Me.tabPageMargins Then
				propId = UltraTabControlPropertyId.TabPageMargins

				' -----------------------------------
				' Check our various AppearanceHolders
				' -----------------------------------
			ElseIf Me.HasAppearance AndAlso propChangeInfo.Source Is Me.appearanceHolder.RootAppearance Then
				propId = UltraTabControlPropertyId.Appearance

				' Font changes on the main, hot-track, selected-tab and active-tab appearances
				' trigger InternalFontChanged. Font changes on the header area, scroll button, tab
				' list button, scroll track and client area appearances do not.
				If CType(propChangeInfo.PropId, AppearancePropIds) = AppearancePropIds.FontData Then
					invalidateTabZero = True
				End If

			ElseIf Me.HasHotTrackAppearance AndAlso propChangeInfo.Source Is Me.hotTrackAppearanceHolder.RootAppearance Then
				propId = UltraTabControlPropertyId.HotTrackAppearance

				If CType(propChangeInfo.PropId, AppearancePropIds) = AppearancePropIds.FontData Then
					invalidateTabZero = True
				End If

			ElseIf Me.HasTabHeaderAreaAppearance AndAlso Me.tabHeaderAreaAppearanceHolder.RootAppearance Is propChangeInfo.Source Then
				propId = UltraTabControlPropertyId.TabHeaderAreaAppearance

			ElseIf Me.HasScrollButtonAppearance AndAlso Me.scrollButtonAppearanceHolder.RootAppearance Is propChangeInfo.Source Then
				propId = UltraTabControlPropertyId.ScrollButtonAppearance

			ElseIf Me.HasTabListButtonAppearance AndAlso Me.tabListButtonAppearanceHolder.RootAppearance Is propChangeInfo.Source Then
				propId = UltraTabControlPropertyId.TabListButtonAppearance

			ElseIf Me.HasScrollTrackAppearance AndAlso Me.scrollTrackAppearanceHolder.RootAppearance Is propChangeInfo.Source Then
				propId = UltraTabControlPropertyId.ScrollTrackAppearance

			ElseIf Me.HasSelectedTabAppearance AndAlso Me.selectedTabAppearanceHolder.RootAppearance Is propChangeInfo.Source Then
				propId = UltraTabControlPropertyId.SelectedTabAppearance

				If CType(propChangeInfo.PropId, AppearancePropIds) = AppearancePropIds.FontData Then
					invalidateTabZero = True
				End If
			ElseIf Me.HasActiveTabAppearance AndAlso Me.activeTabAppearanceHolder.RootAppearance Is propChangeInfo.Source Then
				propId = UltraTabControlPropertyId.ActiveTabAppearance

				If CType(propChangeInfo.PropId, AppearancePropIds) = AppearancePropIds.FontData Then
					invalidateTabZero = True
				End If

			ElseIf Me.HasClientAreaAppearance AndAlso Me.clientAreaAppearanceHolder.RootAppearance Is propChangeInfo.Source Then
				propId = UltraTabControlPropertyId.ClientAreaAppearance

			Else
				Return

			End If

			' ---------------------------------------------------------------
			' If we are changing the font of an Appearance, call an internal
			' Font changed so we can clear changed flags
			' ---------------------------------------------------------------
			If invalidateTabZero Then
				Me.InternalFontChanged()
			End If

			' The original change info is forwarded under the control's own id, so listeners
			' receive the chain from the sub-object up to this control.
			Me.NotifyPropChange(CType(propId, System.Enum), propChangeInfo)
		End Sub
#End Region

#Region "Mnemonic Handling"

		''' <summary>
		''' Mnemonics are ignored when the resolved setting is off, the control is disabled or
		''' hidden, or there are no tabs. The search begins just after the selected tab, so repeated
		''' presses cycle through tabs that share a mnemonic.
		''' </summary>
		Protected Overrides Function ProcessMnemonic(ByVal charCode As Char) As Boolean
			If False = Me.UseMnemonicsResolved OrElse Not Me.Enabled OrElse Not Me.Visible Then
				Return False
			End If

			If Me._tabs Is Nothing OrElse Me._tabs.Count < 1 Then
				Return False
			End If

			Return Me.ProcessMnemonicHelper(charCode, Me.SelectedTab, Nothing)

		End Function

		''' <summary>
		''' Wrap-around search over the visible tabs. With five visible tabs and the selected tab at
		''' index 3, the first pass tests index 4. The recursive pass then restarts at 0 with
		''' stopAtTab set to the old tab and tests 0 through 3. The old tab itself is tested before
		''' the pass stops, because the stop check comes after the match check.
		''' </summary>
		Private Function ProcessMnemonicHelper(ByVal charCode As Char, ByVal startAfterTab As UltraTab, ByVal stopAtTab As UltraTab) As Boolean
			Dim visTabs As VisibleTabsCollection = Me.VisibleTabs
			Dim oIndex As Integer = 0
			Dim visibleTabsCount As Integer = visTabs.Count

			If Not startAfterTab Is Nothing Then
				oIndex = startAfterTab.VisibleIndex + 1

				' When the start tab is the last visible one, the index would run past the end.
				' The search therefore starts at 0 with no start tab, so a single pass covers
				' every tab and no second pass follows.
				If oIndex >= visibleTabsCount Then
					startAfterTab = Nothing
					' Start from beg of list
					oIndex = 0
				End If
			End If

			Dim oTab As UltraTab

			While oIndex < visibleTabsCount

				oTab = visTabs(oIndex)

				' Disabled or hidden tabs never take the mnemonic, even when their text matches.
				If oTab.EnabledResolved AndAlso _
					oTab.VisibleResolved AndAlso _
					oTab.IsMnemonic(charCode) Then

					Me.SelectedTab = oTab

					' Selection can be refused, so focus moves only if the tab really became
					' selected, the tab provider shows focus and the control lacks focus. True is
					' returned either way.
					If Me.SelectedTab Is oTab AndAlso Me.TabProvider.ShowFocus AndAlso Not Me.Focused Then
						Me.InternalSetFocus()
					End If

					Return True

				End If

				If stopAtTab Is oTab Then
					Return False
				End If

				oIndex += 1
			End While

			' The second pass runs only when the first started after a tab. It covers the tabs
			' before and including that tab.
			If Not startAfterTab Is Nothing Then
				Return Me.ProcessMnemonicHelper(charCode, Nothing, startAfterTab)
			End If

			Return False
		End Function

#End Region


#Region "AllowTabMoving"

		''' <summary>
		''' Indicates whether or not to allow the user to drag tabs and drop them in another location.
		''' </summary>
		<LocalizedDescription("LD_UltraTabControlBase_P_AllowTabMoving")> _
		<LocalizedCategory("LC_Behavior")> _
		Public Property AllowTabMoving() As Boolean
			Get
				Return Me._allowTabMoving
			End Get
			Set(ByVal value As Boolean)
				' The setter notifies only on a real change. ShouldSerialize is true only when the
				' value is True, matching the False that Reset restores.
				If value <> Me._allowTabMoving Then
					Me._allowTabMoving = value

					Me.NotifyPropChange(UltraTabControlPropertyId.AllowTabMoving)
				End If
			End Set
		End Property

		Protected Function ShouldSerializeAllowTabMoving() As Boolean
			Return Me._allowTabMoving
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetAllowTabMoving()

			Me.AllowTabMoving = False
		End Sub

#End Region

#Region "AutoSelect"

		''' <summary>
		''' Indicates whether or not to automatically select a UltraTab when a user's mouse hovers over the tab.
		''' </summary>
		<LocalizedCategory("LC_Behavior")> _
		<LocalizedDescription("LD_UltraTabControlBase_P_AutoSelect")> _
		Public Property AutoSelect() As Boolean
			Get
				Return Me._autoSelect
			End Get
			Set(ByVal value As Boolean)
				' Like AllowTabMoving, the property defaults to False: only True is serialized,
				' and Reset writes False through the setter, so it notifies when the value
				' changes.
				If value <> Me._autoSelect Then
					Me._autoSelect = value

					Me.NotifyPropChange(UltraTabControlPropertyId.AutoSelect)
				End If
			End Set
		End Property

		Protected Function ShouldSerializeAutoSelect() As Boolean
			Return Me._autoSelect
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetAutoSelect()

			Me.AutoSelect = False
		End Sub

#End Region

#Region "AutoSelectDelay"

		''' <summary>
		''' Indicates how long the mouse must hover over a tab before that UltraTab is automatically selected, when AutoSelect is true.
		''' </summary>
		<LocalizedCategory("LC_Behavior")> _
		<LocalizedDescription("LD_UltraTabControlBase_P_AutoSelectDelay")> _
		Public Property AutoSelectDelay() As Integer
			Get
				Return Me._autoSelectDelay
			End Get
			Set(ByVal value As Integer)
				' Validation runs only when the value differs. Assigning the current value is a
				' no-op, while any differing value below 1 (for example 0 or -5) throws
				' ArgumentOutOfRangeException before anything is stored.
				If value <> Me._autoSelectDelay Then
					If value < 1 Then
						Throw New ArgumentOutOfRangeException()
					End If

					Me._autoSelectDelay = value
					Me.NotifyPropChange(UltraTabControlPropertyId.AutoSelectDelay)
				End If
			End Set
		End Property

		Protected Function ShouldSerializeAutoSelectDelay() As Boolean
			' Serialized only when the value differs from DefaultAutoSelectDelay, which Reset
			' restores through the validated setter.
			Return Me._autoSelectDelay <> UltraTabControlBase.DefaultAutoSelectDelay
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetAutoSelectDelay()

			Me.AutoSelectDelay = UltraTabControlBase.DefaultAutoSelectDelay
		End Sub

#End Region

#Region "OnPaint"
		''' <summary>
		''' The start-up work runs once, on the first paint that happens while not updating. A paint
		''' during an update leaves firstDraw set, so the work moves to a later paint. The base
		''' paint runs on every call.
		''' </summary>
		Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
			If Me.firstDraw AndAlso Not Me.IsUpdating Then
				' ------------------------------------------------
				' Disable any further paint handling
				' ------------------------------------------------
				Me.firstDraw = False

				' -------------------------------------------------------------
				' If we are bound (as with the UltraTabStripControl) call the 
				' VerifyBindingManagerInitialized method so that we can hook 
				' up the BindingContext.
				' -------------------------------------------------------------
				Me.PerformDelayedInitialize()

				If Me.IsBound Then
					' IsBound is treated here as meaning the control is an UltraTabStripControl;
					' the direct CType throws if any other bound subclass reaches this line.
					CType(Me, UltraTabStripControl).VerifyBindingManagerInitialized()
				End If

				' ----------------------------------------------
				' Setup our TabPages and Position them correctly
				' ----------------------------------------------
				Me.PositionTabPages()

				' The active control is captured before reparenting. It is reactivated afterwards
				' only if it is still visible, because moving shared controls between pages can
				' drop it from view.
				Dim activeControl As Control = Me.GetActiveControl()

				' -------------------------------------------------------
				' If we have any SharedControls (or TabPages) assigned as
				' design time controls with the SelectedTab as their parent
				' these need to be reparented now into the TabPages that 
				' they belong to before we do any painting of those
				' controls
				' -------------------------------------------------------
				Me.ReparentSharedControls()

				If Not activeControl Is Nothing Then
					Me.ReactivateControlIfVisible(activeControl)
				End If

			End If
			MyBase.OnPaint(e)
		End Sub

#End Region

#Region "OnResize"
		Protected Overrides Sub OnResize(ByVal e As EventArgs)
			MyBase.OnResize(e)

			' Resizes that happen before the handle exists are ignored. After creation, the pages
			' are repositioned before SetTabPageRegion is called.
			If Not MyBase.Created Then
				Return
			End If

			Me.PositionTabPages()
			Me.SetTabPageRegion()
		End Sub
#End Region

#Region "Events"

#Region "OnMouseEnterElement"
		''' <summary>
		''' CanFireEvent gates the whole base handling, so a disabled or re-entrant event skips it
		''' entirely. The in-progress count is raised around the base call and lowered on both the
		''' exception path and the normal path, so it stays balanced.
		''' </summary>
		Protected Overrides Sub OnMouseEnterElement(ByVal e As UIElementEventArgs)
			' Abort if we can't fire
			If Not Me.EventManager.CanFireEvent(UltraTabControlEventId.MouseEnterElement) Then
				Return
			End If

			Me.EventManager.IncrementInProgress(UltraTabControlEventId.MouseEnterElement)

			Try
				MyBase.OnMouseEnterElement(e)
			Catch
				Me.EventManager.DecrementInProgress(UltraTabControlEventId.MouseEnterElement)
				Throw
			End Try

			Me.EventManager.DecrementInProgress(UltraTabControlEventId.MouseEnterElement)
		End Sub
#End Region

#Region "OnMouseLeaveElement"
		''' <summary>
		''' Uses the same guarded count pattern as mouse-enter, under the MouseLeaveElement id.
		''' </summary>
		Protected Overrides Sub OnMouseLeaveElement(ByVal e As UIElementEventArgs)
			' Abort if we can't fire
			If Not Me.EventManager.CanFireEvent(UltraTabControlEventId.MouseLeaveElement) Then
				Return
			End If

			Me.EventManager.IncrementInProgress(UltraTabControlEventId.MouseLeaveElement)

			Try
				MyBase.OnMouseLeaveElement(e)
			Catch
				Me.EventManager.DecrementInProgress(UltraTabControlEventId.MouseLeaveElement)
				Throw
			End Try

			Me.EventManager.DecrementInProgress(UltraTabControlEventId.MouseLeaveElement)
		End Sub

#End Region


#End Region

#Region "Text"

		''' <summary>
		''' Behaviour is unchanged. The override only hides Text from the property grid,
		''' IntelliSense and designer serialization.
		''' </summary>
		<BrowsableAttribute(False), EditorBrowsable(EditorBrowsableState.Never), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Overrides Property Text() As String
			Get
				Return MyBase.Text
			End Get
			Set(ByVal value As String)
				MyBase.Text = value
			End Set
		End Property

#End Region

#Region "ActiveTabAppearance"

		''' <summary>
		''' Indicates the appearance to use when an UltraTab is active.
		''' </summary>
		<LocalizedCategory("LC_Appearance")> _
		<LocalizedDescription("LD_UltraTabControlBase_P_ActiveTabAppearance")> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property ActiveTabAppearance() As AppearanceBase
			Get
				' Reading the property creates the holder on first use and hooks the sub-object
				' handler at that moment only. The holder's Collection is reassigned on every
				' read, so named appearances resolve against the current Appearances collection.
				If Me.activeTabAppearanceHolder Is Nothing Then
					Me.activeTabAppearanceHolder = New AppearanceHolder()

					AddHandler Me.activeTabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If
				Me.activeTabAppearanceHolder.Collection = Me.Appearances

				Return Me.activeTabAppearanceHolder.Appearance
			End Get
			Set(ByVal value As AppearanceBase)

				' The setter is skipped only when a holder exists, already has an appearance, and
				' value is that same instance. Assigning the same object to a holder without an
				' appearance still stores it and notifies.
				If Me.activeTabAppearanceHolder Is Nothing OrElse _
				   Not Me.activeTabAppearanceHolder.HasAppearance OrElse _
				   value IsNot Me.activeTabAppearanceHolder.Appearance Then

					If Me.activeTabAppearanceHolder Is Nothing Then
						Me.activeTabAppearanceHolder = New AppearanceHolder()

						AddHandler Me.activeTabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If
					Me.activeTabAppearanceHolder.Collection = Me.Appearances
					Me.activeTabAppearanceHolder.Appearance = value

					Me.NotifyPropChange(UltraTabControlPropertyId.ActiveTabAppearance)
				End If
			End Set
		End Property

		<BrowsableAttribute(False)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasActiveTabAppearance() As Boolean
			Get
				' Merely reading ActiveTabAppearance creates the holder, so HasActiveTabAppearance
				' also needs the holder to report HasAppearance before it returns true.
				Return Not Me.activeTabAppearanceHolder Is Nothing AndAlso Me.activeTabAppearanceHolder.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializeActiveTabAppearance() As Boolean
			' Serialized only when an appearance exists and the holder reports that it has
			' settings worth writing.
			Return Me.HasActiveTabAppearance AndAlso Me.activeTabAppearanceHolder.ShouldSerialize()
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetActiveTabAppearance()
			' Reset is a silent no-op without an appearance. Otherwise the holder is reset and a
			' change is raised.
			If Not Me.HasActiveTabAppearance Then
				Return
			End If

			Me.activeTabAppearanceHolder.Reset()

			Me.NotifyPropChange(UltraTabControlPropertyId.ActiveTabAppearance)
		End Sub
#End Region

#Region "ImageSize"

		''' <summary>
		''' Indicates the Size of the icons in the ImageList that the TabControl is associated with.
		''' </summary>
		<LocalizedCategory("LC_Appearance")> _
		<LocalizedDescription("LD_UltraTabControlBase_P_ImageSize")> _
		Public Property ImageSize() As Size
			Get
				Return Me._imageSize
			End Get
			Set(ByVal value As Size)
				' Size compares by value, so setting an equal width and height raises nothing.
				' Serialization is skipped while the size equals DefaultImageSize.
				If value <> Me._imageSize Then
					Me._imageSize = value
					Me.NotifyPropChange(UltraTabControlPropertyId.ImageSize)
				End If
			End Set
		End Property

		Protected Function ShouldSerializeImageSize() As Boolean
			Return Me._imageSize <> UltraTabControlBase.DefaultImageSize
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetImageSize()
			Me.ImageSize = UltraTabControlBase.DefaultImageSize
		End Sub
#End Region ' ImageSize

#Region "HotTrack"

		''' <summary>
		''' Indicates whether the UltraTabControl highlights a UltraTab when the mouse pointer moves over it.
		''' </summary>
		<LocalizedCategory("LC_Appearance")> _
		<LocalizedDescription("LD_UltraTabControlBase_P_HotTrack")> _
		Public Property HotTrack() As Boolean
			Get
				Return Me._hotTrack
			End Get
			Set(ByVal value As Boolean)
				If value <> Me._hotTrack Then
					Me._hotTrack = value

					Me.NotifyPropChange(UltraTabControlPropertyId.HotTrack)
				End If
			End Set
		End Property

		Protected Function ShouldSerializeHotTrack() As Boolean
			Return Me._hotTrack
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetHotTrack()

			Me.HotTrack = False
		End Sub

#End Region

#Region "HotTrackAppearance"

		''' <summary>
		''' Indicates the appearance to use when an UltraTab is highlighted due to HotTrack being turned on.
		''' </summary>
		<LocalizedCategory("LC_Appearance")> _
		<LocalizedDescription("LD_UltraTabControlBase_P_HotTrackAppearance")> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property HotTrackAppearance() As AppearanceBase
			Get
				' Creates the holder and binds it to the collection on read, like
				' ActiveTabAppearance. A change to its font reaches InternalFontChanged through
				' OnSubObjectPropChanged.
				If Me.hotTrackAppearanceHolder Is Nothing Then
					Me.hotTrackAppearanceHolder = New AppearanceHolder()

					AddHandler Me.hotTrackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If
				Me.hotTrackAppearanceHolder.Collection = Me.Appearances

				Return Me.hotTrackAppearanceHolder.Appearance
			End Get
			Set(ByVal value As AppearanceBase)

				' Uses the same skip rule as ActiveTabAppearance: only the same instance on a
				' holder that already has an appearance is ignored.
				If Me.hotTrackAppearanceHolder Is Nothing OrElse _
					Not Me.hotTrackAppearanceHolder.HasAppearance OrElse _
					value IsNot Me.hotTrackAppearanceHolder.Appearance Then

					If Me.hotTrackAppearanceHolder Is Nothing Then
						Me.hotTrackAppearanceHolder = New AppearanceHolder()

						AddHandler Me.hotTrackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If
					Me.hotTrackAppearanceHolder.Collection = Me.Appearances

					Me.hotTrackAppearanceHolder.Appearance = value

					Me.NotifyPropChange(UltraTabControlPropertyId.HotTrackAppearance)
				End If
			End Set
		End Property

		<BrowsableAttribute(False)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasHotTrackAppearance() As Boolean
			Get
				Return Not Me.hotTrackAppearanceHolder Is Nothing AndAlso Me.hotTrackAppearanceHolder.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializeHotTrackAppearance() As Boolean
			Return Me.HasHotTrackAppearance AndAlso Me.hotTrackAppearanceHolder.ShouldSerialize()
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetHotTrackAppearance()

			' Nothing is reset or announced unless a hot-track appearance exists.
			If Not Me.HasHotTrackAppearance Then
				Return
			End If

			Me.hotTrackAppearanceHolder.Reset()

			Me.NotifyPropChange(UltraTabControlPropertyId.HotTrackAppearance)
		End Sub
#End Region

#Region "ImageList"


		''' <summary>
		''' Indicates what ImageList is associated with an UltraTabControl.
		''' </summary>
		<LocalizedDescription("LD_UltraTabControlBase_P_ImageList"), _
		LocalizedCategory("LC_Appearance")> _
		Public Property ImageList() As ImageList
			Get
				Return Me._imageList
			End Get
			Set(ByVal value As ImageList)

				' Compared by reference, so reassigning the same ImageList raises no change.
				If value Is Me._imageList Then
					Return
				End If

				Me._imageList = value

				Me.NotifyPropChange(UltraTabControlPropertyId.ImageList)

			End Set
		End Property

		Protected Function ShouldSerializeImageList() As Boolean
			Return Not (Nothing Is Me._imageList)
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetImageList()

			' Reset clears the field directly and notifies only when a list was set.
			If Nothing Is Me._imageList Then
				Return
			End If

			Me._imageList = Nothing

			Me.NotifyPropChange(UltraTabControlPropertyId.ImageList)

		End Sub
#End Region

#Region "Appearance"
		''' <summary>
		''' Provides access to the actual UltraTabControl appearance object.
		''' </summary>
		<LocalizedCategory("LC_Appearance")> _
		<LocalizedDescription("LD_UltraTabControlBase_P_Appearance")> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property Appearance() As AppearanceBase
			Get

				' The main appearance holder follows the lazy-creation pattern. Its root
				' appearance is what OnSubObjectPropChanged checks first among the holders.
				If Me.appearanceHolder Is Nothing Then

					Me.appearanceHolder = New AppearanceHolder()
					AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If
				Me.appearanceHolder.Collection = Me.Appearances

				Return Me.appearanceHolder.Appearance
			End Get
			Set(ByVal value As AppearanceBase)

				' The same skip rule as the other appearance setters applies here.
				If Me.appearanceHolder Is Nothing OrElse Not Me.appearanceHolder.HasAppearance OrElse value IsNot Me.appearanceHolder.Appearance Then
					If Me.appearanceHolder Is Nothing Then
						Me.appearanceHolder = New AppearanceHolder()
						AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					Me.appearanceHolder.Collection = Me.Appearances

					Me.appearanceHolder.Appearance = value

					Me.NotifyPropChange(UltraTabControlPropertyId.Appearance)
				End If

			End Set
		End Property

		<BrowsableAttribute(False)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasAppearance() As Boolean
			Get
				Return Not Me.appearanceHolder Is Nothing AndAlso Me.appearanceHolder.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializeAppearance() As Boolean
			Return Me.HasAppearance AndAlso Me.appearanceHolder.ShouldSerialize()
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetAppearance()
			' Resetting without an appearance raises nothing.
			If Not Me.HasAppearance Then
				Return
			End If

			Me.appearanceHolder.Reset()

			Me.NotifyPropChange(UltraTabControlPropertyId.Appearance)
		End Sub

		''' <summary>
		''' A collection used to store and manage Appearance objects for general-purpose sharing of Appearance settings.
		''' </summary>
		<LocalizedDescription("LD_UltraTabControlBase_P_Appearances"), _
		LocalizedCategory("LC_Appearance")> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public ReadOnly Property Appearances() As AppearancesCollection
			Get
				' The collection is created on first access with this control as its owner, and
				' its change handler is hooked then. Every appearance holder getter calls this
				' property, so any appearance access creates the collection.
				If Me._appearances Is Nothing Then
					Me._appearances = New AppearancesCollection(Me)
					AddHandler Me._appearances.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				Return Me._appearances
			End Get
		End Property

		<EditorBrowsable(EditorBrowsableState.Never)> _
		Protected Function ShouldSerializeAppearances() As Boolean
			' An empty or never-created collection is not serialized.
			Return Not Me._appearances Is Nothing AndAlso Me._appearances.Count > 0
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetAppearances()
			If Me._appearances Is Nothing Then
				Return
			End If

			' The existing collection is cleared rather than replaced, so its hooked handler and
			' the holders that point at it stay valid.
			Me._appearances.Clear()

			Me.NotifyPropChange(UltraTabControlPropertyId.Appearances)
		End Sub

#End Region

#Region "ClientAreaAppearance"
		''' <summary>
		''' Indicates the appearance to use when the client area of the tab control is painted.
		''' </summary>
		<LocalizedDescription("LD_UltraTabControlBase_P_ClientAreaAppearance")> _
		<LocalizedCategory("LC_Appearance")> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property ClientAreaAppearance() As AppearanceBase
			Get

				' The client area appearance holder is created lazily with the same pattern. Its
				' font changes do not trigger InternalFontChanged.
				If Me.clientAreaAppearanceHolder Is Nothing Then
					Me.clientAreaAppearanceHolder = New AppearanceHolder()

					AddHandler Me.clientAreaAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If
				Me.clientAreaAppearanceHolder.Collection = Me.Appearances

				Return Me.clientAreaAppearanceHolder.Appearance
			End Get
			Set(ByVal value As AppearanceBase)

				' The same skip rule as the other appearance setters applies.
				If Me.clientAreaAppearanceHolder Is Nothing OrElse Not Me.clientAreaAppearanceHolder.HasAppearance OrElse value IsNot Me.clientAreaAppearanceHolder.Appearance Then
					If Me.clientAreaAppearanceHolder Is Nothing Then
						Me.clientAreaAppearanceHolder = New AppearanceHolder()

						AddHandler Me.clientAreaAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If
					Me.clientAreaAppearanceHolder.Collection = Me.Appearances

					Me.clientAreaAppearanceHolder.Appearance = value

					Me.NotifyPropChange(UltraTabControlPropertyId.ClientAreaAppearance)
				End If
			End Set
		End Property

		<BrowsableAttribute(False)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasClientAreaAppearance() As Boolean
			Get
				Return Not Me.clientAreaAppearanceHolder Is Nothing AndAlso Me.clientAreaAppearanceHolder.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializeClientAreaAppearance() As Boolean
			Return Me.HasClientAreaAppearance AndAlso Me.clientAreaAppearanceHolder.ShouldSerialize()
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetClientAreaAppearance()

			' Resetting without a client area appearance raises nothing.
			If Not Me.HasClientAreaAppearance Then
				Return
			End If

			Me.clientAreaAppearanceHolder.Reset()

			Me.NotifyPropChange(UltraTabControlPropertyId.ClientAreaAppearance)
		End Sub
#End Region

#Region "Properties"

		''' <summary>
		''' When the site is removed, the component change service is unhooked before the base site
		''' is cleared.
		''' </summary>
		Public Overrides Property Site() As ISite
			Get
				Return MyBase.Site
			End Get
			Set(ByVal value As ISite)

				If Nothing Is value Then
					Me.UnhookComponentChangeService()
				End If

				MyBase.Site = value

				' When sited in design mode while the designer host is not loading, the first
				' container component is taken as the root ContainerControl.
				' OnTabControlAddedAfterLoad is then queued with BeginInvoke, so it runs after the
				' current siting call has returned rather than inside it.
				If Not value Is Nothing AndAlso value.DesignMode Then

					Dim designerHost As System.ComponentModel.Design.IDesignerHost

					designerHost = TryCast(value.GetService(GetType(System.ComponentModel.Design.IDesignerHost)), System.ComponentModel.Design.IDesignerHost)

					If Not designerHost Is Nothing AndAlso Not designerHost.Loading _
						AndAlso designerHost.Container IsNot Nothing AndAlso designerHost.Container.Components.Count > 0 Then
						Dim rootControl As ContainerControl

						rootControl = TryCast(designerHost.Container.Components(0), ContainerControl)

						If rootControl IsNot Nothing Then
							rootControl.BeginInvoke(New MethodInvoker(AddressOf Me.OnTabControlAddedAfterLoad))
						End If
					End If
				End If
			End Set
		End Property

		''' <summary>
		''' Returns the currently selected (and visible) tab.
		''' </summary>
		<Browsable(False)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Property ActiveTab() As UltraTab
			Get
				' We should return the selected tab if there is no active tab set, to handle missing data events after 
				' a tab has been removed from the collection
				If Me._activeTab Is Nothing Then
					' Falls back to SelectedTab whenever no active tab is stored.
					Return Me.SelectedTab
				End If

				Return Me._activeTab
			End Get
			Set(ByVal value As UltraTab)
				' Use the ActiveTab property since it does not always return the stored value
				Dim oldVal As UltraTab = Me.ActiveTab

				If oldVal Is value Then
					Return
				End If

				' Container validation runs only when switching between two non-null tabs. A
				' failed validation aborts before ActiveTabChanging is raised.
				If Not oldVal Is Nothing AndAlso Not value Is Nothing AndAlso Not Me.InternalValidateContainer() Then
					Return
				End If

				Dim cancelableArgs = New ActiveTabChangingEventArgs(value)

				Me.[RaiseEvent](UltraTabControlEventId.ActiveTabChanging, cancelableArgs)

				' when the control is data-bound and due to a change in the CurrencyManager, the 
				' tab control is being synced up with the new tab position, we should not check to see if 
				' UltraTabControlStripControl will allow the change (because it checks that based on the current 
				' position in the CurrencyManager before the change).
				Dim mustCallInternalValidateContainer As Boolean = True

				If Me.IsBound Then
					Dim stripControl As UltraTabStripControl = TryCast(Me, UltraTabStripControl)

					If Not stripControl Is Nothing AndAlso stripControl.InPositionChanged Then
						mustCallInternalValidateContainer = False
					End If
				End If

				' A cancelled ActiveTabChanging is ignored only for a bound strip control that is
				' inside InPositionChanged. In that case the tab follows the currency position
				' regardless.
				If cancelableArgs.Cancel AndAlso mustCallInternalValidateContainer Then
					Return
				End If

				Me._activeTab = value

				' Items are dirtied only after initialization. A new active tab that is out of
				' view is scrolled into view through EnsureTabInView instead of being dirtied.
				If Me.Initialized Then

					' dirty oldTabItem
					If Not oldVal Is Nothing Then
						Me.TabManager.DirtyTabItem(oldVal, True, False, False)
					End If

					' dirty newTabItem
					If Not Me._activeTab Is Nothing Then
						If Me._activeTab.IsInView Then
							Me.TabManager.DirtyTabItem(Me._activeTab, True, False, False)
						Else
							Me._activeTab.EnsureTabInView()
						End If
					End If

				End If

				' Update the Accessability Information about the selection
				If Not Me._activeTab Is Nothing Then
					' Accessibility clients receive the new tab's visible index, or -1 when the
					' active tab is cleared. ActiveTabChanged then reports both the new and the
					' old tab.
					Me.AccessibilityNotifyClientsInternal(System.Windows.Forms.AccessibleEvents.Selection, Me.ActiveTab.VisibleIndex)
				Else
					Me.AccessibilityNotifyClientsInternal(System.Windows.Forms.AccessibleEvents.Selection, -1)
				End If

				Me.[RaiseEvent](UltraTabControlEventId.ActiveTabChanged, New ActiveTabChangedEventArgs(value, oldVal))

			End Set
		End Property

		''' <summary>
		''' Returns an EventManager object that can be used to control
		''' if events should be raised.
		''' </summary>
		<Browsable(False), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property EventManager() As UltraTabControlEventManager
			Get
				' The event manager is created on first access, so every event guard in the class
				' works against the same instance.
				If Me._eventManager Is Nothing Then
					Me._eventManager = New UltraTabControlEventManager(Me)
				End If

				Return Me._eventManager
			End Get
		End Property


		<Browsable(False), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property CurrentState() As UltraTabControlStates
			Get
				' Builds a flags value for the key mappings. For example, an UltraTabControl with
				' displayed horizontal single-row tabs, whose selected tab is the first selectable
				' one and also active, yields First, Active, IsControl and AreTabsDisplayed.
				Dim states As Integer = 0

				Dim selTab As UltraTab = Me.SelectedTab
				If Not selTab Is Nothing Then
					' When only one tab is selectable, it is both first and last, so both flags
					' are set.
					If selTab Is Me.VisibleTabs.FirstSelectableTab Then
						states = states Or UltraTabControlStates.First
					End If

					If selTab Is Me.VisibleTabs.LastSelectableTab Then
						states = states Or UltraTabControlStates.Last
					End If

					If selTab Is Me.ActiveTab Then
						states = states Or UltraTabControlStates.Active
					End If
				End If

				If TypeOf Me Is UltraTabControl Then
					states = states Or UltraTabControlStates.IsControl

				ElseIf TypeOf Me Is UltraTabStripControl Then
					states = states Or UltraTabControlStates.IsTabStrip

				End If

				If Me.AreTabsDisplayed Then
					states = states Or UltraTabControlStates.AreTabsDisplayed

					If Me.IsVerticalTabOrientation Then
						states = states Or UltraTabControlStates.VerticalOrientation
					End If

					If Me.IsMultiRow Then
						states = states Or UltraTabControlStates.IsMultiRow

						If Not selTab Is Nothing Then
							' Row numbers are compared as 1-based. With a single row, the selected
							' tab is in row 1 of 1 and gets both InFirstRow and InLastRow.
							Dim rowNumber As Integer = Me.TabManager.GetTabItemRowNumber(selTab)

							If rowNumber = 1 Then
								states = states Or UltraTabControlStates.InFirstRow
							End If

							If rowNumber = Me.TabManager.TabRowCount Then
								states = states Or UltraTabControlStates.InLastRow
							End If
						End If
					End If
				End If

				Return CType(states, UltraTabControlStates)
			End Get
		End Property

#End Region

#Region "FirstDisplayedTab"

		''' <summary>
		''' Returns the first visible tab.
		''' </summary>
		<Browsable(False), _
		   DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property FirstDisplayedTab() As UltraTab
			Get
				' TryCast yields Nothing when the tab manager's first displayed item is missing or
				' is not an UltraTab.
				Return TryCast(Me.TabManager.FirstDisplayedTabItem, UltraTab)
			End Get
		End Property
#End Region

#Region "HotTrackedTab"

		''' <summary>
		''' Returns the Tab that the mouse is hovering over.
		''' </summary>
		<Browsable(False), _
		 DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HotTrackedTab() As UltraTab
			Get
				' Nothing is returned when no tab is hot-tracked or the hot-tracked item is not an
				' UltraTab.
				Return TryCast(Me.TabManager.HotTrackTabItem, UltraTab)
			End Get
		End Property

#End Region

	End Class
End Namespace
