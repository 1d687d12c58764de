' Lays out and describes one day cell of a single-month calendar view. InitDate binds the cell to
' a date and column. PositionChildElements then builds its children: the day number caption from
' GetDisplayString, followed by single-day holidays, appointments and notes, each stacked into a
' slot that GetNextSingleDayActivityArea finds beneath the day number. When an item no longer
' fits, the enclosing week is asked to add a more-activity indicator and layout for the day stops.
' The cell caches its calendar Day lazily and resolves its borders so neighbouring cells share
' edges. A nested accessible object exposes the cell to accessibility clients and navigates
' between days and between the day's activities.
Imports Microsoft.VisualBasic
Imports System
Imports System.Windows.Forms
Imports Infragistics.Win.Layout
Imports System.Collections
Imports System.Drawing.Drawing2D
Imports System.Globalization

Namespace Infragistics.Win.UltraWinSchedule.MonthViewSingle

    ''' <summary>
    ''' Represents a day in the <c>UltraMonthView</c>
    ''' </summary>
    Partial Public Class DayUIElement
        Inherits UIElement

        ''' <summary>
        ''' The calendar date this cell shows. Only InitDate sets it, and ContinueDescendantSearch
        ''' and the layout filters compare it by date part.
        ''' </summary>
        Private _date As DateTime
        ''' <summary>
        ''' Cached Day for _date, filled on the first read of the Day property. InitDate drops it
        ''' when the date changes, so a reused element never reports the previous date's Day.
        ''' </summary>
        Private _day As Day
        ''' <summary>
        ''' Column index of the cell within its week. Index 0 drops its left border, and together
        ''' with the first row it selects the longer month-bearing caption.
        ''' </summary>
        Private _visiblePosition As Integer
        ''' <summary>
        ''' Remaining area for stacked activities. InitDate empties it, and PositionChildElements
        ''' empties it again when the date has no multi-day item; each placed item then shrinks it
        ''' by its padded height.
        ''' </summary>
        Private _multiDayActivityArea As Rectangle
        ''' <summary>
        ''' Day number child, created once on first use and then re-added and repositioned on every
        ''' layout pass.
        ''' </summary>
        Private _dayNumberElement As DayNumberUIElement
        ''' <summary>
        ''' Indicator flag that InitDate resets to False, so a value set for an earlier date never
        ''' carries over.
        ''' </summary>
        Private _moreActivityIndicatorVisible As Boolean
        ''' <summary>
        ''' Accessible object cached by AccessibilityInstance after it is first built.
        ''' </summary>
        Private accessibleObject As AccessibleObject

#Region "Event Logic"

#End Region

#Region "String Representation"


#End Region

#Region "Initialziation"
        ''' <summary>
        ''' Binds the element to a date and column. Example: when reused for the 5th after showing
        ''' the 4th, the cached Day is discarded, Enabled is recomputed from the calendar, and both
        ''' the activity area and the indicator flag start empty again.
        ''' </summary>
        Friend Sub InitDate(ByVal visiblePosition As Integer, ByVal [date] As DateTime)
            ' The cached Day is kept when the date is unchanged, so a repeated call needs no new
            ' lookup.
            If Me._day Is Nothing = False AndAlso Me._date <> [date] Then
                Me._day = Nothing
            End If

            Me._visiblePosition = visiblePosition
            Me._date = [date]

            Dim control As UltraMonthViewSingle = DirectCast(Me.Control, UltraMonthViewSingle)
            ' Enabled mirrors the calendar's rule for this date; DayNumberElement repeats the same
            ' check every time it is read.
            If control.CalendarInfo.IsDateEnabled(Me.Date) = False Then
                Me.Enabled = False
            Else
                Me.Enabled = True
            End If

            ' Resetting here keeps geometry from a previous date out of the next layout pass.
            _multiDayActivityArea = Rectangle.Empty
            _moreActivityIndicatorVisible = False
        End Sub
#End Region ' Initialziation

#Region "Helpers"
        ''' <summary>
        ''' Reading the day number child through this method also refreshes Enabled and creates the
        ''' child if it does not exist yet.
        ''' </summary>
        Friend Function GetDayNumberUIElement() As DayNumberUIElement
            Return Me.DayNumberElement
        End Function


#End Region ' Helpers

#Region "Exposed Properties"


        ''' <summary>
        ''' Returns the <see cref="DateTime"/> for the represented day.
        ''' </summary>
        ''' <value>Returns the date of the DayUIElement</value>
        Public ReadOnly Property [Date]() As DateTime
            Get
                Return _date
            End Get
        End Property

        ''' <summary>
        ''' Returns the day for the represented day.
        ''' </summary>
        ''' <value>Returns the day of the DayUIElement</value>
        Public ReadOnly Property Day() As Day
            Get
                ' Fetched lazily with True as the second GetDay argument, unlike the False passed
                ' by PositionChildElements and HasMultiDayActivity. The result is then kept until
                ' InitDate moves the element to another date.
                If Me._day Is Nothing Then
                    _day = DirectCast(Me.Control, UltraMonthViewSingle).CalendarInfo.GetDay(_date, True)
                End If
                Return Me._day
            End Get
        End Property

#End Region ' Public Properties

#Region "Overrides"

#Region "GetContext"
        ''' <summary>
        ''' Answers Day and DateTime context queries from this cell. Any other type goes to the
        ''' parent only when checkParentElements is True and a parent exists; otherwise the result
        ''' is Nothing.
        ''' </summary>
        Public Overrides Function GetContext(ByVal type As Type, ByVal checkParentElements As Boolean) As Object
            If type Is GetType(Day) Then
                Return Me.Day
            End If

            If type Is GetType(DateTime) Then
                Return Me.[Date]
            End If

            If checkParentElements AndAlso Me.Parent IsNot Nothing Then
                Return Me.Parent.GetContext(type)
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Lets a descendant search skip this subtree when the contexts name another day. Only the
        ''' first DateTime or Day found in the array decides and other entries are ignored. An array
        ''' with neither, or Nothing, lets the search continue.
        ''' </summary>
        Protected Overrides Function ContinueDescendantSearch(ByVal type As Type, ByVal contexts() As Object) As Boolean

            If contexts Is Nothing Then
                Return True
            End If

            Dim i As Integer
            For i = 0 To (contexts.Length) - 1
                If TypeOf contexts(i) Is DateTime Then
                    ' Time of day is ignored, so a context of the 5th at 14:00 matches a cell
                    ' holding the 5th at midnight.
                    Return _date.Date = DirectCast(contexts(i), DateTime).Date

                ElseIf TypeOf contexts(i) Is Day Then
                    ' With a cached Day, the context must be that same object. Without one, only
                    ' the dates are compared, so no Day has to be looked up.
                    If _day Is Nothing = False Then
                        Return _day Is contexts(i)
                    Else
                        Return DirectCast(contexts(i), Day).Date = _date.Date
                    End If
                End If
            Next i

            Return True
        End Function
#End Region 'ContinueDescendantSearch

