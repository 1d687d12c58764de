' Makes UltraDayView the selection manager for time slots, visible days, appointments and
' holidays, and the owner of its in-place appointment editor and silent text box. For mouse
' selection, SetPivotItem records an anchor per item kind, SelectItem and SelectRange change the
' selection from that anchor, and ItemNearestPoint turns a drag point into the item the selection
' should reach. An appointment drag runs OnDragStart, then OnDragMove, then OnDragEnd, and the
' three share _appointmentDragData. An edit session starts with EnterEditModeOnActivity.
' OnEditorBeforeEnterEditMode then sets activityEnteringEditMode and hooks the editor events, and
' Editor_OnBeforeEnterEditMode moves that activity into editModeActivity. On exit,
' Editor_OnBeforeExitEditMode commits the subject and any auto-created appointment, and
' Editor_OnAfterExitEditMode unhooks the events and clears the state.
#Region "Imports"

Imports System.ComponentModel
Imports System.Text
Imports Infragistics.Shared.Serialization
Imports Infragistics.Shared
Imports System.Security.Permissions
Imports System.Runtime.InteropServices
Imports Infragistics.Win.UltraWinSchedule.Shared
Imports Infragistics.Win.UltraWinSchedule.DayView
Imports System.Runtime.Remoting.Messaging
Imports Infragistics.Shared.Serialization.Design.DefaultValueSerialization

#End Region

Namespace Infragistics.Win.UltraWinSchedule
#Region "UltraDayView Class ..."
	Partial Public Class UltraDayView
		Inherits UltraScheduleControlBase
		Implements Infragistics.Shared.IUltraLicensedComponent, ISelectionManager, ISilentTextBoxOwner, IEmbeddableEditorOwner

