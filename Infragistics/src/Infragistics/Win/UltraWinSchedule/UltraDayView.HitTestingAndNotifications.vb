Imports System.Drawing
Imports System.Windows.Forms

Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinSchedule.DayView
Imports Infragistics.Win.UltraWinScrollBar

Namespace Infragistics.Win.UltraWinSchedule

	Partial Public Class UltraDayView
		Inherits UltraScheduleControlBase

#Region "Public Methods"

#Region "GetTimeSlotFromPoint"

		''' <summary>
		''' Returns a TimeSlot object given a point.
		''' </summary>
		''' <param name="point">Point of the time slot desired.</param>
		''' <returns>The TimeSlot or null located at the provided point.</returns>
		Public Overloads Function GetTimeSlotFromPoint(ByVal point As Point) As TimeSlot
			Dim timeSlotElem As TimeSlotUIElement = Nothing
			Dim dayViewElement As UltraDayViewUIElement = Me.UIElement

			If Not (dayViewElement Is Nothing) Then
				Dim visibleDay As VisibleDay = Me.GetVisibleDayFromPoint(point)
				If Not (visibleDay Is Nothing) Then
					' The day element is looked up by the visible day's date.
					Dim dayElement As DayUIElement = TryCast(dayViewElement.GetDescendant(GetType(DayUIElement), visibleDay.Date), DayUIElement)

					If Not (dayElement Is Nothing) Then
						' X is moved to the day's left edge so that only the vertical position
						' decides which time slot matches. Elements drawn over the slots at the
						' original X do not affect the result.
						point = New Point(dayElement.Rect.Left, point.Y)
						Dim m As Integer = 0
						Do While m < dayElement.ChildElements.Count
							If TypeOf dayElement.ChildElements(m) Is TimeSlotUIElement Then
								Dim ts As TimeSlotUIElement = TryCast(dayElement.ChildElements(m), TimeSlotUIElement)
								If ts.Rect.Contains(point) Then
									timeSlotElem = ts
									Exit Do
								End If
							End If

							m += 1
						Loop
					End If
				End If
			End If

			If Not (timeSlotElem Is Nothing) Then
				Return CType(timeSlotElem.GetContext(GetType(TimeSlot)), TimeSlot)
			End If

			Return Nothing
		End Function

#End Region

#Region "GetTimeSlotFromTime"

		''' <summary>
		''' Returns the TimeSlot object that contains a supplied time value. If no TimeSlotObject exists 
		''' that contains the supplied time, null is returned. TimeSlot objects adhere to the logical day
		''' rather than the calendar day. As a result this method can be called with a time value (hours 
		''' and minutes only) that are less than the logical day offset to find time slots that are part of 
		''' the logical day.
		''' </summary>
		''' <param name="time">Time for which to find the TimeSlot object.</param>
		''' <returns></returns>
		Public Function GetTimeSlotFromTime(ByVal time As Date) As TimeSlot
			' When the logical day differs from the calendar day, slots are matched by hour and
			' minute only, and the result is Nothing when no slot matches. The index path below
			' throws instead of returning Nothing.
			If Me.CalendarInfo.IsLogicalDayDifferent Then
				Dim hours As Integer = time.Hour
				Dim minutes As Integer = time.Minute

				Dim tsList As TimeSlotsCollection = Me.TimeSlots

				Dim i As Integer = 0
				Do While i < tsList.Count
					Dim slot As TimeSlot = tsList.Item(i)

					If slot.ContainsTime(hours, minutes) Then
						Return slot
					End If

					i += 1
				Loop

				Return Nothing
			End If

			Dim index As Integer = Me.GetTimeSlotIndexFromTime(time)
			If index >= 0 AndAlso index < Me.TimeSlots.Count Then
				Return Me.TimeSlots.Item(index)
			End If

			' An out-of-range index throws here, unlike the logical-day path, which returns
			' Nothing.
			Throw New Exception(SR.GetString("LE_Exception_81"))
		End Function

#End Region

