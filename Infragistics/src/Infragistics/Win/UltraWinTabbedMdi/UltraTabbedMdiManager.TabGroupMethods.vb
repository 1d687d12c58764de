Imports System.ComponentModel
Imports System.Drawing
Imports System.Globalization
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Security
Imports System.Security.Permissions
Imports System.Windows.Forms
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTabs

Namespace Infragistics.Win.UltraWinTabbedMdi

	''' <summary>
	''' A component to manage the appearance and behavior of Mdi Tabs.
	''' </summary>
	Partial Public Class UltraTabbedMdiManager
		Inherits UltraComponentControlManagerBase

		#Region "Methods"

		#Region "Events"

		Protected Overridable Sub OnSubObjectPropChanged(ByVal propChangeInfo As PropChangeInfo)
			' Only the first matching source is handled. Appearances, splitter appearance, tab
			' groups and hidden tabs changes are forwarded without dirtying the tab groups.
			If HasAppearances AndAlso Object.ReferenceEquals(propChangeInfo.Source, _appearances) Then
				NotifyPropChange(TabbedMdiPropertyIds.Appearances, propChangeInfo)
			ElseIf HasTabSettings AndAlso Object.ReferenceEquals(propChangeInfo.Source, _tabSettings) Then
				Me.DirtyTabGroups(TabbedMdiPropertyIds.TabSettings, propChangeInfo)
				NotifyPropChange(TabbedMdiPropertyIds.TabSettings, propChangeInfo)
			ElseIf HasTabGroupSettings AndAlso Object.ReferenceEquals(propChangeInfo.Source, _tabGroupSettings) Then
				Me.DirtyTabGroups(TabbedMdiPropertyIds.TabGroupSettings, propChangeInfo)
				NotifyPropChange(TabbedMdiPropertyIds.TabGroupSettings, propChangeInfo)
			ElseIf Object.ReferenceEquals(Me.TabGroups, propChangeInfo.Source) Then
				NotifyPropChange(TabbedMdiPropertyIds.TabGroups, propChangeInfo)
			ElseIf HasAppearance AndAlso Object.ReferenceEquals(propChangeInfo.Source, appearanceHolder.RootAppearance) Then
				Me.DirtyTabGroups(TabbedMdiPropertyIds.Appearance, propChangeInfo)
				NotifyPropChange(TabbedMdiPropertyIds.Appearance, propChangeInfo)
			ElseIf HasSplitterAppearance AndAlso Object.ReferenceEquals(propChangeInfo.Source, splitterAppearanceHolder.RootAppearance) Then
				NotifyPropChange(TabbedMdiPropertyIds.SplitterAppearance, propChangeInfo)
			ElseIf Object.ReferenceEquals(propChangeInfo.Source, _hiddenTabs) Then
				NotifyPropChange(TabbedMdiPropertyIds.HiddenTabs, propChangeInfo)
			End If
		End Sub

		#End Region

		#Region "Mdi Tab Related"

		''' <summary>
		''' Creates a new <see cref="MdiTab"/> object.
		''' </summary>
		''' <param name="form">Associated form. If this is null (VB Nothing), Nothing is returned.</param>
		''' <returns>An MdiTab object.</returns>
		Protected Overridable Function CreateMdiTab(ByVal form As Form) As MdiTab
			If form Is Nothing Then Return Nothing

			Return New MdiTab(form)
		End Function

		#End Region

		#Region "TabGroup Related"

		''' <summary>
		''' Creates a new <see cref="MdiTabGroup"/> object.
		''' </summary>
		''' <returns>An MdiTabGroup object.</returns>
		Protected Overridable Function CreateMdiTabGroup() As MdiTabGroup
			Return New MdiTabGroup(Me)
		End Function

		''' <summary>
		''' Creates a control to be used for a specific <see cref="MdiTabGroup"/>.
		''' </summary>
		''' <param name="tabGroup">The MdiTabGroup associated with the control.</param>
		''' <returns>An <see cref="MdiTabGroupControl"/> object.</returns>
		Protected Overridable Function CreateMdiTabGroupControl(ByVal tabGroup As MdiTabGroup) As MdiTabGroupControl
			Return New MdiTabGroupControl(tabGroup, Me)
		End Function

		''' <summary>
		''' Creates a control to be used as a splitter bar.
		''' </summary>
		''' <returns>A SplitterBarControl object.</returns>
		Protected Overridable Function CreateSplitterBarControl() As SplitterBarControl
			Dim splitterBar As New SplitterBarControl(Me)

			' The flag is copied only when the splitter bar is created.
			splitterBar.SuppressLeadingEdge = Me.SuppressSplitterLeadingEdge

			Return splitterBar
		End Function

		#End Region

		#Region "Disposal Related"

		''' <summary>
		''' Releases the unmanaged resources used by the manager and optionally releases the managed resources.
		''' </summary>
		''' <param name="disposing">true to release both managed and unmanaged resources; false to release only unmanaged resources.</param>
		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				' Set first so code reached during the unhooking below can tell that disposal is
				' under way.
				Me._isDisposing = True

				' Unsubclass the mdi client before unhooking from the mdi parent.
				Me.UnsubclassMdiClient()

				' Unhook the mdi parent before the appearance holder is disposed since
				' the property change handler can be called during UnhookMdiParent.
				'
				Me.UnhookMdiParent()

				' Dispose and unhook from events.
				'
				If Not Me.appearanceHolder Is Nothing Then
					RemoveHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					Me.appearanceHolder.Reset()
					Me.appearanceHolder = Nothing
				End If

				If Not Me._appearances Is Nothing AndAlso Not Me._appearances.Disposed Then
					RemoveHandler Me._appearances.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					Me._appearances.Dispose()
					Me._appearances = Nothing
				End If

				If Not Me._tabGroups Is Nothing AndAlso Not Me._tabGroups.Disposed Then
					RemoveHandler Me._tabGroups.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					Me._tabGroups.Dispose()
					Me._tabGroups = Nothing
				End If

				If Not Me._tabSettings Is Nothing AndAlso Not Me._tabSettings.Disposed Then
					RemoveHandler Me._tabSettings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					Me._tabSettings.Dispose()
					Me._tabSettings = Nothing
				End If

				If Not Me._tabGroupSettings Is Nothing AndAlso Not Me._tabGroupSettings.Disposed Then
					RemoveHandler Me._tabGroupSettings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					Me._tabGroupSettings.Dispose()
					Me._tabGroupSettings = Nothing
				End If

				' Click handlers are removed before the context menu is disposed. The items
				' themselves are disposed only after the menu.
				If Not Me.menuItems Is Nothing Then
					For Each item As MenuItem In Me.menuItems
						If Not item Is Nothing Then
							RemoveHandler item.Click, Me.MenuItemClickHandler
						End If
					Next
				End If

				If Not Me._tabContextMenu Is Nothing Then
					' The shared menu is detached from every live group control before it is
					' disposed. Controls already disposing are skipped.
					For Each tabGroupControl As MdiTabGroupControl In Me.TabGroupControls.Values
						If Not tabGroupControl.Disposing AndAlso Not tabGroupControl.IsDisposed Then
							tabGroupControl.ContextMenu = Nothing
						End If
					Next

					RemoveHandler Me._tabContextMenu.Popup, AddressOf OnContextMenuPopup
					Me._tabContextMenu.Dispose()
					Me._tabContextMenu = Nothing
				End If

				If Not Me.menuItems Is Nothing Then
					For Each item As MenuItem In Me.menuItems
						If Not item Is Nothing Then item.Dispose()
					Next
					Me.menuItems = Nothing
				End If

				If Not Me.newTabGroupHorzImage Is Nothing Then
					Me.newTabGroupHorzImage.Dispose()
					Me.newTabGroupHorzImage = Nothing
				End If
				If Not Me.newTabGroupHorzImgStream Is Nothing Then
					Me.newTabGroupHorzImgStream.Close()
					Me.newTabGroupHorzImgStream = Nothing
				End If
				If Not Me.newTabGroupVertImage Is Nothing Then
					Me.newTabGroupVertImage.Dispose()
					Me.newTabGroupVertImage = Nothing
				End If
				If Not Me.newTabGroupVertImgStream Is Nothing Then
					Me.newTabGroupVertImgStream.Close()
					Me.newTabGroupVertImgStream = Nothing
				End If
				If Not Me.newTabGroupVertImageVS2005 Is Nothing Then
					Me.newTabGroupVertImageVS2005.Dispose()
					Me.newTabGroupVertImageVS2005 = Nothing
				End If
				If Not Me.newTabGroupVertImgStreamVS2005 Is Nothing Then
					Me.newTabGroupVertImgStreamVS2005.Close()
					Me.newTabGroupVertImgStreamVS2005 = Nothing
				End If
			End If

			' The base class is always disposed, whether or not disposing is True.
			MyBase.Dispose(disposing)
		End Sub

		#End Region

		#Region "Initialization Related"

		#Region "BeginInit/EndInit"

		''' <summary>
		''' Is called when BeginInit is called. This is a virtual method you can override to provide initialization logic for the manager component.
		''' </summary>
		Protected Overridable Sub OnBeginInit()
		End Sub

		''' <summary>
		''' Is called at the end of the initialization process. This is a virtual method you can override to provide initialization logic for the manager component.
		''' </summary>
		Protected Overridable Sub OnEndInit()
		End Sub

		#End Region

		#End Region

		#Region "Splitter Bar Related"

		''' <summary>
		''' Resolves the requested properties of the splitter bar appearance.
		''' </summary>
		''' <param name="appearance">An appearance to be resolved.</param>
		''' <param name="requestedProps">Appearance props that have not been resolved.</param>
		Protected Friend Overridable Sub ResolveSplitterAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			' Precedence is the splitter appearance, then the manager appearance, then the
			' defaults below. Each merge fills only the props still requested.
			If Me.HasSplitterAppearance Then
				Me.SplitterAppearance.MergeData(appearance, requestedProps)
			End If

			If Me.HasAppearance Then
				Me.Appearance.MergeData(appearance, requestedProps)
			End If

			If Utilities.ShouldSetAppearanceProperty(appearance, requestedProps, AppearancePropFlags.BackColor) Then

				' In the Office 2003 view style the splitter gets a light color.
				'
				Dim splitterColor As Color = If(Me.ViewStyle = Infragistics.Win.UltraWinTabbedMdi.ViewStyle.Office2003, MSColors.OutlookNavPaneLabelItemGradientLight, SystemColors.Control)

				appearance.BackColor = splitterColor

				' The flag is cleared so the BackColor default is not applied again.
				requestedProps = requestedProps And Not AppearancePropFlags.BackColor
			End If

			If Utilities.ShouldSetAppearanceProperty(appearance, requestedProps, AppearancePropFlags.BorderColor3DBase) Then
				' The 3D border base follows the back color, so this must run after BackColor has
				' been resolved.
				appearance.BorderColor3DBase = appearance.BackColor
				requestedProps = requestedProps And Not AppearancePropFlags.BorderColor3DBase
			End If

			If Utilities.ShouldSetAppearanceProperty(appearance, requestedProps, AppearancePropFlags.BorderColor) Then
				Dim borderColor As Color

				' Use the tool border color for the Office 2003 view style and the app workspace
				' color for the VS 2005 view style.
				' 
				If Me.ViewStyle = Infragistics.Win.UltraWinTabbedMdi.ViewStyle.Office2003 Then
					borderColor = MSColors.ToolBorder
				ElseIf Me.ViewStyle = Infragistics.Win.UltraWinTabbedMdi.ViewStyle.VisualStudio2005 Then
					borderColor = SystemColors.AppWorkspace
				Else
					' Other view styles use a darker shade of the resolved back color.
					borderColor = DrawUtility.Dark(appearance.BackColor)
				End If

				appearance.BorderColor = borderColor

				requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
			End If
		End Sub

		#End Region

		#Region "TabGroupManager Related"

		''' <summary>
		''' Activates an MdiChild for the specified tab.
		''' </summary>
		''' <param name="tab">The tab whose form will be activated.</param>
		''' <param name="invokeTabSelecting">
		''' If True, the <see cref="UltraTabbedMdiManager.TabSelecting"/> event is invoked.
		''' </param>
		''' <param name="invokeTabSelected">
		''' If True, the <see cref="UltraTabbedMdiManager.TabSelected"/> event is invoked.
		''' </param>
		''' <param name="allowCancel">Whether to allow the <see cref="UltraTabbedMdiManager.TabSelecting"/>
		''' event to be cancelled.
		''' </param>
		''' <param name="activate">
		''' If True, the form is activated. If false, the form is not activated but the tab is selected in its tab group.
		''' </param>
		Friend Sub ActivateMdiChild( _
			ByVal tab As MdiTab, _
			ByVal invokeTabSelecting As Boolean, _
			ByVal invokeTabSelected As Boolean, _
			ByVal allowCancel As Boolean, _
			ByVal activate As Boolean)
			' Prevent re-entrancy
			'
			If Me._isActivatingMdiChild Then Return

			If tab Is Nothing OrElse tab.Form Is Nothing Then Return

			' The flag makes re-entrant calls return at once. It is cleared in the Finally, so a
			' cancel, an early return or an exception cannot leave it set.
			Me._isActivatingMdiChild = True

			Try
				' Fire the TabSelecting event.
				'
				If invokeTabSelecting Then
					Dim e As New CancelableMdiTabEventArgs(tab)
					Me.InvokeEvent(TabbedMdiEventIds.TabSelecting, e)

					' A TabSelecting cancel is honoured only when allowCancel is True. Otherwise
					' the handler's Cancel is ignored.
					If allowCancel AndAlso e.Cancel Then Return
				End If

				If activate Then
					' If we're trying to activate an MDI child that's already active
					' make sure that the MdiParent doesn't have focus.  In the case
					' of cycling through tabs using CTRL+TAB, the OS will already
					' be trying to activate the next MDI child when the OS tries
					' to focus it.  At that time, we'll still have focus somewhere
					' in the child, but when we return, focus will have been set 
					' to the MdiParent because nothing had focus in the MdiChild.
					If (tab.IsFormActive) Then
						' MdiChild is already active, but make sure that the MdiParent
						' doesn't have focus
						If Not Me.MdiParent Is Nothing AndAlso _
							Not CType(Me.MdiParent, ContainerControl).ActiveControl Is tab.Form Then
							' A Form is a ContainerControl, so this cast always succeeds for a
							' non-null form.
							Dim c As Control = CType(tab.Form, ContainerControl).ActiveControl

							' Deal with nested containers
							While (TypeOf c Is IContainerControl)
								' Walks down to the innermost active control. The loop stops at
								' Nothing, because TypeOf Nothing Is IContainerControl is False.
								c = CType(c, IContainerControl).ActiveControl
							End While

							If Not c Is Nothing AndAlso _
								c.ContainsFocus = False AndAlso c.CanFocus = True Then

								Try
									c.Focus()
								Catch ex As SecurityException
									' Security exception caught if full trust is revoked
								End Try
							End If
						End If
					Else
						' MdiChild is not active so try to activate it
						tab.Form.Activate()
					End If
				End If

				' Select the tab in its tab group.
				tab.TabGroup.InitializeSelectedTab(tab)

				' Ensure that the activated tab if off screen is scrolled into view.
				'
				tab.EnsureTabInView()

				If invokeTabSelected Then Me.InvokeEvent(TabbedMdiEventIds.TabSelected, New MdiTabEventArgs(tab))

			Finally
				Me._isActivatingMdiChild = False
				' Runs on every exit path, including a cancelled TabSelecting, so TabActivated
				' reflects whatever child actually ended up active.
				Me.InvokeTabActivatedEvent()
			End Try
		End Sub

		''' <summary>
		''' Determines whether the form subclasser can continue to make form activation or not.
		''' </summary>
		''' <param name="form">MdiChild form being activated.</param>
		Friend Function ShouldSubclasserAllowFormActivation(ByVal form As Form) As Boolean
			' Do not need to initialize tab settings during the initialization phase.
			'
			If Me.IsInitializing Then
				Return True
			End If

			' If we are activating the child - don't invoke the TabSelecting event.
			'
			If Me.IsActivatingMdiChild Then
				' While ActivateMdiChild is running it has already raised TabSelecting, so it must
				' not be raised twice.
				Return True
			End If

			Dim tab As MdiTab = Me.GetTabFromForm(form, False, False, False)
			If tab Is Nothing Then
				Return True
			End If

			Dim e As New CancelableMdiTabEventArgs(tab)
			Me.InvokeEvent(TabbedMdiEventIds.TabSelecting, e)

			' A handler that cancels TabSelecting makes the subclasser refuse the form activation.
			Return Not e.Cancel
		End Function

		''' <summary>
		''' Determines whether the form subclasser should notify before any form activation.
		''' </summary>
		''' <param name="form">MdiChild form being activated.</param>
		Friend Function ShouldSubclasserNotifyFormActivation(ByVal form As Form) As Boolean
			Dim tab As MdiTab = Me.GetTabFromForm(form, True, True, True)

			' The new form that's being created.
			If tab Is Nothing Then
				Return True
			End If

			' Ensure this is not the active tab as there's no point in setting it.
			Return Not tab.IsSelected
		End Function

		''' <summary>
		''' Notifies manager of a form activation which may have occured outside of a tab activation.
		''' </summary>
		''' <param name="form">MdiChild form being activated.</param>
		Friend Sub AfterSubclasserFormActivation(ByVal form As Form)
			' Do not need to initialize tab settings during the initialization phase.
			'
			If Me.IsInitializing Then
				Return
			End If

			' If we are activating the child already then skip this otherwise there's a chance
			' for the active/selected tabs to get out of synch.
			'
			If Me.IsActivatingMdiChild Then
				' ActivateMdiChild selects the tab itself; selecting here as well could leave the
				' active and selected tabs disagreeing.
				Return
			End If

			Dim tab As MdiTab = Me.TabFromForm(form)
			If tab Is Nothing Then
				Return
			End If

			Dim group As MdiTabGroup = tab.TabGroup

			If Not group Is Nothing Then
				group.InitializeSelectedTab(tab)
			End If

			' Ensure that the activated tab if off screen is scrolled into view.
			'
			tab.EnsureTabInView()

			Dim e As New MdiTabEventArgs(tab)

			Me.InvokeEvent(TabbedMdiEventIds.TabSelected, e)

			Me.InvokeTabActivatedEvent()
		End Sub

		''' <summary>
		''' Checks if the tab is allowed to do a selection cancel
		''' </summary>
		''' <param name="tab">The tab to check.</param>
		''' <returns>False for the active tab and the top most tab of its tab group.</returns>
		Friend Function CanAllowSelectionCancel(ByVal tab As MdiTab) As Boolean
			If tab Is Nothing Then Return True

			' Never allow cancellation on the currently active tab.
			If tab Is Me.ActiveTab Then Return False

			' Nor on the top most tab of its tab group.
			If Me.GetTopMostTab(tab.TabGroup) Is tab Then Return False

			Return True
		End Function

		Private Sub InvokeTabActivatedEvent()
			' Use the currently active mdi child and take into consideration
			' if it is the same form that we cached before.
			Dim activeChild As Form = If(Me.MdiParent Is Nothing, Nothing, Me.MdiParent.ActiveMdiChild)
			Dim activeTab As MdiTab = If(activeChild Is Nothing, Nothing, Me.GetTabFromForm(activeChild, True, False, False))

			' TabActivated fires only for a real change of active tab outside an activation in
			' progress. The else branch still records the tab, so a change that happens during
			' activation is not reported later as new.
			If Not Me.IsActivatingMdiChild AndAlso _
				Not Me.SubclasserActivatingMdiChild AndAlso _
				Not activeTab Is Me.lastActivatedTab AndAlso Not activeTab Is Nothing Then

				Me.lastActivatedTab = activeTab
				Me.VerifyMaximizedTabGroup()

				Dim e As New MdiTabEventArgs(activeTab)
				Me.InvokeEvent(TabbedMdiEventIds.TabActivated, e)
			Else
				' Just to be safe, set the last activated form to the activated
				' mdi child so we dont miss the next opportunity to fire the event.
				' For example, when you do the alt+tab operation.
				'
				Me.lastActivatedTab = activeTab

				Me.VerifyMaximizedTabGroup()

			End If
		End Sub

		''' <summary>
		''' Dirties the position of the TabGroup and repositions the TabGroups.
		''' </summary>
		''' <param name="tabGroup">The TabGroup whose position will be dirtied.</param>
		Friend Sub DirtyGroupPosition(ByVal tabGroup As MdiTabGroup)
			' During initialization no group is dirtied or repositioned.
			If Me.IsInitializing Then
				Return
			End If

			Me.TabGroupManager.DirtyTabGroup(tabGroup)
			Me.PositionAndSizeTabGroups()
		End Sub

		''' <summary>
		''' Initializes a Tab's form settings.
		''' </summary>
		''' <param name="tab">The Tab which contains the form for which settings will be initialized.</param>
		Friend Sub InitializeTabFormSettings(ByVal tab As MdiTab)
			' Form settings are applied only once per tab; later calls return at once.
			If tab Is Nothing OrElse tab.IsFormInitialized Then
				Return
			End If

			' Don't initialize the tab when the manager is disabled
			If Me.Enabled = False Then
				Return
			End If

			' Check for unattached form window, in which case we can't activate
			If tab.MdiChild Is Nothing Then
				Return
			End If

			' A custom tab is marked as an Mdi tab when its form is being opened
			' so that it can be added to the tab group.
			'
			If tab.IsCustomTab Then
				tab.CustomMdiTab.IsMdiTab = True
			End If

			' Asserting unmanaged code permission allows redraw to be suppressed during the form
			' setup. Without that permission a SecurityException is caught and the tab is set up
			' with redraw left on.
			Dim permission As New SecurityPermission(SecurityPermissionFlag.UnmanagedCode)

			Try
				permission.Assert()

				Me.SetRedraw(False)

				tab.InitializeTabFormSettings()

				Me.DelayedRedraw()
			Catch e As SecurityException
				tab.InitializeTabFormSettings()
			End Try

		End Sub

		Private Sub DelayedMdiClientRedraw()
			Me.SetRedraw(True)
		End Sub

		Private Sub OnApplicationIdle(ByVal sender As Object, ByVal e As EventArgs)
			' The handler unhooks itself, so redraw is turned back on once per hook of
			' Application.Idle.
			RemoveHandler Application.Idle, AddressOf Me.OnApplicationIdle
			Me.hookedIdle = False
			Me.SetRedraw(True)
		End Sub

		#End Region

		#Region "Notifications"

		''' <summary>
		''' Notifies the manager that its child form's visibility has changed.
		''' </summary>
		''' <param name="tab">The tab whose visibility has changed.</param>
		Friend Sub MdiChildVisibilityChanged(ByVal tab As MdiTab)
			' A visible tab that already has a group is repainted. A visible tab without a group
			' is added to one. A hidden tab is removed from its group.
			If tab.IsFormVisible Then
				If Not tab.TabGroup Is Nothing Then
					tab.TabGroup.DirtyTabManager(MdiTabGroup.TabManagerChangeType.Collection Or MdiTabGroup.TabManagerChangeType.Invalidate)
				Else
					Me.AddTabToTabGroup(tab)
				End If
			Else
				Me.RemoveTabFromTabGroup(tab)
			End If
		End Sub

		#End Region

		#Region "Move Tab"

		''' <summary>
		''' Moves all the tabs from the specified TabGroup to the TabGroup specified by the param.
		''' </summary>
		''' <param name="tabGroup">The TabGroup to move the tabs from.</param>
		''' <param name="position">The location to which the tabs from tabGroup will be moved.</param>
		Friend Sub MoveAllTabs(ByVal tabGroup As MdiTabGroup, ByVal position As MdiTabGroupPosition)
			If EventManager.InProgress(TabbedMdiEventIds.RestoreTab) Then
				' Tabs may not be moved while a RestoreTab event is being handled.
				Throw New InvalidOperationException(SR.GetString(Nothing, "LE_V2_Exception_64"))
			End If

			Dim destGroup As MdiTabGroup = Me.TabGroupFromPosition(tabGroup, position)

			' When the position resolves to the source group, no tabs move.
			If tabGroup Is destGroup Then
				Return
			End If

			Me.SuspendLayout()

			Try
				' Traverse the collection backwards because the collection will be
				' getting smaller as we remove the tabs.
				For i As Integer = tabGroup.Tabs.Count - 1 To 0 Step -1
					Dim tab As MdiTab = tabGroup.Tabs(i)

					' Allow form activation - when the new tab gets made the active tab  
					' the active form should be activated as well
					Me.MoveTab(tab, destGroup, 0, False, True)
				Next
			Finally
				Me.ResumeLayout(True)
			End Try
		End Sub

		''' <summary>
		''' Repositions the specified tab relative to the specified relative tab and the position.
		''' </summary>
		''' <param name="tabToReposition">The tab which will be repositioned.</param>
		''' <param name="relativeTab">The tab relative to which <paramref name="tabToReposition"/> will be repositioned.</param>
		''' <param name="relativePosition">The position specifying where <paramref name="tabToReposition"/> will be positioned 
		''' in relative to <paramref name="relativeTab"/>.</param>
		Friend Sub RepositionTab(ByVal tabToReposition As MdiTab, ByVal relativeTab As MdiTab, ByVal relativePosition As MdiTabPosition)
			If EventManager.InProgress(TabbedMdiEventIds.RestoreTab) Then
				Throw New InvalidOperationException(SR.GetString(Nothing, "LE_V2_Exception_64"))
			End If

			If Not tabToReposition.IsFormVisible Then
				Throw New InvalidOperationException(SR.GetString(Nothing, "LE_V2_Exception_35"))
			End If

			If Not relativeTab.IsFormVisible Then
				Throw New InvalidOperationException(SR.GetString(Nothing, "LE_V2_Exception_38"))
			End If

			' A tab with no group is added as new. Only a tab that already belongs to a group gets
			' delayExpand.
			Dim addNew As Boolean = tabToReposition.TabGroup Is Nothing
			Dim delayExpand As Boolean = Not addNew

			Select Case relativePosition
				Case MdiTabPosition.First
					Me.MoveTab(tabToReposition, relativeTab.TabGroup, 0, addNew, delayExpand)

				Case MdiTabPosition.Last
					Me.MoveTab(tabToReposition, relativeTab.TabGroup, relativeTab.TabGroup.Tabs.Count, addNew, delayExpand)

				Case MdiTabPosition.Previous
					' Placing a tab before or after itself does nothing; First and Last still move
					' it.
					If tabToReposition Is relativeTab Then Return

					If relativeTab.TabGroup IsNot tabToReposition.TabGroup Then
						Me.MoveTab(tabToReposition, relativeTab.TabGroup, DirectCast(relativeTab, ITabItem).Index, addNew, delayExpand)
						Return
					End If

					' Repositioning within the same tab group.
					'
					Dim relativeTabIndex As Integer = DirectCast(relativeTab, ITabItem).Index
					Dim tabToRepositionIndex As Integer = DirectCast(tabToReposition, ITabItem).Index

					Dim desiredIndex As Integer

					' if the tabToReposition is before the relativeTab we have to
					' account for removing it since the desired position is relative to the 
					' relativeTab
					'
					If tabToRepositionIndex < relativeTabIndex Then
						desiredIndex = relativeTabIndex - 1
					Else
						desiredIndex = relativeTabIndex
					End If

					Me.MoveTab(tabToReposition, relativeTab.TabGroup, desiredIndex, addNew, delayExpand)

				Case MdiTabPosition.Next
					If tabToReposition Is relativeTab Then Return

					If relativeTab.TabGroup IsNot tabToReposition.TabGroup Then
						Me.MoveTab(tabToReposition, relativeTab.TabGroup, (DirectCast(relativeTab, ITabItem).Index + 1), addNew, delayExpand)
						Return
					End If

					' Repositioning within the same tab group.
					'
					Dim relativeTabIndex As Integer = DirectCast(relativeTab, ITabItem).Index
					Dim tabToRepositionIndex As Integer = DirectCast(tabToReposition, ITabItem).Index

					Dim desiredIndex As Integer

					' if the tabToReposition is before the relativeTab we keep the original index
					' since the destination will be relative to the tab displayed after it
					' 
					If tabToRepositionIndex > relativeTabIndex Then
						desiredIndex = relativeTabIndex + 1
					Else
						desiredIndex = relativeTabIndex
					End If

					Me.MoveTab(tabToReposition, relativeTab.TabGroup, desiredIndex, addNew, delayExpand)

			End Select
		End Sub

		#End Region

		#Region "TabGroup Helper Methods"

		Friend Function GetTabGroupControl(ByVal mdiTabGroup As MdiTabGroup) As MdiTabGroupControl
			Return TryCast(Me.TabGroupControls.Item(mdiTabGroup), MdiTabGroupControl)
		End Function

		''' <summary>
		''' Calculates the index for a Tab relative to its TabGroup.
		''' </summary>
		''' <param name="tab">The tab whose index will be calculated.</param>
		''' <param name="parentTabGroupToFind">The tabgroup whose index will be calculated.</param>
		''' <returns>Will return -1 if tab is null (VB Nothing).</returns>
		Friend Function GetTabGroupIndex(ByVal tab As MdiTab, ByVal parentTabGroupToFind As MdiTabGroup) As Integer
			' Traverse up the chain until we've found parentTabGroupToFind,
			' otherwise keep going since the tab can reside in any TabGroup.
			'
			Dim current As MdiTabGroup = If(tab Is Nothing, Nothing, tab.TabGroup)
			' Example: a tab in group C, whose parent is B, whose parent is parentTabGroupToFind,
			' returns B.Index. If parentTabGroupToFind is Nothing, the walk reaches the root and
			' returns the index of the top-level group.
			Dim parentGroup As MdiTabGroup = If(current Is Nothing, Nothing, current.Parent)

			While parentGroup IsNot Nothing AndAlso parentGroup IsNot parentTabGroupToFind
				current = parentGroup
				parentGroup = parentGroup.Parent
			End While

			' -1 is returned for a null tab, a tab without a group, or a group that is not below
			' parentTabGroupToFind.
			If parentGroup IsNot parentTabGroupToFind OrElse current Is Nothing Then
				Return -1
			End If

			Return current.Index
		End Function

		''' <summary>
		''' Calculates the client/available extent for a TabGroup.
		''' </summary>
		''' <param name="parentTabGroup">The parent TabGroup whose available extent will be calculated.</param>
		''' <returns>The available extent for parentTabGroup.</returns>
		''' <seealso cref="CalculateSizableExtent"/>
		''' <seealso cref="MdiTabGroup.ClientExtent"/>
		Friend Function CalculateCommonExtent(ByVal parentTabGroup As MdiTabGroup) As Integer
			' If we have a null parentTabGroup then the available extent is just the size of the MdiClient.
			If parentTabGroup Is Nothing Then
				Return Me.CommonMdiClientExtent
			End If

			' A negative client extent is reported as 0.
			Return Math.Max(0, parentTabGroup.ClientExtent)
		End Function

		''' <summary>
		''' Calculates the sizable extent for a child TabGroup.
		''' </summary>
		''' <param name="parentTabGroup">The parent TabGroup whose sizable extent will be calculated.</param>
		''' <returns>The sizable extent for parentTabGroup.</returns>
		''' <seealso cref="CalculateCommonExtent"/>
		''' <seealso cref="MdiTabGroup.ClientExtent"/>
		Friend Function CalculateSizableExtent(ByVal parentTabGroup As MdiTabGroup) As Integer
			' If we have a null parent tabGroup we'll use the available extent of the mdi client.
			'
			If parentTabGroup Is Nothing Then
				Return Me.AvailableMdiClientExtent
			End If

			' A top-level group's sizable extent is the MDI client extent. Deeper groups use their
			' grandparent's client extent.
			If parentTabGroup.Parent Is Nothing Then
				Return Me.CommonMdiClientExtent
			End If

			Return parentTabGroup.Parent.ClientExtent
		End Function

		Friend Shared Function GetFirstLeafTabGroup(ByVal tabGroups As MdiTabGroupsCollection) As MdiTabGroup
			' An empty collection gives Nothing. Otherwise the recursion follows the first child
			' at each level until it reaches a group with no child groups.
			If tabGroups.Count = 0 Then
				Return Nothing
			End If

			Dim first As MdiTabGroup = tabGroups(0)

			If first.HasTabGroups Then
				Return UltraTabbedMdiManager.GetFirstLeafTabGroup(first.TabGroups)
			End If

			Return first
		End Function

		Friend Shared Function GetLastLeafTabGroup(ByVal tabGroups As MdiTabGroupsCollection) As MdiTabGroup
			' Same as GetFirstLeafTabGroup, but the last child is followed at each level.
			If tabGroups.Count = 0 Then
				Return Nothing
			End If

			Dim last As MdiTabGroup = tabGroups(tabGroups.Count - 1)

			If last.HasTabGroups Then
				Return UltraTabbedMdiManager.GetLastLeafTabGroup(last.TabGroups)
			End If

			Return last
		End Function

		Friend Function CalculateMaxTabGroupRows() As Integer
			Return Me.CalculateTabGroupRowsColsHelper(Nothing, System.Windows.Forms.Orientation.Horizontal)
		End Function

		Friend Function CalculateMaxTabGroupCols() As Integer
			Return Me.CalculateTabGroupRowsColsHelper(Nothing, System.Windows.Forms.Orientation.Vertical)
		End Function

		Private Sub VerifyMaximizedTabGroup()

			' Initialize the maximized tab group.
			'
			If Me.IsActiveTabGroupMaximized Then
				' The maximized state follows the group of the last activated tab. When no tab was
				' activated, Nothing is passed and the groups are restored.
				Me.MaximizeTabGroup(If((Me.lastActivatedTab Is Nothing), Nothing, lastActivatedTab.TabGroup), True)
			Else
				Me.MaximizeTabGroup(Nothing, True)
			End If

		End Sub

		''' <summary>
		''' Maximizes the specified tab group.
		''' </summary>
		''' <param name="tabGroupToMaximize">The tab group to maximize.</param>
		Private Sub MaximizeTabGroup(ByVal tabGroupToMaximize As MdiTabGroup, ByVal cachePreMaximizedExtent As Boolean)
			' Passing Nothing while nothing is maximized, or the already maximized group, does
			' nothing. No extents are cached or reset in that case.
			If tabGroupToMaximize Is Me.maximizedTabGroup Then
				Return
			End If

			If Me.IsInitializing OrElse Me.IsRestoringTabs OrElse Me.IsRestoringTabGroup Then
				Return
			End If

			Dim oldTabGroup As MdiTabGroup = Me.maximizedTabGroup
			Dim newTabGroup As MdiTabGroup = tabGroupToMaximize

			Me.SuspendLayout()

			Try

				' Restoring a maximized tab group
				'
				If newTabGroup Is Nothing Then
					' Restoring gives every nested group the extent cached when maximizing began.
					Dim tg As MdiTabGroup
					For Each tg In Me.TabGroups.GetNestedTabGroups(False)
						tg.InitializeExtent(tg.PreMaximizedExtent)
					Next tg

				Else
					' Maximizing a tab group
					'
					If oldTabGroup Is Nothing AndAlso cachePreMaximizedExtent Then
						Me.VerifyTabGroupExtents()

						' Cache the extents before they are reset. When the tab group
						' is restored, it gets its cached extent back.
						'
						Dim tg As MdiTabGroup
						For Each tg In Me.TabGroups.GetNestedTabGroups(False)
							tg.CachePreMaximizedExtent()
						Next tg
					End If
				End If

				' The field is updated before the extents are reset and the groups dirtied, so the
				' layout pass sees the new maximized group.
				Me._maximizedTabGroup = tabGroupToMaximize

				' Maximized 
				'
				If Not newTabGroup Is Nothing Then
					Dim tg As MdiTabGroup
					For Each tg In Me.TabGroups.GetNestedTabGroups(False)
						tg.InitializeExtent(-1)
					Next tg
				End If

				Me.DirtyTabGroups(TabbedMdiPropertyIds.Extent)

				Me.SynchronizeSplitterProperties()

			Finally
				Me.ResumeLayout(True)
			End Try
		End Sub

		''' <summary>
		''' Sets isDraggingTab flag which gets set when a drag drop tab gets initiated.
		''' </summary>
		Friend Sub OnDragTabStart()
			Me.isDraggingTab = True
		End Sub

		''' <summary>
		''' Resets isDraggingTab flag which gets set when a drag drop tab is in progress.
		''' </summary>
		Friend Sub OnDragTabEnd()
			Me.isDraggingTab = False
		End Sub

		#End Region

		#Region "Tab Font Metrics"

		''' <summary>
		''' Creates the greatest font required to display the tab text for all states.
		''' </summary>
		''' <param name="tabGroup">The TabGroup whose font is used as the basis for the returned font.</param>
		''' <returns>An System.Drawing.Font object.</returns>
		Friend Function CreateTabMetricsFont(ByVal tabGroup As MdiTabGroup) As Font
			Dim baseFont As Font = Me.GetBaseFont(tabGroup)
			Dim groupTabSettings As MdiTabSettings = If(tabGroup.HasTabSettings, tabGroup.TabSettings, Nothing)
			Dim globalTabSettings As MdiTabSettings = If(Me.HasTabSettings, Me.TabSettings, Nothing)

			' The returned font must fit the text in every tab state, so the appearances of the
			' state combinations are resolved and the largest font is built from them.
			Dim appearanceValues(5) As AppearanceData

			appearanceValues(0) = MdiTab.ResolveTabFontAppearance(tabGroup, TabState.Selected Or TabState.Active Or TabState.Hot, groupTabSettings, globalTabSettings)
			appearanceValues(1) = MdiTab.ResolveTabFontAppearance(tabGroup, TabState.Selected Or TabState.Active, groupTabSettings, globalTabSettings)
			appearanceValues(2) = MdiTab.ResolveTabFontAppearance(tabGroup, TabState.Selected Or TabState.Hot, groupTabSettings, globalTabSettings)
			appearanceValues(3) = MdiTab.ResolveTabFontAppearance(tabGroup, TabState.Selected, groupTabSettings, globalTabSettings)
			appearanceValues(4) = MdiTab.ResolveTabFontAppearance(tabGroup, TabState.Hot, groupTabSettings, globalTabSettings)
			appearanceValues(5) = MdiTab.ResolveTabFontAppearance(tabGroup, TabState.Normal, groupTabSettings, globalTabSettings)

			Return Utilities.CreateLargestFont(appearanceValues, baseFont)
		End Function

		#End Region

		#Region "UIElement Methods"

		''' <summary>
		''' Used to return the Tab's UIElement.
		''' </summary>
		''' <param name="tab">The tab whose UIElement will be returned.</param>
		Friend Function GetUIElement(ByVal tab As MdiTab) As UIElement
			If tab Is Nothing Then Return Nothing

			Dim tabGroup As MdiTabGroup = tab.TabGroup

			If tabGroup Is Nothing OrElse Not tabGroup.HasTabManager Then
				Return Nothing
			End If

			Return tabGroup.TabManager.GetUIElement(tab)
		End Function

		#End Region

		#Region "ProcessMnemonic"

		Friend Function ProcessMnemonic(ByVal character As Char, ByVal tabGroup As MdiTabGroup) As Boolean
			' Only process the mnemonic for the leftmost leaf tab group.
			'
			If Not Me.HasTabGroups OrElse Not tabGroup Is UltraTabbedMdiManager.GetFirstLeafTabGroup(Me.TabGroups) Then
				Return False
			End If

			' Process the mnemonic on the active tab.
			Dim activeTab As MdiTab = Me.ActiveTab

			If activeTab Is Nothing Then
				Return False
			End If

			' We'll start at the next tab in the current tab group and go to the end.
			Dim startingTabGroup As MdiTabGroup = activeTab.TabGroup
			' Search order for an active tab at index 2 of group G: G's tabs from index 3 on, then
			' every later leaf group, then the leaf groups from the first one up to G, and finally
			' G's tabs 0 through 2. The active tab itself is tried last.
			Dim startingIndex As Integer = DirectCast(activeTab, ITabItem).Index + 1

			' Variables to keep track of how far we've looped.
			Dim i As Integer = startingIndex
			Dim loopedTabGroup As MdiTabGroup = startingTabGroup

			While Not loopedTabGroup Is Nothing

				While i < loopedTabGroup.Tabs.Count
					If Me.ProcessMnemonic(character, loopedTabGroup.Tabs.Item(i)) Then
						Return True
					End If

					i += 1
				End While

				' Go to the next tab group, starting with the first tab in each tab group
				loopedTabGroup = loopedTabGroup.NextLeafTabGroup
				i = 0

			End While

			' Now we've gone beyond the last tab group.  We need to loop though all of the tab groups
			' from the beginning to this group now.
			loopedTabGroup = UltraTabbedMdiManager.GetFirstLeafTabGroup(Me.TabGroups)

			' This loop ends only when the chain of NextLeafTabGroup from the first leaf reaches
			' the starting group, so that group must be a leaf in this manager's tree.
			While Not loopedTabGroup Is startingTabGroup
				For i = 0 To loopedTabGroup.Tabs.Count - 1
					If Me.ProcessMnemonic(character, loopedTabGroup.Tabs.Item(i)) Then
						Return True
					End If
				Next

				loopedTabGroup = loopedTabGroup.NextLeafTabGroup
			End While

			' Now handle the pieces from the start of the current tab group to the active tab, which is left to handle
			For i = 0 To startingIndex - 1
				If Me.ProcessMnemonic(character, startingTabGroup.Tabs.Item(i)) Then
					Return True
				End If
			Next

			Return False
		End Function

		Private Function ProcessMnemonic(ByVal character As Char, ByVal tab As MdiTab) As Boolean
			' Disabled or hidden forms never take a mnemonic.
			If False = tab.IsFormEnabled OrElse False = tab.IsFormVisible Then
				Return False
			End If

			If Not Control.IsMnemonic(character, tab.TextResolved) Then
				Return False
			End If

			tab.Activate()
			Return True
		End Function

		#End Region

		#Region "Point/Rectangle To {Screen|Client}"

		Friend Function PointToClient(ByVal tabGroup As MdiTabGroup, ByVal screenPt As Point) As Point
			Dim tgc As MdiTabGroupControl = TryCast(Me.TabGroupControls.Item(tabGroup), MdiTabGroupControl)

			' With no control for the group, Point.Empty is returned. Callers cannot tell this
			' apart from a real origin point.
			If tgc Is Nothing Then
				Return Point.Empty
			End If

			Return tgc.PointToClient(screenPt)
		End Function

		Friend Function PointToScreen(ByVal tabGroup As MdiTabGroup, ByVal clientPt As Point) As Point
			Dim tgc As MdiTabGroupControl = TryCast(Me.TabGroupControls.Item(tabGroup), MdiTabGroupControl)

			If tgc Is Nothing Then
				Return Point.Empty
			End If

			Return tgc.PointToScreen(clientPt)
		End Function

		Friend Function RectangleToClient(ByVal tabGroup As MdiTabGroup, ByVal screenRect As Rectangle) As Rectangle
			Dim tgc As MdiTabGroupControl = TryCast(Me.TabGroupControls.Item(tabGroup), MdiTabGroupControl)

			If tgc Is Nothing Then
				Return Rectangle.Empty
			End If

			Return tgc.RectangleToClient(screenRect)
		End Function

		Friend Function RectangleToScreen(ByVal tabGroup As MdiTabGroup, ByVal clientRect As Rectangle) As Rectangle
			Dim tgc As MdiTabGroupControl = TryCast(Me.TabGroupControls.Item(tabGroup), MdiTabGroupControl)

			If tgc Is Nothing Then
				Return Rectangle.Empty
			End If

			Return tgc.RectangleToScreen(clientRect)
		End Function

		#End Region

		#Region "ShowDragDropContextMenu"

		Friend Sub ShowDragDropContextMenu(ByVal tab As MdiTab, ByVal screenPt As Point)
			' Recreate the menu items
			Me.InitializeTabContextMenu(tab, MdiTabContextMenu.Reposition)

			Me.tabForContextMenu = tab

			Dim tabGroup As MdiTabGroup = tab.TabGroup

			Dim e As New MdiTabContextMenuEventArgs(Me, tab, Me.TabContextMenu, MdiTabContextMenu.Reposition)

			' Fire the InitializeContextMenu event...
			Me.InvokeEvent(TabbedMdiEventIds.InitializeContextMenu, e)

			' Clearing the items on cancel keeps the Reposition items from showing up in a later
			' popup.
			If e.Cancel Then
				Me.TabContextMenu.MenuItems.Clear()
				Return
			End If

			Dim ctrl As Control = TryCast(Me.TabGroupControls.Item(tabGroup), Control)

			' The tab's group has no control to show the menu on, so the items are cleared and no
			' menu appears.
			If ctrl Is Nothing Then
				Me.TabContextMenu.MenuItems.Clear()
				Return
			End If

			Dim pt As Point = ctrl.PointToClient(screenPt)

			' Ignore the context menu popup while this menu is shown.
			Me.ignoreContextMenuPopup = True

			Try
				' Shows the menu
				Me.TabContextMenu.Show(ctrl, pt)
			Finally
				Me.ignoreContextMenuPopup = False
			End Try
		End Sub

		#End Region

		#Region "ResetFormPosition"

		Friend Sub ResetFormPosition(ByVal tab As MdiTab)
			Dim tabForm As Form = tab.Form

			' The window state is set back to Normal even when the bounds update below is skipped.
			If tab.IsFormInitialized AndAlso tabForm IsNot Nothing AndAlso tabForm.WindowState <> FormWindowState.Normal Then
				tabForm.WindowState = FormWindowState.Normal
			End If

			' Bail if we are in the process of doing some other operation.
			If Me.PositioningControls OrElse _
				Me.IsLayoutSuspended OrElse _
				Me.IsUpdating OrElse _
				Me.Enabled = False Then
				Return
			End If

			If tabForm Is Nothing OrElse tabForm.IsDisposed OrElse tabForm.Disposing Then
				Return
			End If

			Dim tabGroup As MdiTabGroup = tab.TabGroup

			If tabGroup Is Nothing Then
				Return
			End If

			Dim r As Rectangle = Me.TabGroupManager.GetFormPosition(tabGroup)

			tabForm.Bounds = r
		End Sub

		#End Region

		#Region "MdiClientCreateNotification"
		Friend Sub MdiClientCreateNotification()
			' A delayed redraw is already pending, so redraw is not disabled a second time.
			If Me.WaitingForDelayedRedraw Then
				Return
			End If

			Me.DisableMdiClientRedraw()
			Me.DelayedRedraw()
		End Sub
		#End Region

		Private Sub DirtyTabGroups(ByVal [property] As TabbedMdiPropertyIds)
			If Not Me.HasTabGroups Then Return

			Me.DirtyTabGroups(MdiTabGroup.GetTabChangeType([property]))
		End Sub

		Private Sub DirtyTabGroups(ByVal [property] As TabbedMdiPropertyIds, ByVal propChangeInfo As PropChangeInfo)
			If Not Me.HasTabGroups Then Return

			Me.DirtyTabGroups(MdiTabGroup.GetTabChangeType([property], propChangeInfo))
		End Sub

		Private Sub DirtyTabGroups(ByVal changeType As MdiTabGroup.TabManagerChangeType)
			' A zero change type means the property does not affect the tab managers.
			If changeType = 0 Then Return

			If Me.IsInitializing Then
				' During initialization nothing is dirtied; layout happens once initialization
				' ends.
				Return
			End If

			Dim previousLock As Boolean = Me.IsLayoutSuspended
			Me.SuspendLayout()

			Try
				For Each tabGroup As MdiTabGroup In Me.TabGroups.GetNestedTabGroups(False)
					tabGroup.DirtyTabManager(changeType)
				Next
			Finally
				' Extents are re-dirtied on resume only when the change affects metrics or the tab
				' collection. Other changes just repaint the tab managers.
				Dim dirtyExtents As Boolean = _
					0 <> (changeType And MdiTabGroup.TabManagerChangeType.AllMetrics) OrElse _
					0 <> (changeType And MdiTabGroup.TabManagerChangeType.Collection)

				Me.ResumeLayout(dirtyExtents)
			End Try
		End Sub

		#Region "Store"

		' <summary>
		' Called to store the entire layout of the components. All the affected tabs 
		' fire the StoreTab event so that the related property values can be saved
		' </summary>
		' <param name="stream">Stream in which the data is stored</param>
		' <param name="xml">Indicates that the data will be stored in an xml file.</param>
		Private Sub Save(ByVal stream As Stream, ByVal xml As Boolean)
			' A null stream throws before any StoreTab event is raised.
			If stream Is Nothing Then
				Throw New ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_39"), SR.GetString(Nothing, "LE_V2_Exception_40"))
			End If

			' StoreTab is raised for every tab before the streamer is written, so handlers can
			' attach values that end up in the stream. Hidden tabs get the event too. One args
			' object is reused and re-initialized for each tab.
			If Me.HasMdiTabs Then

				Dim args As StoreTabEventArgs = New StoreTabEventArgs(Nothing)

				' Fire the StoreTab event for the tabs of every tab group.
				For Each tabGroup As MdiTabGroup In Me.TabGroups.GetNestedTabGroups(True)
					For Each tab As MdiTab In tabGroup.Tabs
						args.Initialize(tab)

						Me.InvokeEvent(TabbedMdiEventIds.StoreTab, args)
					Next tab
				Next tabGroup

				' Fire StoreTab event for hidden tabs also.
				'
				For Each tab As MdiTab In Me.HiddenTabs
					args.Initialize(tab)

					Me.InvokeEvent(TabbedMdiEventIds.StoreTab, args)
				Next tab

			End If

			Dim formatter As IFormatter = Me.CreateFormatter(xml)

			Dim streamer As ObjectStreamer = Me.CreateObjectStreamer()
			formatter.Serialize(stream, streamer)
		End Sub

		' <summary>
		' Creates a formatter instance.
		' </summary>
		' <param name="xml">Indicates that the data will be stored in an xml file.</param>
		' <returns>A formatter instance.</returns>
		Private Function CreateFormatter(ByVal xml As Boolean) As IFormatter
			If xml Then
				' If the layout needs to be saved in a human-readable format,
				' use SoapFormatter.
				'
				Dim sFormatter As New SoapFormatter()
				' Simple assembly format writes assembly names without version details, so a saved
				' layout does not name one exact assembly version.
				sFormatter.AssemblyFormat = FormatterAssemblyStyle.Simple
				Return sFormatter
			Else
				' If the layout need not be in a human-readable format,
				' use BinaryFormatter.
				'
				Dim binFormatter As New BinaryFormatter()
				binFormatter.AssemblyFormat = FormatterAssemblyStyle.Simple
				Return binFormatter
			End If
		End Function

		#End Region

		#End Region

	End Class

End Namespace