#Region "SelectableItem"
        ''' <summary>
        ''' Selection goes through the Day, or through its alternate item when the control uses
        ''' alternate selected date ranges. A control that is not an UltraScheduleControlBase always
        ''' gets the Day itself.
        ''' </summary>
        Public Overrides ReadOnly Property SelectableItem() As Infragistics.Shared.ISelectableItem
            Get
                Dim control As UltraScheduleControlBase = TryCast(Me.Control, UltraScheduleControlBase)

                If control IsNot Nothing AndAlso control.UseAlternateSelectedDateRanges = True Then
                    Return Me.Day.AlternateSelectableItem
                Else
                    Return Me.Day
                End If
            End Get
        End Property
#End Region 'SelectableItem

#End Region ' Overrides

#Region "Properties"

#Region "Public Properties"

        ''' <summary>
        ''' Returns the index that this day appears in the control. 
        ''' </summary>        
        ''' <value>Returns the visible position of the DayUIElement</value>
        Public ReadOnly Property VisiblePosition() As Integer
            Get
                Return _visiblePosition
            End Get
        End Property

#End Region ' Public Properties

#Region "Internal Properties"


        ''' <summary>
        ''' Determines whether this <see cref="DayUIElement"/> should render an
        ''' activity indicator to show that more activities are available. This property is managed
        ''' automatically by the scheduling engine and should not be set manually by the
        ''' developer.
        ''' </summary>
        ''' <remarks>
        ''' <p class="note">
        ''' <b>Note</b> A UIElement is transitory so the value you
        ''' set to this property is only good until a layout occurs.
        ''' In other words, the value you set on the element only
        ''' lives between painting events.</p>
        ''' </remarks>
        ''' <value>Returns True if the <c>OtherActivityIndicator</c> will be displayed.</value>
        Public Property MoreActivityIndicatorVisible() As Boolean
            Get
                Return _moreActivityIndicatorVisible
            End Get
            Set(ByVal value As Boolean)
                _moreActivityIndicatorVisible = value
            End Set
        End Property

        ''' <summary>
        ''' Owner of the nearest OwnerUIElement ancestor, or Nothing when there is none. With
        ''' Nothing, the appointment and note filters in PositionChildElements accept activities of
        ''' every owner.
        ''' </summary>
        Friend ReadOnly Property Owner() As Owner
            Get
                Dim ancestor As OwnerUIElement = TryCast(Me.GetAncestor(GetType(OwnerUIElement)), OwnerUIElement)
                If ancestor Is Nothing Then
                    Return Nothing
                End If

                Return ancestor.Owner
            End Get
        End Property

        ''' <summary>
        ''' Row index of the containing week. The parent must be a WeekUIElement, or DirectCast
        ''' throws InvalidCastException.
        ''' </summary>
        Private Function GetRow() As Integer
            Dim w As WeekUIElement = DirectCast(Me.Parent, WeekUIElement)
            Return w.VisiblePosition
        End Function


#End Region ' Internal Properties

#Region "Overridden Properties"

#Region "Appearance"

#Region "StyleResolution"

        ''' <summary>
        ''' The border style comes from the control's resolved day setting, not from the element's
        ''' own appearance.
        ''' </summary>
        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Dim c As UltraMonthViewSingle = DirectCast(Me.Control, UltraMonthViewSingle)
                Return c.GetResolvedBorderStyleDay()
            End Get
        End Property