#Region "ISelectionManager Implementation"

		''' <summary>
		''' Maps a drag point to the item the selection should extend to, based on the exact runtime
		''' type of the last item. Because the check uses GetType equality, a subclass of
		''' SelectableTimeSlot or VisibleDay falls through to Nothing, as do Nothing and every other
		''' item type.
		''' </summary>
		Function ItemNearestPoint(ByVal point As Point, ByVal lastItem As Infragistics.Shared.ISelectableItem) As Infragistics.Shared.ISelectableItem Implements ISelectionManager.ItemNearestPoint
			If lastItem Is Nothing Then
				Return Nothing
			End If


			'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
			' increase time slot selection possibilities before reaching
			' the appointment resizing state
			'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
			If lastItem.GetType() Is GetType(SelectableTimeSlot) Then
				Dim lastTimeSlotSelected As SelectableTimeSlot = TryCast(lastItem, SelectableTimeSlot)

				If lastTimeSlotSelected Is Nothing Then
					Return Nothing
				End If

				Dim ui As Infragistics.Win.UltraWinSchedule.DayView.TimeSlotUIElement = Me.TimeSlotNearestPoint(point, True)

				' With no slot element near the point, the selection keeps the last slot the drag
				' reached. If the drag has not reached any slot yet, it falls back to the pivot,
				' so the selection never collapses to Nothing mid-drag.
				If ui Is Nothing Then
					' water mark selecting timeslots during drag 
					If Me.lastTimeSlotSelectedViaDrag IsNot Nothing Then
						Return Me.lastTimeSlotSelectedViaDrag
					End If
					Return Me.timeSlotPivot
				End If

				Dim newTimeSlot As SelectableTimeSlot = DirectCast(ui.SelectableItem, SelectableTimeSlot)
				' The new slot takes the Type of the previous one, so a drag that began as
				' AppointmentResizing keeps resizing, and SelectItem/SelectRange route it to
				' ResizeAppointment instead of changing the slot selection.
				newTimeSlot.Type = lastTimeSlotSelected.Type

				' for watermark
				Me.lastTimeSlotSelectedViaDrag = newTimeSlot

				Return newTimeSlot

				'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
				' increase visible day selection possibilities before reaching the appointment
				' resizing state
				'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
			ElseIf lastItem.GetType() Is GetType(VisibleDay) Then
				Dim lastVisibleDayItem As VisibleDay = TryCast(lastItem, VisibleDay)

				If lastVisibleDayItem Is Nothing Then
					Return Nothing
				End If


				Dim dayArea As Infragistics.Win.UltraWinSchedule.DayView.DayAreaUIElement = Me.DayAreaNearestPoint(point)

				' With grouping, a point left or right of the day area yields no item, so the day
				' selection stops growing. Without grouping, the selection clamps to the first or
				' last visible day.
				If Me.GroupingStyle <> DayViewGroupingStyle.None Then
					If point.X < dayArea.Rect.Left OrElse point.X > dayArea.Rect.Right Then
						Return Nothing
					End If
				Else
					If point.X < dayArea.Rect.Left Then
						Return Me.VisibleDays.FirstVisibleDay
					End If

					If point.X > dayArea.Rect.Right Then
						Return Me.VisibleDays.LastVisibleDay
					End If
				End If
				Dim index As Integer
				' Finds the day element whose horizontal span contains X. With grouping, only days
				' of ActiveOwner count, which keeps a day selection inside one owner's column.
				For index = 0 To dayArea.ChildElements.Count - 1
					Dim dayUIElement As Infragistics.Win.UltraWinSchedule.DayView.DayUIElement = TryCast(dayArea.ChildElements(index), Infragistics.Win.UltraWinSchedule.DayView.DayUIElement)
					If dayUIElement IsNot Nothing AndAlso dayUIElement.IsXCoordinateInElement(point.X) Then
						If Me.GroupingStyle = DayViewGroupingStyle.None OrElse dayUIElement.Owner Is Me.ActiveOwner Then
							Return Me.VisibleDays(dayUIElement.Date)
						End If
					End If
				Next index
				' No element matched, for example when X falls in a gap between day elements.
				' Grouping then gives Nothing, while the ungrouped view picks the last visible
				' day.
				If Me.GroupingStyle <> DayViewGroupingStyle.None Then
					Return Nothing
				End If
				Return Me.VisibleDays.LastVisibleDay
			End If

			Return Nothing
		End Function

		''' <summary>
		''' Starts an appointment drag only for an Appointment item and only if at least one
		''' selected appointment is unlocked. Returning False refuses the drag. On success it builds
		''' the drag data from the time range under the mouse and the owner of the nearest day, and
		''' returns True.
		''' </summary>
		Protected Overridable Function OnDragStart(ByVal item As Infragistics.Shared.ISelectableItem, ByVal mousePosition As Point) As Boolean
			If TypeOf item Is Appointment Then
				' Only start dragging when at least one selected appointment is not locked
				'
				Dim unlockedAppointmentSelected As Boolean = False
				For Each selectedAppointment As Appointment In Me.CalendarInfo.SelectedAppointments
					If Not selectedAppointment.LockedResolved Then
						unlockedAppointmentSelected = True
						Exit For
					End If
				Next

				If Not unlockedAppointmentSelected Then
					Return False
				End If

				' The Control key state is read once, at drag start. It switches the drag data
				' into its Control-key mode and shows the plus cursor instead of the plain drag
				' cursor.
				If (Control.ModifierKeys And Keys.Control) = Keys.Control Then
					Me.ProcessAppointmentDragControlKey(True)
					Cursor.Current = Me.DragPlusCursor
				Else
					Cursor.Current = Me.DragCursor
				End If

				Dim dayAtPoint As VisibleDay = Me.GetVisibleDayFromPoint(mousePosition)
				Dim timeSlotAtPoint As TimeSlot = Me.GetTimeSlotFromPoint(mousePosition)
				Dim nearestTimeSlotElement As Infragistics.Win.UltraWinSchedule.DayView.TimeSlotUIElement = Me.TimeSlotNearestPoint(mousePosition, False)

				Dim dragStartDateTime As System.DateTime
				Dim dragEndDateTime As System.DateTime
				' Picks the initial drag range. Over a time slot, or over no day at all, the
				' nearest slot element's start and end are used. Over a day but not a slot, it
				' uses the logical day's extent when logical days differ from calendar days;
				' otherwise it uses midnight to the latest time of that date.
				If timeSlotAtPoint IsNot Nothing OrElse dayAtPoint Is Nothing Then
					dragStartDateTime = nearestTimeSlotElement.StartDateTime
					dragEndDateTime = nearestTimeSlotElement.EndDateTime
				ElseIf Me.CalendarInfo.IsLogicalDayDifferent Then
					Me.CalendarInfo.GetLogicalDayExtent(dayAtPoint.Date, dragStartDateTime, dragEndDateTime, True)
				Else
					dragStartDateTime = dayAtPoint.Date
					dragEndDateTime = UltraCalendarInfo.ForceLatestTimeOfDay(dayAtPoint.Date)
				End If

				' The drag owner comes from the DayUIElement ancestor of the nearest slot element.
				' It stays Nothing when there is no slot element or no such ancestor.
				Dim dragOwner As Owner = Nothing
				Dim dayElement As Infragistics.Win.UltraWinSchedule.DayView.DayUIElement
				If nearestTimeSlotElement IsNot Nothing Then
					dayElement = TryCast(nearestTimeSlotElement.GetAncestor(GetType(Infragistics.Win.UltraWinSchedule.DayView.DayUIElement)), Infragistics.Win.UltraWinSchedule.DayView.DayUIElement)
					If dayElement IsNot Nothing Then
						dragOwner = dayElement.Owner
					End If
				End If

				' A non-Nothing _appointmentDragData is how OnDragMove and OnDragEnd know a drag
				' is in progress. The last slot and the date under the mouse seed later move
				' calculations.
				Me._appointmentDragData = New AppointmentDragData(Me, TryCast(item, Appointment), dragStartDateTime, dragEndDateTime, dragOwner)
				Me._appointmentDragData.LastTimeSlot = nearestTimeSlotElement
				If dayAtPoint IsNot Nothing Then
					Me._appointmentDragData.LastAllDayEventAreaDragDate = dayAtPoint.Date
				End If
				Return True
			End If

			Return False
		End Function

		''' <summary>
		''' Explicit interface member that forwards to the overridable OnDragStart, so derived
		''' controls can change drag start behaviour.
		''' </summary>
		Private Function ISelectionManager_OnDragStart(ByVal item As Infragistics.Shared.ISelectableItem, ByVal mousePosition As Point) As Boolean Implements ISelectionManager.OnDragStart
			Return Me.OnDragStart(item, mousePosition)
		End Function
		''' <summary>
		''' Moves the dragged appointments only while drag data exists. appointmentsWereDragged is
		''' set on every such move, not just the first.
		''' </summary>
		Sub OnDragMove(ByRef msginfo As MouseMessageInfo) Implements ISelectionManager.OnDragMove
			If debugging Then
				Debug.WriteLine("UltraDayView.OnDragMove " + msginfo.X.ToString() + "x" + msginfo.Y.ToString() + ": " + _appointmentDragData.ToString() + _
								 Infragistics.Win.Utilities.GetMouseButtonStateDescription(msginfo.MsgWParam))
			End If

			If Not Me._appointmentDragData Is Nothing Then
				Me.DragAppointments(msginfo)
				appointmentsWereDragged = True
			End If
		End Sub
		''' <summary>
		''' Does nothing unless a drag is active. A cancelled drag restores the pre-drag positions.
		''' Otherwise, under grouping, ActiveOwner follows the primary appointment's owner. Drag
		''' data is cleared before AppointmentsDragComplete fires, so handlers see no drag in
		''' progress.
		''' </summary>
		Sub OnDragEnd(ByVal cancelled As Boolean) Implements ISelectionManager.OnDragEnd
			If Not _appointmentDragData Is Nothing Then
				If cancelled Then
					RestoreAppointmentsToPreDragPositions()
				Else
					' A non-default GroupingStyle can cause the appointment to be resolved to a day owned by
					' a different calendar...so update active calendar reference if necessary to avoid
					' discrepancy of calendar owner of selected day
					'
					If Me.GroupingStyle <> DayViewGroupingStyle.None AndAlso _
						Not Me._appointmentDragData.PrimaryAppointment Is Nothing AndAlso _
						Not Me._appointmentDragData.PrimaryAppointment.Owner Is Me._activeOwner Then
						Me.ActiveOwner = Me._appointmentDragData.PrimaryAppointment.Owner
					End If


				End If

				Me._appointmentDragData = Nothing

				Cursor.Current = Cursors.Default

				FireEvent(DayViewEventIds.AppointmentsDragComplete, New AppointmentsDragCompleteEventArgs(cancelled))
			End If
		End Sub
		''' <summary>
		''' Returns True without changing anything when the item may not join the current selection,
		''' and also for unknown item types. Each handled kind returns False after clearing other
		''' selections and updating its own.
		''' </summary>
		Function SelectItem(ByVal item As Infragistics.Shared.ISelectableItem, ByVal clearExistingSelection As Boolean) As Boolean Implements ISelectionManager.SelectItem
			Dim preventSelection As Boolean = Not (CType(Me, ISelectionManager)).IsItemSelectableWithCurrentSelection(item)

			If (preventSelection) Then Return True

			If TypeOf item Is SelectableTimeSlot Then
				Me.ClearSelections(True, False, True, True, True)
				Dim selectedTimeSlot As SelectableTimeSlot = TryCast(item, SelectableTimeSlot)
				If selectedTimeSlot.Type = SelectableTimeSlotType.TimeSlot Then
					Me.selectingTimeSlots = True
					' The candidate range is tied to the slot's day. If it has the same start and
					' end as the current range, the method returns before any event, so hovering
					' over one slot repeatedly fires nothing.
					Dim possibleSelection As SelectedTimeSlotRange = New SelectedTimeSlotRange(Me, selectedTimeSlot.StartDateTime, selectedTimeSlot.EndDateTime)
					possibleSelection.SetSelectionDate(selectedTimeSlot.VisibleDay.Date)

					If possibleSelection.StartDateTime = Me.SelectedTimeSlotRange.StartDateTime AndAlso _
						possibleSelection.EndDateTime = Me.SelectedTimeSlotRange.EndDateTime Then
						Return False
					End If

					If Me._groupingStyle <> DayViewGroupingStyle.None Then
						If Not selectedTimeSlot.Owner Is Me.ActiveOwner Then
							' we must preserve the selection of multiple time slots when the
							' GroupingStyle is None...otherwise, block the selection
							'
							Return True
						End If
					End If

					' Listeners can cancel through the Before event. Only an accepted change
					' replaces the range, repaints the day area and fires the After event.
					Dim beforeArgs As BeforeTimeSlotSelectionChangedEventArgs = New BeforeTimeSlotSelectionChangedEventArgs(Me._selectedTimeSlotRange, possibleSelection)
					FireEvent(DayViewEventIds.BeforeTimeSlotSelectionChanged, beforeArgs)

					If Not beforeArgs.Cancel Then
						' The user didn't cancel the selection
						Me._selectedTimeSlotRange = possibleSelection
						Me.InvalidateDayArea(True)

						' Fire the AfterTimeSlotSelectionChanged event.
						'
						FireEvent(DayViewEventIds.AfterTimeSlotSelectionChanged, New System.EventArgs)
					End If
				ElseIf selectedTimeSlot.Type = SelectableTimeSlotType.AppointmentResizing Then
					' A slot of type AppointmentResizing never changes the slot selection; it
					' resizes the appointment to that slot instead.
					ResizeAppointment(selectedTimeSlot)
				End If
				Return False
			ElseIf TypeOf item Is VisibleDay Then
				' A single-day select replaces the day selection and sets both the first and last
				' markers to this day, so a later range starts from it.
				Me.ClearSelections(True, True, False, True, True, False)
				Dim itemDay As VisibleDay = TryCast(item, VisibleDay)
				If Not itemDay Is Nothing Then
					Me.SelectedVisibleDays.Clear()
					Me.SelectedVisibleDays.Add(itemDay)
					firstVisibleDaySelected = itemDay
					lastVisibleDaySelected = itemDay
					Me.InvalidateAllDayEventArea(True)
				End If
				Return False
			ElseIf TypeOf item Is Appointment Then
				' Clicking the pivot appointment again while it is still selected keeps the whole
				' selection and only records that the click was received. Otherwise
				' clearExistingSelection decides one of the clears, and the appointment is added
				' and repainted only if it was absent.
				If item Is appointmentPivot AndAlso item.IsSelected Then
					selectAppointmentReceived = True
				Else
					Me.ClearSelections(False, True, True, clearExistingSelection, True)

					Dim appointment As Appointment = TryCast(item, Appointment)
					If Not appointment Is Nothing Then
						If Not (Me.CalendarInfo.SelectedAppointments.Exists(appointment)) Then
							Me.CalendarInfo.SelectedAppointments.Add(appointment)
							Me.InvalidateDayArea(True)
						End If
						selectAppointmentReceived = True
					End If
				End If

				Return False
			ElseIf TypeOf item Is Holiday Then
				' Dont fire selection changing event if
				' anything is picked in the DayArea
				'
				' Code will fire only if another interactive area
				' is selectecd by the user
				'
				If item Is holidayPivot AndAlso item.IsSelected Then

				Else

					' Follows the appointment pattern, but clearExistingSelection goes to the
					' fifth argument and no received flag is set. The already-selected pivot
					' holiday case changes nothing.
					Me.ClearSelections(False, True, True, True, clearExistingSelection)

					Dim holiday As Holiday = TryCast(item, Holiday)
					If Not holiday Is Nothing Then
						If Not (Me.CalendarInfo.SelectedHolidays.Exists(holiday)) Then
							Me.CalendarInfo.SelectedHolidays.Add(holiday)
							Me.InvalidateDayArea(True)
						End If
					End If


				End If

				Return False
			End If

			Return True
		End Function
		''' <summary>
		''' Deselects by kind. A time slot fires the Before event with Nothing as the new range and,
		''' if accepted, clears the range. A VisibleDay clears every selected day, not just that
		''' one. Appointments and holidays are removed only when present. Other types return True.
		''' </summary>
		Function UnselectItem(ByVal item As Infragistics.Shared.ISelectableItem, ByVal clearExistingSelection As Boolean) As Boolean Implements ISelectionManager.UnselectItem
			If TypeOf item Is SelectableTimeSlot Then
				Me.selectingTimeSlots = True

				Dim beforeArgs As BeforeTimeSlotSelectionChangedEventArgs = New BeforeTimeSlotSelectionChangedEventArgs(Me._selectedTimeSlotRange, Nothing)
				FireEvent(DayViewEventIds.BeforeTimeSlotSelectionChanged, beforeArgs)

				If Not beforeArgs.Cancel Then
					' The user didn't cancel the selection
					Me._selectedTimeSlotRange = Nothing
					Me.InvalidateDayArea(True)
					FireEvent(DayViewEventIds.AfterTimeSlotSelectionChanged, New System.EventArgs)
				End If
				Return False
			ElseIf TypeOf item Is VisibleDay Then
				Me.SelectedVisibleDays.Clear()
				Me.InvalidateAllDayEventArea(True)

				Return False
			ElseIf TypeOf item Is Appointment Then
				Me.ClearSelections(True, True, True, clearExistingSelection, True)

				Dim appointment As Appointment = TryCast(item, Appointment)
				If Not appointment Is Nothing Then
					If Me.CalendarInfo.SelectedAppointments.Exists(appointment) Then
						Me.CalendarInfo.SelectedAppointments.Remove(appointment)
						Me.InvalidateDayArea(True)
					End If
				End If

				Return False
			ElseIf TypeOf item Is Holiday Then
				Me.ClearSelections(True, True, True, True, clearExistingSelection)

				Dim holiday As Holiday = TryCast(item, Holiday)
				If Not holiday Is Nothing Then
					If Me.CalendarInfo.SelectedHolidays.Exists(holiday) Then
						Me.CalendarInfo.SelectedHolidays.Remove(holiday)
						Me.InvalidateDayArea(True)
					End If
				End If

				Return False
			End If

			Return True
		End Function
		''' <summary>
		''' Stores the range anchor, one field per item kind. On a range select an existing anchor
		''' is kept, so repeated extensions grow from the first anchor. On a plain select the anchor
		''' is replaced. Example: with anchor 9:00, a range select on 11:00 leaves 9:00 as anchor.
		''' </summary>
		Sub SetPivotItem(ByVal item As Infragistics.Shared.ISelectableItem, ByVal IsRangeSelect As Boolean) Implements ISelectionManager.SetPivotItem
			If TypeOf item Is SelectableTimeSlot Then
				Dim selectableTimeSlot As SelectableTimeSlot = TryCast(item, SelectableTimeSlot)
				' Only a plain TimeSlot marks slot selection in progress, but a resizing slot
				' still becomes the pivot.
				If selectableTimeSlot.Type = SelectableTimeSlotType.TimeSlot Then
					Me.selectingTimeSlots = True
				End If

				If IsRangeSelect Then
					If Not timeSlotPivot Is Nothing Then
						Return
					End If
				End If

				timeSlotPivot = selectableTimeSlot
				If debugging Then
					Debug.WriteLine("UltraDayView.SetPivot=" + timeSlotPivot.ToString())
				End If
			ElseIf TypeOf item Is VisibleDay Then
				If IsRangeSelect Then
					If Not visibleDayPivot Is Nothing Then
						Return
					End If
				End If

				visibleDayPivot = TryCast(item, VisibleDay)
			ElseIf TypeOf item Is Appointment Then
				If IsRangeSelect Then
					If Not appointmentPivot Is Nothing Then
						Return
					End If
				End If

				appointmentPivot = TryCast(item, Appointment)
			ElseIf TypeOf item Is Holiday Then
				If IsRangeSelect Then
					If Not holidayPivot Is Nothing Then
						Return
					End If
				End If

				holidayPivot = TryCast(item, Holiday)
			End If
		End Sub
		''' <summary>
		''' Required by the interface; the day view keeps no initial-selection state.
		''' </summary>
		Sub SetInitialSelection(ByVal item As Infragistics.Shared.ISelectableItem) Implements ISelectionManager.SetInitialSelection
			' Nothing to do
			'
		End Sub
		''' <summary>
		''' Required by the interface; items are used as given.
		''' </summary>
		Sub TranslateItem(ByRef item As Infragistics.Shared.ISelectableItem) Implements ISelectionManager.TranslateItem
			' Nothing to do
			'
		End Sub

		''' <summary>
		''' Extends the selection from the stored pivot to the item. Time slots form a range, days
		''' form an index span, and appointments and holidays toggle.
		''' </summary>
		Function SelectRange(ByVal item As Infragistics.Shared.ISelectableItem, ByVal clearExistingSelection As Boolean) As Boolean Implements ISelectionManager.SelectRange
			Debug.Assert(Not item Is Nothing, "UltraGrid.SelectRange: item = Nothing")

			If TypeOf item Is SelectableTimeSlot Then
				Dim timeSlot As SelectableTimeSlot = TryCast(item, SelectableTimeSlot)
				If timeSlot.Type = SelectableTimeSlotType.TimeSlot Then
					Me.selectingTimeSlots = True

					Dim newSelection As SelectedTimeSlotRange = Nothing
					Dim beforeArgs As BeforeTimeSlotSelectionChangedEventArgs

					' Example: with pivot 10:00–10:30, an item at 8:00–8:30 gives 10:00 and 8:00
					' (the item's start). An item at 11:00–11:30 gives 10:00 to 11:30 (the item's
					' end).
					If timeSlotPivot.StartDateTime > timeSlot.EndDateTime Then
						newSelection = New SelectedTimeSlotRange(Me, timeSlotPivot.StartDateTime, timeSlot.StartDateTime)
					Else
						newSelection = New SelectedTimeSlotRange(Me, timeSlotPivot.StartDateTime, timeSlot.EndDateTime)
					End If

					newSelection.SetSelectionDate(timeSlot.VisibleDay.Date)

					' An unchanged range fires no events and changes nothing.
					If newSelection.StartDateTime = Me.SelectedTimeSlotRange.StartDateTime AndAlso _
						newSelection.EndDateTime = Me.SelectedTimeSlotRange.EndDateTime Then
					Else
						beforeArgs = New BeforeTimeSlotSelectionChangedEventArgs(Me._selectedTimeSlotRange, newSelection)
						FireEvent(DayViewEventIds.BeforeTimeSlotSelectionChanged, beforeArgs)

						If Not beforeArgs.Cancel Then
							' The user didn't cancel the selection so go ahead and make it
							'
							Me.ClearSelections(True, False, True, True, True, False)

							' Other selections are cleared only after the Before event is
							' accepted, so a cancelled change leaves every selection as it was.
							Me._selectedTimeSlotRange = newSelection

							' Fire the AfterTimeSlotSelectionChanged event.
							'
							FireEvent(DayViewEventIds.AfterTimeSlotSelectionChanged, New System.EventArgs)

							Me.InvalidateDayArea(True)

							If debugging Then
							End If
						End If
					End If
				ElseIf timeSlot.Type = SelectableTimeSlotType.AppointmentResizing Then
					Me.ResizeAppointment(timeSlot)
				End If
				Return False
			ElseIf TypeOf item Is VisibleDay Then
				' The indexes are swapped so the loop runs low to high, while
				' firstVisibleDaySelected and lastVisibleDaySelected keep click order. Example:
				' pivot index 4 and item index 1 add days 1 through 4, with the first marker on
				' day 4 and the last on day 1.
				Me.ClearSelections(True, True, clearExistingSelection, True, True, False)

				Dim visibleDay As VisibleDay = TryCast(item, VisibleDay)
				If Not visibleDay Is Nothing Then
					Dim anchorDayIndex As Integer = Me.VisibleDays.GetIndexOf(Me.visibleDayPivot)
					Dim pivotDayIndex As Integer = Me.VisibleDays.GetIndexOf(visibleDay)
					If anchorDayIndex > pivotDayIndex Then
						Dim temp As Integer = anchorDayIndex
						anchorDayIndex = pivotDayIndex
						pivotDayIndex = temp
					End If

					' Set the first and last days selected
					firstVisibleDaySelected = visibleDayPivot
					lastVisibleDaySelected = visibleDay

					Dim index As Integer
					For index = anchorDayIndex To pivotDayIndex
						Me.SelectedVisibleDays.Add(Me.VisibleDays(index))
					Next index
					Me.InvalidateAllDayEventArea(True)
				End If
				Return False
			ElseIf TypeOf item Is Appointment Then
				Me.ClearSelections(True, True, True, False, True)

				' Any in-place appointment edit is ended before the selection changes.
				Me.InPlaceApptEditManager.EndCurrentEdit(True)

				Dim appointment As Appointment = TryCast(item, Appointment)
				If Not appointment Is Nothing Then
					' A range select on an appointment toggles it, so selecting an already
					' selected one removes it. Holidays below behave the same way.
					If Not (Me.CalendarInfo.SelectedAppointments.Exists(appointment)) Then
						Me.CalendarInfo.SelectedAppointments.Add(appointment)
					Else
						Me.CalendarInfo.SelectedAppointments.Remove(appointment)
					End If
					Me.InvalidateDayArea(True)
				End If
				Return False
			ElseIf TypeOf item Is Holiday Then
				Me.ClearSelections(True, True, True, True, False)

				Dim holiday As Holiday = TryCast(item, Holiday)
				If Not holiday Is Nothing Then
					If Not (Me.CalendarInfo.SelectedHolidays.Exists(holiday)) Then
						Me.CalendarInfo.SelectedHolidays.Add(holiday)
					Else
						Me.CalendarInfo.SelectedHolidays.Remove(holiday)
					End If
					Me.InvalidateDayArea(True)
				End If
				Return False
			End If

			Return True
		End Function
		''' <summary>
		''' Range deselection: a plain time slot goes through UnselectItem via the interface, with
		''' its Before/After events. VisibleDay has no branch here and falls through to return True,
		''' as do unknown types.
		''' </summary>
		Function UnselectRange(ByVal item As Infragistics.Shared.ISelectableItem, ByVal clearExistingSelection As Boolean) As Boolean Implements ISelectionManager.UnselectRange
			If TypeOf item Is SelectableTimeSlot Then
				Dim timeSlot As SelectableTimeSlot = TryCast(item, SelectableTimeSlot)
				If timeSlot.Type = SelectableTimeSlotType.TimeSlot Then
					Me.selectingTimeSlots = True
					CType(Me, ISelectionManager).UnselectItem(item, clearExistingSelection)
				End If
				Return False
			ElseIf TypeOf item Is Appointment Then
				Me.ClearSelections(True, True, True, False, True)

				Dim appointment As Appointment = TryCast(item, Appointment)
				If Not appointment Is Nothing Then
					If Me.CalendarInfo.SelectedAppointments.Exists(appointment) Then
						Me.CalendarInfo.SelectedAppointments.Remove(appointment)
						Me.InvalidateDayArea(True)
					End If
				End If
				Return False
			ElseIf TypeOf item Is Holiday Then
				Me.ClearSelections(True, True, True, True, False)

				Dim holiday As Holiday = TryCast(item, Holiday)
				If Not holiday Is Nothing Then
					If Me.CalendarInfo.SelectedHolidays.Exists(holiday) Then
						Me.CalendarInfo.SelectedHolidays.Remove(holiday)
						Me.InvalidateDayArea(True)
					End If
				End If
				Return False
			End If

			Return True
		End Function