#Region "GetVisibleDayFromPoint"

		''' <summary>
		''' Returns the VisibleDay object given a point.
		''' </summary>
		''' <param name="x">The x coordinate.</param>
		''' <param name="y">The y coordinate.</param>
		''' <returns>The VisibleDay or null object for (x,y) point.</returns>
		Public Function GetVisibleDayFromPoint(ByVal x As Integer, ByVal y As Integer) As VisibleDay
			Return Me.GetVisibleDayFromPoint(New System.Drawing.Point(x, y))
		End Function

		''' <summary>
		''' Returns the VisibleDay object given a point.
		''' </summary>
		''' <param name="point">Point of the visible day desired.</param>
		''' <returns>The VisibleDay or null at the given point.</returns>
		Public Function GetVisibleDayFromPoint(ByVal point As Point) As VisibleDay
			If Me.UIElement Is Nothing Then
				Return Nothing
			End If

			Dim dayElement As DayUIElement = Me.DayNearestPoint(point)
			If dayElement Is Nothing Then
				Return Nothing
			End If

			Dim element As UIElement = Me.UIElement.ElementFromPoint(point)
			If element Is Nothing Then
				Return Nothing
			End If

			' DayNearestPoint can return a day for a point outside every day. A day is only
			' reported when the point is over a heading area or a day element.
			If element.GetAncestor(GetType(HeadingAreaUIElement)) IsNot Nothing OrElse element.GetAncestor(GetType(DayUIElement)) IsNot Nothing Then
				Return dayElement.VisibleDay
			End If

			Return Nothing
		End Function

#End Region

#Region "EnsureColumnInView"

		''' <summary>
		''' Ensures the specified column is visible, by updating 
		''' GroupScrollPosition and ColumnScrollPosition property 
		''' of the UltraDayView.
		''' </summary>
		''' <param name="date"></param>
		''' <param name="forceFirst">
		''' If false, then the day view does not redisplay
		''' anything if the column is already in view, 
		''' otherwise scrolls so that the specified day 
		''' is the first column shown
		''' </param>
		''' <param name="owner"></param>
		Public Sub EnsureColumnInView(ByVal [date] As DateTime, ByVal owner As Owner, ByVal forceFirst As Boolean)
			Dim logicalIndex As Integer = Me.GetLogicalColumnIndex([date], owner)
			' A negative index means the date is not visible or the owner was not found. The
			' checks below report which case applies.
			If logicalIndex < 0 Then
				If (Not owner Is Nothing) AndAlso owner.CalendarInfo IsNot Me.CalendarInfo Then
					Throw New ArgumentException("The specified 'Owner' does not belong to the 'CalendarInfo' associated with the UltraDayView.")
				End If
				If Me.VisibleDays.IndexOf([date].Date) < 0 Then
					Throw New InvalidOperationException("The specified 'DateTime' is not part of the 'VisibleDays' collection.")
				End If
				' AndAlso binds tighter than OrElse, so this reads as (an owner was given and is
				' hidden) or (no owner was given and the unassigned owner is hidden).
				If Not owner Is Nothing AndAlso Not owner.Visible OrElse owner Is Nothing AndAlso Not Me.CalendarInfo.Owners.UnassignedOwner.Visible Then
					Throw New InvalidOperationException("The visible property of the specified 'Owner' is false.")
				End If
			End If

			' If none of the checks threw, fall back to the first logical column.
			If logicalIndex < 0 Then
				logicalIndex = 0
			End If

			Dim logicalColumnScrollPos As Integer = Me.ColumnScrollPosition
			' If column scrolling is not ColumnsWithinGroupsOnly, then there can only be 1 
			' logical group and thus we can treat the logical columns as regular columns. 
			' Also in case of any column scrolling mode, if there's only one logical 
			' group, then we can treat logical columns as regular columns as well.
			If Me.ColumnScrollingResolved = DayViewColumnScrolling.ColumnsAcrossGroups OrElse Me.LogicalGroupCount = 1 Then
				If forceFirst Then
					If logicalColumnScrollPos <> logicalIndex Then
						Me.ColumnScrollPosition = logicalIndex
					End If
					Return
				End If

				' If the day is already in view, no need to adjust the position.
				If logicalIndex >= logicalColumnScrollPos AndAlso logicalIndex < logicalColumnScrollPos + Me.InViewColumns.Count Then
					Return
				End If

				If logicalIndex < logicalColumnScrollPos Then
					Me.ColumnScrollPosition = logicalIndex
					Return
				End If

				' This scrolls so the column becomes the last one in view. For example, with 3
				' columns in view and index 7, the position becomes 5.
				Me.ColumnScrollPosition = logicalIndex - (Me.InViewColumns.Count - 1)
				Return
			Else
				Dim logicalGroupScrollPos As Integer
				Dim logicalGroupIndex As Integer, logicalColumnIndex As Integer
				Select Case Me._groupingStyle
					Case DayViewGroupingStyle.OwnerWithinDate
						logicalGroupIndex = Me.VisibleDays.IndexOf([date].Date)
						logicalColumnIndex = Me.GetOwnerIndex(owner)
						Exit Select
					Case DayViewGroupingStyle.DateWithinOwner
						logicalGroupIndex = Me.GetOwnerIndex(owner)
						logicalColumnIndex = Me.VisibleDays.IndexOf([date].Date)
						Exit Select
					Case Else
						' Here, we are only concerned when there's grouping on *and* when there's
						' more then one logical group and with column scrolling not 
						' being ColumnsWithinGroups.
						Return
				End Select

				If forceFirst Then
					Me.GroupScrollPosition = logicalGroupIndex
					Me.ColumnScrollPosition = logicalColumnIndex
					Return
				End If

				' The column position was read before the group position changes. Each is adjusted
				' independently of the other.
				logicalGroupScrollPos = Me.GroupScrollPosition

				Dim inViewColumnCount As Integer = Me.InViewColumnCount
				Dim inViewGroupCount As Integer = Me.InViewGroupCount
				' Integer division, so a partial group's columns are dropped. An InViewGroupCount
				' of zero would throw here.
				Dim inViewColumnsPerGroup As Integer = inViewColumnCount \ inViewGroupCount

				' If the day is already in view, no need to adjust the position.
				If logicalGroupIndex < logicalGroupScrollPos OrElse logicalGroupIndex >= logicalGroupScrollPos + inViewGroupCount Then
					If logicalGroupIndex < logicalGroupScrollPos Then
						Me.GroupScrollPosition = logicalGroupIndex
					Else
						Me.GroupScrollPosition = logicalGroupIndex - (inViewGroupCount - 1)
					End If
				End If

				' Here logicalColumnIndex is the position within a group, so it is compared
				' against the columns per group and not against the total in view.
				If logicalColumnIndex < logicalColumnScrollPos OrElse logicalColumnIndex >= logicalColumnScrollPos + inViewColumnsPerGroup Then
					If logicalColumnIndex < logicalColumnScrollPos Then
						Me.ColumnScrollPosition = logicalColumnIndex
					Else
						Me.ColumnScrollPosition = logicalColumnIndex - (inViewColumnsPerGroup - 1)
					End If
				End If
			End If
		End Sub

#End Region