#End Region ' StyleResolution


        Public Overrides ReadOnly Property BorderSides() As Border3DSide
            Get
                ' With no border style no side is drawn, and GetBorderSides with its week lookups
                ' is skipped.
                If Me.BorderStyle = UIElementBorderStyle.None Then
                    Return 0
                End If

                Return Me.GetBorderSides()
            End Get
        End Property

        ''' <summary>
        ''' Children are not clipped to this cell, so an item placed here, such as an enlarged note
        ''' in edit mode, can draw past its bounds.
        ''' </summary>
        Protected Overrides ReadOnly Property ClipChildren() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Each read re-syncs Enabled with the calendar before returning the lazily created child.
        ''' Layout and callers of GetDayNumberUIElement therefore always see the current Enabled
        ''' state.
        ''' </summary>
        Private ReadOnly Property DayNumberElement() As DayNumberUIElement
            Get
                Dim monthCalendar As UltraMonthViewSingle = DirectCast(MyBase.Control, UltraMonthViewSingle)
                If monthCalendar.CalendarInfo.IsDateEnabled(Me.Date) = False Then
                    Me.Enabled = False
                Else
                    Me.Enabled = True
                End If

                If _dayNumberElement Is Nothing Then
                    _dayNumberElement = New DayNumberUIElement(Me)
                End If

                Return _dayNumberElement
            End Get
        End Property

#End Region

#End Region ' Overridden Properties

#End Region ' Properties

#Region "Methods"
#Region "Overridden Methods"

#Region "PositionChildElements"
        ''' <summary>
        ''' Rebuilds the cell's children in a fixed order: day number, then single-day holidays,
        ''' then appointments, then notes. Each item asks GetNextSingleDayActivityArea for its
        ''' height plus the inter-activity padding. The first item that cannot fit requests the
        ''' more-activity indicator, unless that indicator is hidden, and ends the whole pass, so
        ''' nothing after it is placed.
        ''' </summary>
        Protected Overrides Sub PositionChildElements()
            Dim rect As Rectangle = Me.RectInsideBorders
            ' The current children are captured before the collection is reset. Existing holiday
            ' and appointment elements can then be found in this old list and reused rather than
            ' recreated.
            Dim elements As UIElementsCollection = Me.ChildElements()

            If Me.childElementsCollection Is Nothing = False Then
                Me.childElementsCollection = Nothing
            End If

            ' Display the day number
            '
            Me.DayNumberElement.InitText(Me.GetDisplayString())
            ' Added first, so the day number precedes every activity in the child list.
            Me.ChildElements.Add(Me.DayNumberElement)

            Dim owner As UltraMonthViewSingle = DirectCast(MyBase.Control, UltraMonthViewSingle)
            Dim defaultPadding As Integer = owner.GetDefaultPaddingConst()
            Dim betweenActivityPadding As Integer = owner.GetInterActivityPaddingConst()
            Dim dayNuBorderPadding As Integer = owner.GetDayNumberBorderPaddingConst()
            Dim currentWeek As WeekUIElement = DirectCast(Me.Parent, WeekUIElement)
            ' The indicator is requested on overflow only when the control does not hide it;
            ' overflow still ends the layout either way.
            Dim showMoreActivityIndicator As Boolean = owner.HideMoreActivityIndicator = False
            Dim displayAppointments As Boolean = False
            Dim displayTasks As Boolean = False
            Dim displayHolidays As Boolean = False
            Dim displayNotes As Boolean = False

            ' Each activity kind is shown only when its bit is set in ActivityDisplayStyle. A
            ' later check can still turn every kind off for this particular date.
            If (owner.ActivityDisplayStyle And ActivityDisplayStyleEnum.Holidays) <> ActivityDisplayStyleEnum.None Then
                displayHolidays = True
            End If

            If (owner.ActivityDisplayStyle And ActivityDisplayStyleEnum.Appointments) <> ActivityDisplayStyleEnum.None Then
                displayAppointments = True
            End If

            If (owner.ActivityDisplayStyle And ActivityDisplayStyleEnum.Notes) <> ActivityDisplayStyleEnum.None Then
                displayNotes = True
            End If

            ' "Wj" has both an ascender and a descender, so its measured height works as a line
            ' height for the day number row. Example: with border padding 2, text height 13 and
            ' DayNumberHeightPadding 3, the row starts 2 pixels inside the borders, is 4 pixels
            ' narrower than the inner width, and is 13 + 3 + 2 = 18 tall.
            Dim stringSize As Size = owner.MeasureString("Wj", Me)

            ' This lets you set the day number height as low as 0 and the day
            ' number is still visible. Height is determined by font so if people
            ' don't want to see the day number then set the font really small. This
            ' is a standard within Outlook
            DayNumberElement.Rect = New Rectangle(rect.Left + dayNuBorderPadding _
                                        , rect.Top + dayNuBorderPadding _
                                        , rect.Width - (dayNuBorderPadding * 2) _
                                        , stringSize.Height + owner.DayNumberHeightPadding + dayNuBorderPadding)

            ' With no multi-day item on this date, the stored activity area is emptied before
            ' placement starts.
            If Me.HasMultiDayActivity = False Then
                _multiDayActivityArea = Rectangle.Empty
            End If

            ' GetDay is called with False here. A Nothing result skips all three activity blocks
            ' below and leaves only the day number.
            Dim d As Day = owner.CalendarInfo.GetDay(Me.Date, False)

            ' Plop the single day activities into the mix
            If owner.DisplayActivityInDay(Me.Date) = False Then
                ' When the control does not display activity in this date, every kind is switched
                ' off and only the day number is laid out.
                displayTasks = False
                displayHolidays = displayTasks
                displayAppointments = displayTasks
                displayNotes = displayTasks
            End If

            Dim height As Integer = 0
            If d Is Nothing = False Then
                If d.Holidays.Count > 0 Then
                    If displayHolidays Then
                        Dim singleDayHoliday As Holiday = Nothing
                        Dim i As Integer
                        ' Holidays are taken from the calendar's whole list, not from the Day. The
                        ' Day's holiday count only gates the loop, and each entry is filtered down
                        ' to visible single-day holidays that start on this date.
                        For i = 0 To (owner.CalendarInfo.Holidays.Count) - 1
                            singleDayHoliday = owner.CalendarInfo.Holidays(i)

                            If singleDayHoliday.NumberOfDays > 1 Then
                                Continue For
                            End If

                            If singleDayHoliday.Visible = False Then
                                Continue For
                            End If

                            ' Both sides are compared with their time removed, so a holiday
                            ' starting at any hour of this date matches.
                            If owner.RemoveTime(Me.Date) <> owner.RemoveTime(singleDayHoliday.StartDate) Then
                                Continue For
                            End If

                            ' A matching element from the old children is reused when one exists;
                            ' otherwise a new one is created for the holiday.
                            Dim element As SingleDayHolidayUIElement = Me.GetSingleDayHolidayUIElement(elements, singleDayHoliday)

                            height = owner.GetHolidayRectHeight(element.Holiday)
                            ' Example: a holiday 16 pixels tall with padding 2 requests 18 rows.
                            ' An 18-row slot passes the check below and becomes 16 tall once the
                            ' padding is taken off.
                            Dim r As Rectangle = Me.GetNextSingleDayActivityArea(height + betweenActivityPadding)
                            ' An empty or zero result has height 0, so any positive item height
                            ' lands here when there is no room.
                            If r.Height < height Then
                                If showMoreActivityIndicator Then
                                    currentWeek.AddMoreActivityUIElement(Me)
                                End If

                                ' Returning ends the whole pass, not just the holiday loop, so the
                                ' day's appointments and notes are also left unplaced.
                                Return
                            End If
                            ' The slot loses defaultPadding on both the left and the right, so a
                            ' 100-wide slot becomes 96 with padding 2.
                            r.Inflate(defaultPadding * -1, 0)
                            r.Height -= betweenActivityPadding

                            element.Rect = r

                            Me.ChildElements.Add(element)

                            ' The same padded height that was requested is subtracted, so the next
                            ' request starts below this item.
                            Me.DecreaseMultiDayActivityAreaHeight(height + betweenActivityPadding)
                        Next i
                    End If
                End If
            End If

            Dim appointment As Appointment = Nothing
            If d Is Nothing = False Then
                If d.Appointments.Count > 0 Then
                    If displayAppointments Then
                        Dim i As Integer
                        ' Appointments come from the Day itself. Multi-day appointments are left
                        ' out, and only visible ones that match the cell's Owner, when there is
                        ' one, are placed.
                        For i = 0 To (d.Appointments.Count) - 1
                            appointment = d.Appointments(i)

                            If appointment.IsMultiDay Then
                                ' Skip appointments that span days
                                '
                                Continue For
                            End If

                            ' With no Owner ancestor, appointments of every owner are accepted.
                            If Me.Owner Is Nothing = False AndAlso _
                                appointment.IsAssociatedWithOwner(Me.Owner) = False Then
                                Continue For
                            End If

                            If appointment.VisibleResolved Then
                                Dim element As SingleDayAppointmentUIElement = Me.GetSingleDayAppointmentUIElement(elements, appointment)

                                height = owner.GetAppointmentRectHeight(appointment)
                                Dim r As Rectangle = Me.GetNextSingleDayActivityArea(height + betweenActivityPadding)
                                If r.Height < height Then
                                    If showMoreActivityIndicator Then
                                        currentWeek.AddMoreActivityUIElement(Me)
                                    End If

                                    ' The same stop as for holidays applies: the remaining
                                    ' appointments and all notes are skipped.
                                    Return
                                End If
                                r.Inflate(defaultPadding * -1, 0)
                                r.Height -= betweenActivityPadding

                                element.Rect = r

                                Me.ChildElements.Add(element)

                                Me.DecreaseMultiDayActivityAreaHeight(height + betweenActivityPadding)
                            End If
                        Next i
                    End If
                End If
            End If


            Dim e As Note = Nothing
            If d Is Nothing = False Then
                ' Render activity notes
                If d.Notes.Count > 0 Then
                    If displayNotes Then
                        Dim i As Integer
                        ' As with holidays, the calendar's full note list is scanned and filtered
                        ' to visible notes on this date for the cell's owner. The Day's note count
                        ' only gates the loop.
                        For i = 0 To owner.CalendarInfo.Notes.Count - 1
                            e = owner.CalendarInfo.Notes(i)

                            If Me.Owner Is Nothing = False AndAlso _
                                e.IsAssociatedWithOwner(Me.Owner) = False Then
                                Continue For
                            End If

                            If e.VisibleResolved = False Then
                                Continue For
                            End If

                            If owner.RemoveTime(Me.Date) <> owner.RemoveTime(e.Date) Then
                                Continue For
                            End If

                            ' Note elements are looked up across the month area. This method only
                            ' sets their rectangle and does not add them to the cell's children.
                            Dim element As NoteUIElement = Me.GetNoteUIElement(elements, e)
                            If element Is Nothing = False Then

                                height = owner.GetNoteRectHeight(e)
                                Dim r As Rectangle = Me.GetNextSingleDayActivityArea(height + betweenActivityPadding)
                                If r.Height < height Then
                                    If showMoreActivityIndicator Then
                                        currentWeek.AddMoreActivityUIElement(Me)
                                    End If
                                    ' On overflow, the note's element is removed from the week
                                    ' when it sits directly among the week's children, so no
                                    ' element stays there for the unplaced note.
                                    Dim note As NoteUIElement = TryCast(currentWeek.GetDescendant(GetType(NoteUIElement), e), NoteUIElement)
                                    If (note IsNot Nothing) AndAlso (currentWeek.ChildElements.Contains(note)) Then
                                        currentWeek.ChildElements.Remove(note)
                                    End If
                                    Return
                                End If
                                r.Inflate(defaultPadding * -1, 0)
                                r.Height -= betweenActivityPadding
                                ' A note in edit mode gets at least the fixed edit width and
                                ' height, which can make it larger than the slot. Example: a 60 by
                                ' 14 slot becomes Note.EDIT_MODE_RECT_WIDTH wide when that
                                ' constant exceeds 60, and otherwise stays 60 wide.
                                ' VerifyNoteUIElementRect then receives the enlarged rectangle.
                                If owner.EditorInfoProvider.IsActivityInEditMode(e) Then
                                    Dim x As Integer = Math.Max(r.Width, Note.EDIT_MODE_RECT_WIDTH)
                                    Dim y As Integer = Math.Max(r.Height, Note.EDIT_MODE_RECT_HEIGHT)
                                    r = New Rectangle(r.Left, r.Top, x, y)
                                    VerifyNoteUIElementRect(r)
                                End If
                                element.Rect = r

                                ' Only the requested padded height is reserved, even when edit
                                ' mode made the note taller.
                                Me.DecreaseMultiDayActivityAreaHeight(height + betweenActivityPadding)
                            End If
                        Next i
                    End If
                End If
            End If
        End Sub

#End Region 'PositionChildElements

