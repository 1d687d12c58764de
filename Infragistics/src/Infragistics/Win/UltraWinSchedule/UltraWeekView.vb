' A calendar control that shows one week of days through a root UltraWeekViewUIElement and keeps
' that week, a vertical scroll bar and keyboard actions in step. The shown week is cached in
' currentWeek and changed through VisibleWeek, which every scroll path (scroll bar events,
' ScrollControl, ScrollDayIntoView and active-day changes) sets before the element tree is
' dirtied. The scroll bar has a fixed range of 0 to 52 centered on FirstScrollDate, so a thumb
' value maps to a date by moving that date one week for each position away from the center. Keys
' pass from IsInputKey through KeyActionMappings, filtered by the CurrentState flags, to
' PerformAction, which wraps each action in cancellable Before and After events. Hit-testing and
' activity navigation walk the DayUIElement children of the week area, and the Resolve*Appearance
' overrides build each appearance from the calendar look, then the week, then fixed fallbacks for
' each requested flag.
Imports System.ComponentModel
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinSchedule.WeekView

Namespace Infragistics.Win.UltraWinSchedule

    ''' <summary>
    ''' Provides a view of a single week.
    ''' </summary>
    <Designer(GetType(UltraWeekViewDesigner))> _
    <DefaultEvent("Click")> _
    <DefaultProperty("Name")> _
    <ToolboxBitmap(GetType(UltraWeekView))> _
    Public Class UltraWeekView
        Inherits UltraMonthViewSingleBase
        Implements Infragistics.Shared.IUltraLicensedComponent

#Region "  Member Variables  "

        ''' <summary>
        ''' Root UI element created in the constructor. ControlUIElement, DirtyControlChildElements
        ''' and ResetBorderStyleDayHeader all work through it, so it must exist before any layout or
        ''' invalidation runs.
        ''' </summary>
        Private mainElement As UIElement = Nothing
        ''' <summary>
        ''' Backing store for VisibleWeek. Nothing means the week has not been resolved yet, and the
        ''' getter then derives it from the active day the first time it is read.
        ''' </summary>
        Private currentWeek As Week = Nothing

        ''' <summary>
        ''' Border style of the day headers. It is not initialized here, so it holds the enum's zero
        ''' value until BorderStyleDayHeader is set, and GetResolvedBorderStyleDayHeader turns
        ''' Default into a concrete style.
        ''' </summary>
        Private borderStyleDayHeaderValue As UIElementBorderStyle

        ''' <summary>
        ''' ShouldSerializeBorderStyleDayHeader compares against this value and
        ''' ResetBorderStyleDayHeader restores it.
        ''' </summary>
        Private Const defaultBorderStyleDayHeader As UIElementBorderStyle = UIElementBorderStyle.Default

        ''' <summary>
        ''' Number of weeks moved per large scroll step. It can use the constant declared below
        ''' because VB constants are resolved at compile time, not in declaration order.
        ''' </summary>
        Private scrollChangeLargeValue As Int32 = defaultScrollChangeLarge

        Private Const defaultScrollChangeLarge As Int32 = 1

        ''' <summary>
        ''' Nothing for a DateTime is its minimum value, January 1 of year 1. InitializeScrollbar
        ''' tests for that value to learn whether FirstScrollDate has ever been taken from the
        ''' visible week.
        ''' </summary>
        Private scrollDate As DateTime = Nothing

        ''' <summary>
        ''' Created on the first read of KeyActionMappings, so it stays Nothing until a key is
        ''' checked or an action is performed.
        ''' </summary>
        Private keyActionMappingsValue As Infragistics.Win.UltraWinSchedule.WeekView.KeyActionMappings = Nothing

#End Region  'Member Variables

#Region "Constructor"

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Public Sub New()
            ' License validation runs first. A FileNotFoundException from it is swallowed so
            ' construction goes on with license unchanged, while any other exception escapes the
            ' constructor.
            Try
                license = TryCast(System.ComponentModel.LicenseManager.Validate(GetType(UltraWeekView), Me), Infragistics.Shared.UltraLicense)
            Catch ex As System.IO.FileNotFoundException
            End Try

            'This is needed to set the default Look for the MonthViewSingle
            Me.mainElement = New UltraWeekViewUIElement(Me)

            ' Default bounds are the origin with a 300 by 225 size. All four BoundsSpecified flags
            ' are combined so every one of the four values is applied.
            Me.SetBoundsCore(0, 0, 300, 225, BoundsSpecified.X Or BoundsSpecified.Y Or BoundsSpecified.Width Or BoundsSpecified.Height)
        End Sub

#End Region 'Constructor

#Region "About"

        ''' <summary>
        ''' About.
        ''' </summary>
        <LocalizedCategory("LC_Design")> _
        <LocalizedDescription("LD_UltraWeekView_P_About")> _
        <EditorBrowsable(EditorBrowsableState.Never)> _
        <DesignOnly(True)> _
        <EditorAttribute(GetType(Infragistics.Shared.AboutDialogEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        <ParenthesizePropertyName(True)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property About() As Object
            Get
                ' The property exists only for the designer: the editor attribute opens the about
                ' dialog from the property grid, so the getter has nothing to return.
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Private implementation of the licensing interface. It exposes the license obtained in
        ''' the constructor without adding a public member to the control.
        ''' </summary>
        Private ReadOnly Property LicensedComponentLicense() As Infragistics.Shared.UltraLicense Implements Infragistics.Shared.IUltraLicensedComponent.License
            Get
                Return license
            End Get
        End Property

#End Region 'About

#Region "Overrides"

        ''' <summary>
        ''' Decides which keys reach the control's key handling instead of being treated as dialog
        ''' or navigation keys by the form. A key is claimed only while focus is inside the control,
        ''' and then only when KeyActionMappings maps it in the current state flags, before the base
        ''' rule is consulted, so unmapped keys never reach PerformKeyAction.
        ''' </summary>
        Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            If Not Me.ContainsFocus Then
                Return False
            End If

            ' this is added bcz the original implementation of
            ' control throws an unknownkey exeption when an invalid 
            ' key is pressed.

            If Me.KeyActionMappings.IsKeyMapped(keyData, CInt(Me.CurrentState)) Then
                Return True
            End If

            Return MyBase.IsInputKey(keyData)

        End Function

        ''' <summary>
        ''' Exposes mainElement as the root element. The ElementFromPoint, GetDescendant and
        ''' PointInElement calls in this class start from it.
        ''' </summary>
        Protected Overrides ReadOnly Property ControlUIElement() As Infragistics.Win.ControlUIElementBase
            Get
                Return CType(Me.mainElement, UltraWeekViewUIElement)
            End Get
        End Property

        ''' <summary>
        ''' Handles look changes by passing them to the base first, then copying a changed
        ''' ScrollBarLook onto the vertical scroll bar, and finally dirtying the child elements with
        ''' invalidation for every change, whatever the property.
        ''' </summary>
        Protected Overrides Sub OnCalendarLookChanged(ByVal sender As Object, ByVal args As CalendarLookChangedEventArgs)

            MyBase.OnCalendarLookChanged(sender, args)

            ' PropId is tested before the cast, so a value of another type skips the Select
            ' without an invalid cast and only the final dirtying runs.
            If TypeOf args.PropChangeInfo.PropId Is PropertyIds Then
                Select Case CType(args.PropChangeInfo.PropId, PropertyIds)

                    Case PropertyIds.ScrollBarLook
                        ' if the scrollbar have been cloned, then don't reassign the look. this check allows
                        ' user to change look such that the scrollbar instance in the CalendarCombo and UltraWeekView is
                        ' a diffrent instance
                        If args.PropChangeInfo.Trigger Is Nothing Then
                            ' The scroll bar may not exist yet when the look changes, and the copy
                            ' is then skipped; InitializeScrollbar does not copy the look, so the
                            ' value stays on CalendarLook until the next change.
                            If Not Me.vScrollBar Is Nothing Then
                                Me.vScrollBar.ScrollBarLook = Me.CalendarLook.ScrollBarLook
                            End If
                        End If

                End Select
            End If

            ' This runs for all property ids, including ones not handled above, so any look change
            ' repaints the whole tree.
            Me.DirtyControlChildElements(True)
        End Sub

        ''' <summary>
        ''' Maps each calendar-info change to the narrowest refresh that covers it: a single day
        ''' element, the day area, or the whole element tree. It also re-bases the scroll anchor and
        ''' replaces selection strategies for the properties that affect them.
        ''' </summary>
        Protected Overrides Sub OnCalendarInfoChanged(ByVal sender As Object, ByVal args As CalendarInfoChangedEventArgs)

            MyBase.OnCalendarInfoChanged(sender, args)

            ' The element lookups below need a built tree; on the first change nothing may have
            ' been laid out yet, so the children are created first.
            If Me.ControlUIElement.ChildElements.Count = 0 Then
                ' if the element has no children yet, make sure they get created.
                Me.ControlUIElement.VerifyChildElements()
            End If

            Dim area As UIElement = Nothing
            ' With appointment grouping the days sit under an owner area instead of a week area,
            ' so the element to refresh depends on the grouping mode.
            If Me.IsAppointmentGroupingInEffect Then
                area = Me.ControlUIElement.GetDescendant(GetType(MonthViewSingle.OwnerAreaUIElement))
            Else
                area = Me.ControlUIElement.GetDescendant(GetType(WeekView.WeekAreaUIElement))
            End If

            ' Without an area there is nothing laid out to refresh. The change is dropped here,
            ' and that includes the scroll anchor update and the selection-strategy resets below.
            If area Is Nothing Then
                Return
            End If

            Select Case CType(args.PropChangeInfo.PropId, PropertyIds)
                ' Collection changes for appointments, holidays and notes redraw the whole area
                ' because such an activity can appear in any visible day.
                Case PropertyIds.Appointments, PropertyIds.Holidays, PropertyIds.Notes
                    area.DirtyChildElements(True)

                Case PropertyIds.YearsList, PropertyIds.DaysOfMonth, PropertyIds.DaysOfYear
                    Dim newDay As Day

                    newDay = Nothing
                    ' FindSource returns the Day that raised the change when there is one. Only
                    ' that day's element is refreshed, and nothing happens if that day is not on
                    ' screen.
                    newDay = CType(args.PropChangeInfo.FindSource(GetType(Day)), Day)
                    If Not newDay Is Nothing Then
                        Dim dayElement As WeekView.DayUIElement = Me.FindDayUIElement(newDay.Date)

                        If Not dayElement Is Nothing Then
                            dayElement.DirtyChildElements(True)
                        End If
                    Else
                        ' A change not tied to one day may touch any day, so the whole area is
                        ' refreshed.
                        area.DirtyChildElements(True)
                    End If

                ' FirstScrollDate anchors the thumb-to-date mapping in OnScrollValueChanged and
                ' OnInternalScroll, so it is re-based on the current first visible day whenever
                ' the set of shown weekdays changes.
                Case PropertyIds.DaysOfWeek

                    ' Adjust the first viewable scroll day based on the number viewable days per week.
                    '
                    Me.FirstScrollDate = Me.GetFirstVisibleDayAsDateTime()

                    ' The whole tree is dirtied because the set of visible days, and so every day
                    ' position, changes.
                    Me.ControlUIElement.DirtyChildElements(True)

                ' Changing the first day of week moves where every week starts, so the scroll
                ' anchor and the whole tree are rebuilt in the same way as for DaysOfWeek.
                Case PropertyIds.FirstDayOfWeek

                    ' Adjust the first viewable scroll day based on the number viewable days per week.
                    '
                    Me.FirstScrollDate = Me.GetFirstVisibleDayAsDateTime()

                    Me.ControlUIElement.DirtyChildElements(True)

                Case PropertyIds.SelectedDays, PropertyIds.AlternateSelectedDays
                    ' Selection changes only repaint the area's children, and this overload is
                    ' called without the invalidate argument.
                    area.DirtyChildElements()

                Case PropertyIds.SelectTypeDay
                    ' A change of selection type takes effect through ResetSelectionStrategyDay or
                    ' ResetSelectionStrategyActivity; nothing is dirtied for these two cases.
                    Me.ResetSelectionStrategyDay()

                Case PropertyIds.SelectTypeActivity
                    Me.ResetSelectionStrategyActivity()

                Case PropertyIds.SelectedAppointments, PropertyIds.SelectedHolidays, PropertyIds.SelectedNotes
                    ' Selected-activity changes dirty the whole tree with invalidation, not just
                    ' the area.
                    Me.ControlUIElement.DirtyChildElements(True)

                Case PropertyIds.ActiveDay

                    Dim dayElem As WeekView.DayUIElement
                    ' FindDayUIElement returns Nothing when the new active day is not among the
                    ' laid-out days, and that decides below between a redraw and a scroll.
                    dayElem = Me.FindDayUIElement(Me.CalendarInfo.ActiveDay.Date)

                    If Not dayElem Is Nothing AndAlso Not area Is Nothing Then

                        ' When an editor is active in a day and the active day changes, the
                        ' area elements must stay in place so that the new editor can be
                        ' entered in the right day. So only the area's children are dirtied.
                        area.DirtyChildElements(True)
                    Else
                        ' The active day is not visible, so scroll it into view.
                        '
                        Me.ScrollDayIntoView(Me.CalendarInfo.ActiveDay.Date)
                    End If

                    ' Recorded so OnCalendarInfoAttach can tell whether a newly attached calendar
                    ' info has a different active day from the one last handled.
                    Me.previousActiveDay = Me.CalendarInfo.ActiveDay.Date

                Case Else
                    ' Any other property dirties the whole tree without the invalidate argument.
                    Me.ControlUIElement.DirtyChildElements()

            End Select

        End Sub

        ''' <summary>
        ''' When a calendar info is attached, the visible week follows its active day, but only when
        ''' that day differs from the one in previousActiveDay. This runs before the base attach.
        ''' </summary>
        Protected Overrides Sub OnCalendarInfoAttach(ByVal newInfo As UltraCalendarInfo, ByVal oldInfo As UltraCalendarInfo)

            If Not newInfo Is Nothing Then

                ' Update the visible week based on the active day
                '
                Dim previousActiveDate As DateTime = newInfo.ActiveDay.Date
                If Me.previousActiveDay <> previousActiveDate Then
                    ' The VisibleWeek setter checks the week against CalendarInfo's Min/MaxDate
                    ' range and throws ArgumentOutOfRangeException when the week lies wholly
                    ' outside it.
                    Me.VisibleWeek = newInfo.GetWeek(previousActiveDate)
                End If
            End If

            MyBase.OnCalendarInfoAttach(newInfo, oldInfo)
        End Sub

        ''' <summary>
        ''' Standard style keeps the base padding; every other view style uses a fixed padding of 1.
        ''' </summary>
        Protected Friend Overrides ReadOnly Property DayNumberHeightPadding() As Integer
            Get
                If Me.CalendarLook.ViewStyle = Infragistics.Win.UltraWinSchedule.ViewStyle.Standard Then
                    Return MyBase.DayNumberHeightPadding
                End If

                Return 1
            End Get
        End Property

        Friend Overrides ReadOnly Property ShowSymbolCharacters() As Boolean
            Get
                ' This control always returns True here, whatever the view style or look.
                Return True
            End Get
        End Property

#End Region 'Overrides

