' Stand-in for the control vendor's day view helper classes (AllDayEventManager and AllDayEvent,
' InPlaceApptEditManager, TimeSlotDescriptorAreaMetrics, SelectedTimeSlotRange, AppointmentResizeData,
' AppointmentDragData, AllDayEventResizeInfo, DayViewEventManager), which are not in the code base. Written from
' their callers in UltraDayView and the DayView elements; only the members they use.
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinSchedule

#Region "AllDayEventManager"

    ''' <summary>An all-day appointment or holiday as laid out in the all day event area: the visible days it
    ''' spans and the row it sits in.</summary>
    Friend Class AllDayEvent

        Friend ReadOnly EventReference As Object
        Friend StartDay As Integer
        Friend EndDay As Integer
        Friend Row As Integer
        Friend Height As Integer
        Friend ReadOnly StartTime As DateTime
        Friend ReadOnly EndTime As DateTime

        Friend Sub New(ByVal eventReference As Object, ByVal startTime As DateTime, ByVal endTime As DateTime)
            Me.EventReference = eventReference
            Me.StartTime = startTime
            Me.EndTime = endTime
        End Sub

        Friend Function IsDateInRange(ByVal [date] As DateTime) As Boolean
            Return [date].Date >= Me.StartTime.Date AndAlso [date].Date <= Me.EndTime.Date
        End Function

    End Class

    ''' <summary>Lays out the all-day appointments and holidays of the visible days in rows.</summary>
    Friend Class AllDayEventManager

        Private ReadOnly _dayView As UltraDayView
        Private _events As ArrayList
        Private _rowCount As Integer
        Private Const RowPadding As Integer = 2

        Friend Sub New(ByVal dayView As UltraDayView)
            Me._dayView = dayView
        End Sub

        ''' <summary>Set to lay the events out again on the next read.</summary>
        Friend Property Dirty() As Boolean
            Get
                Return Me._events Is Nothing
            End Get
            Set(ByVal value As Boolean)
                If value Then Me._events = Nothing
            End Set
        End Property

        Friend ReadOnly Property Events() As ArrayList
            Get
                Me.Verify()
                Return Me._events
            End Get
        End Property

        Private ReadOnly Property RowHeight() As Integer
            Get
                Return Me._dayView.Font.Height + 2 * RowPadding + 2
            End Get
        End Property

        Friend ReadOnly Property AllDayEventAreaHeight() As Integer
            Get
                Me.Verify()
                If Me._dayView.CalendarInfo Is Nothing OrElse Not Me._dayView.CalendarInfo.AllowAllDayEvents Then Return 0
                Return Math.Max(1, Me._rowCount) * Me.RowHeight + RowPadding
            End Get
        End Property

        Friend Function GetHeightOfPreceedingRows(ByVal row As Integer) As Integer
            Return row * Me.RowHeight
        End Function

        Private Sub Verify()
            If Me._events IsNot Nothing Then Return
            Me._events = New ArrayList()
            Me._rowCount = 0
            Dim days As VisibleDaysCollection = Me._dayView.VisibleDays
            If days Is Nothing OrElse days.Count = 0 OrElse Me._dayView.CalendarInfo Is Nothing Then Return
            Dim firstDate As DateTime = days(0).Date.Date
            Dim lastDate As DateTime = days(days.Count - 1).Date.Date
            Dim candidates As New ArrayList()
            For Each appt As Appointment In Me._dayView.CalendarInfo.GetAppointmentsInRange(firstDate, UltraCalendarInfo.ForceLatestTimeOfDay(lastDate))
                If appt.AllDayEvent OrElse appt.EndDateTime.Subtract(appt.StartDateTime).TotalDays >= 1 Then
                    candidates.Add(New AllDayEvent(appt, appt.StartDateTime, appt.EndDateTime))
                End If
            Next
            For Each h As Holiday In Me._dayView.CalendarInfo.Holidays
                If h.EndDate.Date >= firstDate AndAlso h.StartDate.Date <= lastDate Then
                    candidates.Add(New AllDayEvent(h, h.StartDate, h.EndDate))
                End If
            Next
            ' Each event takes the first row in which it overlaps no earlier event.
            Dim rowEnds As New List(Of Integer)()
            For Each e As AllDayEvent In candidates
                e.StartDay = Me.FindDayIndex(days, e.StartTime.Date, True)
                e.EndDay = Me.FindDayIndex(days, e.EndTime.Date, False)
                If e.StartDay < 0 OrElse e.EndDay < e.StartDay Then Continue For
                Dim row As Integer = 0
                While row < rowEnds.Count AndAlso rowEnds(row) >= e.StartDay
                    row += 1
                End While
                If row = rowEnds.Count Then rowEnds.Add(e.EndDay) Else rowEnds(row) = e.EndDay
                e.Row = row
                e.Height = Me.RowHeight
                Me._events.Add(e)
            Next
            Me._rowCount = rowEnds.Count
        End Sub

        Private Function FindDayIndex(ByVal days As VisibleDaysCollection, ByVal [date] As DateTime, ByVal first As Boolean) As Integer
            If first Then
                For i As Integer = 0 To days.Count - 1
                    If days(i).Date.Date >= [date] Then Return i
                Next
                Return -1
            End If
            For i As Integer = days.Count - 1 To 0 Step -1
                If days(i).Date.Date <= [date] Then Return i
            Next
            Return -1
        End Function

    End Class

#End Region

#Region "InPlaceApptEditManager"

    ''' <summary>Runs the in-place editing of an appointment's subject in the day view.</summary>
    Friend Class InPlaceApptEditManager

        Private ReadOnly _dayView As UltraDayView
        Private _appointment As Appointment
        Private _appointmentDate As DateTime
        Private _editInProgress As Boolean
        Private _editIsPending As Boolean
        Private _timer As Timer

        Friend Sub New(ByVal dayView As UltraDayView)
            Me._dayView = dayView
        End Sub

        Friend ReadOnly Property Appointment() As Appointment
            Get
                Return Me._appointment
            End Get
        End Property

        Friend ReadOnly Property AppointmentDate() As DateTime
            Get
                Return Me._appointmentDate
            End Get
        End Property

        Friend ReadOnly Property EditInProgress() As Boolean
            Get
                Return Me._editInProgress
            End Get
        End Property

        Friend ReadOnly Property EditIsPending() As Boolean
            Get
                Return Me._editIsPending
            End Get
        End Property

        Friend ReadOnly Property EditorDelayTimer() As Timer
            Get
                If Me._timer Is Nothing Then
                    Me._timer = New Timer()
                    Me._timer.Interval = SystemInformation.DoubleClickTime
                    AddHandler Me._timer.Tick, AddressOf Me.OnTimerTick
                End If
                Return Me._timer
            End Get
        End Property

        Private Sub OnTimerTick(ByVal sender As Object, ByVal e As EventArgs)
            Me._timer.Stop()
            If Me._editIsPending Then Me.StartEdit(Me._appointment, Me._appointmentDate, False)
        End Sub

        ''' <summary>Starts editing the appointment, or (delayed) arms the timer to start it after a double-click
        ''' interval.</summary>
        Friend Function StartEdit(ByVal appointment As Appointment, ByVal [date] As DateTime, ByVal delayed As Boolean, Optional ByVal selectAllText As Boolean = False) As Boolean
            If appointment Is Nothing OrElse appointment.LockedResolved Then Return False
            Me._appointment = appointment
            Me._appointmentDate = [date]
            If delayed Then
                Me._editIsPending = True
                Me.EditorDelayTimer.Start()
                Return True
            End If
            Me._editIsPending = False
            Dim args As New CancelableAppointmentEventArgs(appointment)
            Me._dayView.FireEvent(DayViewEventIds.BeforeAppointmentEdited, args)
            If args.Cancel Then
                Me._appointment = Nothing
                Return False
            End If
            Me._editInProgress = True
            Me._dayView.Invalidate()
            Return True
        End Function

        Friend Function StartEdit() As Boolean
            Return Me.StartEdit(Me._appointment, Me._appointmentDate, False)
        End Function

        ''' <summary>Ends the current edit; when saving, the edited text becomes the subject.</summary>
        Friend Sub EndCurrentEdit(ByVal saveChanges As Boolean)
            If Me._timer IsNot Nothing Then Me._timer.Stop()
            Me._editIsPending = False
            If Not Me._editInProgress Then Return
            Me._editInProgress = False
            Dim appt As Appointment = Me._appointment
            Me._appointment = Nothing
            If saveChanges AndAlso appt IsNot Nothing Then
                Me._dayView.FireEvent(DayViewEventIds.AfterAppointmentEdited, New AppointmentEventArgs(appt))
            End If
            Me._dayView.Invalidate()
        End Sub

        Friend Sub EnsureFontFitsInEditor(ByVal appearance As AppearanceData, ByVal element As UIElement)
        End Sub

        Friend Sub OnDispose()
            If Me._timer IsNot Nothing Then
                Me._timer.Dispose()
                Me._timer = Nothing
            End If
        End Sub

    End Class

#End Region

#Region "TimeSlotDescriptorAreaMetrics"

    ''' <summary>The measures of the time slot descriptor (hour labels) area of a day view.</summary>
    Friend Class TimeSlotDescriptorAreaMetrics

        Private ReadOnly _dayView As UltraDayView
        Friend HeightDirty As Boolean = True
        Friend WidthDirty As Boolean = True
        Private _width As Integer
        Private _height As Integer
        Private _hourSize As Size
        Private _minuteSize As Size
        Friend Const DividerLineEdgePadding As Integer = 2

        Friend Sub New(ByVal dayView As UltraDayView)
            Me._dayView = dayView
        End Sub

        Private Sub Verify()
            If Not Me.WidthDirty AndAlso Not Me.HeightDirty Then Return
            Using hourFont As New Font(Me._dayView.Font.FontFamily, Me._dayView.Font.Size * 1.6F)
                Me._hourSize = TextRenderer.MeasureText("88", hourFont)
            End Using
            Me._minuteSize = TextRenderer.MeasureText("88", Me._dayView.Font)
            Me._width = Me._hourSize.Width + Me._minuteSize.Width + 4 * DividerLineEdgePadding
            Me._height = Math.Max(Me._hourSize.Height, Me._minuteSize.Height)
            Me.WidthDirty = False
            Me.HeightDirty = False
        End Sub

        Friend ReadOnly Property Width() As Integer
            Get
                Me.Verify()
                Return Me._width
            End Get
        End Property

        Friend ReadOnly Property ContainerWidth() As Integer
            Get
                Return Me.Width
            End Get
        End Property

        ''' <summary>The height of the area the time slots (and their descriptors) have: the control's less its heading area.</summary>
        Friend ReadOnly Property Height() As Integer
            Get
                Me.Verify()
                Dim controlElement As UIElement = Me._dayView.UIElement
                If controlElement Is Nothing Then Return Me._height
                Return Math.Max(Me._height, controlElement.RectInsideBorders.Height - Me._dayView.HeadingAreaHeight)
            End Get
        End Property

        Friend ReadOnly Property HourSize() As Size
            Get
                Me.Verify()
                Return Me._hourSize
            End Get
        End Property

        Friend ReadOnly Property MinuteSize() As Size
            Get
                Me.Verify()
                Return Me._minuteSize
            End Get
        End Property

        Friend ReadOnly Property ShortDividerLineLength() As Integer
            Get
                Return Me.MinuteSize.Width + DividerLineEdgePadding
            End Get
        End Property

    End Class

#End Region

#Region "SelectedTimeSlotRange"

    ''' <summary>The selected range of time slots of a day view: start and end date/time (the end inclusive, the
    ''' start of the last selected slot) as ordered, and as the user selected them.</summary>
    Public Class SelectedTimeSlotRange

        Private ReadOnly _dayView As UltraDayView
        Private _startAsSelected As DateTime
        Private _endAsSelected As DateTime
        Private _selectionDateStart As DateTime
        Private _selectionDateEnd As DateTime
        Private _hasSelectionDate As Boolean

        Friend Sub New(ByVal dayView As UltraDayView, ByVal startDateTime As DateTime, ByVal endDateTime As DateTime)
            Me._dayView = dayView
            Me.SetRange(startDateTime, endDateTime)
        End Sub

        Friend Sub SetRange(ByVal startDateTime As DateTime, ByVal endDateTime As DateTime)
            Me._startAsSelected = startDateTime
            Me._endAsSelected = endDateTime
        End Sub

        Public ReadOnly Property StartDateTime() As DateTime
            Get
                If Me._startAsSelected <= Me._endAsSelected Then Return Me._startAsSelected
                Return Me._endAsSelected
            End Get
        End Property

        Public ReadOnly Property EndDateTime() As DateTime
            Get
                If Me._startAsSelected <= Me._endAsSelected Then Return Me._endAsSelected
                Return Me._startAsSelected
            End Get
        End Property

        Friend ReadOnly Property StartDateTimeAsSelectedByUser() As DateTime
            Get
                Return Me._startAsSelected
            End Get
        End Property

        Friend ReadOnly Property EndDateTimeAsSelectedByUser() As DateTime
            Get
                Return Me._endAsSelected
            End Get
        End Property

        Private Function SlotIndex(ByVal time As DateTime) As Integer
            If Me._dayView Is Nothing Then Return -1
            Return Me._dayView.TimeSlots.GetTimeSlotFromTime(time)
        End Function

        Friend ReadOnly Property StartDateTimeSlotIndex() As Integer
            Get
                Return Me.SlotIndex(Me.StartDateTime)
            End Get
        End Property

        Friend ReadOnly Property EndDateTimeSlotIndex() As Integer
            Get
                Return Me.SlotIndex(Me.EndDateTime)
            End Get
        End Property

        Friend ReadOnly Property StartDateTimeSlotIndexAsSelectedByUser() As Integer
            Get
                Return Me.SlotIndex(Me._startAsSelected)
            End Get
        End Property

        Friend ReadOnly Property EndDateTimeSlotIndexAsSelectedByUser() As Integer
            Get
                Return Me.SlotIndex(Me._endAsSelected)
            End Get
        End Property

        Friend ReadOnly Property HasSelectionDate() As Boolean
            Get
                Return Me._hasSelectionDate
            End Get
        End Property

        Friend ReadOnly Property SelectionDateStart() As DateTime
            Get
                Return Me._selectionDateStart
            End Get
        End Property

        Friend ReadOnly Property SelectionDateEnd() As DateTime
            Get
                Return Me._selectionDateEnd
            End Get
        End Property

        Friend Sub SetSelectionDate(ByVal startDate As DateTime, Optional ByVal endDate As DateTime = Nothing)
            If endDate = Nothing Then endDate = startDate
            Me._selectionDateStart = startDate
            Me._selectionDateEnd = endDate
            Me._hasSelectionDate = True
        End Sub

        ''' <summary>Moves the range by whole days, keeping its times.</summary>
        Friend Sub OffsetStartAndEndDates(ByVal days As Integer)
            Me._startAsSelected = Me._startAsSelected.AddDays(days)
            Me._endAsSelected = Me._endAsSelected.AddDays(days)
        End Sub

        Friend Function Clone() As SelectedTimeSlotRange
            Dim r As New SelectedTimeSlotRange(Me._dayView, Me._startAsSelected, Me._endAsSelected)
            r._selectionDateStart = Me._selectionDateStart
            r._selectionDateEnd = Me._selectionDateEnd
            r._hasSelectionDate = Me._hasSelectionDate
            Return r
        End Function

    End Class

#End Region

#Region "Drag and resize data"

    ''' <summary>The dates, all-day flag and owner an appointment had when a drag began.</summary>
    Friend Class AppointmentInfo
        Friend ReadOnly Appt As Appointment
        Friend ReadOnly OriginalStartDateTime As DateTime
        Friend ReadOnly OriginalEndDateTime As DateTime
        Friend ReadOnly OriginalAllDayEvent As Boolean
        Friend ReadOnly OriginalOwner As Owner
        ''' <summary>Whether the appointment showed in the all day event area when the drag began.</summary>
        Friend ReadOnly OriginalDisplayInAllDayEventArea As Boolean
        ''' <summary>Whole days from this appointment's start date to the start date of the appointment the drag began on.</summary>
        Friend ReadOnly OriginalOffsetFromPrimaryAppointment As TimeSpan
        ''' <summary>Set once the drag has moved the appointment.</summary>
        Friend DatesAdjusted As Boolean

        Friend Sub New(ByVal appt As Appointment)
            Me.New(appt, Nothing, Nothing)
        End Sub

        Friend Sub New(ByVal appt As Appointment, ByVal dayView As UltraDayView, ByVal primaryAppointment As Appointment)
            Me.Appt = appt
            Me.OriginalStartDateTime = appt.StartDateTime
            Me.OriginalEndDateTime = appt.EndDateTime
            Me.OriginalAllDayEvent = appt.AllDayEvent
            Me.OriginalOwner = appt.Owner
            If dayView IsNot Nothing Then
                Me.OriginalDisplayInAllDayEventArea = dayView.DisplayAppointmentInAllDayEventArea(appt)
            Else
                Me.OriginalDisplayInAllDayEventArea = appt.AllDayEvent
            End If
            If primaryAppointment IsNot Nothing Then
                Me.OriginalOffsetFromPrimaryAppointment = primaryAppointment.StartDateTime.Date.Subtract(appt.StartDateTime.Date)
            End If
        End Sub
    End Class

    ''' <summary>State of an appointment resize by mouse in the day view.</summary>
    Friend Class AppointmentResizeData

        Friend Appointment As Appointment
        Friend Resizing As Boolean
        Friend ResizingFromBottom As Boolean
        Friend OriginalAppointmentStartTime As DateTime
        Friend OriginalAppointmentEndTime As DateTime
        Friend PivotTimeSlotOverallPosition As Integer
        Friend LastTotalTimeSlotsSpanned As Integer

        Friend Sub StartResize(ByVal resizingFromBottom As Boolean, ByVal appointment As Appointment, ByVal pivotTimeSlotOverallPosition As Integer)
            Me.Appointment = appointment
            Me.Resizing = True
            Me.ResizingFromBottom = resizingFromBottom
            Me.OriginalAppointmentStartTime = appointment.StartDateTime
            Me.OriginalAppointmentEndTime = appointment.EndDateTime
            Me.PivotTimeSlotOverallPosition = pivotTimeSlotOverallPosition
            Me.LastTotalTimeSlotsSpanned = 0
        End Sub

        Friend Sub EndResize()
            Me.Resizing = False
            Me.Appointment = Nothing
        End Sub

    End Class

    ''' <summary>State of an appointment drag in the day view: where it started and the appointments dragged.</summary>
    Friend Class AppointmentDragData

        Private ReadOnly _dayView As UltraDayView
        Friend ReadOnly PrimaryAppointment As Appointment
        Friend ReadOnly OriginStartDateTime As DateTime
        Friend ReadOnly OriginEndDateTime As DateTime
        Friend ReadOnly OriginOwner As Owner
        Friend LastTimeSlot As DayView.TimeSlotUIElement
        Friend LastAllDayEventAreaDragDate As DateTime = DateTime.MinValue
        Friend ReceivedInitialTimeSlotDrag As Boolean
        Friend ReadOnly DuplicatedAppointments As New ArrayList()
        Friend ReadOnly HoldAppointmentInfo As New ArrayList()

        Friend Sub New(ByVal dayView As UltraDayView, ByVal primaryAppointment As Appointment, ByVal originStart As DateTime, ByVal originEnd As DateTime, ByVal originOwner As Owner)
            Me._dayView = dayView
            Me.PrimaryAppointment = primaryAppointment
            Me.OriginStartDateTime = originStart
            Me.OriginEndDateTime = originEnd
            Me.OriginOwner = originOwner
            If dayView.CalendarInfo IsNot Nothing Then
                For Each appt As Appointment In dayView.CalendarInfo.SelectedAppointments
                    Me.HoldAppointmentInfo.Add(New AppointmentInfo(appt, dayView, primaryAppointment))
                Next
            End If
        End Sub

        Friend Function GetAppointmentInfo(ByVal appt As Appointment) As AppointmentInfo
            For Each info As AppointmentInfo In Me.HoldAppointmentInfo
                If info.Appt.IsSameAppointment(appt) Then Return info
            Next
            Return Nothing
        End Function

        Public Overrides Function ToString() As String
            Return String.Format("{0} {1:g}-{2:g}", If(Me.PrimaryAppointment Is Nothing, "", Me.PrimaryAppointment.Subject), Me.OriginStartDateTime, Me.OriginEndDateTime)
        End Function

    End Class

#End Region

End Namespace

Namespace Infragistics.Win.UltraWinSchedule.DayView

    Public Enum ResizeDirection
        Undefined
        Left
        Right
    End Enum

    ''' <summary>State of an all-day event resize by mouse: the appointment, the edge being dragged, the day the
    ''' mouse was last over, and the dates to put back if the resize is cancelled.</summary>
    Friend Class AllDayEventResizeInfo

        Friend ReadOnly AppointmentBeingResized As Appointment
        Friend ReadOnly Direction As ResizeDirection
        Friend LastResizeDate As DateTime
        Private ReadOnly _originalStart As DateTime
        Private ReadOnly _originalEnd As DateTime

        Friend Sub New(ByVal appointment As Appointment, ByVal direction As ResizeDirection)
            Me.AppointmentBeingResized = appointment
            Me.Direction = direction
            Me._originalStart = appointment.StartDateTime
            Me._originalEnd = appointment.EndDateTime
        End Sub

        Friend ReadOnly Property IsLeftResize() As Boolean
            Get
                Return Me.Direction = ResizeDirection.Left
            End Get
        End Property

        Friend ReadOnly Property IsRightResize() As Boolean
            Get
                Return Me.Direction = ResizeDirection.Right
            End Get
        End Property

        Friend Sub RestoreOriginalAppointmentInfo()
            Me.AppointmentBeingResized.SetDateProperties(Me._originalStart, Me._originalEnd, True)
        End Sub

    End Class

End Namespace

Namespace Infragistics.Win.UltraWinSchedule

    ''' <summary>Typed wrapper over EventManagerBase for the day view's events (DayViewEventIds as indexes).</summary>
    Public Class DayViewEventManager
        Inherits EventManagerBase

        Private ReadOnly _dayView As UltraDayView

        Friend Sub New(ByVal owningControl As UltraDayView)
            MyBase.New(System.Enum.GetValues(GetType(DayViewEventIds)).Length)
            Me._dayView = owningControl
        End Sub

        Public ReadOnly Property DayView() As UltraDayView
            Get
                Return Me._dayView
            End Get
        End Property

        Public Overloads Function InProgress(ByVal eventid As DayViewEventIds) As Boolean
            Return MyBase.InProgress(CInt(eventid))
        End Function

        Public Overloads Function IsEnabled(ByVal eventid As DayViewEventIds) As Boolean
            Return MyBase.IsEnabled(CInt(eventid))
        End Function

        Public Overloads Sub SetEnabled(ByVal eventid As DayViewEventIds, ByVal enabled As Boolean)
            MyBase.SetEnabled(CInt(eventid), enabled)
        End Sub

        Friend Overloads Sub IncrementInProgress(ByVal eventid As DayViewEventIds)
            MyBase.IncrementInProgress(CInt(eventid))
        End Sub

        Friend Overloads Sub DecrementInProgress(ByVal eventid As DayViewEventIds)
            MyBase.DecrementInProgress(CInt(eventid))
        End Sub

        Public Function CanFireEvent(ByVal eventid As DayViewEventIds) As Boolean
            Return Me.IsEnabled(eventid)
        End Function

    End Class

End Namespace
