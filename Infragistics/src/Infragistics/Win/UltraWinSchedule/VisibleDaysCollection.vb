' Holds the VisibleDay objects that an UltraDayView shows, one per date. To outside callers the
' collection is read-only; only Friend members change it. Every Add overload ends in
' Add(VisibleDay), which enforces the day limit and unique dates, subscribes the item's
' property-change event so its notifications bubble up, and then raises a VisibleDays change.
' Remove and Clear unsubscribe items before dropping them, and Remove also disposes the item.
' Lookups by date scan the list in order.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinSchedule

	Public Class VisibleDaysCollection
		Inherits Infragistics.Shared.SubObjectsCollectionBase

		Private m_dayView As UltraDayView = Nothing
		''' <summary>
		''' Capacity hint handed to the base collection through InitialCapacity.
		''' </summary>
		Private m_initialCapacity As Integer = 5

		' Constructor
		Friend Sub New(ByVal owningDayView As UltraDayView)
			Me.m_dayView = owningDayView
		End Sub

		<BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
		Default Public ReadOnly Property Item(ByVal index As Integer) As VisibleDay
			Get
				Return CType(MyBase.GetItem(index), VisibleDay)
			End Get
		End Property

		<BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
		Protected Overrides ReadOnly Property InitialCapacity() As Integer
			Get
				Return Me.m_initialCapacity
			End Get
		End Property

		<EditorBrowsableAttribute(EditorBrowsableState.Advanced), BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
		Public Overrides ReadOnly Property IsReadOnly() As Boolean
			Get
				' Reports read-only so public consumers can't edit the list; the Friend members
				' below change it through InternalAdd, InternalRemove and InternalClear.
				Return True
			End Get
		End Property

		<BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden), EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
		Public ReadOnly Property DayView() As UltraDayView
			Get
				Return Me.m_dayView
			End Get
		End Property

		Friend Function Add(ByVal sourceDay As Day) As VisibleDay
			Return Me.Add(sourceDay.Date)
		End Function

		''' <summary>
		''' The end date is exclusive and the step is one day. For example, a start of Jan 1 00:00
		''' and an end of Jan 4 00:00 add Jan 1, 2 and 3. An end at or before the start adds
		''' nothing. If one Add throws, the days already added stay in the list.
		''' </summary>
		Friend Sub Add(ByVal startDate As DateTime, ByVal endDate As DateTime)
			Dim d As DateTime = startDate
			While d < endDate
				Me.Add(d)
				d = d.AddDays(1)
			End While
		End Sub

		Friend Function Add(ByVal [date] As DateTime) As VisibleDay
			Dim newDay As VisibleDay = New VisibleDay(Me.m_dayView, [date])
			Me.Add(newDay)

			Return newDay
		End Function

		Friend Sub Add(ByVal visibleDayItem As VisibleDay)

			' Don't allow more than maxDates.
			Dim maxVisibleDays As Integer = Me.DayView.MaximumVisibleDaysResolved
			' A limit of zero or less means no limit. With a limit of 7 and 7 days already
			' present, the next Add throws before anything is changed.
			If maxVisibleDays > 0 AndAlso Me.Count >= maxVisibleDays Then
				Throw New InvalidOperationException(SR.GetString("LER_Exception_374", maxVisibleDays.ToString()))
			End If

			' A duplicate is detected through IndexOf, which compares each item's Date with =.
			If Me.Exists(visibleDayItem.Date) Then
				' Process only when the item is not already there.
				'
				Throw New InvalidOperationException(SR.GetString("LER_Exception_375", visibleDayItem.Date.ToShortDateString()))
			End If

			' hook into the event so the notifications bubble upwards
			' to the collection.
			'
			AddHandler visibleDayItem.SubObjectPropChanged, Me.SubObjectPropChangeHandler

			' The handler is attached before the item is stored, so the item is already wired when
			' the change notification below goes out.
			Me.InternalAdd(visibleDayItem)

			' notify
			Me.NotifyPropChange(PropertyIds.VisibleDays)
		End Sub

		Friend Sub Clear()
			' unhook from the prop change event.
			'
			Dim i As Integer
			For i = 0 To Me.Count - 1
				' Handlers are detached before InternalClear, while the items can still be reached
				' by index. The change notification fires even when the list was already empty.
				RemoveHandler Me.Item(i).SubObjectPropChanged, Me.SubObjectPropChangeHandler
			Next i

			Me.InternalClear()

			' notify
			Me.NotifyPropChange(PropertyIds.VisibleDays)
		End Sub

		Friend Sub RemoveAt(ByVal index As Integer)
			Me.Remove(Me.Item(index))
		End Sub

		Friend Overloads Sub Remove(ByVal value As VisibleDay)
			If value Is Nothing Then
				Return
			End If

			' unhook from the prop change event.
			'
			RemoveHandler value.SubObjectPropChanged, Me.SubObjectPropChangeHandler

			' the actual remove operation.
			'
			Me.InternalRemove(value)
			' A removed day is disposed, so callers must not use it afterwards. A Nothing argument
			' returns early and raises no notification.
			value.Dispose()

			' notify
			Me.NotifyPropChange(PropertyIds.VisibleDays, Nothing)
		End Sub

		Friend Function GetIndexOf(ByVal visibleDayItem As VisibleDay) As Integer
			Dim i As Integer
			For i = 0 To Me.Count - 1 Step 1
				' The match uses the item's Equals rather than its date; -1 means no match.
				If Me.Item(i).Equals(visibleDayItem) Then
					Return i
				End If
			Next i

			' coudl not find a matching element.
			'
			Return -1
		End Function

		<BrowsableAttribute(False), EditorBrowsableAttribute(EditorBrowsableState.Advanced), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
		Friend ReadOnly Property FirstVisibleDay() As VisibleDay
			Get
				' The collection must be non-empty for this and LastVisibleDay.
				Return Me.Item(0)
			End Get
		End Property

		<BrowsableAttribute(False), EditorBrowsableAttribute(EditorBrowsableState.Advanced), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
		Friend ReadOnly Property LastVisibleDay() As VisibleDay
			Get
				Return Me.Item(Me.Count - 1)
			End Get
		End Property

		Default Public ReadOnly Property Item(ByVal [date] As DateTime) As VisibleDay
			Get
				Dim i As Integer
				For i = 0 To Me.Count - 1
					' This is a linear scan that returns Nothing when no item's Date equals the
					' argument.
					If Me.Item(i).Date = [date] Then
						Return Me.Item(i)
					End If
				Next i

				Return Nothing
			End Get
		End Property

		Public Function Exists(ByVal [date] As DateTime) As Boolean
			' Any index of 0 or more counts as found.
			Return Me.IndexOf([date]) > -1
		End Function

		Public Shadows Function GetEnumerator() As VisibleDayEnumerator
			' Shadows the base method so that For Each yields a typed enumerator.
			Return New VisibleDayEnumerator(Me)
		End Function

		Public Function IndexOf(ByVal [date] As DateTime) As Integer
			Dim i As Integer, itemCount As Integer = Me.Count
			For i = 0 To itemCount - 1
				If Me.Item(i).Date = [date] Then
					Return i
				End If
			Next i

			' return negative if not found
			'
			Return -1
		End Function

		Public Shadows Sub CopyTo(ByVal array As VisibleDay(), ByVal index As Integer)
			MyBase.CopyTo(array, index)
		End Sub

	End Class

	Public Class VisibleDayEnumerator
		Inherits Infragistics.Shared.DisposableObjectEnumeratorBase

		Friend Sub New(ByVal VisibleDays As VisibleDaysCollection)
			MyBase.New(VisibleDays)
		End Sub

		Public Shadows ReadOnly Property Current() As VisibleDay
			Get
				' The base IEnumerator.Current result is cast, so each element is returned as a
				' VisibleDay.
				Return CType(DirectCast(Me, IEnumerator).Current, VisibleDay)
			End Get
		End Property


	End Class


End Namespace