#Region "GetDateAtLogicalColumn"

		''' <summary>
		''' Returns the date at the specified column index.
		''' </summary>
		''' <param name="logicalIndex"></param>
		''' <returns></returns>
		Public Function GetDateAtLogicalColumn(ByVal logicalIndex As Integer) As DateTime
			Dim columnCount As Integer = Me.LogicalColumnCount

			If logicalIndex < 0 OrElse logicalIndex >= columnCount Then
				Throw New IndexOutOfRangeException()
			End If

			' The logical indexes increase as follows:
			'
			' OwnerWithinDate:	O1D1, O2D1, O1D2, O2D2, O1D3, O2D3		--- NumOwners = 2
			'
			' DateWithinOwner:	D1D2D3, D1D2D3						--- NumDates = 3
			Dim dateIndex As Integer = -1

			Select Case Me._groupingStyle
				Case DayViewGroupingStyle.OwnerWithinDate
					' For example, with 2 owners, logical index 5 (O2D3) gives date index 5 \ 2 =
					' 2.
					dateIndex = logicalIndex \ Me.LogicalOwnerCount
					Exit Select
				Case DayViewGroupingStyle.DateWithinOwner
					' For example, with 3 dates, logical index 4 (D2 of the second owner) gives
					' date index 4 Mod 3 = 1.
					dateIndex = logicalIndex Mod Me.VisibleDays.Count
					Exit Select
				Case DayViewGroupingStyle.NoGrouping
					dateIndex = logicalIndex
					Exit Select
			End Select

			Return Me.VisibleDays(dateIndex).Date
		End Function

		''' <summary>
		''' Returns the index of the specified date and owner 
		''' in the collection of logical columns.
		''' </summary>
		''' <param name="date"></param>
		''' <param name="owner"></param>
		''' <returns></returns>
		Public Function GetLogicalColumnIndex(ByVal [date] As DateTime, ByVal owner As Owner) As Integer
			Dim dateIndex As Integer = Me.VisibleDays.IndexOf([date].Date)
			If dateIndex < 0 Then
				Return -1
			End If

			Dim ownerIndex As Integer = Me.GetOwnerIndex(owner)
			If ownerIndex < 0 Then
				Return -1
			End If

			' The logical indexes increase as follows:
			'
			' OwnerWithinDate:	O1D1, O2D1, O1D2, O2D2, O1D3, O2D3		--- NumOwners = 2
			'
			' DateWithinOwner:	D1D2D3, D1D2D3						--- NumDates = 3
			Dim logicalOwnerCount As Integer = Me.LogicalOwnerCount
			Dim visibleDaysCount As Integer = Me.VisibleDays.Count

			Select Case Me._groupingStyle
				Case DayViewGroupingStyle.OwnerWithinDate
					' For example, owner 1 on date 2 with 2 owners gives 1 + 2 * 2 = 5.
					Return ownerIndex + (dateIndex * logicalOwnerCount)
				Case DayViewGroupingStyle.NoGrouping, DayViewGroupingStyle.DateWithinOwner
					' NoGrouping shares the DateWithinOwner formula, so any non-zero owner index
					' offsets the result by whole runs of days.
					Return dateIndex + (ownerIndex * visibleDaysCount)
				Case Else
					Return -1
			End Select
		End Function

		''' <summary>
		''' Returns the owner at the specified column index.
		''' </summary>
		''' <param name="logicalIndex"></param>
		''' <returns></returns>
		Public Function GetOwnerAtLogicalColumn(ByVal logicalIndex As Integer) As Owner
			If Me._groupingStyle = DayViewGroupingStyle.NoGrouping Then
				Return Nothing
			End If

			Dim columnCount As Integer = Me.LogicalColumnCount

			If logicalIndex < 0 OrElse logicalIndex >= columnCount Then
				Throw New IndexOutOfRangeException()
			End If

			' The logical indexes increase as follows:
			'
			' OwnerWithinDate:	O1D1, O2D1, O1D2, O2D2, O1D3, O2D3		--- NumOwners = 2
			'
			' DateWithinOwner:	D1D2D3, D1D2D3						--- NumDates = 3
			Dim ownerIndex As Integer = -1

			Select Case Me._groupingStyle
				Case DayViewGroupingStyle.OwnerWithinDate
					' For example, with 2 owners, logical index 5 gives owner 5 Mod 2 = 1.
					ownerIndex = logicalIndex Mod Me.CalendarInfo.VisibleOwners.Count
					Exit Select
				Case DayViewGroupingStyle.DateWithinOwner
					' For example, with 3 dates, logical index 4 gives owner 4 \ 3 = 1.
					ownerIndex = logicalIndex \ Me.VisibleDays.Count
					Exit Select
			End Select

			Return Me.CalendarInfo.VisibleOwners(ownerIndex)
		End Function

		''' <summary>
		''' Returns whether the specified date is being displayed.
		''' </summary>
		''' <param name="date"></param>
		''' <returns></returns>
		''' <remarks>
		''' If the date is at the edge of the view, but still has some portion of 
		''' it is still considered to be in view.
		''' </remarks>
		Public Function IsColumnInView(ByVal [date] As DateTime, ByVal owner As Owner) As Boolean
			Dim index As Integer = Me.InViewColumns.IndexOf([date], owner)
			Return index >= 0
		End Function

#End Region

