#Region "Imports statements"

Imports System

Imports System.Collections.Generic

Imports System.Diagnostics
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.Windows.Forms.Design

Imports Infragistics.Win
Imports Infragistics.Shared
Imports Infragistics.Win.EmbeddableElements
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinToolbars.Design
Imports Infragistics.Win.Layout
Imports Infragistics.Win.UIElementBorderStyle

#End Region

Namespace Infragistics.Win.UltraWinToolbars

	Partial Public Class UltraToolbarsManager
		Inherits Infragistics.Win.UltraComponentControlManagerBase

#Region "Member variables"

		' variables to keep track of the toolbar being dragged
		Private _toolbarWithCapture As UltraToolbar

		' keep track of a floating toolbar being dragged

		' variables to keep track of a tearaway being dragged

		' variable to hold reference to the customize dialog if it is active
		Private activeCustomizeDialog As IToolbarCustomizer

		' member vars to store tool being dragged
		Private draggedTool As ToolBase
		Private currentToolDragPointInfo As ToolDragPointInfo

		' member vars to store tool being resized

		' member var to hold the target position while drag move is taking place

		' Flag to indicate the tearaway dropdown is being returned to the dropdown.
		' A focus change must not occur while it is shown again.
		'

		' Prevents a nested call of OnDragToolBegin.
		'

		' Tells whether OnDragToolbarMove is nested.
#End Region ' Member variables

#Region "Toolbar Dragging"

#Region "OnDragTearawayMove"
		''' <summary>
		''' This is called from ToolBase when the user is dragging a 
		''' tearaway drop-down around. It serves as a sort of focal
		''' point for all of the functionality of moving the tearaway 
		''' around.
		''' </summary>
		''' 
		Friend Sub OnDragTearawayMove()

			Dim newPos As Point     ' Where do we want to position this tearaway?
			Dim screenDragPoint As Point

			newPos = New Point()

			' Make sure that we actually have a tearaway being dragged
			'
			If Nothing Is tearawayBeingDragged Then
				Return
			End If

			' Where is the mouse at?
			'
			screenDragPoint = Control.MousePosition

			' If the mouse hasn't moved, then there's nothing for us to do.
			'
			If screenDragPoint = tearawayCapturePoint Then
				Return
			End If


			If tearawayDragIsPending Then

				' If we are still in the "pending" state, has the mouse moved enough to 
				' cause us to shift out of the "pending" state?
				'
				If False = tearawayDragThreshholdRect.Contains(screenDragPoint) Then
					' We are no longer pending.
					tearawayDragIsPending = False

					Me.HideToolTip()

					' Get a reference to the toolbar that we're going to be unleashing.
					'
					Dim tearawayToolbar As UltraToolbar = tearawayBeingDragged.TearawayToolbar

					' Tearaways can be hidden so we need to check if 
					' it is visible as well as check if the docked
					' position is floating.
					'
					If tearawayToolbar.VisibleResolved = False OrElse tearawayToolbar.DockedPosition <> DockedPosition.Floating Then
						' The toolbar is made floating first because the DirectCast below expects
						' it to have a floating window.
						tearawayToolbar.SetDockedPosition(DockedPosition.Floating)
					End If

					' Position the floating window relative to the mouse
					newPos = screenDragPoint

					' The window's top-left corner is the mouse position minus the grab offset, so
					' the grabbed point stays under the cursor. For example, a mouse at (500,300)
					' with an offset of (20,10) places the window at (480,290).
					newPos.Offset(-tearawayDragOffset.X, -tearawayDragOffset.Y)

					DirectCast(Me.GetFloatingWindow(tearawayToolbar), Control).Location = newPos

					' Before we start moving this toolbar, make sure it's visible.
					'
					If Not tearawayToolbar.VisibleResolved Then
						' This runs after the location is set, so the window appears at its new
						' position.
						tearawayToolbar.Visible = True
					End If

					' Hide the drop-down that the tearaway was torn from.
					'
					tearawayBeingDragged.MenuAgent.HideDropDown()

					' Parent the toolbar back into its dock area.
					'
					Dim area As UltraToolbarsDockArea = GetToolbarDockArea(tearawayToolbar)
					If area IsNot Nothing Then
						area.ReparentContainedControls(tearawayToolbar, True)
					End If
				End If

				' The tear-out only detaches the window. It follows the mouse from the next move
				' on.
				Return

			End If

			' Only tearaways owned by a menu or a toolbar can be dropped back into their
			' drop-down.
			If tearawayBeingDragged.OwnerIsMenuInternal OrElse tearawayBeingDragged.OwnerIsToolbarInternal Then

				' If we are *not* in the pending state, then have we moved the mouse
				' back inside the "rubber band", which will indicate that the user wants
				' to drag our tearaway back to where it used to live?
				'
				If tearawayDragThreshholdRect.Contains(screenDragPoint) Then
					Dim myToolbar As UltraToolbar = tearawayBeingDragged.TearawayToolbar

					' We don't want a focus change to occur or else it will close
					' the dropdown.
					'
					Me.isUnhidingTearawayDropdown = True
					' The flag is cleared in Finally, so an exception cannot leave focus changes
					' suppressed.
					Try
						Me.ActivateForm()

						' Make the tearaway toolbar invisible again.
						'
						myToolbar.Visible = False

						' Show the drop-down again.
						'
						tearawayBeingDragged.MenuAgent.UnHideDropDown()

					Finally
						Me.isUnhidingTearawayDropdown = False
					End Try

					' Our tearaway is pending again - it is back at its home.
					'
					tearawayDragIsPending = True

					Return
				End If

			End If

			' Move our current tearaway to where it ought to be!
			'
			newPos = screenDragPoint

			newPos.Offset(-tearawayDragOffset.X, -tearawayDragOffset.Y)

			DirectCast(Me.GetFloatingWindow(tearawayBeingDragged.TearawayToolbar), Control).Location = newPos

		End Sub

#End Region ' OnDragTearawayMove

#Region "OnDragTearawayEnd"
		''' <summary>
		''' This gets called from TearawayToolBase when the user releases the
		''' mouse button after dragging a tearaway around.
		''' </summary>
		''' 
		Friend Sub OnDragTearawayEnd()

			' Reset the cursor, we're done dragging around the tearaway now!
			'
			Cursor.Current = Cursors.Default

			' Make sure that we resume auto close (if it was previously suspended)
			'
			DropDownManager.ResumeAutoCloseUp()


			' This method reads tearawayBeingDragged without a check, so it must only be called
			' while a tearaway is being dragged. The event is raised before that field is cleared
			' below.
			Me.FireEvent( ToolbarEventIds.ToolbarModified, _
				New ToolbarModifiedEventArgs( Me.tearawayBeingDragged.TearawayToolbar, ToolbarChangeType.EndDrag ) )

			' If the drop-down is still hidden, the tearaway stayed out: all popups close and no
			' toolbar keeps capture. Otherwise the drop-down was restored, so capture returns to
			' the toolbar saved in holdToolbarWithCapture.
			If tearawayBeingDragged.MenuAgent.IsDropDownHidden Then
				Me.PopupManager.CloseAllPopups()
				Me.toolbarWithCapture = Nothing
			Else
				Me.toolbarWithCapture = Me.holdToolbarWithCapture

				If Not tearawayBeingDragged.MenuAgent.PopupControl Is Nothing Then
					' The popup is invalidated only once its handle exists.
					If tearawayBeingDragged.MenuAgent.PopupControl.IsHandleCreated Then
						tearawayBeingDragged.MenuAgent.PopupControl.Invalidate()
					End If
				End If
			End If

			' Tearaways of toolbars
			'
			If Me.tearawayBeingDragged.OwnerIsToolbarInternal Then
				Me.tearawayBeingDragged.OwningToolbarInternal.SaveDockedPosition()
			End If

			' Clear our tearaway pointer, so that we aren't confused when the next tearaway
			' comes a-knocking.
			'
			tearawayBeingDragged = Nothing

			If Me.Customizing AndAlso Not Nothing Is CustomizeDialog Then
				CustomizeDialog.DragItemEnd(DragItemType.TearawayToolbar)
			End If

		End Sub