#End Region

#Region "OnBeginInit"
		''' <summary>
		''' Overridden. Raises the <see cref="System.ComponentModel.ISupportInitialize.BeginInit()"/> method.
		''' </summary>
		Protected Overrides Sub OnBeginInit()
			' Set before the base call so any work done during base BeginInit already sees the
			' component as initializing.
			Me.isInitializingComponent = True
			MyBase.OnBeginInit()
		End Sub
#End Region

#Region "OnEndInit"
		''' <summary>
		''' Overriden. Raises the ISupportInitialize.EndInit() method.
		''' </summary>
		Protected Overrides Sub OnEndInit()

			' The UI element rectangle is matched to the client size before scrolling, so the slot
			' layout used by EnsureTimeSlotVisible reflects the real control size.
			Me.initializing = True

			If Not Me.ControlUIElement.Rect.Size.Equals(Me.ClientSize) Then
				Me.ControlUIElement.Rect = Me.ClientRectangle
				Me.ControlUIElement.DirtyChildElements()
			End If

			' We need to call the EnsureTimeSlotVisible method so that when the 
			' scroll bar is set the value and the BeforeScroll and AfterScroll events
			' won't be fired.
			'
			If Not Me.DesignMode Then
				' DaysOfWeek is indexed by the active day's System.DayOfWeek. At run time this
				' scrolls to that weekday's work day start time.
				Dim dayOfWeek As Infragistics.Win.UltraWinSchedule.DayOfWeek = Me.CalendarInfo.DaysOfWeek(Me.CalendarInfo.ActiveDay.Date.DayOfWeek)
				Me.EnsureTimeSlotVisible(dayOfWeek.WorkDayStartTime.Hour, dayOfWeek.WorkDayStartTime.Minute, True)
			End If

			Me.ControlUIElement.DirtyChildElements()

			' Both flags are cleared before base EndInit runs, so code reached from the base call
			' sees a finished control.
			Me.initializing = False
			Me.isInitializingComponent = False

			MyBase.OnEndInit()

		End Sub