#Region "InitAppearance"

        ''' <summary>
        ''' The control resolves the appearance from this cell's date and owner, so styling can
        ''' differ per date and per owner.
        ''' </summary>
        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Dim owner As UltraMonthViewSingle = DirectCast(MyBase.Control, UltraMonthViewSingle)

            owner.ResolveDayAppearance(Me.[Date], appearance, requestedProps, Me.Owner)
        End Sub

#End Region 'InitAppearance

#End Region ' Overridden Methods

#Region "Private/Internal Methods"

#Region "Private Methods"

        ''' <summary>
        ''' Builds the day number caption. Auto tries a month-bearing date on the 1st and on the
        ''' top-left cell, then shortens the month name, then falls back to the bare day when the
        ''' text is too wide. Full and Medium always return a dated string without measuring it.
        ''' Short and any other style give the bare day.
        ''' </summary>
        Private Function GetDisplayString() As String
            Dim owner As UltraMonthViewSingle = DirectCast(Me.Control, UltraMonthViewSingle)

            Dim result As String = String.Empty
            Dim format As String = String.Empty
            Dim monthOfYearFormat As String = String.Empty
            Dim rect As Rectangle = Me.RectInsideBorders

            ' When the control suppresses the number for this date, the caption is empty whatever
            ' the style.
            If owner.DisplayDayNumber(Me.Date) = False Then
                Return String.Empty
            End If

            If owner.DayDisplayStyle = DayDisplayStyleEnum.Auto Then
                ' First try displaying the day number with the month
                '
                format = CultureInfo.CurrentCulture.DateTimeFormat.LongDatePattern

                ' Pull out the day of week portion of the format
                UltraScheduleControlBase.ReplaceIfNotInsideLiteralString("dddd", String.Empty, format)
                ' Runs after the "dddd" removal. In the other order, the "ddd" pass would cut only
                ' three letters out of "dddd" and leave a stray "d" that prints the day number.
                UltraScheduleControlBase.ReplaceIfNotInsideLiteralString("ddd", String.Empty, format)

                ' Use single digit day of month instead of double digits
                UltraScheduleControlBase.ReplaceIfNotInsideLiteralString("dd", "d", format)
                UltraScheduleControlBase.CleanFormatString(format)
                UltraScheduleControlBase.StripLiteralsOffEndsOfDateFormatString(format)

                ' In Auto style only the 1st of the month and the first cell of the first row try
                ' a month-bearing caption; every other cell goes straight to the bare day below.
                If Me.Date.Day = 1 OrElse _
                    (_visiblePosition = 0 AndAlso Me.GetRow() = 0) Then
                    If Me.Date.Day = 1 Then
                        ' On the 1st the year is kept as two digits when YearDisplayStyle is
                        ' FirstDayOfMonth, or when it is Auto and the month is January. Otherwise
                        ' the year is stripped, as it always is for a top-left cell that is not
                        ' the 1st.
                        If (owner.YearDisplayStyle = YearDisplayStyleEnum.Auto AndAlso Me.Date.Month = 1) OrElse _
                            owner.YearDisplayStyle = YearDisplayStyleEnum.FirstDayOfMonth Then
                            ' This is to check if the format string
                            ' should use a two digit or four digit year abbreviation
                            UltraScheduleControlBase.ReplaceIfNotInsideLiteralString("yyyy", "yy", format)
                        Else
                            ' Attempt to remove the year from within the format
                            ' string
                            UltraScheduleControlBase.StripYearPortionFromFormatString(format)
                            UltraScheduleControlBase.StripLiteralsOffEndsOfDateFormatString(format)
                        End If
                    Else
                        ' Attempt to remove the year from within the format
                        ' string
                        UltraScheduleControlBase.StripYearPortionFromFormatString(format)
                        UltraScheduleControlBase.StripLiteralsOffEndsOfDateFormatString(format)
                    End If

                    ' The month description is applied to a copy, so format stays free of it for
                    ' the shorter second attempt.
                    monthOfYearFormat = format
                    owner.ApplyMonthOfYearDescriptionToFormatString(Me.Date, monthOfYearFormat)
                    result = Me.Date.ToString(monthOfYearFormat)

                    ' Now measure the string
                    '
                    Dim size As Size = owner.MeasureString(result, Me)
                    ' The caption needs two pixels to spare. With an inner width of 60, a 57-pixel
                    ' caption is used, while a 58-pixel one moves on to the abbreviated month.
                    If size.Width < rect.Width - 2 Then ' Just keep some extra pixels
                        Return result
                    End If

                    ' Now the month for the day is a 'littler' more complicated
                    '
                    UltraScheduleControlBase.ReplaceIfNotInsideLiteralString("MMMM", "MMM", format)

                    ' The second attempt formats the date from the pattern with the abbreviated
                    ' month name.
                    monthOfYearFormat = format
                    owner.ApplyMonthOfYearDescriptionToFormatString(Me.Date, monthOfYearFormat)
                    result = Me.Date.ToString(monthOfYearFormat)

                    ' Now measure the string
                    '
                    size = owner.MeasureString(result, Me)
                    ' If even the abbreviated month does not fit, the caption falls back to the
                    ' day portion alone.
                    If size.Width < rect.Width - 2 Then ' Just keep some extra pixels
                        Return result
                    End If
                End If

                ' This line is reached by every Auto cell that is not the 1st or the top-left
                ' cell, and by those whose two attempts were both too wide.
                Return owner.GetDayPortionOfDisplayString(Me.Date.Day)
            ElseIf owner.DayDisplayStyle = DayDisplayStyleEnum.Full OrElse owner.DayDisplayStyle = DayDisplayStyleEnum.Medium Then
                ' Full and Medium start from the long date pattern and return the formatted result
                ' without checking its width, so the text can overflow the cell.
                format = CultureInfo.CurrentCulture.DateTimeFormat.LongDatePattern

                If Me.Date.Day = 1 Then
                    ' The same year rule as in Auto applies: two digits on the 1st for
                    ' FirstDayOfMonth, or for Auto in January; otherwise the year is stripped.
                    If (owner.YearDisplayStyle = YearDisplayStyleEnum.Auto AndAlso Me.Date.Month = 1) OrElse _
                        owner.YearDisplayStyle = YearDisplayStyleEnum.FirstDayOfMonth Then
                        ' This is to check if the format string
                        ' should use a two digit or four digit year abbreviation
                        UltraScheduleControlBase.ReplaceIfNotInsideLiteralString("yyyy", "yy", format)
                    Else
                        ' Attempt to remove the year from within the format
                        ' string
                        UltraScheduleControlBase.StripYearPortionFromFormatString(format)
                        UltraScheduleControlBase.CleanFormatString(format)
                        UltraScheduleControlBase.StripLiteralsOffEndsOfDateFormatString(format)
                    End If
                Else
                    ' Attempt to remove the year from within the format
                    ' string
                    UltraScheduleControlBase.StripYearPortionFromFormatString(format)
                    UltraScheduleControlBase.CleanFormatString(format)
                    UltraScheduleControlBase.StripLiteralsOffEndsOfDateFormatString(format)
                End If

                If owner.DayDisplayStyle = DayDisplayStyleEnum.Medium Then
                    ' Medium shortens the full month name to its abbreviation; Full keeps the full
                    ' name.
                    format = format.Replace("MMMM", "MMM")

                    UltraScheduleControlBase.ReplaceIfNotInsideLiteralString("MMMM", "MMM", format)
                End If

                ' Strip off the name of the day of the week from the format string
                UltraScheduleControlBase.ReplaceIfNotInsideLiteralString("dddd", String.Empty, format)
                UltraScheduleControlBase.ReplaceIfNotInsideLiteralString("ddd", String.Empty, format)
                UltraScheduleControlBase.StripLiteralsOffEndsOfDateFormatString(format)

                ' The month description is applied last, after every other edit to the pattern.
                owner.ApplyMonthOfYearDescriptionToFormatString(Me.Date, format)

                result = Me.Date.ToString(format)

                Return result
            ElseIf owner.DayDisplayStyle = DayDisplayStyleEnum.[Short] Then
                Return owner.GetDayPortionOfDisplayString(Me.Date.Day)
            End If

            ' Any style not handled above also gets the bare day portion.
            Return owner.GetDayPortionOfDisplayString(Me.Date.Day)
        End Function

        ''' <summary>
        ''' Starts from all five sides. When the week allows merging, it removes the edges that
        ''' neighbouring cells draw instead. Example: with merging on, the first cell of the first
        ''' week keeps Middle, and keeps Bottom only when it is also in the last visible week, the
        ''' control's border style is None, and it is not a compressed Saturday.
        ''' </summary>
        Private Function GetBorderSides() As Border3DSide
            Dim control As UltraMonthViewSingle = DirectCast(Me.Control, UltraMonthViewSingle)
            Dim currentWeek As WeekUIElement = DirectCast(Me.Parent, WeekUIElement)

            Dim sides As Border3DSide = Border3DSide.Left Or Border3DSide.Top Or Border3DSide.Right Or Border3DSide.Bottom Or Border3DSide.Middle
            ' Without merging, each cell draws all of its sides.
            If currentWeek.CanMergeAdjacentBorders() = False Then
                Return sides
            End If

            If Me._visiblePosition = 0 Then
                sides = sides And (Not Border3DSide.Left)
            End If

            ' A compressed Sunday keeps its top edge even in the first week, while a compressed
            ' Saturday never keeps its bottom edge.
            If currentWeek.VisiblePosition = 0 AndAlso Me.IsCompressedSunday() = False Then
                sides = sides And (Not Border3DSide.Top)
            End If

            ' Right is dropped for every cell, so the seam between two cells comes from the
            ' right-hand cell's Left edge.
            sides = sides And (Not Border3DSide.Right)

            ' Bottom is kept only on the last visible week, when the control draws no border of
            ' its own, and never for a compressed Saturday. Seams between weeks come from the
            ' lower week's Top edges.
            If currentWeek.VisiblePosition <> control.VisibleWeeks - 1 OrElse _
                control.BorderStyle <> UIElementBorderStyle.None OrElse _
                Me.IsCompressedSaturday() Then
                sides = sides And (Not Border3DSide.Bottom)
            End If

            Return sides
        End Function

        ''' <summary>
        ''' True only for a Saturday when the control's resolved weekend style is Compressed;
        ''' GetBorderSides uses it to drop the bottom edge.
        ''' </summary>
        Private Function IsCompressedSaturday() As Boolean
            Dim owner As UltraMonthViewSingle = DirectCast(Me.Control, UltraMonthViewSingle)

            If owner.InternalGetWeekendDisplayStyle() = WeekendDisplayStyleEnum.Compressed Then
                If Me.Date.DayOfWeek = System.DayOfWeek.Saturday Then
                    Return True
                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' True only for a Sunday under the Compressed weekend style; GetBorderSides uses it to
        ''' keep the top edge in the first week.
        ''' </summary>
        Private Function IsCompressedSunday() As Boolean
            Dim owner As UltraMonthViewSingle = DirectCast(Me.Control, UltraMonthViewSingle)

            If owner.InternalGetWeekendDisplayStyle() = WeekendDisplayStyleEnum.Compressed Then
                If Me.Date.DayOfWeek = System.DayOfWeek.Sunday Then
                    Return True
                End If
            End If

            Return False
        End Function

        Private Function IsFirstDayOfMultiDayAppointment(ByVal appointment As Appointment) As Boolean
            Return False
        End Function


        Private Function IsLastDayOfMultiDayAppointment(ByVal appointment As Appointment) As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Finds the next free slot of the requested height in the cell. Two fast paths place the
        ''' slot at the top of the remaining activity area: when the date has no visible activity,
        ''' or when it has no multi-day item. Otherwise the cell is hit-tested one pixel row at a
        ''' time down its centre line to find enough consecutive rows free of other elements.
        ''' </summary>
        Friend Function GetNextSingleDayActivityArea(ByVal height As Integer) As Rectangle
            ' If the area that remains is less than the width of the incoming object
            ' then there is no space and we should return
            '
            If Me.MultiDayActivityArea.Height < height Then
                Return Rectangle.Empty
            End If

            Dim owner As UltraMonthViewSingle = DirectCast(Me.Control, UltraMonthViewSingle)

            ' If day does not have any activity at all then return the entire rectangle
            '
            If owner.CalendarInfo.DoesDateRangeHaveVisibleActivity(Me.Date) = False Then
                Return New Rectangle(Me.MultiDayActivityArea.Left, Me.MultiDayActivityArea.Top, Me.MultiDayActivityArea.Width, height)
            End If

            ' Next if the day does not have any qualifying multiday activities then
            ' assign the entire area
            '
            If Me.HasMultiDayActivity() = False Then
                Return New Rectangle(Me.MultiDayActivityArea.Left, Me.MultiDayActivityArea.Top, Me.MultiDayActivityArea.Width, height)
            End If

            Dim currentWeek As WeekUIElement = DirectCast(Me.Parent, WeekUIElement)
            Dim scanArea As Rectangle = Me.RectInsideBorders
            ' Only the horizontal centre is sampled, so an element covering just one side of the
            ' cell does not break a run.
            Dim scanX As Integer = scanArea.Left + (scanArea.Width \ 2)
            Dim uielement As UIElement = Nothing
            Dim point As Point = New Point()
            Dim height_found As Integer = 0
            Dim first_point As Integer = 0
            ' Scanning starts one row below the day number.
            Dim scanY As Integer = DayNumberElement.Rect.Bottom + 1
            Do While scanY < scanArea.Bottom
                point.X = scanX
                point.Y = scanY
                ' Hit testing sees every element that already has a rectangle. Items placed
                ' earlier in this pass therefore break the run, along with any element drawn over
                ' the cell.
                uielement = owner.GetControlUIElement.ElementFromPoint(point)

                ' Any DayUIElement at the point, this cell included, counts as a free row; any
                ' other element resets the run to zero.
                If TypeOf uielement Is DayUIElement Then
                    If height_found = 0 Then
                        first_point = scanY
                    End If
                    height_found += 1
                Else
                    height_found = 0
                End If

                ' Example: with height 18 and rows 40 to 57 free, the count reaches 18 at row 57,
                ' and the slot starts at 40 plus the inter-activity padding.
                If height_found >= height Then
                    Return New Rectangle(scanArea.Left, first_point + owner.GetInterActivityPaddingConst(), scanArea.Width, height)
                End If

                scanY += 1
            Loop

            ' No run was long enough, and the zero-height result makes the caller report overflow.
            Return New Rectangle(0, 0, 0, 0)
        End Function

        ''' <summary>
        ''' True when the Day holds any multi-day appointment or any holiday longer than one day.
        ''' Visibility and owner are not checked, and a date with no Day gives False.
        ''' </summary>
        Private Function HasMultiDayActivity() As Boolean
            Dim owner As UltraMonthViewSingle = DirectCast(Me.Control, UltraMonthViewSingle)
            Dim d As Day = owner.CalendarInfo.GetDay(Me.Date, False)

            If d Is Nothing Then
                Return False
            End If

            For Each appointment As Appointment In d.Appointments
                If appointment.IsMultiDay Then
                    Return True
                End If
            Next appointment

            For Each holiday As Holiday In d.Holidays
                If holiday.NumberOfDays > 1 Then
                    Return True
                End If
            Next holiday

            Return False
        End Function

        ''' <summary>
        ''' Reuses the element from the previous children whose context is this appointment, or
        ''' creates a new one for it.
        ''' </summary>
        Private Function GetSingleDayAppointmentUIElement(ByVal oldElements As UIElementsCollection, ByVal appointment As Appointment) As SingleDayAppointmentUIElement
            Dim singleDayAppointmentUIElement As SingleDayAppointmentUIElement = _
                TryCast(UIElement.ExtractExistingElement(oldElements, GetType(SingleDayAppointmentUIElement), True, appointment), _
                    SingleDayAppointmentUIElement)

            If singleDayAppointmentUIElement Is Nothing = False Then
                Return singleDayAppointmentUIElement
            End If
            Return New SingleDayAppointmentUIElement(Me, appointment)
        End Function

        ''' <summary>
        ''' Reuses the element from the previous children whose context is this holiday, or creates
        ''' a new one for it.
        ''' </summary>
        Private Function GetSingleDayHolidayUIElement(ByVal oldElements As UIElementsCollection, ByVal holiday As Holiday) As SingleDayHolidayUIElement
            Dim singleDayHolidayUIElement As SingleDayHolidayUIElement = _
                TryCast(UIElement.ExtractExistingElement(oldElements, GetType(SingleDayHolidayUIElement), True, holiday), _
                    SingleDayHolidayUIElement)


            If singleDayHolidayUIElement Is Nothing = False Then
                Return singleDayHolidayUIElement
            End If

            Return New SingleDayHolidayUIElement(Me, holiday)
        End Function

        ''' <summary>
        ''' Searches the whole month area rather than this cell's old children. A new element is
        ''' created only when no note element exists there for this note.
        ''' </summary>
        Private Function GetNoteUIElement(ByVal oldElements As UIElementsCollection, ByVal note As Note) As NoteUIElement

            Dim monthAreaUIElement As MonthAreaUIElement = TryCast(Me.GetAncestor(GetType(MonthAreaUIElement)), MonthAreaUIElement)
            Dim monthNoteUIElement As NoteUIElement = TryCast(monthAreaUIElement.GetDescendant(GetType(NoteUIElement), note), NoteUIElement)
            If monthNoteUIElement Is Nothing Then
                Return New NoteUIElement(Me, note)
            End If
            Return monthNoteUIElement
        End Function

