#Region "Imports"

Imports System.Drawing.Imaging
Imports System.Reflection
Imports System.Security
Imports System.Security.Permissions
Imports System.Runtime.Serialization
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTabs

#End Region ' Imports

Namespace Infragistics.Win.UltraWinDock

#Region "UltraDockManager Class"

Partial Public Class UltraDockManager
	Inherits UltraComponentControlManagerBase

#Region "Protected/Internal Methods"

#Region "Internal Methods"

#Region "GroupPane State Related"

	' 3/20/06 BR10607
	' 
	Private Function RemoveUnreferencedGroupPanes() As Boolean

		' 5/30/06 BR13269
		' 
		If Me.IsUnhooking OrElse Me.IsLayoutSuspended OrElse _
			(Me.IsDesignMode AndAlso Me.IsDisposing) Then
			' Returning False here also ends the Do While loop in
			' RemoveUnreferencedDockAreasHelper, which repeats only while a pass removed
			' something.
			Return False
		End If

		' The snapshot copied below is taken only after the version bump and the update, so it
		' reflects the pane tree as it is now.
		Me.IncrementPanesCollectionVersion()
		Me.UpdatePanesCollection()

		Dim suspended As Boolean = Me.SuspendLayout()

		Dim removedSomeGroup As Boolean = False

		' 3/22/06 BR10648
		' Perform the iteration on a copy of the panes collection so if we remove a 
		' pane and its ancestor groups then it doesn't affect the current
		' iteration process.
		' 
		Dim paneValues() As System.Collections.DictionaryEntry = New System.Collections.DictionaryEntry(Me.panesCollection.Count - 1) {}
		Me.panesCollection.CopyTo(paneValues, 0)

		For Each itm As System.Collections.DictionaryEntry In paneValues
			Dim paneObj As Object = itm.Value
			Dim pane As DockableGroupPane = TryCast(paneObj, DockableGroupPane)

			If Not pane Is Nothing Then

				' 12/20/05 BR07875
				' We may have removed a parent group pane that
				' deserialized before a child.
				'
				If pane.Disposed Then
					Continue For
				End If

				Dim isDockArea As Boolean = TypeOf pane Is DockAreaPane

				' 3/20/06 BR10607
				' Parent can be nothing especially if it's the super root pane.
				'
				Dim parent As DockableGroupPane = pane.Parent
				' A parentless group that is not a dock area is skipped, because every branch for
				' such groups reads pane.Parent.Panes. Dock areas pass through and can reach only
				' the collapse branch, which never reads Parent.
				If parent Is Nothing AndAlso Not isDockArea Then
					Continue For
				End If

				' 9/23/05 BR06817
				' Remove any unreferenced group panes.
				'
				' ------------------------------------------------------------------------
				' Count the # of child controls parented by this pane.
				'
				Dim count As Integer = 0

				' count is the number of control panes whose ParentDocked or ParentFloating points
				' at this group. It can differ from pane.Panes.Count, because a control pane may
				' reference a group it is not currently in.
				For Each cp As DockableControlPane In Me.ControlPanes
					If cp.ParentDocked Is pane OrElse cp.ParentFloating Is pane Then
						count = count + 1
					End If
				Next cp

				' Proceed only if the count of child control panes is less than 2, or if
				' the pane is not a dock area and has the same child pane style as its parent.
				' 
				If count < 2 OrElse (Not isDockArea AndAlso _
						pane.ChildPaneStyle = pane.Parent.ChildPaneStyle) Then

					' A dock area with count of 2 or more never enters this block. Not isDockArea
					' short-circuits before pane.Parent is read, so a parentless dock area is
					' never dereferenced.
					Dim moveControlPanesOutOfGroupPane As Boolean = Not isDockArea

					If moveControlPanesOutOfGroupPane Then

						' If there is only one contained control pane then remove the pane
						' and move the contained pane to the parent.
						'
						If pane.Panes.Count = 1 AndAlso count = 1 AndAlso TypeOf pane.Panes( _
							0) Is DockableControlPane Then

							' The slot is read before the move so the control pane takes the
							' group's place. The group is then removed by reference, not by index.
							Dim index As Integer = pane.Parent.Panes.IndexOf(pane)
							' move the single control pane to this group's parent
							Me.MovePanes(pane.Panes(0), parent, index, False, True)

							' remove the group from the parent collection
							pane.Parent.Panes.Remove(pane)

							Me.FixUnpinnedAreasForRemovedGroup(pane)

							removedSomeGroup = True

						ElseIf pane.Panes.Count = 0 AndAlso count = 1 Then

							' in case there is a control pane which is docked in that group
							' but that group has no panes then that control pane will remain
							' docked in that stale group until the next restart at which 
							' point the postrestart book keeping code will change that 
							' control pane's parent docked to be the manager's super root
							' pane. We don't want to wait until restart time. So
							' change that control pane's parent docked to be this pane's
							' parent. And then delete this pane.
							'
							Dim isDocked As Boolean = DockedState.Docked = CType(pane, DockablePaneBase).DockedState

							Dim cp As DockableControlPane
							' Only control panes that have a dock area and are currently docked
							' are re-pointed. The group's own docked state decides whether
							' ParentFloating or ParentDocked is rewritten.
							For Each cp In Me.ControlPanes

								If Not cp.DockAreaPane Is Nothing Then

									Dim paneIsDocked As Boolean = DockedState.Docked = cp.DockedState

									If Not isDocked AndAlso paneIsDocked Then
										If cp.ParentFloating Is pane Then
											cp.SetParentFloating(parent)
										End If


									ElseIf isDocked Then
										If paneIsDocked Then
											If cp.ParentDocked Is pane Then
												cp.SetParentDocked(parent)
											End If
										End If
									End If

								End If

							Next cp

							' remove the group from its parents collection
							'
							pane.Parent.Panes.Remove(pane)

							Me.FixUnpinnedAreasForRemovedGroup(pane)

							removedSomeGroup = True

						ElseIf pane.Panes.Count = 0 AndAlso count = 0 Then

							' If there are no panes in this group and there
							' are no control panes parented by this group then remove it.

							' remove the group from its parent's collection
							pane.Parent.Panes.Remove(pane)

							Me.FixUnpinnedAreasForRemovedGroup(pane)

							removedSomeGroup = True

						ElseIf Not (pane.ChildPaneStyle <> pane.Parent.ChildPaneStyle OrElse _
							pane.ChildPaneStyle = ChildPaneStyle.TabGroup OrElse _
							pane.ChildPaneStyle = ChildPaneStyle.SlidingGroup) Then

							' 4/30/06 BR12357
							' Before removing the pane, move its child panes
							' into the parent.
							' 
							Dim paneLocation As Integer = parent.Panes.IndexOf(pane)
							' Reached only when the group has the same ChildPaneStyle as its
							' parent and that style is neither TabGroup nor SlidingGroup. Every
							' SuspendPaneLayout here must be matched by the ResumePaneLayout
							' below.
							parent.SuspendPaneLayout()

							' Children are moved from last to first, each into the group's old
							' slot, so their order survives. With children A, B, C and the group
							' at index 2, C goes to 2, then B to 2 and A to 2, leaving A, B, C at
							' 2 to 4 and the group after them. The group is then removed by
							' reference.
							For i As Integer = pane.Panes.Count - 1 To 0 Step -1
								Me.MovePanes(pane.Panes(i), parent, paneLocation, False, True)
							Next i

							parent.ResumePaneLayout()

							' Set parent docked or parent floating if the control pane's
							' parent docked or parent floating was the removed pane.
							'
							Dim isDocked As Boolean = DockedState.Docked = CType(pane, DockablePaneBase).DockedState

							Dim cp As DockableControlPane
							For Each cp In Me.ControlPanes

								If Not cp.DockAreaPane Is Nothing Then

									Dim paneIsDocked As Boolean = DockedState.Docked = cp.DockedState

									If Not isDocked AndAlso paneIsDocked Then
										If cp.ParentFloating Is pane Then
											cp.SetParentFloating(parent)
										End If


									ElseIf isDocked Then
										If paneIsDocked Then
											If cp.ParentDocked Is pane Then
												cp.SetParentDocked(parent)
											End If
										End If
									End If

								End If

							Next cp

							' remove the group from its parent's collection
							parent.Panes.Remove(pane)

							Me.FixUnpinnedAreasForRemovedGroup(pane)

							removedSomeGroup = True
						End If

					ElseIf isDockArea AndAlso count = 0 AndAlso pane.Panes.Count = 1 AndAlso _
						TypeOf pane.Panes(0) Is DockableGroupPane Then

						' 4/4/06
						' If the dock area only contains a single group pane, copy the state
						' of the child pane (the group pane) into the current pane
						' (the dock area pane), move the child panes of the group pane into
						' the dock area pane and then remove the group pane.
						'
						' ------------------------------------------------------------------------
						Dim oldGroupPane As DockableGroupPane = TryCast(pane.Panes(0), DockableGroupPane)

						' 5/10/06 - App Styling
						' Save the size of the pane before copying the state of the old
						' group pane and restore the old size afterwards.
						' 
						Dim origPaneSize As Size = pane.Size

						' Copy over the state of the group pane into the current pane.
						'
						pane.InitializeFrom(oldGroupPane, PropertyCategories.All)

						' Move the child panes of the former child pane in to the current pane.
						'
						pane.SuspendPaneLayout()

						' 5/10/06 - App Styling
						' Restore the old size.
						' 
						pane.Size = origPaneSize

						' Children are moved last to first, each to its own index. The old group
						' is removed by reference afterwards, so where it ends up in the list does
						' not matter.
						For i As Integer = oldGroupPane.Panes.Count - 1 To 0 Step -1
							MovePanes(oldGroupPane.Panes(i), pane, i, False, True)
						Next i

						pane.ResumePaneLayout()

						' Done with moving the child panes from the old group pane to the current
						' pane (child to parent).

						' Also we need to update the parent docked and parent floating dependencies.
						Dim isDocked As Boolean = DockedState.Docked = CType(pane, DockablePaneBase).DockedState
						For Each cp As DockableControlPane In Me.ControlPanes

							If Not cp.DockAreaPane Is Nothing Then

								Dim paneIsDocked As Boolean = DockedState.Docked = cp.DockedState

								If Not isDocked AndAlso paneIsDocked Then
									If cp.ParentFloating Is oldGroupPane Then
										cp.SetParentFloating(pane)
									End If


								ElseIf isDocked Then
									If paneIsDocked Then
										If cp.ParentDocked Is oldGroupPane Then
											cp.SetParentDocked(pane)
										End If
									End If
								End If

							End If
						Next cp

						' Now remove the child pane from the dock area pane's collection.
						pane.Panes.Remove(oldGroupPane)

						' The removed group, not the dock area, is passed on, because the dock
						' area itself stays.
						Me.FixUnpinnedAreasForRemovedGroup(oldGroupPane)

						removedSomeGroup = True
						' ------------------------------------------------------------------------

					End If

				End If

			End If

		Next itm

		' ResumeLayout runs only when SuspendLayout returned False, keeping the pair balanced.
		If Not suspended Then
			Me.ResumeLayout()
		End If

		Return removedSomeGroup
	End Function


	' 9/23/05 BR06817
	' Added code to remove any unreferenced group panes.
	' Added below method.
	'
	Friend Sub RemoveUnreferencedDockAreas()
		' 3/20/06 BR10607
		' 
		If Me.isRemovingUnreferencedDockAreas Then
			Return
		End If

		Try
			' Guards against reentry: OnSubObjectPropChanged calls back here on ControlPaneRemoved
			' and ControlPaneClear. The Finally clears the flag even if the cleanup throws.
			Me.isRemovingUnreferencedDockAreas = True

			Me.RemoveUnreferencedDockAreasHelper()
		Finally
			Me.isRemovingUnreferencedDockAreas = False
		End Try
	End Sub

	Private Sub RemoveUnreferencedDockAreasHelper()

		' 5/30/06 BR13269
		' 
		If Me.IsUnhooking OrElse Me.IsLayoutSuspended OrElse _
			(Me.IsDesignMode AndAlso Me.IsDisposing) Then
			Return
		End If

		' Skipped while disposing. A pass that returns True has removed at least one group, which
		' may make its ancestors removable, so passes repeat until one removes nothing.
		If Not Me.IsDisposing Then
			' 3/20/06 BR10607
			' Keep on removing the unreferenced group panes as long as there were group
			' panes removed in the last iteration. The reason we are doing this is
			' because after removing some group panes, we could be able to remove more
			' such as ancestor panes.
			'
			Do While Me.RemoveUnreferencedGroupPanes() : Loop
		End If

		Me.IncrementPanesCollectionVersion()

		Dim check As New DoesPaneMeetCriteria(AddressOf Me.DoesDockAreaHaveControlPaneReferenced)
		' Walked backwards because dock areas are removed from DockAreas inside the loop.
		For i As Integer = Me.DockAreas.Count - 1 To 0 Step -1
			Dim dockArea As DockAreaPane = Me.DockAreas(i)

			' 5/18/06 - NAS 6.2 Z-Order
			' 
			Dim referencingPane As DockablePaneBase = Nothing
			' A dock area with no Manager is never searched, so it is always removed.
			If Not dockArea.Manager Is Nothing Then
				referencingPane = Me.FindPaneWithCriteria(dockArea, check)
			End If

			If referencingPane Is Nothing Then
				Me.DockAreas.Remove(dockArea)
			End If
		Next i
	End Sub

	''' <summary>
	''' Returns True when the pane refers to the dock area directly, by id only, or through its
	''' parent's DockAreaPane. Any one such pane keeps the area in DockAreas.
	''' </summary>
	Private Function DoesDockAreaHaveControlPaneReferenced(ByVal pane As DockablePaneBase, ByVal dockArea As Object) As Boolean
		' 5/18/06 - NAS 6.2 Z-Order
		' Changed the signature to accept an object.
		' 
		' Don't process a dock area pane.
		'
		If TypeOf pane Is DockAreaPane Then
			' Dock areas never count as references, including the area being tested.
			Return False
		End If

		' 5/18/06 - NAS 6.2 Z-Order
		' 
		Dim targetArea As DockAreaPane = CType(dockArea, DockAreaPane)

		' 3/22/06 BR10648
		' Added the ParentDockedId and the ParentFloatingId checks.
		' The pane might not have a parent (floating or docked) assigned
		' to it but still have its id set. If so we don't want to remove the dock area
		' from the collection because later if the pane does get deserialized then the
		' parent dependency will be lost. 
		' 
		If pane.ParentDocked Is targetArea OrElse _
			pane.ParentDockedId = targetArea.InternalId OrElse _
			pane.ParentFloating Is targetArea OrElse _
			pane.ParentFloatingId = targetArea.InternalId Then

			Return True
		End If

		' 5/13/08 - BR32702
		' Added checks for pane.ParentDocked.DockAreaPane and pane.ParentFloating.DockAreaPane
		'
		If (Not pane.ParentDocked Is Nothing AndAlso pane.ParentDocked.DockAreaPane Is targetArea) OrElse _
		   (Not pane.ParentFloating Is Nothing AndAlso pane.ParentFloating.DockAreaPane Is targetArea) Then
			Return True
		End If

		Return False
	End Function


