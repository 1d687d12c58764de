' Part of UltraWinSchedule's UltraDayView (UltraDayView*.vb) that its files call but do not declare: the time slots of
' the additional time zone, how many slots the first hour holds, the default time slot border colours, whether an
' appointment fills its time slots exactly, and the drag of appointments over the time slots. Written from the
' callers in UltraDayView*.vb and DayView/*.vb.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinSchedule

    Partial Public Class UltraDayView

        ''' <summary>The time slots as the additional time zone shows them (the same slots, at its clock time).</summary>
        Friend ReadOnly Property TimeSlotsAdditionalTimeZone() As TimeSlotsCollection
            Get
                If Me._timeSlotsAdditionalTimeZone Is Nothing Then
                    Dim localOffset As TimeSpan = TimeZone.CurrentTimeZone.GetUtcOffset(DateTime.Today)
                    Me._timeSlotsAdditionalTimeZone = New TimeSlotsCollection(Me, Me.TimeSlotInterval, Me.AdditionalTimeZoneUtcOffset.Subtract(localOffset))
                End If
                Return Me._timeSlotsAdditionalTimeZone
            End Get
        End Property

        ''' <summary>How many of the (main) time slots start in the hour of the first one.</summary>
        Friend ReadOnly Property TimeSlotsInFirstHour() As Integer
            Get
                Return Me.GetTimeSlotsInFirstHour(False)
            End Get
        End Property

        ''' <summary>How many time slots start in the hour of the first one, in the main or the additional time zone's slots.</summary>
        Friend Function GetTimeSlotsInFirstHour(ByVal additionalTimeZone As Boolean) As Integer
            Dim slots As TimeSlotsCollection = If(additionalTimeZone, Me.TimeSlotsAdditionalTimeZone, Me.TimeSlots)
            If slots Is Nothing OrElse slots.Count = 0 Then Return 0
            Dim first As DateTime = slots(0).StartTime
            Dim count As Integer = 0
            For i As Integer = 0 To slots.Count - 1
                Dim t As DateTime = slots(i).StartTime
                If t.Hour <> first.Hour OrElse t.Date <> first.Date Then Exit For
                count += 1
            Next
            Return Math.Max(1, count)
        End Function

        ''' <summary>The border colour of a working hour's time slot in the view style.</summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property DefaultWorkingHourTimeSlotBorderColor() As Color
            Get
                Select Case Me.CalendarLook.ViewStyle
                    Case ViewStyle.Office2003
                        Return Color.FromArgb(246, 219, 162)
                    Case ViewStyle.VisualStudio2005
                        Return SystemColors.ControlDark
                    Case Else
                        Return Color.FromArgb(255, 239, 156)
                End Select
            End Get
        End Property

        ''' <summary>The border colour of a time slot outside the working hours in the view style.</summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property DefaultNonWorkingHourTimeSlotBorderColor() As Color
            Get
                Select Case Me.CalendarLook.ViewStyle
                    Case ViewStyle.Office2003
                        Return Color.FromArgb(243, 228, 177)
                    Case ViewStyle.VisualStudio2005
                        Return SystemColors.ControlDark
                    Case Else
                        Return Color.FromArgb(165, 165, 0)
                End Select
            End Get
        End Property

        ''' <summary>Whether the appointment starts and ends on time slot boundaries (so its times need not be written on it).</summary>
        Friend Function DoesAppointmentFillTimeSlotsCompletely(ByVal appointment As Appointment) As Boolean
            If appointment Is Nothing Then Return False
            Dim minutes As Integer = CInt(Me.TimeSlotInterval)
            If minutes <= 0 Then Return False
            Dim offsetMinutes As Double = 0
            If Me.CalendarInfo IsNot Nothing Then offsetMinutes = Me.CalendarInfo.LogicalDayOffset.TotalMinutes
            Return IsOnSlotBoundary(appointment.StartDateTime, minutes, offsetMinutes) AndAlso IsOnSlotBoundary(appointment.EndDateTime, minutes, offsetMinutes)
        End Function

        Private Shared Function IsOnSlotBoundary(ByVal time As DateTime, ByVal minutes As Integer, ByVal offsetMinutes As Double) As Boolean
            If time.Second <> 0 OrElse time.Millisecond <> 0 Then Return False
            Dim m As Double = time.TimeOfDay.TotalMinutes - offsetMinutes
            If m < 0 Then m += 24 * 60
            Return CInt(m) Mod minutes = 0
        End Function

        ''' <summary>
        ''' Moves the dragged appointments to the time slot nearest the mouse: each keeps its distance in time from the
        ''' slot the drag began on, and its length (an all day event dragged out of the all day event area takes one
        ''' slot). With grouping they move to the owner of the day under the mouse.
        ''' </summary>
        Private Sub DragAppointmentsToTimeSlot(ByVal msginfo As MouseMessageInfo)
            Dim timeSlotElement As DayView.TimeSlotUIElement = Me.TimeSlotNearestPoint(New Point(msginfo.X, msginfo.Y), False)
            If timeSlotElement Is Nothing Then Return

            Dim dayElement As DayView.DayUIElement = TryCast(timeSlotElement.GetAncestor(GetType(DayView.DayUIElement)), DayView.DayUIElement)
            Dim dropOwner As Owner = Nothing
            If dayElement IsNot Nothing Then dropOwner = dayElement.Owner

            ' Appointments are not dragged into a locked owner.
            If Me._groupingStyle <> DayViewGroupingStyle.None AndAlso dropOwner IsNot Nothing AndAlso dropOwner.Locked Then Return

            ' Nothing to do while the mouse stays over the slot of the last move.
            Dim last As DayView.TimeSlotUIElement = Me._appointmentDragData.LastTimeSlot
            If Me._appointmentDragData.ReceivedInitialTimeSlotDrag AndAlso last IsNot Nothing AndAlso _
                last.StartDateTime = timeSlotElement.StartDateTime Then
                Dim lastDay As DayView.DayUIElement = TryCast(last.GetAncestor(GetType(DayView.DayUIElement)), DayView.DayUIElement)
                Dim lastOwner As Owner = If(lastDay Is Nothing, Nothing, lastDay.Owner)
                If lastOwner Is dropOwner Then Return
            End If
            Me._appointmentDragData.ReceivedInitialTimeSlotDrag = True

            Dim args As New CancelableAppointmentsEventArgs(Me.CalendarInfo.SelectedAppointments.SelectedAppointmentsArray)
            Me.FireEvent(DayViewEventIds.BeforeAppointmentsMoved, args)
            If args.Cancel OrElse Not Me.IsStateActive(UltraDayViewState.DraggingAppointments) Then Return

            Dim delta As TimeSpan = timeSlotElement.StartDateTime.Subtract(Me._appointmentDragData.OriginStartDateTime)
            Dim slotLength As TimeSpan = timeSlotElement.TimeSlot.TimeSpanned

            For Each obj As Object In Me.CalendarInfo.SelectedAppointments.All
                Dim appt As Appointment = TryCast(obj, Appointment)
                If appt Is Nothing OrElse appt.LockedResolved Then Continue For
                Dim info As AppointmentInfo = Me._appointmentDragData.GetAppointmentInfo(appt)
                If info Is Nothing Then Continue For

                If Me._groupingStyle <> DayViewGroupingStyle.None AndAlso dropOwner IsNot Nothing AndAlso appt.Owner IsNot dropOwner Then
                    appt.Owner = dropOwner
                End If

                Dim newStart As DateTime
                Dim duration As TimeSpan
                If info.OriginalDisplayInAllDayEventArea Then
                    ' Out of the all day event area: a timed appointment of one slot, on the day it is dropped on.
                    newStart = timeSlotElement.StartDateTime.Subtract(info.OriginalOffsetFromPrimaryAppointment)
                    duration = If(info.OriginalAllDayEvent, slotLength, info.OriginalEndDateTime.Subtract(info.OriginalStartDateTime))
                    appt.AllDayEvent = False
                Else
                    newStart = info.OriginalStartDateTime.Add(delta)
                    duration = info.OriginalEndDateTime.Subtract(info.OriginalStartDateTime)
                    If appt.AllDayEvent <> info.OriginalAllDayEvent Then appt.AllDayEvent = info.OriginalAllDayEvent
                End If

                appt.StartDateTime = newStart
                appt.EndDateTime = newStart.Add(duration)
                info.DatesAdjusted = True
            Next

            Me._appointmentDragData.LastTimeSlot = timeSlotElement
            ' Back over the all day event area, even on the same date, the appointments are made all day again.
            Me._appointmentDragData.LastAllDayEventAreaDragDate = DateTime.MinValue

            Me.ControlUIElement.DirtyChildElements(False)
            Me.ControlUIElement.Invalidate(True)

            Me.FireEvent(DayViewEventIds.AfterAppointmentsMoved, New AfterAppointmentsMovedEventArgs(Me.CalendarInfo.SelectedAppointments.SelectedAppointmentsArray))
        End Sub

    End Class

End Namespace