#Region "Accessibility"

        ''' <summary>
        ''' Every day cell is reported to accessibility clients.
        ''' </summary>
        Public Overrides ReadOnly Property IsAccessibleElement() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Built only once: through the control's factory when it is a month view, otherwise as a
        ''' DayAccessibleObject.
        ''' </summary>
        Public Overrides ReadOnly Property AccessibilityInstance() As System.Windows.Forms.AccessibleObject
            Get
                If accessibleObject Is Nothing Then
                    Dim monthCalendar As UltraMonthViewSingle = TryCast(Me.Control, UltraMonthViewSingle)

                    If monthCalendar IsNot Nothing Then
                        accessibleObject = monthCalendar.CreateAccessibilityInstance(Me)
                    Else
                        accessibleObject = (New DayAccessibleObject(Me)).AccessibleObject
                    End If
                End If

                Return accessibleObject
            End Get
        End Property

#Region "Nested class: DayAccessibleObject"

        ''' <summary>
        ''' Accessible wrapper for one day. Its children are the day's activity elements, and
        ''' day-to-day navigation works through date offsets that the control resolves.
        ''' </summary>
        Public Class DayAccessibleObject
            Inherits UIElementAccessibleObject

            Private dayUIElement As DayUIElement


            Public Sub New(ByVal dayUIElement As DayUIElement)
                ' The role is Grouping, and the Day's long date string becomes the accessible
                ' name.
                MyBase.New(dayUIElement, AccessibleRole.Grouping, dayUIElement.Day.Date.ToLongDateString())

                If dayUIElement Is Nothing Then
                    Throw New ArgumentNullException("dayUIElement")
                End If

                Me.dayUIElement = dayUIElement
            End Sub

            Public Overrides Function GetChild(ByVal index As Integer) As AccessibleObject
                Dim monthViewSingle As UltraMonthViewSingle = TryCast(Me.dayUIElement.Control, UltraMonthViewSingle)
                If monthViewSingle Is Nothing Then
                    Return Nothing
                End If

                ' Children follow the GetAccesibleActivityUIElements order: holidays, then
                ' appointments, then notes. An index outside 0 to Count - 1 gives Nothing.
                Dim items() As UIElement = TryCast(Me.dayUIElement.GetAccesibleActivityUIElements().ToArray(GetType(UIElement)), UIElement())
                If index < 0 OrElse items.Length - 1 < index Then
                    Return Nothing
                End If

                Dim item As UIElement = items(index)

                ' A multi-day item returns a partial object limited to this day rather than the
                ' bar's own object.
                Return Me.dayUIElement.GetAccessibileObjectForActivity(item)
            End Function

            Public Overrides Function GetChildCount() As Integer
                Dim monthViewSingle As UltraMonthViewSingle = TryCast(Me.dayUIElement.Control, UltraMonthViewSingle)
                If monthViewSingle Is Nothing Then
                    Return 0
                End If

                Dim accesibleActivityUIElements As ArrayList = dayUIElement.GetAccesibleActivityUIElements()

                Return accesibleActivityUIElements.Count
            End Function


            ''' <summary>
            ''' Returns this object only while State includes Focused, which is set from the Day's
            ''' Activated flag.
            ''' </summary>
            Public Overrides Function GetFocused() As AccessibleObject

                If (Me.State And AccessibleStates.Focused) <> AccessibleStates.Focused Then
                    Return Nothing
                End If

                Return Me.AccessibleObject
            End Function

            ''' <summary>
            ''' Returns this object only while State includes Selected, which is set from the Day's
            ''' Selected flag.
            ''' </summary>
            Public Overrides Function GetSelected() As AccessibleObject

                If (Me.State And AccessibleStates.Selected) <> AccessibleStates.Selected Then
                    Return Nothing
                End If

                Return Me.AccessibleObject
            End Function

            Public Overrides Function Navigate(ByVal navdir As AccessibleNavigation) As AccessibleObject

                Dim monthViewSingle As UltraMonthViewSingle = TryCast(Me.dayUIElement.Control, UltraMonthViewSingle)
                If monthViewSingle Is Nothing Then
                    Return Nothing
                End If

                Dim offset As Integer = 0
                ' Saturday and Sunday get special offsets only in the Compressed weekend style
                ' with both days visible. Otherwise every day moves in a seven-column grid.
                Dim hasSaturdayAndSunday As Boolean = (monthViewSingle.WeekendDisplayStyle = WeekendDisplayStyleEnum.Compressed AndAlso monthViewSingle.CalendarInfo.DaysOfWeek(System.DayOfWeek.Sunday).Visible AndAlso monthViewSingle.CalendarInfo.DaysOfWeek(System.DayOfWeek.Saturday).Visible)
                Dim isSunday As Boolean = Me.dayUIElement.Date.DayOfWeek = System.DayOfWeek.Sunday
                Dim isSaturday As Boolean = Me.dayUIElement.Date.DayOfWeek = System.DayOfWeek.Saturday

                If hasSaturdayAndSunday AndAlso (isSunday OrElse isSaturday) Then

                    If isSaturday Then

                        Select Case navdir
                            ' From a Saturday, Down and Next go one day on to Sunday, Up goes six
                            ' days back to the previous Sunday, and Previous goes one day back to
                            ' Friday.
                            Case AccessibleNavigation.Down, AccessibleNavigation.Next
                                offset = 1

                            Case AccessibleNavigation.Up
                                offset = -6

                            Case AccessibleNavigation.Previous
                                offset = -1

                        End Select

                    Else

                        Select Case navdir
                            ' From a Sunday, Down goes six days on to the next Saturday, Next goes
                            ' one day on, and Up and Previous go one day back to Saturday.
                            Case AccessibleNavigation.Down
                                offset = 6

                            Case AccessibleNavigation.Next
                                offset = 1

                            Case AccessibleNavigation.Up, AccessibleNavigation.Previous
                                offset = -1

                        End Select

                    End If


                Else

                    ' Example: Down from the 10th asks for the 17th, and Up asks for the 3rd.
                    Select Case navdir
                        Case AccessibleNavigation.Down
                            offset = 7

                        Case AccessibleNavigation.Up
                            offset = -7

                        Case AccessibleNavigation.Next
                            offset = 1

                        Case AccessibleNavigation.Previous
                            offset = -1

                    End Select

                End If

                ' Left, Right, FirstChild, LastChild and any other direction leave offset at 0 and
                ' fall through to the base navigation.
                If offset <> 0 Then
                    Return Me.GetRelativeDayAccessibleObject(offset)
                End If

                Return MyBase.Navigate(navdir)
            End Function


            Public Overrides ReadOnly Property Parent() As AccessibleObject
                Get
                    ' The parent is the accessible object of the cell's parent element, or Nothing
                    ' when the cell has no parent.
                    If Me.dayUIElement.parentElement Is Nothing Then
                        Return Nothing
                    End If

                    Return Me.dayUIElement.parentElement.AccessibilityInstance
                End Get
            End Property

            ''' <summary>
            ''' Applies the flags in this order: remove, take, add or extend, then focus. A control
            ''' that is not an ISelectionManager ignores the call entirely.
            ''' </summary>
            Public Overrides Sub [Select](ByVal flags As AccessibleSelection)

                Dim selectionManger As ISelectionManager = TryCast(Me.dayUIElement.Control, ISelectionManager)

                If selectionManger Is Nothing Then
                    Return
                End If

                Dim remove As Boolean = (AccessibleSelection.RemoveSelection = (AccessibleSelection.RemoveSelection And flags))

                If remove Then

                    selectionManger.UnselectItem(Me.dayUIElement.SelectableItem, False)
                End If

                Dim clearExisting As Boolean = (AccessibleSelection.TakeSelection = (AccessibleSelection.TakeSelection And flags))

                If clearExisting Then
                    selectionManger.SelectItem(Me.dayUIElement.SelectableItem, False)
                End If

                Dim extend As Boolean = (AccessibleSelection.ExtendSelection = (AccessibleSelection.ExtendSelection And flags))
                Dim add As Boolean = (AccessibleSelection.AddSelection = (AccessibleSelection.AddSelection And flags))

                Dim monthViewSingle As UltraMonthViewSingle = TryCast(Me.dayUIElement.Control, UltraMonthViewSingle)
                If monthViewSingle Is Nothing Then
                    Return
                End If

                If extend OrElse add Then
                    ' If extend or add was set in flags then that would override any other value that was set.
                    ' Thus far clearExisting can be in flags along with add or extend. So, we are going to override
                    ' clearExisting.

                    monthViewSingle.SelectItem(Me.dayUIElement.SelectableItem, add, extend)
                End If

                ' Focus changes the calendar's active day only when it is not already this Day.
                If AccessibleSelection.TakeFocus = (AccessibleSelection.TakeFocus And flags) AndAlso monthViewSingle.CalendarInfo.ActiveDay IsNot Me.dayUIElement.Day Then
                    monthViewSingle.CalendarInfo.ActiveDay = Me.dayUIElement.Day
                End If
            End Sub

            ''' <summary>
            ''' A disabled control or day yields Unavailable, which takes precedence over Invisible.
            ''' A visible, enabled day is Focusable and Selectable. Offscreen is added in every case
            ''' when the accessible bounds are empty.
            ''' </summary>
            Public Overrides ReadOnly Property State() As AccessibleStates
                Get
                    Dim calDay As Day = Me.dayUIElement.Day

                    Dim states As AccessibleStates = 0
                    Dim monthViewSingle As UltraMonthViewSingleBase = TryCast(Me.dayUIElement.Control, UltraMonthViewSingleBase)

                    If monthViewSingle Is Nothing Then
                        Return states
                    End If

                    If monthViewSingle.Enabled = False OrElse calDay.Enabled = False Then
                        states = states Or AccessibleStates.Unavailable
                    ElseIf monthViewSingle.Visible = False OrElse calDay.DayOfWeek.Visible = False Then
                        states = states Or AccessibleStates.Invisible
                    Else
                        states = states Or AccessibleStates.Focusable Or AccessibleStates.Selectable

                        If calDay.Selected Then
                            states = states Or AccessibleStates.Selected
                        End If

                        If calDay.Activated Then
                            states = states Or AccessibleStates.Focused
                        End If
                    End If

                    If Me.Bounds.IsEmpty Then
                        states = states Or AccessibleStates.Offscreen
                    End If

                    Return states
                End Get
            End Property

            ''' <summary>
            ''' Delegates to the control with the enclosing month area. Outside a month view or a
            ''' month area, the result is Nothing.
            ''' </summary>
            Private Function GetRelativeDayAccessibleObject(ByVal offset As Integer) As AccessibleObject

                Dim monthViewSingle As UltraMonthViewSingle = TryCast(Me.dayUIElement.Control, UltraMonthViewSingle)
                If monthViewSingle Is Nothing Then
                    Return Nothing
                End If

                Dim monthAreaUIElement As MonthAreaUIElement = _
                    TryCast(Me.dayUIElement.GetAncestor(GetType(MonthAreaUIElement)), MonthAreaUIElement)

                If monthAreaUIElement Is Nothing Then
                    Return Nothing
                End If

                Return monthViewSingle.GetRelativeDayAccessibleObject(monthAreaUIElement, Me.dayUIElement.Date, offset)
            End Function

        End Class