#End Region

#Region "IEmbeddableEditorOwner"

		''' <summary>
		''' Builds the text shown for an activity. While the appointment is in edit mode, or about
		''' to enter it, only the subject is returned, so the editor holds just the editable value.
		''' Otherwise the text is an optional "start-end " prefix, the subject, " (location)" when
		''' present, and, for multi-slot appointments outside the all-day area, the description on a
		''' new line. Non-appointments give an empty string.
		''' </summary>
		Private Function IEmbeddableEditorOwner_GetActivityText(ByVal activity As IEditableActivity) As String Implements IEmbeddableEditorOwner.GetActivityText
			Dim appointment As Appointment = TryCast(activity, Appointment)
			Dim activityText As String = String.Empty


			If appointment IsNot Nothing Then
				If EditorInfoProvider.IsActivityInEditMode(activity) OrElse _
						activity Is Me.activityEnteringEditMode Then
					activityText = appointment.Subject
				Else
					' Determine if the duration of the appt  will span just one time slot or more
					Dim apptFillsCompleteSlot As Boolean = DoesAppointmentFillTimeSlotsCompletely(appointment)

					' Build the text string
					Dim txtBuf As StringBuilder
					If appointment.Subject IsNot Nothing Then
						' Reserves the subject length plus 25 characters, room for the time prefix
						' and short extras.
						txtBuf = New StringBuilder(appointment.Subject.Length + 25)
					Else
						txtBuf = New StringBuilder(25)
					End If

					' if displaying in the All Day Event area, don't display the time information..
					'
					Dim displayAppointmentInAllDayEventArea As Boolean = Me.DisplayAppointmentInAllDayEventArea(appointment)

					Dim printAndAppointmentCompletelyHidden As Boolean = False

					' Printing 
					If Me.IsPrint AndAlso Not displayAppointmentInAllDayEventArea Then

						' When printing, an appointment whose start slot is before the first
						' visible slot, or whose end slot is after the last or negative, gets its
						' times even if it fills its slots, so the printed text shows its real
						' span.
						Dim startIndex As Integer = Me.GetTimeSlotIndexFromTime(appointment.StartDateTime)
						Dim endIndex As Integer = Me.GetTimeSlotIndexFromTime(appointment.EndDateTime)
						If startIndex < Me.FirstVisibleTimeSlotIndex OrElse _
							endIndex > Me.LastVisibleTimeSlotIndex OrElse _
							endIndex < 0 Then
							printAndAppointmentCompletelyHidden = True
						End If

					End If

					' If the appointment does not fill all of its time slots completely if well as when
					' it doesn't completely fill its enclosing time slot
					'
					If Not apptFillsCompleteSlot OrElse _
							(printAndAppointmentCompletelyHidden) Then

						' Append the time information only if an all day event is not being edited
						'
						If Not appointment.AllDayEvent Then
							' Start Time
							txtBuf.Append(UltraScheduleControlBase.GetFormattedAppointmentTime(appointment, False))
							' Example: an appointment from 9:00 to 10:15 that does not fill its
							' slots, with subject Review and location Room 2, reads "<start>-<end>
							' Review (Room 2)". The time format comes from
							' GetFormattedAppointmentTime.
							txtBuf.Append("-")
							' End Time
							txtBuf.Append(UltraScheduleControlBase.GetFormattedAppointmentTime(appointment, True))

							txtBuf.Append(" ")
						End If

					End If

					' Appointment Subject
					txtBuf.Append(appointment.Subject)

					' Appointment Location
					If appointment.Location IsNot Nothing AndAlso appointment.Location.Length > 0 Then
						txtBuf.Append(" (")
						txtBuf.Append(appointment.Location)
						txtBuf.Append(")")
					End If

					' if displaying in the All Day Event area, don't display the description
					'
					If Not displayAppointmentInAllDayEventArea Then
						' Appointment Description
						If appointment.Description IsNot Nothing AndAlso appointment.Description.Length > 0 Then

							' Desc is on a separate line
							If (Me.GetTimeSlotIndexFromTime(appointment.StartDateTime) <> Me.GetTimeSlotIndexFromTime(appointment.EndDateTime)) Then
								' The description appears only when the start and end fall in
								' different slot indexes. It starts after a CrLf and is cut to
								' MaxDescriptionLength characters when longer than 255.
								txtBuf.Append(Microsoft.VisualBasic.ControlChars.CrLf)
								' Truncate descriptions to 256 chars
								If (255 < appointment.Description.Length) Then
									txtBuf.Append(appointment.Description.Substring(0, MaxDescriptionLength))
								Else
									txtBuf.Append(appointment.Description)
								End If
							End If
						End If
					End If

					activityText = txtBuf.ToString()

				End If


			End If


			Return activityText

		End Function

		''' <summary>
		''' Resolves the appointment's look for display or editing. For a timed appointment in edit
		''' mode, EditAppearance merges first, then the appointment appearances, then the font is
		''' adjusted to the element being edited. For an all-day event, left and middle text
		''' alignment are forced and their flags cleared, so later merges cannot override them.
		''' </summary>
		Private Sub IEmbeddableEditorOwner_ResolveEditAppearance(ByVal activity As IEditableActivity, ByVal isInEditMode As Boolean, ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags) Implements IEmbeddableEditorOwner.ResolveEditAppearance
			Dim appointment As Appointment = TryCast(activity, Appointment)

			If isInEditMode Then
				' Resolve default appearance without hot hover
				'
				If Not appointment.AllDayEvent Then ' non all-day event
					If Me.HasEditAppearance Then
						Me.EditAppearance.MergeData(appearance, requestedProps)
					End If

					' Resolve the default and appointment type appearances
					'
					Me.ResolveAppointmentAppearance(appointment, appearance, requestedProps)

					' Adjust font to fit editor (~12pts)
					Dim _appointmentEditor As EmbeddableEditorBase = EditorInfoProvider.GetEditor(appointment)
					Dim element As EmbeddableUIElementBase = If(_appointmentEditor IsNot Nothing, _appointmentEditor.ElementBeingEdited, Nothing)
					Me.InPlaceApptEditManager.EnsureFontFitsInEditor(appearance, element)
				Else ' all-day event

					' not applicable for All Day event and is resolved by the 
					' AllDayEvent appearance

					' modify the requested props as follows:
					'   . force the ContentAlignment to Middle
					'   . HAlign to align text left
					'
					' Unfort.  need to clear these flags 
					If ((requestedProps And AppearancePropFlags.TextHAlign) = AppearancePropFlags.TextHAlign) Then
						appearance.TextHAlign = Infragistics.Win.HAlign.Left
						requestedProps = requestedProps And Not AppearancePropFlags.TextHAlign
					End If

					If (requestedProps And AppearancePropFlags.TextVAlign) = AppearancePropFlags.TextVAlign Then
						appearance.TextVAlign = Infragistics.Win.VAlign.Middle
						requestedProps = requestedProps And Not AppearancePropFlags.TextVAlign
					End If

					If Me.HasEditAppearance Then
						Me.EditAppearance.MergeData(appearance, requestedProps)
					End If

					' use all day event appearnace instead as we are showing the appt in
					' the all day event area
					'
					Me.ResolveAllDayEventAppearance(appointment, appearance, requestedProps)

					' Adjust font to fit editor (~12pts)
					Dim zeroAppearance As New AppearanceData
					' A second resolve requests only FontSize, into a fresh AppearanceData, to get
					' the all-day font size alone. Example: a 14pt edit font against a 9pt all-day
					' size ends up 9pt.
					Dim requested As AppearancePropFlags = AppearancePropFlags.FontSize
					ResolveAllDayEventAppearance(appointment, zeroAppearance, requested, False)
					appearance.FontData.SizeInPoints = Math.Min(appearance.FontData.SizeInPoints, zeroAppearance.FontData.SizeInPoints)
				End If
			Else
				' Resolve the default and appointment type appearances
				'
				Me.ResolveAppointmentAppearance(appointment, appearance, requestedProps)
			End If
		End Sub

		''' <summary>
		''' Asks the editor of the activity being edited to exit, passing applyChanges, and returns
		''' the editor's result. Returns False when nothing is in edit mode.
		''' </summary>
		Private Function IEmbeddableEditorOwner_ExitEditMode(ByVal applyChanges As Boolean) As Boolean Implements IEmbeddableEditorOwner.ExitEditMode
			If EditorInfoProvider.IsInEditMode Then
				Dim editor As EmbeddableEditorBase = EditorInfoProvider.GetEditor(Me.editModeActivity)
				Return editor.ExitEditMode(True, applyChanges)
			Else
				Return False
			End If
		End Function

		''' <summary>
		''' Ignores the request if this control already edits the activity or it is read only.
		''' Otherwise it first ends the activity's edit in any other control, then this control's
		''' own current edit, and only then enters edit mode. This order keeps at most one edit per
		''' activity and per control.
		''' </summary>
		Private Sub IEmbeddableEditorOwner_EnterEditModeOnActivity(ByVal activity As IEditableActivity, ByVal embeddableElement As Infragistics.Win.EmbeddableUIElementBase) Implements IEmbeddableEditorOwner.EnterEditModeOnActivity

			' If already in edit mode ignore request
			'
			If activity.EditModeControl Is Me Then
				Return
			End If

			' If the activity is read-only ignore the request
			'
			If activity.IsReadOnly Then
				Return
			End If

			' Exit the edit mode of an existing activity
			'
			If activity.EditModeControl IsNot Nothing Then
				' Transfer the existing activity to this DayViewControl
				'
				activity.EditModeControl.EditorInfoProvider.ExitEditMode(True)
			End If

			If Me.editModeActivity IsNot Nothing Then
				Me.EditorInfoProvider.ExitEditMode(True)
			End If

			' Enter edit mode for the activity
			'
			Me.EditorInfoProvider.GetEditor(activity).EnterEditMode(embeddableElement)

		End Sub

		''' <summary>
		''' An appointment is multiline when it runs longer than one slot interval but no more than
		''' a day. Example: with a 30-minute interval, 30 minutes gives False, 45 minutes gives True
		''' and 26 hours gives False.
		''' </summary>
		Private Function IEmbeddableEditorOwner_IsActivityMultiline(ByVal activity As IEditableActivity) As Boolean Implements IEmbeddableEditorOwner.IsActivityMultiline
			Dim appointment As Appointment = TryCast(activity, Appointment)

			' A multiline for a char editor is defined as an appointment spanning more than
			' one time slot it allows wrapping text when in edit mode
			'
			If appointment Is Nothing OrElse _
				appointment.AllDayEvent Then ' appt in the all day event area is considered singleline
				Return False
			End If

			Dim ts As System.TimeSpan = appointment.EndDateTime.Subtract(appointment.StartDateTime)

			If ts.TotalDays > 1 OrElse CInt(Math.Truncate(ts.TotalMinutes)) <= CInt(Me.TimeSlotInterval) Then
				Return False
			End If

			Return True
		End Function

		''' <summary>
		''' Every activity uses the same resolved appointment editor.
		''' </summary>
		Private Function IEmbeddableEditorOwner_GetEditor(ByVal activity As IEditableActivity) As Infragistics.Win.EmbeddableEditorBase Implements IEmbeddableEditorOwner.GetEditor
			Return Me.AppointmentEditorResolved

		End Function

		Private ReadOnly Property IEmbeddableEditorOwner_IsInEditMode() As Boolean Implements IEmbeddableEditorOwner.IsInEditMode
			Get
				Return Not Me.editModeActivity Is Nothing
			End Get
		End Property

		''' <summary>
		''' Key mappings are checked against the control's current state value, so a key counts as
		''' mapped only in states where an action uses it.
		''' </summary>
		Private Function IEmbeddableEditorOwner_IsKeyMapped(ByVal keyData As System.Windows.Forms.Keys) As Boolean Implements IEmbeddableEditorOwner.IsKeyMapped
			Return Me.KeyActionMappings.IsKeyMapped(keyData, CInt(Me.CurrentState))
		End Function

		''' <summary>
		''' True only when the activity is in edit mode and this control is the one editing it.
		''' </summary>
		Private Function IEmbeddableEditorOwner_IsActivityInEditMode(ByVal activity As IEditableActivity) As Boolean Implements IEmbeddableEditorOwner.IsActivityInEditMode
			If activity Is Nothing Then
				Return False
			End If
			Return activity.IsInEditMode AndAlso _
				activity.EditModeControl IsNot Nothing AndAlso _
				activity.EditModeControl Is Me

		End Function

		''' <summary>
		''' Records the activity about to enter edit mode and hooks the editor events.
		''' Editor_OnBeforeEnterEditMode depends on this field being set. Returns False only for a
		''' missing editor or activity.
		''' </summary>
		Private Function IEmbeddableEditorOwner_OnEditorBeforeEnterEditMode(ByVal editor As Infragistics.Win.EmbeddableEditorBase, ByVal activity As IEditableActivity) As Boolean Implements IEmbeddableEditorOwner.OnEditorBeforeEnterEditMode
			If editor Is Nothing OrElse _
					activity Is Nothing Then
				Return False
			End If

			activityEnteringEditMode = activity


			Me.HookEditorEvents(editor, False)

			Return True

		End Function

		Private Sub IEmbeddableEditorOwner_OnActivityDoubleClick(ByVal activity As IEditableActivity) Implements IEmbeddableEditorOwner.OnActivityDoubleClick
			If activity.ActivityType = ActivityTypeEnum.Appointment Then
				Me.DoAppointmentDoubleClick(TryCast(activity, Appointment))
			End If
		End Sub

		''' <summary>
		''' Activity text always wraps.
		''' </summary>
		Private Function IEmbeddableEditorOwner_WrapActivityText(ByVal activity As IEditableActivity) As Boolean Implements IEmbeddableEditorOwner.WrapActivityText
			Return True
		End Function

		''' <summary>
		''' Resolves the editor with a fixed precedence: the explicitly set editor, then the editor
		''' of the assigned editor control through IProvidesEmbeddableEditor, then a default
		''' EditorWithText created once and cached in defaultEditor.
		''' </summary>
		Friend ReadOnly Property AppointmentEditorResolved() As EmbeddableEditorBase
			Get

				' Explicit set
				'
				If Me._appointmentEditor IsNot Nothing Then
					Return Me._appointmentEditor
				End If

				' Check for editor control
				'
				If Me._appointmentEditorControl IsNot Nothing Then
					' Check for provider interface implementation
					'
					Dim provider As IProvidesEmbeddableEditor = TryCast(Me._appointmentEditorControl, IProvidesEmbeddableEditor)
					Return provider.Editor
				End If

				Debug.Assert(False, "Not sure why nothing set")
				If Me.defaultEditor Is Nothing Then
					Me.defaultEditor = New EditorWithText
				End If
				Return Me.defaultEditor
			End Get

		End Property


		''' <summary>
		''' Created on first use and cached, so every caller shares one adapter for this control.
		''' </summary>
		Friend ReadOnly Property EmbeddableEditorOwner() As UltraScheduleControlBaseEmbeddableEditorOwner
			Get
				If Me._embeddableEditorOwner Is Nothing Then
					Me._embeddableEditorOwner = New UltraScheduleControlBaseEmbeddableEditorOwner(Me)
				End If
				Return Me._embeddableEditorOwner
			End Get
		End Property

		''' <summary>
		''' Adds or removes the same six handlers and skips a Nothing or disposed editor. Hooking
		''' happens in OnEditorBeforeEnterEditMode and unhooking in Editor_OnAfterExitEditMode. A
		''' session that hooks without unhooking would run each handler twice in the next session.
		''' </summary>
		Friend Sub HookEditorEvents(ByVal editor As EmbeddableEditorBase, ByVal unhook As Boolean)

			If editor Is Nothing OrElse _
			   editor.Disposed Then

				Return
			End If

			If Not unhook Then
				AddHandler editor.ValueChanged, AddressOf Me.Editor_OnValueChanged
				AddHandler editor.BeforeEnterEditMode, AddressOf Me.Editor_OnBeforeEnterEditMode
				AddHandler editor.AfterEnterEditMode, AddressOf Me.Editor_OnAfterEnterEditMode
				AddHandler editor.BeforeExitEditMode, AddressOf Me.Editor_OnBeforeExitEditMode
				AddHandler editor.AfterExitEditMode, AddressOf Me.Editor_OnAfterExitEditMode
				AddHandler editor.KeyDown, AddressOf Me.Editor_OnKeyDown
			Else
				RemoveHandler editor.ValueChanged, AddressOf Me.Editor_OnValueChanged
				RemoveHandler editor.BeforeEnterEditMode, AddressOf Me.Editor_OnBeforeEnterEditMode
				RemoveHandler editor.AfterEnterEditMode, AddressOf Me.Editor_OnAfterEnterEditMode
				RemoveHandler editor.BeforeExitEditMode, AddressOf Me.Editor_OnBeforeExitEditMode
				RemoveHandler editor.AfterExitEditMode, AddressOf Me.Editor_OnAfterExitEditMode
				RemoveHandler editor.KeyDown, AddressOf Me.Editor_OnKeyDown
			End If
		End Sub

		''' <summary>
		''' Editor elements are included when editor buttons are not set to Never, or for the
		''' activity entering edit mode or being edited.
		''' </summary>
		Friend Function ShouldIncludeEditElements(ByVal activity As IEditableActivity) As Boolean
			Return Me.ShowEditorButtons <> ShowEditorButtons.Never OrElse _
				   Object.ReferenceEquals(activity, Me.activityEnteringEditMode) OrElse _
				   Object.ReferenceEquals(activity, Me.editModeActivity)

		End Function

		Private Sub Editor_OnValueChanged(ByVal sender As Object, ByVal e As EventArgs)

		End Sub

		''' <summary>
		''' Hands the activity over from activityEnteringEditMode to editModeActivity once entry is
		''' not cancelled. The activity comes from the edited element's OwnerContext, and the method
		''' returns early if that is not an editable activity. Clearing activityEnteringEditMode
		''' here ends its special case in GetActivityText and ShouldIncludeEditElements.
		''' </summary>
		Private Sub Editor_OnBeforeEnterEditMode(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
			If Me.activityEnteringEditMode Is Nothing Then
				Return
			End If

			If Not e.Cancel Then
				Dim editor As EmbeddableEditorBase = EditorInfoProvider.GetEditor(Me.activityEnteringEditMode)
				Dim activity As IEditableActivity = TryCast(editor.ElementBeingEdited.OwnerContext, IEditableActivity)
				If activity Is Nothing Then
					Return
				End If

				' Do all the assignments here...
				Me.activityEnteringEditMode = Nothing
				activity.EditModeControl = Me
				Me.editModeActivity = activity

				' Need to resize the ElementBeingEdited if the appt is an al day event being edited
				'
				Dim appointment As Appointment = TryCast(Me.editModeActivity, Appointment)
				' An all-day event's edit element is stretched to its parent's area inside the
				' borders. The children are then dirtied and verified so the editor lays out for
				' the new size.
				If appointment.AllDayEvent AndAlso editor.ElementBeingEdited IsNot Nothing Then
					Dim itemRect As Rectangle = editor.ElementBeingEdited.Parent.RectInsideBorders
					editor.ElementBeingEdited.Rect = itemRect
				End If

				If editor.ElementBeingEdited IsNot Nothing Then
					editor.ElementBeingEdited.DirtyChildElements(True)
					editor.ElementBeingEdited.VerifyChildElements(True)
				End If

			End If
		End Sub

		''' <summary>
		''' After entry, hides the tooltip, places the caret at the start with nothing selected when
		''' the editor supports selectable text, and refreshes the layout.
		''' </summary>
		Private Sub Editor_OnAfterEnterEditMode(ByVal sender As Object, ByVal e As EventArgs)

			If Me.editModeActivity Is Nothing Then

				Return
			End If


			If Me.toolTip IsNot Nothing Then
				Me.toolTip.Hide()
			End If

			Dim editor As EmbeddableEditorBase = EditorInfoProvider.GetEditor(Me.editModeActivity)
			If editor.SupportsSelectableText Then
				editor.SelectionStart = 0
				editor.SelectionLength = 0
			End If
			If Me.ControlUIElement IsNot Nothing Then
				Me.ControlUIElement.DirtyChildElements(True)
			End If

		End Sub

		''' <summary>
		''' isInBeforeExitEditMode blocks re-entry while the exit is being processed, for example if
		''' a change made here triggers another exit.
		''' </summary>
		Private Sub Editor_OnBeforeExitEditMode(ByVal sender As Object, ByVal e As BeforeExitEditModeEventArgs)
			If Me.isInBeforeExitEditMode Then
				Return
			End If

			Try
				Me.isInBeforeExitEditMode = True

				Dim editor As EmbeddableEditorBase = EditorInfoProvider.GetEditor(Me.editModeActivity)
				' Only a non-cancelled exit that applies changes updates the appointment. An
				' invalid editor value keeps the old subject, and AfterAppointmentEdited fires for
				' both existing and newly added appointments.
				If Not e.Cancel AndAlso e.ApplyChanges Then
					' We are just breaking all for each activity type
					'
					Select Case Me.editModeActivity.ActivityType
						Case ActivityTypeEnum.Appointment
							Dim appointment As Appointment = TryCast(Me.editModeActivity, Appointment)
							Dim subject As String
							If editor.IsValid Then
								subject = editor.DataValueToText(editor.Value, editor.ElementBeingEdited.Owner, editor.ElementBeingEdited.OwnerContext)
							Else
								subject = appointment.Subject
							End If
							appointment.Subject = subject

							' Add the appointment to the collection.
							'
							If Me._autoCreatedAppointment IsNot Nothing AndAlso _
								Me._autoCreatedAppointment Is appointment Then
								' If the collection rejects the new appointment, Return leaves the
								' Try early. Finally still disposes the temporary appointment,
								' because _autoCreatedAppointment was not cleared, and
								' AfterAppointmentEdited is not fired.
								Dim newAppt As Appointment = Me.CalendarInfo.Appointments.Add(Me._autoCreatedAppointment)
								If newAppt Is Nothing Then
									Return
								End If
								Me._autoCreatedAppointment = Nothing
							End If
							Dim e2 As AppointmentEventArgs = New AppointmentEventArgs(appointment)
							FireEvent(DayViewEventIds.AfterAppointmentEdited, e2)

					End Select

				End If

			Finally
				'Reset the temporary appointment
				'
				If Me._autoCreatedAppointment IsNot Nothing Then
					' The temporary appointment is still set here only if it was not added: the
					' exit was cancelled, changes were not applied, or the collection rejected it.
					' Its times are read before Dispose. Shown in the all-day area, it only
					' dirties that area. Otherwise the slots it covered become the selection,
					' ending one second early; for example 9:00–9:30 selects 9:00 to 9:29:59.
					Dim oldApptStartDateTime As System.DateTime = Me._autoCreatedAppointment.StartDateTime
					Dim oldApptEndDateTime As System.DateTime = Me._autoCreatedAppointment.EndDateTime
					Dim tempApptDisplayedInAllDayArea As Boolean = False
					If DisplayAppointmentInAllDayEventArea(Me._autoCreatedAppointment) Then
						tempApptDisplayedInAllDayArea = True
						Me.AllDayEventManager.Dirty = True
						Me.ControlUIElement.DirtyChildElements(True)
					End If
					Me._autoCreatedAppointment.Dispose()
					Me._autoCreatedAppointment = Nothing

					If Not tempApptDisplayedInAllDayArea Then
						Dim possibleSelection As SelectedTimeSlotRange = New SelectedTimeSlotRange(Me, oldApptStartDateTime, oldApptEndDateTime.AddSeconds(-1))
						Dim beforeArgs As BeforeTimeSlotSelectionChangedEventArgs = New BeforeTimeSlotSelectionChangedEventArgs(Me._selectedTimeSlotRange, possibleSelection)
						FireEvent(DayViewEventIds.BeforeTimeSlotSelectionChanged, beforeArgs)

						If Not beforeArgs.Cancel Then
							' The user didn't cancel the selection
							Me._selectedTimeSlotRange = possibleSelection
							Me.ControlUIElement.DirtyChildElements(True)

							' Fire the AfterTimeSlotSelectionChanged event so that the UI gets
							' updated and an Undo event is raised..
							'
							FireEvent(DayViewEventIds.AfterTimeSlotSelectionChanged, New System.EventArgs)
						End If
					End If

				End If

				' Reset in Finally so the guard is released even if committing throws.
				Me.isInBeforeExitEditMode = False
			End Try

		End Sub

		''' <summary>
		''' Unhooks the appointment editor's events, then clears the activity's EditModeControl
		''' before dropping editModeActivity, and refreshes the layout so display text replaces the
		''' editor.
		''' </summary>
		Private Sub Editor_OnAfterExitEditMode(ByVal sender As Object, ByVal e As EventArgs)
			Select Case Me.editModeActivity.ActivityType
				Case ActivityTypeEnum.Appointment
					Me.HookEditorEvents(Me.AppointmentEditorResolved, True)

			End Select

			Me.editModeActivity.EditModeControl = Nothing
			Me.editModeActivity = Nothing

			If Me.ControlUIElement IsNot Nothing Then
				Me.ControlUIElement.DirtyChildElements(True)
			End If
		End Sub

		''' <summary>
		''' Keys pressed in the editor go to the control element, so the day view's key handling
		''' still runs during an edit.
		''' </summary>
		Private Sub Editor_OnKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
			If Me.editModeActivity Is Nothing Then
				Return
			End If

			If Me.ControlUIElement IsNot Nothing Then
				Me.ControlUIElement.ProcessKeyDown(Me, e)
			End If
		End Sub

