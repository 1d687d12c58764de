Imports Infragistics.Win
Imports Infragistics.Win.UltraWinSchedule
Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinSchedule.WeekView
Namespace Infragistics.Win.UltraWinSchedule.MonthViewSingle
''' <summary>
''' Element for one appointment inside a single day of the month or week view. It shows an optional
''' time range on the left and the subject to its right, and lets all-day appointments be resized by
''' dragging across days.
''' </summary>
Public Class SingleDayAppointmentUIElement
    Inherits ResizableMultiDayActivityUIElement

    ' We need an indicator to tell whether we should treat a
    ' mouse drag as a drag/drop or a resize. This is because
    ' this is a multi-state element and most likely the end
    ' times will not fall in the date on which the user
    ' started the resize.
    '
    Private isResizing As Boolean = False
    ''' <summary>
    ''' Keeps the day a resize started on and the last day already applied. It is only created by
    ''' the constructor that takes an appointment, so resizing needs an element built that way.
    ''' </summary>
    Private dragInfo As ActivityDragInfo = Nothing

    ' Accessibility
    Private accessibleInstance As AccessibleObject = Nothing

    ''' <summary>
    ''' SingleDayAppointmentUIElement constructor
    ''' </summary>
    ''' <param name="parent"></param>
    Public Sub New(ByVal parent As UIElement)
        MyBase.New(parent)
    End Sub

    ''' <summary>
    ''' SingleDayAppointmentUIElement constructor
    ''' </summary>
    ''' <param name="parent"></param>
    ''' <param name="appointment"></param>
    Public Sub New(ByVal parent As UIElement, ByVal appointment As Appointment)
        MyBase.New(parent)
        ' Appointment and SelectableItem both read the appointment back from the primary context.
        MyBase.PrimaryContext = appointment

        Me.dragInfo = New ActivityDragInfo(TryCast(Me.Control, UltraMonthViewSingleBase))
    End Sub


    Public Overrides ReadOnly Property SelectableItem() As ISelectableItem
        Get
            Return Me.Appointment
        End Get
    End Property

    ''' <summary>
    ''' Returns the <see cref="Appointment"/> which owns this ui element
    ''' </summary>
    Public ReadOnly Property Appointment() As Appointment
        Get
            Return CType(MyBase.PrimaryContext, Appointment)
        End Get
    End Property

    Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
        Get
            Return UIElementBorderStyle.Solid
        End Get
    End Property

    ''' <summary>
    ''' Specifies to the elements infrastruture that child elements should be clipped to the rect of this
    ''' UI element.
    ''' </summary>
    Protected Overrides ReadOnly Property ClipChildren() As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides Sub PositionChildElements()
        ' position the content of the cell
        Dim uiOldCollection As UIElementsCollection = Me.ChildElements

        If Not Me.childElementsCollection Is Nothing Then
            Me.childElementsCollection = Nothing
        End If

        Me.AddChildUIElements(uiOldCollection)
    End Sub


    Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

        ' Resolve the UIElement's appearance
        Dim mv As UltraMonthViewSingleBase = DirectCast(MyBase.Control, UltraMonthViewSingleBase)

        ' Borders and back color of this element follow the control's resolved appointment
        ' appearance.
        mv.ResolveAppointmentAppearance(Me.Appointment, appearance, requestedProps)

    End Sub

    Public Overrides ReadOnly Property Adjustable() As Boolean
        Get
            Dim mv As UltraMonthViewSingleBase = DirectCast(MyBase.Control, UltraMonthViewSingleBase)

            ' if the appointment is locked or not an allday
            ' then dont adjust.
            If Me.Appointment.LockedResolved OrElse Not Me.Appointment.AllDayEvent Then
                Return False
            End If

            Dim ptScreen As Point = System.Windows.Forms.Cursor.Position
            Dim ptMouse As Point = mv.PointToClient(ptScreen)

            Return True
        End Get
    End Property

    Private Sub AddChildUIElements(ByVal oldElements As UIElementsCollection)
        ' For the single day, we will create a text UI element for the subject + a clock for the
        ' start and end times. The subject may be elipsed so it needs to be measured and the clock
        ' must be at least 16x16

        ' There should always be a rect since we do not pass the clipping rect to 
        ' our child rects. Instead we are resolving our rect based off our parent's 
        ' rect. Since we are assuming that we had a rect (i.e. we fit into the area)
        ' then we can just take the rectInsideBorders specified by our base.
        '
        Dim insideRect As Rectangle = Me.RectInsideBorders

        ' The time range is created first because the subject's left edge and width are taken from
        ' the time range's width.
        If Me.ShouldTimeRangeUIElementBeDrawn() Then

            Dim timeRangeUI As New SingleDayAppointmentTimeRangeUIElement(Me)
            Me.ChildElements.Add(timeRangeUI)

            ' Now, take care of the SubjectUIElement
            Dim sdaSubjectUIElem As SingleDayAppointmentSubjectUIElement = Me.GetSingleDayAppointmentSubjectUIElement(oldElements)
            ' Example: an inner rect at left 10 and width 120 with a 34-pixel time strip puts the
            ' subject at 44 with width 86.
            sdaSubjectUIElem.Rect = New Rectangle(insideRect.Left + timeRangeUI.Rect.Width, insideRect.Top, insideRect.Width - timeRangeUI.Rect.Width, insideRect.Height)
            Me.ChildElements.Add(sdaSubjectUIElem)
        Else
            Dim sdaSubjectUIElem As SingleDayAppointmentSubjectUIElement = Me.GetSingleDayAppointmentSubjectUIElement(oldElements)
            sdaSubjectUIElem.Rect = insideRect
            Me.ChildElements.Add(sdaSubjectUIElem)
        End If

    End Sub

    ' Returns whether the time range ui element should be drawn. It is not drawn in the following cases:
    ' 1. Dealing with an Appt which is all day event.
    ' 2. The time display style is set to none.
    ' 3. There is not enough room for the time range text or the clock images.
    Private Function ShouldTimeRangeUIElementBeDrawn() As Boolean

        ' All-day appointments never show times.
        If Me.Appointment.AllDayEvent Then
            Return False
        End If

        Dim mv As UltraMonthViewSingleBase = DirectCast(MyBase.Control, UltraMonthViewSingleBase)

        If mv.TimeDisplayStyle = TimeDisplayStyleEnum.None Then
            Return False
        End If

        ' Determine the rect inside the borders of this element
        Dim insideRect As Rectangle = RectInsideBorders

        ' The time range is drawn as a text element with a
        ' predefined string so it can simply be measured.
        '
        If mv.TimeDisplayStyle <> TimeDisplayStyleEnum.Clock Then
            ' Text times are shown only when the inner width is more than twice the measured
            ' string, which leaves at least as much room for the subject. Example: a 50-pixel
            ' string needs more than 100 pixels.
            If insideRect.Width > mv.MeasureString(Me.GetTimeRangeDisplayString(False), Me).Width * 2 Then
                Return True
            End If
            Return False
        Else
            Dim clockImgSize As Integer = mv.GetClockImageSizeConst()
            ' draw the time range display area if there is room for more than two clock images
            Return insideRect.Width > clockImgSize * 2 + 1
        End If

    End Function

    ' If an element of type SingleDayAppointmentSubjectUIElement exists in the collection of UIElements
    ' assign that to variable.subjectElement and remove it from the collection of ui elements. 
    ' Else create an instance of SingleDayAppointmentSubjectUIElement and return it.
    Private Function GetSingleDayAppointmentSubjectUIElement(ByVal oldElements As UIElementsCollection) As SingleDayAppointmentSubjectUIElement
        Dim subjectElement As SingleDayAppointmentSubjectUIElement = Nothing
        ' Reuses the subject element from the previous layout when there is one. A new one is made
        ' only when none is found.
        subjectElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(SingleDayAppointmentSubjectUIElement), True, Nothing), SingleDayAppointmentSubjectUIElement)

        If Not subjectElement Is Nothing Then
            Return subjectElement
        End If

        Return New SingleDayAppointmentSubjectUIElement(Me)
    End Function

    ' This function returns the string which we draw as the part of the appoointments.
    ' Called from the SingleDayAppointmentsTimeRangeUIElement
    Friend Function GetTimeRangeDisplayString(ByVal ignoreControlProperties As Boolean) As String
        Dim mv As UltraMonthViewSingleBase = DirectCast(MyBase.Control, UltraMonthViewSingleBase)

        ' UseSystemSetting returns here, before ignoreControlProperties is looked at.
        If mv.TimeDisplayStyle = TimeDisplayStyleEnum.UseSystemSetting Then
            If mv.AppointmentEndTimeVisible Then
                Return UltraScheduleControlBase.GetFormattedAppointmentTime(Me.Appointment, False) + "-" + _
                    UltraScheduleControlBase.GetFormattedAppointmentTime(Me.Appointment, True)
            Else
                Return UltraScheduleControlBase.GetFormattedAppointmentTime(Me.Appointment, False)
            End If
        End If

        Dim startTime As String = ""
        Dim endTime As String = ""
        Dim dash As String = ""
        Dim use12HourFormat As Boolean = True

        ' This applies only to styles other than UseSystemSetting. It always gives both ends in
        ' 12-hour form, whatever AppointmentEndTimeVisible and TimeDisplayStyle say.
        If ignoreControlProperties Then
            startTime = mv.GetTimeWithAMPMDesignator(Me.Appointment.StartDateTime, True)
            endTime = mv.GetTimeWithAMPMDesignator(Me.Appointment.EndDateTime, True)
            Return startTime + "-" + endTime
        End If

        ' The clock style draws images instead of text.
        If mv.TimeDisplayStyle = TimeDisplayStyleEnum.Clock Then
            Return String.Empty
        End If

        If mv.TimeDisplayStyle = TimeDisplayStyleEnum.Time24Hour Then
            use12HourFormat = False
        End If

        ' Every style other than Time24Hour, Clock and UseSystemSetting uses the 12-hour form with
        ' an AM/PM designator.
        If use12HourFormat Then
            startTime = mv.GetTimeWithAMPMDesignator(Me.Appointment.StartDateTime, True)
        Else
            ' "HH:mm" gives 24-hour time, for example 14:05.
            startTime = Me.Appointment.StartDateTime.ToString("HH:mm")
        End If

        ' Don't show end time if only start time is visible
        If mv.AppointmentEndTimeVisible Then
            If use12HourFormat Then
                endTime = mv.GetTimeWithAMPMDesignator(Me.Appointment.EndDateTime, True)
            Else
                endTime = Me.Appointment.EndDateTime.ToString("HH:mm")
            End If
            dash = "-"
        End If

        ' With the end time hidden, the dash and end stay empty and only the start is returned.
        Return startTime + dash + endTime

    End Function

    ' Returns the rect in which the edit control should be positioned
    Friend Function GetEditControlRect() As Rectangle
        Dim mv As UltraMonthViewSingleBase = DirectCast(MyBase.Control, UltraMonthViewSingleBase)
        Dim padding As Integer = mv.GetDefaultPaddingConst()
        ' The edit box starts after the subject's left edge plus padding, so it does not cover the
        ' time range. Without a subject element it starts at this element's left plus padding.
        Dim x As Integer = MyBase.Rect.Left + padding
        Dim i As Integer
        For i = 0 To Me.ChildElements.Count - 1
            If TypeOf ChildElements(i) Is SingleDayAppointmentSubjectUIElement Then
                Dim sdasUIElem As SingleDayAppointmentSubjectUIElement = DirectCast(ChildElements(i), SingleDayAppointmentSubjectUIElement)
                x = sdasUIElem.Rect.Left + padding
                Exit For
            End If
        Next i
        ' Insets two pixels at top and bottom. Example: top 100 and height 20 give y 102 and
        ' height 16.
        Dim y As Integer = MyBase.Rect.Top + 2
        Dim height_ As Integer = MyBase.Rect.Height - 4
        Dim width_ As Integer = Me.RectInsideBorders.Right - x
        Return New Rectangle(x, y, width_, height_)
    End Function

    Protected Overrides Function OnMouseDown(ByVal args As System.Windows.Forms.MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
        Dim control_ As UltraMonthViewSingleBase = TryCast(Me.Control, UltraMonthViewSingleBase)

        ' Pressing on a resize edge first commits any in-place edit of this appointment.
        If adjustableArea AndAlso Not control_ Is Nothing AndAlso control_.EditorInfoProvider.IsActivityInEditMode(Me.Appointment) Then
            control_.EditorInfoProvider.ExitEditMode(True)
        End If

        If args.Button = MouseButtons.Left Then
            If adjustableArea Then
                ' Remember when we started resizing and which end is being resized
                captureMouseForElement = Me
                Me.isResizing = True

                Dim startDate As DateTime = Me.Appointment.StartDateTime.Date
                Dim pt As New Point(args.X, args.Y)
                ' Any point in the adjustable area that is not on the right edge counts as the
                ' left edge.
                If PointInRightAdjustableArea(pt) Then
                    Me.IsRightResize = True
                    Me.IsLeftResize = False
                Else
                    Me.IsRightResize = False
                    Me.IsLeftResize = True
                End If

                ' Both dates start at the start date, so the first move onto another day applies a
                ' change.
                Me.dragInfo.StartDragDate = startDate
                Me.dragInfo.LastDragDate = startDate

                Return True
            End If
        End If

        Return MyBase.OnMouseDown(args, adjustableArea, captureMouseForElement)
    End Function
    Protected Overrides Sub OnMouseMove(ByVal args As System.Windows.Forms.MouseEventArgs)
        ' If we are resizing the get the date from the mouse location
        If Me.isResizing Then

            Dim mv As UltraMonthViewSingleBase = DirectCast(Me.Control, UltraMonthViewSingleBase)

            Dim date_ As DateTime

            ' Month view and week view use different DayUIElement types, so hit testing is done
            ' per control. Moves that are not over a day are ignored.
            If TypeOf mv Is UltraMonthViewSingle Then
                Dim mvs As UltraMonthViewSingle = DirectCast(mv, UltraMonthViewSingle)
                Dim dayElement As DayUIElement = mvs.GetDayUIElementFromPoint(args.X, args.Y)

                If Not dayElement Is Nothing Then
                    date_ = dayElement.Date
                Else
                    Return
                End If
            Else
                ' We need to use the DayUIElement for the week view so we get the
                ' accessibility info in the element.
                '
                Dim weekViewControl As UltraWeekView = DirectCast(mv, UltraWeekView)
                Dim dayElement As Infragistics.Win.UltraWinSchedule.WeekView.DayUIElement = weekViewControl.GetDayUIElementFromPoint(args.X, args.Y)

                If dayElement IsNot Nothing Then
                    date_ = dayElement.Date
                Else
                    Return
                End If

            End If

            ' Resizing across owners is not allowed because
            ' we would need a way to update not only
            ' the object in the owner's collection but also
            ' the duplicate. Likewise since days can share
            ' objects as well we may run into the same problem.
            '
            If mv.IsAppointmentGroupingInEffect Then

                Dim ownerAtPoint As Owner = mv.GetOwnerFromPoint(args.X, args.Y)

                ' A point with no owner does not stop the resize; only a different owner does.
                If ownerAtPoint IsNot Nothing AndAlso ownerAtPoint IsNot Me.Appointment.Owner Then
                    Return
                End If
            End If

            ' The appointment only changes when the pointer reaches another day, so moves within
            ' the same day do nothing.
            If mv.RemoveTime(date_) <> Me.dragInfo.LastDragDate Then
                Dim pt As New Point(args.X, args.Y)

                If Me.IsRightResize Then
                    ' Only the date part changes. The hour, minute and second are kept, and
                    ' milliseconds are dropped.
                    Me.Appointment.EndDateTime = New DateTime(date_.Year, date_.Month, date_.Day, Me.Appointment.EndDateTime.Hour, Me.Appointment.EndDateTime.Minute, Me.Appointment.EndDateTime.Second)
                Else
                    Me.Appointment.StartDateTime = New DateTime(date_.Year, date_.Month, date_.Day, Me.Appointment.StartDateTime.Hour, Me.Appointment.StartDateTime.Minute, Me.Appointment.StartDateTime.Second)
                End If

                ' The whole control is laid out again, since the appointment may now cover other
                ' days.
                mv.GetControlUIElement().DirtyChildElements(True)

                ' Stored without the time, to match the date compared above.
                Me.dragInfo.LastDragDate = date_.Date
            End If
        End If
    End Sub
    Protected Overrides Function OnMouseUp(ByVal args As System.Windows.Forms.MouseEventArgs) As Boolean
        If Me.isResizing Then
            ' Ending a resize returns here without calling the base class handling.
            Me.isResizing = False
            Return True
        End If

        Return MyBase.OnMouseUp(args)
    End Function

#Region "Nested Type: SingleDayAppointmentAccessibleObject"

    ' Accessibility
    ''' <summary>
    ''' AccessibleObject implementation for Infragistics.Win.UltraWinSchedule.MonthViewSingle.SingleDayAppointmentUIElement
    ''' </summary>
    Public Class SingleDayAppointmentAccessibleObject
        Inherits AccessibleObjectWrapper

        ''' <summary>
        ''' The element this object describes. The constructor rejects Nothing, so members use it
        ''' without checking.
        ''' </summary>
        Private appointmentElement As SingleDayAppointmentUIElement

        ''' <summary>
        ''' SingleDayAppointmentAccessibleObject constructor
        ''' </summary>
        ''' <param name="singleDayAppointmentUIElement"></param>
        Public Sub New(ByVal singleDayAppointmentUIElement As SingleDayAppointmentUIElement)
            If singleDayAppointmentUIElement Is Nothing Then
                Throw New ArgumentNullException("singleDayAppointmentUIElement")
            End If

            Me.appointmentElement = singleDayAppointmentUIElement
        End Sub

        ''' <summary>
        ''' Bounds accessor
        ''' </summary>
        Public Overrides ReadOnly Property Bounds() As Rectangle
            Get
                Dim c As Control = Me.appointmentElement.Control
                If c Is Nothing OrElse Not c.IsHandleCreated Then
                    Return Rectangle.Empty
                End If

                ' Uses the clipped rect in screen coordinates. The result is empty before the
                ' handle exists, and State turns an empty result into Offscreen.
                Return c.RectangleToScreen(Me.appointmentElement.ClipRect)
            End Get
        End Property

        ''' <summary>
        ''' If this element contains in place editor returns its accessibility object
        ''' </summary>
        Public Overrides Function GetChild(ByVal index As Integer) As AccessibleObject
            ' Index 0 is the in-place editor, which is Nothing when the appointment is not being
            ' edited, matching a GetChildCount of 0.
            If 0 = index Then
                Return Me.appointmentElement.EditorAccessibilityObject
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' If this element contains in place editor returns 1 else returns 0
        ''' </summary>
        Public Overrides Function GetChildCount() As Integer
            If Not Me.appointmentElement.EditorAccessibilityObject Is Nothing Then
                Return 1
            End If

            Return 0
        End Function
        Protected Overrides Function GetMarshallingControl() As Control
            Return Me.appointmentElement.Control
        End Function
        Public Overrides Function GetSelected() As AccessibleObject
            If (Me.State And AccessibleStates.Selected) <> AccessibleStates.Selected Then
                Return Nothing
            End If

            Return MyBase.AccessibleObject
        End Function

        Public Overrides Property Name() As String
            Get
                ' A name that was set explicitly wins over the generated "Appointment: subject /
                ' From start to end" text.
                Dim baseName As String = MyBase.Name
                If Not baseName Is Nothing AndAlso baseName.Length > 0 Then
                    Return baseName
                End If

                Dim builder As New System.Text.StringBuilder
                builder.Append("Appointment: ")
                builder.Append(Me.appointmentElement.Appointment.Subject)

                builder.Append(Environment.NewLine)
                builder.Append("From ")

                ' ToShortTimeString follows the current culture, not TimeDisplayStyle.
                builder.Append(Me.appointmentElement.Appointment.StartDateTime.ToShortTimeString())
                builder.Append(" to ")

                builder.Append(Me.appointmentElement.Appointment.EndDateTime.ToShortTimeString())
                Return builder.ToString()

            End Get
            Set(ByVal value As String)
                MyBase.Name = value
            End Set
        End Property

        Public Overrides Function Navigate(ByVal navdir As AccessibleNavigation) As AccessibleObject
            Dim dayElement As DayUIElement = TryCast(Me.appointmentElement.GetAncestor(GetType(DayUIElement)), DayUIElement)
            If dayElement Is Nothing Then
                Return Nothing
            End If

            'Process left and right
            Dim accObject As AccessibleObject = dayElement.NavigateActivities(Me.appointmentElement, navdir)
            If Not accObject Is Nothing Then
                Return accObject
            End If

            Return MyBase.Navigate(navdir)
        End Function

        Public Overrides ReadOnly Property Parent() As AccessibleObject
            Get
                If Me.appointmentElement.parentElement Is Nothing Then
                    Return Nothing
                End If
                Return Me.appointmentElement.parentElement.AccessibilityInstance
            End Get
        End Property
        Public Overrides ReadOnly Property Role() As AccessibleRole
            Get
                Return AccessibleRole.StaticText
            End Get
        End Property
        Public Overrides Sub [Select](ByVal flags As AccessibleSelection)
            Dim selectionManager As ISelectionManager = TryCast(Me.appointmentElement.Control, ISelectionManager)
            If selectionManager Is Nothing Then
                Return
            End If
        End Sub


        Public Overrides ReadOnly Property State() As AccessibleStates
            Get
                Dim appt As Appointment = Me.appointmentElement.Appointment
                Dim state_ As AccessibleStates = AccessibleStates.None

                Dim mvs As UltraMonthViewSingleBase = TryCast(Me.appointmentElement.Control, UltraMonthViewSingleBase)

                If mvs Is Nothing Then
                    Return state_
                End If

                ' Disabled takes precedence over hidden, and hidden over selectable. Only a
                ' visible appointment in an enabled control can be Selectable, Focusable, Selected
                ' or Focused.
                If Not mvs.Enabled Then
                    state_ = state_ Or System.Windows.Forms.AccessibleStates.Unavailable
                ElseIf Not mvs.Visible OrElse Not appt.VisibleResolved Then
                    state_ = state_ Or System.Windows.Forms.AccessibleStates.Invisible
                Else
                    state_ = state_ Or System.Windows.Forms.AccessibleStates.Selectable
                    state_ = state_ Or System.Windows.Forms.AccessibleStates.Focusable

                    'If the month is in edit mode and this is the appt in the edit mode
                    'thn set the state.
                    If appt.Selected Then
                        state_ = state_ Or System.Windows.Forms.AccessibleStates.Selected
                    End If

                    'Check to see if the appt is in edit state.
                    Dim embeddableEditorOwner As IEmbeddableEditorOwner = TryCast(Me.appointmentElement.Control, IEmbeddableEditorOwner)
                    ' Focused here means this appointment is being edited in place.
                    If Not embeddableEditorOwner Is Nothing AndAlso embeddableEditorOwner.IsActivityInEditMode(appointmentElement.Appointment) Then
                        state_ = state_ Or System.Windows.Forms.AccessibleStates.Focused
                    End If
                End If

                ' Offscreen is added on top of whatever state was set above.
                If Me.Bounds.IsEmpty Then
                    state_ = state_ Or System.Windows.Forms.AccessibleStates.Offscreen
                End If

                Return state_
            End Get
        End Property
        Public Overrides Property Value() As String
            Get
                Return appointmentElement.Appointment.Subject
            End Get
            Set(ByVal value As String)
                ' Setting Value renames the appointment's subject.
                appointmentElement.Appointment.Subject = value
            End Set
        End Property
    End Class
#End Region
    ' Accessibility
    ''' <summary>
    ''' IsAccessibleElement accessor.
    ''' </summary>
    Public Overrides ReadOnly Property IsAccessibleElement() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' AccessibbilityInstance accessor
    ''' </summary>
    Public Overrides ReadOnly Property AccessibilityInstance() As System.Windows.Forms.AccessibleObject
        Get
            ' Created once and cached for the life of the element. A month view control supplies
            ' its own object; any other control gets the nested wrapper.
            If Me.accessibleInstance Is Nothing Then
                Dim monthView As UltraMonthViewSingle = TryCast(Me.Control, UltraMonthViewSingle)

                If Not monthView Is Nothing Then
                    Me.accessibleInstance = monthView.CreateAccessibilityInstance(DirectCast(Me, Object))
                Else
                    Me.accessibleInstance = (New SingleDayAppointmentAccessibleObject(Me)).AccessibleObject
                End If
            End If
            Return Me.accessibleInstance
        End Get
    End Property

    Friend ReadOnly Property EditorAccessibilityObject() As AccessibleObject
        Get
            Dim monthView As UltraMonthViewSingle = TryCast(Me.Control, UltraMonthViewSingle)

            If monthView Is Nothing Then
                Return Nothing
            End If

            ' The editor's accessible object exists only while this appointment is in edit mode.
            ' It is created anew on every call, with this element as its parent.
            If Not monthView.EditorInfoProvider.IsActivityInEditMode(Me.Appointment) Then
                Return Nothing
            End If

            Dim editor As EmbeddableEditorBase = monthView.EditorInfoProvider.GetEditor(Me.Appointment)

            If editor Is Nothing Then
                Return Nothing
            End If

            Return editor.CreateAccessibilityInstance(Me.AccessibilityInstance, monthView.EmbeddableEditorOwner, Me.Appointment)
        End Get
    End Property

End Class


End Namespace