#Region "Protected Methods"

        ''' <summary>
        ''' Dirties everything under the root element; the flag decides whether the control is also
        ''' invalidated.
        ''' </summary>
        Protected Overrides Sub DirtyControlChildElements(ByVal [invalidate] As Boolean)
            Me.mainElement.DirtyChildElements([invalidate])
        End Sub

        ''' <summary>
        ''' Returns the date on or before the given date that falls on the week's first shown
        ''' weekday. If the first visible day is Saturday or Sunday, the next visible day after
        ''' Sunday is used instead, then the date is stepped back one day at a time, at most seven
        ''' times. For example, a Wednesday with Monday as the first shown day steps back two days
        ''' to that Monday, and a Monday is returned unchanged.
        ''' </summary>
        Protected Friend Overrides Function GetFirstVisibleDateInWeekFromDate(ByVal [date] As DateTime) As DateTime
            Dim firstDayOfWeek As DayOfWeek = Me.GetFirstVisibleDay()

            ' With no visible day of week the date is returned as given.
            If firstDayOfWeek Is Nothing Then Return [date]

            If firstDayOfWeek.DayOfTheWeek = DayOfWeekEnum.Saturday OrElse firstDayOfWeek.DayOfTheWeek = DayOfWeekEnum.Sunday Then
                firstDayOfWeek = CType(Me, UltraScheduleControlBase).GetNextVisibleDay(DayOfWeekEnum.Sunday)
            End If

            Dim goBackADay As New TimeSpan(1, 0, 0, 0, 0)

            ' The System.DayOfWeek of the date is compared with DayOfTheWeek by underlying value.
            For i As Integer = 0 To 6
                If [date].DayOfWeek = firstDayOfWeek.DayOfTheWeek Then
                    Exit For
                End If
                [date] = [date].Subtract(goBackADay)
            Next i
            Return [date]
        End Function

        ''' <summary>
        ''' Checks whether scrolling to a date keeps the view inside Min/MaxDate, measured by
        ''' week-start dates. Backward, the date's week start must not be before MinDate's week
        ''' start. Forward, the date's week start plus seven days must not pass MaxDate's week
        ''' start; for example, with MaxDate's week starting on day S, a date in the week starting
        ''' at S minus 7 gives S and is allowed, while a date in the week starting at S gives S plus
        ''' 7 and is refused.
        ''' </summary>
        Protected Overrides Function IsScrollDateWithinRange(ByVal [date] As DateTime, ByVal backward As Boolean) As Boolean

            If backward Then
                Dim newStartDate As DateTime = Me.GetFirstVisibleDateInWeekFromDate([date])

                If newStartDate < Me.GetFirstVisibleDateInWeekFromDate(Me.CalendarInfo.MinDate) Then
                    Return False
                End If
                Return True
            End If

            Dim newLastDate As DateTime = Me.GetFirstVisibleDateInWeekFromDate([date])
            newLastDate = newLastDate.AddDays(7)

            If newLastDate > Me.GetFirstVisibleDateInWeekFromDate(Me.CalendarInfo.MaxDate) Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Finds the element that draws an appointment by scanning the direct children of each day
        ''' element in the week area. The first match in layout order wins, so an appointment drawn
        ''' in several days returns the element of the first such day in the area's child list.
        ''' Nothing is returned when there is no week area or the appointment is not drawn.
        ''' </summary>
        Protected Overrides Function GetUIElementFromAppointment(ByVal appointment As Appointment) As UIElement
            Dim areaElement As WeekView.WeekAreaUIElement = TryCast(Me.GetCalendarContainerElement().GetDescendant(GetType(WeekView.WeekAreaUIElement)), WeekView.WeekAreaUIElement)

            If areaElement Is Nothing Then
                Return Nothing
            End If

            ' Next we loop through all of the elements in the week area element
            '
            For Each dtp As UIElement In areaElement.ChildElements
                ' For each element that is a DayUIElement
                ' do find the appointment to be displayed
                '
                If TypeOf dtp Is WeekView.DayUIElement Then
                    Dim el As WeekView.DayUIElement
                    el = CType(dtp, WeekView.DayUIElement)

                    For Each daySubElements As UIElement In el.ChildElements

                        ' Both multi-day and single-day elements are checked because either kind
                        ' can draw the appointment; the match is by reference, not by equal
                        ' values.
                        If TypeOf daySubElements Is MonthViewSingle.MultiDayAppointmentUIElement Then
                            Dim appointmentUIElem As MonthViewSingle.MultiDayAppointmentUIElement

                            appointmentUIElem = CType(daySubElements, MonthViewSingle.MultiDayAppointmentUIElement)

                            If appointmentUIElem.Appointment Is appointment Then
                                Return daySubElements
                            End If
                        End If

                        If TypeOf daySubElements Is MonthViewSingle.SingleDayAppointmentUIElement Then
                            Dim appointmentUIElem As MonthViewSingle.SingleDayAppointmentUIElement

                            appointmentUIElem = CType(daySubElements, MonthViewSingle.SingleDayAppointmentUIElement)

                            If appointmentUIElem.Appointment Is appointment Then
                                Return daySubElements
                            End If
                        End If

                    Next

                End If

            Next

            Return Nothing

        End Function

        ''' <summary>
        ''' Same scan as GetUIElementFromAppointment, matching the holiday by reference against
        ''' multi-day and single-day holiday elements.
        ''' </summary>
        Protected Overrides Function GetUIElementFromHoliday(ByVal holiday As Holiday) As UIElement
            Dim areaElement As WeekView.WeekAreaUIElement = TryCast(Me.GetCalendarContainerElement().GetDescendant(GetType(WeekView.WeekAreaUIElement)), WeekView.WeekAreaUIElement)

            If areaElement Is Nothing Then
                Return Nothing
            End If

            ' Next we loop through all of the elements in the week area element
            '
            For Each dtp As UIElement In areaElement.ChildElements
                ' For each element that is a DayUIElement
                ' do find the Holiday to be displayed
                '
                If TypeOf dtp Is WeekView.DayUIElement Then
                    Dim el As WeekView.DayUIElement
                    el = CType(dtp, WeekView.DayUIElement)

                    For Each daySubElements As UIElement In el.ChildElements

                        If TypeOf daySubElements Is MonthViewSingle.MultiDayHolidayUIElement Then
                            Dim holidayUIElem As MonthViewSingle.MultiDayHolidayUIElement

                            holidayUIElem = CType(daySubElements, MonthViewSingle.MultiDayHolidayUIElement)

                            If holidayUIElem.Holiday Is holiday Then
                                Return daySubElements
                            End If
                        End If

                        If TypeOf daySubElements Is MonthViewSingle.SingleDayHolidayUIElement Then
                            Dim holidayUIElem As MonthViewSingle.SingleDayHolidayUIElement

                            holidayUIElem = CType(daySubElements, MonthViewSingle.SingleDayHolidayUIElement)

                            If holidayUIElem.Holiday Is holiday Then
                                Return daySubElements
                            End If
                        End If

                    Next

                End If

            Next

            Return Nothing

        End Function

        ''' <summary>
        ''' Same scan for notes, which have only one element type.
        ''' </summary>
        Protected Overrides Function GetUIElementFromNote(ByVal note As Note) As UIElement
            Dim areaElement As WeekView.WeekAreaUIElement = TryCast(Me.GetCalendarContainerElement().GetDescendant(GetType(WeekView.WeekAreaUIElement)), WeekView.WeekAreaUIElement)

            If areaElement Is Nothing Then
                Return Nothing
            End If

            ' Next we loop through all of the elements in the week area element
            '
            For Each dtp As UIElement In areaElement.ChildElements
                ' For each element that is a DayUIElement
                ' do find the Note to be displayed
                '
                If TypeOf dtp Is WeekView.DayUIElement Then
                    Dim el As WeekView.DayUIElement
                    el = CType(dtp, WeekView.DayUIElement)

                    For Each daySubElements As UIElement In el.ChildElements

                        If TypeOf daySubElements Is MonthViewSingle.NoteUIElement Then
                            Dim noteUIElem As MonthViewSingle.NoteUIElement

                            noteUIElem = CType(daySubElements, MonthViewSingle.NoteUIElement)

                            If noteUIElem.Note Is note Then
                                Return daySubElements
                            End If
                        End If
                    Next
                End If
            Next

            Return Nothing

        End Function

        ''' <summary>
        ''' Sets up the scroll bar as 53 fixed positions. The thumb does not stand for an absolute
        ''' date: it starts at the center value 26, and each position away from the center is one
        ''' week from FirstScrollDate, so the thumb can be dragged up to 26 weeks either way.
        ''' </summary>
        Protected Overrides Sub InitializeScrollbar()

            ' Set the SmallChange and LargeChange properties so that the
            ' thumb can be dragged over the whole range.
            '
            Me.vScrollBar.SmallChange = Me.ScrollChangeSmall
            ' Small and large steps come from ScrollChangeSmall and ScrollChangeLarge, counted in
            ' weeks.
            Me.vScrollBar.LargeChange = Me.ScrollChangeLarge

            ' update the vScrollBar with the valid min/max values.
            Me.vScrollBar.Maximum = 52
            Me.vScrollBar.Minimum = 0

            ' Integer division gives 52 \ 2 = 26, the same center value that OnScrollValueChanged,
            ' OnInternalScroll and SetThumbPositionFromDate use as their zero offset.
            Me.vScrollBar.Value = (Me.vScrollBar.Maximum - Me.vScrollBar.Minimum) \ 2
            ' Saved so that a cancelled scroll can put the thumb back in OnScrollValueChanged.
            Me.lastScrollValue = Me.vScrollBar.Value

            ' We only want to set the VisibleWeek for the first time. This is because if we reset the scroll bar
            ' we don't want it to "jump back" to the visible week
            '
            If Me.scrollDate.Year = 1 AndAlso Me.scrollDate.Month = 1 AndAlso Me.scrollDate.Day = 1 Then
                ' The anchor is taken from the visible week only on first setup. On later calls
                ' the thumb returns to the center while FirstScrollDate keeps its earlier value.
                Me.FirstScrollDate = Me.GetFirstVisibleDayAsDateTime()
                ' Once the field holds a real date, the year-1 test above fails on every later
                ' call.
                Me.scrollDate = Me.FirstScrollDate
            End If
        End Sub

        ''' <summary>
        ''' Returns the appointment time element that contains a point. The search starts at the
        ''' parent of the hit element, so the hit element itself is never returned, and Nothing
        ''' comes back when no ancestor is a single-day time range or multi-day time element.
        ''' </summary>
        Protected Overrides Function GetAppointmentTimeFromPoint(ByVal x As Integer, ByVal y As Integer) As UIElement
            Dim point As New System.Drawing.Point(x, y)
            Dim el As UIElement = Me.ControlUIElement.ElementFromPoint(point)
            If Not el Is Nothing Then
                Dim parent As UIElement = el.Parent
                Do While Not parent Is Nothing
                    If TypeOf parent Is MonthViewSingle.SingleDayAppointmentTimeRangeUIElement OrElse _
                        TypeOf parent Is MonthViewSingle.MultiDayAppointmentTimeUIElement Then

                        Return parent
                    End If
                    parent = parent.Parent
                Loop
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Scrolls the view by whole weeks from the first visible day, moves the thumb by the same
        ''' count, and raises BeforeScroll and AfterScroll when fireEvents is True. It returns
        ''' False, with the visible week unchanged, when the target week lies wholly outside
        ''' Min/MaxDate or BeforeScroll is cancelled; otherwise it sets VisibleWeek, dirties the
        ''' tree and returns True. For example, 2 weeks forward moves the target date 14 days past
        ''' the first visible day and raises the thumb value by 2, capped at Maximum.
        ''' </summary>
        Protected Friend Overrides Function ScrollControl(ByVal numberOfWeeks As Integer, ByVal backward As Boolean, ByVal scrollEventType As ScrollEventType, ByVal fireEvents As Boolean) As Boolean

            ' An open editor is closed, keeping its changes, before anything moves.
            If Me.EditorInfoProvider.IsInEditMode Then
                Me.EditorInfoProvider.ExitEditMode(True)
            End If

            Dim firstDate As DateTime = Me.GetFirstVisibleDayAsDateTime()
            Dim currentScrollValue As Int32 = Me.vScrollBar.Value
            ' Weeks are turned into days: 3 weeks gives 21 days.
            Dim newScrollValue As Int32 = numberOfWeeks * 7
            Dim newDate As DateTime

            ' When backward is true subtract the number of days from the first date,
            ' otherwise add them.
            If Not backward Then
                newDate = firstDate.AddDays(newScrollValue)
            Else
                newDate = firstDate.Subtract(TimeSpan.FromDays(newScrollValue))
            End If

            Dim targetWeek As Week = Me.CalendarInfo.GetWeek(newDate)
            ' Don't set the visible week until after the before scroll events are fired and
            ' the scroll is not canceled.
            '
            If Not Me.IsWeekInAllowableRange(targetWeek) Then
                ' The flag lets OnScrollValueChanged put the thumb back at lastScrollValue if the
                ' scroll bar's value has already changed.
                Me.scrollActionCanceled = True
                Return False
            End If

            If fireEvents Then
                If Not backward Then
                    Dim args As New BeforeScrollEventArgs(Me, scrollEventType)
                    Me.OnBeforeScroll(args)

                    If args.Cancel Then
                        ' this will cause the event not to fire as well as set the slider and adjust the actual scroll
                        ' position to NOT be incremented
                        Return False
                    End If
                    ' when it scrolls past the max date it does not reset to the first item.
                    If newDate <= Me.GetEarliestThumbDate() Then
                        Me.vScrollBar.Value = Me.vScrollBar.Minimum
                    Else
                        ' The thumb moves by the same number of weeks as the view, with clamping:
                        ' from value 50, 4 weeks forward gives 54, which is above Maximum 52, so
                        ' the thumb is set to 52.
                        If (Me.vScrollBar.Value + numberOfWeeks) <= Me.vScrollBar.Maximum Then
                            Me.vScrollBar.Value = Me.vScrollBar.Value + numberOfWeeks
                        Else
                            ' slider is being incremented past the max. Set it to the last spot
                            Me.vScrollBar.Value = Me.vScrollBar.Maximum
                        End If
                    End If
                Else
                    Dim args As New BeforeScrollEventArgs(Me, scrollEventType)
                    Me.OnBeforeScroll(args)

                    If args.Cancel Then
                        ' this will cause the event not to fire as well as set the slider and adjust the actual scroll
                        ' position to NOT be incremented
                        Return False
                    End If

                    If newDate >= Me.GetLatestThumbDate() Then
                        Me.vScrollBar.Value = Me.vScrollBar.Maximum
                    Else

                        ' Going back, the thumb is clamped at Minimum: from value 2, 5 weeks back
                        ' gives -3, so the thumb is set to 0.
                        If (Me.vScrollBar.Value - numberOfWeeks) >= Me.vScrollBar.Minimum Then
                            Me.vScrollBar.Value = Me.vScrollBar.Value - numberOfWeeks
                        Else
                            ' slider is being decremented past the min. Set it to the first spot
                            Me.vScrollBar.Value = Me.vScrollBar.Minimum
                        End If
                    End If

                End If
            Else

                ' Without events the thumb follows the same rules as above. OnInternalScroll calls
                ' ScrollControl this way because it has already raised BeforeScroll itself.
                If Not backward Then

                    ' when it scrolls past the max date it does not reset to the first item.
                    If newDate <= Me.GetEarliestThumbDate() Then
                        Me.vScrollBar.Value = Me.vScrollBar.Minimum
                    Else
                        If (Me.vScrollBar.Value + numberOfWeeks) <= Me.vScrollBar.Maximum Then
                            Me.vScrollBar.Value = Me.vScrollBar.Value + numberOfWeeks
                        Else
                            ' slider is being incremented past the max. Set it to the last spot
                            Me.vScrollBar.Value = Me.vScrollBar.Maximum
                        End If
                    End If

                Else

                    If newDate >= Me.GetLatestThumbDate() Then
                        Me.vScrollBar.Value = Me.vScrollBar.Maximum
                    Else

                        If (Me.vScrollBar.Value - numberOfWeeks) >= Me.vScrollBar.Minimum Then
                            Me.vScrollBar.Value = Me.vScrollBar.Value - numberOfWeeks
                        Else
                            ' slider is being decremented past the min. Set it to the first spot
                            Me.vScrollBar.Value = Me.vScrollBar.Minimum
                        End If
                    End If

                End If
            End If

            ' lastScrollValue takes the thumb value from before this call, not the new one.
            Me.lastScrollValue = currentScrollValue

            ' Since the scroll actions are not cancelled, set the VisibleWeek and dirty the control
            ' child elements to the reflect the new scroll position.
            '
            targetWeek = Me.CalendarInfo.GetWeek(newDate)
            ' The week is recomputed and checked again before it is assigned, using the same range
            ' test as the setter, so VisibleWeek's setter does not throw from here.
            If Me.IsWeekInAllowableRange(targetWeek) Then
                Me.VisibleWeek = targetWeek
            End If
            ' The tree is dirtied with invalidation even when the week did not change.
            Me.ControlUIElement.DirtyChildElements(True)

            ' AfterScroll is raised only once the view has moved.
            If fireEvents Then
                Dim args2 As New AfterScrollEventArgs(Me, scrollEventType)
                Me.OnAfterScroll(args2)
            End If

            Return True
        End Function

        ''' <summary>
        ''' Runs when the thumb value changes. After a cancelled scroll it puts the thumb back at
        ''' lastScrollValue, clears the flag and computes no tip; otherwise it works out the date
        ''' the thumb stands for and writes it into the scroll tip.
        ''' </summary>
        Protected Overrides Sub OnScrollValueChanged(ByVal sender As Object, ByVal args As EventArgs)

            If Me.scrollActionCanceled Then
                Me.vScrollBar.Value = Me.lastScrollValue
                Me.scrollActionCanceled = False
                Return
            End If

            ' since the default scrollbar doesnt fire an event when the thumbtrack
            ' is released, we need to update the scroll tip here
            Dim firstDate As DateTime = Me.FirstScrollDate

            ' Thumb value to date: value 30 is 4 above the center 26, so the tip shows
            ' FirstScrollDate plus 28 days; value 20 is 6 below, so 42 days are subtracted; at
            ' exactly 26 the anchor date itself is shown.
            Dim centerValue As Int32 = (Me.vScrollBar.Maximum - Me.vScrollBar.Minimum) \ 2
            Dim difference As Int32 = Math.Abs((Me.vScrollBar.Value - centerValue))

            If Me.vScrollBar.Value > centerValue Then
                ' we need to scroll forward
                firstDate = firstDate.AddDays((difference * 7))
            ElseIf Me.vScrollBar.Value < centerValue Then
                ' we need to scroll backward
                firstDate = firstDate.Subtract(TimeSpan.FromDays((difference * 7)))
            End If

            ' show the tool tip above the thumb
            Try
                ' The "d" format is the culture's short date pattern; if formatting throws, the
                ' default ToString text is used instead.
                Me.scrollTip.ToolTipText = firstDate.ToString("d")
            Catch
                Me.scrollTip.ToolTipText = firstDate.ToString()
            End Try

        End Sub

        ''' <summary>
        ''' Handles scroll events from the vertical scroll bar in three stages: raise a cancellable
        ''' BeforeScroll for movement types, turn the event type into a week count and direction (or
        ''' handle thumb drags directly), then move the view through ScrollControl without raising
        ''' events again, and raise AfterScroll once at the end.
        ''' </summary>
        Protected Overrides Sub OnInternalScroll(ByVal sender As Object, ByVal args As ScrollEventArgs)
            ' Fire BeforeScroll and AfterScroll events.
            '
            ' -------------------------------------------------------------------------------------------
            Select Case args.Type
                ' EndScroll is the only ScrollEventType value not listed, so ending a drag never
                ' raises BeforeScroll.
                Case ScrollEventType.First, ScrollEventType.Last, ScrollEventType.LargeIncrement, ScrollEventType.LargeDecrement, ScrollEventType.SmallIncrement, ScrollEventType.SmallDecrement, ScrollEventType.ThumbPosition, ScrollEventType.ThumbTrack
                    ' Fire BeforeScroll event so the user can cancel the scroll.
                    '
                    Dim beforeScrollEventArgs As New BeforeScrollEventArgs(Me, args.Type)
                    Me.OnBeforeScroll(beforeScrollEventArgs)
                    If beforeScrollEventArgs.Cancel Then
                        ' Returning here skips both the view change and AfterScroll;
                        ' OnScrollValueChanged sees the flag and restores the thumb.
                        Me.scrollActionCanceled = True
                        Return
                    Else
                        ' Cleared so a cancel from an earlier event does not affect this one.
                        Me.scrollActionCanceled = False
                    End If
            End Select
            ' -------------------------------------------------------------------------------------------

            Dim numberOfWeeks As Integer = 0
            Dim backwards As Boolean = False

            Select Case args.Type
                Case ScrollEventType.First
                    ' The week counts set here for First and Last are replaced further down, where
                    ' a date span is used instead; only the direction chosen here is kept.
                    numberOfWeeks = Me.vScrollBar.Value - Me.vScrollBar.Minimum
                    backwards = True

                Case ScrollEventType.Last
                    numberOfWeeks = Me.vScrollBar.Maximum - Me.vScrollBar.Value
                    backwards = False

                Case ScrollEventType.SmallIncrement
                    numberOfWeeks = Me.ScrollChangeSmall
                    backwards = False

                Case ScrollEventType.SmallDecrement
                    numberOfWeeks = Me.ScrollChangeSmall
                    backwards = True

                Case ScrollEventType.LargeDecrement
                    numberOfWeeks = Me.ScrollChangeLarge
                    backwards = True

                Case ScrollEventType.LargeIncrement
                    numberOfWeeks = Me.ScrollChangeLarge
                    backwards = False

                Case ScrollEventType.ThumbPosition
                    ' When the thumb is released the view jumps straight to the week the thumb
                    ' stands for, without ScrollControl, using the same center-offset mapping as
                    ' OnScrollValueChanged.
                    Dim firstDate As DateTime = Me.FirstScrollDate
                    Dim centerValue As Int32 = (Me.vScrollBar.Maximum - Me.vScrollBar.Minimum) \ 2
                    Dim difference As Int32 = Math.Abs((Me.vScrollBar.Value - centerValue))

                    If Me.vScrollBar.Value > centerValue Then
                        ' we need to scroll forward
                        firstDate = firstDate.AddDays((difference * 7))
                    ElseIf Me.vScrollBar.Value < centerValue Then
                        ' we need to scroll backward
                        firstDate = firstDate.Subtract(TimeSpan.FromDays((difference * 7)))
                    End If

                    ' Set the VisibleWeek property depending on the value of the thumb.
                    ' Don't scroll past the min and max dates.
                    '
                    If firstDate >= Me.CalendarInfo.MinDate AndAlso firstDate <= Me.CalendarInfo.MaxDate Then
                        ' Inside the range the week containing the mapped date becomes visible;
                        ' the test is on the date itself, not on the week's overlap with the
                        ' range.
                        Me.VisibleWeek = Me.CalendarInfo.GetWeek(firstDate)
                        Me.DirtyControlChildElements(True)
                    Else
                        ' If the date is beyond the scroll range, find the visible date for the new range limit
                        '
                        Dim limitDate As DateTime = Date.Today

                        ' If the date is higher than the upper limit,
                        ' find the first date visible in the week before the last week.
                        '
                        If firstDate > Me.CalendarInfo.MaxDate Then
                            ' Above MaxDate the view lands on the week start found from seven days
                            ' before MaxDate, one week short of MaxDate's own week, which matches
                            ' the forward limit in IsScrollDateWithinRange.
                            Dim oneWeek As New TimeSpan(7, 0, 0, 0, 0)
                            limitDate = Me.GetFirstVisibleDateInWeekFromDate(Me.CalendarInfo.MaxDate.Subtract(oneWeek))
                        End If

                        ' If the date is lower than the lower limit,
                        ' find the first date visible in the week after the first week.
                        '
                        If firstDate < Me.CalendarInfo.MinDate Then
                            ' Below MinDate the view lands on the week start found from seven days
                            ' after MinDate.
                            limitDate = Me.GetFirstVisibleDateInWeekFromDate(Me.CalendarInfo.MinDate.AddDays(7))
                        End If

                        ' Set the visible week to the limit week and adjust the scroll thumb
                        '
                        Dim limitWeek As Week = Me.CalendarInfo.GetWeek(limitDate)
                        ' The limit week is checked once more, so when it also lies outside the
                        ' range neither the view nor the thumb changes.
                        If Me.IsWeekInAllowableRange(limitWeek) Then
                            Me.VisibleWeek = limitWeek
                            ' The thumb is moved to match the limit date instead of staying where
                            ' it was dropped.
                            Me.SetThumbPositionFromDate(limitDate)
                        End If

                        ' Writing NewValue makes the scroll bar keep the position set here rather
                        ' than the dropped one.
                        args.NewValue = Me.vScrollBar.Value

                        Me.mainElement.DirtyChildElements()
                    End If

                Case ScrollEventType.ThumbTrack
                    ' ThumbTrack only updates the tip during the drag; the visible week changes
                    ' when the thumb is released.
                    Dim firstDate As DateTime = Me.FirstScrollDate
                    Dim centerValue As Int32 = (Me.vScrollBar.Maximum - Me.vScrollBar.Minimum) \ 2
                    Dim difference As Int32 = Math.Abs((Me.vScrollBar.Value - centerValue))

                    If Me.vScrollBar.Value > centerValue Then
                        ' we need to scroll forward
                        firstDate = firstDate.AddDays((difference * 7))
                    ElseIf Me.vScrollBar.Value < centerValue Then
                        ' we need to scroll backward
                        firstDate = firstDate.Subtract(TimeSpan.FromDays((difference * 7)))
                    End If

                    ' The tip shows the mapped date as a short date; unlike OnScrollValueChanged
                    ' there is no fallback if formatting fails.
                    Me.scrollTip.ToolTipText = firstDate.ToString("d")

                    ' show the tool tip near the thumb
                    Dim p As System.Drawing.Point = System.Windows.Forms.Cursor.Position
                    ' Tweak the tip's left position so that it appears to the left rather than straight up
                    '
                    If p.X > 100 Then
                        ' The tip is moved 100 to the left of the cursor only when there is room,
                        ' so its X never goes negative.
                        p.X = p.X - 100
                    End If
                    ' reinstate the background color specific to our control
                    Me.scrollTip.BackColor = SystemColors.Info

                    'if the date is outside the maxdate or mindate color it gray to indicate
                    'it will not change the current view
                    If firstDate < Me.CalendarInfo.MinDate OrElse firstDate > Me.CalendarInfo.MaxDate Then
                        ' Dates outside Min/MaxDate are shown in gray text because dropping the
                        ' thumb there lands on a limit week instead.
                        Me.scrollTip.ForeColor = SystemColors.GrayText
                    Else
                        'restore foreground color
                        Me.scrollTip.ForeColor = SystemColors.InfoText
                    End If

                    ' The tip is shown once at the start of a drag; later ThumbTrack events only
                    ' change its text and colors.
                    If Not Me.isDraggingScrollThumb Then
                        Me.scrollTip.Show(p)
                    End If

                    ' indicate we are dragging the thumb
                    Me.isDraggingScrollThumb = True

                Case ScrollEventType.EndScroll
                    ' hide the tooltip
                    If Me.isDraggingScrollThumb Then
                        ' The tip is hidden only if a drag showed it, and the drag flag is cleared
                        ' with it.
                        Me.scrollTip.Hide()

                        ' clear the thumb flag
                        Me.isDraggingScrollThumb = False
                    End If
            End Select

            Select Case args.Type

                ' When it scrolls past the max date it does not reset to the first item.
                ' This is accomplished by getting the visible day and moving the thumb back until
                ' the scroll position is within the min and max date.
                Case ScrollEventType.First, ScrollEventType.Last

                    ' First and Last turn the distance between the first visible day and the
                    ' earliest or latest thumb date, limited to Min/MaxDate, into a week count for
                    ' ScrollControl.
                    Dim firstDate As DateTime = Me.GetFirstVisibleDayAsDateTime()
                    ' This local hides the scrollDate field, which is left untouched here.
                    Dim scrollDate As DateTime = Nothing
                    Dim scrollTS As TimeSpan = Nothing

                    ' scrolling backward to min. Find first date visible in week of min
                    If args.Type = ScrollEventType.First Then
                        scrollDate = Me.GetEarliestThumbDate()
                        If scrollDate < Me.CalendarInfo.MinDate Then
                            scrollDate = Me.CalendarInfo.MinDate
                        End If
                        scrollDate = Me.GetFirstVisibleDateInWeekFromDate(scrollDate)
                        ' The backward span runs from the limit's week start up to the first
                        ' visible day; the forward span below runs the other way.
                        scrollTS = firstDate.Subtract(scrollDate)
                    End If

                    ' scrolling forward to max. Find first date visible in week of max
                    If args.Type = ScrollEventType.Last Then
                        scrollDate = Me.GetLatestThumbDate()
                        If scrollDate > Me.CalendarInfo.MaxDate Then
                            scrollDate = Me.CalendarInfo.MaxDate
                        End If
                        scrollDate = Me.GetFirstVisibleDateInWeekFromDate(scrollDate)

                        scrollTS = scrollDate.Subtract(firstDate)
                    End If

                    ' convert the time span (in days) to week and pass to ScrollControl
                    ' this will internally reset the thumb to the position calculated from the visible week
                    numberOfWeeks = (scrollTS.Days \ 7) - 1

                    ' The week count is (days \ 7) - 1, so a span of 35 days gives 5 - 1 = 4
                    ' weeks. fireEvents is False because BeforeScroll was already raised above.
                    Me.ScrollControl(numberOfWeeks, backwards, args.Type, False)

                Case ScrollEventType.SmallDecrement, ScrollEventType.SmallIncrement, ScrollEventType.LargeDecrement, ScrollEventType.LargeIncrement
                    ' The step types move by the weeks chosen above, again without raising events
                    ' a second time.
                    Me.ScrollControl(numberOfWeeks, backwards, args.Type, False)
            End Select

            ' AfterScroll fires once per event, ThumbTrack included, unless ScrollControl refused
            ' the scroll or the event ends the scroll.
            If Not Me.scrollActionCanceled AndAlso args.Type <> ScrollEventType.EndScroll Then
                Dim args2 As New AfterScrollEventArgs(Me, args.Type)
                Me.OnAfterScroll(args2)
                Return
            End If

            ' Reached for EndScroll or when ScrollControl refused the target week and set the
            ' flag. The flag is cleared and NewValue is pinned to the thumb's present value so the
            ' scroll bar does not move.
            Me.scrollActionCanceled = False
            args.NewValue = Me.vScrollBar.Value
        End Sub

#End Region 'Protected Methods

#Region "Internal Methods"

        ''' <summary>
        ''' Default resolves to Inset for the control border; any other value is returned as set.
        ''' </summary>
        Friend Function GetResolvedBorderStyle() As UIElementBorderStyle
            If Me.borderStyleValue = UIElementBorderStyle.Default Then Return UIElementBorderStyle.Inset
            Return Me.borderStyleValue
        End Function

        ''' <summary>
        ''' Default resolves to Solid for day borders; any other value is returned as set.
        ''' </summary>
        Friend Function GetResolvedBorderStyleDay() As UIElementBorderStyle
            If Me.borderStyleDayValue = UIElementBorderStyle.Default Then Return UIElementBorderStyle.Solid
            Return Me.borderStyleDayValue
        End Function

        ''' <summary>
        ''' Returns the weekday the view starts with, skipping Sunday: if the first visible day is
        ''' Sunday, the next visible day after Sunday is used. Nothing when no weekday is visible.
        ''' </summary>
        Friend Function GetEffectiveFirstVisibleDayOfWeek() As DayOfWeek
            Dim firstDayToShow As DayOfWeek = Me.GetFirstVisibleDay()
            If firstDayToShow Is Nothing Then Return Nothing
            If firstDayToShow.DayOfTheWeek = DayOfWeekEnum.Sunday Then
                firstDayToShow = CType(Me, UltraScheduleControlBase).GetNextVisibleDay(DayOfWeekEnum.Sunday)
            End If
            Return firstDayToShow
        End Function

        ''' <summary>
        ''' Computes the first date shown. It takes the visible week's first date and, when that
        ''' date's weekday differs from the effective first weekday, passes it through
        ''' GetNextVisibleDay. With no visible weekday the active day's date is returned instead.
        ''' </summary>
        Friend Function GetFirstVisibleDayAsDateTime() As DateTime
            Dim lastWeek As Week = Me.VisibleWeek
            Dim firstDayToShow As DayOfWeek = Me.GetEffectiveFirstVisibleDayOfWeek()

            If firstDayToShow Is Nothing Then
                Return Me.CalendarInfo.ActiveDay.Date
            End If

            Dim firstDate As DateTime = lastWeek.FirstDate
            If firstDate.DayOfWeek <> firstDayToShow.DayOfTheWeek Then
                firstDate = Me.GetNextVisibleDay(firstDate)
            End If

            Return firstDate
        End Function

        ''' <summary>
        ''' Finds the day element for a date among the week area's direct children. Year, month and
        ''' day are compared separately, so the time of day is ignored. Nothing when the date is not
        ''' laid out.
        ''' </summary>
        Friend Function FindDayUIElement(ByVal [date] As DateTime) As WeekView.DayUIElement
            Dim areaElement As WeekView.WeekAreaUIElement = TryCast(Me.GetCalendarContainerElement().GetDescendant(GetType(WeekView.WeekAreaUIElement)), WeekView.WeekAreaUIElement)

            If areaElement Is Nothing Then
                Return Nothing
            End If

            For Each daytemp As UIElement In areaElement.ChildElements

                If TypeOf daytemp Is WeekView.DayUIElement Then
                    Dim elem As WeekView.DayUIElement

                    elem = CType(daytemp, WeekView.DayUIElement)

                    If [date].Year = elem.Date.Year AndAlso _
                        [date].Month = elem.Date.Month AndAlso _
                        [date].Day = elem.Date.Day Then

                        Return elem
                    End If
                End If
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Hit-tests days by their rectangles rather than through ElementFromPoint. The container
        ''' is looked up for the given point rather than through the parameterless overload.
        ''' </summary>
        Friend Function GetDayUIElementFromPoint(ByVal x As Integer, ByVal y As Integer) As WeekView.DayUIElement
            Dim point As New System.Drawing.Point(x, y)
            Dim areaElemet As WeekView.WeekAreaUIElement = TryCast(Me.GetCalendarContainerElement(x, y).GetDescendant(GetType(WeekView.WeekAreaUIElement)), WeekView.WeekAreaUIElement)

            If areaElemet Is Nothing Then
                Return Nothing
            End If

            For Each tempUIElement As UIElement In areaElemet.ChildElements

                If TypeOf tempUIElement Is WeekView.DayUIElement Then
                    Dim dayElem As WeekView.DayUIElement
                    dayElem = CType(tempUIElement, WeekView.DayUIElement)

                    If dayElem.Rect.Contains(point) Then
                        Return dayElem
                    End If
                End If
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Computes the day that a navigation action moves the active day to, starting from the
        ''' active day's date. Nothing is returned when the action has no target or CalendarInfo
        ''' yields no Day for the computed date.
        ''' </summary>
        Friend Function GetSelectableItem(ByVal action As UltraWeekViewAction, ByVal controlKeyDown As Boolean, ByVal ShiftKeyDown As Boolean) As Infragistics.Shared.ISelectableItem
            Dim selectedDay As Day = Nothing
            Dim currentDate As DateTime = Me.CalendarInfo.ActiveDay.Date
            Dim areaElement As WeekView.WeekAreaUIElement = TryCast(Me.GetCalendarContainerElement().GetDescendant(GetType(WeekView.WeekAreaUIElement)), WeekView.WeekAreaUIElement)
            Dim span As TimeSpan
            Dim compressedDayPassed As Boolean
            Dim dayElement As WeekView.DayUIElement
            Dim row As Integer

            Select Case action
                ' Next and previous day follow visible days only, so hidden weekdays are skipped.
                Case UltraWeekViewAction.NextDay
                    currentDate = Me.GetNextVisibleDay(currentDate)
                    selectedDay = Me.CalendarInfo.GetDay(currentDate, True)
                    If Not selectedDay Is Nothing Then
                        Return selectedDay
                    End If

                Case UltraWeekViewAction.PreviousDay
                    currentDate = Me.GetPreviousVisibleDay(currentDate)
                    selectedDay = Me.CalendarInfo.GetDay(currentDate, True)
                    If Not selectedDay Is Nothing Then
                        Return selectedDay
                    End If

                ' Left and right moves step the date one visible day per row of the week area,
                ' plus one extra step when the compressed weekday was met on the way. For example,
                ' with 3 rows and no compressed day met, three GetPreviousVisibleDay calls move
                ' the date back three visible days.
                Case UltraWeekViewAction.DayToTheLeft
                    compressedDayPassed = False
                    dayElement = Me.FindDayUIElement(currentDate)
                    If Not dayElement Is Nothing Then
                        ' From the first column the target lies in the previous week: the date
                        ' goes back seven days, then forward one visible day per row.
                        If dayElement.Column = 0 Then
                            ' move to the right column of the previous week
                            span = New TimeSpan(7, 0, 0, 0, 0)
                            currentDate = currentDate.Subtract(span)
                            ' CShort turns the System.DayOfWeek into its number for comparison
                            ' with GetCompressedDayOfWeek.
                            If CShort(currentDate.DayOfWeek) = areaElement.GetCompressedDayOfWeek() Then
                                compressedDayPassed = True
                            End If
                            row = 0
                            Do While row < areaElement.GetNumberOfRows()
                                currentDate = Me.GetNextVisibleDay(currentDate)
                                If CShort(currentDate.DayOfWeek) = areaElement.GetCompressedDayOfWeek() Then
                                    compressedDayPassed = True
                                End If
                                row += 1
                            Loop
                            If compressedDayPassed Then
                                currentDate = Me.GetNextVisibleDay(currentDate)
                            End If
                        Else
                            If CShort(currentDate.DayOfWeek) = areaElement.GetCompressedDayOfWeek() Then
                                compressedDayPassed = True
                            End If
                            row = 0
                            Do While row < areaElement.GetNumberOfRows()
                                currentDate = Me.GetPreviousVisibleDay(currentDate)
                                If CShort(currentDate.DayOfWeek) = areaElement.GetCompressedDayOfWeek() Then
                                    compressedDayPassed = True
                                End If
                                row += 1
                            Loop
                            If compressedDayPassed Then
                                currentDate = Me.GetPreviousVisibleDay(currentDate)
                            End If
                        End If
                        selectedDay = Me.CalendarInfo.GetDay(currentDate, True)
                        If Not selectedDay Is Nothing Then
                            Return selectedDay
                        End If
                    End If

                Case UltraWeekViewAction.DayToTheRight
                    compressedDayPassed = False
                    dayElement = Me.FindDayUIElement(currentDate)
                    If Not dayElement Is Nothing Then
                        ' From the last column the target lies in the next week: seven days
                        ' forward, then back one visible day per row.
                        If dayElement.Column = areaElement.GetNumberOfColumns() - 1 Then
                            ' move to the left column of the next week
                            currentDate = currentDate.AddDays(7)
                            If CShort(currentDate.DayOfWeek) = areaElement.GetCompressedDayOfWeek() Then
                                compressedDayPassed = True
                            End If
                            row = 0
                            Do While row < areaElement.GetNumberOfRows()
                                currentDate = Me.GetPreviousVisibleDay(currentDate)
                                If CShort(currentDate.DayOfWeek) = areaElement.GetCompressedDayOfWeek() Then
                                    compressedDayPassed = True
                                End If
                                row += 1
                            Loop
                            If compressedDayPassed Then
                                currentDate = Me.GetPreviousVisibleDay(currentDate)
                            End If
                        Else
                            If CShort(currentDate.DayOfWeek) = areaElement.GetCompressedDayOfWeek() Then
                                compressedDayPassed = True
                            End If
                            row = 0
                            Do While row < areaElement.GetNumberOfRows()
                                currentDate = Me.GetNextVisibleDay(currentDate)
                                If CShort(currentDate.DayOfWeek) = areaElement.GetCompressedDayOfWeek() Then
                                    compressedDayPassed = True
                                End If
                                row += 1
                            Loop
                            If compressedDayPassed Then
                                currentDate = Me.GetNextVisibleDay(currentDate)
                            End If
                        End If
                        selectedDay = Me.CalendarInfo.GetDay(currentDate, True)
                        If Not selectedDay Is Nothing Then
                            Return selectedDay
                        End If
                    End If

                ' FirstDayInWeek steps back one day at a time, at most seven times, until the
                ' weekday of the first visible date.
                Case UltraWeekViewAction.FirstDayInWeek
                    Dim firstDayOfWeek As System.DayOfWeek = Me.GetFirstVisibleDayAsDateTime().DayOfWeek
                    span = New TimeSpan(1, 0, 0, 0, 0)
                    For counter As Integer = 0 To 6
                        currentDate = currentDate.Subtract(span)
                        If currentDate.DayOfWeek = firstDayOfWeek Then
                            Exit For
                        End If
                    Next
                    selectedDay = Me.CalendarInfo.GetDay(currentDate, True)
                    If Not selectedDay Is Nothing Then
                        Return selectedDay
                    End If

                ' LastDayInWeek walks forward the same way to the weekday of the last laid-out
                ' day.
                Case UltraWeekViewAction.LastDayInWeek
                    Dim lastDayOfWeek As System.DayOfWeek = Me.GetLastVisibleDayAsDateTime().DayOfWeek
                    For counter As Integer = 0 To 6
                        currentDate = currentDate.AddDays(1)
                        If currentDate.DayOfWeek = lastDayOfWeek Then
                            Exit For
                        End If
                    Next
                    selectedDay = Me.CalendarInfo.GetDay(currentDate, True)
                    If Not selectedDay Is Nothing Then
                        Return selectedDay
                    End If

                Case UltraWeekViewAction.ToggleDaySelection
                    ' Toggling acts on the active day itself, so no date is computed.
                    Return Me.CalendarInfo.ActiveDay
            End Select

            Return Nothing
        End Function

        ''' <summary>
        ''' Finds the next activity after the pivot item, or the previous one when shift is set. A
        ''' Day pivot searches from that day's edge; an appointment, holiday or note pivot searches
        ''' from one unit below its element, or one above with shift, beginning on the activity's
        ''' start date. Nothing is returned for other pivot types or when the pivot's element is not
        ''' laid out.
        ''' </summary>
        Friend Function GetNextVisibleActivity(ByVal shift As Boolean) As Infragistics.Shared.ISelectableItem
            Me.RemoveTime(Me.GetFirstVisibleDayAsDateTime())
            Me.RemoveTime(Me.GetLastVisibleDayAsDateTime())

            If TypeOf Me.pivotItem Is Day Then
                Dim pivotDay As Day = TryCast(Me.pivotItem, Day)
                Me.FindDayUIElement(pivotDay.Date)
                ' For a Day pivot the search starts at the top of that day. With shift set it
                ' starts at its bottom going upward, so that day and earlier days are searched.
                Return Me.GetNextVisibleActivity(pivotDay.Date, shift)
            End If

            Dim element As UIElement = Nothing

            If TypeOf Me.pivotItem Is Appointment Then
                Dim pivotAppointment As Appointment = TryCast(Me.pivotItem, Appointment)
                ' The multi-day element is looked up first and the single-day element only if that
                ' fails.
                element = Me.GetCalendarContainerElement().GetDescendant(GetType(MonthViewSingle.MultiDayAppointmentUIElement), pivotAppointment)
                If element Is Nothing Then
                    element = Me.GetCalendarContainerElement().GetDescendant(GetType(MonthViewSingle.SingleDayAppointmentUIElement), pivotAppointment)
                End If
                If Not element Is Nothing Then
                    If shift Then
                        ' Starting one unit above the element's top keeps the pivot itself from
                        ' being the first thing probed.
                        Dim abovePoint As New System.Drawing.Point(element.Rect.Left, element.Rect.Top - 1)
                        Return Me.GetPreviousVisibleActivity(pivotAppointment.StartDateTime, abovePoint)
                    End If
                    ' Starting one unit below the element's bottom begins the forward probe past
                    ' the pivot.
                    Dim belowPoint As New System.Drawing.Point(element.Rect.Left, element.Rect.Bottom + 1)
                    Return Me.GetNextVisibleActivity(pivotAppointment.StartDateTime, belowPoint)
                End If
            ElseIf TypeOf Me.pivotItem Is Holiday Then
                Dim pivotHoliday As Holiday = TryCast(Me.pivotItem, Holiday)
                element = Me.GetCalendarContainerElement().GetDescendant(GetType(MonthViewSingle.MultiDayHolidayUIElement), pivotHoliday)
                If element Is Nothing Then
                    element = Me.GetCalendarContainerElement().GetDescendant(GetType(MonthViewSingle.SingleDayHolidayUIElement), pivotHoliday)
                End If
                If Not element Is Nothing Then
                    If shift Then
                        Dim abovePoint As New System.Drawing.Point(element.Rect.Left, element.Rect.Top - 1)
                        Return Me.GetPreviousVisibleActivity(pivotHoliday.StartDate, abovePoint)
                    End If
                    Dim belowPoint As New System.Drawing.Point(element.Rect.Left, element.Rect.Bottom + 1)
                    Return Me.GetNextVisibleActivity(pivotHoliday.StartDate, belowPoint)
                End If
            ElseIf TypeOf Me.pivotItem Is Note Then
                Dim pivotNote As Note = TryCast(Me.pivotItem, Note)
                element = Me.GetCalendarContainerElement().GetDescendant(GetType(MonthViewSingle.NoteUIElement), pivotNote)
                If Not element Is Nothing Then
                    If shift Then
                        Dim abovePoint As New System.Drawing.Point(element.Rect.Left, element.Rect.Top - 1)
                        Return Me.GetPreviousVisibleActivity(pivotNote.Date, abovePoint)
                    End If
                    Dim belowPoint As New System.Drawing.Point(element.Rect.Left, element.Rect.Bottom + 1)
                    Return Me.GetNextVisibleActivity(pivotNote.Date, belowPoint)
                End If
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Starts the search at the given date's day element: at its top edge going forward, or one
        ''' unit above its bottom going backward with shift. Nothing when the date is not laid out.
        ''' </summary>
        Friend Function GetNextVisibleActivity(ByVal startDate As DateTime, ByVal shift As Boolean) As Infragistics.Shared.ISelectableItem
            Dim dayElement As WeekView.DayUIElement = Me.FindDayUIElement(startDate)
            If dayElement Is Nothing Then
                Return Nothing
            End If

            If shift Then
                Dim bottomPoint As New System.Drawing.Point(dayElement.Rect.Left, dayElement.Rect.Bottom - 1)
                Return Me.GetPreviousVisibleActivity(startDate, bottomPoint)
            End If

            Dim startPoint As New System.Drawing.Point(dayElement.Rect.Left, dayElement.Rect.Top)
            Return Me.GetNextVisibleActivity(startDate, startPoint)
        End Function

        ''' <summary>
        ''' Forward search over the laid-out days from startDate to the last visible day. In each
        ''' day that CalendarInfo reports as having visible activity, a vertical line through the
        ''' day's center is probed one unit at a time from top to bottom (from startPoint.Y on the
        ''' start day), and the first appointment, holiday or note that starts on that day and is
        ''' not the pivot is returned. At each point appointments are tried before holidays, and
        ''' holidays before notes.
        ''' </summary>
        Friend Function GetNextVisibleActivity(ByVal startDate As DateTime, ByVal startPoint As System.Drawing.Point) As Infragistics.Shared.ISelectableItem
            Dim currentDate As DateTime = Me.RemoveTime(startDate)
            Dim lastDate As DateTime = Me.RemoveTime(Me.GetLastVisibleDayAsDateTime())

            Do While currentDate <= lastDate
                If Me.CalendarInfo.DoesDateRangeHaveVisibleActivity(currentDate) Then
                    Dim dayElement As WeekView.DayUIElement = Me.FindDayUIElement(currentDate)
                    If Not dayElement Is Nothing Then
                        ' The probe line runs down the horizontal center of the day.
                        Dim x As Integer = dayElement.Rect.Left + dayElement.Rect.Width \ 2
                        Dim startY As Integer = dayElement.Rect.Top
                        ' Only the start day begins at startPoint.Y, so the search there continues
                        ' below the pivot; later days are scanned from their top.
                        If Me.RemoveTime(startDate) = Me.RemoveTime(currentDate) Then
                            startY = startPoint.Y
                        End If

                        Dim y As Integer = startY
                        Do While y < dayElement.Rect.Bottom
                            Dim appointmentAtPoint As Appointment = Me.GetAppointmentFromPoint(x, y)
                            ' Requiring the start date to match the day skips the parts of a
                            ' multi-day activity drawn in later days, so each activity is found
                            ' only on the day it starts.
                            If Not appointmentAtPoint Is Nothing AndAlso Not appointmentAtPoint Is Me.pivotItem AndAlso Me.RemoveTime(appointmentAtPoint.StartDateTime) = Me.RemoveTime(dayElement.Date) Then
                                Return appointmentAtPoint
                            End If

                            Dim holidayAtPoint As Holiday = Me.GetHolidayFromPoint(x, y)
                            If Not holidayAtPoint Is Nothing AndAlso Not holidayAtPoint Is Me.pivotItem AndAlso Me.RemoveTime(holidayAtPoint.StartDate) = Me.RemoveTime(dayElement.Date) Then
                                Return holidayAtPoint
                            End If

                            Dim noteAtPoint As Note = Me.GetNoteFromPoint(x, y)
                            If Not noteAtPoint Is Nothing AndAlso Not noteAtPoint Is Me.pivotItem AndAlso Me.RemoveTime(noteAtPoint.Date) = Me.RemoveTime(dayElement.Date) Then
                                Return noteAtPoint
                            End If

                            y += 1
                        Loop
                    End If
                End If

                ' Hidden weekdays are skipped, and the loop ends once the date passes the last
                ' visible day.
                currentDate = Me.GetNextVisibleDay(currentDate)
                If currentDate > lastDate Then
                    Return Nothing
                End If
            Loop

            Return Nothing
        End Function

        ''' <summary>
        ''' Mirror of the forward search: days from startDate back to the first visible day, each
        ''' probed from bottom to top (from startPoint.Y on the start day), stopping just before
        ''' each day's top edge.
        ''' </summary>
        Friend Function GetPreviousVisibleActivity(ByVal startDate As DateTime, ByVal startPoint As System.Drawing.Point) As Infragistics.Shared.ISelectableItem
            Dim currentDate As DateTime = Me.RemoveTime(startDate)
            Dim firstDate As DateTime = Me.RemoveTime(Me.GetFirstVisibleDayAsDateTime())

            Do While currentDate >= firstDate
                If Me.CalendarInfo.DoesDateRangeHaveVisibleActivity(currentDate) Then
                    Dim dayElement As WeekView.DayUIElement = Me.FindDayUIElement(currentDate)
                    If Not dayElement Is Nothing Then
                        Dim x As Integer = dayElement.Rect.Left + dayElement.Rect.Width \ 2
                        Dim startY As Integer = dayElement.Rect.Bottom
                        ' Only the start day begins at startPoint.Y; earlier days are scanned from
                        ' their bottom edge.
                        If Me.RemoveTime(startDate) = Me.RemoveTime(currentDate) Then
                            startY = startPoint.Y
                        End If

                        Dim y As Integer = startY
                        Do While y > dayElement.Rect.Top
                            Dim appointmentAtPoint As Appointment = Me.GetAppointmentFromPoint(x, y)
                            If Not appointmentAtPoint Is Nothing AndAlso Not appointmentAtPoint Is Me.pivotItem AndAlso Me.RemoveTime(appointmentAtPoint.StartDateTime) = Me.RemoveTime(dayElement.Date) Then
                                Return appointmentAtPoint
                            End If

                            Dim holidayAtPoint As Holiday = Me.GetHolidayFromPoint(x, y)
                            If Not holidayAtPoint Is Nothing AndAlso Not holidayAtPoint Is Me.pivotItem AndAlso Me.RemoveTime(holidayAtPoint.StartDate) = Me.RemoveTime(dayElement.Date) Then
                                Return holidayAtPoint
                            End If

                            Dim noteAtPoint As Note = Me.GetNoteFromPoint(x, y)
                            If Not noteAtPoint Is Nothing AndAlso Not noteAtPoint Is Me.pivotItem AndAlso Me.RemoveTime(noteAtPoint.Date) = Me.RemoveTime(dayElement.Date) Then
                                Return noteAtPoint
                            End If

                            y -= 1
                        Loop
                    End If
                End If

                ' Walks back over visible days only, ending once the date is before the first
                ' visible day.
                currentDate = Me.GetPreviousVisibleDay(currentDate)
                If currentDate < firstDate Then
                    Return Nothing
                End If
            Loop

            Return Nothing
        End Function