#Region "GetOwnerFromPoint"

		''' <summary>
		''' Returns the Owner object given a point.
		''' </summary>
		''' <param name="x">The x coordinate.</param>
		''' <param name="y">The y coordinate.</param>
		''' <returns>The Owner or null object for (x,y) point.</returns>
		Public Function GetOwnerFromPoint(ByVal x As Integer, ByVal y As Integer) As Owner
			Return Me.GetOwnerFromPoint(New System.Drawing.Point(x, y))
		End Function

		''' <summary>
		''' Returns the <see cref="Owner"/> object given a point.
		''' </summary>
		''' <param name="point"><see cref="Point"/> of the Owner desired.</param>
		''' <returns>The Owner or null at the given point.</returns>
		Public Function GetOwnerFromPoint(ByVal point As Point) As Owner
			Dim controlElement As ControlUIElementBase = Me.ControlUIElement
			' Without grouping there are no owner columns, so no owner is returned.
			If GroupingStyle = DayViewGroupingStyle.NoGrouping OrElse controlElement Is Nothing Then
				Return Nothing
			End If
			Dim el As UIElement = controlElement.ElementFromPoint(point)
			If el IsNot Nothing Then
				' The owner comes from the context of the element under the point. Nothing is
				' returned when that element has no owner context.
				Return TryCast(el.GetContext(GetType(Owner)), Owner)
			Else
				Return Nothing
			End If
		End Function

#End Region
#End Region 'End of Public Methods

#Region "Notifications From CalendarInfo and CalendarLook And Other Properties"

#Region "OnCalendarInfoAttach/Detach And OnCalendarLookAttach/Detach"

		Protected Overrides Sub OnCalendarInfoAttach(ByVal newInfo As UltraCalendarInfo, ByVal oldInfo As UltraCalendarInfo)
			MyBase.OnCalendarInfoAttach(newInfo, oldInfo)

			' Unsubscribe from the old info before subscribing to the new one, so this control
			' stops reacting to the info it no longer uses.
			If oldInfo IsNot Nothing Then
				RemoveHandler oldInfo.CalendarInfoChanged, Me.CalendarInfoChangedEventHandler
			End If

			If newInfo IsNot Nothing Then
				AddHandler newInfo.CalendarInfoChanged, Me.CalendarInfoChangedEventHandler
			End If

			If newInfo Is Nothing Then
				Return
			End If

			' The visible days are reloaded before heights and time slots are dirtied, so those
			' later steps act on the new day set.
			Me.ReloadVisibleDays(True, False)
			Me.DirtyCachedHeights()
			Me.DirtyTimeSlots(True)
		End Sub

		Protected Overrides Sub OnCalendarLookAttach(ByVal newLook As UltraCalendarLook, ByVal oldLook As UltraCalendarLook)

			If oldLook IsNot Nothing Then
				RemoveHandler oldLook.CalendarLookChanged, Me.CalendarLookChangedEventHandler
			End If

			If newLook IsNot Nothing Then
				AddHandler newLook.CalendarLookChanged, Me.CalendarLookChangedEventHandler
			End If

			If newLook Is Nothing Then
				Return
			End If

			If Me._timeSlotScrollBar IsNot Nothing Then
				Me._timeSlotScrollBar.ScrollBarLook = Me.CalendarLook.ScrollBarLook
			End If

			' Rebuild the layout so the new look's appearances take effect.
			Me.ControlUIElement.DirtyChildElements()
		End Sub

#End Region

#Region "Listening To CalendarInfo Notification"

		Private ReadOnly Property CalendarInfoChangedEventHandler() As CalendarInfoChangedEventHandler
			Get
				' The delegate is created once and reused for every AddHandler and RemoveHandler
				' pair.
				If Me._calendarInfoChangedEventHandler Is Nothing Then
					Me._calendarInfoChangedEventHandler = AddressOf Me.CalendarInfoChanged
				End If

				Return Me._calendarInfoChangedEventHandler
			End Get
		End Property

		Private Sub CalendarInfoChanged(ByVal sender As Object, ByVal e As CalendarInfoChangedEventArgs)
			' Notifications that arrive after disposal are ignored.
			If Me.IsDisposed Then
				Return
			End If

			' If the enabled property was changed then we should only invalidate to update the 
			' appearances. Don't call dirty on any other childelements. Just invalidate to refresh
			' appearances.
			If Not Me.IsUpdating Then
				' A change to Enabled on a date object only changes appearance, so a repaint is
				' enough and no child elements are dirtied.
				Dim enabledChange As Infragistics.Shared.PropChangeInfo = e.PropChangeInfo.FindPropId(PropertyIds.Enabled)

				If Not enabledChange Is Nothing Then
					Dim sourceType As Type = enabledChange.Source.[GetType]()

					' Exact type comparison, so subclasses of these date types do not take this
					' shortcut.
					If sourceType Is GetType(Day) OrElse sourceType Is GetType(Month) OrElse sourceType Is GetType(Week) OrElse sourceType Is GetType(Year) OrElse sourceType Is GetType(MonthOfYear) OrElse sourceType Is GetType(WeekOfYear) OrElse sourceType Is GetType(DayOfYear) OrElse sourceType Is GetType(DayOfMonth) Then
						Me.ControlUIElement.Invalidate()
						Return
					End If
				End If
			End If

			If TypeOf e.PropChangeInfo.PropId Is PropertyIds Then
				Dim propId As PropertyIds = CType(e.PropChangeInfo.PropId, PropertyIds)
				Select Case propId
					Case PropertyIds.Appointments, PropertyIds.Holidays, PropertyIds.Owners
						' The cached heights of allday events and appointments could have 
						' changed.
						Me.DirtyCachedHeights()

						Exit Select
					Case PropertyIds.DaysOfWeek
						Dim el As Infragistics.Shared.PropChangeInfo = e.PropChangeInfo.FindTrigger(Nothing)

						' A trigger that is not a PropertyIds value leaves the layout untouched.
						If Not (TypeOf el.PropId Is PropertyIds) Then
							Return
						End If

						Select Case CType(el.PropId, PropertyIds)
							Case PropertyIds.Enabled
								Me.ControlUIElement.Invalidate()
								Exit Select
							Case PropertyIds.Visible
								Me.ReloadVisibleDays(True, True)
								Exit Select
						End Select

						' While updating, rebuilding the child elements is left until the update
						' ends.
						If Not Me.IsUpdating Then
							Me.ControlUIElement.DirtyChildElements(True)
						End If

						Exit Select
					Case PropertyIds.ActiveDay
						Me.ReloadVisibleDays(True, True)
						Exit Select
					Case PropertyIds.CalendarInfoStreamer
						Me.ReloadVisibleDays(True, True)
						Me.DirtyCachedHeights()
						Exit Select
					Case PropertyIds.SelectedDays, PropertyIds.AlternateSelectedDays
						' Only the collection that is currently in use causes the visible
						' days to be reloaded.
						If propId = PropertyIds.SelectedDays AndAlso Me.UseAlternateSelectedDateRanges Then
							Return
						End If

						If propId = PropertyIds.AlternateSelectedDays AndAlso Not Me.UseAlternateSelectedDateRanges Then
							Return
						End If

						' Don't reset the metrics if the selected days were modified from
						' within this control.
						If Me.selectedDaysChangeTriggeredInternally Then
							Return
						End If

						' Flag the column/group scrollbar for recalculation before reloading, so
						' that the next configure pass uses the new day count.
						Me.ResetColumnGroupScrollbarMetrics()
						Me.ReloadVisibleDays(True, True)

						If Not Me.IsInitializing AndAlso Not Me.IsUpdating Then
							Me.Update()
						End If

						Exit Select
					Case PropertyIds.LogicalDayOffset, PropertyIds.LogicalDayDuration
						' Time slots are regenerated only if they were already built. Otherwise
						' they stay unbuilt until requested.
						Dim regenerateTimeSlots As Boolean = _timeSlots IsNot Nothing

						Me.DirtyTimeSlots(regenerateTimeSlots)

						Me.ControlUIElement.DirtyChildElements()

						Exit Select
					Case PropertyIds.AllowAllDayEvents
						' Turning all-day events on or off changes the height left for time slots,
						' so every cached height is flagged.
						Me.ResetTimeSlotScrollbarMetrics()

						' Also dirty the allDay area.
						Me.AllDayEventManager.Dirty = True
						Me.TimeSlotDescriptorAreaMetrics.HeightDirty = True
						Me.dayHeaderHeightDirty = True
						Me.timeSlotHeightDirty = True

						Me.ControlUIElement.DirtyChildElements()
						Exit Select
					Case Else
						Me.ControlUIElement.DirtyChildElements()
						Exit Select
				End Select
			Else
				Me.ControlUIElement.DirtyChildElements()
			End If
		End Sub

#End Region

#Region "Listening To CalendarLook Notification"

		Private ReadOnly Property CalendarLookChangedEventHandler() As CalendarLookChangedEventHandler
			Get
				If Me._calendarLookChangedEventHandler Is Nothing Then
					Me._calendarLookChangedEventHandler = AddressOf Me.CalendarLookChanged
				End If

				Return Me._calendarLookChangedEventHandler
			End Get
		End Property

		Private Sub CalendarLookChanged(ByVal sender As Object, ByVal e As CalendarLookChangedEventArgs)
			If TypeOf e.PropChangeInfo.PropId Is PropertyIds Then
				Dim propId As PropertyIds = CType(e.PropChangeInfo.PropId, PropertyIds)
				Select Case propId
					Case PropertyIds.AppointmentAppearance
						' A font change, or a change with no trigger (the appearance itself was
						' replaced), can change appointment line height.
						If Not e.PropChangeInfo.FindPropId(FontDataPropIds.SizeInPoints) Is Nothing OrElse Not e.PropChangeInfo.FindPropId(FontDataPropIds.Name) Is Nothing OrElse Not e.PropChangeInfo.FindPropId(AppearancePropIds.FontData) Is Nothing OrElse e.PropChangeInfo.Trigger Is Nothing Then
							Me.timeSlotHeightDirty = True
							Me.AllDayEventManager.Dirty = True
						End If

						Me.ControlUIElement.DirtyChildElements()
						Exit Select
					Case PropertyIds.HolidayAppearance
						' the font of allDayEvent may change the AllDayEventAreaUI Height.
						' just dirty the allDayEventManager
						If Not e.PropChangeInfo.FindPropId(FontDataPropIds.SizeInPoints) Is Nothing OrElse Not e.PropChangeInfo.FindPropId(FontDataPropIds.Name) Is Nothing Then
							Me.AllDayEventManager.Dirty = True
						End If

						Me.ControlUIElement.DirtyChildElements()
						Exit Select
					Case PropertyIds.AllDayEventAppearance
						If Not e.PropChangeInfo.FindPropId(FontDataPropIds.SizeInPoints) Is Nothing OrElse Not e.PropChangeInfo.FindPropId(FontDataPropIds.Name) Is Nothing Then
							Me.AllDayEventManager.Dirty = True
						End If

						Me.ControlUIElement.DirtyChildElements()
						Exit Select
					Case PropertyIds.DayHeaderAppearance, PropertyIds.TodayHeaderAppearance, PropertyIds.OwnerHeaderAppearance
						' A header font change alters cached heights. Otherwise only the child
						' elements are rebuilt.
						If Not e.PropChangeInfo.FindPropId(FontDataPropIds.SizeInPoints) Is Nothing OrElse Not e.PropChangeInfo.FindPropId(FontDataPropIds.Name) Is Nothing Then
							Me.DirtyCachedHeights()
						Else
							Me.ControlUIElement.DirtyChildElements()
						End If

						Exit Select
					Case PropertyIds.ViewStyle
						Me.DirtyCachedHeights()
						Me.VerifyCurrentTimeIndicatorVisibility()
						Me.ControlUIElement.DirtyChildElements()
						Exit Select
					Case PropertyIds.ScrollBarLook
						' Only a replaced ScrollBarLook is pushed to the time slot scrollbar. This
						' case never dirties the child elements.
						If e.PropChangeInfo.Trigger Is Nothing AndAlso Not Me._timeSlotScrollBar Is Nothing Then
							Me._timeSlotScrollBar.ScrollBarLook = Me.CalendarLook.ScrollBarLook
						End If
						Exit Select
					Case Else
						Me.ControlUIElement.DirtyChildElements()
						Exit Select
				End Select
			Else
				Me.ControlUIElement.DirtyChildElements()
			End If
		End Sub

#End Region

#End Region 'Notifications From CalendarInfo and CalendarLook And Other Properties

#Region "Scrollbar Event Handlers"

		Protected ReadOnly Property ScrollHandler() As ScrollEventHandler
			Get
				If Me._scrollHandler Is Nothing Then
					Me._scrollHandler = AddressOf Me.OnScroll
				End If
				Return Me._scrollHandler
			End Get
		End Property

		Protected ReadOnly Property ScrollValueChangedHandler() As EventHandler
			Get
				If Me._scrollValueChangedHandler Is Nothing Then
					Me._scrollValueChangedHandler = AddressOf Me.OnScrollValueChanged
				End If
				Return Me._scrollValueChangedHandler
			End Get
		End Property

		Protected Sub OnScrollValueChanged(ByVal sender As Object, ByVal args As EventArgs)
		End Sub

		Protected Sub OnScroll(ByVal sender As Object, ByVal args As ScrollEventArgs)
			' The scrollbar value is the first visible time slot index itself.
			Me.FirstVisibleTimeSlotIndex = args.NewValue
		End Sub

		Protected Sub OnColumnGroupScrollValueChanged(ByVal sender As Object, ByVal args As EventArgs)
		End Sub

		Protected Sub OnColumnGroupScroll(ByVal sender As Object, ByVal args As ScrollEventArgs)
			' The value means a column position in the column modes and a group position in
			' GroupScrollbarOnly. Any other mode ignores the scroll.
			Select Case Me.ColumnScrollingResolved
				Case DayViewColumnScrolling.ColumnsWithinGroupsOnly, DayViewColumnScrolling.ColumnsAcrossGroups, DayViewColumnScrolling.ColumnsAndGroupsSeparately
					Me.ColumnScrollPosition = args.NewValue
					Exit Select
				Case DayViewColumnScrolling.GroupScrollbarOnly
					Me.GroupScrollPosition = args.NewValue
					Exit Select
			End Select
		End Sub

#End Region

#Region "Private/Internal Methods"

#Region "GetLogicalColumnIndex"

		''' <summary>
		''' Returns the index of the logical column given the index of the group 
		''' and the index of the column within that group.
		''' </summary>
		''' <param name="groupIndex"></param>
		''' <param name="columnIndex"></param>
		''' <returns></returns>
		Friend Function GetLogicalColumnIndex(ByVal groupIndex As Integer, ByVal columnIndex As Integer) As Integer
			Dim logicalOwnerCount As Integer = Me.LogicalOwnerCount
			Dim visibleDaysCount As Integer = Me.VisibleDays.Count

			Select Case Me._groupingStyle
				Case DayViewGroupingStyle.OwnerWithinDate
					' This is the inverse of the group/column split. For example, group 2, column
					' 1, with 2 owners gives 5.
					Return groupIndex * logicalOwnerCount + columnIndex
				Case DayViewGroupingStyle.DateWithinOwner
					Return groupIndex * visibleDaysCount + columnIndex
				Case Else
					Return columnIndex
			End Select
		End Function

