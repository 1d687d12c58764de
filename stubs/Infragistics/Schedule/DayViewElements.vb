' Stand-in for the control vendor's day view elements that no file holds (the group and heading areas, the day
' column with its time slots and appointments, the all-day event, the hour label and the group scroll button) and
' the place of the calendar combo's drop down button. Written from their callers in the DayView and CalendarCombo
' elements and UltraDayView; they lay out the elements the files hold and paint plainly.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinSchedule.DayView

    ''' <summary>A group of day view columns (a date within an owner, or an owner within a date): its day
    ''' headers, all day event area and day columns.</summary>
    Public Class GroupUIElement
        Inherits UIElement

        Private ReadOnly _dayView As UltraDayView
        Private _firstColumnDate As DateTime
        Private _firstColumnOwner As Owner

        Friend Sub New(ByVal parent As UIElement, ByVal dayView As UltraDayView, ByVal firstColumnDate As DateTime, ByVal firstColumnOwner As Owner)
            MyBase.New(parent)
            Me._dayView = dayView
            Me.Initialize(firstColumnDate, firstColumnOwner)
        End Sub

        Friend Sub Initialize(ByVal firstColumnDate As DateTime, ByVal firstColumnOwner As Owner)
            Me._firstColumnDate = firstColumnDate
            Me._firstColumnOwner = firstColumnOwner
        End Sub

        Friend ReadOnly Property FirstColumnDate() As DateTime
            Get
                Return Me._firstColumnDate
            End Get
        End Property

        Friend ReadOnly Property FirstColumnOwner() As Owner
            Get
                Return Me._firstColumnOwner
            End Get
        End Property

        ''' <summary>The in-view column the group starts with.</summary>
        Friend ReadOnly Property FirstColumn() As InViewColumn
            Get
                For Each column As InViewColumn In Me._dayView.InViewColumns
                    If column.Date.Date = Me._firstColumnDate.Date AndAlso column.Owner Is Me._firstColumnOwner Then Return column
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>The day headers and all day events on top, the day columns below.</summary>
        Protected Overrides Sub PositionChildElements()
            Dim old As UIElementsCollection = Me.ChildElements
            Me.childElementsCollection = Nothing
            Dim rect As Rectangle = Me.RectInsideBorders
            Dim headingHeight As Integer = Math.Min(rect.Height, Me._dayView.HeadingAreaHeight)
            Dim heading As HeadingAreaUIElement = TryCast(UIElement.ExtractExistingElement(old, GetType(HeadingAreaUIElement), True), HeadingAreaUIElement)
            If heading Is Nothing Then heading = New HeadingAreaUIElement(Me)
            heading.Rect = New Rectangle(rect.X, rect.Y, rect.Width, headingHeight)
            Me.ChildElements.Add(heading)
            Dim dayArea As DayAreaUIElement = TryCast(UIElement.ExtractExistingElement(old, GetType(DayAreaUIElement), True), DayAreaUIElement)
            If dayArea Is Nothing Then dayArea = New DayAreaUIElement(Me)
            dayArea.Rect = New Rectangle(rect.X, rect.Y + headingHeight, rect.Width, Math.Max(0, rect.Height - headingHeight))
            Me.ChildElements.Add(dayArea)
        End Sub

    End Class

    ''' <summary>The heading of the day columns: the day headers, then the all day event area.</summary>
    Public Class HeadingAreaUIElement
        Inherits UIElement

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

        Protected Overrides Sub PositionChildElements()
            Dim view As UltraDayView = CType(Me.Control, UltraDayView)
            Dim old As UIElementsCollection = Me.ChildElements
            Me.childElementsCollection = Nothing
            Dim rect As Rectangle = Me.RectInsideBorders
            Dim headerHeight As Integer = Math.Min(rect.Height, view.DayHeaderHeight)
            Dim headers As DayHeaderAreaUIElement = TryCast(UIElement.ExtractExistingElement(old, GetType(DayHeaderAreaUIElement), True), DayHeaderAreaUIElement)
            If headers Is Nothing Then headers = New DayHeaderAreaUIElement(Me)
            headers.Rect = New Rectangle(rect.X, rect.Y, rect.Width, headerHeight)
            Me.ChildElements.Add(headers)
            Dim allDayHeight As Integer = rect.Height - headerHeight
            If allDayHeight > 0 Then
                Dim allDay As AllDayEventAreaUIElement = TryCast(UIElement.ExtractExistingElement(old, GetType(AllDayEventAreaUIElement), True), AllDayEventAreaUIElement)
                If allDay Is Nothing Then allDay = New AllDayEventAreaUIElement(Me)
                allDay.Rect = New Rectangle(rect.X, rect.Y + headerHeight, rect.Width, allDayHeight)
                Me.ChildElements.Add(allDay)
            End If
        End Sub

    End Class

    ''' <summary>A day column of the day view: the visible time slots of one date (and owner) and the
    ''' appointments over them.</summary>
    Public Class DayUIElement
        Inherits UIElement

        Private _date As DateTime
        Private _owner As Owner
        Friend IsFirstVisibleDay As Boolean

        Friend Sub New(ByVal parent As UIElement, ByVal isFirstVisibleDay As Boolean, ByVal [date] As DateTime, ByVal owner As Owner)
            MyBase.New(parent)
            Me.IsFirstVisibleDay = isFirstVisibleDay
            Me.Initialize([date], owner)
        End Sub

        Friend Sub Initialize(ByVal [date] As DateTime, ByVal owner As Owner)
            Me._date = [date].Date
            Me._owner = owner
            Me.PrimaryContext = [date].Date
        End Sub

        Private ReadOnly Property DayView() As UltraDayView
            Get
                Return CType(Me.Control, UltraDayView)
            End Get
        End Property

        Public ReadOnly Property [Date]() As DateTime
            Get
                Return Me._date
            End Get
        End Property

        Public ReadOnly Property Owner() As Owner
            Get
                Return Me._owner
            End Get
        End Property

        Friend ReadOnly Property VisibleDay() As VisibleDay
            Get
                For Each vd As VisibleDay In Me.DayView.VisibleDays
                    If vd.Date.Date = Me._date Then Return vd
                Next
                Return Nothing
            End Get
        End Property

        Friend Function IsXCoordinateInElement(ByVal x As Integer) As Boolean
            Return x >= Me.Rect.Left AndAlso x < Me.Rect.Right
        End Function

        ''' <summary>A time slot element per visible slot, then the day's appointments over the slots they cover
        ''' (side by side where they overlap).</summary>
        Protected Overrides Sub PositionChildElements()
            Dim view As UltraDayView = Me.DayView
            Dim old As UIElementsCollection = Me.ChildElements
            Me.childElementsCollection = Nothing
            Dim rect As Rectangle = Me.RectInsideBorders
            Dim slotHeight As Integer = Math.Max(1, view.TimeSlotHeight)
            Dim first As Integer = view.FirstVisibleTimeSlotIndex
            Dim last As Integer = Math.Min(view.TimeSlots.Count - 1, first + (rect.Height + slotHeight - 1) \ slotHeight)
            For i As Integer = first To last
                Dim slot As TimeSlotUIElement = TryCast(UIElement.ExtractExistingElement(old, GetType(TimeSlotUIElement), True), TimeSlotUIElement)
                If slot Is Nothing Then
                    slot = New TimeSlotUIElement(Me, i, i = first, Me.IsFirstVisibleDay)
                Else
                    slot.TimeSlotIndex = i
                    slot.IsFirstTimeSlot = (i = first)
                    slot.InFirstVisibleDay = Me.IsFirstVisibleDay
                End If
                slot.Rect = New Rectangle(rect.X, rect.Y + (i - first) * slotHeight, rect.Width, slotHeight)
                Me.ChildElements.Add(slot)
            Next
            If view.CalendarInfo Is Nothing Then Return
            Dim appts As New List(Of Appointment)()
            For Each appt As Appointment In view.CalendarInfo.GetAppointmentsInRange(Me._date, UltraCalendarInfo.ForceLatestTimeOfDay(Me._date))
                If view.DisplayAppointmentInAllDayEventArea(appt) Then Continue For
                If Me._owner IsNot Nothing AndAlso Not appt.IsAssociatedWithOwner(Me._owner) Then Continue For
                appts.Add(appt)
            Next
            ' Overlapping appointments share the column width: each takes the first lane free at its start.
            Dim laneEnds As New List(Of Integer)()
            Dim lanes As New Dictionary(Of Appointment, Integer)()
            For Each appt As Appointment In appts
                Dim s As Integer = view.GetStartingTimeSlotIndexForAppointmentOnDate(appt, Me._date)
                Dim e As Integer = view.GetEndingTimeSlotIndexForAppointmentOnDate(appt, Me._date)
                Dim lane As Integer = 0
                While lane < laneEnds.Count AndAlso laneEnds(lane) >= s
                    lane += 1
                End While
                If lane = laneEnds.Count Then laneEnds.Add(e) Else laneEnds(lane) = e
                lanes(appt) = lane
            Next
            Dim laneCount As Integer = Math.Max(1, laneEnds.Count)
            Dim laneWidth As Integer = Math.Max(1, (rect.Width - 8) \ laneCount)
            For Each appt As Appointment In appts
                Dim s As Integer = view.GetStartingTimeSlotIndexForAppointmentOnDate(appt, Me._date)
                Dim e As Integer = view.GetEndingTimeSlotIndexForAppointmentOnDate(appt, Me._date)
                If e < first OrElse s > last Then Continue For
                Dim element As AppointmentUIElement = New AppointmentUIElement(Me, appt)
                Dim top As Integer = rect.Y + (Math.Max(s, first) - first) * slotHeight
                Dim bottom As Integer = rect.Y + (Math.Min(e, last) - first + 1) * slotHeight
                element.Rect = New Rectangle(rect.X + 6 + lanes(appt) * laneWidth, top, laneWidth, Math.Max(slotHeight, bottom - top))
                Me.ChildElements.Add(element)
            Next
        End Sub

    End Class

    ''' <summary>An all-day appointment or holiday drawn across the days it spans in the all day event area.</summary>
    Public Class AllDayEventUIElement
        Inherits ResizableAllDayEventUIElement

        Friend Const FONT_NAME As String = "Tahoma"
        Friend Const FONT_SIZE As Single = 8.0F

        Private _eventReference As Object
        Private _startDay As Integer
        Private _endDay As Integer

        Public Sub New(ByVal parent As UIElement, ByVal eventReference As Object, ByVal startDay As Integer, ByVal endDay As Integer)
            MyBase.New(parent, eventReference)
            Me.Initialize(eventReference, startDay, endDay)
        End Sub

        Public Overloads Sub Initialize(ByVal eventReference As Object, ByVal startDay As Integer, ByVal endDay As Integer)
            MyBase.Initialize(eventReference)
            Me._eventReference = eventReference
            Me._startDay = startDay
            Me._endDay = endDay
            Me.PrimaryContext = eventReference
        End Sub

        ''' <summary>The appointment or holiday shown.</summary>
        Friend ReadOnly Property AllDayEvent() As Object
            Get
                Return Me._eventReference
            End Get
        End Property

        Friend ReadOnly Property IsAppointment() As Boolean
            Get
                Return TypeOf Me._eventReference Is Appointment
            End Get
        End Property

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Return UIElementBorderStyle.Solid
            End Get
        End Property

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Dim view As UltraDayView = TryCast(Me.Control, UltraDayView)
            If view IsNot Nothing AndAlso Me.IsAppointment Then view.ResolveAppointmentAppearance(CType(Me._eventReference, Appointment), appearance, requestedProps)
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 Then
                appearance.BackColor = If(Me.IsAppointment, SystemColors.Window, Color.LightYellow)
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If
            MyBase.InitAppearance(appearance, requestedProps)
        End Sub

        Protected Overrides Sub PositionChildElements()
            Dim old As UIElementsCollection = Me.ChildElements
            Me.childElementsCollection = Nothing
            Dim text As String
            If Me.IsAppointment Then
                text = CType(Me._eventReference, Appointment).Subject
            Else
                text = CType(Me._eventReference, Holiday).Name
            End If
            Dim textElement As TextUIElement = TryCast(UIElement.ExtractExistingElement(old, GetType(TextUIElement), True), TextUIElement)
            If textElement Is Nothing Then textElement = New TextUIElement(Me, text)
            textElement.Text = text
            textElement.Rect = Me.RectInsideBorders
            Me.ChildElements.Add(textElement)
        End Sub

    End Class

    ''' <summary>The hour of a time slot descriptor, in the large font when the descriptor shows whole hours.</summary>
    Public Class HourUIElement
        Inherits TextUIElement

        Friend AllowLargeFont As Boolean

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent, "99")
        End Sub

        ''' <summary>The descriptor font: Tahoma, 16 points for the large hour, else 8.</summary>
        Friend Shared Sub SetFontAppearanceDefaults(ByVal useLargeFont As Boolean, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If (requestedProps And AppearancePropFlags.FontData) <> 0 Then
                If appearance.FontData.Name Is Nothing OrElse appearance.FontData.Name.Length = 0 Then appearance.FontData.Name = AllDayEventUIElement.FONT_NAME
                If appearance.FontData.SizeInPoints <= 0 Then appearance.FontData.SizeInPoints = If(useLargeFont, 16.0F, 8.0F)
                requestedProps = requestedProps And Not AppearancePropFlags.FontData
            End If
        End Sub

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Dim view As UltraDayView = TryCast(Me.Control, UltraDayView)
            If view IsNot Nothing Then view.ResolveHourElementAppearance(appearance, requestedProps, Me.AllowLargeFont)
            MyBase.InitAppearance(appearance, requestedProps)
        End Sub

    End Class

    ''' <summary>A button at the side of a group header that scrolls the day view's column groups.</summary>
    Public Class GroupScrollButtonUIElement
        Inherits ButtonUIElementBase

        Private ReadOnly _left As Boolean

        Private Sub New(ByVal parent As UIElement, ByVal left As Boolean)
            MyBase.New(parent)
            Me._left = left
        End Sub

        ''' <summary>Adds the button to the header's elements when the groups can scroll that way; the width it
        ''' took (0 when none was added).</summary>
        Friend Shared Function AddScrollButton(ByVal header As UIElement, ByVal oldElements As UIElementsCollection, ByVal headerRect As Rectangle, ByVal left As Boolean) As Integer
            Dim view As UltraDayView = TryCast(header.Control, UltraDayView)
            If view Is Nothing Then Return 0
            If left AndAlso view.GroupScrollPosition <= 0 Then Return 0
            If Not left AndAlso view.GroupScrollPosition >= view.LargestGroupScrollPosition Then Return 0
            Dim width As Integer = Math.Min(headerRect.Height, SystemInformation.HorizontalScrollBarArrowWidth)
            Dim button As New GroupScrollButtonUIElement(header, left)
            button.Rect = New Rectangle(If(left, headerRect.X, headerRect.Right - width), headerRect.Y, width, headerRect.Height)
            header.ChildElements.Add(button)
            Return width
        End Function

        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            drawParams.DrawArrowIndicator(If(Me._left, ScrollButton.Left, ScrollButton.Right), Me.Rect, Me.Rect.Size, Me.ButtonState, Me.ButtonStyle, Me.ButtonType, True, False)
        End Sub

        Protected Overrides Function OnMouseDown(ByVal e As MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            Dim view As UltraDayView = TryCast(Me.Control, UltraDayView)
            If view IsNot Nothing AndAlso e.Button = MouseButtons.Left Then
                view.GroupScrollPosition += If(Me._left, -1, 1)
                Return True
            End If
            Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
        End Function

    End Class

End Namespace

Namespace Infragistics.Win.UltraWinSchedule.CalendarCombo

    Partial Public Class CalendarComboEditorUIElement

        ''' <summary>The drop down button at the right, as wide as a scroll bar.</summary>
        Protected Overrides Function PositionDropDownButton(ByVal oldElements As UIElementsCollection, ByVal rect As Rectangle) As Rectangle
            If Not Me.IncludeEditElements AndAlso Not Me.ReserveSpaceForEditElements Then Return rect
            Dim width As Integer = Math.Min(rect.Width, SystemInformation.VerticalScrollBarWidth)
            Dim button As MonthViewMulti.CalendarDropDownButtonUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(MonthViewMulti.CalendarDropDownButtonUIElement), True), MonthViewMulti.CalendarDropDownButtonUIElement)
            If button Is Nothing Then button = New MonthViewMulti.CalendarDropDownButtonUIElement(Me)
            button.Rect = New Rectangle(rect.Right - width, rect.Y, width, rect.Height)
            Me.ChildElements.Add(button)
            Return New Rectangle(rect.X, rect.Y, rect.Width - width, rect.Height)
        End Function

    End Class

End Namespace
