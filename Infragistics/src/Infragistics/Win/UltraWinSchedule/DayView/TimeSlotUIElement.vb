#Region "Imports statements"

Imports Infragistics.Shared
Imports Infra = Infragistics.Win
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Text
#End Region

Namespace Infragistics.Win.UltraWinSchedule.DayView

''' <summary>
''' Paints one time slot of a day column: the background from selection and working-hour
''' appearances, the grid lines, the idle time bar at the left, and the part of that bar covered by
''' events shown in the all-day area. PrimaryContext is always the TimeSlot at TimeSlotIndex.
''' </summary>
Public Class TimeSlotUIElement
    Inherits UIElement

#Region " Restrictions"
    ''' <summary>
    ''' Width in pixels of the bar at the left of the slot. The fill inside it is COLOR_BAR_WIDTH -
    ''' 1 wide, a separator line sits at x = COLOR_BAR_WIDTH, and the horizontal grid lines start
    ''' one pixel further right. With Left 0, the fill covers x 1 to 5, the line is at x 6 and the
    ''' grid lines start at x 7.
    ''' </summary>
    Friend Shared ReadOnly COLOR_BAR_WIDTH As Integer = 6
#End Region

#Region " Member Variables"

    Private m_timeSlotIndex As Integer
    Private m_isFirstTimeSlot As Boolean
    Private m_inFirstVisibleDay As Boolean
    ''' <summary>
    ''' Holds the button of the latest mouse down on this element. It starts as zero, meaning no
    ''' button, so a double-click with no recorded press opens no dialog.
    ''' </summary>
    Private lastMouseDownButton As MouseButtons = CType(0, Windows.Forms.MouseButtons)

#End Region

#Region " Constructor"

    Public Sub New(ByVal parent As UIElement, ByVal timeSlotIndex As Integer, ByVal isFirstTimeSlot As Boolean, ByVal inFirstVisibleDay As Boolean)
        MyBase.New(parent)
        Me.m_timeSlotIndex = timeSlotIndex
        Me.m_isFirstTimeSlot = isFirstTimeSlot
        Me.m_inFirstVisibleDay = inFirstVisibleDay
        ' PrimaryContext must follow the slot index; the TimeSlotIndex setter refreshes it
        ' whenever the index changes.
        Me.PrimaryContext = Me.DayView.TimeSlots(timeSlotIndex)
    End Sub
#End Region

#Region " Overrides of UIElement"

    Protected Overrides Sub DrawBorders(ByRef drawParams As UIElementDrawParams)
        ' no borders
    End Sub


    ' About the BorderColor property of the appearance object for this element...
    ' A border color depends on if the TimeSlotUIElement for the top of the hour
    ' and if the TimeSlotUIElement is in a working/non-working hour.  The 15 minute
    ' increment TimeSlotUIElements have two working hour colors available per slot
    ' (in order to achieve a more subtle timeslot border in a more rounded visual style,
    ' such as Office 2003 style).
    '
    ' So...for this element the appearance property must be explicity set as to become
    ' applicable.  Merged border color values from another element (such as the DayUIElement)
    ' do not become applicable here.  If no border color on this TimeSlotUIElement has
    ' been set, then set it here based upon whether this is for the top of the hour or not,
    ' and if it is in working/non-working hour or not.
    '
    ' For this element, any border color value merged will be overidden if no explicity
    ' value was set on the TimeSlotUIElement or any higher level of the user interface element
    ' hierarchy above this element.
    '
    Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)


        ' Determine if we need to set the BorderColor properly for this TimeSlotUIElement
        '
        Dim adjustBorderColor As Boolean = (requestedProps And AppearancePropFlags.BorderColor) = AppearancePropFlags.BorderColor

        Dim dayView As UltraDayView = Me.DayView

        Dim owner As Owner = Nothing

        ' Owner-specific appearances apply only when the view groups by owner. With
        ' GroupingStyle.None, owner stays Nothing and those merges are skipped.
        If dayView.GroupingStyle <> DayViewGroupingStyle.None Then
            Dim dayUIElement As DayUIElement = TryCast(Me.GetAncestor(GetType(DayUIElement)), DayUIElement)
            If Not dayUIElement Is Nothing Then
                owner = dayUIElement.Owner
            End If
        End If
        Dim timeSlot As TimeSlot = dayView.TimeSlots(TimeSlotIndex)

        Dim isSelected As Boolean = dayView.IsDateTimeInSelectedTimeSlotRange(StartDateTime, Me.Owner)
        Dim inWorkingHour As Boolean = IsInWorkingHour(dayView)
        ' When HideSelection is on, selected slots take the working or non-working branch below,
        ' so they look unselected.
        If dayView.HideSelection = False AndAlso isSelected Then ' not interferring with not selected look
            If (Not owner Is Nothing) AndAlso owner.HasSelectedTimeSlotAppearance Then ' get selected appearance for a particular owner
                owner.SelectedTimeSlotAppearance.MergeData(appearance, requestedProps)
            End If

            If timeSlot.HasSelectedAppearance Then ' get selected appearance for the time slot
                timeSlot.SelectedAppearance.MergeData(appearance, requestedProps)
            End If

            If dayView.HasSelectedTimeSlotAppearance Then
                dayView.SelectedTimeSlotAppearance.MergeData(appearance, requestedProps)
            End If

            ' Sources merged earlier win. Defaults only fill properties that are still unset, and
            ' they come before dayView.Appearance. As a result, the built-in back color, border
            ' color and gradient take priority over the control's general appearance, while other
            ' properties can still come from it.
            Me.GetDefaultAppearancePropertyValues(dayView, appearance, requestedProps,
                adjustBorderColor, isSelected, inWorkingHour, timeSlot)
            If dayView.HasAppearance Then
                dayView.Appearance.MergeData(appearance, requestedProps)
            End If
        Else

            If inWorkingHour Then
                If Not owner Is Nothing AndAlso owner.HasWorkingHourTimeSlotAppearance Then ' get normal colors for working hour for an owner
                    owner.WorkingHourTimeSlotAppearance.MergeData(appearance, requestedProps)
                End If

                If timeSlot.HasWorkingHourAppearance Then ' get working hour appearance for the time slot
                    timeSlot.WorkingHourAppearance.MergeData(appearance, requestedProps)
                End If

                If dayView.HasWorkingHourTimeSlotAppearance Then
                    dayView.WorkingHourTimeSlotAppearance.MergeData(appearance, requestedProps)
                End If
                Me.GetDefaultAppearancePropertyValues(dayView, appearance, requestedProps,
                    adjustBorderColor, Me.IsSelected, inWorkingHour, timeSlot)
                If dayView.HasAppearance Then
                    dayView.Appearance.MergeData(appearance, requestedProps)
                End If
            Else
                If Not owner Is Nothing AndAlso owner.HasNonWorkingHourTimeSlotAppearance Then ' get normal colors for non working hour for there is an owner
                    owner.NonWorkingHourTimeSlotAppearance.MergeData(appearance, requestedProps)
                End If

                If timeSlot.HasNonWorkingHourAppearance Then ' get non working hour appearance for the time slot
                    timeSlot.NonWorkingHourAppearance.MergeData(appearance, requestedProps)
                End If

                If dayView.HasNonWorkingHourTimeSlotAppearance Then
                    dayView.NonWorkingHourTimeSlotAppearance.MergeData(appearance, requestedProps)
                End If

                Me.GetDefaultAppearancePropertyValues(dayView, appearance, requestedProps,
                    adjustBorderColor, isSelected, inWorkingHour, timeSlot)
                If dayView.HasAppearance Then
                    dayView.Appearance.MergeData(appearance, requestedProps)
                End If
            End If

        End If

        ' The base call resolves whatever is still requested. The BorderColor bit is cleared only
        ' after this call, so no later resolution further up the element chain can supply a border
        ' color this element did not resolve.
        MyBase.InitAppearance(appearance, requestedProps)

        ' Make sure the BorderColor bit is cleared out in the requestedProps.
        requestedProps = requestedProps And (Not AppearancePropFlags.BorderColor)

    End Sub


    ''' <summary>
    ''' Fills built-in defaults only for properties that are still requested and not already set,
    ''' and clears each bit it fills. Every style gets a flat gradient. Standard also gets a back
    ''' color, while Office2003 and VisualStudio2005 get both a back color and a border color. Any
    ''' other style gets nothing beyond the gradient.
    ''' </summary>
    Private Sub GetDefaultAppearancePropertyValues(ByVal dayView As UltraDayView, _
                                                    ByRef appearance As AppearanceData, _
                                                    ByRef requestedProps As AppearancePropFlags, _
                                                    ByVal adjustBorderColor As Boolean, _
                                                    ByVal isSelected As Boolean, _
                                                    ByVal inWorkingHour As Boolean, _
                                                    ByVal timeSlot As TimeSlot)

        ' Office 2003 style since Office 2003 looks like cliped time slots
        '
        Dim office2003Formatting As Boolean = Me.DayView.CalendarLook.ViewStyle = ViewStyle.Office2003

        Dim vs2005Formatting As Boolean = Me.DayView.CalendarLook.ViewStyle = ViewStyle.VisualStudio2005

        ' Selection colors are suppressed under HideSelection, whatever the caller passed in.
        If dayView.HideSelection Then
            isSelected = False
        End If

        ' Slots default to a flat fill; a gradient appears only when a merged appearance set one.
        If CBool(requestedProps And AppearancePropFlags.BackGradientStyle) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle) Then
            appearance.BackGradientStyle = GradientStyle.None
            requestedProps = requestedProps And (Not AppearancePropFlags.BackGradientStyle)
        End If

        ' Clear the ImageBackground property bit.
        '
        If 0 <> (requestedProps And AppearancePropFlags.ImageBackground) Then
            ' This bit is removed on every call, so no later step in this resolution gives a slot
            ' a background image.
            requestedProps = requestedProps And (Not AppearancePropFlags.ImageBackground)
        End If

        If ViewStyle.Standard = dayView.CalendarLook.ViewStyle Then

            ' in Standard Style show different colors based on if the time slot is in a selected range
            ' of time slots or not, and if the time slot is in the WorkingHour or a NonWorkingHour
            If isSelected Then
                If CBool(requestedProps And AppearancePropFlags.BackColor) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                    appearance.BackColor = Color.MidnightBlue
                    requestedProps = requestedProps And (Not AppearancePropFlags.BackColor) ' reset the Background Color flag
                End If

            Else
                If inWorkingHour Then

                    If CBool(requestedProps And AppearancePropFlags.BackColor) _
                        AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                        appearance.BackColor = dayView.DefaultWorkingHourTimeSlotBackColor
                        requestedProps = requestedProps And (Not AppearancePropFlags.BackColor) ' reset the Background Color flag
                    End If

                Else

                    If CBool(requestedProps And AppearancePropFlags.BackColor) _
                        AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                        appearance.BackColor = dayView.DefaultNonWorkingHourTimeSlotBackColor
                        requestedProps = requestedProps And (Not AppearancePropFlags.BackColor) ' reset the Background Color flag
                    End If
                End If
            End If

            ' since the Office2003 style formats TimeSlots like clipped Appointments the colors
            ' are different than the StandardStyle, where the DayUIElement is the only one
            ' displaying colors that differentiate the WorkingHours from the NonWorkingHours
            '
            ' this else clause represents the Office2003 style, where distinct Background and
            ' Border colors are comming from two elements, the DayUIElement and the TimeSlotUIElement
            '
        ElseIf office2003Formatting OrElse vs2005Formatting Then

            If isSelected Then
                If CBool(requestedProps And AppearancePropFlags.BackColor) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                    ' Office2003 uses the system Highlight color; VisualStudio2005 uses the view's
                    ' DefaultSelectedDateBackColor.
                    appearance.BackColor = If(office2003Formatting, SystemColors.Highlight, Me.DayView.DefaultSelectedDateBackColor)
                    requestedProps = requestedProps And (Not AppearancePropFlags.BackColor) ' reset the Background Color flag
                End If

            Else
                If inWorkingHour Then
                    If CBool(requestedProps And AppearancePropFlags.BackColor) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                        appearance.BackColor = dayView.DefaultWorkingHourTimeSlotBackColor
                        requestedProps = requestedProps And (Not AppearancePropFlags.BackColor) ' reset the Background Color flag
                    End If

                Else
                    If CBool(requestedProps And AppearancePropFlags.BackColor) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                        appearance.BackColor = dayView.DefaultNonWorkingHourTimeSlotBackColor
                        requestedProps = requestedProps And (Not AppearancePropFlags.BackColor) ' reset the Background Color flag
                    End If

                End If

            End If

            ' Set the border color explicity for the TimeSlotUIElement
            '
            If (CBool(requestedProps And AppearancePropFlags.BorderColor) OrElse adjustBorderColor) Then
                ' The outer test also checks adjustBorderColor, which was captured before any
                ' merge, because requestedProps may no longer carry the BorderColor bit at this
                ' point. A color that was explicitly set is kept here.
                If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor) Then

                    appearance.BorderColor = If(inWorkingHour, dayView.DefaultWorkingHourTimeSlotBorderColor, dayView.DefaultNonWorkingHourTimeSlotBorderColor)

                    requestedProps = requestedProps And (Not AppearancePropFlags.BorderColor) ' reset the Border Color flag
                End If

                ' to approximate the border color drawn for the TimeSlot at the top of the hour
                '
                If timeSlot.StartTime.Minute <> 0 Then
                    ' This applies even to an explicitly set color. A 9:00 slot keeps the resolved
                    ' color, while 9:15 and 9:30 slots get the color derived from it.
                    appearance.BorderColor = Outlook2003Colors.GetIntraHourTimeSlotBorderColor(appearance.BorderColor)
                End If

            End If
        End If

    End Sub


    ''' <summary>
    ''' Compares times of day only: dates are fixed to 1/1/0001 and seconds are dropped. The day's
    ''' work status comes from the parent's date, and a non-work day is never in working hours.
    ''' </summary>
    Private Function IsInWorkingHour(ByVal dayView As UltraDayView) As Boolean

        Dim timeSlot As TimeSlot = dayView.TimeSlots(TimeSlotIndex)


        Dim timeSlotStartTime As DateTime = New DateTime(1, 1, 1, _
            timeSlot.StartTime.Hour, _
            timeSlot.StartTime.Minute, 0)

        ' Requires the direct parent to be a DayUIElement; the direct cast throws otherwise.
        Dim GetDayUIElementDateTime As DateTime = CType(CType(Me.Parent, DayUIElement).GetContext(GetType(DateTime)), DateTime)
        Dim dayOfWeek As DayOfWeek = dayView.CalendarInfo.DaysOfWeek(GetDayUIElementDateTime.DayOfWeek)
        If Not dayOfWeek.IsWorkDay Then
            Return False
        End If

        Dim startWorkingHourTime As DateTime = New DateTime(1, 1, 1, _
           dayOfWeek.WorkDayStartTime.Hour, _
           dayOfWeek.WorkDayStartTime.Minute, 0)

        ' The end becomes inclusive by subtracting one minute. With hours of 8:00 to 17:00 the end
        ' is 16:59, so a 16:30 slot is in and a 17:00 slot is out.
        Dim endWorkingHourTime As DateTime = New DateTime(1, 1, 1, _
            dayOfWeek.WorkDayEndTime.AddMinutes(-1).Hour, _
            dayOfWeek.WorkDayEndTime.AddMinutes(-1).Minute, 0)


        ' When the start is later than the end, the hours wrap past midnight. For 22:00 to 06:00
        ' (end 05:59), the 23:00 and 05:45 slots are in and the 12:00 slot is out.
        If startWorkingHourTime > endWorkingHourTime Then
            If (timeSlotStartTime >= endWorkingHourTime) AndAlso (timeSlotStartTime < startWorkingHourTime) Then
                Return False
            Else
                Return True
            End If
        Else
            If (timeSlotStartTime >= startWorkingHourTime) AndAlso (timeSlotStartTime <= endWorkingHourTime) Then
                Return True
            Else
                Return False
            End If
        End If

    End Function

    ''' <summary>
    ''' Drawing order matters. The top line is drawn first, then the bottom line (Standard only),
    ''' the left edge, and the separator line. The idle fill comes next, and the all-day fill is
    ''' painted last so it covers the idle fill.
    ''' </summary>
    Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
        Dim dayView As UltraDayView = TryCast(drawParams.ControlElement.Control, UltraDayView)

        ' The top line is drawn at rect.Top - 1, one row above this element's rectangle.
        Dim rect As Rectangle = Me.RectInsideBorders
        Dim borderColor As Color = Color.Empty
        Dim borderPen As Pen = Nothing
        Dim penToUse As Pen = Nothing

        Dim appearance As AppearanceData = drawParams.AppearanceData
        ' A border pen exists only when the resolved appearance set a border color; otherwise the
        ' system gray pens are used.
        If appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor) Then
            borderColor = appearance.BorderColor
            borderPen = drawParams.GetPen(DrawCache.PenType.Solid, borderColor)
        End If

        Dim grayPen As Pen = drawParams.GetPen(DrawCache.PenType.ControlDark, SystemColors.ControlDark)
        Dim grayDarkPen As Pen = drawParams.GetPen(DrawCache.PenType.ControlDarkDark, SystemColors.ControlDarkDark)

        If borderColor <> Color.Empty Then
            penToUse = borderPen
        Else
            penToUse = grayPen
        End If

        ' to the right of the color bar currently used for drawing the idle time
        ' and time occupied by all day events draw the horizontal line
        '
        drawParams.Graphics.DrawLine(penToUse, New Point(rect.Left + COLOR_BAR_WIDTH + 1, rect.Top - 1), New Point(rect.Right - 1, rect.Top - 1))

        ' draw the bottom line
        '
        If dayView.CalendarLook.ViewStyle = ViewStyle.Standard Then
            drawParams.Graphics.DrawLine(penToUse, New Point(rect.Left + COLOR_BAR_WIDTH + 1, rect.Bottom - 1), New Point(rect.Right - 1, rect.Bottom - 1))
        End If

        ' draw the vertical left border of the DayUIElement
        '
        If Not InFirstVisibleDay AndAlso dayView.CalendarLook.ViewStyle = ViewStyle.Office2003 Then
            grayPen = drawParams.GetPen(DrawCache.PenType.[Solid], System.Drawing.SystemColors.WindowText)
        End If

        ' The first visible day draws its left edge with ControlDark. Other days use the border
        ' color, or ControlDarkDark when none is set.
        If InFirstVisibleDay Then
            penToUse = grayPen
        ElseIf borderColor <> Color.Empty Then
            penToUse = borderPen
        Else
            penToUse = grayDarkPen
        End If
        drawParams.Graphics.DrawLine(penToUse, New Point(rect.Left, rect.Top), New Point(rect.Left, rect.Bottom))

        ' draw the idle time bar
        ' on a DarkDark line since the color will change, the SystemColor line will not show through
        '
        If dayView.CalendarLook.ViewStyle = ViewStyle.Office2003 Then
            grayPen = drawParams.GetPen(DrawCache.PenType.[Solid], System.Drawing.SystemColors.WindowText)
        End If

        If borderColor <> Color.Empty Then
            penToUse = borderPen
        Else
            penToUse = grayDarkPen
        End If
        drawParams.Graphics.DrawLine(penToUse, New Point(rect.Left + COLOR_BAR_WIDTH, rect.Top), New Point(rect.Left + COLOR_BAR_WIDTH, rect.Bottom))

        ' offset one in the X direction
        ' reduce the width by 1 to leave a DarkDark line between the idle bar and the time occupied by all day bar
        '
        Dim barRect As Rectangle = rect
        barRect.X += 1
        ' The fill spans Left + 1 through Left + COLOR_BAR_WIDTH - 1, leaving the separator line
        ' at Left + COLOR_BAR_WIDTH untouched.
        barRect.Width = COLOR_BAR_WIDTH - 1
        Dim solidIdleBrush As Brush = drawParams.CreateSolidBrush(dayView.IdleTimeBarColor)
        drawParams.Graphics.FillRectangle(solidIdleBrush, barRect)
        solidIdleBrush.Dispose()

        Dim startPixel As Integer = 0
        Dim endPixel As Integer = 0
        Dim barColor As Color

        If GetPortionOfTimeSlotUsedByAllDayEvents(startPixel, endPixel, barColor) Then
            ' move the start of the rectangle down to start at the top of the all day event and
            ' reduce the size of the rectangle to be only as tall as the duration of the all day event
            '
            barRect.Y += startPixel
            ' endPixel is inclusive, hence the + 1. With a slot height of 20, a 30-minute interval
            ' and an event covering minutes 0 to 15, start is 0 and end is 10, giving a height of
            ' 11.
            barRect.Height = endPixel - startPixel + 1

            If barColor = Color.Empty Then
                ' Appointments without a BarColor are drawn in blue.
                barColor = Color.Blue
            End If
            ' draw all day event time slot proportions
            '
            Dim solidAllDayEventBrush As Brush = drawParams.CreateSolidBrush(barColor)
            drawParams.Graphics.FillRectangle(solidAllDayEventBrush, barRect)
            solidAllDayEventBrush.Dispose()
        End If
    End Sub


    ''' <summary>
    ''' Builds a new SelectableTimeSlot on each access. Its visibleDay is Nothing when there is no
    ''' DayUIElement ancestor.
    ''' </summary>
    Public Overrides ReadOnly Property SelectableItem() As Infragistics.Shared.ISelectableItem
        Get
            Dim dayUIElement As DayUIElement = TryCast(Me.GetAncestor(GetType(DayUIElement)), DayUIElement)
            Dim visibleDay As VisibleDay = If(dayUIElement Is Nothing, Nothing, dayUIElement.VisibleDay)
            Return New SelectableTimeSlot(Me.DayView, Me.StartDateTime, Me.EndDateTime, SelectableTimeSlotType.TimeSlotSelection, Me.OverallPosition, Me.Owner, visibleDay)
        End Get
    End Property


    Protected Overrides Sub OnDoubleClick(ByVal adjustableArea As Boolean)

        MyBase.OnDoubleClick(adjustableArea)

        Dim dayView As UltraDayView = Me.DayView

        ' Open the appointment dialog when double-clicking on a day area if the AutoAppointmentDialog
        ' is true and the particular day area wasn't clicked while button
        ' other than MouseButtons.Left was clicked (we want dialog to open when
        ' clicking on the day area, but since we save the button on OnMouseDown 
        ' the MouseButton.Left value will also persist in the lastMouseDownButton
        ' after pressing down the left button and clicking right button, so the condition
        ' below is to take care of that case.
        If dayView.AutoAppointmentDialog AndAlso MouseButtons.Left = Me.lastMouseDownButton Then

            ' Show the appointment dialog if the owner is not locked.
            ' When there is no DayUIElement ancestor, use the active owner.
            '
            Dim owner As Owner
            Dim dayUIElement As DayUIElement = TryCast(Me.GetAncestor(GetType(DayUIElement)), DayUIElement)
            If Not dayUIElement Is Nothing Then
                owner = dayUIElement.Owner
            Else
                owner = dayView.ActiveOwner
            End If

            ' A Nothing owner still gets the dialog; only a locked owner blocks it.
            If owner Is Nothing OrElse Not owner.Locked Then
                ' Ends any in-place appointment edit before the dialog opens.
                dayView.InPlaceApptEditManager.EndCurrentEdit(True)
                dayView.DisplayAppointmentDialog(False, Me.StartDateTime, owner, Me.TimeSlot.TimeSpanned)
            End If

        End If
    End Sub


    Protected Overrides Function OnMouseDown(ByVal e As MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
        Dim retValue As Boolean = MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
        ' Overwritten on every press, so it reflects only the most recent button.
        Me.lastMouseDownButton = e.Button
        Return retValue
    End Function
#End Region

#Region " Properties"

    Friend ReadOnly Property DayView() As UltraDayView
        Get
            Return CType(Me.Control, UltraDayView)
        End Get
    End Property

    Friend Property TimeSlotIndex() As Integer
        Get
            Return Me.m_timeSlotIndex
        End Get
        Set(ByVal Value As Integer)
            ' Setting the same index returns early and leaves PrimaryContext as it is.
            If Value = Me.m_timeSlotIndex Then
                Return
            End If
            Me.m_timeSlotIndex = Value
            Me.PrimaryContext = Me.DayView.TimeSlots(Me.m_timeSlotIndex)
        End Set
    End Property

    Friend ReadOnly Property OverallPosition() As Integer
        Get
            Dim dayView As UltraDayView = Me.DayView
            Dim dayUIElementIndex As Integer = dayView.VisibleDays.GetIndexOf(Me.VisibleDay)
            ' This is the index across all visible days. With 48 slots per day, slot 10 of the day
            ' at index 2 gives 2 * 48 + 10 = 106.
            Return (dayUIElementIndex * dayView.TotalTimeSlots) + TimeSlotIndex
        End Get
    End Property

    Friend ReadOnly Property TimeSlot() As TimeSlot
        Get
            Return Me.DayView.TimeSlots(Me.TimeSlotIndex)
        End Get
    End Property

    Friend Property IsFirstTimeSlot() As Boolean
        Get
            Return Me.m_isFirstTimeSlot
        End Get
        Set(ByVal Value As Boolean)
            Me.m_isFirstTimeSlot = Value
        End Set
    End Property


    Friend Property InFirstVisibleDay() As Boolean
        Get
            Return Me.m_inFirstVisibleDay
        End Get
        Set(ByVal Value As Boolean)
            Me.m_inFirstVisibleDay = Value
        End Set
    End Property

    Friend ReadOnly Property StartDateTime() As DateTime
        Get
            ' The time of day comes from the slot, and the date comes from DateResolved, which can
            ' differ from the parent's date.
            Return Me.DateResolved.Date.Add(Me.TimeSlot.StartTime.TimeOfDay)
        End Get
    End Property


    Friend ReadOnly Property EndDateTime() As DateTime
        Get
            Return Me.DateResolved.Date.Add(Me.TimeSlot.EndTime.TimeOfDay)
        End Get
    End Property


    ''' <summary>
    ''' This property will calculate and return a DateTime object that represents the
    ''' date of the given TimeSlotUIElement. This accounts for any LogicalDayOffset that
    ''' has been set on the TimeView and will calculate the appropriate date.
    ''' </summary>
    Friend ReadOnly Property DateResolved() As DateTime
        Get
            Dim dateTime As DateTime = CType(Me.Parent.GetContext(GetType(DateTime)), DateTime)
            Dim returnDateTime As DateTime = dateTime.Date

            Dim dayView As UltraDayView = Me.DayView
            Dim calendarInfo As UltraCalendarInfo = dayView.CalendarInfo

            Dim logicalDayOffset As TimeSpan = calendarInfo.LogicalDayOffset

            ' see if we have a logical day offset for this day. Most will, however,
            ' staying compatible with existing code - we only need to account for this
            ' if this property is set to something other than its default of TimeSPan.Zero
            ' (ie., Null, Nothing, 12 A.M.)
            If logicalDayOffset <> TimeSpan.Zero Then

                ' shift the return datetime by adding the logical day offset
                Dim totalMinutesOffset As Double = logicalDayOffset.TotalMinutes + Me.TimeSlot.OffsetFromDayStart.TotalMinutes
                ' For an offset of 360 minutes and an OffsetFromDayStart of 1200 minutes, the
                ' shift is 1560 minutes, which is 26 hours, so the date becomes the next calendar
                ' day.
                returnDateTime = returnDateTime.AddMinutes(totalMinutesOffset)

                ' now, reset the time
                returnDateTime = returnDateTime.Date

            End If

            Return returnDateTime

        End Get
    End Property

    Friend ReadOnly Property IsSelected() As Boolean
        Get
            ' Uses the same test as InitAppearance, so it still reports True under HideSelection.
            Return Me.DayView.IsDateTimeInSelectedTimeSlotRange(Me.StartDateTime, Me.Owner)

        End Get

    End Property

    Friend ReadOnly Property VisibleDay() As VisibleDay
        Get
            ' Looked up by StartDateTime's date, which under a logical day offset can be later
            ' than the parent's date.
            Return Me.DayView.VisibleDays(Me.StartDateTime.Date)
        End Get
    End Property


    Friend ReadOnly Property Owner() As Owner
        Get
            ' Only the direct parent is checked. InitAppearance and
            ' GetPortionOfTimeSlotUsedByAllDayEvents search ancestors instead, and only when
            ' grouped.
            Dim dayUIElement As DayUIElement = TryCast(Me.Parent, DayUIElement)
            If dayUIElement Is Nothing Then
                Return Nothing
            Else
                Return dayUIElement.Owner
            End If
        End Get
    End Property

#End Region ' Properties

#Region " Methods"


    ''' <summary>
    ''' Gets the portion of a time slot occupied by all day events 
    ''' </summary>
    ''' <param name="returnStartPixel">The pixels from the top of the TimeSlotUIElement to where the first all-day event starts</param>
    ''' <param name="returnEndPixel">The pixels from the top of the TimeSlotUIElement to where the last all-day event stops</param>
    ''' <param name="barColor">The color to use to draw the bar</param>
    ''' <returns>True if an all day event is found that covers part or all of the time slot or false if no all day event covers the time slot</returns>
    Friend Function GetPortionOfTimeSlotUsedByAllDayEvents(ByRef returnStartPixel As Int32, ByRef returnEndPixel As Int32, <System.Runtime.InteropServices.Out()> ByRef barColor As Color) As Boolean
        ' Minutes are counted from slotStart. Values of 99 and -1 mean nothing was found. slotEnd
        ' is one minute past the slot's EndTime.
        barColor = Color.Empty
        Dim dayView As UltraDayView = Me.DayView
        Dim startMinute As Integer = 99
        Dim endMinute As Integer = -1
        Dim timeSlot As TimeSlot = dayView.TimeSlots(Me.TimeSlotIndex)
        Dim dateTime As DateTime = CType(Me.Parent.GetContext(GetType(DateTime)), DateTime)
        Dim thisDay As DateTime = dateTime.Date
        Dim slotStart As DateTime = thisDay.Add(timeSlot.StartTime.TimeOfDay)
        Dim slotEnd As DateTime = thisDay.Add(timeSlot.EndTime.TimeOfDay).AddMinutes(1)

        ' fill the idle time bar based on all day events for the owner
        Dim owner As Owner = Nothing
        If Not dayView.GroupingStyle = DayViewGroupingStyle.None Then
            Dim dayUIElement As DayUIElement = TryCast(Me.GetAncestor(GetType(DayUIElement)), DayUIElement)
            If Not dayUIElement Is Nothing Then
                owner = dayUIElement.Owner
            End If
        End If

        ' Only appointments shown in the all-day area that are not themselves AllDayEvent are
        ' counted. When grouped, they are filtered by owner. The first match supplies the bar
        ' color, startMinute keeps the smallest offset and endMinute the largest.
        For Each aae As AllDayEvent In dayView.AllDayEventManager.Events
            If TypeOf aae.EventReference Is Appointment AndAlso Not CType(aae.EventReference, Appointment).AllDayEvent AndAlso dayView.DisplayAppointmentInAllDayEventArea(CType(aae.EventReference, Appointment)) Then
                If owner Is Nothing OrElse CType(aae.EventReference, Appointment).IsAssociatedWithOwner(owner) Then
                    ' Matches when the slot's start, or its end one minute past EndTime, falls
                    ' within the event, bounds included.
                    If (slotStart >= aae.StartTime AndAlso slotStart <= aae.EndTime) OrElse (slotEnd >= aae.StartTime AndAlso slotEnd <= aae.EndTime) Then
                        If barColor = Color.Empty Then
                            barColor = CType(aae.EventReference, Appointment).BarColor
                        End If
                        ' if the all day event starts before or at this time slot, make sure we use the whole slot
                        '
                        If aae.StartTime <= slotStart Then
                            startMinute = 0
                        Else
                            Dim timeSpan As TimeSpan = aae.StartTime - slotStart
                            ' if the minutes since slotStart are less than start minute, set start minute to this value
                            '
                            If timeSpan.TotalMinutes < startMinute Then
                                ' Convert.ToInt32 rounds to the nearest whole number, with halves
                                ' going to the even value.
                                startMinute = System.Convert.ToInt32(timeSpan.TotalMinutes)
                            End If
                        End If
                        ' if the all day event is longer than this slot, make sure we use the whole slot 
                        '
                        If aae.EndTime >= slotEnd Then
                            ' The integer value of TimeSlotInterval is treated here as the slot
                            ' length in minutes.
                            endMinute = CType(dayView.TimeSlotInterval, Integer)
                        Else
                            Dim timeSpan As TimeSpan = aae.EndTime - slotStart
                            ' if the minutes since slotStart is greater than endMinute, set endMinute to this value
                            '
                            If timeSpan.TotalMinutes > endMinute Then
                                endMinute = System.Convert.ToInt32(timeSpan.TotalMinutes)
                            End If
                        End If
                        ' once start minute is 0 and end minute is a full time slot, there will be no more extensions
                        ' of the used portion since we are using the whole slot
                        '
                        If startMinute = 0 AndAlso endMinute = CType(dayView.TimeSlotInterval, Integer) Then
                            ' The whole slot is covered, so later events cannot widen the bar.
                            Exit For
                        End If
                    End If
                End If
            End If

        Next

        If startMinute <> 99 AndAlso endMinute <> -1 Then
            ' With a 30-minute interval, a slot height of 20 and an event starting 10 minutes in
            ' that runs past the slot, start is 10 / 30 * 20 = 6.67, rounded to 7. End is capped
            ' at 1.0 of the height, giving 20.
            Dim percentage As Single = CType(startMinute, Single) / CType(CType(dayView.TimeSlotInterval, Integer), Single)
            returnStartPixel = System.Convert.ToInt32(percentage * dayView.TimeSlotHeight)

            percentage = Math.Min(1.0F, CType(endMinute, Single) / CType(CType(dayView.TimeSlotInterval, Integer), Single))
            returnEndPixel = System.Convert.ToInt32(percentage * dayView.TimeSlotHeight)
            Return True
        Else
            Return False
        End If

    End Function


    ''' <summary>
    ''' Returns true if this element has the specified X coordinate within its boundaries.
    ''' </summary>
    Friend Function IsXCoordinateInElement(ByVal xCoordinate As Int32) As Boolean
        Dim rect As Rectangle = Me.Rect
        ' The Y value is fixed at Top so only X decides. Rectangle.Contains excludes the right
        ' edge.
        Return rect.Contains(xCoordinate, Me.Rect.Top)
    End Function

    ''' <summary>
    ''' Returns true if this element has the specified Y coordinate within its boundaries.
    ''' </summary>
    Friend Function IsYCoordinateInElement(ByVal yCoordinate As Int32) As Boolean
        Dim rect As Rectangle = Me.Rect
        ' The X value is fixed at Left so only Y decides. Rectangle.Contains excludes the bottom
        ' edge.
        Return rect.Contains(Me.Rect.Left, yCoordinate)
    End Function
#End Region

End Class
End Namespace
