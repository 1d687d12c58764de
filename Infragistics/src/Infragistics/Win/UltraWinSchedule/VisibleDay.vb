Imports Infragistics.Win.UltraWinSchedule.DayView
Imports Infragistics.Win.UltraWinSchedule
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinSchedule
	' SSP 7/7/04 UWCCal V4 - UltraWinCalendar
	' This entire class is new addition. It basically represents items that are displayed 
	' in the DayView.
	'
	Public Class VisibleDay
		Inherits SubObjectBase
		Implements ISelectableItem
#Region "Member Variables"

		' SSP 1/19/05 BR01869
		' Changed the type of date member variable to DateTime.
		'
		Private dateValue As DateTime

		''' <summary>
		''' The control that owns this day; appointments, Day and the selection state are all read
		''' through it.
		''' </summary>
		Private dayView As UltraDayView = Nothing
		Private textValue As String = String.Empty

#End Region

		Friend Sub New(ByVal dayView As UltraDayView, ByVal [date] As DateTime)
			Me.dayView = dayView
			Me.dateValue = [date]
		End Sub

#Region "Methods"

		''' <summary>
		''' Uses only the time slot's start and end times; the date comes from this day.
		''' </summary>
		Public Function GetAppointments(ByVal timeSlot As TimeSlot) As AppointmentsSubsetCollection
			Return Me.GetAppointments(timeSlot.StartTime, timeSlot.EndTime)
		End Function

		Public Function GetAppointments(ByVal startTime As DateTime, ByVal endTime As DateTime) As AppointmentsSubsetCollection
			' RBB reversed the Date and startTime parameters to the DateTime constructor.
			Dim calendarStart As DateTime, calendarEnd As DateTime
			' Only the hour and minute of each time are used, placed on this day's date, with
			' seconds dropped. A reversed range is swapped: start 14:30 and end 09:15 become 09:15
			' to 14:30. An end time of 00:00 falls at the start of this same day, so it gets
			' swapped in front.
			If startTime <= endTime Then
				calendarStart = New DateTime(Me.dateValue.Year, Me.dateValue.Month, Me.dateValue.Day, startTime.Hour, startTime.Minute, 0)
				calendarEnd = New DateTime(Me.dateValue.Year, Me.dateValue.Month, Me.dateValue.Day, endTime.Hour, endTime.Minute, 0)
				' An end on a later date, such as midnight after the last time slot, ends on the
				' following day.
				If endTime.Date > startTime.Date Then
					calendarEnd = calendarEnd.AddDays(1)
				End If
			Else
				calendarStart = New DateTime(Me.dateValue.Year, Me.dateValue.Month, Me.dateValue.Day, endTime.Hour, endTime.Minute, 0)
				calendarEnd = New DateTime(Me.dateValue.Year, Me.dateValue.Month, Me.dateValue.Day, startTime.Hour, startTime.Minute, 0)
			End If
			Return New AppointmentsSubsetCollection(Me.dayView.CalendarInfo, calendarStart, calendarEnd, False)
		End Function

#End Region

#Region "Properties"

		<System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property Control() As UltraDayView

			Get

				Return Me.dayView
			End Get

		End Property

		<LocalizedCategory("LC_Data"), LocalizedDescription("LD_VisibleDay_P_Day"), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property Day() As Day

			Get

				Return Me.Control.CalendarInfo.GetDay(Me.dateValue, True)
			End Get

		End Property

		' SSP 1/19/05 BR01869
		' Changed the type of date member variable to DateTime.
		'
		<LocalizedCategory("LC_Data"), LocalizedDescription("LD_VisibleDay_P_Date"), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property [Date]() As DateTime

			Get

				Return Me.dateValue
			End Get

		End Property


		<LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_VisibleDay_P_Text"), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
		Public Property Text() As String
			Get
				Return Me.textValue
			End Get

			Set(ByVal Value As String)
				' Only a real change dirties the header and raises a notification. Setting Nothing
				' while the text is empty counts as a change.
				If Not String.Equals(Value, Me.textValue) Then
					Me.textValue = Value

					Dim headerElem As Infragistics.Win.UltraWinSchedule.DayView.DayHeaderUIElement = Me.HeaderUIElement
					If headerElem IsNot Nothing Then
						headerElem.DirtyChildElements(True)
					End If

					Me.NotifyPropChange(PropertyIds.Text)
				End If
			End Set

		End Property


		''' <summary>
		''' Contains a day's header elements.
		''' </summary>
		Friend ReadOnly Property HeaderUIElement() As Infragistics.Win.UltraWinSchedule.DayView.DayHeaderUIElement
			Get
				' Check if the element tree is created
				'
				If Me.Control.UIElement Is Nothing Then
					' Nothing until the control's element tree exists, so callers must check for
					' Nothing.
					Return Nothing
				End If

				' Otherwise try getting the UIElements for this day
				'
				Return TryCast(Me.Control.UIElement.GetDescendant(GetType(Infragistics.Win.UltraWinSchedule.DayView.DayHeaderUIElement), Me), Infragistics.Win.UltraWinSchedule.DayView.DayHeaderUIElement)
			End Get
		End Property

#End Region


#Region "ISelectableItem Members"

		Private ReadOnly Property IsSelectable() As Boolean Implements Infragistics.Shared.ISelectableItem.IsSelectable
			Get
				Return True
			End Get
		End Property

		Private ReadOnly Property IsTabStop() As Boolean Implements Infragistics.Shared.ISelectableItem.IsTabStop
			' SSP 1/12/07 BR19245
			' Change IsTabStop to return true since VisibleDay is embeddable element. 
			' Making it return true will cause an appropriate SelectCue 
			' to be shown for visible day and note.
			'
			Get
				Return True
			End Get
		End Property

		Private ReadOnly Property IsDraggable() As Boolean Implements Infragistics.Shared.ISelectableItem.IsDraggable
			Get
				Return False
			End Get
		End Property

		Private ReadOnly Property IsSelected() As Boolean Implements Infragistics.Shared.ISelectableItem.IsSelected
			Get
				' Selection is looked up by date, not by this instance.
				Return Me.dayView.SelectedVisibleDays.Exists(Me.Date)
			End Get
		End Property

#End Region
	End Class

End Namespace
