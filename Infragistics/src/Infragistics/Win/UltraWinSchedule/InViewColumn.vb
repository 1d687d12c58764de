Imports System
Namespace Infragistics.Win.UltraWinSchedule
	''' <summary>
	''' object represents a single configurable column in a UltraDayView
	''' </summary>
	Public NotInheritable Class InViewColumn
		Inherits Infragistics.Shared.SubObjectBase

#Region "Data Members"
		''' <summary>
		''' Int32 starts at 0, so the first read of Index probes slot 0 before falling back to a
		''' search.
		''' </summary>
		Private cachedIndex As Int32
		Private parentCollection As InViewColumnsCollection
#End Region

#Region "Constructor/Destructor"
		Friend Sub New(parentCollection As InViewColumnsCollection)
			Me.parentCollection = parentCollection
		End Sub 'New
#End Region

#Region "Properties"
		''' <summary>
		''' Provides access to the date of the column
		''' </summary>
		Public ReadOnly Property [Date]() As System.DateTime
			Get
				Return parentCollection.DayView.GetDateAtLogicalColumn(LogicalIndex)
			End Get
		End Property

		''' <summary>
		''' Provides access to the Day object for this column
		''' </summary>
		Public ReadOnly Property Day() As Day
			Get
				Return Me.parentCollection.DayView.CalendarInfo.GetDay([Date], True)
			End Get
		End Property

		''' <summary>
		''' Provides access to the UltraDayView containing this column
		''' </summary>
		Public ReadOnly Property DayView() As UltraDayView
			Get
				Return parentCollection.DayView
			End Get
		End Property

		''' <summary>
		''' Get's the index of the column in the parent collection
		''' </summary>
		<System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
			<System.ComponentModel.Browsable(False)> _
			Public ReadOnly Property Index() As Int32
			Get
				' The cached slot is only a hint. The collection can shrink or be rebuilt, so the
				' slot is trusted only when it still holds this very object.
				If cachedIndex >= 0 Then
					' A slot past the end after the collection shrank lands here and falls through
					' to the full search.
					Try
						If Object.ReferenceEquals(Me, parentCollection(cachedIndex)) Then
							Return cachedIndex
						End If
					Catch
					End Try
				End If

				' A negative result skips the cached probe on the next read.
				cachedIndex = parentCollection.IndexOf(Me)

				Return cachedIndex
			End Get
		End Property

		''' <summary>
		''' Provides access to the logical index for this InViewOwner
		''' </summary>
		<System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
			System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property LogicalIndex() As Int32
			Get
				Dim view As UltraDayView = Me.DayView
				' Here in-view columns map one-to-one onto consecutive logical columns. For
				' example, scroll position 3 plus Index 2 gives logical column 5.
				If view.ColumnScrollingResolved = DayViewColumnScrolling.ColumnsAcrossGroups OrElse view.LogicalGroupCount = 1 Then
					Return view.ColumnScrollPosition + Me.Index
				Else

					' there is a possibility for the logical index to be the same for multiple indexes
					' if the collection won't be returning objects equal to Me for each of those
					' I need to calculate the logical index
					Dim inViewGroupCount As Int32 = view.InViewGroupCount
					Dim inViewColumnCount As Int32 = view.InViewColumnCount
					' With 6 in-view columns in 2 groups this is 3 per group. Index 4 then gives
					' groupIndex 1 and columnIndex 1.
					Dim columnsPerGroup As Int32 = inViewColumnCount \ inViewGroupCount

					Dim groupPosition As Int32 = view.GroupScrollPosition
					Dim columnPosition As Int32 = view.ColumnScrollPosition

					' Reading Index refreshes cachedIndex, so it must come before the next line,
					' which uses the cached field directly.
					Dim groupIndex As Int32 = Me.Index \ columnsPerGroup
					Dim columnIndex As Int32 = Me.cachedIndex - groupIndex * columnsPerGroup
					Return view.GetLogicalColumnIndex(groupPosition + groupIndex, columnPosition + columnIndex)
				End If
			End Get
		End Property

		''' <summary>
		''' Provides access to the owner for the column
		''' </summary>
		Public ReadOnly Property Owner() As Owner
			Get
				Return parentCollection.DayView.GetOwnerAtLogicalColumn(Me.LogicalIndex)
			End Get
		End Property

#End Region

#Region "Methods"
		''' <summary>
		''' What "same group" means depends on the grouping style. DateWithinOwner compares owners
		''' by reference, OwnerWithinDate compares dates, and any other style treats every column as
		''' one group.
		''' </summary>
		Public Function IsInSameGroup(column As InViewColumn) As Boolean
			If Object.ReferenceEquals(column, Me) Then
				Return True
			End If

			Select Case Me.DayView.GroupingStyle
				Case DayViewGroupingStyle.DateWithinOwner
					Return (column.Owner Is Me.Owner)
				Case DayViewGroupingStyle.OwnerWithinDate
					Return (column.Date = Me.Date)
				Case Else
					Return True
			End Select
		End Function

		''' <summary>
		''' Same rules as the column overload, but against a date and owner that need not be in
		''' view.
		''' </summary>
		Public Function IsInSameGroup([date] As Date, owner As Owner) As Boolean
			Select Case Me.DayView.GroupingStyle
				Case DayViewGroupingStyle.DateWithinOwner
					Return (owner Is Me.Owner)
				Case DayViewGroupingStyle.OwnerWithinDate
					Return ([date] = Me.[Date])
				Case Else
					Return True
			End Select
		End Function

		''' <summary>
		''' Decides whether an all-day event is drawn in this column: first by date, then by owner.
		''' </summary>
		Friend Function IsAllDayEventInColumn(allDayEvent As AllDayEvent) As Boolean
			' verify date
			' it is in the date range for the all day event and the date of the all day 
			' event falls within the date
			Dim headerDate As System.DateTime = Me.[Date]
			Dim appt As Appointment = TryCast(allDayEvent.EventReference, Appointment)

			Dim view As UltraDayView = Me.DayView
			Dim calInfo As UltraCalendarInfo = view.CalendarInfo

			' When the logical day is shifted from the calendar day, an appointment is tested for
			' overlap with the shifted day's extent rather than against calendar dates.
			If calInfo.IsLogicalDayDifferent AndAlso appt IsNot Nothing Then
				Dim dayStart As System.DateTime = UltraCalendarInfo.ForceEarliestTimeOfDay(headerDate)
				Dim dayEnd As System.DateTime = UltraCalendarInfo.ForceLatestTimeOfDay(headerDate)

				If calInfo.IsLogicalDayDifferent Then
					calInfo.GetLogicalDayExtent(headerDate, dayStart, dayEnd)
				End If

				' An appointment ending exactly at dayStart does not overlap this day unless
				' it has no duration.
				If appt.StartDateTime > dayEnd OrElse appt.EndDateTime < dayStart OrElse (appt.EndDateTime = dayStart AndAlso appt.StartDateTime < dayStart) Then
					Return False
				End If
			Else
				' Check whether the all day event is in range for the given date
				If allDayEvent.IsDateInRange(headerDate) = False Then
					Return False
				End If

				' Check whether the given date is within the start and end time of the all day event
				If (headerDate >= allDayEvent.StartTime.Date AndAlso headerDate <= allDayEvent.EndTime) = False Then
					Return False
				End If

				' Events that are not appointments have no owners, so passing the date checks is
				' enough.
				If appt Is Nothing Then
					Return True
				End If
			End If

			Dim columnOwner As Owner = Me.Owner
			' A column without an owner accepts an event from any owner.
			If columnOwner Is Nothing Then
				Return True
			End If

			' appt is never Nothing here: the first branch requires it, and the second returns
			' early when it is missing.
			Return appt.IsAssociatedWithOwners(New Owner() {columnOwner})
		End Function

#End Region

	End Class 'InViewColumn
End Namespace