#End Region

#Region "GetTimeSlotPositionInDescriptor"

		''' <summary>
		''' Used to return the position of a TimeSlot in the time slot descriptor area.
		''' </summary>
		''' <param name="timeSlotIndex">The index of the TimeSlot object within its own collection.</param>
		''' <param name="additionalTimeZone">Whether the TimeSlot object is in the main or additional TimeSlotsCollection.</param>
		''' <returns>The 0-based index of the TimeSlot.</returns>
		Friend Function GetTimeSlotPositionInDescriptor(ByVal timeSlotIndex As Integer, ByVal additionalTimeZone As Boolean) As Integer
			Dim timeSlotCol As TimeSlotsCollection = If(additionalTimeZone, Me.TimeSlotsAdditionalTimeZone, Me.TimeSlots)
			' An out-of-range index yields position 0 rather than an error.
			If timeSlotIndex < 0 OrElse timeSlotIndex >= timeSlotCol.Count Then
				Return 0
			End If

			Dim minutesPerSlot As Integer = CInt(Me.TimeSlotInterval)

			' Edit slot descriptors are the same height as a standard slot descriptor 
			' with the exception of the descriptors in the first edit hour.  When we display
			' only the first slot of each hou, the descriptors in the first hour are always 
			' the same height as every other time slot descriptor.
			' Since the first edit hour is always the same height as every other descriptor
			' they will always be the same height regardless of the interval selected.

			If Not additionalTimeZone Then
				Dim firstHourSlotCount As Integer = Me.TimeSlotsInFirstHour
				' Slots in the first hour are positioned by their index, not by their minute.
				If timeSlotIndex < firstHourSlotCount Then
					Return timeSlotIndex
				End If

				' Since the descriptors below the first hour are always the same size
				' we can calculate the position in the column.
				Dim minute As Integer = timeSlotCol(timeSlotIndex).StartTime.Minute
				' Below the first hour, the position is the slot's offset within its hour. For
				' example, a 15-minute interval and a start minute of 45 give 3. The enum's
				' numeric value is used as minutes per slot.
				Dim timeSlotPosition As Integer = minute \ minutesPerSlot

				Return timeSlotPosition
			Else
				Dim minute As Integer = timeSlotCol(timeSlotIndex).StartTime.Minute
				Dim timeSlotPosition As Integer = minute \ minutesPerSlot
				Return timeSlotPosition
			End If
		End Function

