' Draws an appointment that spans several days as one bar segment in a month or week schedule
' view, and lets the user drag its left or right edge to move the appointment's start or end by
' whole days. ResizableMultiDayActivityUIElement supplies the edge hit-tests.
' MultiDayAppointmentUIElement uses them in Adjustable and OnMouseDown to pick the dragged edge
' and anchor an ActivityDragInfo. OnMouseMove then writes the shifted date straight into the
' appointment and rebuilds the control's element tree, and OnMouseUp ends the drag. Per-day
' accessible objects are kept in an array sized by daysSpanned and indexed by counting only
' visible weekdays; the nested class exposes one day's piece of the segment.
Imports System.ComponentModel

Imports Infragistics.Win

Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinSchedule.MonthViewSingle

    ''' <summary>
    ''' Adds edge hit-testing to an adjustable element: a band 7 pixels wide, from 3 pixels left of
    ''' an edge to 3 pixels right of it, counts as the left or right edge.
    ''' </summary>
    Public Class ResizableMultiDayActivityUIElement
        Inherits AdjustableUIElement

        ''' <summary>
        ''' Set by a derived element when a drag starts, to record which edge is being dragged; both
        ''' flags stay False until then.
        ''' </summary>
        Private _isRightResize As Boolean = False

        Private _isLeftResize As Boolean = False

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent, True, False)
        End Sub

        ''' <summary>
        ''' Returns True when X is within 3 pixels either side of the left edge, or within 3 pixels
        ''' of the right edge while Y lies between top and bottom. For example, with Rect.Left =
        ''' 100, any X from 97 to 103 qualifies.
        ''' </summary>
        Public Overrides Function PointInAdjustableArea(ByVal point As System.Drawing.Point) As Boolean

            ' between the left and right boarder, +/- 3
            If (point.X >= Me.Rect.Left() - 3 AndAlso point.X <= Me.Rect.Left() + 3) OrElse (point.X >= Me.Rect.Right - 3 AndAlso point.X <= Me.Rect.Right + 3 AndAlso Me.Rect.Top() <= point.Y AndAlso Me.Rect.Bottom() >= point.Y) Then

                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Unlike PointInAdjustableArea, this test also requires Y to lie between the top and
        ''' bottom edges.
        ''' </summary>
        Protected Function PointInLeftAdjustableArea(ByVal point As System.Drawing.Point) As Boolean
            If point.X >= Me.Rect.Left() - 3 AndAlso point.X <= Me.Rect.Left() + 3 Then

                ' between the top and bottom boarder 
                If Me.Rect.Top() <= point.Y AndAlso Me.Rect.Bottom() >= point.Y Then
                    Return True
                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' OnMouseDown uses this test to choose between a right and a left resize, and Adjustable
        ''' uses it to refuse the right edge on segments without an end.
        ''' </summary>
        Protected Function PointInRightAdjustableArea(ByVal point As System.Drawing.Point) As Boolean
            If point.X >= Me.Rect.Right - 3 AndAlso point.X <= Me.Rect.Right + 3 Then

                If Me.Rect.Top() <= point.Y AndAlso Me.Rect.Bottom() >= point.Y Then
                    Return True
                End If
            End If

            Return False
        End Function

        Public Overrides ReadOnly Property Adjustable() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' The same horizontal-resize cursor is used for any point, since only the left and right
        ''' edges can be dragged.
        ''' </summary>
        Public Overrides Function GetAdjustableCursor(ByVal point As System.Drawing.Point) As System.Windows.Forms.Cursor
            Return Cursors.SizeWE
        End Function

        Public Property IsRightResize() As Boolean
            Get
                Return Me._isRightResize
            End Get
            Set(ByVal value As Boolean)
                Me._isRightResize = value
            End Set
        End Property

        Public Property IsLeftResize() As Boolean
            Get
                Return Me._isLeftResize
            End Get
            Set(ByVal value As Boolean)
                Me._isLeftResize = value
            End Set
        End Property


    End Class


    ''' <summary>
    ''' One segment of a multi-day appointment bar, with the appointment as its primary context. Its
    ''' borders, its time labels and its draggable edges depend on whether this segment holds the
    ''' appointment's start and end.
    ''' </summary>
    Public Class MultiDayAppointmentUIElement
        Inherits ResizableMultiDayActivityUIElement

        ' This is a member variable and not a property since at certain points in time the 
        ' UIElement tree may have this element in it multiple timesm each with a different
        ' date. This is ideally suited for elements holding membervariables rather than a 
        ' context, where the context is shared by all instances of this element (this is 
        ' particularly true if the element is uses VerifyCache where it will not store the
        ' result unless the context returns something other than SharedResultValue)
        '
        Friend startDate As Date

        ''' <summary>
        ''' When False, the left border is dropped, no start-time child is built and the left edge
        ''' can't be dragged.
        ''' </summary>
        Private _hasStartDate As Boolean = False

        ''' <summary>
        ''' When False, the right border is dropped, no end-time child is built and the right edge
        ''' can't be dragged.
        ''' </summary>
        Private _hasEndDate As Boolean = False

        ''' <summary>
        ''' Set on a left-button press in an edge area and cleared on mouse up, or when no day
        ''' element is found under the press in non-month views; OnMouseMove does nothing while it
        ''' is False.
        ''' </summary>
        Private isResizing As Boolean = False

        ''' <summary>
        ''' Holds the day where the drag started, the last day reached and the appointment's times
        ''' at the press; it is replaced each time Initialize runs.
        ''' </summary>
        Private dragInfo As ActivityDragInfo = Nothing

        ''' <summary>
        ''' Sets the length of the accessible-object array. If it is 0 the array has no slots, and
        ''' any index into it throws.
        ''' </summary>
        Friend daysSpanned As Integer = 0

        ''' <summary>
        ''' Has one slot per visible day of this segment; it is built lazily and dropped by
        ''' ResetPartialMultiDayAppointmentAccessibleObjects.
        ''' </summary>
        Private partialMultiDayAppointmentAccessibleObjects As AccessibleObject() = Nothing


        Public Sub New(ByVal parent As UIElement, ByVal appointment As Appointment, ByVal hasStartDate As Boolean, ByVal hasEndDate As Boolean)
            MyBase.New(parent)

            Me.Initialize(appointment, hasStartDate, hasEndDate)
        End Sub

        ''' <summary>
        ''' Can be called again to reuse this element for another appointment. Because a fresh
        ''' ActivityDragInfo is created, any earlier drag state is discarded.
        ''' </summary>
        Public Sub Initialize(ByVal appointment As Appointment, ByVal hasStartDate As Boolean, ByVal hasEndDate As Boolean)
            Me.PrimaryContext = appointment

            Me._hasStartDate = hasStartDate
            Me._hasEndDate = hasEndDate

            Me.dragInfo = New ActivityDragInfo(TryCast(Me.Control, UltraMonthViewSingleBase))
        End Sub

        ''' <summary>
        ''' Returns the appointment, so selecting this segment selects the appointment itself rather
        ''' than the element.
        ''' </summary>
        Public Overrides ReadOnly Property SelectableItem() As Infragistics.Shared.ISelectableItem
            Get
                Return Me.Appointment
            End Get
        End Property

        Public ReadOnly Property Appointment() As Appointment
            Get
                Return CType(Me.PrimaryContext, Appointment)
            End Get
        End Property

        Public Property HasStartDate() As Boolean
            Get
                Return Me._hasStartDate
            End Get
            Set(ByVal value As Boolean)
                Me._hasStartDate = value
            End Set
        End Property

        Public Property HasEndDate() As Boolean
            Get
                Return Me._hasEndDate
            End Get
            Set(ByVal value As Boolean)
                Me._hasEndDate = value
            End Set
        End Property

        ' side relative to the elemtn's rectangle
        Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
            Get
                ' Starts from all sides and removes the open ends. For example, with HasStartDate
                ' False and HasEndDate True the result is Top, Bottom, Right and Middle, so a
                ' segment that continues from an earlier row shows no left border.
                Dim result As Border3DSide = CType(0, Border3DSide)

                ' draw all sides
                result = Border3DSide.Left _
                    Or Border3DSide.Top _
                    Or Border3DSide.Bottom _
                    Or Border3DSide.Right _
                    Or Border3DSide.Middle

                If Not Me.HasStartDate Then
                    result = result And Not Border3DSide.Left
                End If


                If Not Me.HasEndDate Then
                    result = result And Not Border3DSide.Right
                End If

                Return result
            End Get
        End Property

        Public Overrides ReadOnly Property BorderStyle() As Infragistics.Win.UIElementBorderStyle
            Get
                Return UIElementBorderStyle.Solid
            End Get
        End Property

        Protected Overrides ReadOnly Property ClipChildren() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Detaches the current children before rebuilding them, so AddChildUIElements can take
        ''' back the existing subject element from the old collection instead of creating a new one.
        ''' </summary>
        Protected Overrides Sub PositionChildElements()
            ' save the old child elments before clearing them
            '
            Dim oldElements As UIElementsCollection = MyBase.childElementsCollection

            If Not MyBase.childElementsCollection Is Nothing Then
                MyBase.childElementsCollection = Nothing
            End If

            AddChildUIElements(oldElements)
        End Sub

        ''' <summary>
        ''' Appearance comes entirely from the control's resolution for this appointment.
        ''' </summary>
        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            Dim scheduleControl As UltraMonthViewSingleBase = CType(Me.Control, UltraMonthViewSingleBase)

            scheduleControl.ResolveAppointmentAppearance(Me.Appointment, appearance, requestedProps)
        End Sub

        ''' <summary>
        ''' Checks run in order: a locked appointment is never adjustable, and a segment with
        ''' neither start nor end has nothing to drag. Otherwise the current cursor position is
        ''' tested, so the left edge of a segment that doesn't hold the start is refused, and
        ''' likewise the right edge of one that doesn't hold the end.
        ''' </summary>
        Public Overrides ReadOnly Property Adjustable() As Boolean
            Get
                Dim scheduleControl As UltraMonthViewSingleBase = CType(Me.Control, UltraMonthViewSingleBase)

                If Me.Appointment.LockedResolved Then
                    Return False
                End If

                If Not Me._hasStartDate AndAlso Not Me._hasEndDate Then
                    Return False
                End If

                ' Cursor.Position is in screen coordinates and is converted to client coordinates,
                ' which is what the edge tests compare against Rect.
                Dim cursorPoint As Point = Cursor.Position
                cursorPoint = scheduleControl.PointToClient(cursorPoint)

                If Me.PointInLeftAdjustableArea(cursorPoint) AndAlso Not Me.HasStartDate Then
                    Return False
                End If

                If Me.PointInRightAdjustableArea(cursorPoint) AndAlso Not Me.HasEndDate Then
                    Return False
                End If

                Return True

            End Get
        End Property

        Protected Overrides Function OnMouseDown(ByVal args As System.Windows.Forms.MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            Dim scheduleControl As UltraMonthViewSingleBase = TryCast(Me.Control, UltraMonthViewSingleBase)

            ' exit edit mode if we are in it
            If adjustableArea AndAlso scheduleControl IsNot Nothing Then
                If scheduleControl.EditorInfoProvider.IsActivityInEditMode(Me.Appointment) Then
                    scheduleControl.EditorInfoProvider.ExitEditMode(True)
                End If
            End If

            ' Handle only left mouse down
            If args.Button = MouseButtons.Left Then
                ' We need to be in the adjustable area
                If adjustableArea Then
                    ' Capturing the mouse makes later moves and the release come to this element
                    ' even after the pointer leaves its bounds.
                    captureMouseForElement = Me
                    Me.isResizing = True

                    If scheduleControl.EditorInfoProvider.IsActivityInEditMode(Me.Appointment) Then
                        scheduleControl.EditorInfoProvider.ExitEditMode(True)
                    End If

                    '-------------------- Update the drag info ------------------------------

                    ' Determine the actual DateTime that the mouse is in
                    '
                    ' the parent can be a day
                    Dim controlDateTime As Date

                    ' In month view, the day cell under the mouse supplies the anchor date. If no
                    ' cell is found, the press is consumed and no drag dates are set.
                    If TypeOf scheduleControl Is UltraMonthViewSingle Then

                        Dim monthView As UltraMonthViewSingle = CType(scheduleControl, UltraMonthViewSingle)

                        Dim dayElement As DayUIElement = monthView.GetDayUIElementFromPoint(args.X, args.Y)

                        If dayElement Is Nothing Then
                            Return True
                        End If

                        controlDateTime = dayElement.Date
                    Else

                        ' In other views, the anchor is the date of the parent week-view day
                        ' element; if the parent is not one, the resize is cancelled.
                        Dim parentDayElement As Infragistics.Win.UltraWinSchedule.WeekView.DayUIElement = TryCast(Me.Parent, Infragistics.Win.UltraWinSchedule.WeekView.DayUIElement)
                        If parentDayElement Is Nothing Then
                            Me.isResizing = False
                            Return True
                        End If

                        controlDateTime = parentDayElement.Date

                    End If

                    Dim mousePoint As New Point(args.X, args.Y)

                    ' Any press that is not on the right edge is treated as a left resize, because
                    ' Adjustable has already refused edges that can't be dragged.
                    If Me.PointInRightAdjustableArea(mousePoint) Then
                        Me.IsRightResize = True
                        Me.IsLeftResize = False
                    Else
                        Me.IsRightResize = False
                        Me.IsLeftResize = True
                    End If

                    ' Both dates start at the pressed day, so the first move is measured from
                    ' where the press happened.
                    Me.dragInfo.StartDragDate = controlDateTime
                    Me.dragInfo.LastDragDate = controlDateTime

                    ' save the start date time and end date time
                    ' of the adjusted appointment
                    Dim appt As Appointment = Me.Appointment
                    ' Keeps the appointment's times as they were before any drag step changes
                    ' them.
                    Me.dragInfo.StartDateTime = appt.StartDateTime
                    Me.dragInfo.EndDateTime = appt.EndDateTime

                    Return True
                End If
            End If

            ' Other buttons, and presses outside an edge area, fall through to the base handling.
            Return MyBase.OnMouseDown(args, adjustableArea, captureMouseForElement)
        End Function

        ''' <summary>
        ''' Each move maps the mouse to a day and shifts the dragged edge by the whole-day gap from
        ''' the last day reached. For example, moving two cells right during a right resize adds two
        ''' days to EndDateTime and keeps its time of day.
        ''' </summary>
        Protected Overrides Sub OnMouseMove(ByVal args As System.Windows.Forms.MouseEventArgs)
            If Me.isResizing = True Then

                Dim scheduleControl As UltraMonthViewSingleBase = CType(Me.Control, UltraMonthViewSingleBase)

                Dim controlDateTime As Date

                If TypeOf scheduleControl Is UltraMonthViewSingle Then

                    Dim monthView As UltraMonthViewSingle = CType(scheduleControl, UltraMonthViewSingle)

                    Dim dayElement As DayUIElement = monthView.GetDayUIElementFromPoint(args.X, args.Y)

                    If dayElement Is Nothing Then
                        Return
                    End If

                    controlDateTime = dayElement.Date
                Else

                    Dim weekViewControl As UltraWeekView = CType(scheduleControl, UltraWeekView)

                    Dim dayElement As Infragistics.Win.UltraWinSchedule.WeekView.DayUIElement = weekViewControl.GetDayUIElementFromPoint(args.X, args.Y)

                    If dayElement Is Nothing Then
                        Return
                    End If

                    ' The week-view date has its time removed here so it compares cleanly with
                    ' lastDragDate, which also has no time part.
                    controlDateTime = dayElement.Date.Date

                End If

                ' if we are grouping by owner, get the owner from the point so we can disallow resizing
                ' in the wrong owner's area
                '
                If (scheduleControl.IsAppointmentGroupingInEffect) Then
                    Dim pointOwner As Owner = scheduleControl.GetOwnerFromPoint(args.X, args.Y)
                    If pointOwner IsNot Nothing AndAlso pointOwner IsNot Me.Appointment.Owner Then
                        Return
                    End If
                End If

                ' Get the date to drag from the last drag date
                '
                Dim lastDragDate As Date = Me.dragInfo.LastDragDate.Date

                ' if the control date is diffefent from the last dragedate
                ' drag the date
                '
                If Not controlDateTime.Equals(lastDragDate) Then

                    ' Get the timespan between the last drag point and the drag point
                    Dim difference As TimeSpan = controlDateTime.Subtract(lastDragDate)

                    Dim mousePoint As New Point(args.X, args.Y)

                    If Me.IsRightResize Then
                        Dim oldEndDateTime As DateTime = Me.Appointment.EndDateTime
                        Dim newEndDateTime As DateTime = oldEndDateTime.Add(difference)

                        ' The new end is kept only if the resulting range still overlaps some
                        ' logical day; otherwise the appointment stays as it was.
                        If scheduleControl.CalendarInfo.DoesDateRangeIntersectWithAnyLogicalDay(Me.Appointment.StartDateTime, newEndDateTime) Then
                            Me.Appointment.EndDateTime = newEndDateTime
                        End If
                    Else
                        Dim oldStartDate As DateTime = Me.Appointment.StartDateTime
                        Dim newStartDate As DateTime = oldStartDate.Add(difference)


                        ' The same overlap check guards a new start date during a left resize.
                        If scheduleControl.CalendarInfo.DoesDateRangeIntersectWithAnyLogicalDay(newStartDate, Me.Appointment.EndDateTime) Then
                            Me.Appointment.StartDateTime = newStartDate
                        End If
                    End If

                    ' The whole control's element tree is marked dirty and re-verified, because
                    ' the appointment may now cover different day cells and so need different
                    ' segment elements.
                    Dim mainElement As UIElement = scheduleControl.GetControlUIElement()
                    mainElement.DirtyChildElements()
                    mainElement.VerifyChildElements()

                    ' Set the lastDragDate to control date time
                    Me.dragInfo.LastDragDate = scheduleControl.RemoveTime(controlDateTime)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Ends the resize and consumes the release. No further commit is needed, because each move
        ''' has already written the new date into the appointment.
        ''' </summary>
        Protected Overrides Function OnMouseUp(ByVal args As System.Windows.Forms.MouseEventArgs) As Boolean
            If Me.isResizing Then
                Me.isResizing = False
                Return True
            End If

            Return MyBase.OnMouseUp(args)
        End Function


        ''' <summary>
        ''' Lays out optional start and end time labels at the inner edges, with the subject filling
        ''' the gap. For example, with an inner rect from 10 to 200, a start time ending at 50 and
        ''' an end time starting at 160, the subject gets x = 50 and width 110.
        ''' </summary>
        Private Sub AddChildUIElements(ByVal oldElements As UIElementsCollection)

            Dim scheduleControl As UltraMonthViewSingleBase = CType(Me.Control, UltraMonthViewSingleBase)

            ' First add the subject
            '
            Dim subjectUIElement As MultiDayAppointmentSubjectUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(MultiDayAppointmentSubjectUIElement), True), _
                                                                            MultiDayAppointmentSubjectUIElement)

            If subjectUIElement Is Nothing Then
                subjectUIElement = New MultiDayAppointmentSubjectUIElement(Me)
            End If

            Dim startTimeUIElement As MultiDayAppointmentTimeUIElement = Nothing
            Dim endTimeUIElement As MultiDayAppointmentTimeUIElement = Nothing


            ' If the starting date is shown and time is not all day event  add the time element
            '
            If Not Me.Appointment.AllDayEvent AndAlso Me.HasStartDate AndAlso scheduleControl.TimeDisplayStyle <> TimeDisplayStyleEnum.None Then
                startTimeUIElement = New MultiDayAppointmentTimeUIElement(Me, True)
            End If

            ' If the ending date is shown and time is not all day event  add the time
            '
            If scheduleControl.TimeDisplayStyle <> TimeDisplayStyleEnum.None AndAlso scheduleControl.AppointmentEndTimeVisible _
                AndAlso Not Me.Appointment.AllDayEvent AndAlso Me.HasEndDate Then

                endTimeUIElement = New MultiDayAppointmentTimeUIElement(Me, False)
            End If

            'Now adjust the rect based on which if the elments are present
            '
            Dim innerRect As Rectangle = Me.RectInsideBorders

            Dim startPoint As Integer = innerRect.Left()
            Dim endPoint As Integer = innerRect.Right()

            If startTimeUIElement IsNot Nothing Then
                Me.ChildElements.Add(startTimeUIElement)
                ' The time element's Rect is read right after it is constructed, so its position
                ' must come from the time element itself.
                startPoint = startTimeUIElement.Rect.Right
            End If

            If endTimeUIElement IsNot Nothing Then
                Me.ChildElements.Add(endTimeUIElement)
                endPoint = endTimeUIElement.Rect.Left
            End If

            subjectUIElement.Rect = New Rectangle(startPoint, innerRect.Top(), endPoint - startPoint, innerRect.Height())

            Me.ChildElements.Add(subjectUIElement)

        End Sub


        ''' <summary>
        ''' Returns the <see cref="Rectangle"/> of the element.
        ''' </summary>
        ''' <returns>A new <see cref="Rectangle"/> object.</returns>
        Friend Function GetEditControlRect() As Rectangle
            ' Insets 2 pixels at the top and bottom of the full rect, and takes the horizontal
            ' bounds from inside the borders. For example, Rect.Top = 20 and Height = 18 give a
            ' top of 22 and a height of 14.
            Dim scheduleControl As UltraMonthViewSingleBase = CType(Me.Control, UltraMonthViewSingleBase)

            Dim startPoint As Integer = Me.Rect.Top() + 2
            Dim height As Integer = Me.Rect.Height() - 4

            ' Need to subtract the inside border width from the left and right Points
            Dim innerRect As Rectangle = Me.RectInsideBorders

            Return New Rectangle(innerRect.Left(), startPoint, innerRect.Width(), height)
        End Function

        ''' <summary>
        ''' The next Get call allocates a new array using the current daysSpanned.
        ''' </summary>
        Friend Sub ResetPartialMultiDayAppointmentAccessibleObjects()

            Me.partialMultiDayAppointmentAccessibleObjects = Nothing
        End Sub

        ''' <summary>
        ''' The slot index is the number of days from the segment start to this day, minus the
        ''' hidden weekdays in between. For example, from a Friday start to a Monday, with Saturday
        ''' and Sunday hidden, there are 3 days and 2 hidden ones, giving index 1. Each call builds
        ''' a fresh object and stores it in that slot.
        ''' </summary>
        Friend Function GetPartialMultiDayAppointmentAccessibleObject(ByVal dayUIElement As DayUIElement) As AccessibleObject
            If Me.partialMultiDayAppointmentAccessibleObjects Is Nothing Then
                Me.partialMultiDayAppointmentAccessibleObjects = New AccessibleObject(Me.daysSpanned - 1) {}
            End If


            Dim startDate As Date = UltraCalendarInfo.RemoveTime(Me.startDate)
            Dim currentDate As Date = UltraCalendarInfo.RemoveTime(dayUIElement.Date)
            Dim monthView As UltraMonthViewSingle = TryCast(Me.Control, UltraMonthViewSingle)

            Dim calendarInfo As UltraCalendarInfo = CType(Me.Control, UltraMonthViewSingleBase).CalendarInfo

            Dim difference As TimeSpan = currentDate.Subtract(startDate)

            Dim days As Integer = difference.Days
            Dim daysNotVisible As Integer = 0
            Dim i As Integer

            ' Only days before currentDate are counted, so whether the day itself is visible
            ' doesn't change its index.
            For i = 0 To days - 1
                Dim start As Date = Me.startDate.AddDays(i)
                Dim dayOfWeekInfo As DayOfWeek = calendarInfo.DaysOfWeek(start.DayOfWeek)

                ' Increase if not visible
                If Not dayOfWeekInfo.Visible Then
                    daysNotVisible += 1
                End If
            Next i

            Dim indexOfDate As Integer = days - daysNotVisible

            ' Month view lets the control create the accessible object from this element and the
            ' day; other controls use the nested wrapper.
            If monthView IsNot Nothing Then
                Me.partialMultiDayAppointmentAccessibleObjects(indexOfDate) = _
                    monthView.CreateAccessibilityInstance(New Object() {Me, dayUIElement})
            Else
                Me.partialMultiDayAppointmentAccessibleObjects(indexOfDate) = _
                    (New MultiDayAppointmentUIElement.PartialMultiDayAppointmentAccessibleObject(Me, dayUIElement)).AccessibleObject
            End If

            Return Me.partialMultiDayAppointmentAccessibleObjects(indexOfDate)
        End Function

        ''' <summary>
        ''' Returns the embeddable editor's accessible object if the activty is in edit mode.
        ''' </summary>
        Friend ReadOnly Property EditorAccessibilityObject() As AccessibleObject
            Get
                Dim monthView As UltraMonthViewSingle = TryCast(Me.Control, UltraMonthViewSingle)

                If monthView Is Nothing Then
                    Return Nothing
                End If

                If Not monthView.EditorInfoProvider.IsActivityInEditMode(Me.Appointment) Then
                    Return Nothing
                End If

                Dim editorBase As EmbeddableEditorBase = monthView.EditorInfoProvider.GetEditor(Me.Appointment)

                If editorBase Is Nothing Then
                    Return Nothing
                End If

                Return editorBase.CreateAccessibilityInstance(Me.AccessibilityInstance, monthView.EmbeddableEditorOwner, Me.Appointment)
            End Get
        End Property



        ''' <summary>
        ''' Accessible view of the part of a multi-day appointment that falls in one day cell. It
        ''' delegates dates, subject and selection to the appointment, and navigation and parentage
        ''' to that day.
        ''' </summary>
        Public Class PartialMultiDayAppointmentAccessibleObject
            Inherits Infragistics.Win.AccessibleObjectWrapper

            ' The multiDayAppointmentUIElement the current element is associated with
            '
            Private appointmentElement As MultiDayAppointmentUIElement

            ' The dayUIElement the element belongs
            '
            Private dayElement As DayUIElement = Nothing


            Public Sub New(ByVal multiDayAppointmentUIElement As MultiDayAppointmentUIElement, ByVal dayUIElement As DayUIElement)
                If multiDayAppointmentUIElement Is Nothing Then
                    Throw New ArgumentNullException("multiDayAppointmentUIElement")
                End If

                If dayUIElement Is Nothing Then
                    Throw New ArgumentNullException("dayUIElement")
                End If

                Me.appointmentElement = multiDayAppointmentUIElement
                Me.dayElement = dayUIElement
            End Sub

            ''' <summary>
            ''' Uses the clip rect of the whole element, not just one day's part, converted to
            ''' screen coordinates. It is empty when the control has no handle, and State then adds
            ''' Offscreen.
            ''' </summary>
            Public Overrides ReadOnly Property Bounds() As System.Drawing.Rectangle
                Get
                    Dim ownerControl As Control = Me.appointmentElement.Control
                    If ownerControl Is Nothing OrElse Not ownerControl.IsHandleCreated Then
                        Return Rectangle.Empty
                    End If

                    Return ownerControl.RectangleToScreen(Me.appointmentElement.ClipRect)
                End Get
            End Property

            ''' <summary>
            ''' The only possible child is the in-place editor, at index 0, and only while the
            ''' appointment is being edited.
            ''' </summary>
            Public Overrides Function GetChild(ByVal index As Integer) As System.Windows.Forms.AccessibleObject
                If index = 0 Then
                    Return Me.appointmentElement.EditorAccessibilityObject
                End If

                Return Nothing
            End Function

            Public Overrides Function GetChildCount() As Integer
                If Me.appointmentElement.EditorAccessibilityObject IsNot Nothing Then
                    Return 1
                Else
                    Return 0
                End If
            End Function

            Protected Overrides Function GetMarshallingControl() As System.Windows.Forms.Control
                Return Me.appointmentElement.Control
            End Function

            ''' <summary>
            ''' Returns this object itself when its state includes Selected, and Nothing otherwise.
            ''' </summary>
            Public Overrides Function GetSelected() As System.Windows.Forms.AccessibleObject
                If (Me.State And System.Windows.Forms.AccessibleStates.Selected) <> AccessibleStates.Selected Then
                    Return Nothing
                End If

                Return Me.AccessibleObject
            End Function

            ''' <summary>
            ''' An explicitly set name takes priority. Otherwise the name is built from the subject
            ''' and the start and end as long date and time strings, formatted for the current
            ''' culture.
            ''' </summary>
            Public Overrides Property Name() As String
                Get
                    Dim baseName As String = MyBase.Name
                    If baseName IsNot Nothing AndAlso baseName.Length > 0 Then
                        Return baseName
                    End If

                    Dim builder As New Text.StringBuilder()

                    builder.Append("Appointment: ")
                    builder.Append(Me.appointmentElement.Appointment.Subject)
                    builder.Append(System.Environment.NewLine)

                    builder.Append("From ")
                    builder.Append(Me.appointmentElement.Appointment.StartDateTime.ToLongDateString)
                    builder.Append(" ")
                    builder.Append(Me.appointmentElement.Appointment.StartDateTime.ToLongTimeString)
                    builder.Append(" to ")
                    builder.Append(Me.appointmentElement.Appointment.EndDateTime.ToLongDateString)
                    builder.Append(" ")
                    builder.Append(Me.appointmentElement.Appointment.EndDateTime.ToLongTimeString)

                    Return builder.ToString
                End Get
                Set(ByVal value As String)
                    MyBase.Name = value
                End Set
            End Property

            ''' <summary>
            ''' The day element handles navigation among its activities first, and the base class
            ''' handles anything it does not answer.
            ''' </summary>
            Public Overrides Function Navigate(ByVal navdir As System.Windows.Forms.AccessibleNavigation) As System.Windows.Forms.AccessibleObject
                Dim result As AccessibleObject = Me.dayElement.NavigateActivities(Me.appointmentElement, navdir)
                If (result IsNot Nothing) Then
                    Return result
                End If

                Return MyBase.Navigate(navdir)
            End Function

            Public Overrides ReadOnly Property Parent() As System.Windows.Forms.AccessibleObject
                Get
                    Return Me.dayElement.AccessibilityInstance
                End Get
            End Property

            Public Overrides ReadOnly Property Role() As System.Windows.Forms.AccessibleRole
                Get
                    Return AccessibleRole.Text
                End Get
            End Property

            ''' <summary>
            ''' Used to select the current UI element.
            ''' </summary>
            ''' <param name="flags">A bitwise combination of SelectionFlags values.</param>
            ''' <remarks>
            ''' <para>The SelectionFlags enumeration specifies options such as adding the UI element to a selection or extending a selection from the currently active UI element to this UI element.</para>
            ''' <para class="body">For more information, see the AccessibleSelection enumeration.</para>
            ''' </remarks>
            Public Overrides Sub [Select](ByVal flags As System.Windows.Forms.AccessibleSelection)
                Dim selectionManager As ISelectionManager = TryCast(Me.appointmentElement.Control, ISelectionManager)
                If selectionManager Is Nothing Then
                End If
            End Sub

            ''' <summary>
            ''' A missing control yields no states, and a disabled one yields only Unavailable. A
            ''' hidden control or appointment yields Invisible; otherwise the piece is Selectable
            ''' and Focusable, plus Selected and Focused when they apply. Offscreen is added
            ''' whenever Bounds is empty.
            ''' </summary>
            Public Overrides ReadOnly Property [State]() As System.Windows.Forms.AccessibleStates
                Get
                    Dim appt As Appointment = Me.appointmentElement.Appointment
                    Dim states As AccessibleStates = 0

                    Dim scheduleControl As UltraMonthViewSingleBase = TryCast(Me.appointmentElement.Control, UltraMonthViewSingleBase)

                    If scheduleControl Is Nothing Then
                        Return states
                    End If

                    If Not scheduleControl.Enabled Then
                        states = states Or AccessibleStates.Unavailable
                    Else

                        If (Not scheduleControl.Visible OrElse Not appt.VisibleResolved) Then
                            states = states Or AccessibleStates.Invisible
                        Else
                            states = states Or AccessibleStates.Selectable
                            states = states Or AccessibleStates.Focusable

                            If appt.Selected Then
                                states = states Or AccessibleStates.Selected
                            End If


                            Dim editorProvider As IEmbeddableEditorOwner = TryCast(Me.appointmentElement.Control, IEmbeddableEditorOwner)

                            If editorProvider IsNot Nothing AndAlso editorProvider.IsActivityInEditMode(Me.appointmentElement.Appointment) Then
                                states = states Or AccessibleStates.Focused
                            End If

                        End If
                    End If

                    If Me.Bounds.IsEmpty Then
                        states = states Or AccessibleStates.Offscreen
                    End If

                    Return states
                End Get
            End Property

            ''' <summary>
            ''' Setting the value renames the appointment itself, so every segment and view of it
            ''' shows the new subject.
            ''' </summary>
            Public Overrides Property Value() As String
                Get
                    Return Me.appointmentElement.Appointment.Subject
                End Get
                Set(ByVal value As String)
                    Me.appointmentElement.Appointment.Subject = value
                End Set
            End Property
        End Class

    End Class

End Namespace