#End Region ' OnDragTearawayEnd

#Region "OnDragToolBegin"
		''' <summary>
		''' Implementation of the process of beginning a drag operation on a UI
		'''   element that represents a tool instance.
		''' </summary>
		''' <param name="tool">The tool that the drag-drop is occurring on.</param>
		Friend Sub OnDragToolBegin(ByVal tool As ToolBase)
			' Test is there a dialog that houses the manager's tool collection
			If Not Me.activeCustomizeDialog Is Nothing Then
				' A nested call returns at once. The guard and all of the setup run only while a
				' customize dialog is active.
				If Me.inOnDragToolBegin Then
					Return
				End If

				Try
					Me.inOnDragToolBegin = True

					' Capture is set even when no tool is passed. Exit Sub and Return inside this
					' Try still run the Finally block.
					Me.SetCustomizeDialogCapture(True)

					' if no tool passed in, then exit
					If tool Is Nothing Then
						Exit Sub
					End If

					' A repeated begin for the same pending tool is ignored, so the original
					' capture point is kept.
					If Me.toolDragIsPending AndAlso tool Is Me.draggedTool Then Return

					If Not Me.draggedTool Is Nothing Then
						' An unfinished earlier drag is completed first, including its events,
						' before its state is replaced.
						Me.OnDragToolEnd()
					End If

					' Initialize the settings
					Me.draggedTool = tool
					Me.toolCapturePoint = Control.MousePosition
					toolDragIsPending = True
					Me.UpdateToolDragPointInfo(Control.MousePosition)

				Finally
					Me.inOnDragToolBegin = False
				End Try
			End If
		End Sub
#End Region ' OnDragToolBegin

#Region "OnDragToolMove"
		''' <summary>
		''' Implementation of the process of performing a drag on a UI element that
		'''   represents a tool instance; this method is called on each mouse move operation after the
		'''   drag/drop has been started.
		''' </summary>
		Friend Sub OnDragToolMove()
			' if not currently dragging a tool, then exit
			If Me.draggedTool Is Nothing Then
				Exit Sub
			End If

			' find out the current screen position
			Dim screenDragPoint As Point = Control.MousePosition

			' If the mouse hasn't moved, then just return
			If screenDragPoint = Me.toolCapturePoint Then
				Exit Sub
			End If

			' If the mouse moves over a new tool, refresh the drag point object which
			' will set the drag cursor.
			Me.UpdateToolDragPointInfo(screenDragPoint)

			' toggle drag mode start threshold has been reached
			If toolDragIsPending Then
				Const standardYOffset As Int32 = 2
				' The threshold is a 4x4 square around the capture point. Rectangle.Contains
				' excludes the right and bottom edges, so for a capture point of (100,100) the
				' drag starts at x 97 or 102, or at y 97 or 102.
				Dim threshholdRect As New Rectangle(Me.toolCapturePoint.X - standardYOffset, Me.toolCapturePoint.Y - standardYOffset, standardYOffset * 2, standardYOffset * 2)
				' if we havent moved outside of the threshhold, then just exit
				If threshholdRect.Contains(screenDragPoint) Then
					Return
				End If

				' Pending is cleared before DragItemStart is sent. That way, if the drag is
				' cancelled below, OnDragToolEnd sees that the drag had started and sends the
				' matching DragItemEnd.
				toolDragIsPending = False

				SetToolDragCursor(screenDragPoint)

				Dim popup As PopupToolBase = Me.draggedTool.PopupTool

				' Close any open popups when starting a drag.
				'
				If Not popup Is Nothing AndAlso popup.IsOpen Then
					popup.CloseDropDown(False)
				End If

				Try
					If Me.Customizing AndAlso Not Nothing Is Me.CustomizeDialog Then
						Me.CustomizeDialog.DragItemStart(DragItemType.Tool)
					End If

					' fire the event BeforeToolDragBegin
					Dim e As New CancelableToolEventArgs(Me.draggedTool)
					Me.FireEvent(ToolbarEventIds.BeforeToolDragBegin, e)

					' if Cancel is set to True, then cancel the drag operation
					If e.Cancel Then
						' With DragCancelled set, OnDragToolEnd skips the move, copy and remove
						' logic, and no AfterToolDragEnd event fires.
						Me.ToolDragPointInfo.DragCancelled = True
						Me.OnDragToolEnd()
						' exit
						Exit Sub
					End If
				Catch
					' Just in case an exception is thrown, set the flag.
					'
					Me.ToolDragPointInfo.DragCancelled = True
					' An exception from the dialog or from a BeforeToolDragBegin handler is not
					' rethrown. The drag ends as if it had been cancelled.
					Me.OnDragToolEnd()
				End Try

				' The move that leaves the threshold only starts the drag. Menus are opened or
				' closed on later moves.
				Return
			End If

			' The position of tools within the menus may change during the drag operation.
			' To allow for that make sure that the menu underneath is open when we are 
			' performing drag-drop operations within the menu.
			'
			If Not Me.draggedTool Is Nothing _
			   AndAlso Me.draggedTool.IsVisibleOnMenus Then

				' If only evaluates the chosen branch, so Tool is not read when nothing is under
				' the drag point.
				Dim menuTool As PopupMenuTool = If(Me.ToolDragPointInfo.VToolUnderDragPoint Is Nothing, _
							Nothing, _
							TryCast(Me.ToolDragPointInfo.VToolUnderDragPoint.Tool, PopupMenuTool))

				Dim taskpaneToolbar As UltraTaskPaneToolbar = Nothing

				If Not Me.ToolDragPointInfo.VToolUnderDragPoint Is Nothing AndAlso _
					Me.ToolDragPointInfo.VToolUnderDragPoint.OwnerIsToolbar Then

					taskpaneToolbar = Me.ToolDragPointInfo.VToolUnderDragPoint.OwningToolbar.OwningTaskPaneToolbar

				End If

				If Not menuTool Is Nothing AndAlso _
					Me.draggedTool.IsVisibleOnMenu(menuTool) AndAlso _
					Not menuTool.IsOpen Then

					' Other submenus are closed first, so only the menu being dragged over is
					' open. A main menu bar or task pane header closes every toolbar submenu,
					' while any other toolbar closes only its own.
					If menuTool.OwnerIsToolbarInternal Then

						If menuTool.OwningToolbarInternal.ToolbarType = ToolbarType.MainMenuBar OrElse menuTool.OwningToolbarInternal.ToolbarType = ToolbarType.TaskPaneHeader Then

							' Close any other menu bar popups.
							'
							Me.CloseAllOpenToolbarSubmenus()

						Else
							menuTool.OwningToolbarInternal.CloseOpenSubmenuTools(Nothing)

						End If
					ElseIf menuTool.OwnerIsMenuInternal Then
						menuTool.OwningMenuInternal.MenuAgent.CloseOpenSubmenuTools(Nothing, False)
					End If

					Dim popupElement As IPopupElement = TryCast(menuTool.UIElement, IPopupElement)

					' Customization must be allowed on the owning toolbar.
					If menuTool.OwnerIsToolbarInternal AndAlso Not menuTool.OwningToolbarInternal Is Nothing AndAlso menuTool.OwningToolbarInternal.SettingsResolved.AllowCustomizeResolved Then
						If Not popupElement Is Nothing AndAlso menuTool.OwnerIsToolbarInternal Then
							' popups are cancelled when the mouse leaves the popupmenutool UIElement, in this
							' case we want to keep the popup open if the mouse is contained within its popup
							' area.
							'
							Dim popupRect As System.Drawing.Rectangle = menuTool.UIElement.Control.RectangleToScreen(menuTool.UIElement.Rect)

							' Shrink the rect so that you can only open using drag over the middle line
							If menuTool.IsVertical Then
								' The hot area shrinks by min(5, one third) on each side. A
								' 22-pixel tool keeps its middle 12 pixels, and a 12-pixel tool
								' keeps its middle 4.
								popupRect.Inflate(0, -System.Math.Min(5, popupRect.Height \ 3))
							Else
								popupRect.Inflate(-System.Math.Min(5, popupRect.Width \ 3), 0)
							End If

							' Check to see if the tooldragpoint is over the popup rect and show it if it is
							If popupRect.Contains(screenDragPoint) OrElse Not taskpaneToolbar Is Nothing Then
								' Over a task pane toolbar, the drop-down opens wherever the
								' pointer is on the tool.
								popupElement.ShowDropdown(False)
							End If
						End If
					ElseIf menuTool.OwnerIsMenuInternal Then
						popupElement.ShowDropdown(False)
					End If
				End If

				' If we are not over a popupMenuTool then close the menu if it is open
				If menuTool Is Nothing AndAlso Me.ToolDragPointInfo.VToolUnderDragPoint IsNot Nothing Then

					If Me.ToolDragPointInfo.VToolUnderDragPoint.OwnerIsToolbar Then
						If Me.ToolDragPointInfo.VToolUnderDragPoint.OwningToolbar.ToolbarType = ToolbarType.MainMenuBar Then

							' Close any other menu bar popups.
							'
							Me.CloseAllOpenToolbarSubmenus()


						Else
							Me.ToolDragPointInfo.VToolUnderDragPoint.OwningToolbar.CloseOpenSubmenuTools(Nothing)

						End If
					ElseIf Me.ToolDragPointInfo.VToolUnderDragPoint.OwnerIsMenu Then
						Me.ToolDragPointInfo.VToolUnderDragPoint.OwningMenu.MenuAgent.CloseOpenSubmenuTools(Nothing, False)
					End If

				End If

			End If

			SetToolDragCursor(screenDragPoint)
		End Sub