#End Region

#Region "GetColumnWidth"

		''' <summary>
		''' Returns the width of the specified column. All the columns don't have 
		''' the same value as width in cases where the available space is not 
		''' divisible exactly by the number of columns.
		''' </summary>
		''' <param name="columnIndex"></param>
		''' <returns></returns>
		Friend Function GetColumnWidth(ByVal columnIndex As Integer) As Integer
			Dim availableWidth As Integer = Me.DayAreaWidth
			' Ensure we get the columns collection after ensuring the dayareametrics
			' validity. Otherwise inviewcolumns collection could be out of sync.
			Dim numberOfColumns As Integer = Me.InViewColumns.Count

			' With zero or one column in view, that column takes the whole available width.
			If numberOfColumns < 2 Then
				Return availableWidth
			End If

			' Each column ends where the running total lands after integer division, so the widths
			' always add up to the available width. For example, 100 pixels over 3 columns gives
			' 33, 66 - 33 = 33 and 100 - 66 = 34.
			Dim width As Integer = availableWidth * (columnIndex + 1) \ numberOfColumns
			If columnIndex > 0 Then
				width -= availableWidth * columnIndex \ numberOfColumns
			End If

			Return width
		End Function

#End Region

#Region "GetWidthOfPreceedingColumns"

		Friend Function GetWidthOfPreceedingColumns(ByVal currentColumnIndex As Integer) As Integer
			If currentColumnIndex < 1 Then
				Return 0
			End If

			Dim availableWidth As Integer = Me.DayAreaWidth
			Dim numberOfColumns As Integer = Me.InViewColumns.Count

			' With fewer than two columns, any index of 1 or more returns the whole width, which
			' places that column past the day area.
			If numberOfColumns < 2 Then
				Return availableWidth
			End If

			' The width of each column is calculated to fill the unused portion of the available width so that 
			' the total width of the columns equals the available width.
			Dim width As Integer = availableWidth * currentColumnIndex \ numberOfColumns
			Return width
		End Function

#End Region

#Region "ConfigureTimeSlotScrollBar"

		Friend Sub ConfigureTimeSlotScrollBar()
			If Me.NeedTimeSlotScrollBar Then

				If Me._timeSlotScrollBar Is Nothing Then

					Me._timeSlotScrollBar = New ScrollBarInfo(Me, _
															 Orientation.Vertical, _
															 Me.Appearances)
					Me._timeSlotScrollBar.ScrollBarLook = Me.CalendarLook.ScrollBarLook

					AddHandler Me._timeSlotScrollBar.Scroll, ScrollHandler
					AddHandler Me._timeSlotScrollBar.ValueChanged, ScrollValueChangedHandler

					Me._timeSlotScrollBar.SmallChange = 1
					' A new scrollbar is flagged so its metrics are set up in this same call.
					Me.ResetTimeSlotScrollbarMetrics()

				End If

				If Me._resetTimeSlotScrollBarMetrics Then
					' We don't want to include first hour for determining the page size.
					Dim largeChange As Integer = Me.TotalVisibleTimeSlots
					Me._timeSlotScrollBar.LargeChange = largeChange

					' Set the maximum of the scroll bar equal to the largest
					' value for the first visible time slot index
					Dim smallChange As Integer = 1

					' The maximum is the largest allowed first visible index, not the slot count.
					Dim maximum As Integer = Me.LargestAllowableFirstVisibleTimeSlotIndex

					Me._timeSlotScrollBar.Initialize(0, maximum, smallChange, Me._timeSlotScrollBar.LargeChange)

					' When the user resizes the control so that more time slots can fit into the control or when a different
					' time slot interval has been selected then less time slots are available to view and the 
					' FirstVisibleTimeSlotIndex needs to be adjusted. Similarly if the time slots to be displayed changes then
					' the FirstVisibleTimeSlotIndex may need to be adjusted.

					If Me.FirstVisibleTimeSlotIndex > Me.LargestAllowableFirstVisibleTimeSlotIndex Then
						Me.FirstVisibleTimeSlotIndex = Me.LargestAllowableFirstVisibleTimeSlotIndex
					End If

					Me._timeSlotScrollBar.Value = Me.FirstVisibleTimeSlotIndex
					Me._resetTimeSlotScrollBarMetrics = False
				End If
			Else
				If Not Me._timeSlotScrollBar Is Nothing Then
					' Handlers are detached before disposal, so a disposed scrollbar cannot call
					' back into this control.
					RemoveHandler Me._timeSlotScrollBar.Scroll, ScrollHandler
					RemoveHandler Me._timeSlotScrollBar.ValueChanged, ScrollValueChangedHandler

					' set the _timeSlotScrollBar to null
					Me._timeSlotScrollBar.Dispose()
					Me._timeSlotScrollBar = Nothing
				End If
			End If
		End Sub

#End Region

#Region "ConfigureColumnGroupScrollBar"

		Friend Sub ConfigureColumnGroupScrollBar()
			If Me.NeedColumnGroupScrollBar Then

				If Me._columnGroupScrollBar Is Nothing Then

					Me._columnGroupScrollBar = New ScrollBarInfo(Me, _
																Orientation.Horizontal, _
																Me.Appearances)
					Me._columnGroupScrollBar.ScrollBarLook = Me.CalendarLook.ScrollBarLook

					AddHandler Me._columnGroupScrollBar.Scroll, AddressOf OnColumnGroupScroll
					AddHandler Me._columnGroupScrollBar.ValueChanged, AddressOf OnColumnGroupScrollValueChanged

					Me._columnGroupScrollBar.SmallChange = 1
					Me.ResetColumnGroupScrollbarMetrics()
				End If

				If Me._resetColumnGroupScrollBarMetrics Then
					Dim largeChange As Integer = 1
					Dim maximum As Integer = 1
					Dim value As Integer = 0

					' For example, in ColumnsAcrossGroups with 10 logical columns and 4 in view,
					' the maximum is 6. An unmatched mode keeps largeChange 1, maximum 1 and value
					' 0.
					Select Case Me.ColumnScrollingResolved
						Case DayViewColumnScrolling.ColumnsAcrossGroups
							largeChange = Me.InViewColumnCount
							value = Me.ColumnScrollPosition
							maximum = Me.LogicalColumnCount - largeChange
							Exit Select
						Case DayViewColumnScrolling.GroupScrollbarOnly
							largeChange = Me.InViewGroupCount
							value = Me.GroupScrollPosition
							maximum = Me.LogicalGroupCount - largeChange
							Exit Select
						Case DayViewColumnScrolling.ColumnsWithinGroupsOnly, DayViewColumnScrolling.ColumnsAndGroupsSeparately
							' Columns per group. This uses integer division and throws when
							' InViewGroupCount is zero.
							largeChange = Me.InViewColumnCount \ Me.InViewGroupCount
							value = Me.ColumnScrollPosition
							maximum = (Me.LogicalColumnCount \ Me.LogicalGroupCount) - largeChange
							Exit Select
					End Select

					Me._columnGroupScrollBar.Initialize(0, maximum, 1, largeChange)
					Me._columnGroupScrollBar.Value = value

					Me._resetColumnGroupScrollBarMetrics = False
				End If
			Else
				If Not Me._columnGroupScrollBar Is Nothing Then
					' RemoveHandler with AddressOf matches the delegate added above by target and
					' method.
					RemoveHandler Me._columnGroupScrollBar.Scroll, AddressOf OnColumnGroupScroll
					RemoveHandler Me._columnGroupScrollBar.ValueChanged, AddressOf OnColumnGroupScrollValueChanged

					' set the _columnGroupScrollBar to null
					Me._columnGroupScrollBar.Dispose()
					Me._columnGroupScrollBar = Nothing
				End If
			End If
		End Sub

#End Region

#Region "ResetColumnGroupScrollbarMetrics"

		Friend Sub ResetColumnGroupScrollbarMetrics()
			Me._resetColumnGroupScrollBarMetrics = True
		End Sub

#End Region

#Region "ResetTimeSlotScrollbarMetrics"

		Friend Sub ResetTimeSlotScrollbarMetrics()
			Me._resetTimeSlotScrollBarMetrics = True

		End Sub

#End Region

#Region "MeasureString"

		Friend Function MeasureString(ByVal appearance As AppearanceData, ByVal font As Font, ByVal stringToMeasure As String) As Size
			Dim g As Graphics = Me.GetCachedGraphics()
			Dim f As Font
			Dim disposeFont As Boolean
			' A caller-supplied font is never disposed here. Only a font created from the
			' appearance is disposed.
			If Not font Is Nothing Then
				f = font
				disposeFont = False
			Else
				f = appearance.CreateFont(Me.Font)
				If f Is Nothing Then
					disposeFont = False
					f = Me.Font
				Else
					disposeFont = True
				End If
			End If

			Dim sz As SizeF = DrawUtility.MeasureString(g, stringToMeasure, f)
			' Rounding up keeps measured text from clipping. For example, 12.2 becomes 13.
			Dim szNew As New Size(CInt(Math.Ceiling(sz.Width)), CInt(Math.Ceiling(sz.Height)))

			' The cached graphics is released before the font is disposed and the size is
			' returned.
			Me.ReleaseCachedGraphics(g)

			If disposeFont Then
				f.Dispose()
			End If

			Return szNew
		End Function

#End Region

#Region "IsDateTimeInSelectedTimeSlotRange"
		Friend Function IsDateTimeInSelectedTimeSlotRange(ByVal dateTime As DateTime, ByVal owner As Owner) As Boolean
			' With grouping, only the active owner's slots count as selected.
			If Me._groupingStyle <> DayViewGroupingStyle.NoGrouping AndAlso owner IsNot Me._activeOwner Then
				Return False
			End If

			' Both ends of the selected range are inclusive.
			If dateTime < Me.SelectedTimeSlotRange.StartDateTime OrElse dateTime > Me.SelectedTimeSlotRange.EndDateTime Then
				Return False
			End If

			Return True
		End Function
#End Region

#Region "DisplayAppointmentInAllDayEventArea"

		''' <summary>
		''' Decides whether or not an appointment should be displayed
		''' as a part of the all day event area or in the day area.
		''' </summary>
		''' <param name="appointment"></param>
		''' <returns></returns>
		Friend Function DisplayAppointmentInAllDayEventArea(ByVal appointment As Appointment) As Boolean
			' When all-day events are disabled, every appointment goes to the day area.
			If Not Me.CalendarInfo.AllowAllDayEvents Then
				Return False
			End If

			If appointment.AllDayEvent Then
				Return True
			End If

			' An appointment that is being resized in the all-day area stays there for the rest of
			' the resize, whatever its current length.
			If Not Me.allDayEventResizeInfo Is Nothing AndAlso appointment Is Me.allDayEventResizeInfo.AppointmentBeingResized Then
				Return True
			End If

			Dim totalDays As Double = (appointment.EndDateTime - appointment.StartDateTime).TotalDays

			' An appointment lasting exactly one day or less stays in the day area. For example,
			' 24 hours goes to the day area and 25 hours goes to the all-day area.
			If totalDays <= 1 Then
				Return False
			End If

			Return True
		End Function

#End Region

#Region "GetUIElementFromAppointment"

		''' <summary>
		''' Returns the UI element that displays the specified appointment 
		''' on the specified date.
		''' </summary>
		''' <param name="appointment">The appointment whose element is requested.</param>
		''' <param name="date">The date on which the appointment is displayed.</param>
		Friend Function GetUIElementFromAppointment(ByVal appointment As Appointment, ByVal [date] As DateTime) As UIElement
			Dim mainElement As MainUIElement = TryCast(Me.ControlUIElement.GetDescendant(GetType(MainUIElement)), MainUIElement)

			If mainElement Is Nothing Then
				Return Nothing
			End If

			Dim mainElementChildren As UIElementsCollection = mainElement.ChildElements
			Dim mainElementCount As Integer = mainElementChildren.Count

			Dim returnValue As UIElement = Nothing

			' Look in the day areas first.
			Dim j As Integer = 0
			Do While j < mainElementCount
				Dim element As UIElement = mainElementChildren(j)

				If TypeOf element Is GroupUIElement Then
					' With DateWithinOwner grouping, only the group whose first column belongs to
					' the active owner is searched.
					If Me._groupingStyle <> DayViewGroupingStyle.DateWithinOwner OrElse CType(element, GroupUIElement).FirstColumn.Owner Is Me.ActiveOwner Then
						Dim dayAreaElement As DayAreaUIElement = TryCast(element.GetDescendant(GetType(DayAreaUIElement)), DayAreaUIElement)
						If Not dayAreaElement Is Nothing Then
							returnValue = Me.GetUIElementFromAppointmentHelper(appointment, [date], dayAreaElement)
							If Not returnValue Is Nothing Then
								Return returnValue
							End If
						End If
					End If
				ElseIf TypeOf element Is DayAreaUIElement Then
					returnValue = Me.GetUIElementFromAppointmentHelper(appointment, [date], TryCast(element, DayAreaUIElement))
					If returnValue Is Nothing Then
						' A miss in a top-level day area ends the day-area search, and the all-day
						' areas are searched next.
						Exit Do
					Else
						Return returnValue
					End If
				End If

				j += 1
			Loop

			' Then look in the all-day event areas.
			Dim k As Integer = 0
			Do While k < mainElementCount
				Dim elem As UIElement = mainElementChildren(k)

				If TypeOf elem Is GroupUIElement Then
					If Me._groupingStyle <> DayViewGroupingStyle.DateWithinOwner OrElse CType(elem, GroupUIElement).FirstColumn.Owner Is Me.ActiveOwner Then
						Dim groupAllDayArea As AllDayEventAreaUIElement = TryCast(elem.GetDescendant(GetType(AllDayEventAreaUIElement)), AllDayEventAreaUIElement)
						If Not groupAllDayArea Is Nothing Then
							returnValue = Me.GetUIElementFromAppointmentHelper(appointment, [date], groupAllDayArea)
							If Not returnValue Is Nothing Then
								Return returnValue
							End If
						End If
					End If
				ElseIf TypeOf elem Is HeadingAreaUIElement Then
					Dim headingAllDayArea As AllDayEventAreaUIElement = TryCast(elem.GetDescendant(GetType(AllDayEventAreaUIElement)), AllDayEventAreaUIElement)
					If headingAllDayArea Is Nothing Then
						' A heading area without an all-day area, or a miss inside it, ends the
						' search with Nothing.
						Exit Do
					End If

					returnValue = Me.GetUIElementFromAppointmentHelper(appointment, [date], headingAllDayArea)
					If returnValue Is Nothing Then
						Exit Do
					Else
						Return returnValue
					End If
				End If

				k += 1
			Loop

			Return Nothing
		End Function

		Private Function GetUIElementFromAppointmentHelper(ByVal appointment As Appointment, ByVal [date] As DateTime, ByVal dayAreaElement As DayAreaUIElement) As UIElement
			Dim dayElement As DayUIElement = Nothing
			Dim apptElement As AppointmentUIElement = Nothing

			For i As Integer = 0 To dayAreaElement.ChildElements.Count - 1
				dayElement = TryCast(dayAreaElement.ChildElements(i), DayUIElement)

				If Not dayElement Is Nothing Then
					' Only the date part of the day element is compared, so the caller's date must
					' carry no time of day, or nothing will match.
					If dayElement.Date.Date = [date] Then
						Dim j As Integer = 0
						Do While j < dayElement.ChildElements.Count
							apptElement = TryCast(dayElement.ChildElements(j), AppointmentUIElement)

							' Matching uses IsSameAppointment rather than reference equality.
							If Not apptElement Is Nothing AndAlso apptElement.Appointment.IsSameAppointment(appointment) Then
								Return apptElement
							End If

							j += 1
						Loop
					End If
				End If
			Next

			Return Nothing
		End Function

		Private Function GetUIElementFromAppointmentHelper(ByVal appointment As Appointment, ByVal [date] As DateTime, ByVal allDayEventAreaElement As AllDayEventAreaUIElement) As UIElement
			' A null appointment matches nothing.
			If appointment Is Nothing Then
				Return Nothing
			End If

			Dim eventElement As AllDayEventUIElement = Nothing

			For i As Integer = 0 To allDayEventAreaElement.ChildElements.Count - 1
				eventElement = TryCast(allDayEventAreaElement.ChildElements(i), AllDayEventUIElement)

				If Not eventElement Is Nothing AndAlso appointment.IsSameAppointment(TryCast(eventElement.AllDayEvent, Appointment)) Then
					Return eventElement
				End If
			Next

			Return Nothing
		End Function

#End Region

#End Region

	End Class

End Namespace
