Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinTabs
Imports System.Text
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Design
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Drawing2D
Imports Infragistics.Win.UltraWinTabbedMdi.Design
Imports System.Globalization
Imports Infragistics.Win.UltraWinTabbedMdi.Constants
Imports Infragistics.Win.IGControls
Imports System.Security.Permissions

Namespace Infragistics.Win.UltraWinTabbedMdi

	Partial Public Class UltraTabbedMdiManager
		Inherits UltraComponentControlManagerBase

		#Region "Private Member Variables"

		' references to WinForm's MDI parent and child

		' references to MDI client/parent subclassing classes

		' reference to the WinForm mdiClient

		' boolean flag used to defer raising TabGroupResized event

		' variables to help constrain the splitter dragging to the allowed minimum sizes

		' flag to tell whether we have UnmanagedCode rights

		#End Region ' Private Member Variables

		#Region "MDI Parent/Child"

		Private Sub UnsubclassMdiClient()
			If (Not Me.mdiClientSubclasser Is Nothing) Then
				Me.mdiClientSubclasser.Unsubclass()
			End If
		End Sub

		Private Sub SubclassMdiParent(ByVal parentForm As Form)
			' if the mdiparent is already subclassed or we don't have a handle, then
			' don't subclass again
			'
			If (Me.IsMdiParentSubclassed) Then
				Return
			End If
			' AssignHandle needs a real window handle. Without one, subclassing waits for
			' HandleCreated.
			If (Not parentForm.IsHandleCreated) Then
				Return
			End If
			Try
				Dim perm As New SecurityPermission(SecurityPermissionFlag.UnmanagedCode)
				' Subclassing calls into unmanaged code, so that permission is asserted for the
				' duration.
				perm.Assert()
				If Not Me.mdiParentSubclasser Is Nothing Then
					' An existing subclasser is reused when it can re-attach to this form. A new
					' one is built only when it cannot.
					If Me.mdiParentSubclasser.Activate(Me, parentForm) Then
						Exit Sub
					End If
				End If

				Me.SubclassMdiParentUnsafe(parentForm)
			Catch ex As System.Security.SecurityException
				' there is no UnmanagedCode permission so we shouldn't try to subclass
				Me.hasUnmanagedCodeRights = False
			End Try
		End Sub

		Private Sub SubclassMdiParentUnsafe(ByVal parentForm As Form)
			Dim subclasser As New MdiParentSubclasser(Me)
			subclasser.AssignHandle(parentForm.Handle)
			' The field is set only after AssignHandle returns, so a failure leaves the previous
			' subclasser in place.
			Me.mdiParentSubclasser = subclasser
		End Sub

		Private Sub UnsubclassMdiParent()
			If (Me.mdiParentSubclasser Is Nothing) Then
				Return
			End If
			Me.mdiParentSubclasser.Unsubclass()
		End Sub

		Private Sub OnMdiParentFormControlAdded(ByVal sender As Object, ByVal e As ControlEventArgs)
			If TypeOf e.Control Is MdiClient Then
				HookMdiClient(TryCast(e.Control, MdiClient))
			End If
		End Sub

		Private Sub OnMdiParentFormControlRemoved(ByVal sender As Object, ByVal e As ControlEventArgs)
			If TypeOf e.Control Is MdiClient Then
				UnhookMdiClient(TryCast(e.Control, MdiClient))
			End If
		End Sub

		' if the mdiParent form triggers an mdiChildActivated event, try to figure out
		' what happened and make the UltraTabbedMdiManager active tab correspond to it
		Private Sub OnMdiParentMdiChildActivated(ByVal sender As Object, ByVal e As EventArgs)
			If (Me.IsRestoringTabs OrElse Me.IsReleasingTabs) Then
				Return
			End If

			If (Me.IsInitializing) Then
				Return
			End If

			Me.CacheLastActiveTabGroup()

			' The previously active tab is dirtied before the cache is replaced, so it repaints
			' without its active look. The new active tab is then dirtied to gain it.
			If (Not Me.cachedActiveTab Is Nothing AndAlso Not Me.cachedActiveTab.TabGroup Is Nothing) Then
				Me.cachedActiveTab.TabGroup.DirtyTabItem(Me.cachedActiveTab, True, False, False)
			End If

			Me.cachedActiveTab = Me.ActiveTab

			If (Not Me.cachedActiveTab Is Nothing AndAlso Not Me.cachedActiveTab.TabGroup Is Nothing) Then
				Me.cachedActiveTab.TabGroup.DirtyTabItem(Me.cachedActiveTab, True, False, False)
			End If

			' if we're activating and the mdi child hasn't had setActivateMdiChild set yet,
			' exit
			If (Me.IsActivatingMdiChild) Then
				Return
			End If

			' let the subclass invoke this event instead, when it's done with the reassigning
			'
			If (Me.SubclasserActivatingMdiChild) Then
				Return
			End If

			' Runs only after activation has settled, so the selected tab matches the form that
			' ended up active.
			Me.EnsureActiveTabIsSelected(True)

			If (Not Me.ActiveTab Is Nothing) Then
				Me.ActiveTab.EnsureTabInView()
			End If

			' notify anybody that cares that we may have a new active tab
			Me.InvokeTabActivatedEvent()
		End Sub

		Private Sub OnMdiParentHandleCreated(ByVal sender As Object, ByVal e As EventArgs)
			If (Not Me.IsMdiParentSubclassed) Then
				Me.SubclassMdiParent(TryCast(sender, Form))
			End If

			If (Me.IsMdiParentSubclassed) Then
				Dim c As Control = TryCast(sender, Control)
				If Not c Is Nothing Then
					RemoveHandler c.HandleCreated, AddressOf Me.OnMdiParentHandleCreated
				End If
			End If
		End Sub

		Private Sub OnMdiClientLocationChanged(ByVal sender As Object, ByVal e As EventArgs)
			Me.PositionAndSizeTabGroups()
		End Sub

		Private Sub OnMdiClientHandleCreated(ByVal sender As Object, ByVal e As EventArgs)
			If (Not Me.IsMdiClientSubclassed) Then
				Me.SubclassMdiClient(TryCast(sender, MdiClient))
			End If

			If (Me.IsMdiClientSubclassed) Then
				Dim c As Control = TryCast(sender, Control)
				If Not c Is Nothing Then
					RemoveHandler c.HandleCreated, AddressOf Me.OnMdiClientHandleCreated
				End If
			End If
		End Sub

		Private Sub OnMdiClientLayout(ByVal sender As Object, ByVal e As LayoutEventArgs)

		End Sub

		Private Sub OnMdiClientControlRemoved(ByVal sender As Object, ByVal e As ControlEventArgs)
			If (Me.IsInitializing) Then
				Return
			End If

			' remove a mdiTab from the TabGroup collection
			If (TypeOf e.Control Is Form) Then

				Dim tab As MdiTab = Me.GetTabFromForm(TryCast(e.Control, Form), False, False, False)
				Me.RemoveTabFromTabGroup(tab)
			End If
		End Sub

		' creates tabs when a control is added to the MDI parent
		'
		Private Sub OnMdiClientControlAdded(ByVal sender As Object, ByVal e As ControlEventArgs)
			If (Me.IsInitializing) Then
				Return
			End If
			If (Me.IsRestoringTabs) Then
				Return
			End If

			Dim tab As MdiTab = Me.GetTabFromForm(TryCast(e.Control, Form), False, False, False)

			' A form that already has a tab is not given a second one.
			If (Not tab Is Nothing) Then
				Return
			End If

			Dim forms(0) As Form
			forms(0) = TryCast(e.Control, Form)

			Me.CreateTabsForForms(forms)
		End Sub

		Private Sub OnMdiClientResize(ByVal sender As Object, ByVal e As EventArgs)
			If (Me.IsDisposing) Then
				Return
			End If
			' The cached client size is refreshed even when there are no tab groups, so the next
			' group created starts from the current size.
			Me.CachedMdiClientSize()
			If (Not Me.HasTabGroups) Then
				Return
			End If

			' this extent management must be done before we invalidate the tabgroups;
			' otherwise, our initialization code (triggered by DirtyTabGroups) doesn't have
			' the proper (latest) extents to base the initialization upon, thus the layout
			' is lost
			Me.InitializeTabGroupExtents(True)

			Me.DirtyTabGroups(MdiTabGroup.TabManagerChangeType.AllMetrics Or MdiTabGroup.TabManagerChangeType.Invalidate)

			Me.TabGroupManager.DirtyAllTabGroups()

			Me.PositionAndSizeTabGroups()
		End Sub

		#End Region ' MDI Parent/Child

		#Region "TabGroup Controls"

		Private Sub RemoveTabGroupControls()
			Dim tabGroup As MdiTabGroup
			For Each tabGroup In Me.TabGroups.GetNestedTabGroups(False)
				Me.RemoveTabGroupControl(tabGroup)
			Next

		End Sub

		Private Sub RemoveTabGroupControl(ByVal tabGroup As MdiTabGroup)
			Dim tabGroupControl As MdiTabGroupControl = TryCast(Me.TabGroupControls(tabGroup), MdiTabGroupControl)

			If (tabGroupControl Is Nothing) Then
				Return
			End If

			' The handler is unhooked before disposal so the disposed control no longer calls back
			' into the manager.
			RemoveHandler tabGroupControl.FontChanged, AddressOf OnTabGroupControlFontChanged

			Me.TabGroupControls.Remove(tabGroup)
			tabGroupControl.Dispose()

		End Sub

		Private Sub CreateTabGroupControls()
			If Not Me.Enabled Then
				Return
			End If

			Dim tabGroup As MdiTabGroup
			For Each tabGroup In Me.TabGroups.GetNestedTabGroups(True)
				Dim tabGroupControl As MdiTabGroupControl = TryCast(Me.TabGroupControls(tabGroup), MdiTabGroupControl)
				If tabGroupControl Is Nothing Then
					Me.CreateTabGroupControl(tabGroup)
				End If
			Next

		End Sub

		Private Sub CreateTabGroupControl(ByVal tabGroup As MdiTabGroup)
			If Not Me.Enabled Then
				Return
			End If

			Dim tabGroupControl As MdiTabGroupControl = Me.CreateMdiTabGroupControl(tabGroup)

			If tabGroupControl Is Nothing Then
				Throw New ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_43"))
			End If

			' initialize the new tab group control
			'
			tabGroupControl.Visible = False
			AddHandler tabGroupControl.FontChanged, AddressOf OnTabGroupControlFontChanged

			' add support for dragging and dropping on the tabgroup controls
			'
			AddHandler tabGroupControl.DragDrop, AddressOf OnTabGroupControlDragDrop
			AddHandler tabGroupControl.DragEnter, AddressOf OnTabGroupControlDragEnter
			AddHandler tabGroupControl.DragLeave, AddressOf OnTabGroupControlDragLeave
			AddHandler tabGroupControl.DragOver, AddressOf OnTabGroupControlDragOver

			If Me.CanSetAllowDrop Then
				tabGroupControl.AllowDrop = True
			End If

			tabGroupControl.ContextMenu = TabContextMenu

			' add the new control to our collection
			'
			Me.TabGroupControls.Add(tabGroup, tabGroupControl)

			' add the control to the form's collection...
			'
			Me.MdiParent.Controls.Add(tabGroupControl)

			' Index 0 puts the control at the top of the parent's z-order, above the MdiClient, so
			' the tab strip is not covered by child windows.
			Me.MdiParent.Controls.SetChildIndex(tabGroupControl, 0)

		End Sub

		#End Region ' TabGroup Controls

		#Region "Splitter Controls"

		Private Sub CreateSplitterControls()
			If Not Me.Enabled Then
				Return
			End If

			Dim tabGroup As MdiTabGroup
			For Each tabGroup In Me.TabGroups.GetNestedTabGroups(False)
				Dim splitter As SplitterBarControl = TryCast(Me.SplitterControls(tabGroup), SplitterBarControl)
				Dim needsSplitter As Boolean = Me.TabGroupManager.NeedsSplitter(tabGroup)

				' only create a splitter control if we don't have one for the tabgroup but need one
				' or if we have one but we no longer need it (we should remove it)
				If Not splitter Is Nothing OrElse needsSplitter Then
					' Reached when a splitter exists or is needed. Create it when it is needed but
					' missing; remove it when it exists but is no longer needed.
					If splitter Is Nothing OrElse Not needsSplitter Then
						If needsSplitter Then
							Me.CreateSplitterControl(tabGroup)
						Else
							Me.RemoveSplitterControl(tabGroup)
						End If
					End If
				End If
			Next

		End Sub

		Private Sub CreateSplitterControl(ByVal tabGroup As MdiTabGroup)
			If Not Me.Enabled Then
				Return
			End If

			Dim splitter As SplitterBarControl = Me.CreateSplitterBarControl()

			If splitter Is Nothing Then
				Throw New ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_44"))
			End If

			' initialize the new tab group control, subscribing to the tab group's splitter events
			'
			splitter.Visible = False
			splitter.BorderStyle = Me.SplitterBorderStyleResolved

			splitter.Orientation = tabGroup.ParentOrientation
			splitter.ResolveAppearanceCallback = Me.SplitterAppearanceCallback

			AddHandler splitter.SplitterDragging, AddressOf OnSplitterBarDragging
			AddHandler splitter.SplitterDragged, AddressOf OnSplitterBarDragged
			AddHandler splitter.SplitterMove, AddressOf OnSplitterBarMove

			' add the new control to our collection
			'
			Me.SplitterControls.Add(tabGroup, splitter)

			' add the control to the form's collection...
			'
			Me.MdiParent.Controls.Add(splitter)

			' As with group controls, index 0 keeps the splitter above the MdiClient.
			Me.MdiParent.Controls.SetChildIndex(splitter, 0)

		End Sub

		Private Sub RemoveSplitterControls()
			Dim tabGroup As MdiTabGroup
			For Each tabGroup In Me.TabGroups.GetNestedTabGroups(False)
				Me.RemoveSplitterControl(tabGroup)
			Next

		End Sub

		Private Sub RemoveSplitterControl(ByVal tabGroup As MdiTabGroup)
			Dim splitter As SplitterBarControl = TryCast(Me.SplitterControls(tabGroup), SplitterBarControl)

			If (splitter Is Nothing) Then
				Return
			End If

			RemoveHandler splitter.SplitterDragging, AddressOf OnSplitterBarDragging
			RemoveHandler splitter.SplitterDragged, AddressOf OnSplitterBarDragged
			RemoveHandler splitter.SplitterMove, AddressOf OnSplitterBarMove

			Me.SplitterControls.Remove(tabGroup)
			splitter.Dispose()

		End Sub

		#End Region ' Splitter Controls

		#Region "TabGroups and TabGroup/Splitter Events"

		Private Sub OnTabGroupControlFontChanged(ByVal sender As Object, ByVal e As EventArgs)
			Dim tabGroupControl As MdiTabGroupControl = TryCast(sender, MdiTabGroupControl)

			If (Not tabGroupControl Is Nothing AndAlso Not tabGroupControl.TabGroup Is Nothing) Then
				tabGroupControl.TabGroup.DirtyTabManager(MdiTabGroup.TabManagerChangeType.Font)
			End If
		End Sub


		Private Sub OnSplitterBarDragging(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
			Dim tabGroup As MdiTabGroup = Me.GetTabGroupFromSplitter(TryCast(sender, SplitterBarControl))

			If (tabGroup Is Nothing) Then
				' A splitter with no known tab group cannot be resized, so the drag is refused.
				e.Cancel = True
				Return
			End If

			Dim args As MdiSplitterDraggingEventArgs = New MdiSplitterDraggingEventArgs(tabGroup)

			Me.InvokeEvent(TabbedMdiEventIds.SplitterDragging, args)

			If (args.Cancel) Then
				e.Cancel = True
			End If

			' compute the new min/max extents
			'  minDelta = -1(this tab group extent - this tab group's minimum extent
			'  maxDelta = +1(next tab group extent - next tab group's minimum extent
			Me.minDelta = -System.Math.Max(0, _
				tabGroup.Extent - GetMinimumTabGroupExtent(tabGroup))

			' adjust by one to get the 'next' tab group
			Dim nextTabGroupIndex As Integer = tabGroup.Index + 1

			' maxDelta is the room the next sibling can give up. An extent of 300 with a minimum
			' of 80 gives 220. This reads the sibling at Index + 1, so the group must not be last
			' in its collection.
			Me.maxDelta = System.Math.Max(0, _
				tabGroup.ParentCollection(nextTabGroupIndex).Extent - GetMinimumTabGroupExtent(tabGroup.ParentCollection(nextTabGroupIndex)))

		End Sub

		Private Sub OnSplitterBarDragged(ByVal sender As Object, ByVal e As SplitterDraggedEventArgs)
			' if the drag was cancelled, then don't do anything
			'
			If (e.Cancelled) Then
				Return
			End If

			' get the tabGroup associated with the splitter; the tabgroup
			' will be responsible for updating the extent
			Dim tabGroup As MdiTabGroup = Me.GetTabGroupFromSplitter(TryCast(sender, SplitterBarControl))

			If (tabGroup Is Nothing) Then
				Return
			End If

			Dim delta As Integer
			If (tabGroup.ParentOrientation = System.Windows.Forms.Orientation.Horizontal) Then
				delta = e.MousePosition.Y - e.OriginalMousePosition.Y
			Else
				delta = e.MousePosition.X - e.OriginalMousePosition.X
			End If

			' The delta is measured along the parent's orientation: Y for a horizontal parent, X
			' for a vertical one. It grows or shrinks this group's extent, and
			' UpdateTabGroupExtent applies it.
			Me.UpdateTabGroupExtent(tabGroup, tabGroup.Extent + delta)

			Dim args As MdiTabGroupEventArgs = New MdiTabGroupEventArgs(tabGroup)

			Me.InvokeEvent(TabbedMdiEventIds.SplitterDragged, args)
		End Sub

		Private Sub OnSplitterBarMove(ByVal sender As Object, ByVal e As SplitterMoveEventArgs)
			Dim isHorizontal As Boolean = CType(sender, SplitterBarControl).Orientation = System.Windows.Forms.Orientation.Horizontal

			Dim delta As Integer
			If (isHorizontal) Then
				delta = e.MousePosition.Y - e.OriginalMousePosition.Y
			Else
				delta = e.MousePosition.X - e.OriginalMousePosition.X
			End If

			' make sure we don't exceed our max values; each tabGroup will update
			' their min/max extents and we will compare our delta to the max
			' values to contain the splitter repositions
			'  minDelta = -1(this tab group extent - this tab group's minimum extent
			'  maxDelta = +1(next tab group extent - next tab group's minimum extent

			If (Me.minDelta > delta) Then
				Dim r As Rectangle = e.SplitRectangle
				If (isHorizontal) Then
					r.Offset(0, Me.minDelta - delta)
				Else
					r.Offset(Me.minDelta - delta, 0)
				End If
				e.SplitRectangle = r
			ElseIf (Me.maxDelta < delta) Then

				Dim r As Rectangle = e.SplitRectangle
				If (isHorizontal) Then
					r.Offset(0, Me.maxDelta - delta)
				Else
					r.Offset(Me.maxDelta - delta, 0)
				End If
				e.SplitRectangle = r
			End If

			' set the cursor, if one is specified
			If Me.HasSplitterAppearance AndAlso Me.SplitterAppearance.HasPropertyBeenSet(AppearancePropFlags.Cursor) Then
				e.DragCursor = Me.SplitterAppearance.Cursor
			End If
		End Sub




		' handles allowing a tabGroupControl to be dropped on it
		' Note: these handlers handle the dragEnter, dragLeave, dragOver and dragDrop events
		' from the TabGroupControls
		#Region "OnTabGroupControlDragEnter"
		Private Sub OnTabGroupControlDragEnter(ByVal sender As Object, ByVal e As DragEventArgs)

			Me.DragDropHelper.DragEnter(TryCast(sender, MdiTabGroupControl), e)
		End Sub

		#End Region ' OnTabGroupControlDragEnter


		#Region "OnTabGroupControlDragLeave"
		Private Sub OnTabGroupControlDragLeave(ByVal sender As Object, ByVal e As EventArgs)
			Me.DragDropHelper.DragLeave(TryCast(sender, MdiTabGroupControl))
		End Sub

		#End Region ' OnTabGroupControlDragLeave

		#Region "OnTabGroupControlDragOver"
		Private Sub OnTabGroupControlDragOver(ByVal sender As Object, ByVal e As DragEventArgs)
			Me.DragDropHelper.DragOver(TryCast(sender, MdiTabGroupControl), e)
		End Sub

		#End Region ' OnTabGroupControlDragOver

		#Region "OnTabGroupControlDragDrop"
		Private Sub OnTabGroupControlDragDrop(ByVal sender As Object, ByVal e As DragEventArgs)
			Me.DragDropHelper.DragDrop(TryCast(sender, MdiTabGroupControl), e)
		End Sub

		#End Region ' OnTabGroupControlDragDrop

		#End Region ' TabGroups and TabGroup/Splitter Events

		#Region "PositionAndSize Methods"

		Private Sub PositionAndSizeTabGroups()
			If (Me.IsLayoutSuspendedResolved) Then
				Return
			End If
			If (Me.DesignMode) Then
				Return
			End If

			' store off our mdiClient and MDIParent
			Dim _mdiClient As MdiClient = Me.mdiClient, parentForm As Form = Me.MdiParent

			If _mdiClient Is Nothing Then
				Return
			End If

			If (_mdiClient.Disposing OrElse _mdiClient.IsDisposed) Then
				Return
			End If

			' invoke the TabGroupResized event, but only if the extents have been allocated
			'
			If (Me.invokeTabGroupResized) Then
				Me.invokeTabGroupResized = False

				If (Me.AreTabGroupExtentsAllocated()) Then
					Me.InvokeEvent(TabbedMdiEventIds.TabGroupResized, New MdiTabGroupResizedEventArgs(Me.TabGroups))
				Else
					Me.InitializeTabGroupExtents(True)
					Return
				End If
			Else
				Me.VerifyTabGroupExtents()
			End If

			' if the tab manager isn't enabled, don't draw the tab groups
			'
			If (Not Me.Enabled OrElse Not Me.HasTabGroups) Then
				Return
			End If

			parentForm.SuspendLayout()
			_mdiClient.SuspendLayout()

			' positioningControls marks the window in which bounds are being assigned, and the
			' Finally always clears it.
			Me._positioningControls = True

			Try
				' make sure we have the necessary controls
				Me.CreateTabGroupControls()
				Me.CreateSplitterControls()

				' controls that will actually be positioned/bound
				Dim controlsToBeDrawn As ArrayList = New ArrayList(Me.TabGroupsWithTabsCount * 2)

				' Checks each tabGroup and position the corresponding splitter and tabGroupControl
				' in the prescribed locations
				'
				Dim tabGroup As MdiTabGroup
				For Each tabGroup In Me.TabGroups.GetNestedTabGroups(False)
					' position the splitter if one is defined
					Dim splitter As SplitterBarControl = TryCast(Me.SplitterControls(tabGroup), SplitterBarControl)

					If (Not splitter Is Nothing) Then
						splitter.SuppressLeadingEdge = Me.SuppressSplitterLeadingEdge
						Dim splitterRect As Rectangle = Me.TabGroupManager.GetSplitterControlRectangle(tabGroup)
						splitter.Bounds = splitterRect
						splitter.Orientation = tabGroup.ParentOrientation

						' add it to our list of items to update the bounds for
						controlsToBeDrawn.Add(splitter)
					End If

					' position the tabGroupControl

					If (tabGroup.HasTabs) Then
						Dim tabGroupControl As MdiTabGroupControl = TryCast(Me.TabGroupControls(tabGroup), MdiTabGroupControl)
						Dim tabGroupRect As Rectangle = Me.TabGroupManager.GetTabGroupControlRectangle(tabGroup)
						tabGroupControl.Bounds = tabGroupRect

						' add it to our list of items to update the bounds for
						controlsToBeDrawn.Add(tabGroupControl)

						' position the forms relative to their tabGroup
						Dim formRect As Rectangle = Me.TabGroupManager.GetFormPosition(tabGroup)
						Dim tab As MdiTab
						For Each tab In tabGroup.Tabs
							' Every form in a group gets the same bounds, so the selected one
							' covers the others.
							tab.Form.Bounds = formRect
						Next
					End If

				Next

				' Intersections are refreshed only after every splitter has its final bounds.
				Me.RefreshSplitterIntersections()

				' make all the controls visible
				'
				Dim c As Control
				' Controls become visible only after all bounds are set, so none shows at a stale
				' position.
				For Each c In controlsToBeDrawn
					c.Visible = True
				Next
			Finally
				Me._positioningControls = False

				' Layout is resumed in the reverse order it was suspended, and this happens even
				' if positioning throws.
				_mdiClient.ResumeLayout()
				parentForm.ResumeLayout()
			End Try
		End Sub

		#End Region ' PositionAndSize Methods

		#Region "RemoveTabsAndTabGroupControls"

		Private Sub ReleaseMdiTabsAndForms()
			' While this flag is set, MDI child activation is ignored so tab state is not rebuilt
			' while it is being torn down.
			Me._isReleasingTabs = True

			Try
				Dim formP As Form = Me.MdiParent, _mdiClient As Control = Me.mdiClient

				If (Not formP Is Nothing) Then
					formP.SuspendLayout()
				End If

				If (Not _mdiClient Is Nothing) Then
					_mdiClient.SuspendLayout()
				End If

				' remove the tab group controls first
				Me.RemoveSplitterControls()
				Me.RemoveTabGroupControls()

				' then clean up after our mdiTabs
				Me.InitializeMdiTabForms(True)

				' release the tabs from all the leaf TabGroups
				Dim tabGroup As MdiTabGroup
				For Each tabGroup In Me.TabGroups.GetNestedTabGroups(False)
					If (tabGroup.HasTabs) Then
						Dim tab As MdiTab
						For Each tab In tabGroup.Tabs
							tab.InitializeOwner(Nothing)
						Next
					End If

					tabGroup.InitializeTabbedMdiManager(Nothing)

					' clear the tabGroup's tabs
					tabGroup.Tabs.Clear()
				Next tabGroup

				' remove all the tab groups
				Me.TabGroups.Clear()

				' also release the hiddentabs
				Dim tab2 As MdiTab
				For Each tab2 In Me.HiddenTabs
					tab2.InitializeOwner(Nothing)
				Next


				Me.HiddenTabs.Clear()

				Me.TabGroupManager.RemoveUnusedTabGroups()

				If (Not formP Is Nothing) Then
					formP.ResumeLayout()
				End If

				If (Not _mdiClient Is Nothing) Then
					_mdiClient.ResumeLayout()
				End If
			Finally
				' The releasing flag is cleared even if teardown throws.
				Me._isReleasingTabs = False
			End Try
		End Sub

		#End Region ' Remove TabsAndTabGroups

		#Region "SelectActiveTab"

		' ensures the selected tab correlates with the active tab, activating the
		' new tab if necessary
		'
		Private Sub EnsureActiveTabIsSelected(ByVal addToGroupIfNecessary As Boolean)
			Dim currentTab As MdiTab = Me.ActiveTab

			If (currentTab Is Nothing) Then
				Return
			End If

			If (currentTab.TabGroup Is Nothing) Then
				' A tab with no group is added only when its form is visible. Hidden forms stay in
				' HiddenTabs.
				If (addToGroupIfNecessary AndAlso Not currentTab.Form Is Nothing AndAlso currentTab.Form.Visible) Then
					Me.AddTabToTabGroup(currentTab)
				End If
			ElseIf (currentTab.TabGroup.SelectedTab IsNot currentTab) Then
				Me.ActivateMdiChild(currentTab, True, True, False, False)
			End If
		End Sub

		Private Sub EnsureTabIsSelected(ByVal tabGroup As MdiTabGroup, ByVal allowEventNotifications As Boolean)
			If (tabGroup Is Nothing) Then
				Return
			End If

			' t1 is the group's current selection. t2 is the tab it should select: the active tab
			' if it lives in this group, otherwise the topmost form.
			Dim t1 As MdiTab = tabGroup.SelectedTab, t2 As MdiTab, currentTab As MdiTab = Me.ActiveTab


			If (Not currentTab Is Nothing AndAlso currentTab.TabGroup Is tabGroup) Then
				t2 = currentTab
			Else
				' since none of the tabs in the given tabgroup has focus, just treat
				' the top most tab (z order wise) in the tab group as the selected
				' one
				t2 = Me.GetTopMostTab(tabGroup)
			End If

			If (t1 Is t2) Then
				Return
			End If

			' The flag stays set only while the selection is changed and is reset in Finally.
			Me.ensuringTabIsSelected = True

			Try
				' The SelectedTab setter raises notifications. InitializeSelectedTab changes the
				' selection quietly.
				If (allowEventNotifications) Then
					tabGroup.SelectedTab = t2
				Else
					tabGroup.InitializeSelectedTab(t2)
				End If
			Finally
				Me.ensuringTabIsSelected = False
			End Try

			' If necessary draw this tab group to show the active tab
			Me.TabGroupManager.DirtyTabGroup(tabGroup)
		End Sub

		Private Function GetTopMostTab(ByVal tabGroup As MdiTabGroup) As MdiTab

			Dim minIndex As Integer = Int32.MaxValue

			Dim returnVal As MdiTab = Nothing

			If tabGroup Is Nothing Then Return returnVal

			' if this manager doesn't have an mdi client control, then
			' just return the first visible tab in the group - there is nothing else
			' to do
			'
			If Me.mdiClient Is Nothing Then
				Return TryCast(tabGroup.TabManager.FirstVisibleTabItem, MdiTab)
			End If


			Dim tab As MdiTab
			For Each tab In tabGroup.Tabs

				' compute the index
				'
				Dim i As Integer = mdiClient.Controls.GetChildIndex(tab.Form, False)

				' if the index is minimal, use it for our search
				'
				If i >= 0 AndAlso i < minIndex Then
					returnVal = tab
					minIndex = i
				End If
			Next tab

			Return returnVal
		End Function

		#End Region ' SelectActiveTab

		#Region "Adding/Moving/Removing/Creation TabToTabGroup"

		#Region "AddTabToTabGroup"

		Private Sub AddTabToTabGroup(ByVal tab As MdiTab)
			' add the mdiTab to the tabGroup; see if we have an ActiveTabGroup we
			' can use
			'
			Dim tabGroup As MdiTabGroup = Me.ActiveTabGroup

			If (tabGroup Is Nothing) Then

				' no current tabGroup is active, so find or create one
				'
				tabGroup = Me.PreviousActiveTabGroup

				If (tabGroup Is Nothing) Then
					If (Me.TabGroups.Count > 0) Then
						tabGroup = Me.GetFirstLeafTabGroup(Me.TabGroups)
					Else
						tabGroup = Me.CreateNewTabGroup(0, Me.AvailableMdiClientExtent, Nothing)
					End If
				End If
			End If

			' The tab is appended at the end. Display events fire only for a tab coming out of
			' hiding; move events fire only for a tab leaving another group.
			Me.MoveTab(tab, tabGroup, tabGroup.Tabs.Count, tab.TabGroup Is Nothing, Not tab.TabGroup Is Nothing)

			' Generate an accessibility event on the parent tabgroup indicating that the list of Tabs has changed.
			Dim tabGroupControl As MdiTabGroupControl = tabGroup.Manager.GetTabGroupControl(tabGroup)
			If tabGroupControl IsNot Nothing Then
				tabGroupControl.AccessibilityNotifyClientsInternal(AccessibleEvents.Reorder, -1)
			End If
		End Sub

		#End Region ' AddTabToTabGroup

		#Region "Create New TabGroup"

		' helper method to create a new TabGroup
		'
		Private Function CreateNewTabGroup(ByVal index As Integer, ByVal initialExtent As Integer, ByVal owningTabGroup As MdiTabGroup) As MdiTabGroup
			Dim newTabGroup As MdiTabGroup = Me.CreateMdiTabGroup()

			' insert the tab group in the collection
			Dim tabGroupCollection As MdiTabGroupsCollection
			If owningTabGroup Is Nothing Then
				tabGroupCollection = Me.TabGroups
			Else
				tabGroupCollection = owningTabGroup.TabGroups
			End If

			' The group is inserted, sized and marked dirty before InitializeTabGroup is raised,
			' so handlers see a group that is placed in its collection.
			tabGroupCollection.Insert(index, newTabGroup)

			' initialize the tab group extent
			'
			newTabGroup.InitializeExtent(initialExtent)

			' Initialize so the TabGroup's TabManager will be 
			' initialized later when the tab group bounds are calculated
			newTabGroup.DirtyTabManager(MdiTabGroup.TabManagerChangeType.AllMetrics)

			' initialize the tab group's owner
			'
			newTabGroup.InitializeParentTabGroup(owningTabGroup)

			Me.TabGroupManager.DirtyAllTabGroups()

			Me.InvokeEvent(TabbedMdiEventIds.InitializeTabGroup, New MdiTabGroupEventArgs(newTabGroup))

			Return newTabGroup
		End Function

		#End Region ' CreateNewTabGroup

		#Region "RemoveTabGroupTabItem"

		Private Sub RemoveTabGroupTabItem(ByVal tabGroup As MdiTabGroup, ByVal tab As MdiTab)
			' When the removed tab was the first displayed, the tab now at its index takes its
			' place, clamped to the last tab. Removing index 4 of 5 leaves 4 tabs and shows index
			' 3.
			If Not tabGroup.FirstDisplayedTab Is tab Then
				tabGroup.Tabs.Remove(tab)
			Else

				Dim currentIndex As Integer = CType(tab, ITabItem).Index

				tabGroup.Tabs.Remove(tab)

				If (tabGroup.Tabs.Count = 0) Then
					' With no tabs left there is nothing to display, and no accessibility
					' notification is sent.
					Return
				End If

				Dim newIndex As Integer = System.Math.Max(0, _
					System.Math.Min(tabGroup.Tabs.Count - 1, currentIndex))

				tabGroup.FirstDisplayedTab = tabGroup.Tabs(newIndex)
			End If

			' Generate an accessibility event on the parent tabgroup indicating that the list of Tabs has changed.
			Dim tabGroupControl As MdiTabGroupControl = tabGroup.Manager.GetTabGroupControl(tabGroup)
			If tabGroupControl IsNot Nothing Then
				tabGroupControl.AccessibilityNotifyClientsInternal(AccessibleEvents.Reorder, -1)
			End If
		End Sub

		#End Region ' RemoveTabGroupTabItem

		#Region "MoveTab"

		Private Function MoveTab(ByVal tab As MdiTab, ByVal newTabGroup As MdiTabGroup, ByVal tabIndex As Integer, _
			ByVal invokeDisplayEvents As Boolean, ByVal invokeTabMoveEvents As Boolean) As Boolean

			Dim mtea As MdiTabMovingEventArgs

			If invokeTabMoveEvents Then
				mtea = New MdiTabMovingEventArgs(tab, newTabGroup, tabIndex)
				Me.InvokeEvent(TabbedMdiEventIds.TabMoving, mtea)

				If mtea.Cancel Then
					' Returns False only when a TabMoving handler cancels. Nothing has changed at
					' that point.
					Return False
				End If
			End If


			Dim oldTabGroup As MdiTabGroup = tab.TabGroup

			Me.SuspendLayout()

			Dim args As MdiTabEventArgs = Nothing

			Try
				' if the old and new tabgroups are the same, reposition our tab in the list
				'
				If (Not oldTabGroup Is Nothing AndAlso oldTabGroup Is newTabGroup) Then
					Me.RepositionTabInTabGroup(tab, tabIndex)
				Else
					' remove the old tab item from the old tabGroup and add the
					' tab item to the new tabgroup
					'
					If (oldTabGroup Is Nothing) Then
						' A tab with no group is taken from HiddenTabs, since that is where
						' ungrouped tabs are kept.
						Me.HiddenTabs.Remove(tab)
					Else
						Me.RemoveTabGroupTabItem(oldTabGroup, tab)
					End If

					newTabGroup.Tabs.Insert(tabIndex, tab)
					tab.InitializeOwner(newTabGroup)

					' The active tab group may change, make sure the active tab is still selected.
					' 
					Me.EnsureTabIsSelected(newTabGroup, True)
					' The old group may be Nothing here. EnsureTabIsSelected returns early in that
					' case.
					Me.EnsureTabIsSelected(oldTabGroup, True)

					' send the tabdisplaying event
					'
					If invokeDisplayEvents Then
						args = New MdiTabEventArgs(tab)
						Me.InvokeEvent(TabbedMdiEventIds.TabDisplaying, args)
					End If

					' remove the empty tabGroups
					Me.RemoveEmptyTabGroups()
				End If

			Finally
				Me.CacheLastActiveTabGroup()
				Me.VerifyMaximizedTabGroup()
				Me.ResumeLayout(True)
			End Try

			' TabDisplayed and TabMoved are raised only after layout resumes, so handlers see the
			' final arrangement.
			If (Not args Is Nothing) Then
				Me.InvokeEvent(TabbedMdiEventIds.TabDisplayed, args)
			End If

			If invokeTabMoveEvents Then
				Dim margs As MdiTabEventArgs = New MdiTabEventArgs(tab)
				Me.InvokeEvent(TabbedMdiEventIds.TabMoved, margs)
			End If

			Return True
		End Function

		#End Region ' MoveTab

		#Region "RemoveTabFromTabGroup"

		' removes the given mdiTab from the MdiTabGroups collection
		'
		Private Sub RemoveTabFromTabGroup(ByVal tab As MdiTab)
			If (tab Is Nothing) Then
				Return
			End If

			' remove it from the tab group's tab collection, if it has a tabGroup
			'
			Dim tabGroup As MdiTabGroup = tab.TabGroup

			If (Not tabGroup Is Nothing) Then
				Me.RemoveTabGroupTabItem(tabGroup, tab)
			End If

			' ensure the tab's state matches its form
			'
			' if the form is disposing, remove the form from the tab and
			' clear the tab's mdichild reference so that the form can be released
			'
			If (tab.Disposed OrElse tab.MdiChild Is Nothing OrElse Not tab.MdiChild.IsMdiChild OrElse tab.MdiChild.IsDisposed OrElse tab.MdiChild.Disposing) Then
				tab.MdiChild = Nothing

				If Me.HiddenTabs.Contains(tab) Then
					Me.HiddenTabs.Remove(tab)
				End If

				tab.InitializeOwner(Nothing)

				' release the cached activeTab, if appropriate
				If Me.cachedActiveTab Is tab Then
					Me.cachedActiveTab = Nothing
				End If

				If Me.lastActivatedTab Is tab Then
					Me.lastActivatedTab = Nothing
				End If

			Else
				' A tab with a live form stays owned by the manager and waits in HiddenTabs until
				' shown again.
				tab.InitializeOwner(Me)

				If Not Me.HiddenTabs.Contains(tab) Then
					Me.HiddenTabs.Add(tab)
				End If
			End If


			' handle the TabGroup's state
			' Manages the state of the TabGroup and its parent Tabgroups by
			' collapsing, releasing storage or releasing resources as necessary
			'
			If (Not tabGroup Is Nothing) Then
				If (tabGroup.HasTabs) Then
					' The group's selection is repaired quietly only when it lost its selected
					' tab. A group left empty is removed.
					If (tabGroup.SelectedTab Is Nothing OrElse tabGroup.SelectedTab Is tab) Then
						Me.EnsureTabIsSelected(tabGroup, False)
					End If
				Else
					Me.RemoveEmptyTabGroups()
				End If
			End If

			Me.CacheLastActiveTabGroup()
		End Sub

		#End Region ' RemoveTabFromTabGroup

		#Region "CreateTabForForm"

		' Method for bulk initializing the mdiTabs ONLY - does not initialize TabGroups
		' since they should have persisted their initialization state, forms need to be initialized
		' AFTER the tabs are initialized
		'
		Private Sub CreateTabsForForms(ByVal forms() As Form)
			Dim newTabs() As MdiTab = Me.CreateMdiTabs(forms)

			If newTabs Is Nothing OrElse newTabs.Length = 0 Then
				Return
			End If

			Dim i As Integer, m As MdiTab
			For i = 0 To newTabs.Length - 1
				m = newTabs(i)

				If m.IsCustomTab Then
					m.PersistedInfo = m.CustomMdiTab.UniqueId
				End If

				m.InitializeOwner(Me)

				' Invisible tabs remain in the hidden tabs collection until they are
				' actually visible.
				' 
				Me.HiddenTabs.Add(m)

				' Get the form now so that it is created and its properties are
				' synchronized with the tab.
				Dim mdiChild As Form = m.MdiChild

			Next i


			' fire the tab initialization event for each of the new tabs
			For i = 0 To newTabs.Length - 1
				Dim args As MdiTabEventArgs = New MdiTabEventArgs(newTabs(i))

				Me.InvokeEvent(TabbedMdiEventIds.InitializeTab, args)
			Next i


			' initialize the form settings of the new tabs
			' 
			If Me.Enabled Then
				Dim tabItem As MdiTab
				For Each tabItem In newTabs
					Me.InitializeTabFormSettings(tabItem)
				Next
			End If

			Dim tab As MdiTab
			For Each tab In newTabs
				' Only tabs with visible forms are moved into a group, after all their settings
				' are applied.
				If tab.IsFormVisible AndAlso tab.TabGroup Is Nothing Then
					Me.AddTabToTabGroup(tab)
				End If
			Next
		End Sub 'CreateTabsForForms

		#End Region ' CreateTabForForm

		#End Region ' Adding/Moving/Removing/Creation TabToTabGroup

		#Region "Remove Empty TabGroups and containers"

		Private Sub RemoveEmptyTabGroups()
			If (Not Me.HasTabGroups) Then
				Return
			End If

			Dim needsResume As Boolean = False

			Try
				Dim deleted As Boolean = False
				Do
					' Walking backwards from the last leaf keeps earlier leaves in place while
					' later ones are removed.
					Dim tabGroup As MdiTabGroup = Me.GetLastLeafTabGroup(Me.TabGroups)

					While (Not tabGroup Is Nothing)

						If (tabGroup.HasTabs) Then
							tabGroup = tabGroup.PreviousLeafTabGroup
						Else

							Dim tabGroupToRemove As MdiTabGroup = tabGroup

							' remove the parent tab groups as well while they are
							' also empty
							Do While (Not tabGroupToRemove.Parent Is Nothing AndAlso Not tabGroupToRemove.Parent.HasTabsResolved)
								tabGroupToRemove = tabGroupToRemove.Parent
							Loop

							If Not needsResume Then
								needsResume = True
								Me.SuspendLayout()
							End If

							deleted = True
							' Read the previous leaf before removing the group, because removal
							' disconnects it from its parent collection.
							tabGroup = tabGroupToRemove.PreviousLeafTabGroup
							Me.RemoveEmptyTabGroup(tabGroupToRemove)
						End If

					End While

					' The outer loop repeats only while removing a redundant level reports a
					' change, since collapsing a level can expose new empty groups.
					deleted = Me.RemoveUnnecessaryGroupLevels()

				Loop While deleted

				' Selection and extents are refreshed only when something was actually removed.
				' The same flag decides whether layout must be resumed.
				If needsResume Then
					Me.EnsureActiveTabIsSelected(True)
					Me.InitializeTabGroupExtents(True)
				End If
			Finally
				' If we did not suspend the layout, we did not initialize the tab group extents.
				If needsResume Then
					Me.ResumeLayout(True)
				End If
			End Try
		End Sub

		Private Sub RemoveEmptyTabGroup(ByVal tabGroup As MdiTabGroup)
			Me.RemoveEmptyTabGroup(tabGroup, False)
		End Sub

		Private Sub RemoveEmptyTabGroup(ByVal tabGroup As MdiTabGroup, ByVal isParentBeingRemoved As Boolean)
			If tabGroup Is Nothing Then
				Return
			End If

			' remove all of our child tabGroup first
			If (tabGroup.HasTabGroups) Then
				Dim child As MdiTabGroup
				For childIndex As Integer = tabGroup.TabGroups.Count - 1 To 0 Step -1
					child = tabGroup.TabGroups(childIndex)
					' Children pass True so they neither hand their extent to a sibling nor
					' trigger RemoveUnusedTabGroups. Only the group being removed at the top does
					' that.
					Me.RemoveEmptyTabGroup(child, True)
				Next
			End If

			' ensure that an adjacent tabgroup (if any) reclaims the extent
			' of the tabgroup being removed
			'
			If Not isParentBeingRemoved AndAlso tabGroup.ParentCollection.Count > 1 Then
				Dim nextTab As MdiTabGroup

				' The previous sibling gets the space first. The next sibling gets it only when no
				' distinct previous one exists.
				nextTab = Me.TabGroupFromPosition(tabGroup, MdiTabGroupPosition.Previous)

				If nextTab Is Nothing OrElse nextTab Is tabGroup Then
					nextTab = Me.TabGroupFromPosition(tabGroup, MdiTabGroupPosition.Next)
				End If

				If nextTab IsNot Nothing AndAlso nextTab IsNot tabGroup Then
					' The neighbour absorbs the removed group's extent so the siblings still fill
					' the space. For example, a removed 120 next to a previous group of 200 leaves
					' that group at 320.
					nextTab.InitializeExtent(tabGroup.ExtentForAdjustments + nextTab.ExtentForAdjustments)
				End If
			End If

			' remove the tabGroup from its collection and initialize the tabGroup
			' to be disconnected
			'
			tabGroup.ParentCollection.Remove(tabGroup)
			tabGroup.InitializeTabbedMdiManager(Nothing)
			tabGroup.InitializeParentTabGroup(Nothing)

			' now that the tabGroups are initialized, remove the tabGroup controls and
			' splitter controls
			'
			Me.RemoveTabGroupControl(tabGroup)
			Me.RemoveSplitterControl(tabGroup)

			If Not isParentBeingRemoved Then
				Me.TabGroupManager.RemoveUnusedTabGroups()
			End If
		End Sub 'RemoveEmptyTabGroup

		Private Function RemoveUnnecessaryGroupLevels() As Boolean
			' We should suspend the layout regardless; if we do not, there may be a chain reaction
			' of layout events because we have two nested layouts going on.
			Me.SuspendLayout()

			Try
				Dim returnValue As Boolean = False

				If Me.TabGroups.Count = 1 AndAlso _
					Me.TabGroups(0).HasTabGroups Then
					Dim parent As MdiTabGroup = Me.TabGroups(0)

					' we have a single parent but none of them have tabs so remove
					' the intermediate level ...
					Dim count As Integer = parent.TabGroups.Count

					' remove the childs, starting with the last
					Dim i As Integer = count - 1
					While i >= 0

						' Each child is reinserted at index 1, just after the old root, walking
						' from last to first so the original order survives. For children A, B, C:
						' C gives [P, C], then B gives [P, B, C], then A gives [P, A, B, C].
						Me.ReparentTabGroup(parent.TabGroups(i), Nothing, 1)

						i -= 1
					End While

					' The emptied former root gets an extent of zero so it claims no space while
					' the helper below runs.
					parent.InitializeExtent(0)

					' With the intermediate level gone, the manager's orientation is switched
					' because the promoted groups now sit directly under it.
					Me.Orientation = If((Me.Orientation = Orientation.Horizontal), Orientation.Vertical, Orientation.Horizontal)
					returnValue = True
				End If

				' Report a change if either the single-root collapse or the helper removed
				' something, so the caller loops again.
				Return Me.RemoveUnnecessaryGroupLevelsHelper(Nothing) OrElse returnValue
			Finally
				Me.ResumeLayout(True)

			End Try

		End Function

		#End Region ' Remove Empty TabGroups and containers

	End Class 'UltraTabbedMdiManager

End Namespace