#End Region 'Nested class: DayAccessibleObject

#End Region 'Accessibility

        ''' <summary>
        ''' Collects the displayed element for each of the Day's activities, in holiday,
        ''' appointment, note order; this order defines child indices and activity navigation. Kinds
        ''' switched off in ActivityDisplayStyle are skipped, and activities without a displayed
        ''' element are left out. When the control is not a month view, the result is Nothing rather
        ''' than an empty list.
        ''' </summary>
        Friend Function GetAccesibleActivityUIElements() As ArrayList
            Dim uiElements As ArrayList = New ArrayList()

            ' get activities
            ' visible activities
            ' based on style

            Dim owner As UltraMonthViewSingle = TryCast(Me.Control, UltraMonthViewSingle)
            If owner Is Nothing Then
                Return Nothing
            End If

            ' Reading Day here fetches and caches the Day if it is not cached yet.
            Dim day As Day = Me.Day

            Dim displayAppointments As Boolean = False
            Dim displayNotes As Boolean = False
            Dim displayHolidays As Boolean = False

            If (owner.ActivityDisplayStyle And ActivityDisplayStyleEnum.Holidays) <> ActivityDisplayStyleEnum.None Then
                displayHolidays = True
            End If

            If (owner.ActivityDisplayStyle And ActivityDisplayStyleEnum.Appointments) <> ActivityDisplayStyleEnum.None Then
                displayAppointments = True
            End If

            If (owner.ActivityDisplayStyle And ActivityDisplayStyleEnum.Notes) <> ActivityDisplayStyleEnum.None Then
                displayNotes = True
            End If

            If displayHolidays Then
                For Each holiday As Holiday In day.Holidays
                    Dim holidayUIElement As UIElement = Me.GetAccesibleActivityUIElement(holiday)
                    If holidayUIElement IsNot Nothing Then
                        uiElements.Add(holidayUIElement)
                    End If
                Next
            End If

            If displayAppointments Then
                For Each appointment As Appointment In day.Appointments
                    Dim appointmentUIElement As UIElement = Me.GetAccesibleActivityUIElement(appointment)
                    If appointmentUIElement IsNot Nothing Then
                        uiElements.Add(appointmentUIElement)
                    End If
                Next
            End If

            If displayNotes Then
                For Each note As Note In day.Notes
                    Dim noteUIElement As UIElement = Me.GetAccesibleActivityUIElement(note)
                    If noteUIElement IsNot Nothing Then
                        uiElements.Add(noteUIElement)
                    End If
                Next
            End If

            Return uiElements
        End Function

        ''' <summary>
        ''' A holiday shorter than two days is searched among this cell's descendants; a longer one
        ''' is searched as a bar in the week.
        ''' </summary>
        Private Function GetAccesibleActivityUIElement(ByVal holiday As Holiday) As UIElement

            If holiday.NumberOfDays < 2 Then
                Dim dayUIElement As SingleDayHolidayUIElement = _
                    TryCast(Me.GetDescendant(GetType(SingleDayHolidayUIElement), holiday), SingleDayHolidayUIElement)

                Return dayUIElement
            End If

            Return Me.GetMultiDayUIElement(holiday)
        End Function

        ''' <summary>
        ''' A single-day appointment is searched among this cell's descendants; a multi-day one is
        ''' searched as a bar in the week.
        ''' </summary>
        Private Function GetAccesibleActivityUIElement(ByVal appointment As Appointment) As UIElement

            If appointment.IsMultiDay = False Then
                Dim dayUIElement As SingleDayAppointmentUIElement = _
                    TryCast(Me.GetDescendant(GetType(SingleDayAppointmentUIElement), appointment), SingleDayAppointmentUIElement)

                Return dayUIElement
            End If

            Return Me.GetMultiDayUIElement(appointment)
        End Function

        ''' <summary>
        ''' Notes are searched across the month area, the same place GetNoteUIElement finds them,
        ''' and the result is Nothing outside a month area.
        ''' </summary>
        Private Function GetAccesibleActivityUIElement(ByVal note As Note) As UIElement

            Dim monthAreaUIElement As MonthAreaUIElement = TryCast(Me.GetAncestor(GetType(MonthAreaUIElement)), MonthAreaUIElement)

            If monthAreaUIElement Is Nothing Then
                Return Nothing
            End If

            Dim dayUIElement As NoteUIElement = TryCast(monthAreaUIElement.GetDescendant(GetType(NoteUIElement), note), NoteUIElement)

            Return dayUIElement
        End Function

        ''' <summary>
        ''' The result is Nothing when the cell has no WeekUIElement ancestor.
        ''' </summary>
        Private Function GetMultiDayUIElement(ByVal holiday As Holiday) As UIElement

            Dim weekUIElement As WeekUIElement = TryCast(Me.GetAncestor(GetType(WeekUIElement)), WeekUIElement)

            If weekUIElement Is Nothing Then
                Return Nothing
            End If

            Return Me.GetMultiDayUIElement(holiday, weekUIElement)
        End Function

        ''' <summary>
        ''' Depth-first search of the week's element tree for a bar of this holiday whose rectangle
        ''' overlaps this cell. A bar for the same holiday elsewhere in the week is passed over,
        ''' because Rectangle.Intersect gives Empty for rectangles that do not overlap.
        ''' </summary>
        Private Function GetMultiDayUIElement(ByVal holiday As Holiday, ByVal parentElement As UIElement) As UIElement

            Dim holidayElement As MultiDayHolidayUIElement = TryCast(parentElement, MultiDayHolidayUIElement)

            If holidayElement IsNot Nothing AndAlso holidayElement.Holiday Is holiday AndAlso _
                Rectangle.Intersect(holidayElement.Rect, Me.Rect) <> Rectangle.Empty Then

                Return holidayElement

            Else

                For Each childElement As UIElement In parentElement.ChildElements
                    Dim matchElement As UIElement = Me.GetMultiDayUIElement(holiday, childElement)

                    If matchElement IsNot Nothing Then
                        Return matchElement
                    End If
                Next

            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' The result is Nothing when the cell has no WeekUIElement ancestor.
        ''' </summary>
        Private Function GetMultiDayUIElement(ByVal appointment As Appointment) As UIElement

            Dim weekUIElement As WeekUIElement = TryCast(Me.GetAncestor(GetType(WeekUIElement)), WeekUIElement)

            If weekUIElement Is Nothing Then
                Return Nothing
            End If

            Return Me.GetMultiDayUIElement(appointment, weekUIElement)
        End Function


        ''' <summary>
        ''' Depth-first search of the week's element tree for a bar of this appointment that
        ''' overlaps this cell. The match is by object identity, so another appointment with equal
        ''' data does not match.
        ''' </summary>
        Private Function GetMultiDayUIElement(ByVal appointment As Appointment, ByVal parentElement As UIElement) As UIElement

            Dim appointmentElement As MultiDayAppointmentUIElement = TryCast(parentElement, MultiDayAppointmentUIElement)

            If appointmentElement IsNot Nothing AndAlso appointmentElement.Appointment Is appointment AndAlso _
                Rectangle.Intersect(appointmentElement.Rect, Me.Rect) <> Rectangle.Empty Then

                Return appointmentElement

            Else

                For Each childElement As UIElement In parentElement.ChildElements
                    Dim matchElement As UIElement = Me.GetMultiDayUIElement(appointment, childElement)

                    If matchElement IsNot Nothing Then
                        Return matchElement
                    End If
                Next

            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' A multi-day bar answers with a partial object scoped to this day, so one bar can appear
        ''' as a child of several days. Other elements return their own accessibility instance.
        ''' </summary>
        Private Function GetAccessibileObjectForActivity(ByVal element As UIElement) As AccessibleObject

            Dim multiDayAppointmentElement As MultiDayAppointmentUIElement = TryCast(element, MultiDayAppointmentUIElement)
            If multiDayAppointmentElement IsNot Nothing Then

                Return multiDayAppointmentElement.GetPartialMultiDayAppointmentAccessibleObject(Me)
            End If

            Dim multiDayHolidayElement As MultiDayHolidayUIElement = TryCast(element, MultiDayHolidayUIElement)
            If multiDayHolidayElement IsNot Nothing Then

                Return multiDayHolidayElement.GetPartialMultiDayHolidayAccessibleObject(Me)
            End If

            Return element.AccessibilityInstance
        End Function

        ''' <summary>
        ''' Moves between the day's activities in GetAccesibleActivityUIElements order. FirstChild,
        ''' LastChild, Left, Right and any unlisted direction give Nothing, as does an element that
        ''' is not in the list. Example: with three activities, Next from the third and Previous
        ''' from the first both give Nothing.
        ''' </summary>
        Friend Function NavigateActivities(ByVal activityUIElement As UIElement, ByVal navdir As AccessibleNavigation) As AccessibleObject
            Select Case navdir
                Case AccessibleNavigation.FirstChild, AccessibleNavigation.LastChild, AccessibleNavigation.Right, AccessibleNavigation.Left
                    Return Nothing
            End Select

            Dim uielements As ArrayList = Me.GetAccesibleActivityUIElements()
            Dim index As Integer = uielements.IndexOf(activityUIElement)
            If index = -1 Then
                Return Nothing
            End If

            Select Case navdir
                Case AccessibleNavigation.Down, AccessibleNavigation.Next
                    index += 1

                Case AccessibleNavigation.Up, AccessibleNavigation.Previous
                    index -= 1

                Case Else
                    Return Nothing
            End Select

            If index < 0 OrElse uielements.Count <= index Then
                Return Nothing
            End If

            Return Me.GetAccessibileObjectForActivity(TryCast(uielements(index), UIElement))
        End Function

#End Region ' Private Methods

#Region "Internal Methods"
#End Region ' Internal Methods

#End Region ' Private/Internal Methods


#End Region ' Methods

    End Class 'DayUIElement

End Namespace