#End Region ' GroupPane State Related

#Region "UnpinnedTabArea Related"

	Private Sub FixUnpinnedAreasForRemovedGroup(ByVal oldGroup As DockableGroupPane)
		Dim area As UnpinnedTabArea

		' Stops at the first area whose ProcessRemovedGroupPane returns True.
		For Each area In Me.UnpinnedTabAreas

			If Not area Is Nothing Then

				If area.ProcessRemovedGroupPane(oldGroup) Then
					Exit For
				End If
			End If

		Next area
	End Sub

#End Region ' UnpinnedTabArea Related

#Region "DockPaneCaptionBase Related"

	Friend Sub AfterDragChange()

		For Each fwc As FloatingWindowContainer In Me.FloatingWindows

			' 8/23/05 BR05847
			'
			fwc.EnsureCaptionIsVisible()
		Next fwc

	End Sub

	Friend Sub ResolveCaptionButtonAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

		Dim style As CaptionStyle = Me.CaptionStyleResolved
		Dim useVC6Style As Boolean = (Infragistics.Win.UltraWinDock.CaptionStyle.VC6 = style)
		Dim useWindowsStyle As Boolean = (Infragistics.Win.UltraWinDock.CaptionStyle.Windows = style)

		' Only properties that are requested and not set explicitly are filled, and each one
		' filled is taken out of requestedProps.
		If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) AndAlso _
			0 <> (requestedProps And AppearancePropFlags.BackColor) Then

			If useVC6Style OrElse useWindowsStyle Then
				appearance.BackColor = SystemColors.Control
			Else
				appearance.BackColor = Color.Transparent
			End If

			' Clearing the requested flag marks the property as resolved, so later resolution
			' leaves it alone. In other caption styles, ForeColor and BorderColor3DBase stay
			' requested for later resolution.
			requestedProps = requestedProps And Not AppearancePropFlags.BackColor
		End If

		If Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) AndAlso _
			0 <> (requestedProps And AppearancePropFlags.ForeColor) Then

			If useVC6Style OrElse useWindowsStyle Then
				appearance.ForeColor = SystemColors.ControlText

				requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
			End If
		End If

		If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor3DBase) AndAlso _
			0 <> (requestedProps And AppearancePropFlags.BorderColor3DBase) Then

			If useVC6Style OrElse useWindowsStyle Then
				' This copies BackColor, so it depends on the BackColor block above having run
				' first. When BackColor was neither set nor requested, it copies whatever value
				' the appearance already holds.
				appearance.BorderColor3DBase = appearance.BackColor

				requestedProps = requestedProps And Not AppearancePropFlags.BorderColor3DBase
			End If
		End If
	End Sub

	Friend Function DrawCaptionImageAndText(ByVal pane As DockablePaneBase) As Boolean

		' A Nothing pane fails the assertion in debug builds and returns False.
		If pane Is Nothing Then
			Debug.Assert(False, "Unexpected null DockablePaneBase can not be specified.")
			Return False
		End If

		' In VC6 caption style we only draw the caption image and text
		' of the floating dock area caption.
		'
		Return Me.CaptionStyleResolved <> Infragistics.Win.UltraWinDock.CaptionStyle.VC6 _
			OrElse Me.IsFloatingDockAreaCaption(pane)
	End Function

	Friend Function IsFloatingDockAreaCaption(ByVal pane As DockablePaneBase) As Boolean

		' A floating dock area pane is its own floating caption, whatever its ShowCaption setting.
		If TypeOf pane Is DockAreaPane AndAlso _
				DockedState.Floating = pane.DockAreaPane.DockedState Then
			Return True
		End If

		Dim dockArea As DockAreaPane = pane.DockAreaPane
		If dockArea Is Nothing Then
			Return False
		End If

		' 11/09/06 BR16607
		' A docked dock area pane, or one whose ShowCaption resolves to True,
		' doesn't have a floating dock area caption.
		'
		If dockArea.DockedState = DockedState.Docked Then
			Return False
		End If

		' When the floating area shows its own caption, no pane inside it takes that role.
		If dockArea.SettingsResolved.ShowCaption = DefaultableBoolean.True Then
			Return False
		End If

		If Not dockArea Is Nothing AndAlso _
			pane Is dockArea.FirstVisiblePane Then

			Return True
		End If

		' 12/13/04 BR00960
		' It's possible the ShowCaption property is set to False on the pane. In this case
		' the first visible pane with a caption wouldn't be dockArea.FirstVisiblePane. In
		' that case we need to start scanning from dockArea and move down.
		'
		If Me.IsFirstVisiblePaneWithCaption(dockArea, pane) Then
			Return True
		End If

		Return False

	End Function

	''' <summary>
	''' Walks children in order. The first candidate whose ShowCaption resolves True decides the
	''' result. In a tab group only the selected tab is a candidate, and nested groups without a
	''' caption are searched recursively.
	''' </summary>
	Private Function IsFirstVisiblePaneWithCaption(ByVal group As DockableGroupPane, ByVal pane As DockablePaneBase) As Boolean
		Dim paneStyleTabGroup As Boolean = group.ChildPaneStyle = ChildPaneStyle.TabGroup
		For Each child As DockablePaneBase In group.Panes
			If child.IsVisible Then
				If Not paneStyleTabGroup OrElse child Is group.SelectedTabPane Then

					If child.SettingsResolved.ShowCaption = DefaultableBoolean.True Then
						Return child Is pane
					ElseIf TypeOf child Is DockableGroupPane AndAlso Me.IsFirstVisiblePaneWithCaption(DirectCast(child, DockableGroupPane), pane) Then
						Return True
					End If
				End If
			End If
		Next child

		Return False
	End Function

#End Region ' DockPaneCaptionBase Related

#Region "ImageColorMapTable Related"

	Friend Function GetImageColorMapTable(ByVal appearanceImage As Object) As System.Drawing.Imaging.ColorMap()

		Dim transColor As Color = Me.ImageTransparentColor

		' The ImageList transparent color replaces ImageTransparentColor only when an appearance
		' image is given and it is not an Image object.
		If Not Me.ImageList Is Nothing AndAlso Me.ImageList.TransparentColor <> Color.Transparent AndAlso _
			Not appearanceImage Is Nothing AndAlso Not (TypeOf appearanceImage Is Image) Then

			transColor = Me.ImageList.TransparentColor

		End If

		' No color map is returned when there is nothing to make transparent, so callers must
		' handle Nothing.
		If transColor = Color.Transparent OrElse transColor = Color.Empty Then
			Return Nothing
		End If

		' A single entry maps transColor to Transparent.
		Dim colors As ColorMap = New ColorMap
		colors.NewColor = Color.Transparent
		colors.OldColor = transColor

		Dim colorMaps() As ColorMap = New ColorMap(0) {}
		colorMaps(0) = colors

		Return colorMaps
	End Function

#End Region ' ImageColorMapTable Related

#Region "GetOwningTabInfo method"

	Friend Function GetOwningTabInfo(ByVal pane As DockablePaneBase) As TabManagerBase

		' 2/1/06 BR09324
		' We need to check to see if the control pane's associated docked group pane has
		' an associated unpinned area that has a tab manager.
		'
		' ----------------------------------------------------------------------------------------
		If TypeOf pane Is DockableControlPane AndAlso ( _
			pane.IsUnpinned OrElse Me.isPinning OrElse Me.isUnpinning _
		) Then
			' While pinning or unpinning, a docked control pane's tab can belong to an unpinned
			' area's tab manager. Only a manager that already contains the pane is returned;
			' otherwise the parent's TabInfo is used.
			Dim cp As DockableControlPane = TryCast(pane, DockableControlPane)
			If Not cp Is Nothing AndAlso cp.DockedState = DockedState.Docked Then
				Dim groupPane As DockableGroupPane = pane.Parent
				Dim tabManager As TabManagerBase

				For Each area As UnpinnedTabArea In Me.UnpinnedTabAreas
					If Not area Is Nothing AndAlso Not area.TabGroups Is Nothing Then
						tabManager = area.TabGroups.TabInfoFromPane(groupPane)
						If Not tabManager Is Nothing AndAlso tabManager.Tabs.Contains(pane) Then
							Return tabManager
						End If
					End If
				Next area
			End If
		End If
		' ----------------------------------------------------------------------------------------

		If Not pane.Parent Is Nothing Then
			Return pane.Parent.TabInfo
		End If

		' A pane with no parent has no tab info.
		Return Nothing
	End Function

#End Region ' GetOwningTabInfo method


#Region "MDI child state related"

	Friend Function ToggleMdiChildState(ByVal pane As DockableControlPane, ByVal newState As Boolean) As Boolean

		Dim alreadyProcessing As Boolean
		If newState Then

			' BeginUpdate and EndUpdate run only at the outermost level, so a caller that already
			' began an update keeps control of when it ends.
			alreadyProcessing = Me.IsUpdating
			If Not alreadyProcessing Then
				Me.BeginUpdate()
			End If

			If DockedState.Floating = pane.DockedState Then
				' A floating pane is docked before it becomes an MDI child.
				pane.Dock(True)
			End If

			Me.SetupMdiChildPane(pane)

			If Not alreadyProcessing Then
				Me.EndUpdate()
			End If

			' the pane is now an mdi child
			Return True
		Else
			' the pane is no longer an mdi child
			Dim mdiForm As Form = TryCast(Me.GetParent(pane.Container), MdiChildFormBase)
			' The MDI form was looked up before this call because once the container is
			' reparented, GetParent no longer returns that form. It is still needed for the
			' removal and disposal below.
			ReparentControl(pane.Container, pane.Parent.ContainingControl)

			If Not pane.Container Is Nothing Then
				pane.Container.Dock = DockStyle.None
				pane.Container.Visible = pane.IsVisible
			End If

			If Not mdiForm Is Nothing Then
				Me.MdiChildForms.Remove(mdiForm)

				' The form is removed from MdiChildForms before disposal, so the list does not
				' keep the disposed form.
				mdiForm.Dispose()
			End If

			Return False

		End If

	End Function

#End Region ' MDI child state related

#Region "UpdateControlPaneVisibility method"

	Friend Sub UpdateControlPaneVisibility(ByVal pane As DockablePaneBase)

		If TypeOf pane Is DockableControlPane Then
			Dim cp As DockableControlPane = TryCast(pane, DockableControlPane)

			' An MDI child is set up again instead of being dirtied. This also replaces its window
			' if that window was disposed.
			If cp.IsMdiChild Then
				Me.SetupMdiChildPane(cp)
				Return
			End If

			cp.DirtyUIElement()
		ElseIf TypeOf pane Is DockableGroupPane Then

			Dim child As DockablePaneBase

			For Each child In CType(pane, DockableGroupPane).Panes
				Me.UpdateControlPaneVisibility(child)
			Next child
		End If
	End Sub

#End Region ' UpdateControlPaneVisibility method

#Region "IsSplitterBarRequired method"

	Friend Function IsSplitterBarRequired(ByVal dockArea As DockAreaPane) As Boolean

		' If this is the filled dock area then don't add a splitter bar.
		If Me.IsFillPane(dockArea) Then
			' The fill area and floating areas get no splitter bar.
			Return False
		End If

		Return dockArea.DockedLocation <> DockedLocation.Floating
	End Function

#End Region ' IsSplitterBarRequired method

#Region "FillPane related"

	' 8/30/04 UWG3584
	' The IsFillPane method is to determine whether the specified pane is the 
	' filled pane in the dock manager.
	'
	Friend Function IsFillPane(ByVal dockArea As DockAreaPane) As Boolean
		Return Me.FillPane Is dockArea
	End Function

	' 8/30/04 UWG3584
	' The VerifyFillPane is to be called when dock areas, containers or hosting
	' controls are removed. It goes through each docked dock area, determines which
	' is the filled pane and makes sure that its container's dock is set to
	' Fill. At the same time it makes sure that the container of all other dock
	' areas have their dock property set to the one that matches their
	' DockedLocation.
	'
	Friend Sub VerifyFillPane(ByVal reset As Boolean)

		If Me.IsDisposing Then
			Return
		End If

		' Passing reset forces the pass even when LayoutStyle is None. FillPane is then Nothing,
		' so every docked area gets the dock style of its DockedLocation.
		If Not reset AndAlso DockAreaLayoutStyle.None = Me.LayoutStyle Then
			Return
		End If

		Dim filledPane As DockAreaPane = Me.FillPane
		Dim paneDockStyleChanged As Boolean = False

		For i As Integer = Me.DockAreas.Count - 1 To 0 Step -1
			Dim desiredDock As DockStyle = DockStyle.Fill
			Dim dockArea As DockAreaPane = Me.DockAreas(i)

			' Containers of floating areas keep their Dock untouched.
			If DockedState.Floating = dockArea.DockedState Then
				Continue For
			End If

			If dockArea Is filledPane Then
				desiredDock = DockStyle.Fill
			Else
				desiredDock = DockAreaPane.DockedLocationToDockStyle(dockArea.DockedLocation)
			End If

			If Not dockArea.Container Is Nothing AndAlso Not dockArea.Container.IsDisposed AndAlso _
				Not dockArea.Container.Disposing Then

				If dockArea.Container.Dock <> desiredDock Then
					paneDockStyleChanged = True

					If DockStyle.Fill = desiredDock AndAlso Not Me.InitializingComponent Then

						' The size is saved before Dock becomes Fill, because Fill resizes the
						' container to the free space. It is restored when the area stops filling.
						' Saving is skipped during component initialization.
						dockArea.UnfilledSize = dockArea.Container.Size
					End If

					dockArea.Container.Dock = desiredDock

					If DockStyle.Fill <> desiredDock Then

						dockArea.Container.Size = dockArea.UnfilledSize
						' Reset after restoring, so the same size is not applied again later.
						dockArea.ResetUnfilledSize()

					End If

				End If
			End If
		Next i

		If paneDockStyleChanged Then
			' Pane controls are invalidated only if some container's Dock actually changed.
			Me.InvalidatePaneControls(True, False, False)
		End If
	End Sub

	' 8/30/04 UWG3584
	' Added FillPane read only property to determine which
	' is the filled dock area. Basically find the last visible docked dock area.
	' If the host control has a filled control (undocked control with dock = fill)
	' then there is no filled area, otherwise it would conflict with the filled control.
	'
	Friend ReadOnly Property FillPane() As DockAreaPane
		Get
			If Me.LayoutStyle = DockAreaLayoutStyle.None Then
				Return Nothing
			End If

			' BR12486
			' If the host control has a filled in control then cancel the filled dock areas.
			' 
			If Me.DoesHostControlHaveFilledControl Then
				Return Nothing
			End If

			' The last visible, non-floating entry in DockAreas is the fill area. With LayoutStyle
			' None, or when the host already has a filled control, no area fills.
			Dim i As Integer
			For i = Me.DockAreas.Count - 1 To 0 Step -1

				Dim dockArea As DockAreaPane = Me.DockAreas(i)

				If DockedState.Floating = dockArea.DockedState OrElse _
					Not dockArea.IsVisible Then

					Continue For
				End If

				Return dockArea
			Next i

			Return Nothing
		End Get
	End Property

	Private ReadOnly Property DoesHostControlHaveFilledControl() As Boolean
		Get
			If Me.HostControl Is Nothing Then
				Return False
			End If

			' An MDI container form counts as already filled, since its MDI client area takes the
			' remaining space.
			If TypeOf Me.HostControl Is Form AndAlso CType(Me.HostControl, Form).IsMdiContainer Then
				Return True
			End If

			Dim childControl As Control
			For Each childControl In Me.HostControl.Controls

				' The manager's own DockControlBase controls are ignored; any other child docked
				' Fill cancels the fill area.
				If Not TypeOf childControl Is DockControlBase AndAlso _
					DockStyle.Fill = childControl.Dock Then

					Return True
				End If
			Next

			Return False
		End Get
	End Property

#End Region ' FillPane related

#Region "GetParent method"

	Friend Function GetParent(ByVal child As Control) As Control

		Try
			' The UIPermission is asserted so reading Parent is not refused by a security demand.
			' On SecurityException the result is Nothing, which callers treat as having no parent.
			Dim permission As UIPermission = New UIPermission(UIPermissionWindow.AllWindows)
			permission.Assert()

			Return child.Parent
		Catch ex As SecurityException
		End Try

		Return Nothing
	End Function

#End Region ' GetParent method

#Region "VerifyPaneControlElements method"

	' 9/20/04 BR07683
	' Added VerifyPaneControlElements method. Basically forces the VerifyChildElements on the
	' control's UIElement.
	'
	Friend Sub VerifyPaneControlElements(ByVal control As Control)
		' Only DockControlBase controls are refreshed or descended into; other controls and their
		' children are left alone.
		If TypeOf control Is DockControlBase Then
			' 12/20/05
			' If the control is disposed or its MainUIElement is null then don't do anything.
			'
			If control.IsDisposed OrElse DirectCast(control, IUltraControlElement).MainUIElement Is Nothing Then
				Return
			End If

			DirectCast(control, IUltraControlElement).MainUIElement.VerifyChildElements(True)

			For Each childControl As Control In control.Controls
				Me.VerifyPaneControlElements(childControl)
			Next childControl
		End If
	End Sub

#End Region ' VerifyPaneControlElements method

#Region "OnFlyoutSizeChanged method"

	' 3/21/2005 - BR02460
	Friend Sub OnFlyoutSizeChanged(ByVal pane As DockableControlPane)
		' Only the current flyout pane resizes the auto-hide control, and never while
		' initializing, loading, layout-suspended or disposing.
		If (pane Is Nothing OrElse pane IsNot Me.FlyoutPane) Then Exit Sub
		If (Me.IsInitializing OrElse Me.IsLoadingFromStream) Then Exit Sub
		If (Me.IsLayoutSuspended OrElse Me.IsDisposing) Then Exit Sub
		If (Me.autoHideControl Is Nothing) Then Exit Sub
		Me.autoHideControl.ResynchronizeFlyoutSize()
	End Sub

#End Region ' OnFlyoutSizeChanged method

#Region "Suspend/Resume Host Control Layout"

	Friend Sub SuspendHostControlLayout()
		Dim host As Control = Me.HostControl
		If (host Is Nothing) Then Exit Sub
		' The counter is raised only when a host exists. Each Suspend must be matched by one
		' Resume so IsHostLayoutSuspended stays accurate.
		Me.hostControlLayoutCount += 1

		host.SuspendLayout()
	End Sub

	Friend Sub ResumeHostControlLayout()
		Me.ResumeHostControlLayout(DefaultableBoolean.Default)
	End Sub

	Friend Sub ResumeHostControlLayout(ByVal performLayout As Boolean)
		Me.ResumeHostControlLayout(If(performLayout, DefaultableBoolean.True, DefaultableBoolean.False))
	End Sub

	Private Sub ResumeHostControlLayout(ByVal performLayout As DefaultableBoolean)
		Dim host As Control = Me.HostControl
		If (host Is Nothing) Then Exit Sub

		Me.hostControlLayoutCount -= 1

		' Default calls the parameterless ResumeLayout, which performs layout; True or False is
		' passed through explicitly.
		If (performLayout = DefaultableBoolean.Default) Then
			host.ResumeLayout()
		Else
			host.ResumeLayout(performLayout = DefaultableBoolean.True)
		End If
	End Sub

	Friend ReadOnly Property IsHostLayoutSuspended() As Boolean
		Get
			Return Me.hostControlLayoutCount > 0
		End Get
	End Property

#End Region ' Suspend/Resume Host Control Layout

#Region "Invalidate Overlay Control"

	Friend Sub InvalidateOverlayControl()
		' 7/22/04
		' GetService is only available in Design-Time. There's no point in 
		' invalidating the overlay control unless we're in Design-Time.
		If Not Me.IsDesignMode Then Return

		' We don't want to reference System.Design.dll directly.
		Dim iselectionUIServiceType As Type = Type.GetType("System.Windows.Forms.Design.ISelectionUIService, System.Design")
		' Type.GetType returns Nothing when the assembly cannot be resolved, and then nothing is
		' synced.
		If (iselectionUIServiceType Is Nothing) Then Return

		Dim svc As Object = Me.GetService(iselectionUIServiceType)
		If (svc Is Nothing) Then Return

		' Failures from reflection or from SyncSelection itself are swallowed; refreshing the
		' overlay is best effort.
		Try
			' Please note that we are currently using Reflection to avoid a reference
			' to System.Design.dll. We get the method by looking it up on the Type dynamically
			' rather than calling it directly.
			'
			Dim syncSelectionMethod As MethodInfo = iselectionUIServiceType.GetMethod("SyncSelection")

			If (syncSelectionMethod IsNot Nothing) Then
				syncSelectionMethod.Invoke(svc, New Object() {})
			End If
		Catch
		End Try
	End Sub

	Friend Sub DelayInvalidateOverlayControl()
		If Me.delayedOverlayInvalidation IsNot Nothing AndAlso Not Me.delayedOverlayInvalidation.IsCompleted Then
			Return
		End If

		If Not Me.HostControl Is Nothing AndAlso Me.HostControl.IsHandleCreated AndAlso Me.IsDesignMode AndAlso _
			Not Me.HostControl.Disposing AndAlso Not Me.HostControl.IsDisposed AndAlso _
			Not Me.IsDisposing Then
			' Posted with BeginInvoke so the sync runs later on the UI thread. This needs the
			' host's handle, hence the IsHandleCreated check.
			Me.HostControl.BeginInvoke(New MethodInvoker(AddressOf Me.InvalidateOverlayControl))
		End If
	End Sub

#End Region

#End Region ' Internal Methods

#End Region ' Protected/Internal Methods

#Region "Protected Member Overrides"

	Protected Overrides Sub ChangeControlsVisibleState()
		' 8/29/05 BR05194 BR05195
		' Added Initialized property.
		'
		If Not Me.IsInitialized Then
			Return
		End If
		' 11/09/05 - prevent infinite recursion
		Me.UpdatePanesCollection()

		' 12/7/04 UWM306
		' Initialize a variable indicating whether we are visible.
		'
		Dim isVisible As Boolean = Me.Visible

		' 12/7/04 UWM306
		' Added an op for beginning and ending of update.
		'
		Dim isUpdatingFlag As Boolean = Me.IsUpdating
		If Not isUpdatingFlag Then
			Me.BeginUpdate()
		End If

		Try
			Dim i As Integer

			' 6/13/05 BR03640
			' We need to set the visible state of the unpinned tab area.
			'
			For i = 0 To 3

				' tabAreas must hold four UnpinnedTabArea entries; a Nothing entry throws here.
				Dim tab As UnpinnedTabArea = Me.tabAreas(i)

				tab.UpdateSize()
			Next i

			Dim area As WindowDockingArea


			For Each area In Me.WindowDockingAreas

				' If we aren't visible or the area isn't
				' associated with a pane in this manager then
				' make the area invisible
				'
				If Not isVisible OrElse area.DockAreaPane Is Nothing Then
					' A hidden manager hides every docking area. Floating windows are handled
					' separately by ResetFloatingWindowVisibility below.
					area.Visible = False
				Else
					' otherwise set the visible state to match the pane's
					area.Visible = area.DockAreaPane.IsVisible
				End If
			Next area

			' 12/7/04 UWM306
			' Also call ResetFloatingWindowVisibility which will display floating
			' windows if necessary.
			' 
			Me.ResetFloatingWindowVisibility(isVisible)

		Finally
			' 12/7/04 UWM306
			' Added an op for beginning and ending of update.
			'
			If Not isUpdatingFlag Then
				' The Finally ends the update only if this call began it, even when an area
				' throws.
				Me.EndUpdate()
			End If
		End Try
	End Sub

	Protected Overrides Sub ChangeControlsEnabledState()
		' 8/29/05 BR05194 BR05195
		' Added Initialized property.
		'
		If Not Me.IsInitialized Then
			Return
		End If

		' 11/09/05
		Me.UpdatePanesCollection()
		' 12/7/04 UWM306
		' Initialize a variable indicating whether we are enabled.
		'
		Dim isEnabled As Boolean = Me.Enabled

		' 12/7/04 UWM306
		' Added an op for beginning and ending of update.
		'
		Dim isUpdatingFlag As Boolean = Me.IsUpdating
		If Not isUpdatingFlag Then
			Me.BeginUpdate()
		End If

		Try

			Dim area As UnpinnedTabArea
			Dim i As Integer
			For i = 0 To 3

				area = Me.tabAreas(i)
				' Enabled is pushed to unpinned tab areas, docking areas and floating windows
				' alike, so all three follow the manager.
				area.Enabled = isEnabled
			Next i


			Dim dwa As WindowDockingArea
			For Each dwa In Me.WindowDockingAreas
				dwa.Enabled = isEnabled
			Next dwa

			Dim flwc As FloatingWindowContainer
			For Each flwc In Me.FloatingWindows
				flwc.Enabled = isEnabled
			Next flwc

		Finally
			' 12/7/04 UWM306
			' Added an op for beginning and ending of update.
			'
			If Not isUpdatingFlag Then
				Me.EndUpdate()
			End If
		End Try
	End Sub

	Protected Overrides Sub DirtyChildElements()
		' 8/29/05 BR05194 BR05195
		' Added Initialized property.
		'
		If Not Me.IsInitialized Then
			Return
		End If

		Me.InvalidateAutoHideControl(True, False)
		Me.InvalidateUnpinnedTabAreas(True, False)

		' 5/5/06 BR12717
		' Pass true for the last parameter to verify the child pane control elements since
		' when the theme changes it may cause the NC area height to change.
		'
		Me.InvalidatePaneControls(True, False, True)
	End Sub

	Protected Overrides Sub InvalidateControls()
		' 8/29/05 BR05194 BR05195
		' Added Initialized property.
		'
		If Not Me.IsInitialized Then
			Return
		End If

		Me.InvalidateUnpinnedTabAreas(False, False)
		Me.InvalidatePaneControls(False, False, True)
	End Sub

#Region "OnSubObjectPropChanged"

	Protected Overridable Sub OnSubObjectPropChanged( _
			ByVal propChangeInfo As Infragistics.Shared.PropChangeInfo)

		' 10/20/05 BR07064
		' We need to remove unreferenced dock areas if panes get removed from the 
		' control panes collection otherwise re-adding the panes will cause a warning.
		'
		If Not Me.IsInitializing Then
			' This cleanup runs for every change source, before the source-specific handling
			' below.
			Select Case DirectCast(propChangeInfo.PropId, PropertyIds)
				Case PropertyIds.ControlPaneRemoved, PropertyIds.ControlPaneClear
					Me.RemoveUnreferencedDockAreas()
			End Select
		End If

		Dim propEnum As [Enum] = propChangeInfo.FindTrigger(Nothing).PropId

		' 5/20/03
		' The Pinned property is exposed on control pane rather than
		' on tab groups.
		'
		If TypeOf propEnum Is PropertyIds AndAlso _
			CType(propEnum, PropertyIds) = PropertyIds.Pinned Then

			Me.InvalidateUnpinnedTabAreas(True, True)
		End If

		If TypeOf propEnum Is PropertyIds AndAlso Not Me.IsLayoutSuspended AndAlso _
			CType(propEnum, PropertyIds) = PropertyIds.ShowCaption Then

			' 2/13/04
			' Dirty the child elements in order to
			' resolve the autohide resize handle settings.
			'
			Me.DirtyChildElements()

			' 12/5/05 BR07980
			' Verify the elements of each dock area's container.
			'
			For Each dockArea As DockAreaPane In Me.DockAreas
				If Not dockArea.Container Is Nothing AndAlso _
					Not dockArea.Container.IsDisposed Then

					Me.VerifyPaneControlElements(dockArea.Container)
				End If
			Next dockArea
		End If

		' 8/22/06 BR14473
		' Don't process a size change in design mode.
		'	
		If Me.IsDesignMode AndAlso TypeOf propEnum Is PropertyIds AndAlso _
			CType(propEnum, PropertyIds) = PropertyIds.Size Then
			' This return also skips the notifications below, so a design-time Size change raises
			' no NotifyPropChange.
			Return
		End If

		' 2/20/07 - NAS 7.1 AppStyleable SplitterUIElement
		' 
		' ----------------------------------------------------------------------------------------
		If Me.HasSplitterBarAppearance AndAlso propChangeInfo.Source Is Me.splitterBarAppearanceHolder.RootAppearance Then
			Me.InvalidateAutoHideControl(True, False)

			' 8/8/07 BR25417
			'
			Me.InvalidatePaneControls(False, False, False)

			Me.NotifyPropChange(PropertyIds.SplitterBarAppearance, propChangeInfo)
			' Changes from appearance holders return here and are not matched against the
			' collections below.
			Return
		End If
		' ----------------------------------------------------------------------------------------

		' 3/6/06 - App Styling
		' 
		If Me.HasUnpinnedTabAreaAppearance AndAlso propChangeInfo.Source Is Me.unpinnedTabAreaAppearanceHolder.RootAppearance Then
			Me.InvalidateUnpinnedTabAreas(True, False)
			Me.NotifyPropChange(PropertyIds.UnpinnedTabAreaAppearance, propChangeInfo)
			Return
		End If

		If propChangeInfo.Source Is Me._controlPanes Then
			' 4/3/06 BR10682
			' Increment the pane's collection version whenever panes are added to or removed
			' from the manager level control panes collection.
			'
			If Nothing Is propChangeInfo.Trigger Then
				Me.IncrementPanesCollectionVersion()
			End If

			Me.NotifyPropChange(PropertyIds.ControlPanes, propChangeInfo)
		ElseIf propChangeInfo.Source Is Me.appearances Then
			Me.NotifyPropChange(PropertyIds.Appearances, propChangeInfo)
		ElseIf propChangeInfo.Source Is Me._dockAreas Then
			' 3/29/05
			' We also need to notify that the dockareas property changed
			'
			' 4/3/06 BR10682
			' Increment the pane's collection version.
			'
			Me.IncrementPanesCollectionVersion()
			Me.NotifyPropChange(PropertyIds.DockAreas, propChangeInfo)
		ElseIf propChangeInfo.Source Is Me.defaultGroupSettings Then
			' 8/24/05 BR05866
			' So that the DockAreaPane shows its scroll buttons correctly because they
			' are being cached for the sake of the perf. We need to dirty the pane
			' controls that have the default group settings in effect.
			'
			Me.InvalidatePaneControls(True, False, True)

			' 9/11/06 BR15350
			' We need to dirty the tab managers when changing the defaultgroupsettings 
			' that may impact the tabs.
			' 
			Me.DirtyTabManagers(Utilities.GetTabChangeType(PropertyIds.DefaultGroupSettings, propChangeInfo))

			For Each dockArea As DockAreaPane In Me.DockAreas
				dockArea.ResumeLayout()
			Next dockArea

			Me.NotifyPropChange(PropertyIds.DefaultGroupSettings, propChangeInfo)
		ElseIf propChangeInfo.Source Is Me.defaultPaneSettings Then
			' 01/10/06 - BR08216
			' Also dirty the unpinned area's size so it honors the new settings
			'
			Me.InvalidateUnpinnedTabAreas(True, True)

			' 3/21/06
			' 
			Me.InvalidatePaneControls(True, False, True)

			' 9/11/06 BR15350
			' We need to dirty the tab managers when changing the defaultpanesettings 
			' that may impact the tabs.
			' 
			Me.DirtyTabManagers(Utilities.GetTabChangeType(PropertyIds.DefaultPaneSettings, propChangeInfo))

			For Each dockArea As DockAreaPane In Me.DockAreas
				dockArea.ResumeLayout()
			Next dockArea

			Me.NotifyPropChange(PropertyIds.DefaultPaneSettings, propChangeInfo)
		End If

	End Sub

#End Region ' OnSubObjectPropChanged

#Region "Dispose"

	Protected Overrides Sub Dispose(ByVal disposing As Boolean)

		If disposing Then
			' Set first so VerifyFillPane, the group and dock area cleanup and the other
			' IsDisposing checks back out while the host is detached and the collections are torn
			' down below.
			Me._isDisposing = True

			' 01-16-02
			' Setting the host control to null will unhook all components
			' hooked into the manager, but will not dispose of manager-owned
			' collections. This will have to be done afterward.
			Me.HostControl = Nothing

			If Not Me.tooltip Is Nothing Then

				Me.tooltip.Dispose()
				Me.tooltip = Nothing

			End If

			' unhook the unpinned tab area appearance holder
			'
			If Not Me.unpinnedTabAreaAppearanceHolder Is Nothing Then

				' Handlers are detached before each Reset or Dispose, so any change notifications
				' those calls raise do not reach SubObjectPropChangeHandler during teardown.
				RemoveHandler Me.unpinnedTabAreaAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler

				Me.unpinnedTabAreaAppearanceHolder.Reset()
				Me.unpinnedTabAreaAppearanceHolder = Nothing
			End If

			' unhook the split bar appearance holder
			'
			If Not Me.splitterBarAppearanceHolder Is Nothing Then

				RemoveHandler Me.splitterBarAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler

				Me.splitterBarAppearanceHolder.Reset()
				Me.splitterBarAppearanceHolder = Nothing
			End If

			If Not Me.appearances Is Nothing AndAlso Not Me.appearances.Disposed Then

				' remove the appearances collection's ChangeEvent
				' from our object notification sink
				'
				RemoveHandler Me.appearances.SubObjectPropChanged, Me.SubObjectPropChangeHandler

				Me.appearances.Dispose()
				Me.appearances = Nothing

			End If

			If Not Me._dockAreas Is Nothing AndAlso Not Me._dockAreas.Disposed Then

				RemoveHandler Me._dockAreas.SubObjectPropChanged, Me.SubObjectPropChangeHandler

				Me._dockAreas.Dispose()
				Me._dockAreas = Nothing

			End If

			If Not Me._controlPanes Is Nothing AndAlso Not Me._controlPanes.Disposed Then

				RemoveHandler Me._controlPanes.SubObjectPropChanged, Me.SubObjectPropChangeHandler

				Me._controlPanes.Dispose()
				Me._controlPanes = Nothing

			End If

			' remove the defaultGroupSettings ChangeEvent
			' from our object notification sink
			'
			' 2/18/04
			'
			If Not Me.defaultGroupSettings Is Nothing AndAlso Not Me.defaultGroupSettings.Disposed Then

				RemoveHandler Me.defaultGroupSettings.SubObjectPropChanged, Me.SubObjectPropChangeHandler

				Me.defaultGroupSettings.Dispose()
				Me._defaultGroupSettings = Nothing

			End If

			' remove the defaultPaneSettings ChangeEvent
			' from our object notification sink
			'
			If Not Me.defaultPaneSettings Is Nothing AndAlso Not Me.defaultPaneSettings.Disposed Then

				RemoveHandler Me.defaultPaneSettings.SubObjectPropChanged, Me.SubObjectPropChangeHandler

				Me.defaultPaneSettings.Dispose()
				Me._defaultPaneSettings = Nothing

			End If

			' dispose the pane images and close their streams
			' 9/1/05 Added code to dispose streams.
			'
			If Not Me.paneButtonImages Is Nothing Then

				For Each paneImage As Image In Me.paneButtonImages
					If Not paneImage Is Nothing Then
						paneImage.Dispose()
					End If
				Next paneImage

				' Streams are closed only after every image is disposed, because an Image created
				' from a stream needs that stream open for the image's lifetime.
				' paneButtonImageStreams is walked whenever paneButtonImages is set, so the two
				' must be non-Nothing together.
				For Each imageStream As System.IO.Stream In Me.paneButtonImageStreams
					If Not imageStream Is Nothing Then
						imageStream.Close()
					End If
				Next imageStream

				Me.paneButtonImages = Nothing
				Me.paneButtonImageStreams = Nothing
			End If


			If Not Me.contextMenuManager Is Nothing Then

				' 3/31/06 BR11189
				' 
				RemoveHandler Me.contextMenuManager.Popup, AddressOf Me.OnMenuPopup

				Me.contextMenuManager.Dispose()
				Me.contextMenuManager = Nothing
			End If

			' 4/23/05 BR03606
			' Delete any saved manager settings otherwise the cached settings file grows 
			' infinitely large.
			'
			Me.DeleteSavedManagerSettings()
			' 4/24/07 BR22276
			' 
			If Not Me.parentManager Is Nothing Then
				Me.parentManager.Clear()
			End If

		End If


		' Call to base class
		' 
		MyBase.Dispose(disposing)

	End Sub

	Protected Overridable Sub OnBeginInit()
	End Sub

	Protected Overridable Sub OnEndInit()
	End Sub

	Protected Overridable Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
	End Sub

	Protected Overridable Sub OnDeserialization(ByVal sender As Object)
	End Sub

#End Region ' Dispose

#End Region ' Protected Member Overrides

#Region "Private Methods"

	' 5/16/05 NAS 5.2
	' 
	Private Sub SetupMdiChildPane(ByVal pane As DockableControlPane)

		Dim paneWindow As DockableWindow = pane.Container

		' 3/29/06 BR10927
		' If the container has been disposed then we'll want to get a new one.
		'
		If paneWindow Is Nothing OrElse paneWindow.Disposing OrElse paneWindow.IsDisposed Then

			' A missing or disposed container is replaced and linked both ways, pane to window and
			' window to pane.
			paneWindow = Me.CreateDockableWindow(Me.IsInheritedPane(pane), False)

			paneWindow.ControlPane = pane
			pane.Container = paneWindow
		End If

		paneWindow.Enabled = Me.Enabled
		paneWindow.Dock = DockStyle.Fill

		' A window already parented to an MDI child form reuses that form. Otherwise a new form is
		' created under the host; when the host is not a Form, MdiParent is set to Nothing.
		Dim newForm As MdiChildFormBase = TryCast(Me.GetParent(paneWindow), MdiChildFormBase)

		If newForm Is Nothing Then

			' note: the form will take ownership of the pane
			'
			newForm = Me.CreateMdiChildForm(pane)
			newForm.MdiParent = TryCast(Me.HostControl, Form)

		End If

		' reparent the window
		ReparentControl(pane.Container, newForm)

		' reparent the form's control
		ReparentControl(pane.Control, pane.Container)

		' 4/22/07 BR21076
		' Initialize the pinned state before determining whether the
		' mdi child form is visible.
		' 
		pane.InitializePinnedState(True)

		' The window and the form share one visibility, computed after the pinned state is
		' initialized.
		Dim mdiChildVisible As Boolean = Me.IsMdiChildVisible(newForm)

		paneWindow.Visible = mdiChildVisible
		newForm.Visible = mdiChildVisible

	End Sub

#End Region ' Private Methods

End Class

#End Region ' UltraDockManager Class

End Namespace