#End Region 'Internal Methods

#Region "Private Methods"

        ''' <summary>
        ''' Moves the thumb to the position that stands for a date, counted in whole weeks from
        ''' FirstScrollDate and clamped to the range. VB's \ truncates toward zero, so -10 days
        ''' gives -1 week and value 25, and +20 days gives 2 weeks and value 28. Offsets from 1 to 6
        ''' days in either direction give 0 weeks and put the thumb at the center 26, while an
        ''' offset of exactly 0 leaves the thumb where it is.
        ''' </summary>
        Private Sub SetThumbPositionFromDate(ByVal firstVisibleDate As DateTime)
            Dim offset As TimeSpan = firstVisibleDate.Subtract(Me.FirstScrollDate)
            Dim centerValue As Integer = (Me.vScrollBar.Maximum - Me.vScrollBar.Minimum) \ 2
            Dim weeks As Integer = offset.Days \ 7

            If offset.Days > 0 Then
                Me.vScrollBar.Value = Math.Min(centerValue + weeks, Me.vScrollBar.Maximum)
                Return
            End If

            If offset.Days < 0 Then
                Me.vScrollBar.Value = Math.Max(centerValue + weeks, Me.vScrollBar.Minimum)
            End If
        End Sub

        ''' <summary>
        ''' True when the week overlaps the Min/MaxDate range at all, judged by its first and last
        ''' dates; a week only partly inside the range is still allowed.
        ''' </summary>
        Private Function IsWeekInAllowableRange(ByVal weekToCheck As Week) As Boolean
            If weekToCheck.LastDate < Me.CalendarInfo.MinDate Then
                Return False
            End If

            If weekToCheck.FirstDate > Me.CalendarInfo.MaxDate Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Hit-tests a point and returns the hit element or its nearest ancestor that is a
        ''' single-day or multi-day appointment element; Nothing when neither is found.
        ''' </summary>
        Private Function GetAppointmentUIElementFromPoint(ByVal x As Integer, ByVal y As Integer) As UIElement
            Dim point As New System.Drawing.Point(x, y)
            Dim el As UIElement = Me.ControlUIElement.ElementFromPoint(point)
            If el Is Nothing Then
                Return Nothing
            End If

            If TypeOf el Is MonthViewSingle.SingleDayAppointmentUIElement OrElse _
                TypeOf el Is MonthViewSingle.MultiDayAppointmentUIElement Then
                Return el
            End If

            Dim parent As UIElement = el.Parent
            Do While Not parent Is Nothing
                If TypeOf parent Is MonthViewSingle.SingleDayAppointmentUIElement OrElse _
                    TypeOf parent Is MonthViewSingle.MultiDayAppointmentUIElement Then
                    Return parent
                End If
                parent = parent.Parent
            Loop

            Return Nothing
        End Function

        ''' <summary>
        ''' Same walk as for appointments, for single-day and multi-day holiday elements.
        ''' </summary>
        Private Function GetHolidayUIElementFromPoint(ByVal x As Integer, ByVal y As Integer) As UIElement
            Dim point As New System.Drawing.Point(x, y)
            Dim el As UIElement = Me.ControlUIElement.ElementFromPoint(point)
            If el Is Nothing Then
                Return Nothing
            End If

            If TypeOf el Is MonthViewSingle.SingleDayHolidayUIElement OrElse _
                TypeOf el Is MonthViewSingle.MultiDayHolidayUIElement Then
                Return el
            End If

            Dim parent As UIElement = el.Parent
            Do While Not parent Is Nothing
                If TypeOf parent Is MonthViewSingle.SingleDayHolidayUIElement OrElse _
                    TypeOf parent Is MonthViewSingle.MultiDayHolidayUIElement Then
                    Return parent
                End If
                parent = parent.Parent
            Loop

            Return Nothing
        End Function

        ''' <summary>
        ''' Same walk for note elements.
        ''' </summary>
        Private Function GetNoteUIElementFromPoint(ByVal x As Integer, ByVal y As Integer) As UIElement
            Dim point As New System.Drawing.Point(x, y)
            Dim el As UIElement = Me.ControlUIElement.ElementFromPoint(point)
            If el Is Nothing Then
                Return Nothing
            End If

            If TypeOf el Is MonthViewSingle.NoteUIElement Then
                Return el
            End If

            Dim parent As UIElement = el.Parent
            Do While Not parent Is Nothing
                If TypeOf parent Is MonthViewSingle.NoteUIElement Then
                    Return parent
                End If
                parent = parent.Parent
            Loop

            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the date of the last day element in the week area, scanning the children from
        ''' the end. With no week area the result is today's date; with no day elements it falls
        ''' back to the first visible day.
        ''' </summary>
        Private Function GetLastVisibleDayAsDateTime() As DateTime
            Dim areaElement As WeekView.WeekAreaUIElement = TryCast(Me.GetCalendarContainerElement().GetDescendant(GetType(WeekView.WeekAreaUIElement)), WeekView.WeekAreaUIElement)

            If areaElement Is Nothing Then
                Return DateTime.Today
            End If

            Dim lastDayElement As WeekView.DayUIElement = Nothing
            For index As Integer = areaElement.ChildElements.Count - 1 To 0 Step -1
                If TypeOf areaElement.ChildElements(index) Is WeekView.DayUIElement Then
                    lastDayElement = CType(areaElement.ChildElements(index), WeekView.DayUIElement)
                    Return lastDayElement.Date
                End If
            Next

            Return Me.GetFirstVisibleDayAsDateTime()
        End Function

