' Tests of the control suite's schedule family (Infragistics): the calendar data (appointments, recurrences, holidays,
' notes, owners, days and selection) that UltraCalendarInfo keeps, then one short test a control (the calendar
' combo, the multi-month view, the single month view, the week view and the day view).
Imports System.Reflection
Imports Infragistics.Win.UltraWinSchedule

Namespace InfragisticsTests

    Public Class ScheduleTests

        ' A fixed Monday, so that the tests do not depend on the day they run.
        Private Shared ReadOnly Monday As New DateTime(2024, 3, 4)

        Private Shared Function ShowOnForm(ByVal ParamArray controls As Control()) As Form
            Dim form As New Form()
            form.ClientSize = New Size(800, 600)
            form.Controls.AddRange(controls)
            form.Show()
            Application.DoEvents()
            Return form
        End Function

        Private Shared Function Occurrences(ByVal info As UltraCalendarInfo, ByVal first As DateTime, ByVal last As DateTime, ByVal subject As String) As List(Of DateTime)
            Dim starts As New List(Of DateTime)()
            For Each appt As Appointment In info.GetAppointmentsInRange(first, UltraCalendarInfo.ForceLatestTimeOfDay(last))
                If appt.Subject = subject Then starts.Add(appt.StartDateTime)
            Next
            starts.Sort()
            Return starts
        End Function

        <Fact>
        Public Sub ExampleForm_ShowsTheFamilysControls()
            Using form As Form = InfragisticsExample.ScheduleExample.BuildForm()
                form.Show()
                Application.DoEvents()
                Dim types As New List(Of Type)()
                For Each c As Control In form.Controls
                    types.Add(c.GetType())
                Next
                Assert.Contains(GetType(UltraCalendarCombo), types)
                Assert.Contains(GetType(UltraMonthViewMulti), types)
                Assert.Contains(GetType(UltraMonthViewSingle), types)
                Assert.Contains(GetType(UltraWeekView), types)
                Assert.Contains(GetType(UltraDayView), types)
            End Using
        End Sub

        <Fact>
        Public Sub UltraMonthViewSingle_AMultiDayAppointmentEndingOnTheRowsLastDay_ShowsItsEndThere()
            Dim info As New UltraCalendarInfo()
            info.ActiveDay = info.GetDay(Monday, True)
            Dim view As New UltraMonthViewSingle()
            view.CalendarInfo = info
            view.WeekendDisplayStyle = WeekendDisplayStyleEnum.Full
            view.Bounds = New Rectangle(0, 0, 700, 600)
            Using form As Form = ShowOnForm(view)
                ' The second row's last day; one appointment ends on it, one goes on into the next row.
                Dim rowEnd As DateTime = view.FirstVisibleDay.Date.AddDays(13)
                Dim ending As Appointment = info.Appointments.Add(rowEnd.AddDays(-2), rowEnd.AddDays(1), "Ending")
                ending.AllDayEvent = True
                Dim goingOn As Appointment = info.Appointments.Add(rowEnd.AddDays(-1), rowEnd.AddDays(3), "Going on")
                goingOn.AllDayEvent = True
                form.Refresh()
                Application.DoEvents()
                Dim main As Infragistics.Win.UIElement = CType(view, Infragistics.Win.IUltraControlElement).MainUIElement
                Dim endingElement As MonthViewSingle.MultiDayAppointmentUIElement = CType(main.GetDescendant(GetType(MonthViewSingle.MultiDayAppointmentUIElement), ending), MonthViewSingle.MultiDayAppointmentUIElement)
                Dim goingOnElement As MonthViewSingle.MultiDayAppointmentUIElement = CType(main.GetDescendant(GetType(MonthViewSingle.MultiDayAppointmentUIElement), goingOn), MonthViewSingle.MultiDayAppointmentUIElement)
                Assert.True(endingElement.HasStartDate)
                Assert.True(endingElement.HasEndDate)
                Assert.True(goingOnElement.HasStartDate)
                Assert.False(goingOnElement.HasEndDate)
            End Using
        End Sub

        <Fact>
        Public Sub UltraMonthViewMulti_AltCtrlPageUp_MovesToTheFirstVisibleDayKeepingTheSelection()
            Dim info As New UltraCalendarInfo()
            info.ActiveDay = info.GetDay(Monday, True)
            Dim view As New UltraMonthViewMulti()
            view.CalendarInfo = info
            view.Bounds = New Rectangle(0, 0, 400, 300)
            Using form As Form = ShowOnForm(view)
                Dim keyDown As MethodInfo = GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic)
                ClickDay(view, Monday)
                keyDown.Invoke(view, New Object() {New KeyEventArgs(Keys.Right Or Keys.Shift)})
                Assert.Equal(2, info.SelectedDateRanges.SelectedDaysCount)
                keyDown.Invoke(view, New Object() {New KeyEventArgs(Keys.PageUp Or Keys.Alt Or Keys.Control)})
                Application.DoEvents()
                Assert.True(info.ActiveDay.Date < Monday)
                Assert.True(info.SelectedDateRanges.Exists(Monday))
                Assert.True(info.SelectedDateRanges.Exists(Monday.AddDays(1)))
            End Using
        End Sub

        <Fact>
        Public Sub UltraMonthViewSingle_MoreOwnersThanFitSideBySide_ShowOneOwnerScrollBar()
            Dim info As New UltraCalendarInfo()
            info.ActiveDay = info.GetDay(Monday, True)
            For Each name As String In New String() {"Anna", "Ben", "Cleo", "Dan"}
                info.Owners.Add(name.ToLower(), name)
            Next
            Dim view As New UltraMonthViewSingle()
            view.CalendarInfo = info
            view.OwnerDisplayStyle = OwnerDisplayStyle.Separate
            view.MaximumOwnersInView = 2
            view.Bounds = New Rectangle(0, 0, 700, 500)
            Using form As Form = ShowOnForm(view)
                Dim main As Infragistics.Win.UIElement = CType(view, Infragistics.Win.IUltraControlElement).MainUIElement
                Dim ownerArea As Infragistics.Win.UIElement = main.GetDescendant(GetType(MonthViewSingle.OwnerAreaUIElement))
                Dim owners As Integer = 0
                Dim scrollBars As Integer = 0
                For Each child As Infragistics.Win.UIElement In ownerArea.ChildElements
                    If TypeOf child Is MonthViewSingle.OwnerUIElement Then owners += 1
                    If TypeOf child Is Infragistics.Win.UltraWinScrollBar.ScrollBarUIElement Then scrollBars += 1
                Next
                Assert.Equal(2, owners)
                Assert.Equal(1, scrollBars)
            End Using
        End Sub

        <Fact>
        Public Sub ExampleForm_ADayClickedInTheMultiMonthView_IsTheActiveAndSelectedDay()
            Using form As Form = InfragisticsExample.ScheduleExample.BuildForm()
                form.Show()
                Application.DoEvents()
                Dim view As UltraMonthViewMulti = Nothing
                For Each c As Control In form.Controls
                    If TypeOf c Is UltraMonthViewMulti Then view = CType(c, UltraMonthViewMulti)
                Next
                ' The day a week after the active one.
                Dim target As DateTime = view.CalendarInfo.ActiveDay.Date.AddDays(7)
                ClickDay(view, target)
                Assert.Equal(target, view.CalendarInfo.ActiveDay.Date)
                Assert.True(view.CalendarInfo.SelectedDateRanges.Exists(target))
                Assert.Equal(1, view.CalendarInfo.SelectedDateRanges.SelectedDaysCount)
            End Using
        End Sub

        <Fact>
        Public Sub ExampleForm_ASecondDayClickedInTheMultiMonthView_IsShownInTheDayView()
            Using form As Form = InfragisticsExample.ScheduleExample.BuildForm()
                form.Show()
                Application.DoEvents()
                Dim multi As UltraMonthViewMulti = Nothing
                Dim dayView As UltraDayView = Nothing
                For Each c As Control In form.Controls
                    If TypeOf c Is UltraMonthViewMulti Then multi = CType(c, UltraMonthViewMulti)
                    If TypeOf c Is UltraDayView Then dayView = CType(c, UltraDayView)
                Next
                Dim first As DateTime = multi.CalendarInfo.ActiveDay.Date.AddDays(3)
                ClickDay(multi, first)
                Application.DoEvents()
                ClickDay(multi, first.AddDays(12))
                Application.DoEvents()
                Dim header As DayView.DayHeaderUIElement = CType(dayView.UIElement.GetDescendant(GetType(DayView.DayHeaderUIElement)), DayView.DayHeaderUIElement)
                Assert.Equal(first.AddDays(12), header.Date)
            End Using
        End Sub

        <Fact>
        Public Sub ExampleForm_ADayPickedInTheCombosCalendar_IsItsValueAndClosesTheCalendar()
            Using form As Form = InfragisticsExample.ScheduleExample.BuildForm()
                form.Show()
                Application.DoEvents()
                Dim combo As UltraCalendarCombo = Nothing
                For Each c As Control In form.Controls
                    If TypeOf c Is UltraCalendarCombo Then combo = CType(c, UltraCalendarCombo)
                Next
                ' A press on the arrow drops the calendar down (the form active); a day of the month is clicked in it.
                ToolbarsTests.Focus(form)
                MiscControlsTests.SendMouse(combo, "OnMouseDown", 172, 11)
                Dim calendar As Control = form.OwnedForms(0).Controls(0)
                Dim element As Infragistics.Win.UIElement = CType(GetType(UltraCalendarCombo).GetProperty("CalendarDropDownUIElement", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(combo), Infragistics.Win.UIElement)
                Dim target As DateTime = DateTime.Today.AddDays(If(DateTime.Today.Day > 15, -7, 7))
                Dim at As Point = Point.Empty
                For y As Integer = 0 To calendar.Height - 1 Step 3
                    For x As Integer = 0 To calendar.Width - 1 Step 3
                        Dim hit As Infragistics.Win.UIElement = element.ElementFromPoint(New Point(x, y))
                        Dim d As MonthViewMulti.DayUIElement = If(hit Is Nothing, Nothing, CType(hit.GetAncestor(GetType(MonthViewMulti.DayUIElement)), MonthViewMulti.DayUIElement))
                        If d IsNot Nothing AndAlso d.Date = target AndAlso at.IsEmpty Then at = New Point(x + 2, y + 2)
                    Next
                Next
                MiscControlsTests.SendMouse(calendar, "OnMouseDown", at.X, at.Y)
                MiscControlsTests.SendMouse(calendar, "OnMouseUp", at.X, at.Y)
                Assert.Equal(target, CDate(combo.Value))
                Assert.Equal(CalendarCombo.CalendarComboState.None, combo.CurrentState And CalendarCombo.CalendarComboState.DroppedDown)
            End Using
        End Sub

        <Fact>
        Public Sub ExampleForm_ADateTypedInTheComboAndTab_IsItsValueAndTheActiveDay()
            Using form As Form = InfragisticsExample.ScheduleExample.BuildForm()
                form.Show()
                Application.DoEvents()
                Dim combo As UltraCalendarCombo = Nothing
                For Each c As Control In form.Controls
                    If TypeOf c Is UltraCalendarCombo Then combo = CType(c, UltraCalendarCombo)
                Next
                ' A click in the combo's text edits it; a date typed there and Tab move the focus on.
                ToolbarsTests.Focus(form)
                MiscControlsTests.SendMouse(combo, "OnMouseDown", 50, 11)
                MiscControlsTests.SendMouse(combo, "OnMouseUp", 50, 11)
                Dim box As TextBox = combo.Controls.OfType(Of TextBox)().Single()
                Dim target As DateTime = DateTime.Today.AddDays(9)
                box.Text = target.ToShortDateString()
                GridTests.SendKey(box, Keys.Tab)
                Assert.False(box.Focused)
                Assert.Equal(target, CDate(combo.Value))
                Assert.Equal(target, combo.CalendarInfo.ActiveDay.Date)
            End Using
        End Sub

        ''' <summary>A click on the day's point in the multi-month view.</summary>
        Private Shared Sub ClickDay(ByVal view As UltraMonthViewMulti, ByVal target As DateTime)
            Dim at As Point = Point.Empty
            For y As Integer = 0 To view.Height - 1 Step 3
                For x As Integer = 0 To view.Width - 1 Step 3
                    Dim d As Day = view.GetDayFromPoint(x, y)
                    If d IsNot Nothing AndAlso d.Date = target AndAlso at.IsEmpty Then at = New Point(x + 2, y + 2)
                Next
            Next
            MiscControlsTests.SendMouse(view, "OnMouseDown", at.X, at.Y)
            MiscControlsTests.SendMouse(view, "OnMouseUp", at.X, at.Y)
        End Sub

        <Fact>
        Public Sub ExampleForm_TheDayClickedAndAnAppointmentAdded_ShowInTheDayWeekAndMonthViews()
            Using form As Form = InfragisticsExample.ScheduleExample.BuildForm()
                form.Show()
                Application.DoEvents()
                Dim views As New Dictionary(Of Type, Control)()
                For Each c As Control In form.Controls
                    views(c.GetType()) = c
                Next
                Dim multi As UltraMonthViewMulti = CType(views(GetType(UltraMonthViewMulti)), UltraMonthViewMulti)
                ' Tomorrow and a week on: a month view day whose week has a note element drops it while it is laid out.
                ' A weekend day moves back to the Friday: the month view's compressed weekend cells have no room for it.
                For Each days As Integer In New Integer() {1, 8}
                    Dim target As DateTime = DateTime.Today.AddDays(days)
                    If target.DayOfWeek = System.DayOfWeek.Saturday Then target = target.AddDays(-1)
                    If target.DayOfWeek = System.DayOfWeek.Sunday Then target = target.AddDays(-2)
                    ClickDay(multi, target)
                    Application.DoEvents()
                    Dim appt As Appointment = multi.CalendarInfo.Appointments.Add(target.AddHours(1), target.AddHours(2), "Added")
                    form.Refresh()
                    Application.DoEvents()

                    Dim dayView As UltraDayView = CType(views(GetType(UltraDayView)), UltraDayView)
                    Dim header As DayView.DayHeaderUIElement = CType(dayView.UIElement.GetDescendant(GetType(DayView.DayHeaderUIElement)), DayView.DayHeaderUIElement)
                    Assert.Equal(target, header.Date)
                    For Each view As Type In New Type() {GetType(UltraDayView), GetType(UltraWeekView), GetType(UltraMonthViewSingle)}
                        Dim element As Infragistics.Win.UIElement = CType(views(view), Infragistics.Win.IUltraControlElement).MainUIElement
                        Assert.NotNull(element.GetDescendant(GetType(Infragistics.Win.UIElement), appt))
                    Next
                Next
            End Using
        End Sub

        <Fact>
        Public Sub ExampleForm_TheDayViewsDownArrowAndTheWheel_MoveTheThumbAndShowTheTeamMeeting()
            Using form As Form = InfragisticsExample.ScheduleExample.BuildForm()
                form.Show()
                Application.DoEvents()
                Dim dayView As UltraDayView = Nothing
                For Each c As Control In form.Controls
                    If TypeOf c Is UltraDayView Then dayView = CType(c, UltraDayView)
                Next
                Dim bar As Infragistics.Win.UIElement = dayView.UIElement.GetDescendant(GetType(Infragistics.Win.UltraWinScrollBar.ScrollBarUIElement))
                Dim thumbTop As Integer = bar.GetDescendant(GetType(Infragistics.Win.UltraWinScrollBar.ScrollThumbUIElement)).Rect.Top
                For i As Integer = 1 To 2
                    MiscControlsTests.SendMouse(dayView, "OnMouseDown", bar.Rect.Left + bar.Rect.Width \ 2, bar.Rect.Bottom - 3)
                    MiscControlsTests.SendMouse(dayView, "OnMouseUp", bar.Rect.Left + bar.Rect.Width \ 2, bar.Rect.Bottom - 3)
                Next
                Application.DoEvents()
                Assert.True(bar.GetDescendant(GetType(Infragistics.Win.UltraWinScrollBar.ScrollThumbUIElement)).Rect.Top > thumbTop)
                ' Eight notches of the wheel down bring 09:00 into view.
                Dim wheel As MethodInfo = GetType(Control).GetMethod("OnMouseWheel", BindingFlags.Instance Or BindingFlags.NonPublic)
                For i As Integer = 1 To 8
                    wheel.Invoke(dayView, New Object() {New MouseEventArgs(MouseButtons.None, 0, 300, 150, -120)})
                Next
                Application.DoEvents()
                Dim meeting As Appointment = dayView.CalendarInfo.Appointments(0)
                Dim shown As Infragistics.Win.UIElement = dayView.UIElement.GetDescendant(GetType(DayView.AppointmentUIElement), meeting)
                Assert.NotNull(shown)
                Assert.True(dayView.ClientRectangle.Contains(shown.Rect), shown.Rect.ToString())
            End Using
        End Sub

        <Fact>
        Public Sub ExampleForm_ThreeDaysSelectedByCode_ShowInTheDayView()
            Using form As Form = InfragisticsExample.ScheduleExample.BuildForm()
                form.Show()
                Application.DoEvents()
                Dim dayView As UltraDayView = Nothing
                For Each c As Control In form.Controls
                    If TypeOf c Is UltraDayView Then dayView = CType(c, UltraDayView)
                Next
                Dim first As DateTime = DateTime.Today.AddDays(1)
                dayView.CalendarInfo.SelectedDateRanges.Add(first, first.AddDays(2))
                Application.DoEvents()
                Dim dates As New List(Of DateTime)()
                HeaderDates(dayView.UIElement, dates)
                Assert.Equal(New DateTime() {first, first.AddDays(1), first.AddDays(2)}, dates)
            End Using
        End Sub

        ''' <summary>The dates of the day headers under the element, in layout order.</summary>
        Private Shared Sub HeaderDates(ByVal element As Infragistics.Win.UIElement, ByVal dates As List(Of DateTime))
            If TypeOf element Is DayView.DayHeaderUIElement Then dates.Add(CType(element, DayView.DayHeaderUIElement).Date)
            For Each child As Infragistics.Win.UIElement In element.ChildElements
                HeaderDates(child, dates)
            Next
        End Sub

        <Fact>
        Public Sub ExampleForm_ClicksAndArrowsInTheMonthAndWeekViews_SelectDaysAndAppointments()
            Using form As Form = InfragisticsExample.ScheduleExample.BuildForm()
                Dim views As New Dictionary(Of Type, Control)()
                For Each c As Control In form.Controls
                    views(c.GetType()) = c
                Next
                Dim month As UltraMonthViewSingle = CType(views(GetType(UltraMonthViewSingle)), UltraMonthViewSingle)
                Dim week As UltraWeekView = CType(views(GetType(UltraWeekView)), UltraWeekView)
                Dim dayView As UltraDayView = CType(views(GetType(UltraDayView)), UltraDayView)
                Dim info As UltraCalendarInfo = month.CalendarInfo
                ' A click on the trip selects it. Before the form shows, it is moved to weekdays of a week shown that holds
                ' none of the other appointments (the first, or the fourth when today is in the first), so its cells have
                ' room for it.
                Dim trip As Appointment = info.Appointments(2)
                Dim tripStart As DateTime = month.FirstVisibleDay.Date.AddDays(1)
                If tripStart.AddDays(6) > DateTime.Today Then tripStart = tripStart.AddDays(21)
                trip.StartDateTime = tripStart
                trip.EndDateTime = tripStart.AddDays(2)
                form.Show()
                Application.DoEvents()
                ClickItem(month, Function(item) item Is trip)
                Assert.True(trip.Selected)

                ' A click on a day selects it and makes it active; Right moves on a day, Shift+Right extends.
                Dim target As DateTime = month.FirstVisibleDay.Date.AddDays(8)
                ClickItem(month, Function(item) TypeOf item Is Day AndAlso CType(item, Day).Date = target)
                Assert.Equal(target, info.ActiveDay.Date)
                Assert.Equal(1, info.SelectedDateRanges.SelectedDaysCount)
                For Each key As Keys In New Keys() {Keys.Right, Keys.Right Or Keys.Shift}
                    GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(month, New Object() {New KeyEventArgs(key)})
                Next
                Assert.Equal(target.AddDays(2), info.ActiveDay.Date)
                Assert.Equal(2, info.SelectedDateRanges.SelectedDaysCount)
                Assert.True(info.SelectedDateRanges.Exists(target.AddDays(1)))

                ' A day clicked in the week view shows in the day view.
                target = week.FirstVisibleDay.Date.AddDays(2)
                ClickItem(week, Function(item) TypeOf item Is Day AndAlso CType(item, Day).Date = target)
                Application.DoEvents()
                Assert.Equal(target, info.ActiveDay.Date)
                Dim dates As New List(Of DateTime)()
                HeaderDates(dayView.UIElement, dates)
                Assert.Equal(New DateTime() {target}, dates)
            End Using
        End Sub

        ''' <summary>A click on the first point of the view whose nearest selectable element's item matches.</summary>
        Private Shared Sub ClickItem(ByVal view As Control, ByVal matches As Func(Of Infragistics.Shared.ISelectableItem, Boolean))
            Dim main As Infragistics.Win.UIElement = CType(view, Infragistics.Win.IUltraControlElement).MainUIElement
            For y As Integer = 0 To view.Height - 1 Step 3
                For x As Integer = 0 To view.Width - 1 Step 3
                    Dim element As Infragistics.Win.UIElement = main.ElementFromPoint(New Point(x, y))
                    While element IsNot Nothing AndAlso element.SelectableItem Is Nothing
                        element = element.Parent
                    End While
                    If element IsNot Nothing AndAlso matches(element.SelectableItem) Then
                        MiscControlsTests.SendMouse(view, "OnMouseDown", x, y)
                        MiscControlsTests.SendMouse(view, "OnMouseUp", x, y)
                        Return
                    End If
                Next
            Next
            Assert.Fail("No point of the view shows the item.")
        End Sub

        <Fact>
        Public Sub ExampleForm_TheMultiMonthView_RepaintsTheSelectionAndShowsTheActiveDaysMonth()
            Using form As Form = InfragisticsExample.ScheduleExample.BuildForm()
                form.Show()
                Application.DoEvents()
                Dim multi As UltraMonthViewMulti = Nothing
                For Each c As Control In form.Controls
                    If TypeOf c Is UltraMonthViewMulti Then multi = CType(c, UltraMonthViewMulti)
                Next
                Dim invalidated As Integer = 0
                AddHandler multi.Invalidated, Sub(sender, e) invalidated += 1
                Dim first As DateTime = DateTime.Today.AddDays(1)
                multi.CalendarInfo.SelectedDateRanges.Add(first, first.AddDays(2))
                Assert.True(invalidated > 0)

                ' The middle of the month two months on, which the months shown don't hold as a trailing day.
                Dim later As DateTime = New DateTime(DateTime.Today.Year, DateTime.Today.Month, 15).AddMonths(2)
                multi.CalendarInfo.ActiveDay = multi.CalendarInfo.GetDay(later, True)
                Application.DoEvents()
                Dim shown As New List(Of Integer)()
                For i As Integer = 0 To multi.VisibleMonths.Count - 1
                    shown.Add(multi.VisibleMonths(i).Month.MonthNumber)
                Next
                Assert.Contains(later.Month, shown)
            End Using
        End Sub

        <Fact>
        Public Sub ExampleForm_TheWeekViewsDayHeaders_ShowTheirDates()
            Using form As Form = InfragisticsExample.ScheduleExample.BuildForm()
                form.Show()
                Application.DoEvents()
                Dim week As UltraWeekView = Nothing
                For Each c As Control In form.Controls
                    If TypeOf c Is UltraWeekView Then week = CType(c, UltraWeekView)
                Next
                Dim header As Infragistics.Win.UIElement = week.UIElement.GetDescendant(GetType(WeekView.DayNumberUIElement))
                Dim d As DateTime = CType(header.GetAncestor(GetType(WeekView.DayUIElement)), WeekView.DayUIElement).Date
                Dim text As String = CType(header.GetDescendant(GetType(Infragistics.Win.TextUIElement)), Infragistics.Win.TextUIElement).Text
                Assert.Contains(d.ToString("ddd"), text)
                Assert.Contains(d.Day.ToString(), text)
            End Using
        End Sub

        <Fact>
        Public Sub ExampleForm_ShiftRightTwiceInTheMultiMonthView_SelectsThreeDays()
            Using form As Form = InfragisticsExample.ScheduleExample.BuildForm()
                form.Show()
                Application.DoEvents()
                Dim multi As UltraMonthViewMulti = Nothing
                For Each c As Control In form.Controls
                    If TypeOf c Is UltraMonthViewMulti Then multi = CType(c, UltraMonthViewMulti)
                Next
                Dim target As DateTime = multi.CalendarInfo.ActiveDay.Date.AddDays(7)
                ClickDay(multi, target)
                For i As Integer = 1 To 2
                    GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(multi, New Object() {New KeyEventArgs(Keys.Right Or Keys.Shift)})
                Next
                Assert.Equal(target.AddDays(2), multi.CalendarInfo.ActiveDay.Date)
                Assert.Equal(3, multi.CalendarInfo.SelectedDateRanges.SelectedDaysCount)
                Assert.True(multi.CalendarInfo.SelectedDateRanges.Exists(target))
            End Using
        End Sub

        <Fact>
        Public Sub CalendarInfo_Defaults_OfferEveryDayFromToday()
            Dim info As New UltraCalendarInfo()
            Assert.True(info.MinDate < DateTime.Today AndAlso DateTime.Today < info.MaxDate)
            Assert.Equal(DateTime.Today, info.ActiveDay.Date)
            Assert.Equal(TimeSpan.FromDays(1), info.LogicalDayDuration)
            Assert.Equal(TimeSpan.Zero, info.LogicalDayOffset)
            For i As Integer = 0 To 6
                Assert.True(info.DaysOfWeek(CType(i, DayOfWeekEnum)).Visible)
            Next
        End Sub

        <Fact>
        Public Sub Appointments_AreFoundByTheirDateRangeAndOwner()
            Dim info As New UltraCalendarInfo()
            Dim anna As Owner = info.Owners.Add("anna", "Anna")
            Dim meeting As Appointment = info.Appointments.Add(Monday.AddHours(9), Monday.AddHours(10), "Meeting")
            meeting.Owner = anna
            info.Appointments.Add(Monday.AddDays(1).AddHours(12), Monday.AddDays(1).AddHours(13), "Lunch")

            Assert.Equal(2, info.Appointments.Count)
            Assert.Equal(1, info.GetAppointmentsInRange(Monday, Monday.AddHours(23)).Count)
            Assert.Equal(2, info.GetAppointmentsInRange(Monday, Monday.AddDays(2)).Count)
            Assert.Equal(0, info.GetAppointmentsInRange(Monday.AddDays(3), Monday.AddDays(4)).Count)
            Dim annas As AppointmentsSubsetCollection = info.GetAppointmentsInRange(Monday, Monday.AddDays(2), anna)
            Assert.Equal(1, annas.Count)
            Assert.Same(meeting, annas(0))
            Assert.Equal(TimeSpan.FromHours(1), meeting.Duration)
        End Sub

        <Fact>
        Public Sub Appointment_MovedStart_KeepsItsEndUnlessPassed()
            Dim info As New UltraCalendarInfo()
            Dim appt As Appointment = info.Appointments.Add(Monday.AddHours(9), Monday.AddHours(10), "Call")
            appt.StartDateTime = Monday.AddHours(9.5)
            Assert.Equal(Monday.AddHours(10), appt.EndDateTime)
            ' A start past the end takes the end along, keeping the length.
            appt.StartDateTime = Monday.AddHours(11)
            Assert.Equal(Monday.AddHours(11.5), appt.EndDateTime)
            Assert.Throws(Of ArgumentOutOfRangeException)(Sub() appt.EndDateTime = Monday.AddHours(8))
        End Sub

        <Fact>
        Public Sub Recurrence_Daily_EndsAfterItsNumberOfOccurrences()
            Dim info As New UltraCalendarInfo()
            Dim appt As Appointment = info.Appointments.Add(Monday.AddHours(8), Monday.AddHours(8.5), "Stand-up")
            Dim recurrence As New AppointmentRecurrence()
            recurrence.PatternFrequency = RecurrencePatternFrequency.Daily
            recurrence.RangeLimit = RecurrenceRangeLimit.LimitByNumberOfOccurrences
            recurrence.RangeMaxOccurrences = 5
            appt.Recurrence = recurrence

            ' The series takes its start and length from the appointment.
            Assert.Equal(Monday, recurrence.RangeStartDate)
            Assert.Equal(TimeSpan.FromMinutes(30), recurrence.OccurrenceDuration)

            Dim starts As List(Of DateTime) = Occurrences(info, Monday, Monday.AddDays(13), "Stand-up")
            Assert.Equal(5, starts.Count)
            For i As Integer = 0 To 4
                Assert.Equal(Monday.AddDays(i).AddHours(8), starts(i))
            Next
            Assert.Equal(Monday.AddDays(4), recurrence.RangeEndDate.Date)
        End Sub

        <Fact>
        Public Sub Recurrence_Weekly_OnTheChosenDays()
            Dim info As New UltraCalendarInfo()
            Dim appt As Appointment = info.Appointments.Add(Monday.AddHours(17), Monday.AddHours(18), "Gym")
            Dim recurrence As New AppointmentRecurrence()
            recurrence.PatternFrequency = RecurrencePatternFrequency.Weekly
            recurrence.PatternDaysOfWeek = RecurrencePatternDaysOfWeek.Monday Or RecurrencePatternDaysOfWeek.Wednesday Or RecurrencePatternDaysOfWeek.Friday
            appt.Recurrence = recurrence

            Dim starts As List(Of DateTime) = Occurrences(info, Monday, Monday.AddDays(13), "Gym")
            Assert.Equal(6, starts.Count)
            Dim expected As Integer() = {0, 2, 4, 7, 9, 11}
            For i As Integer = 0 To 5
                Assert.Equal(Monday.AddDays(expected(i)).AddHours(17), starts(i))
            Next
            ' Without a range limit the series runs on.
            Assert.Equal(6, Occurrences(info, Monday.AddDays(70), Monday.AddDays(83), "Gym").Count)
        End Sub

        <Fact>
        Public Sub Recurrence_Monthly_OnItsDayOfTheMonth_UntilTheEndDate()
            Dim info As New UltraCalendarInfo()
            Dim first As New DateTime(2024, 1, 15, 10, 0, 0)
            Dim appt As Appointment = info.Appointments.Add(first, first.AddHours(1), "Rent")
            Dim recurrence As New AppointmentRecurrence()
            recurrence.PatternFrequency = RecurrencePatternFrequency.Monthly
            recurrence.PatternDayOfMonth = 15
            recurrence.RangeLimit = RecurrenceRangeLimit.LimitByDate
            recurrence.RangeEndDate = New DateTime(2024, 6, 30)
            appt.Recurrence = recurrence

            Dim starts As List(Of DateTime) = Occurrences(info, New DateTime(2024, 1, 1), New DateTime(2024, 12, 31), "Rent")
            Assert.Equal(6, starts.Count)
            For i As Integer = 0 To 5
                Assert.Equal(first.AddMonths(i), starts(i))
            Next
        End Sub

        <Fact>
        Public Sub Recurrence_Yearly_OnItsDate()
            Dim info As New UltraCalendarInfo()
            Dim birthday As New DateTime(2020, 7, 9)
            Dim appt As Appointment = info.Appointments.Add(birthday, birthday.AddDays(1), "Birthday")
            appt.AllDayEvent = True
            Dim recurrence As New AppointmentRecurrence()
            recurrence.PatternFrequency = RecurrencePatternFrequency.Yearly
            recurrence.PatternMonthOfYear = 7
            recurrence.PatternDayOfMonth = 9
            appt.Recurrence = recurrence

            Dim starts As List(Of DateTime) = Occurrences(info, New DateTime(2020, 1, 1), New DateTime(2024, 12, 31), "Birthday")
            Assert.Equal(5, starts.Count)
            Assert.Equal(New DateTime(2024, 7, 9), starts(4).Date)
            Assert.Empty(Occurrences(info, New DateTime(2023, 1, 1), New DateTime(2023, 7, 8), "Birthday"))
        End Sub

        <Fact>
        Public Sub RecurrenceEditTypeDialog_OpensForAnOccurrence()
            Dim info As New UltraCalendarInfo()
            Dim appt As Appointment = info.Appointments.Add(Monday.AddHours(8), Monday.AddHours(9), "Daily")
            Dim recurrence As New AppointmentRecurrence()
            recurrence.PatternFrequency = RecurrencePatternFrequency.Daily
            appt.Recurrence = recurrence
            Dim occurrence As Appointment = Nothing
            For Each a As Appointment In info.GetAppointmentsInRange(Monday.AddDays(2), Monday.AddDays(2).AddHours(23))
                occurrence = a
            Next
            Assert.NotNull(occurrence)
            Assert.True(occurrence.IsOccurrence)
            Assert.Same(appt, occurrence.RecurringAppointmentRoot)
            Using dialog As New RecurrenceEditTypeDialog(occurrence, RecurrenceEditTypeDialogType.Open)
                ' Until the user answers, the dialog counts as cancelled.
                Assert.Equal(RecurrenceEditTypeDialogResult.None, dialog.Result)
            End Using
        End Sub

        <Fact>
        Public Sub HolidaysAndNotes_BelongToTheirDays()
            Dim info As New UltraCalendarInfo()
            info.Holidays.Add(Monday.AddDays(2), "Founders' day")
            info.Notes.Add(Monday, "Bring the slides")

            Assert.Equal(1, info.GetHolidaysInRange(Monday, Monday.AddDays(6)).Count)
            Assert.Equal(0, info.GetHolidaysInRange(Monday.AddDays(3), Monday.AddDays(6)).Count)
            Assert.Equal("Founders' day", info.GetDay(Monday.AddDays(2), True).Holidays(0).Name)
            Assert.Equal(1, info.GetNotesInRange(Monday, UltraCalendarInfo.ForceLatestTimeOfDay(Monday)).Count)
            Assert.Equal("Bring the slides", info.GetDay(Monday, True).Notes(0).Description)
        End Sub

        <Fact>
        Public Sub DisabledDaysOfTheWeek_AreSkippedByTheActiveDay()
            Dim info As New UltraCalendarInfo()
            info.DaysOfWeek(DayOfWeekEnum.Saturday).Enabled = False
            info.DaysOfWeek(DayOfWeekEnum.Sunday).Enabled = False
            Dim saturday As DateTime = Monday.AddDays(5)
            ' A disabled day cannot become active: the closest enabled day does.
            info.ActiveDay = info.GetDay(saturday, True)
            Assert.True(info.ActiveDay.Date.DayOfWeek <> System.DayOfWeek.Saturday AndAlso info.ActiveDay.Date.DayOfWeek <> System.DayOfWeek.Sunday)
            Assert.True(Math.Abs((info.ActiveDay.Date - saturday).TotalDays) <= 2)
        End Sub

        <Fact>
        Public Sub SelectedDateRanges_HoldTheSelectedDays()
            Dim info As New UltraCalendarInfo()
            info.SelectedDateRanges.Add(Monday, Monday.AddDays(2))
            Assert.Equal(3, info.SelectedDateRanges.SelectedDaysCount)
            Assert.True(info.GetDay(Monday.AddDays(1), True).Selected)
            Assert.False(info.GetDay(Monday.AddDays(3), True).Selected)
            info.SelectedDateRanges.Clear()
            Assert.Equal(0, info.SelectedDateRanges.SelectedDaysCount)
        End Sub

        <Fact>
        Public Sub UltraCalendarCombo_ValueFollowsTheActiveDay()
            Dim info As New UltraCalendarInfo()
            Dim combo As New UltraCalendarCombo()
            combo.CalendarInfo = info
            combo.Bounds = New Rectangle(10, 10, 180, 22)
            Using form As Form = ShowOnForm(combo)
                combo.Value = Monday
                Application.DoEvents()
                Assert.Equal(Monday, CDate(combo.Value).Date)
                Assert.Equal(Monday, info.ActiveDay.Date)
                ' A press on the drop down button at the right drops the month calendar down.
                Dim dropDowns As Integer = 0
                AddHandler combo.AfterDropDown, Sub(sender, args) dropDowns += 1
                MiscControlsTests.SendMouse(combo, "OnMouseDown", 172, 11)
                Assert.Equal(1, dropDowns)
            End Using
        End Sub

        <Fact>
        Public Sub UltraMonthViewMulti_ShowsItsMonthsFromTheFirstOne()
            Dim info As New UltraCalendarInfo()
            info.ActiveDay = info.GetDay(Monday, True)
            Dim view As New UltraMonthViewMulti()
            view.CalendarInfo = info
            view.Bounds = New Rectangle(0, 0, 420, 200)
            Using form As Form = ShowOnForm(view)
                Dim firstDay As Day = view.GetDayFromPoint(1, 1)
                Assert.True(view.VisibleMonths.Count >= 1)
                Dim month As Month = view.VisibleMonths(0).Month
                Assert.Equal(3, month.MonthNumber)
                Assert.Equal(2024, month.Year.YearNumber)
            End Using
        End Sub

        <Fact>
        Public Sub UltraMonthViewSingle_ShowsTheActiveDaysMonth()
            Dim info As New UltraCalendarInfo()
            info.ActiveDay = info.GetDay(Monday, True)
            info.Appointments.Add(Monday.AddHours(9), Monday.AddHours(10), "Meeting")
            Dim view As New UltraMonthViewSingle()
            view.CalendarInfo = info
            view.Bounds = New Rectangle(0, 0, 500, 400)
            Using form As Form = ShowOnForm(view)
                Dim first As Day = view.FirstVisibleDay
                Assert.NotNull(first)
                ' The month's first week is the first shown: 1 March 2024 is a Friday.
                Assert.True(first.Date <= New DateTime(2024, 3, 1) AndAlso (New DateTime(2024, 3, 1) - first.Date).TotalDays < 7, first.Date.ToString("d"))
                Dim center As Point = view.ClientRectangle.Location + New Size(view.ClientSize.Width \ 2, view.ClientSize.Height \ 2)
                Dim dayAtCenter As Day = view.GetDayFromPoint(center.X, center.Y)
                Assert.NotNull(dayAtCenter)
                Assert.Equal(3, dayAtCenter.Date.Month)
            End Using
        End Sub

        <Fact>
        Public Sub UltraWeekView_ShowsTheActiveDaysWeek()
            Dim info As New UltraCalendarInfo()
            info.ActiveDay = info.GetDay(Monday.AddDays(2), True)
            Dim view As New UltraWeekView()
            view.CalendarInfo = info
            view.Bounds = New Rectangle(0, 0, 500, 400)
            Using form As Form = ShowOnForm(view)
                Dim first As Day = view.FirstVisibleDay
                Assert.NotNull(first)
                Assert.True(first.Date <= Monday.AddDays(2) AndAlso (Monday.AddDays(2) - first.Date).TotalDays < 7)
            End Using
        End Sub

        <Fact>
        Public Sub UltraDayView_HasASlotPerIntervalOfTheDay()
            Dim info As New UltraCalendarInfo()
            info.ActiveDay = info.GetDay(Monday, True)
            info.Appointments.Add(Monday.AddHours(9), Monday.AddHours(10), "Meeting")
            Dim view As New UltraDayView()
            view.CalendarInfo = info
            view.Bounds = New Rectangle(0, 0, 500, 400)
            Using form As Form = ShowOnForm(view)
                view.TimeSlotInterval = TimeSlotInterval.Minutes30
                Application.DoEvents()
                Assert.Equal(48, view.TimeSlots.Count)
                Assert.Equal(New TimeSpan(9, 30, 0), view.TimeSlots(19).StartTime.TimeOfDay)
                view.TimeSlotInterval = TimeSlotInterval.SixtyMinutes
                Application.DoEvents()
                Assert.Equal(24, view.TimeSlots.Count)
            End Using
        End Sub

        <Fact>
        Public Sub SelectedDateRanges_RemovedSpanOverTwoRanges_TrimsBothRanges()
            Dim info As New UltraCalendarInfo()
            info.SelectedDateRanges.Add(Monday, Monday.AddDays(1))
            info.SelectedDateRanges.Add(Monday.AddDays(3), Monday.AddDays(5))
            ' From Tuesday to Friday: Monday and Saturday stay selected.
            info.SelectedDateRanges.Remove(Monday.AddDays(1), Monday.AddDays(4))
            Assert.Equal(2, info.SelectedDateRanges.SelectedDaysCount)
            Assert.True(info.GetDay(Monday, True).Selected)
            Assert.False(info.GetDay(Monday.AddDays(3), True).Selected)
            Assert.False(info.GetDay(Monday.AddDays(4), True).Selected)
            Assert.True(info.GetDay(Monday.AddDays(5), True).Selected)
        End Sub

        <Fact>
        Public Sub CalendarInfo_SavedOverALongerFile_HoldsOnlyWhatWasSaved()
            Dim path As String = IO.Path.GetTempFileName()
            Try
                Dim busy As New UltraCalendarInfo()
                For i As Integer = 0 To 19
                    busy.Appointments.Add(Monday.AddDays(i).AddHours(9), Monday.AddDays(i).AddHours(10), "Meeting " & i)
                Next
                busy.Save(path, CalendarInfoCategories.Appointments)
                Dim quiet As New UltraCalendarInfo()
                quiet.Appointments.Add(Monday.AddHours(9), Monday.AddHours(10), "Call")
                quiet.Save(path, CalendarInfoCategories.Appointments)

                Dim saved As New IO.MemoryStream()
                quiet.Save(saved, CalendarInfoCategories.Appointments)
                Assert.Equal(saved.Length, New IO.FileInfo(path).Length)
                Dim loaded As New UltraCalendarInfo()
                loaded.Load(path, CalendarInfoCategories.Appointments)
                Assert.Equal(1, loaded.Appointments.Count)
                Assert.Equal("Call", loaded.Appointments(0).Subject)
            Finally
                IO.File.Delete(path)
            End Try
        End Sub

        <Fact>
        Public Sub Recurrence_MonthlyOnTheFourthSaturday_FallsOnTheLastDayOfA28DayFebruary()
            Dim info As New UltraCalendarInfo()
            ' 24 January 2015 is the fourth Saturday of its month; in February 2015 it is the 28th.
            Dim first As New DateTime(2015, 1, 24, 10, 0, 0)
            Dim appt As Appointment = info.Appointments.Add(first, first.AddHours(1), "Club")
            Dim recurrence As New AppointmentRecurrence()
            recurrence.PatternFrequency = RecurrencePatternFrequency.Monthly
            recurrence.PatternType = RecurrencePatternType.Calculated
            recurrence.PatternDaysOfWeek = RecurrencePatternDaysOfWeek.Saturday
            recurrence.PatternOccurrenceOfDayInMonth = RecurrencePatternOccurrenceOfDayInMonth.Fourth
            appt.Recurrence = recurrence

            Dim starts As List(Of DateTime) = Occurrences(info, New DateTime(2015, 2, 1), New DateTime(2015, 2, 28), "Club")
            Assert.Equal(New DateTime() {New DateTime(2015, 2, 28, 10, 0, 0)}, starts.ToArray())
        End Sub

        <Fact>
        Public Sub VisibleDay_AppointmentsUpToMidnight_AreTheLateOnesOnly()
            Dim info As New UltraCalendarInfo()
            info.ActiveDay = info.GetDay(Monday, True)
            info.Appointments.Add(Monday.AddHours(9), Monday.AddHours(10), "Meeting")
            info.Appointments.Add(Monday.AddHours(23.25), Monday.AddHours(23.75), "Late call")
            Dim view As New UltraDayView()
            view.CalendarInfo = info
            view.Bounds = New Rectangle(0, 0, 500, 400)
            Using form As Form = ShowOnForm(view)
                Dim day As VisibleDay = view.VisibleDays(0)
                Assert.Equal(Monday, day.Date.Date)
                ' The last hour of the day ends at midnight of the next one.
                Dim late As AppointmentsSubsetCollection = day.GetAppointments(Monday.AddHours(23), Monday.AddDays(1))
                Assert.Equal(1, late.Count)
                Assert.Equal("Late call", late(0).Subject)
            End Using
        End Sub

        <Fact>
        Public Sub Holiday_HiddenThenSavedAndLoaded_StaysHidden()
            Dim info As New UltraCalendarInfo()
            info.Holidays.Add(Monday, "Founders' day").Visible = False
            Dim saved As New IO.MemoryStream()
            info.Save(saved, CalendarInfoCategories.Holidays)
            saved.Position = 0
            Dim loaded As New UltraCalendarInfo()
            loaded.Load(saved, CalendarInfoCategories.Holidays)
            Assert.Equal("Founders' day", loaded.Holidays(0).Name)
            Assert.False(loaded.Holidays(0).Visible)
        End Sub

        <Fact>
        Public Sub Holiday_MadeFromItsStartDateAsTheDesignerDoes_HasTheDefaultsItDoesNotWrite()
            Dim holiday As New Holiday(Monday)
            Assert.True(holiday.Visible)
            Assert.Equal(1, holiday.NumberOfDays)
            Assert.Equal("New Holiday", holiday.Name)
        End Sub

        <Fact>
        Public Sub Holiday_WhenLengthenedOrMovedByDay_ShowsInItsNewDays()
            Dim info As New UltraCalendarInfo()
            Dim holiday As Holiday = info.Holidays.Add(Monday, "Founders' day")
            Dim wednesday As HolidaysSubsetCollection = info.GetHolidaysInRange(Monday.AddDays(2), Monday.AddDays(2))
            Assert.Equal(0, wednesday.Count)

            holiday.NumberOfDays = 3
            Assert.Equal(1, wednesday.Count)

            holiday.NumberOfDays = 1
            Assert.Equal(0, wednesday.Count)
            holiday.Day = info.GetDay(Monday.AddDays(2), True)
            Assert.Equal(1, wednesday.Count)
        End Sub

        <Fact>
        Public Sub HolidaysInRange_RemoveAt_TakesTheHolidayNowAtTheIndexAndKeepsOneWhoseRemovalIsCancelled()
            Dim info As New UltraCalendarInfo()
            info.Holidays.Add(Monday, "A")
            info.Holidays.Add(Monday.AddDays(2), "B")
            Dim week As HolidaysSubsetCollection = info.GetHolidaysInRange(Monday, Monday.AddDays(6))
            Assert.Equal(2, week.Count)
            ' A holiday added since the subset was read moves B to index 2.
            info.Holidays.Add(Monday.AddDays(1), "C")
            week.RemoveAt(1)
            Assert.Equal(New String() {"A", "B"}, info.Holidays.Cast(Of Holiday)().Select(Function(h) h.Name).ToArray())

            AddHandler info.BeforeHolidayRemoved, Sub(s, e) e.Cancel = True
            week.RemoveAt(0)
            Assert.Equal(2, info.Holidays.Count)
            Assert.Equal(2, week.Count)
        End Sub

        <Fact>
        Public Sub CalendarComboEditor_InAGridCellRightOfTheFirst_DropsTheCalendarDownUnderTheCell()
            Dim combo As New UltraCalendarCombo()
            Dim table As New System.Data.DataTable()
            table.Columns.Add("Name", GetType(String))
            table.Columns.Add("Day", GetType(DateTime))
            table.Rows.Add("Kari", Monday)
            Dim grid As New Infragistics.Win.UltraWinGrid.UltraGrid()
            grid.Size = New Size(400, 300)
            grid.BindingContext = New BindingContext()
            grid.SetDataBinding(table, Nothing)
            Using form As Form = ShowOnForm(combo, grid)
                grid.DisplayLayout.Bands(0).Columns("Day").Editor = New CalendarCombo.CalendarComboEditor(combo, False)
                Application.DoEvents()
                Dim cell As Infragistics.Win.UltraWinGrid.UltraGridCell = grid.Rows(0).Cells("Day")
                ToolbarsTests.Focus(form)
                Dim r As Rectangle = cell.GetUIElement().Rect
                MiscControlsTests.SendMouse(grid, "OnMouseDown", r.X + 5, r.Y + r.Height \ 2)
                MiscControlsTests.SendMouse(grid, "OnMouseUp", r.X + 5, r.Y + r.Height \ 2)
                Application.DoEvents()
                Assert.True(cell.EditorResolved.DropDown())
                Dim cellOnScreen As Rectangle = grid.RectangleToScreen(r)
                Assert.InRange(form.OwnedForms(0).Left, cellOnScreen.Left, cellOnScreen.Right)
            End Using
        End Sub

        Public Class OwnerRow
            Public Sub New(ByVal key As String)
                Me.Key = key
            End Sub
            Public Property Key As String
        End Class

        <Fact>
        Public Sub BoundOwners_WhenARowInsertedFirstIsDeletedAgain_KeepTheOtherRowsOwners()
            Dim rows As New System.ComponentModel.BindingList(Of OwnerRow)()
            rows.Add(New OwnerRow("anna"))
            rows.Add(New OwnerRow("ben"))
            Dim info As New UltraCalendarInfo()
            info.DataBindingsForOwners.BindingContext = New BindingContext()
            info.DataBindingsForOwners.KeyMember = "Key"
            info.DataBindingsForOwners.DataSource = rows
            Assert.NotNull(info.Owners("anna"))

            rows.Insert(0, New OwnerRow("carl"))
            Assert.NotNull(info.Owners("carl"))
            rows.RemoveAt(0)

            Dim keys As New List(Of String)()
            For Each owner As Owner In info.Owners
                If Not owner.IsUnassigned Then keys.Add(owner.Key)
            Next
            keys.Sort()
            Assert.Equal(New String() {"anna", "ben"}, keys.ToArray())
        End Sub

    End Class

End Namespace