#End Region ' OnDragToolMove

#Region "OnDragToolEnd"
		''' <summary>
		''' Implementation of the process of completing a drag operation on a 
		'''   UI object that represents a tool instance.
		''' </summary>
		Friend Sub OnDragToolEnd()

			' Reset the mouse cursor.
			Cursor.Current = Cursors.Default

			Dim atLeastOneChangeMade As Boolean = False
			Dim action As ToolDragAction = ToolDragAction.Copy
			Dim tool As ToolBase = Nothing

			If Not Me.ToolDragPointInfo.IsOverToolBeingDragged AndAlso Not Me.ToolDragPointInfo.DragCancelled Then

				' Find out if we should move or copy
				Dim isMoving As Boolean
				' Without Ctrl the tool is moved; with Ctrl it is copied.
				isMoving = Not (Keys.Control = (System.Windows.Forms.Control.ModifierKeys And Keys.Control))

				' When moving the first tool of a group, clear its first in group flag
				' and pass the flag on to the next tool of the collection. This has to
				' happen before the tool is copied or moved below.
				'
				Dim toolCollection As ToolsCollectionBase = Nothing
				' A root tool has no parent collection, so toolCollection stays Nothing and that
				' tool can never be removed by the drop.
				If Not Me.draggedTool.IsRootTool Then
					toolCollection = Me.draggedTool.ParentCollection
				End If

				If (MyBase.DesignMode AndAlso Not Me.draggedTool.InstanceProps Is Nothing _
					AndAlso Me.draggedTool.InstanceProps.IsFirstInGroup _
					AndAlso isMoving <> False) OrElse _
					(Not MyBase.DesignMode AndAlso Me.draggedTool.IsFirstInGroupResolved _
					AndAlso isMoving <> False) Then

					' In design mode the persisted InstanceProps change; at run time the
					' customized setting changes instead.
					If MyBase.DesignMode Then
						Me.draggedTool.InstanceProps.IsFirstInGroup = False
					Else
						Me.draggedTool.CustomizedIsFirstInGroup = DefaultableBoolean.False
					End If

					' Get the index of the tool being dragged
					Dim index As Integer
					index = toolCollection.IndexOf(Me.draggedTool)

					' if the tool being dragged is the last in the collection,
					' there is no next tool to mark
					If index + 1 < toolCollection.Count Then
						If MyBase.DesignMode Then
							toolCollection(index + 1).InstanceProps.IsFirstInGroup = True
						Else
							toolCollection(index + 1).CustomizedIsFirstInGroup = DefaultableBoolean.True
						End If
					End If
				End If

				' Have we identified a tool collection to use ?
				If Me.ToolDragPointInfo.VToolContainingInsertionPoint IsNot Nothing _
					AndAlso Not Me.ToolDragPointInfo.IsOverNoDropZone _
					Then

					Dim insertAfter As Boolean = Me.ToolDragPointInfo.DrawInsertionPointAtFarEnd

					' Now find the tool collection we are dropping the tool into
					'
					Dim toColl As ToolsCollectionBase = Me.ToolDragPointInfo.VToolContainingInsertionPoint.ParentCollection

					' The drop index is the position of the tool at the insertion point. It
					' becomes Count, meaning append, when that item is a placeholder or not a
					' tool. Dropping at the far end adds one, so the far end of the tool at index
					' 2 gives index 3.
					Dim toIndex As Integer = If(Me.ToolDragPointInfo.VToolContainingInsertionPoint.IsTool AndAlso Not TypeOf Me.ToolDragPointInfo.VToolContainingInsertionPoint.Tool Is NewToolPlaceHolderTool, toColl.IndexOf(Me.ToolDragPointInfo.VToolContainingInsertionPoint.Tool), toColl.Count)
					If insertAfter Then toIndex = toIndex + 1

					' A popup menu tool cannot be dropped into its own tools collection.
					'
					If (Not TypeOf Me.ToolBeingDragged Is PopupMenuTool OrElse DirectCast(Me.ToolBeingDragged, PopupMenuTool).Tools IsNot toColl) AndAlso toColl IsNot Nothing Then

						' are we dragging from ourselves to ourselves
						If toolCollection Is toColl Then

							' Move the tool within the collection so it keeps its place
							' relative to the insertion point.
							'
							Dim currentIndex As Integer = toolCollection.IndexOf(Me.draggedTool)
							' Within one collection, taking the tool out shifts every later tool
							' down by one. A move forward therefore lands one slot earlier. For
							' example, a tool at index 1 dropped before the tool at index 4 ends
							' at index 3, while a tool at index 5 dropped before index 2 stays at
							' 2.
							Dim toIndex_Modified As Integer = If(currentIndex < toIndex, toIndex - 1, toIndex)

							' If the tool does not allow multiple instances then don't allow copy.
							'
							If Not Me.draggedTool.AllowMultipleInstancesResolved Then isMoving = True

							If isMoving Then
								toolCollection.ChangeIndexOf(Me.draggedTool, toIndex_Modified)
							Else
								' A copy leaves the original in place, so it is inserted at the
								' unadjusted index.
								toColl.InternalInsertAt(Me.draggedTool, toIndex, False)
								toIndex_Modified = toIndex
							End If
							atLeastOneChangeMade = True

							action = If(isMoving AndAlso True, ToolDragAction.Move, ToolDragAction.Copy)
							tool = If(isMoving AndAlso True, Me.draggedTool, toColl(toIndex))

							' If the tool is being dragged into the beginning of a group,
							' set the first in group to true for it.
							'
							If Me.ToolDragPointInfo.VToolContainingInsertionPoint.IsTool AndAlso Not Me.ToolDragPointInfo.DrawInsertionPointAtFarEnd AndAlso Me.ToolDragPointInfo.VToolContainingInsertionPoint.Tool.IsFirstInGroupResolved Then

								If MyBase.DesignMode Then
									toColl(toIndex_Modified).InstanceProps.IsFirstInGroup = True
									Me.ToolDragPointInfo.VToolContainingInsertionPoint.Tool.InstanceProps.IsFirstInGroup = False
								Else
									toColl(toIndex_Modified).CustomizedIsFirstInGroup = DefaultableBoolean.True
									Me.ToolDragPointInfo.VToolContainingInsertionPoint.Tool.CustomizedIsFirstInGroup = DefaultableBoolean.False
								End If
							End If

							' Refresh all the drop downs after a tool has been copied/moved so the
							' changes are visible immediately.
							'
							Me.RefreshToolCollectionDropDownContents(toolCollection)

							' Update the tool being customized.
							If isMoving Then
								Me.ToolBeingCustomized = toColl(toIndex_Modified)
							Else
								Me.ToolBeingCustomized = toColl(toIndex)
							End If

						Else
							' Copy the tool into the other collection.
							'
							Dim success As Boolean = True
							Try
								' The returned index replaces the requested one for the lookups
								' below. If the insert fails, a message is shown and nothing else
								' changes, so no event fires.
								toIndex = toColl.InternalInsertAt(Me.draggedTool, toIndex, False)
							Catch ex As Exception
								success = False
								MessageBox.Show(ex.Message, SR.GetString("DragToolErrorTitle"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
							End Try

							If success Then
								atLeastOneChangeMade = True

								action = If(isMoving AndAlso True, ToolDragAction.Move, ToolDragAction.Copy)
								tool = toColl(toIndex)

								' If the tool is being dragged into the beginning of a group,
								' set the first in group to true for it.
								'
								If Me.ToolDragPointInfo.VToolContainingInsertionPoint.IsTool AndAlso Not Me.ToolDragPointInfo.DrawInsertionPointAtFarEnd AndAlso Me.ToolDragPointInfo.VToolContainingInsertionPoint.Tool.IsFirstInGroupResolved Then

									If MyBase.DesignMode Then
										toColl(toIndex).InstanceProps.IsFirstInGroup = True
										Me.ToolDragPointInfo.VToolContainingInsertionPoint.Tool.InstanceProps.IsFirstInGroup = False
									Else
										toColl(toIndex).CustomizedIsFirstInGroup = DefaultableBoolean.True
										Me.ToolDragPointInfo.VToolContainingInsertionPoint.Tool.CustomizedIsFirstInGroup = DefaultableBoolean.False
									End If
								End If

								' Refresh all the drop downs after a tool has been copied/moved so the
								' changes are visible immediately.
								'
								Me.RefreshToolCollectionDropDownContents(toColl)

								' Update the tool being customized.
								Me.ToolBeingCustomized = toColl(toIndex)

								' When moving, remove the tool from the collection it came from.
								If isMoving AndAlso Not toolCollection Is Nothing AndAlso Me.draggedTool.AllowMultipleInstancesResolved Then
									' The source copy is removed only after the insert succeeded,
									' so a failed insert leaves the tool where it was.
									toolCollection.RemoveHelper(Me.draggedTool, False, True)

									Me.RefreshToolCollectionDropDownContents(toolCollection)
								End If

							End If

						End If
					End If

				ElseIf Not Me.toolDragIsPending Then

					' If there wasnt an insertion point then remove the tool from its parent collection
					'
					If isMoving AndAlso toolCollection IsNot Nothing Then

						atLeastOneChangeMade = True
						action = ToolDragAction.Remove
						tool = Me.draggedTool

						toolCollection.RemoveHelper(Me.draggedTool, False, True)

						' Refresh all the drop downs after a tool has been removed so the
						' changes are visible immediately.
						'
						Me.RefreshToolCollectionDropDownContents(toolCollection)

					End If
				End If

			End If

			' Reset the member variables before the AfterToolDragEnd event gets fired
			' since a handler can cause another drag to take place.
			'
			Me.draggedTool = Nothing
			Me.currentToolDragPointInfo = Nothing

			' Remember if the drag had left the pending state.
			'
			Dim wasDragging As Boolean = Not Me.toolDragIsPending

			' reset the toolDragIsPending
			Me.toolDragIsPending = False

			' Capture is released before DragItemEnd and AfterToolDragEnd, whose handlers may
			' start a new drag.
			Me.SetCustomizeDialogCapture(False)

			' Notify the customize dialog that the drag is done.
			If wasDragging AndAlso Me.Customizing AndAlso Not Nothing Is Me.CustomizeDialog Then
				' DragItemEnd is sent only if the drag left the pending state, which matches the
				' DragItemStart sent in OnDragToolMove.
				Me.CustomizeDialog.DragItemEnd(DragItemType.Tool)
			End If

			' if we have made a change
			If atLeastOneChangeMade Then
				' fire the AfterToolDragEnd event
				Dim e As New AfterToolDragEventArgs(tool, action)
				' The event fires only when a change was made. A cancelled drag, a failed insert
				' or a drop onto the tool itself fires nothing.
				Me.FireEvent(ToolbarEventIds.AfterToolDragEnd, e)
			End If

			Me.DirtyChildElements()

		End Sub
#End Region ' OnDragToolEnd

#Region "OnDragToolbarBegin"
		''' <summary>
		''' Implementation of the process of beginning a drag operation when in toolbar-customize mode.
		''' </summary>
		''' <param name="toolbar">The toolbar for which the drag-drop operation is being performed</param>
		''' <param name="toolbarDragOffset">The X/Y coordinates of the current screen position</param>
		Friend Sub OnDragToolbarBegin(ByVal toolbar As UltraToolbar, ByVal toolbarDragOffset As Point)
			' if the toolbars manager is disabled, then don't allow the drag operation
			If Not Me.Enabled AndAlso Not MyBase.DesignMode Then
				Exit Sub
			End If

			' make sure that if the specified toolbar is not null, then that it can be dragged.
			If Not toolbar Is Nothing AndAlso Not toolbar.CanBeDragged Then
				Exit Sub
			End If

			' clear the snapshots of the rects locations for the toolbars in the dock areas
			If Not Me.dockAreas Is Nothing Then
				Dim i As Int32
				For i = 0 To Me.dockAreas.Length - 1
					If Not Me.dockAreas(i) Is Nothing Then
						Me.dockAreas(i).ClearLocationSnaphot()
					End If
				Next i
			End If

			' Start fresh
			'
			Me.toolbarWithCapture = Nothing

			If Not Me.IsFormActive Then
				Me.ActivateForm()
			End If

			' Make sure any open dropdown gets closed when toolbar drag begins.
			Me.InternalSetActiveTool(Nothing, True, True)

			' Initialize variables
			'
			Me.toolbarDragOffset = toolbarDragOffset

			Me._toolbarBeingDragged = toolbar

			' Init the capture point
			'
			toolbarCapturePoint = Control.MousePosition
			' Starting the last drag point at the capture point makes a move event at the press
			' position do nothing.
			Me.toolbarLastDragPoint = Me.toolbarCapturePoint

			' Make a copy of the original capture point (this will never change)
			'
			Me.originalCapturePoint = Me.toolbarCapturePoint

			' Initially the toolbar may be dragged in all directions.
			'
			Me.toolbarDragTypeFourWay = True


			' if the selected toolbar is docked, then the drag starts out pending.
			If toolbar.DockedPosition <> DockedPosition.Floating Then
				Me.toolbarDragTypePending = True
			Else
				Me.toolbarDragTypePending = False
			End If

			' initially this will be false
			Me.toolbarDragStartDragEventFired = False


			' If this is a floating toolbar, get its parent floating window
			'
			Me._floatingWindowBeingDragged = Me.GetFloatingWindow(toolbar)


			' set the dialog capture
			If Me.Customizing AndAlso Not Me.activeCustomizeDialog Is Nothing Then
				Me.SetCustomizeDialogCapture(True)
			End If

			' Make a call to the floating toolbar window so that it can initialize the opacity of the window while the drag
			' operation is taking place
			'
			If Not Me.floatingWindowBeingDragged Is Nothing Then
				Me.floatingWindowBeingDragged.OnFloatingToolbarFadeTimer()
			End If

			' set the cursor.
			Cursor.Current = Cursors.SizeAll

			' While the toolbar is in drag mode, re-parent it into the dock area.
			'
			Dim dockArea As UltraToolbarsDockArea = Me.GetToolbarDockArea(toolbar)
			If dockArea IsNot Nothing Then
				dockArea.ReparentContainedControls(toolbar, True)
			End If

			' save off the target position
			'
			If toolbar.DockedPosition <> DockedPosition.Floating Then
				Me.holdToolbarTargetPositionInDockRow = toolbar.TargetPositionInDockedRow
			Else
				' The value -1 marks a drag that started floating, and OnDragToolbarEnd then
				' restores no row position.
				Me.holdToolbarTargetPositionInDockRow = -1
			End If

			' if we are not pending, then notify the start of the drag
			'
			If Not Me.toolbarDragTypePending Then

				' Notify that the start of the drag operation
				'
				Me.NotifyToolbarDragStart()

			End If
		End Sub
#End Region ' OnDragToolbarBegin

#Region "OnDragToolbarMove"

		Friend Sub OnDragToolbarMove()
			' The outer value of the flag is saved and put back in the Finally block, so a nested
			' call leaves the flag set for its caller instead of clearing it. BeginGraphicsCaching
			' is paired with EndGraphicsCaching in that same Finally block, so an exception in the
			' helper never leaves caching on.
			Dim isInOnDragToolbarMove As Boolean = Me.isInOnDragToolbarMove

			Me.isInOnDragToolbarMove = True

			Try
				DrawUtility.BeginGraphicsCaching()

				Me.OnDragToolbarMoveHelper()
			Finally
				Me.isInOnDragToolbarMove = isInOnDragToolbarMove

				DrawUtility.EndGraphicsCaching()
			End Try
		End Sub

		''' <summary>
		''' Calls to this method are compiled only when the DEBUG symbol is defined.
		''' </summary>
		<Conditional("DEBUG")> _
		Private Sub VerifyDockedRows()
			Dim dockArea As UltraToolbarsDockArea

			If Me.dockAreas Is Nothing Then
				Return
			End If

			Dim visibleCount As Integer
			Dim rowCount As Integer

			For Each dockArea In Me.dockAreas
				If dockArea IsNot Nothing Then

					visibleCount = 0
					For Each toolbar As UltraToolbar In Me.Toolbars
						If toolbar.VisibleResolved AndAlso _
						   toolbar.DockedPosition = dockArea.DockedPosition Then
							visibleCount = visibleCount + 1
						End If
					Next toolbar

					rowCount = 0
					For Each row As DockRow In dockArea.DockRows
						rowCount = rowCount + row.Toolbars.Count
					Next row
				End If
			Next dockArea
		End Sub

		''' <summary>
		''' Calls to this method are compiled only when the DEBUG symbol is defined.
		''' </summary>
		<Conditional("DEBUG")> _
		Private Sub OutputDockedRowState(ByVal message As String)
			Dim dockArea As UltraToolbarsDockArea

			If Me.dockAreas Is Nothing Then
				Return
			End If

			Dim visibleCount As Integer
			Dim rowCount As Integer
			Dim row As DockRow
			Dim toolbar As UltraToolbar
			Dim positions() As Integer
			Dim i As Integer

			For Each dockArea In Me.dockAreas
				visibleCount = 0
				For Each toolbar In Me.Toolbars
					If toolbar.DockedPosition = dockArea.DockedPosition Then
						visibleCount = visibleCount + 1
					End If
				Next toolbar

				For rowCount = 0 To dockArea.DockRows.Count - 1
					row = TryCast(dockArea.DockRows(rowCount), DockRow)

					For Each toolbar In row.Toolbars
					Next toolbar

					positions = row.GetToolbarLogicalPositions()

					For i = 0 To positions.Length - 1 - 1
					Next i
				Next rowCount
			Next dockArea
		End Sub

		''' <summary>
		''' Implementation of the process of performing a drag on a UI element that
		'''   represents a toolbar; this method is called on each mouse move operation after the
		'''   drag/drop has been started.
		''' </summary>
		Private Sub OnDragToolbarMoveHelper()
			' if currently dragging a toolbar, then
			If Not Me.toolbarBeingDragged Is Nothing Then
				' find out the current screen position
				Dim screenDragPoint As Point = Control.MousePosition

				' find out if we are tearing the toolbar away
				Dim isTearaway As Boolean

				If Keys.Control = (System.Windows.Forms.Control.ModifierKeys And Keys.Control) Then
					' Holding Ctrl inverts the mode. A docked toolbar dragged with Ctrl tears
					' away, and a floating toolbar counts as a tearaway unless Ctrl is held.
					isTearaway = Not Me.toolbarBeingDragged.DockedPosition = DockedPosition.Floating
				Else
					isTearaway = Me.toolbarBeingDragged.DockedPosition = DockedPosition.Floating
				End If

				' If the mouse hasn't moved, then just return
				If Not isTearaway Then
					' For a tearaway, the unchanged-position checks are skipped, so every call
					' repositions the toolbar.
					If screenDragPoint = Me.toolbarCapturePoint Then
						Exit Sub
					End If
					If screenDragPoint = Me.toolbarLastDragPoint Then
						Exit Sub
					End If
				End If

				' cache the mouse position
				Me.toolbarLastDragPoint = screenDragPoint


				' if the drag type is pending
				If Me.toolbarDragTypePending Then
					Dim dragThresholdSize As Size = SystemInformation.DoubleClickSize
					' The pending zone is eight double-click sizes wide, centred on the original
					' press. For a 4x4 double-click size that is a 32x32 square, about 16 pixels
					' each way, before a docked toolbar starts moving.
					Dim dragThresholdRect As New Rectangle(Me.originalCapturePoint.X - dragThresholdSize.Width * 4, Me.originalCapturePoint.Y - dragThresholdSize.Height * 4, dragThresholdSize.Width * 8, dragThresholdSize.Height * 8)
					' only once we have moved outside of the threshhold
					If Not dragThresholdRect.Contains(screenDragPoint) Then

						' the drag is no longer pending
						Me.toolbarDragTypePending = False

						' Notify the start of the toolbar drag operation
						Me.NotifyToolbarDragStart()

						Dim isRowBumped As Boolean = False

						Dim currentDockArea As UltraToolbarsDockArea = TryCast(Me.toolbarBeingDragged.UIElement.Control, UltraToolbarsDockArea)
						Dim row As DockRow

						If Not currentDockArea Is Nothing AndAlso Me.toolbarBeingDragged.DockedRow < currentDockArea.DockRows.Count Then

							row = TryCast(currentDockArea.DockRows(Me.toolbarBeingDragged.DockedRow), DockRow)

							If row.Toolbars.Count > 1 Then
								Dim i As Int32
								For i = 0 To row.Toolbars.Count - 1
									Dim toolbar As UltraToolbar = TryCast(row.Toolbars(i), UltraToolbar)

									If Not toolbar Is Nothing AndAlso toolbar.ToolsHaveBeenBumped Then
										isRowBumped = True
										Exit For
									End If
								Next i
							End If
						End If

						' if the row is bumped, then determine if the drag operation
						' should be restricted to the direction of the row
						'
						If isRowBumped Then

							' if the toolbar being moved is vertical
							'
							If Me.toolbarBeingDragged.IsVertical Then

								' In a row whose tools have been bumped, a drag that stays within
								' one double-click width plus one pixel across the row is locked
								' to moving along the row. For example, with a width of 4, a
								' sideways drift of up to 5 pixels keeps the lock.
								If Math.Abs(Me.originalCapturePoint.X - screenDragPoint.X) <= dragThresholdSize.Width + 1 Then
									Cursor.Current = Cursors.SizeNS
									Me.toolbarDragTypeFourWay = False
								End If
							Else
								If Math.Abs(Me.originalCapturePoint.Y - screenDragPoint.Y) <= dragThresholdSize.Height + 1 Then
									Cursor.Current = Cursors.SizeWE
									Me.toolbarDragTypeFourWay = False
								End If
							End If
						End If
					End If
				End If

				If Not Me.toolbarDragStartDragEventFired Then
					Dim dragThresholdSize As New Size(1, 1)
					' The StartDrag notification fires once, on the first move off the press
					' point. The 2x2 rect holds only the press point and the pixel one to the left
					' and up, so moving 1 pixel right or down fires it, and so does moving 2
					' pixels left or up.
					Dim dragThresholdRect As New Rectangle(Me.originalCapturePoint.X - dragThresholdSize.Width, Me.originalCapturePoint.Y - dragThresholdSize.Height, dragThresholdSize.Width * 2, dragThresholdSize.Height * 2)
					' once we have moved outside of the threshhold, fire the start drag notification
					If Not dragThresholdRect.Contains(screenDragPoint) Then
						Me.FireEvent(ToolbarEventIds.ToolbarModified, New ToolbarModifiedEventArgs(Me.toolbarBeingDragged, ToolbarChangeType.StartDrag))
						Me.toolbarDragStartDragEventFired = True
					End If
				End If

				Dim dockArea As UltraToolbarsDockArea
				' With Ctrl held, no dock area is used, so the toolbar can only float.
				If (Keys.Control = (System.Windows.Forms.Control.ModifierKeys And Keys.Control)) Then
					dockArea = Nothing
				Else
					If Me.toolbarDragTypeFourWay Then
						dockArea = Me.DockAreaFromDragPoint(screenDragPoint)
					Else
						' A drag locked to its row stays in the toolbar's current dock area.
						dockArea = Me.GetToolbarDockArea(Me.toolbarBeingDragged)
					End If
				End If
				Dim newRow As Integer = 0
				Dim newCol As Integer = 0
				Dim acceptable As Boolean = False
				Dim insertAtDead As Boolean = False

				If Not dockArea Is Nothing Then
					' if the dock area is the same kind as the current toolbar's position
					If dockArea.DockedPosition = Me.toolbarBeingDragged.DockedPosition Then
						acceptable = True
					Else
						' otherwise, the drag is no longer pending
						If Me.toolbarDragTypePending Then
							Me.NotifyToolbarDragStart()
							Me.toolbarDragTypePending = False
						End If

						' if the action is a tearaway, then set flag to false, otherwise, determine
						' if the selected toolbar can dock to the possible dockarea
						If Keys.Control = (System.Windows.Forms.Control.ModifierKeys And Keys.Control) Then
							acceptable = False
						Else
							Select Case dockArea.DockedPosition
								Case DockedPosition.Left
									acceptable = Me.toolbarBeingDragged.SettingsResolved.AllowDockLeftResolved
								Case DockedPosition.Top
									acceptable = Me.toolbarBeingDragged.SettingsResolved.AllowDockTopResolved
								Case DockedPosition.Right
									acceptable = Me.toolbarBeingDragged.SettingsResolved.AllowDockRightResolved
								Case DockedPosition.Bottom
									acceptable = Me.toolbarBeingDragged.SettingsResolved.AllowDockBottomResolved
								Case Else
							End Select
						End If
					End If

				End If

				Dim newPos As DockedPosition

				' we need to get the original docked position of the toolbar, since 
				' it will be changed if the user is dragging it to a different location
				Dim currentValue As DockedPosition = Me.toolbarBeingDragged.DockedPosition

				Dim isRelative As Boolean = False

				If Not dockArea Is Nothing AndAlso acceptable Then

					' Adjust the drag point to account for the offset of where the toolbar was clicked
					Dim dragPoint As Point = dockArea.PointToClient(screenDragPoint)
					Dim screenPoint As Point = screenDragPoint
					' Subtracting the grab offset turns the mouse point into the toolbar's own
					' origin. For example, a mouse at client (200,40) with an offset of (15,5)
					' gives (185,35).
					dragPoint.Offset(-Me.toolbarDragOffset.X, -Me.toolbarDragOffset.Y)
					screenPoint.Offset(-Me.toolbarDragOffset.X, -Me.toolbarDragOffset.Y)

					' Get the new row index
					'
					If Me.toolbarDragTypeFourWay Then
						newRow = dockArea.DockRowIndexFromDragPoint(screenDragPoint, Me.toolbarBeingDragged, Me.toolbarBeingDragged.DockedRow, isRelative)
						' A row index of -1, or a relative row, always puts the toolbar in column
						' 0.
						If newRow = -1 OrElse isRelative Then
							newCol = 0
						Else
							newCol = dockArea.DockColumnIndexFromDragPoint(Me.toolbarBeingDragged, screenPoint, newRow, Me.toolbarBeingDragged.DockedRow, Me.toolbarBeingDragged.DockedColumn)
						End If

						' if we moved, then...
						If (newRow <> Me.toolbarBeingDragged.DockedRow OrElse newCol <> Me.toolbarBeingDragged.DockedColumn OrElse isRelative) Then
							' if we're pending, we should make the drag visible
							If Me.toolbarDragTypePending Then
								Me.NotifyToolbarDragStart()
								Me.toolbarDragTypePending = False
							End If

							' reset the pending row location for the toolbars within the
							' selected toolbar's row, since we are moving onto another
							' row
							dockArea.ClearLocationSnaphot()
						End If
					Else
						' If we are not performing a four way drag, we should preserve the
						' order of the toolbars relative to the original order.
						newRow = Me.toolbarBeingDragged.DockedRow
						newCol = Me.toolbarBeingDragged.DockedColumn
					End If

					newPos = dockArea.DockedPosition

					' Finally, we can set the toolbar position within the current docking
					' area
					If Me.toolbarBeingDragged.IsVertical Then
						' The target position runs along the row's axis: Y for a vertical toolbar
						' and X for a horizontal one.
						Me.toolbarBeingDragged.TargetPositionInDockedRow = dragPoint.Y
					Else
						Me.toolbarBeingDragged.TargetPositionInDockedRow = dragPoint.X
					End If
				Else
					' check if the toolbar is floating
					'
					If Me.toolbarBeingDragged.DockedPosition <> DockedPosition.Floating Then
						' if we havent started the drag operation notification, then make
						' sure that we make the drag visible.
						'
						If Me.toolbarDragTypePending Then
							Me.NotifyToolbarDragStart()
							Me.toolbarDragTypePending = False
						End If

						' if it is not allowed to float (from a docked state), then exit
						'
						If Not Me.toolbarBeingDragged.SettingsResolved.AllowFloatingResolved Then
							' Leaving here skips the reposition, the capture transfer and the
							' Docked or Undocked event for this move.
							Exit Sub
						End If
					End If

					' Set the new dock position to floating
					'
					newPos = DockedPosition.Floating
				End If

				' clear the pending flag if the toolbar is docked
				If Not Me.toolbarBeingDragged Is Nothing AndAlso Me.toolbarBeingDragged.DockedPosition <> DockedPosition.Floating AndAlso Me.toolbarBeingDragged.InitialDockPending Then
					Me.toolbarBeingDragged.InitialDockPending = False
				End If

				' at this point we should have the desired row, column, and position of the
				' dragged toolbar.
				'
				If Not insertAtDead Then
					' reposition the toolbar to the new location
					'
					Dim oldRow As Integer = Me.toolbarBeingDragged.DockedRow
					Dim oldCol As Integer = Me.toolbarBeingDragged.DockedColumn
					Me.RepositionToolbar(Me.toolbarBeingDragged, newPos, newRow, newCol, isRelative)

					' allow the dock area to perform a layout operation
					If dockArea IsNot Nothing Then
						dockArea.Update()
					End If


					If Me.toolbarBeingDragged.DockedPosition <> currentValue _
						OrElse Me.toolbarBeingDragged.DockedRow <> oldRow _
						OrElse Me.toolbarBeingDragged.DockedColumn <> oldCol Then

						' Let the design environment know that the layout changed.
						'
						If Me.IsDesignMode Then
							NotifyDesignEnvironmentOfChange()
						End If

					End If

				End If

				If Me.toolbarBeingDragged IsNot Nothing AndAlso Me.toolbarBeingDragged.DockedPosition = DockedPosition.Floating AndAlso Me.floatingWindowBeingDragged IsNot Nothing Then
					Me.floatingWindowBeingDragged.OnFloatingToolbarFadeTimer()

					' reset the capture point so that there is no difference between the current
					' capture point, and the last cursor position
					Dim x As Point = CType(Me.floatingWindowBeingDragged, Control).Location
					' The floating window moves by the mouse movement since the last capture
					' point, and the capture point then advances by the same amount. For example,
					' with the capture point at (100,100) and the mouse at (110,95), the window
					' moves 10 right and 5 up, and the capture point becomes (110,95).
					x.Offset(screenDragPoint.X - Me.toolbarCapturePoint.X, screenDragPoint.Y - Me.toolbarCapturePoint.Y)
					Me.toolbarCapturePoint.Offset(screenDragPoint.X - Me.toolbarCapturePoint.X, screenDragPoint.Y - Me.toolbarCapturePoint.Y)

					' set the location of the floating window so that it begins to follow
					' the mouse cursor
					CType(Me.floatingWindowBeingDragged, Control).Location = x
				End If

				' Make sure our toolbar was not nulled.
				'
				If Not Me.toolbarBeingDragged Is Nothing Then
					' Reassign the mouse capture to the dock area.
					If Not dockArea Is Nothing Then
						' Capture goes to the dock area under the drag, so later mouse moves are
						' routed to it.
						Me.TransferToolbarDragMouseCapture(dockArea)
					End If

					' The docked position was captured before repositioning. A change to Floating
					' raises Undocked, and any other change raises Docked.
					If currentValue <> Me.toolbarBeingDragged.DockedPosition Then
						Dim e As ToolbarModifiedEventArgs
						If Me.toolbarBeingDragged.DockedPosition = DockedPosition.Floating Then
							e = New ToolbarModifiedEventArgs(Me.toolbarBeingDragged, ToolbarChangeType.Undocked)
						Else
							e = New ToolbarModifiedEventArgs(Me.toolbarBeingDragged, ToolbarChangeType.Docked)
						End If

						Me.FireEvent(ToolbarEventIds.ToolbarModified, e)

					End If
				End If
			End If
		End Sub
#End Region ' OnDragToolbarMove

#Region "OnDragToolbarEnd"
		''' <summary>
		''' Implementation of the process of completing a drag operation while
		'''   in toolbar customization mode.
		''' </summary>
		Friend Sub OnDragToolbarEnd()

			' Clear the SNAPSHOT of the toolbar rect locations for the toolbars in the dock areas
			'
			If Not Me.dockAreas Is Nothing Then
				Dim i As Int32
				For i = 0 To Me.dockAreas.Length - 1
					If Not Me.dockAreas(i) Is Nothing Then
						Me.dockAreas(i).ClearLocationSnaphot()
					End If
				Next i
			End If

			' if there is a toolbar being dragged
			If Not Me.toolbarBeingDragged Is Nothing Then
				Dim floatingWindow As FloatingToolbarWindowBase = Me.floatingWindowBeingDragged

				' if we are dragging floating toolbar window, then we need to
				' unhook it and notify it...
				If Not Me.floatingWindowBeingDragged Is Nothing Then

					If Me.toolbarBeingDragged.DockedPosition <> DockedPosition.Floating Then
						' The toolbar started floating but ended docked. It is removed from the
						' floating window's dock area, and the window is closed and disposed.
						' Because floatingWindow is cleared, no fade update or floating location
						' is applied below.
						Me.floatingWindowBeingDragged.DockArea.RemoveToolbar(Me.toolbarBeingDragged)

						' Close and dispose the floating window.
						'
						Me.floatingWindowBeingDragged.Close()
						CType(Me.floatingWindowBeingDragged, Component).Dispose()
						floatingWindow = Nothing
					End If
					Me._floatingWindowBeingDragged = Nothing
				End If

				' A pending drag never left its threshold and changed no layout, so the EndDrag
				' event, the save and NotifyToolbarDragEnd are all skipped.
				If Me.toolbarDragTypePending Then
					' if drag type is pending, then we can just null it out
					Me._toolbarBeingDragged = Nothing

					If Not floatingWindow Is Nothing Then
						floatingWindow.OnFloatingToolbarFadeTimer()
					End If

					Exit Sub
				End If

				Dim toolbar As UltraToolbar = Me.toolbarBeingDragged

				' restore the target position so that the properties can be saved
				'
				If toolbar.DockedPosition = DockedPosition.Floating AndAlso Me.holdToolbarTargetPositionInDockRow > -1 Then
					' The value -1 marks a drag that started floating. A toolbar that started
					' docked and ended floating gets its pre-drag row position back, so its saved
					' docked layout keeps that position.
					toolbar.TargetPositionInDockedRow = Me.holdToolbarTargetPositionInDockRow
				End If

				Me._toolbarBeingDragged = Nothing

				' Move the toolbar into the dock area now that the drag is complete.
				'
				Dim dockArea As UltraToolbarsDockArea = Me.GetToolbarDockArea(toolbar)
				If dockArea IsNot Nothing Then
					dockArea.ReparentContainedControls(toolbar, True)
				End If

				' notify that the drag operation has ended to fire the ToolbarModified event
				'
				If Me.toolbarDragStartDragEventFired Then
					Me.FireEvent(ToolbarEventIds.ToolbarModified, New ToolbarModifiedEventArgs(toolbar, ToolbarChangeType.EndDrag))
				End If

				toolbar.SaveDockedPosition()

				If Not floatingWindow Is Nothing Then
					' make sure that the floating window gets updated
					' with the proper alpha blending.
					'
					floatingWindow.OnFloatingToolbarFadeTimer()
					' to maintain the toolbar's floating position
					toolbar.InternalSetFloatingLocation(CType(floatingWindow, Control).Location)
				End If

				' Notify that the toolbar drag has completed
				Me.NotifyToolbarDragEnd()
			End If
		End Sub
#End Region ' OnDragToolbarEnd

#End Region ' Toolbar Dragging

#Region "OnDrawToolResizeRect"
		' Draws the resize frame of the tool being resized within the given control.
		'
		Friend Sub OnDrawToolResizeRect(ByVal targetControl As Control, ByRef drawParams As UIElementDrawParams)
			Dim newOwnerRect As Rectangle
			Dim tool As ToolBase = Me.toolBeingResized

			' Rectangle.Empty means no resize frame is in progress, so nothing is drawn.
			If tool Is Nothing OrElse Me.toolResizeLastRect = Rectangle.Empty Then
				Return
			End If

			If targetControl Is Nothing OrElse targetControl.IsDisposed OrElse targetControl.Disposing Then
				Return
			End If

			newOwnerRect = targetControl.RectangleToScreen(targetControl.DisplayRectangle)
			' The frame is drawn only if it lies entirely inside the control's display area,
			' compared in screen coordinates.
			If Not newOwnerRect.Contains(Me.toolResizeLastRect) Then
				Return
			End If

			newOwnerRect = targetControl.RectangleToClient(Me.toolResizeLastRect)

			' NormalizeRect
			newOwnerRect.Offset(1, 1)
			newOwnerRect.Width = newOwnerRect.Width - 2
			newOwnerRect.Height = newOwnerRect.Height - 2

			DrawToolSelectionRect(newOwnerRect, drawParams) ' pass in the new ownerRect 
		End Sub

#End Region ' OnDrawToolResizeRect


	End Class

End Namespace