#End Region 'Private Methods

#Region "Public Properties"

        ''' <summary>
        ''' The week shown by the control. The getter resolves it lazily from the active day; the
        ''' setter ignores the same instance, rejects a week wholly outside Min/MaxDate with
        ''' ArgumentOutOfRangeException, and dirties the tree with invalidation.
        ''' </summary>
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property VisibleWeek() As Week
            Get
                ' Once resolved, the cached week is kept until the setter replaces it; this getter
                ' does not follow later active-day changes.
                If Me.currentWeek Is Nothing Then
                    ' If the active day is a Sunday and the week starts on Sunday,
                    ' show the week before it.
                    '
                    If Not Me.CalendarInfo.ActiveDay Is Nothing AndAlso Me.CalendarInfo.ActiveDay.DayOfWeek.DayOfTheWeek = DayOfWeekEnum.Sunday AndAlso Me.CalendarInfo.FirstDayOfWeekResolved = DayOfWeekEnum.Sunday Then
                        Dim date1 As DateTime = Me.CalendarInfo.ActiveDay.Date
                        ' For example, a Sunday active day with Sunday as the first day of week
                        ' resolves to the week of the date seven days earlier.
                        date1 = date1.AddDays(-7)
                        Me.currentWeek = Me.CalendarInfo.GetWeek(date1)
                    Else
                        Me.currentWeek = Me.CalendarInfo.GetWeek(Me.CalendarInfo.ActiveDay.Date)
                    End If
                End If
                Return Me.currentWeek
            End Get
            Set(ByVal Value As Week)
                ' The comparison is by reference, so an equal but separate Week instance still
                ' goes through validation and a redraw.
                If Me.currentWeek Is Value Then
                    Return
                End If

                If Not Me.IsWeekInAllowableRange(Value) Then
                    Throw New System.ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_107"))
                End If

                Me.currentWeek = Value
                Me.DirtyControlChildElements(True)
            End Set
        End Property

        ''' <summary>
        ''' UltraWeekView_P_BorderStyleDayHeader
        ''' </summary>
        ''' <remarks>
        ''' UltraWeekView_P_BorderStyleDayHeader
        ''' </remarks>
        <LocalizedDescription("LD_UltraWeekView_P_BorderStyleDayHeader")> _
        <LocalizedCategory("LC_Appearance")> _
        Public Property BorderStyleDayHeader() As UIElementBorderStyle
            Get
                Return Me.borderStyleDayHeaderValue
            End Get
            Set(ByVal Value As UIElementBorderStyle)

                ' Enum.IsDefined rejects numeric values that are not members of
                ' UIElementBorderStyle.
                If Not System.Enum.IsDefined(GetType(UIElementBorderStyle), Value) Then
                    Throw New System.ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_108"))
                End If

                Me.borderStyleDayHeaderValue = Value
                ' Assigning always redraws, even when the value is unchanged.
                Me.DirtyControlChildElements(True)
            End Set
        End Property

        ''' <summary>
        ''' UltraWeekView_P_ScrollChangeLarge
        ''' </summary>
        ''' <remarks>
        ''' UltraWeekView_P_ScrollChangeLarge
        ''' </remarks>
        <LocalizedCategory("LC_Behavior")> _
        <LocalizedDescription("LD_UltraWeekView_P_ScrollChangeLarge")> _
        Public Overrides Property ScrollChangeLarge() As Int32
            Get
                Return Me.scrollChangeLargeValue
            End Get
            Set(ByVal Value As Int32)
                ' Zero and negative values are rejected, so 1 is the smallest large step.
                If Value < 1 Then
                    Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_109"))
                End If

                Me.scrollChangeLargeValue = Value
                ' The scroll bar's LargeChange is updated straight away, keeping the property and
                ' the scroll bar in step.
                Me.vScrollBar.LargeChange = Me.scrollChangeLargeValue
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Public ReadOnly Property KeyActionMappings() As Infragistics.Win.UltraWinSchedule.WeekView.KeyActionMappings
            Get

                ' Created on first use; IsInputKey, IsKeyMapped, PerformKeyAction and
                ' PerformAction all read it.
                If Me.keyActionMappingsValue Is Nothing Then
                    Me.keyActionMappingsValue = New Infragistics.Win.UltraWinSchedule.WeekView.KeyActionMappings
                End If

                Return Me.keyActionMappingsValue
            End Get
        End Property

        <Browsable(False)> _
        Public Overrides ReadOnly Property FirstVisibleDay() As Day
            Get
                ' The first date shown, turned into a Day through CalendarInfo.
                Dim firstDate As DateTime = Me.GetFirstVisibleDayAsDateTime()
                Return Me.CalendarInfo.GetDay(firstDate, True)
            End Get
        End Property

        <LocalizedDescription("LD_UltraWeekView_P_UIElement")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        <LocalizedCategory("LC_Data")> _
        Public ReadOnly Property UIElement() As UltraWeekViewUIElement
            Get
                ' Same object as ControlUIElement, typed for callers.
                Return CType(Me.ControlUIElement, UltraWeekViewUIElement)
            End Get
        End Property

        ''' <summary>
        ''' UltraWeekView_P_DisplayRectangle
        ''' </summary>
        ''' <remarks>
        ''' UltraWeekView_P_DisplayRectangle
        ''' </remarks>
        <LocalizedDescription("LD_UltraWeekView_P_DisplayRectangle")> _
        <LocalizedCategory("LC_Data")> _
        Public Overrides ReadOnly Property DisplayRectangle() As Rectangle
            Get
                ' With grouping, the owner area's inside-border rectangle is used, reduced by the
                ' system horizontal scroll bar height when that bar is shown. Without grouping, or
                ' when the owner area is missing, the week area's rectangle is returned, or an
                ' empty rectangle when nothing is laid out.
                If Me.IsAppointmentGroupingInEffect Then
                    Dim ownerAreaElement As MonthViewSingle.OwnerAreaUIElement = TryCast( _
                        Me.ControlUIElement.GetDescendant(GetType(MonthViewSingle.OwnerAreaUIElement)), _
                        MonthViewSingle.OwnerAreaUIElement)

                    If Not ownerAreaElement Is Nothing Then
                        Dim retRect As Rectangle = ownerAreaElement.RectInsideBorders

                        If Me.ShouldDisplayHorizontalScrollBar Then
                            retRect.Height -= SystemInformation.HorizontalScrollBarHeight
                        End If

                        Return retRect
                    End If

                End If

                Dim areaElement As WeekView.WeekAreaUIElement = TryCast(Me.ControlUIElement.GetDescendant(GetType(WeekView.WeekAreaUIElement)), WeekView.WeekAreaUIElement)

                If areaElement Is Nothing Then
                    Return New System.Drawing.Rectangle(0, 0, 0, 0)
                End If

                Return areaElement.Rect
            End Get
        End Property

        ''' <summary>
        ''' Designer serialization rule: the value is written only when it differs from the default.
        ''' </summary>
        Protected Function ShouldSerializeBorderStyleDayHeader() As Boolean
            Return (Me.borderStyleDayHeaderValue <> defaultBorderStyleDayHeader)
        End Function

        ''' <summary>
        ''' Same rule for ScrollChangeLarge, against the default of 1.
        ''' </summary>
        Protected Function ShouldSerializeScrollChangeLarge() As Boolean
            Return Me.scrollChangeLargeValue <> defaultScrollChangeLarge
        End Function

        ''' <summary>
        ''' Restores the <see cref="BorderStyleDayHeader"/> property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetBorderStyleDayHeader()
            Me.borderStyleDayHeaderValue = defaultBorderStyleDayHeader
            ' Dirties without the invalidate argument, unlike the property setter.
            Me.mainElement.DirtyChildElements()
        End Sub

        ''' <summary>
        ''' Default resolves to RaisedSoft in Standard style and to None in every other view style;
        ''' any other value is returned as set.
        ''' </summary>
        Friend Function GetResolvedBorderStyleDayHeader() As UIElementBorderStyle
            ' When the border style is left at its default, resolve it based on the view style.
            If Me.borderStyleDayHeaderValue = UIElementBorderStyle.Default Then
                If Me.CalendarLook.ViewStyle = ViewStyle.Standard Then
                    Return UIElementBorderStyle.RaisedSoft
                End If
                Return UIElementBorderStyle.None
            End If

            Return Me.borderStyleDayHeaderValue

        End Function

#End Region 'Public Properties

#Region "Public Events"

        ' Added BeforePerformAction and AfterPerformAction events.
        '
        <LocalizedDescription("LD_UltraWeekView_E_AfterPerformAction")> _
        Public Event AfterPerformAction As AfterWeekViewPerformActionEventHandler

        ''' <summary>
        ''' PerformAction raises BeforePerformAction before each action and AfterPerformAction after
        ''' it; setting Cancel in BeforePerformAction stops the action.
        ''' </summary>
        <LocalizedDescription("LD_UltraWeekView_E_BeforePerformAction")> _
        Public Event BeforePerformAction As BeforeWeekViewPerformActionEventHandler

        ''' <summary>
        ''' Raises AfterPerformAction. Null arguments throw; with no handlers, or when EventManager
        ''' disallows the event, nothing is raised. The in-progress count is decremented in Finally,
        ''' so it stays balanced even when a handler throws.
        ''' </summary>
        Protected Overridable Sub OnAfterPerformAction(ByVal e As AfterWeekViewPerformActionEventArgs)
            If e Is Nothing Then
                Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_59"))
            End If

            If AfterPerformActionEvent Is Nothing Then
                Return
            End If

            If Not EventManager.CanFireEvent(UltraMonthViewSingleEventIds.AfterPerformAction) Then
                Return
            End If

            EventManager.IncrementInProgress(UltraMonthViewSingleEventIds.AfterPerformAction)
            Try
                RaiseEvent AfterPerformAction(Me, e)
            Finally
                EventManager.DecrementInProgress(UltraMonthViewSingleEventIds.AfterPerformAction)
            End Try
        End Sub

        ''' <summary>
        ''' Same pattern for BeforePerformAction; a handler may set Cancel, which PerformAction
        ''' checks after this returns.
        ''' </summary>
        Protected Overridable Sub OnBeforePerformAction(ByVal e As BeforeWeekViewPerformActionEventArgs)
            If e Is Nothing Then
                Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_59"))
            End If

            If BeforePerformActionEvent Is Nothing Then
                Return
            End If

            If Not EventManager.CanFireEvent(UltraMonthViewSingleEventIds.BeforePerformAction) Then
                Return
            End If

            EventManager.IncrementInProgress(UltraMonthViewSingleEventIds.BeforePerformAction)
            Try
                RaiseEvent BeforePerformAction(Me, e)
            Finally
                EventManager.DecrementInProgress(UltraMonthViewSingleEventIds.BeforePerformAction)
            End Try
        End Sub