#End Region 'IEmbeddableEditorOwner

#Region "ISilentTextBoxOwner Implementation"

		''' <summary>
		''' The silent text box forwards its key events to the control's own key handlers.
		''' </summary>
		Private Sub ISilentTextBoxOwner_OnKeyDown(ByVal e As KeyEventArgs) Implements ISilentTextBoxOwner.OnKeyDown
			Me.OnKeyDown(e)
		End Sub

		Private Sub ISilentTextBoxOwner_OnKeyPress(ByVal e As KeyPressEventArgs) Implements ISilentTextBoxOwner.OnKeyPress
			Me.OnKeyPress(e)
		End Sub

		Private Sub ISilentTextBoxOwner_OnKeyUp(ByVal e As KeyEventArgs) Implements ISilentTextBoxOwner.OnKeyUp
			Me.OnKeyUp(e)
		End Sub

		''' <summary>
		''' The text box processes a dialog key only when the control does not claim it as an input
		''' key.
		''' </summary>
		Function ShouldProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean Implements ISilentTextBoxOwner.ShouldProcessDialogKey

			Dim preventControlKeyHandling As Boolean = Me.IsInputKey(keyData)

			Return Not preventControlKeyHandling

		End Function

#End Region

	End Class

#End Region 'UltraDayView
End Namespace