#End Region 'Public Events

#Region " Appearance Resolution Methods "

        ' Resolves the appearance of a day that is not selected (for example, the majority
        ' of days in the UltraWeekView).
        '
        ' The values are assigned to the AppearanceData object and the
        ' requestedProps object is updated.
        '
        Protected Friend Overrides Sub ResolveDayAppearance(ByVal [date] As DateTime, ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal owner As Owner)
            ' The order is day look, then week look, then the defaults built below. The fallbacks
            ' after this block test HasPropertyBeenSet, so they only fill what those steps left
            ' unset.
            If Not Me.CalendarLook Is Nothing Then

                ' ------------------------------------------------------------------------
                Dim defaults As New AppearanceData
                ' These defaults are only merged in; they are not written straight into appData.
                defaults.BorderColor = SystemColors.ControlText
                defaults.BorderAlpha = Alpha.Opaque

                ' WeekView doesn't fill in the text horizontal and vertical alignments, so fill
                ' them in here.
                ' 
                defaults.TextHAlign = HAlign.Right
                defaults.TextVAlign = VAlign.Middle

                ' Default images to a left middle align so it is consistent with past
                ' behavior.
                defaults.ImageHAlign = HAlign.Left
                defaults.ImageVAlign = VAlign.Middle
                ' ------------------------------------------------------------------------

                ' Must call CalendarLook's ResolveDayAppearance first.
                Me.CalendarLook.ResolveDayAppearance([date], appData, requestedProps, False, Me.IsDayActive([date]), False, False, Me.CalendarInfo, False, owner)

                ' Resolve based on week now.
                '
                Dim w As Week = Me.CalendarInfo.GetWeek([date])
                ' The week's number and its year number select the week appearance.
                Me.CalendarLook.ResolveWeekAppearance(w.WeekNumber, w.Year.YearNumber, appData, requestedProps, False)

                ' Merge the resolved app data with defaults so that we fill in the values for the fields
                ' that aren't set.
                AppearanceData.Merge(appData, defaults, requestedProps)
            End If

            ' Each fallback fills a property only when it is still requested and still unset, then
            ' clears its request flag. For BackColor the value depends on the view style; with a
            ' style other than the three listed, no color is assigned but the flag is still
            ' cleared.
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                If Me.CalendarLook.ViewStyle = ViewStyle.Standard Then
                    appData.BackColor = SystemColors.Window
                ElseIf Me.CalendarLook.ViewStyle = ViewStyle.Office2003 Then
                    appData.BackColor = Outlook2003Colors.WorkingHourTimeSlotBackColor
                ElseIf Me.CalendarLook.ViewStyle = ViewStyle.VisualStudio2005 Then
                    appData.BackColor = VisualStudio2005ColorTable.Colors.DockManagerTabAreaGradientLight
                End If

                requestedProps = requestedProps And (Not AppearancePropFlags.BackColor)
            End If

            If (requestedProps And AppearancePropFlags.ForeColor) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
                ' ForeColor, border and text alignment fallbacks are the same for every view
                ' style.
                appData.ForeColor = SystemColors.ControlText
                requestedProps = requestedProps And (Not AppearancePropFlags.ForeColor)
            End If

            If (requestedProps And AppearancePropFlags.BorderColor) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.BorderColor) Then
                appData.BorderColor = SystemColors.WindowText
                requestedProps = requestedProps And (Not AppearancePropFlags.BorderColor)
            End If

            If (requestedProps And AppearancePropFlags.BorderAlpha) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.BorderAlpha) Then
                appData.BorderAlpha = Alpha.Opaque
                requestedProps = requestedProps And (Not AppearancePropFlags.BorderAlpha)
            End If

            ' WeekView doesn't fill in the text horizontal and vertical alignments, so fill
            ' them in here.
            ' 
            If (requestedProps And AppearancePropFlags.TextHAlign) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) Then
                appData.TextHAlign = HAlign.Right
                requestedProps = requestedProps And (Not AppearancePropFlags.TextHAlign)
            End If
            If (requestedProps And AppearancePropFlags.TextVAlign) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) Then
                appData.TextVAlign = VAlign.Middle
                requestedProps = requestedProps And (Not AppearancePropFlags.TextVAlign)
            End If

            ' Any font properties still requested go to the shared font resolution.
            Me.ResolveRemainingFontSettings(appData, requestedProps)

            ' The remaining requested properties are not filled here and are
            ' left to be handled by the control.
            requestedProps = requestedProps And CType(-65011721L, AppearancePropFlags)
        End Sub 'ResolveDayAppearance

        ' Resolves the appearance of a day that is selected (for example, the ActiveDay).
        '
        Protected Friend Overrides Sub ResolveSelectedDayAppearance(ByVal [date] As DateTime, ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            ' Selected days use CalendarLook's resolution with the selected flag set and get no
            ' fallbacks of their own.
            If Not Me.CalendarLook Is Nothing Then
                Me.CalendarLook.ResolveDayAppearance([date], appData, requestedProps, True, Me.IsDayActive([date]), False, False, Me.CalendarInfo)
            End If
        End Sub

        ' Resolves the appearance of the header of a day that is not selected.
        '
        ' The values are assigned to the AppearanceData object and the
        ' requestedProps object is updated.
        '
        Protected Friend Overrides Sub ResolveDayHeaderAppearance(ByVal [date] As DateTime, ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            ' Header resolution. Defaults start transparent; the Office2003 and VisualStudio2005
            ' styles give headers a filled back color, and today's header gets a vertical gradient
            ' with its own border when themes are active, or a flat look with a highlight border
            ' otherwise.
            If Not Me.CalendarLook Is Nothing Then

                ' ------------------------------------------------------------------------
                Dim defaults As New AppearanceData
                defaults.BorderColor = SystemColors.ControlText
                defaults.BorderAlpha = Alpha.Opaque

                ' WeekView doesn't fill in the text horizontal and vertical alignments, so fill
                ' them in here.
                ' 
                defaults.TextHAlign = HAlign.Right
                defaults.TextVAlign = VAlign.Middle

                ' Default images to a left middle align so it is consistent with past
                ' behavior.
                defaults.ImageHAlign = HAlign.Left
                defaults.ImageVAlign = VAlign.Middle

                ' Standard style keeps this transparent default.
                defaults.BackColor = Color.Transparent

                Dim isOffice2003 As Boolean = Me.CalendarLook.ViewStyle = ViewStyle.Office2003
                Dim isVisualStudio2005 As Boolean = Me.CalendarLook.ViewStyle = ViewStyle.VisualStudio2005

                If isOffice2003 OrElse isVisualStudio2005 Then
                    defaults.BackColor = If(isOffice2003, SystemColors.Control, VisualStudio2005ColorTable.Colors.DockManagerTabAreaGradientLight)

                    ' Only the date part is compared with today, so the time of day does not
                    ' matter.
                    If [date].Date = DateTime.Today Then
                        If Me.ThemesActive Then
                            If isOffice2003 Then
                                defaults.BackColor2 = Outlook2003Colors.GetTodayHeaderBackColor2(defaults.BackColor)
                                defaults.BorderColor = Me.TodayBorderColor
                            Else
                                defaults.BackColor2 = VisualStudio2005ColorTable.Colors.HighlightNotPressedGradientLight
                                defaults.BorderColor = VisualStudio2005ColorTable.Colors.ToolBorder
                            End If
                            defaults.BackGradientStyle = GradientStyle.Vertical
                        Else
                            ' Without themes the border comes from SelectedDayAppearance only when
                            ' its BackColor has been set; otherwise the system highlight color is
                            ' used.
                            defaults.BackGradientStyle = GradientStyle.None

                            ' If SelectedDayAppearance's backcolor has been set, then use its border color
                            ' as the border color of today header when the theme is off.
                            '
                            If Me.CalendarLook.HasSelectedDayAppearance AndAlso Me.CalendarLook.SelectedDayAppearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                                defaults.BorderColor = Me.CalendarLook.SelectedDayAppearance.BorderColor
                            Else
                                defaults.BorderColor = SystemColors.Highlight
                            End If
                        End If
                    Else
                        ' always around every element
                        defaults.BorderColor = If(isOffice2003, SystemColors.ControlDark, VisualStudio2005ColorTable.Colors.ToolbarGradientDark)

                        ' Draw a gradient background for the day header for VisualStudio2005 style.
                        ' 
                        If isVisualStudio2005 Then
                            ' Headers other than today's in the VisualStudio2005 style get a
                            ' vertical gradient between two colors from its color table.
                            defaults.BackColor2 = VisualStudio2005ColorTable.Colors.DockManagerTabAreaGradientDark
                            defaults.BackGradientStyle = GradientStyle.Vertical
                        End If
                    End If
                End If

                ' The header of today always takes the default border color.
                If [date].Date = DateTime.Today AndAlso defaults.HasPropertyBeenSet(AppearancePropFlags.BorderColor) AndAlso (requestedProps And AppearancePropFlags.BorderColor) = AppearancePropFlags.BorderColor Then
                    ' Today's border is written straight into appData and its request flag cleared
                    ' before CalendarLook resolves, so no later step can replace it. This happens
                    ' only when the flag is requested and a default border color exists.
                    appData.BorderColor = defaults.BorderColor
                    requestedProps = requestedProps And (Not AppearancePropFlags.BorderColor)
                End If

                ' Must call CalendarLook's ResolveDayHeaderAppearance first.
                Me.CalendarLook.ResolveDayHeaderAppearance([date], appData, requestedProps, False, Me.IsDayActive([date]), False, Me.CalendarInfo, defaults)

                ' Resolve based on week now.
                '
                Dim w As Week = Me.CalendarInfo.GetWeek([date])
                Me.CalendarLook.ResolveWeekAppearance(w.WeekNumber, w.Year.YearNumber, appData, requestedProps, False)

                ' Merge the resolved app data with defaults so that we fill in the values for the fields
                ' that aren't set.
                AppearanceData.Merge(appData, defaults, requestedProps)
            End If

            If (requestedProps And AppearancePropFlags.BackColor) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                ' Header back color falls back to transparent in every style.
                appData.BackColor = Color.Transparent
                requestedProps = requestedProps And (Not AppearancePropFlags.BackColor)
            End If

            If (requestedProps And AppearancePropFlags.ForeColor) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
                appData.ForeColor = SystemColors.ControlText
                requestedProps = requestedProps And (Not AppearancePropFlags.ForeColor)
            End If

            If (requestedProps And AppearancePropFlags.BorderColor) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.BorderColor) Then
                appData.BorderColor = SystemColors.WindowText
                requestedProps = requestedProps And (Not AppearancePropFlags.BorderColor)
            End If

            If (requestedProps And AppearancePropFlags.BorderAlpha) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.BorderAlpha) Then
                appData.BorderAlpha = Alpha.Opaque
                requestedProps = requestedProps And (Not AppearancePropFlags.BorderAlpha)
            End If

            ' WeekView doesn't fill in the text horizontal and vertical alignments, so fill
            ' them in here.
            ' 
            If (requestedProps And AppearancePropFlags.TextHAlign) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) Then
                appData.TextHAlign = HAlign.Right
                requestedProps = requestedProps And (Not AppearancePropFlags.TextHAlign)
            End If
            If (requestedProps And AppearancePropFlags.TextVAlign) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) Then
                appData.TextVAlign = VAlign.Middle
                requestedProps = requestedProps And (Not AppearancePropFlags.TextVAlign)
            End If

            ' Any font properties still requested go to the shared font resolution.
            Me.ResolveRemainingFontSettings(appData, requestedProps)

        End Sub 'ResolveDayHeaderAppearance

        ' Resolve the selected day header appearance data.
        Protected Friend Overrides Sub ResolveSelectedDayHeaderAppearance(ByVal [date] As DateTime, ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            ' Resolves the selected day header. The selected appearance applies only when
            ' HideSelection is False; with HideSelection set, the header resolves as unselected
            ' and its back color falls back to transparent.
            Dim currentViewStyle As Infragistics.Win.UltraWinSchedule.ViewStyle = Me.CalendarLook.ViewStyle
            Dim isStyleVisualStudio2005 As Boolean = Me.CalendarLook.ViewStyle = ViewStyle.VisualStudio2005

            If Not Me.CalendarLook Is Nothing Then
                ' Honor the HideSelection property.
                '
                Dim isDateSelected As Boolean = Not Me.HideSelection

                ' Day header should be allowed to take the selected day appearance values.
                Me.CalendarLook.ResolveDayHeaderAppearance([date], appData, requestedProps, isDateSelected, Me.IsDayActive([date]), False, Me.CalendarInfo, False)
            End If

            If (requestedProps And AppearancePropFlags.BackColor) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                ' If the HideSelection property is set to true then make the backcolor transparent.
                '
                If Me.HideSelection Then
                    appData.BackColor = Color.Transparent
                Else
                    ' for visualstudio2005 style
                    If isStyleVisualStudio2005 Then
                        ' VisualStudio2005 uses DefaultSelectedDateBackColor with ControlText;
                        ' other styles use the system Highlight and HighlightText colors.
                        appData.BackColor = Me.DefaultSelectedDateBackColor
                    Else
                        appData.BackColor = SystemColors.Highlight
                    End If

                End If

                requestedProps = requestedProps And (Not AppearancePropFlags.BackColor)
            End If

            If (requestedProps And AppearancePropFlags.ForeColor) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
                If isStyleVisualStudio2005 Then
                    appData.ForeColor = SystemColors.ControlText
                Else
                    appData.ForeColor = SystemColors.HighlightText
                End If
                requestedProps = requestedProps And (Not AppearancePropFlags.ForeColor)
            End If

            ' Show selected day header border in standard style
            '
            If currentViewStyle = ViewStyle.Standard AndAlso (requestedProps And AppearancePropFlags.BorderColor) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.BorderColor) Then
                ' The border color fallback applies only in Standard style; in other styles the
                ' flag stays requested.
                appData.BorderColor = System.Drawing.SystemColors.WindowText
                requestedProps = requestedProps And (Not AppearancePropFlags.BorderColor)
            End If

            If (requestedProps And AppearancePropFlags.BorderAlpha) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.BorderAlpha) Then
                appData.BorderAlpha = Alpha.Opaque
                requestedProps = requestedProps And (Not AppearancePropFlags.BorderAlpha)
            End If

            If (requestedProps And AppearancePropFlags.TextHAlign) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) Then
                appData.TextHAlign = HAlign.Right
                requestedProps = requestedProps And (Not AppearancePropFlags.TextHAlign)
            End If
            If (requestedProps And AppearancePropFlags.TextVAlign) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) Then
                appData.TextVAlign = VAlign.Middle
                requestedProps = requestedProps And (Not AppearancePropFlags.TextVAlign)
            End If
            ' Image alignment falls back to left and middle, as in the defaults of the unselected
            ' resolvers.
            If (requestedProps And AppearancePropFlags.ImageHAlign) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.ImageHAlign) Then
                appData.ImageHAlign = HAlign.Left
                requestedProps = requestedProps And (Not AppearancePropFlags.ImageHAlign)
            End If
            If (requestedProps And AppearancePropFlags.ImageVAlign) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.ImageVAlign) Then
                appData.ImageVAlign = VAlign.Middle
                requestedProps = requestedProps And (Not AppearancePropFlags.ImageVAlign)
            End If

        End Sub

        Protected Friend Overridable Sub ResolveWeekAppearance(ByVal week As Week, ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            ' The week's number and year number select the appearance from CalendarLook.
            Me.CalendarLook.ResolveWeekAppearance(week.WeekNumber, week.Year.YearNumber, appData, requestedProps)
        End Sub

#End Region ' Appearance Resolution Methods

#Region "Public Methods"

        ''' <summary>
        ''' GetDayFromPoint
        ''' </summary>
        ''' <param name="point"></param>
        ''' <remarks>
        ''' <p class="body">Returns the <b>Day in the calendar</b> from the specified point</p>
        ''' </remarks>
        Public Overloads Function GetDayFromPoint(ByVal point As System.Drawing.Point) As Day
            ' Point overloads pass the coordinates to the x, y overloads.
            Return Me.GetDayFromPoint(point.X, point.Y)
        End Function

        ''' <summary>
        ''' Returns the Day of the day element whose rectangle holds the point; Nothing outside the
        ''' days.
        ''' </summary>
        Public Overrides Function GetDayFromPoint(ByVal x As Integer, ByVal y As Integer) As Day

            ' We need to get the day UI element because it will
            ' give us the day that also includes the date information
            '
            Dim dayToReturn As WeekView.DayUIElement = Me.GetDayUIElementFromPoint(x, y)

            If Not dayToReturn Is Nothing Then
                Return dayToReturn.Day
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' GetAppointmentFromPoint
        ''' </summary>
        ''' <param name="point"></param>
        ''' <remarks>
        ''' <p class="body">Returns the <b>Appointment in the calendar</b> from the specified point</p>
        ''' </remarks>
        Public Overloads Function GetAppointmentFromPoint(ByVal point As System.Drawing.Point) As Appointment
            Return Me.GetAppointmentFromPoint(point.X, point.Y)
        End Function

        ''' <summary>
        ''' Finds the element through GetAppointmentUIElementFromPoint, then reads the appointment
        ''' from whichever of the two element types was found.
        ''' </summary>
        Public Overrides Function GetAppointmentFromPoint(ByVal x As Integer, ByVal y As Integer) As Appointment
            Dim uiElem As UIElement = Me.GetAppointmentUIElementFromPoint(x, y)

            If Not uiElem Is Nothing Then

                If TypeOf uiElem Is MonthViewSingle.SingleDayAppointmentUIElement Then
                    Dim elem As MonthViewSingle.SingleDayAppointmentUIElement = _
                        CType(uiElem, MonthViewSingle.SingleDayAppointmentUIElement)
                    Return elem.Appointment
                End If

                If TypeOf uiElem Is MonthViewSingle.MultiDayAppointmentUIElement Then
                    Dim elem As MonthViewSingle.MultiDayAppointmentUIElement = _
                        CType(uiElem, MonthViewSingle.MultiDayAppointmentUIElement)
                    Return elem.Appointment
                End If
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' GetHolidayFromPoint
        ''' </summary>
        ''' <param name="point"></param>
        ''' <remarks>
        ''' <p class="body">Returns the <b>Holiday in the calendar</b> from the specified point</p>
        ''' </remarks>
        Public Overloads Function GetHolidayFromPoint(ByVal point As System.Drawing.Point) As Holiday
            Return Me.GetHolidayFromPoint(point.X, point.Y)
        End Function

        ''' <summary>
        ''' Same as GetAppointmentFromPoint, for holiday elements.
        ''' </summary>
        Public Overrides Function GetHolidayFromPoint(ByVal x As Integer, ByVal y As Integer) As Holiday
            Dim uiElem As UIElement = Me.GetHolidayUIElementFromPoint(x, y)

            If Not uiElem Is Nothing Then

                If TypeOf uiElem Is MonthViewSingle.SingleDayHolidayUIElement Then
                    Dim elem As MonthViewSingle.SingleDayHolidayUIElement = _
                        CType(uiElem, MonthViewSingle.SingleDayHolidayUIElement)
                    Return elem.Holiday
                End If

                If TypeOf uiElem Is MonthViewSingle.MultiDayHolidayUIElement Then
                    Dim elem As MonthViewSingle.MultiDayHolidayUIElement = _
                        CType(uiElem, MonthViewSingle.MultiDayHolidayUIElement)
                    Return elem.Holiday
                End If
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' GetNoteFromPoint
        ''' </summary>
        ''' <param name="point"></param>
        ''' <remarks>
        ''' <p class="body">Returns the <b>Note in the calendar</b> from the specified point</p>
        ''' </remarks>
        Public Overloads Function GetNoteFromPoint(ByVal point As System.Drawing.Point) As Note
            Return Me.GetNoteFromPoint(point.X, point.Y)
        End Function

        ''' <summary>
        ''' Same as GetAppointmentFromPoint, for note elements.
        ''' </summary>
        Public Overrides Function GetNoteFromPoint(ByVal x As Integer, ByVal y As Integer) As Note
            Dim uiElem As UIElement = Me.GetNoteUIElementFromPoint(x, y)

            If Not uiElem Is Nothing Then

                If TypeOf uiElem Is MonthViewSingle.NoteUIElement Then
                    Dim elem As MonthViewSingle.NoteUIElement = _
                        CType(uiElem, MonthViewSingle.NoteUIElement)
                    Return elem.Note
                End If
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' ScrollDayIntoView
        ''' </summary>
        ''' <param name="date"></param>
        ''' <remarks>
        ''' <p class="body">Scrolls specified date into view</p>
        ''' </remarks>
        Public Sub ScrollDayIntoView(ByVal [date] As DateTime)

            ' When a scroll is needed, the date is first moved back to the effective first weekday
            ' shown, and the whole-week distance to the current first visible day is scrolled with
            ' events as a ThumbPosition scroll. For example, a week start 16 days after the
            ' current first visible day gives 16 \ 7 = 2 weeks forward.
            Dim dayElement As WeekView.DayUIElement = Me.FindDayUIElement([date])

            ' We only want to "scroll" if the day is not visible. If the day is visible there is
            ' no need for a scroll
            '
            If Not dayElement Is Nothing Then
                Return
            End If

            ' Dates outside Min/MaxDate are ignored without an exception.
            If [date] < Me.CalendarInfo.MinDate OrElse [date] > Me.CalendarInfo.MaxDate Then
                Return
            End If

            Dim firstDayToShow As DayOfWeek = Me.GetEffectiveFirstVisibleDayOfWeek()

            ' The datetime objects for the first visible day on the week of the date
            '
            Dim originalDate As DateTime = [date]
            ' One-day step used to walk back to the first shown weekday.
            Dim newDate As New TimeSpan(1, 0, 0, 0, 0)

            ' First find the first day we want to show
            '
            For counter As Int32 = 0 To 6
                ' At most seven steps back reach the first shown weekday.
                If originalDate.DayOfWeek = firstDayToShow.DayOfTheWeek Then
                    Exit For
                Else
                    originalDate = originalDate.Subtract(newDate)
                End If
            Next

            Dim numWeeks As Int32
            Dim difference As New TimeSpan(0)

            If originalDate > Me.GetFirstVisibleDayAsDateTime() Then
                ' We need to scroll forward
                difference = originalDate.Subtract(Me.GetFirstVisibleDayAsDateTime())

                numWeeks = difference.Days \ 7

                Me.ScrollControl(numWeeks, False, ScrollEventType.ThumbPosition, True)
            ElseIf originalDate < Me.GetFirstVisibleDayAsDateTime() Then
                ' We need to scroll backward
                difference = Me.GetFirstVisibleDayAsDateTime().Subtract(originalDate)

                numWeeks = difference.Days \ 7
                ' BeforeScroll can cancel the scroll; the area below is refreshed either way.
                Me.ScrollControl(numWeeks, True, ScrollEventType.ThumbPosition, True)
            End If

            ' We want to retrieve the weekAreaUIElement
            Dim areaElement As WeekView.WeekAreaUIElement = TryCast(Me.GetCalendarContainerElement().GetDescendant(GetType(WeekView.WeekAreaUIElement)), WeekView.WeekAreaUIElement)

            If Not areaElement Is Nothing Then
                ' The area's children are dirtied with invalidation after any scroll, or when no
                ' scroll was needed.
                areaElement.DirtyChildElements(True)
            End If

        End Sub

        ''' <summary>
        ''' GetDayOfWeekFromPoint
        ''' </summary>
        ''' <param name="point"></param>
        ''' <remarks>
        ''' <p class="body">Returns the <b>Day of the week</b> from the specified point</p>
        ''' </remarks>
        Public Overloads Function GetDayOfWeekFromPoint(ByVal point As Point) As Infragistics.Win.UltraWinSchedule.DayOfWeek
            Return Me.GetDayOfWeekFromPoint(point.X, point.Y)
        End Function

        ''' <summary>
        ''' Looks up the DaysOfWeek entry for the weekday of the day under the point, turning
        ''' System.DayOfWeek into DayOfWeekEnum by value. Nothing outside the days.
        ''' </summary>
        Public Overrides Function GetDayOfWeekFromPoint(ByVal x As Integer, ByVal y As Integer) As Infragistics.Win.UltraWinSchedule.DayOfWeek
            Dim element As WeekView.DayUIElement = Me.GetDayUIElementFromPoint(x, y)
            If Not element Is Nothing Then
                Dim dayEnum As DayOfWeekEnum = CType(element.Date.DayOfWeek, DayOfWeekEnum)
                Return Me.CalendarInfo.DaysOfWeek.Item(dayEnum)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' GetWeekFromPoint
        ''' </summary>
        ''' <param name="point"></param>
        ''' <remarks>
        ''' <p class="body">Returns the <b>Week in the calendar</b> from the specified point</p>
        ''' </remarks>
        Public Overloads Function GetWeekFromPoint(ByVal point As Point) As Week
            Return Me.GetWeekFromPoint(point.X, point.Y)
        End Function

        ''' <summary>
        ''' Only one week is shown, so any point inside the control's element returns VisibleWeek.
        ''' </summary>
        Public Overrides Function GetWeekFromPoint(ByVal x As Integer, ByVal y As Integer) As Week
            Dim point As New System.Drawing.Point(x, y)

            If Me.ControlUIElement.PointInElement(point) Then
                Return Me.VisibleWeek
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Bit flags that describe the control's state, which KeyActionMappings tests to decide
        ''' which key mappings and actions apply. They are gathered in a Long and narrowed through
        ''' CInt to the enum.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Public ReadOnly Property CurrentState() As UltraWeekViewState
            Get
                Dim result As Long = 0

                If Not Me.CalendarInfo.ActiveDay Is Nothing Then
                    result = result Or UltraWeekViewState.ActiveDayExists
                End If

                If Me.EditorInfoProvider.IsInEditMode Then
                    result = result Or UltraWeekViewState.IsInEditMode
                End If

                If TypeOf Me.pivotItem Is Day Then
                    result = result Or UltraWeekViewState.PivotIsDay
                End If

                ' Any pivot that is not a Day sets PivotIsNote, including appointments and
                ' holidays.
                If Not TypeOf Me.pivotItem Is Day AndAlso Not Me.pivotItem Is Nothing Then
                    result = result Or UltraWeekViewState.PivotIsNote
                End If

                ' FirstDayShown and LastDayShown mean the active day is the first or last laid-out
                ' day; dates are compared without time.
                If Me.RemoveTime(Me.GetFirstVisibleDayAsDateTime()) = Me.RemoveTime(Me.CalendarInfo.ActiveDay.Date) Then
                    result = result Or UltraWeekViewState.FirstDayShown
                End If

                If Me.RemoveTime(Me.GetLastVisibleDayAsDateTime()) = Me.RemoveTime(Me.CalendarInfo.ActiveDay.Date) Then
                    result = result Or UltraWeekViewState.LastDayShown
                End If

                If TypeOf Me.pivotItem Is Day Then
                    Dim pivotDay As Day = TryCast(Me.pivotItem, Day)
                    Dim element As WeekView.DayUIElement = Me.FindDayUIElement(pivotDay.Date)

                    If Not element Is Nothing Then

                        ' Position tells which half of a row the pivot day's element fills; only a
                        ' Day pivot that is laid out sets these flags.
                        If element.Position = DaySizeAndPositionInfo.TopHalfOfRow Then
                            result = result Or UltraWeekViewState.FirstRowOfDay
                        End If

                        If element.Position = DaySizeAndPositionInfo.BottomHalfOfRow Then
                            result = result Or UltraWeekViewState.SecondRowOfDay
                        End If
                    End If
                End If

                ' add the flag if we have more than 0 selected
                ' check for appointments, holidays and notes all together.
                '
                If Me.SelectedDateRanges.SelectedDaysCount > 0 Then
                    result = result Or UltraWeekViewState.SelectedDays
                End If

                ' Set when no appointment, holiday or note is selected.
                If Me.CalendarInfo.SelectedAppointments.Count = 0 AndAlso Me.CalendarInfo.SelectedHolidays.Count = 0 AndAlso Me.CalendarInfo.SelectedNotes.Count = 0 Then
                    result = result Or UltraWeekViewState.DoesNotHaveSelectedActivities
                End If

                If Me.AutoAppointmentDialog = True Then
                    result = result Or UltraWeekViewState.AutoAppointmentDialogTrue
                End If

                ' SelectedAppointmentIsLocked is set for a locked appointment pivot or a locked
                ' note pivot.
                If TypeOf Me.pivotItem Is Appointment AndAlso DirectCast(Me.pivotItem, Appointment).LockedResolved Then
                    result = result Or UltraWeekViewState.SelectedAppointmentIsLocked
                End If

                If TypeOf Me.pivotItem Is Note AndAlso DirectCast(Me.pivotItem, Note).LockedResolved Then
                    result = result Or UltraWeekViewState.SelectedAppointmentIsLocked
                End If

                ' These follow CalendarInfo's checks of whether the next and previous day are
                ' inside Min/MaxDate.
                If Me.CalendarInfo.NextDayIsInMinMaxRange = True Then
                    result = result Or UltraWeekViewState.AllowNextDay
                End If

                If Me.CalendarInfo.PreviousDayIsInMinMaxRange = True Then
                    result = result Or UltraWeekViewState.AllowPreviousDay
                End If

                ' Editing flags are set only while an editor is open and the edited activity is
                ' known.
                If Me.EditorInfoProvider.IsInEditMode AndAlso Not Me.editModeActivity Is Nothing Then
                    If TypeOf Me.editModeActivity Is Appointment Then
                        result = result Or UltraWeekViewState.EditingAppointment
                    ElseIf TypeOf Me.editModeActivity Is Note Then
                        result = result Or UltraWeekViewState.EditingNote
                    End If
                End If

                Return CType(CInt(result), UltraWeekViewState)
            End Get
        End Property

        ''' <summary>
        ''' Key entry point: runs the action only when the mappings allow it in the current state,
        ''' and returns False otherwise.
        ''' </summary>
        Protected Friend Overridable Overloads Function PerformKeyAction( _
            ByVal actionCode As System.Enum, _
            ByVal shiftKeyDown As Boolean, _
            ByVal ctlKeyDown As Boolean _
            ) As Boolean

            If Me.KeyActionMappings.IsActionAllowed(CType(actionCode, UltraWeekViewAction), CInt(Me.CurrentState)) Then
                Return Me.PerformAction( _
                    CType(actionCode, UltraWeekViewAction), _
                    shiftKeyDown, ctlKeyDown)
            End If

            Return False
        End Function

        ''' <summary>
        ''' Public entry point for actions. It checks the mappings, raises BeforePerformAction (a
        ''' cancel returns False), performs the action, then raises AfterPerformAction whatever the
        ''' result, and returns the helper's result.
        ''' </summary>
        Public Overridable Overloads Function PerformAction( _
            ByVal actionCode As Infragistics.Win.UltraWinSchedule.WeekView.UltraWeekViewAction, _
            ByVal shift As Boolean, _
            ByVal control As Boolean _
            ) As Boolean

            If Not Me.KeyActionMappings.IsActionAllowed(actionCode, CInt(Me.CurrentState)) Then
                Return False
            End If

            Dim beforeEventArgs As New BeforeWeekViewPerformActionEventArgs(actionCode)
            Me.OnBeforePerformAction(beforeEventArgs)
            If beforeEventArgs.Cancel Then
                Return False
            End If

            Dim success As Boolean = Me.PerformKeyActionHelper(actionCode, shift, control)

            Dim afterEventArgs As New AfterWeekViewPerformActionEventArgs(actionCode)
            Me.OnAfterPerformAction(afterEventArgs)

            Return success

        End Function

        ''' <summary>
        ''' Dispatches one action. Scrolling, tab navigation between activities, edit mode, removal,
        ''' the appointment dialog and new appointments are handled directly; every other action is
        ''' a day move resolved by GetSelectableItem and given to the selection strategy.
        ''' </summary>
        Private Function PerformKeyActionHelper(ByVal actionCode As UltraWeekViewAction, ByVal shift As Boolean, ByVal control As Boolean) As Boolean

            Dim selectableItem As Infragistics.Shared.ISelectableItem = Nothing

            Select Case actionCode

                Case UltraWeekViewAction.ScrollDownByLargeChange
                    Me.ScrollControl(Me.ScrollChangeLarge, False, ScrollEventType.LargeIncrement, True)
                    Return True

                Case UltraWeekViewAction.ScrollUpByLargeChange
                    Me.ScrollControl(Me.ScrollChangeLarge, True, ScrollEventType.LargeDecrement, True)
                    Return True

                Case UltraWeekViewAction.NextActivityByTab

                    ' The next activity after the pivot is found before the pivot is unselected,
                    ' because the search starts from the pivot.
                    selectableItem = Me.GetNextVisibleActivity(False)

                    If TypeOf Me.pivotItem Is Appointment OrElse _
                        TypeOf Me.pivotItem Is Note OrElse _
                        TypeOf Me.pivotItem Is Holiday Then

                        If Me.pivotItem.IsSelected Then
                            Me.GetSelectionManager().UnselectItem(Me.pivotItem, False)
                        End If

                    End If

                    ' Past the last activity the search wraps round to the first visible day.
                    If selectableItem Is Nothing Then
                        selectableItem = Me.GetNextVisibleActivity(Me.GetFirstVisibleDayAsDateTime(), False)
                    End If

                    If Not selectableItem Is Nothing Then
                        ' The found item is selected and becomes the new pivot, which later tab
                        ' moves start from.
                        Me.GetSelectionManager().SelectItem(selectableItem, True)
                        Me.GetSelectionManager().SetPivotItem(selectableItem, False)

                        ' Holidays are selected but never edited, and any open editor is closed
                        ' with its changes kept.
                        If TypeOf selectableItem Is Holiday Then
                            Me.EditorInfoProvider.ExitEditMode(True)
                        Else
                            Dim noteToEdit As Note = TryCast(selectableItem, Note)

                            If Not noteToEdit Is Nothing Then

                                ' Locked notes and appointments are selected but not opened for
                                ' editing.
                                If noteToEdit.LockedResolved = True Then
                                    noteToEdit.Selected = True
                                    Return True
                                End If
                            End If

                            Dim appToEdit As Appointment = TryCast(selectableItem, Appointment)

                            If Not appToEdit Is Nothing Then

                                If appToEdit.LockedResolved = True Then
                                    appToEdit.Selected = True
                                    Return True
                                End If
                            End If

                            Me.EditActivity(selectableItem)
                        End If
                    Else
                        ' When no activity is found at all, the editor is closed with its changes
                        ' kept.
                        Me.EditorInfoProvider.ExitEditMode(True)
                    End If
                    Return True

                Case UltraWeekViewAction.PreviousActivityByTab

                    ' Shift-tab: the same flow run backward, wrapping round to the last visible
                    ' day.
                    selectableItem = Me.GetNextVisibleActivity(True)
                    If TypeOf Me.pivotItem Is Appointment OrElse _
                        TypeOf Me.pivotItem Is Note OrElse _
                        TypeOf Me.pivotItem Is Holiday Then

                        If Me.pivotItem.IsSelected Then
                            Me.GetSelectionManager().UnselectItem(Me.pivotItem, False)
                        End If

                    End If
                    If selectableItem Is Nothing Then
                        selectableItem = Me.GetNextVisibleActivity(Me.GetLastVisibleDayAsDateTime(), True)
                    End If

                    If Not selectableItem Is Nothing Then
                        Me.GetSelectionManager().SelectItem(selectableItem, True)
                        Me.GetSelectionManager().SetPivotItem(selectableItem, False)
                        If TypeOf selectableItem Is Holiday Then
                            Me.EditorInfoProvider.ExitEditMode(True)
                        Else
                            Dim noteToEdit As Note = TryCast(selectableItem, Note)

                            If Not noteToEdit Is Nothing Then

                                If noteToEdit.LockedResolved = True Then
                                    noteToEdit.Selected = True
                                    Return True
                                End If
                            End If

                            Dim appToEdit As Appointment = TryCast(selectableItem, Appointment)

                            If Not appToEdit Is Nothing Then

                                If appToEdit.LockedResolved = True Then
                                    appToEdit.Selected = True
                                    Return True
                                End If
                            End If

                            Me.EditActivity(selectableItem)
                        End If
                    Else
                        Me.EditorInfoProvider.ExitEditMode(True)
                    End If
                    Return True

                Case UltraWeekViewAction.EnterEditMode

                    ' Holidays cannot be edited, so EnterEditMode passes over them.
                    If Not Me.pivotItem Is Nothing Then
                        If Not TypeOf Me.pivotItem Is Holiday Then
                            Me.EditActivity(Me.pivotItem)
                        End If
                    End If

                    Return True

                Case UltraWeekViewAction.ExitEditModeAndSaveChanges

                    Me.EditorInfoProvider.ExitEditMode(True)

                    Return True

                Case UltraWeekViewAction.ExitEditModeAndCancelChanges

                    ' False discards the editor's changes, while the save action above passes True
                    ' to keep them.
                    Me.EditorInfoProvider.ExitEditMode(False)

                    Return True

                Case UltraWeekViewAction.RemoveSelectedActivities

                    Me.RemoveSelectedActivities()
                    Return True

                Case UltraWeekViewAction.DisplayAppointmentDialog

                    Me.DisplayAppointmentDialog()
                    Return True

                Case UltraWeekViewAction.AddNewAppointment

                    Me.AddNewAppointmentForSelectedDays()
                    Return True

                Case Else

                    selectableItem = Me.GetSelectableItem(actionCode, shift, control)

                    If Not selectableItem Is Nothing Then
                        Dim strategy As ISelectionStrategy = Me.GetSelectionManager().GetSelectionStrategy(selectableItem)

                        If Not strategy Is Nothing Then

                            Dim toggle As Boolean = False

                            ' Toggle applies only to ToggleDaySelection with Control held; any
                            ' other action, or no Control, processes the item without toggling.
                            If actionCode = UltraWeekViewAction.ToggleDaySelection Then
                                toggle = True
                            End If

                            If Not control Then
                                toggle = False
                            End If

                            Dim success As Boolean = strategy.ProcessKeyBoardItem( _
                                selectableItem, shift, control, toggle)

                            If success Then
                                ' Repaints at once after a successful keyboard selection.
                                Me.Update()
                            End If

                            Return success
                        End If
                    End If

                    Return False

            End Select
        End Function

        ''' <summary>
        ''' True when the key has a mapping for the current state flags.
        ''' </summary>
        Protected Friend Overrides Function IsKeyMapped(ByVal keyData As System.Windows.Forms.Keys) As Boolean

            If Me.KeyActionMappings.IsKeyMapped(keyData, CInt(Me.CurrentState)) Then
                Return True
            End If

            Return False

        End Function

#End Region ' Public Methods

    End Class
End Namespace
