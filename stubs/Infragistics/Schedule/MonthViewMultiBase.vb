' Stand-in for the control vendor's UltraMonthViewMultiBase (the month calendar shared by UltraMonthViewMulti and the
' calendar combo's drop down) and its MetricInfo, which are not in the code base. Written from UltraMonthViewMulti.vb,
' the calendar combo files and the MonthViewMulti elements; only the members they use. The measures are plain: a
' day is sized from the control's font, a month is a header, a day-of-week row and six week rows.
Imports System.ComponentModel
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinSchedule

    Public Enum DayOfWeekCaptionStyle
        ShortDescription
        LongDescription
        FirstLetter
    End Enum

    Public Enum MonthHeaderCaptionStyle
        LongDescriptionWithYear
        ShortDescriptionWithYear
    End Enum

    Public Enum MonthOrientation
        Horizontal
        Vertical
    End Enum

    Partial Public MustInherit Class UltraMonthViewMultiBase

#Region "MetricInfo"

        ''' <summary>The measures of the calendar's parts, worked out from the control's font and settings.</summary>
        Public Class MetricInfo

            Friend Const WeekNumberPercent As Single = 0.75F
            Protected ReadOnly Owner As UltraMonthViewMultiBase

            Friend Sub New(ByVal owner As UltraMonthViewMultiBase)
                Me.Owner = owner
            End Sub

            Friend ReadOnly Property DaySize() As Size
                Get
                    Dim text As Size = TextRenderer.MeasureText("88", Me.Owner.Font)
                    Dim size As New Size(text.Width + 4, text.Height + 2)
                    size.Width = Math.Max(size.Width, Me.Owner.MinimumDaySize.Width)
                    size.Height = Math.Max(size.Height, Me.Owner.MinimumDaySize.Height)
                    Return size
                End Get
            End Property

            Friend ReadOnly Property ShowWeekNumberArea() As Boolean
                Get
                    Return Me.Owner.WeekNumbersVisible
                End Get
            End Property

            Friend ReadOnly Property WeekNumberSize() As Size
                Get
                    If Not Me.ShowWeekNumberArea Then Return New Size(0, Me.DaySize.Height)
                    Return New Size(CInt(Me.DaySize.Width * WeekNumberPercent) + 2, Me.DaySize.Height)
                End Get
            End Property

            Friend ReadOnly Property DayAreaExtraPaddingOnRight() As Integer
                Get
                    Return If(Me.ShowWeekNumberArea, Me.WeekNumberSize.Width, 0)
                End Get
            End Property

            Friend ReadOnly Property DayOfWeekHeaderHeight() As Integer
                Get
                    If Me.Owner.DayOfWeekDisplayStyle = DayOfWeekDisplayStyle.None Then Return 0
                    Return Me.DaySize.Height
                End Get
            End Property

            ''' <summary>One week row of a month (its seven days and week number); the day of week header row is as big.</summary>
            Friend ReadOnly Property WeekAreaSize() As Size
                Get
                    Dim day As Size = Me.DaySize
                    Return New Size(Me.WeekNumberSize.Width + 7 * day.Width, day.Height)
                End Get
            End Property

            Friend ReadOnly Property MonthHeaderPadding() As Size
                Get
                    Return Me.Owner._monthHeaderPadding
                End Get
            End Property

            ''' <summary>The width of a month: its week rows and the week number area.</summary>
            Private ReadOnly Property MonthWidth() As Integer
                Get
                    Return Me.WeekAreaSize.Width + Me.DayAreaExtraPaddingOnRight
                End Get
            End Property

            ''' <summary>The month's caption (name and year) above its days.</summary>
            Friend ReadOnly Property MonthHeaderSize() As Size
                Get
                    If Not Me.Owner.MonthHeadersVisible Then Return New Size(Me.MonthWidth, 0)
                    Return New Size(Me.MonthWidth, Me.Owner.Font.Height + 2 * Me.MonthHeaderPadding.Height + 2)
                End Get
            End Property

            ''' <summary>A month without its day of week header row: its caption and six week rows.</summary>
            Friend ReadOnly Property SingleMonthWithoutHeader() As Size
                Get
                    Return New Size(Me.MonthWidth, Me.MonthHeaderSize.Height + 6 * Me.WeekAreaSize.Height)
                End Get
            End Property

            ''' <summary>The size of a month with its day of week header row.</summary>
            Friend ReadOnly Property MaxMonthAreaSize() As Size
                Get
                    Dim body As Size = Me.SingleMonthWithoutHeader
                    Return New Size(body.Width, body.Height + Me.DayOfWeekHeaderHeight)
                End Get
            End Property

            Friend ReadOnly Property ScrollButtonSize() As Size
                Get
                    Dim h As Integer = Math.Max(8, Me.MonthHeaderSize.Height - 4)
                    Return New Size(h, h)
                End Get
            End Property

            Friend ReadOnly Property TextUIElementAdjustment() As Size
                Get
                    Return Size.Empty
                End Get
            End Property

            Friend ReadOnly Property IsPartialDayBorder() As Boolean
                Get
                    Return False
                End Get
            End Property

            Friend ReadOnly Property FirstVisibleDayOfWeek() As System.DayOfWeek
                Get
                    Dim first As DayOfWeek = Me.Owner.GetFirstVisibleDay()
                    If first Is Nothing Then Return System.DayOfWeek.Sunday
                    Return CType(first.DayOfTheWeek, System.DayOfWeek)
                End Get
            End Property

            ''' <summary>The width or height of a border of the style (both sides).</summary>
            Friend Function BorderWidth(ByVal style As UIElementBorderStyle, ByVal singleSide As Boolean) As Size
                Dim w As Integer
                Select Case style
                    Case UIElementBorderStyle.None
                        w = 0
                    Case UIElementBorderStyle.Inset, UIElementBorderStyle.Raised, UIElementBorderStyle.Etched
                        w = 2
                    Case Else
                        w = 1
                End Select
                If singleSide Then Return New Size(w, w)
                Return New Size(2 * w, 2 * w)
            End Function

            ''' <summary>The size of a grid of months (columns by rows) with the padding between them.</summary>
            Friend Function GetPotentialControlSize(ByVal columns As Integer, ByVal rows As Integer, ByVal dayOfWeekDisplayStyle As DayOfWeekDisplayStyle, ByVal resizeMode As ResizeMode, ByVal borderStyleControl As UIElementBorderStyle, ByVal borderStyleCalendar As UIElementBorderStyle) As Size
                Dim month As Size = Me.MaxMonthAreaSize
                Dim pad As Size = Me.Owner.MonthPadding
                Dim border As Size = Me.BorderWidth(borderStyleControl, False)
                Return New Size(columns * month.Width + Math.Max(0, columns - 1) * pad.Width + border.Width,
                                rows * month.Height + Math.Max(0, rows - 1) * pad.Height + border.Height)
            End Function

            ''' <summary>How many months across and down fit in the size.</summary>
            Friend Sub GetMaxMonthSize(ByVal width As Integer, ByVal height As Integer, ByRef columns As Integer, ByRef rows As Integer)
                Dim month As Size = Me.MaxMonthAreaSize
                Dim pad As Size = Me.Owner.MonthPadding
                columns = Math.Max(0, (width + pad.Width) \ Math.Max(1, month.Width + pad.Width))
                rows = Math.Max(0, (height + pad.Height) \ Math.Max(1, month.Height + pad.Height))
            End Sub

            Friend ReadOnly Property TotalCalendarSize() As Size
                Get
                    Dim dims As Size = Me.Owner.MonthDimensionsResolved
                    Return Me.GetPotentialControlSize(dims.Width, dims.Height, Me.Owner.DayOfWeekDisplayStyle, ResizeMode.UseMonthDimensions, UIElementBorderStyle.None, UIElementBorderStyle.None)
                End Get
            End Property

            Friend Overridable ReadOnly Property SizeToShowAllMonths() As Size
                Get
                    Dim dims As Size = Me.Owner.MonthDimensionsResolved
                    Return Me.GetPotentialControlSize(dims.Width, dims.Height, Me.Owner.DayOfWeekDisplayStyle, ResizeMode.UseMonthDimensions, UIElementBorderStyle.Solid, UIElementBorderStyle.None)
                End Get
            End Property

        End Class

#End Region

#Region "Actions"

        Public Enum MonthCalendarAction
            FirstVisibleDay
            FirstVisibleDayKeepSelection
            LastVisibleDay
            LastVisibleDayKeepSelection
            FirstVisibleDayOfWeek
            FirstVisibleDayOfWeekKeepSelection
            LastVisibleDayOfWeek
            LastVisibleDayOfWeekKeepSelection
            FirstDayOfMonth
            FirstDayOfMonthKeepSelection
            LastDayOfMonth
            LastDayOfMonthKeepSelection
            NextDay
            NextDayKeepSelection
            PreviousDay
            PreviousDayKeepSelection
            SameDayInNextWeek
            SameDayInNextWeekKeepSelection
            SameDayInPreviousWeek
            SameDayInPreviousWeekKeepSelection
            SameDayInNextMonth
            SameDayInNextMonthKeepSelection
            SameDayInPreviousMonth
            SameDayInPreviousMonthKeepSelection
            ScrollNext
            ScrollPrevious
            ToggleDaySelection
            CloseMonthPopup
            NextControl
            PreviousControl
        End Enum

        ''' <summary>Moves the active day (and, unless the action keeps it, the selection) by the action; scrolls
        ''' the calendar so the new day shows. True when the action was carried out.</summary>
        Protected Function PerformCalendarAction(ByVal action As MonthCalendarAction, ByVal shift As Boolean, ByVal control As Boolean) As Boolean
            Dim info As UltraCalendarInfo = Me.CalendarInfo
            If info Is Nothing Then Return False
            Dim active As DateTime = If(info.ActiveDay Is Nothing, DateTime.Today, info.ActiveDay.Date)
            Dim target As DateTime = active
            Dim keep As Boolean = action.ToString().EndsWith("KeepSelection")
            Select Case action
                Case MonthCalendarAction.FirstVisibleDay, MonthCalendarAction.FirstVisibleDayKeepSelection
                    target = Me.FirstVisibleDate
                Case MonthCalendarAction.LastVisibleDay, MonthCalendarAction.LastVisibleDayKeepSelection
                    target = Me.LastVisibleDate
                Case MonthCalendarAction.FirstVisibleDayOfWeek, MonthCalendarAction.FirstVisibleDayOfWeekKeepSelection
                    target = active.AddDays(-((7 + active.DayOfWeek - Me.MonthSizeInfo.FirstVisibleDayOfWeek) Mod 7))
                Case MonthCalendarAction.LastVisibleDayOfWeek, MonthCalendarAction.LastVisibleDayOfWeekKeepSelection
                    target = active.AddDays(6 - ((7 + active.DayOfWeek - Me.MonthSizeInfo.FirstVisibleDayOfWeek) Mod 7))
                Case MonthCalendarAction.FirstDayOfMonth, MonthCalendarAction.FirstDayOfMonthKeepSelection
                    target = New DateTime(active.Year, active.Month, 1)
                Case MonthCalendarAction.LastDayOfMonth, MonthCalendarAction.LastDayOfMonthKeepSelection
                    target = New DateTime(active.Year, active.Month, DateTime.DaysInMonth(active.Year, active.Month))
                Case MonthCalendarAction.NextDay, MonthCalendarAction.NextDayKeepSelection
                    target = active.AddDays(1)
                Case MonthCalendarAction.PreviousDay, MonthCalendarAction.PreviousDayKeepSelection
                    target = active.AddDays(-1)
                Case MonthCalendarAction.SameDayInNextWeek, MonthCalendarAction.SameDayInNextWeekKeepSelection
                    target = active.AddDays(7)
                Case MonthCalendarAction.SameDayInPreviousWeek, MonthCalendarAction.SameDayInPreviousWeekKeepSelection
                    target = active.AddDays(-7)
                Case MonthCalendarAction.SameDayInNextMonth, MonthCalendarAction.SameDayInNextMonthKeepSelection
                    target = active.AddMonths(1)
                Case MonthCalendarAction.SameDayInPreviousMonth, MonthCalendarAction.SameDayInPreviousMonthKeepSelection
                    target = active.AddMonths(-1)
                Case MonthCalendarAction.ScrollNext
                    Me.InternalScroll(1)
                    Return True
                Case MonthCalendarAction.ScrollPrevious
                    Me.InternalScroll(-1)
                    Return True
                Case MonthCalendarAction.ToggleDaySelection
                    Dim day As Day = info.GetDay(active, True)
                    Me.SelectItem(day, False, Not info.SelectedDateRanges.Exists(active))
                    Return True
                Case MonthCalendarAction.CloseMonthPopup
                    Me.CloseMonthPopup()
                    Return True
                Case MonthCalendarAction.NextControl, MonthCalendarAction.PreviousControl
                    Dim form As Form = Me.FindForm()
                    If form Is Nothing Then Return False
                    Return form.SelectNextControl(Me, action = MonthCalendarAction.NextControl, True, True, True)
            End Select
            If target < info.MinDate OrElse target > info.MaxDate Then Return False
            Dim targetDay As Day = info.GetDay(target, True)
            If Not keep AndAlso shift AndAlso (Me.SelectTypeDay = SelectType.Extended OrElse Me.SelectTypeDay = SelectType.ExtendedAutoDrag) Then
                ' Shift extends the selection from the pivot day (the active day when there is none), which stays the pivot.
                Dim pivot As Day = If(TryCast(Me.PivotItem, Day), info.GetDay(active, True))
                Me.SelectItem(pivot, True, True)
                Me.SelectedDateRanges.Add(If(pivot.Date < target, pivot.Date, target), If(pivot.Date < target, target, pivot.Date))
            ElseIf Not keep AndAlso Me.SelectTypeDay <> SelectType.None Then
                Me.SelectItem(targetDay, True, True)
            End If
            info.ActiveDay = targetDay
            Me.InternalEnsureVisible(targetDay.Month)
            Return True
        End Function

#End Region

#Region "Settings"

        Private _allowMonthPopup As Boolean = True
        Private _allowMonthSelection As Boolean = True
        Private _allowWeekSelection As Boolean = True
        Private _borderStyleCalendar As UIElementBorderStyle = UIElementBorderStyle.Default
        Private _borderStyleDay As UIElementBorderStyle = UIElementBorderStyle.Default
        Private _borderStyleMonthHeader As UIElementBorderStyle = UIElementBorderStyle.Default
        Private _buttonStyle As UIElementButtonStyle = UIElementButtonStyle.Default
        Private _dayDisplayStyle As DayDisplayStyle = DayDisplayStyle.Text
        Private _dayOfWeekCaptionStyle As DayOfWeekCaptionStyle = DayOfWeekCaptionStyle.ShortDescription
        Private _dayOfWeekDisplayStyle As DayOfWeekDisplayStyle = DayOfWeekDisplayStyle.AllMonths
        Private _minimumDaySize As Size = Size.Empty
        Private _monthDimensions As Size = Size.Empty
        Private _monthHeaderCaptionStyle As MonthHeaderCaptionStyle = MonthHeaderCaptionStyle.LongDescriptionWithYear
        Private _monthHeadersVisible As Boolean = True
        Private _monthOrientation As MonthOrientation = MonthOrientation.Horizontal
        Private _monthPadding As New Size(6, 6)
        Private _overrideFontSettings As Boolean
        Private _placeHoldersVisible As Boolean = True
        Private _scrollButtonsVisible As Boolean = True
        Private _trailingDaysVisible As Boolean = True
        Private _useAlternateMonthAppearances As Boolean
        Private _useCalendarBorderStyle As Boolean
        Private _weekNumbersVisible As Boolean
        Friend resizeModeValue As ResizeMode = ResizeMode.BaseOnControlSize
        Friend AccessibilityNotifyReorder As Boolean
        Friend PivotItem As ISelectableItem
        Friend SelectionStrategy As ISelectionStrategy
        Friend MonthCalendarControl As UltraMonthViewMultiBase
        Private _sizeInfo As MetricInfo
        Private _visibleMonths As MonthViewMulti.VisibleMonths
        Private _firstMonth As Month
        Private _monthPopup As MonthViewMulti.UltraMonthPopupControl
        Private _dayToolTip As ToolTip
        Private _monthPopupAppearance As AppearanceHolder
        Private _scrollButtonAppearance As AppearanceHolder

        Private Sub Changed()
            Me.MetricsChanged()
        End Sub

        Public Property AllowMonthPopup() As Boolean
            Get
                Return Me._allowMonthPopup
            End Get
            Set(ByVal value As Boolean)
                Me._allowMonthPopup = value
            End Set
        End Property

        Public Property AllowMonthSelection() As Boolean
            Get
                Return Me._allowMonthSelection
            End Get
            Set(ByVal value As Boolean)
                Me._allowMonthSelection = value
            End Set
        End Property

        Public Property AllowWeekSelection() As Boolean
            Get
                Return Me._allowWeekSelection
            End Get
            Set(ByVal value As Boolean)
                Me._allowWeekSelection = value
            End Set
        End Property

        Public Property BorderStyleCalendar() As UIElementBorderStyle
            Get
                Return Me._borderStyleCalendar
            End Get
            Set(ByVal value As UIElementBorderStyle)
                Me._borderStyleCalendar = value
                Me.Changed()
            End Set
        End Property

        Friend ReadOnly Property BorderStyleCalendarResolved() As UIElementBorderStyle
            Get
                If Me._borderStyleCalendar = UIElementBorderStyle.Default Then Return UIElementBorderStyle.None
                Return Me._borderStyleCalendar
            End Get
        End Property

        Public Property BorderStyleDay() As UIElementBorderStyle
            Get
                Return Me._borderStyleDay
            End Get
            Set(ByVal value As UIElementBorderStyle)
                Me._borderStyleDay = value
                Me.DirtyCalendarElements()
            End Set
        End Property

        Friend ReadOnly Property BorderStyleDayResolved() As UIElementBorderStyle
            Get
                If Me._borderStyleDay = UIElementBorderStyle.Default Then Return UIElementBorderStyle.None
                Return Me._borderStyleDay
            End Get
        End Property

        Public Property BorderStyleMonthHeader() As UIElementBorderStyle
            Get
                Return Me._borderStyleMonthHeader
            End Get
            Set(ByVal value As UIElementBorderStyle)
                Me._borderStyleMonthHeader = value
                Me.DirtyCalendarElements()
            End Set
        End Property

        Friend ReadOnly Property BorderStyleMonthHeaderResolved() As UIElementBorderStyle
            Get
                If Me._borderStyleMonthHeader = UIElementBorderStyle.Default Then Return UIElementBorderStyle.None
                Return Me._borderStyleMonthHeader
            End Get
        End Property

        Friend ReadOnly Property BorderStyleMonthPopupResolved() As UIElementBorderStyle
            Get
                Return UIElementBorderStyle.Solid
            End Get
        End Property

        Public Property ButtonStyle() As UIElementButtonStyle
            Get
                Return Me._buttonStyle
            End Get
            Set(ByVal value As UIElementButtonStyle)
                Me._buttonStyle = value
                Me.DirtyCalendarElements()
            End Set
        End Property

        Public Property DayDisplayStyle() As DayDisplayStyle
            Get
                Return Me._dayDisplayStyle
            End Get
            Set(ByVal value As DayDisplayStyle)
                Me._dayDisplayStyle = value
                Me.DirtyCalendarElements()
            End Set
        End Property

        Public Property DayOfWeekCaptionStyle() As DayOfWeekCaptionStyle
            Get
                Return Me._dayOfWeekCaptionStyle
            End Get
            Set(ByVal value As DayOfWeekCaptionStyle)
                Me._dayOfWeekCaptionStyle = value
                Me.DirtyCalendarElements()
            End Set
        End Property

        Public Property DayOfWeekDisplayStyle() As DayOfWeekDisplayStyle
            Get
                Return Me._dayOfWeekDisplayStyle
            End Get
            Set(ByVal value As DayOfWeekDisplayStyle)
                Me._dayOfWeekDisplayStyle = value
                Me.Changed()
            End Set
        End Property

        Public Property MinimumDaySize() As Size
            Get
                Return Me._minimumDaySize
            End Get
            Set(ByVal value As Size)
                Me._minimumDaySize = value
                Me.Changed()
            End Set
        End Property

        ''' <summary>How many months across and down; (0, 0) lets the control's size decide.</summary>
        Public Property MonthDimensions() As Size
            Get
                Return Me._monthDimensions
            End Get
            Set(ByVal value As Size)
                If value.Width < 0 OrElse value.Height < 0 Then Throw New ArgumentOutOfRangeException("MonthDimensions")
                Me._monthDimensions = value
                Me.ResetVisibleMonths()
                Me.Changed()
            End Set
        End Property

        Friend Sub ResetMonthDimensions(ByVal size As Size)
            Me._monthDimensions = size
            Me.ResetVisibleMonths()
        End Sub

        ''' <summary>The months across and down in effect: the set dimensions, else as many as the control holds
        ''' (at least one).</summary>
        Friend ReadOnly Property MonthDimensionsResolved() As Size
            Get
                If Me._monthDimensions.Width > 0 AndAlso Me._monthDimensions.Height > 0 Then Return Me._monthDimensions
                Dim cols, rows As Integer
                Me.MonthSizeInfo.GetMaxMonthSize(Me.ClientSize.Width, Me.ClientSize.Height, cols, rows)
                Return New Size(Math.Max(1, cols), Math.Max(1, rows))
            End Get
        End Property

        Public Property MonthHeaderCaptionStyle() As MonthHeaderCaptionStyle
            Get
                Return Me._monthHeaderCaptionStyle
            End Get
            Set(ByVal value As MonthHeaderCaptionStyle)
                Me._monthHeaderCaptionStyle = value
                Me.DirtyCalendarElements()
            End Set
        End Property

        Public Property MonthHeadersVisible() As Boolean
            Get
                Return Me._monthHeadersVisible
            End Get
            Set(ByVal value As Boolean)
                Me._monthHeadersVisible = value
                Me.Changed()
            End Set
        End Property

        Public Property MonthOrientation() As MonthOrientation
            Get
                Return Me._monthOrientation
            End Get
            Set(ByVal value As MonthOrientation)
                Me._monthOrientation = value
                Me.ResetVisibleMonths()
                Me.DirtyCalendarElements()
            End Set
        End Property

        Public Property MonthPadding() As Size
            Get
                Return Me._monthPadding
            End Get
            Set(ByVal value As Size)
                Me._monthPadding = value
                Me.Changed()
            End Set
        End Property

        ' The space around a month header's caption (the print document sets none).
        Friend _monthHeaderPadding As New Size(4, 2)

        Friend Property MonthHeaderPadding() As Size
            Get
                Return Me._monthHeaderPadding
            End Get
            Set(ByVal value As Size)
                If value = Me._monthHeaderPadding Then Return
                Me._monthHeaderPadding = value
                Me.Changed()
            End Set
        End Property

        Public Property OverrideFontSettings() As Boolean
            Get
                Return Me._overrideFontSettings
            End Get
            Set(ByVal value As Boolean)
                Me._overrideFontSettings = value
                Me.DirtyCalendarElements()
            End Set
        End Property

        Public Property PlaceHoldersVisible() As Boolean
            Get
                Return Me._placeHoldersVisible
            End Get
            Set(ByVal value As Boolean)
                Me._placeHoldersVisible = value
                Me.DirtyCalendarElements()
            End Set
        End Property

        Public Property ScrollButtonsVisible() As Boolean
            Get
                Return Me._scrollButtonsVisible
            End Get
            Set(ByVal value As Boolean)
                Me._scrollButtonsVisible = value
                Me.DirtyCalendarElements()
            End Set
        End Property

        Public Property TrailingDaysVisible() As Boolean
            Get
                Return Me._trailingDaysVisible
            End Get
            Set(ByVal value As Boolean)
                Me._trailingDaysVisible = value
                Me.DirtyCalendarElements()
            End Set
        End Property

        Public Property UseAlternateMonthAppearances() As Boolean
            Get
                Return Me._useAlternateMonthAppearances
            End Get
            Set(ByVal value As Boolean)
                Me._useAlternateMonthAppearances = value
                Me.DirtyCalendarElements()
            End Set
        End Property

        Public Property UseCalendarBorderStyle() As Boolean
            Get
                Return Me._useCalendarBorderStyle
            End Get
            Set(ByVal value As Boolean)
                Me._useCalendarBorderStyle = value
                Me.DirtyCalendarElements()
            End Set
        End Property

        Public Property WeekNumbersVisible() As Boolean
            Get
                Return Me._weekNumbersVisible
            End Get
            Set(ByVal value As Boolean)
                Me._weekNumbersVisible = value
                Me.Changed()
            End Set
        End Property

        Friend ReadOnly Property MonthSizeInfo() As MetricInfo
            Get
                If Me._sizeInfo Is Nothing Then Me._sizeInfo = Me.CreateMetricInfo()
                Return Me._sizeInfo
            End Get
        End Property

        Protected Overridable Function CreateMetricInfo() As MetricInfo
            Return New MetricInfo(Me)
        End Function

#End Region

#Region "Months"

        ''' <summary>The months the calendar shows, from the first month on.</summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property VisibleMonths() As MonthViewMulti.VisibleMonths
            Get
                If Me._visibleMonths Is Nothing Then
                    Me._visibleMonths = New MonthViewMulti.VisibleMonths(Me)
                    Me._visibleMonths.Reset()
                End If
                Return Me._visibleMonths
            End Get
        End Property

        Private Sub ResetVisibleMonths()
            If Me._visibleMonths IsNot Nothing Then Me._visibleMonths.Reset()
        End Sub

        ''' <summary>The first month shown (the active day's month until scrolled).</summary>
        Friend Property FirstMonth() As Month
            Get
                If Me._firstMonth Is Nothing AndAlso Me.CalendarInfo IsNot Nothing Then
                    Dim d As DateTime = If(Me.CalendarInfo.ActiveDay Is Nothing, DateTime.Today, Me.CalendarInfo.ActiveDay.Date)
                    Me._firstMonth = Me.CalendarInfo.GetMonth(d)
                End If
                Return Me._firstMonth
            End Get
            Set(ByVal value As Month)
                Me._firstMonth = value
                Me.ResetVisibleMonths()
                Me.DirtyCalendarElements()
            End Set
        End Property

        Private ReadOnly Property FirstVisibleDate() As DateTime
            Get
                Dim m As Month = Me.FirstMonth
                Return New DateTime(m.Year.YearNumber, m.MonthNumber, 1)
            End Get
        End Property

        Private ReadOnly Property LastVisibleDate() As DateTime
            Get
                Dim dims As Size = Me.MonthDimensionsResolved
                Return Me.FirstVisibleDate.AddMonths(dims.Width * dims.Height).AddDays(-1)
            End Get
        End Property

        ''' <summary>Scrolls the months by the number given (negative scrolls back), within the calendar's dates.</summary>
        Friend Sub InternalScroll(ByVal numberOfMonths As Integer)
            If Me.CalendarInfo Is Nothing OrElse numberOfMonths = 0 Then Return
            Dim first As DateTime = Me.FirstVisibleDate.AddMonths(numberOfMonths)
            If first < New DateTime(Me.CalendarInfo.MinDate.Year, Me.CalendarInfo.MinDate.Month, 1) Then Return
            If first > Me.CalendarInfo.MaxDate Then Return
            Dim args As New BeforeMonthScrollEventArgs(Me.CalendarInfo.GetMonth(first))
            Me.OnBeforeMonthScroll(args)
            If args.Cancel Then Return
            Me.FirstMonth = Me.CalendarInfo.GetMonth(first)
            Me.OnAfterMonthScroll(EventArgs.Empty)
        End Sub

        Friend Sub ScrollMonths(ByVal direction As ScrollButton)
            Dim dims As Size = Me.MonthDimensionsResolved
            Dim count As Integer = Math.Max(1, dims.Width * dims.Height)
            If direction = ScrollButton.Left OrElse direction = ScrollButton.Up Then count = -count
            Me.InternalScroll(count)
        End Sub

        Friend Function CanScroll(ByVal direction As ScrollButton) As Boolean
            If Me.CalendarInfo Is Nothing Then Return False
            If direction = ScrollButton.Left OrElse direction = ScrollButton.Up Then
                Return Me.FirstVisibleDate > Me.CalendarInfo.MinDate
            End If
            Return Me.LastVisibleDate < Me.CalendarInfo.MaxDate
        End Function

        ''' <summary>Scrolls so the month is in view (as the first month when it is outside).</summary>
        Friend Sub InternalEnsureVisible(ByVal month As Month)
            If month Is Nothing Then Return
            Dim d As New DateTime(month.Year.YearNumber, month.MonthNumber, 1)
            If d >= Me.FirstVisibleDate AndAlso d <= Me.LastVisibleDate Then Return
            If d < Me.FirstVisibleDate Then
                Me.FirstMonth = month
            Else
                Dim dims As Size = Me.MonthDimensionsResolved
                Me.FirstMonth = Me.CalendarInfo.GetMonth(d.AddMonths(1 - dims.Width * dims.Height))
            End If
        End Sub

        Friend Sub FireOnVisibleMonthsChanged()
            Me.OnVisibleMonthsChanged(EventArgs.Empty)
        End Sub

        Friend ReadOnly Property AreSelectedDaysInView() As Boolean
            Get
                If Me.CalendarInfo Is Nothing Then Return False
                For Each r As DateRange In Me.CalendarInfo.SelectedDateRanges
                    If r.EndDate >= Me.FirstVisibleDate AndAlso r.StartDate <= Me.LastVisibleDate Then Return True
                Next
                Return False
            End Get
        End Property

        ''' <summary>The day under the point: the day element's date found among the calendar's elements.</summary>
        Protected Function InternalGetDayFromPoint(ByVal point As Point, ByVal controlElement As UIElement) As Day
            If controlElement Is Nothing OrElse Me.CalendarInfo Is Nothing Then Return Nothing
            Dim element As UIElement = controlElement.ElementFromPoint(point)
            While element IsNot Nothing
                Dim dayElement As MonthViewMulti.DayUIElement = TryCast(element, MonthViewMulti.DayUIElement)
                If dayElement IsNot Nothing Then Return Me.CalendarInfo.GetDay(dayElement.Date, True)
                element = element.Parent
            End While
            Return Nothing
        End Function

#End Region

#Region "Selection"

        ''' <summary>Selects the day (or a week's or month's days), replacing the selection unless asked not to.</summary>
        Friend Sub SelectItem(ByVal item As ISelectableItem, ByVal clearExistingSelection As Boolean, Optional ByVal selected As Boolean = True)
            If Me.CalendarInfo Is Nothing OrElse item Is Nothing Then Return
            Dim first, last As DateTime
            If TypeOf item Is Day Then
                first = CType(item, Day).Date
                last = first
            ElseIf TypeOf item Is Week Then
                first = CType(item, Week).FirstDate.Date
                last = CType(item, Week).LastDate.Date
            ElseIf TypeOf item Is Month Then
                Dim m As Month = CType(item, Month)
                first = New DateTime(m.Year.YearNumber, m.MonthNumber, 1)
                last = first.AddMonths(1).AddDays(-1)
            Else
                Return
            End If
            Dim ranges As SelectedDateRanges = Me.SelectedDateRanges
            If clearExistingSelection Then ranges.Clear()
            If selected Then
                ranges.Add(first, last)
            Else
                ranges.Remove(first, last)
            End If
            Me.PivotItem = item
            Me.DirtyCalendarElements()
        End Sub

#End Region

#Region "Month popup and tool tips"

        Friend Sub ShowMonthPopup(ByVal month As MonthViewMulti.VisibleMonth, ByVal element As UIElement)
            If Not Me._allowMonthPopup Then Return
            Dim args As New BeforeDisplayMonthPopupEventArgs(month.Month)
            Me.OnBeforeDisplayMonthPopup(args)
            If args.Cancel Then Return
            If Me._monthPopup Is Nothing Then Me._monthPopup = New MonthViewMulti.UltraMonthPopupControl(Me)
            Me._monthPopup.ShowPopup()
            Me.OnAfterDisplayMonthPopup(New AfterDisplayMonthPopupEventArgs(month.Month, Me.FirstMonth))
        End Sub

        Friend Sub CloseMonthPopup()
            If Me._monthPopup IsNot Nothing Then Me._monthPopup.ClosePopup()
        End Sub

        Friend Sub DisplayDayToolTip(ByVal [date] As DateTime)
            Dim e As New DayToolTipEventArgs([date], [date].ToString("D"), Me)
            Me.OnBeforeDisplayDayToolTip(e)
            If e.Cancel Then Return
            If Me._dayToolTip Is Nothing Then Me._dayToolTip = New ToolTip(Me)
            Me._dayToolTip.ToolTipText = e.ToolTip
            Me._dayToolTip.Show(Cursor.Position)
        End Sub

        Friend Sub HideDayToolTip()
            If Me._dayToolTip IsNot Nothing Then Me._dayToolTip.Hide()
        End Sub

#End Region

#Region "Captions"

        Friend Function GetDayOfWeekCaption(ByVal dayOfWeek As DayOfWeek) As String
            If dayOfWeek Is Nothing Then Return String.Empty
            Select Case Me._dayOfWeekCaptionStyle
                Case DayOfWeekCaptionStyle.LongDescription
                    Return dayOfWeek.LongDescriptionResolved
                Case DayOfWeekCaptionStyle.FirstLetter
                    Return dayOfWeek.ShortDescriptionResolved.Substring(0, Math.Min(1, dayOfWeek.ShortDescriptionResolved.Length))
                Case Else
                    Return dayOfWeek.ShortDescriptionResolved
            End Select
        End Function

        Friend Function GetMonthCaption(ByVal month As MonthOfYear, ByVal year As Integer) As String
            If month Is Nothing Then Return year.ToString()
            If Me._monthHeaderCaptionStyle = MonthHeaderCaptionStyle.ShortDescriptionWithYear Then Return month.ShortDescriptionResolved & " " & year.ToString()
            Return month.LongDescriptionResolved & " " & year.ToString()
        End Function

#End Region

#Region "Appearances"

        Friend ReadOnly Property HasMonthPopupAppearance() As Boolean
            Get
                Return Me._monthPopupAppearance IsNot Nothing AndAlso Me._monthPopupAppearance.HasAppearance
            End Get
        End Property

        Friend ReadOnly Property MonthPopupRootAppearance() As Appearance
            Get
                If Me._monthPopupAppearance Is Nothing Then Return Nothing
                Return Me._monthPopupAppearance.RootAppearance
            End Get
        End Property

        Friend ReadOnly Property HasScrollButtonAppearance() As Boolean
            Get
                Return Me._scrollButtonAppearance IsNot Nothing AndAlso Me._scrollButtonAppearance.HasAppearance
            End Get
        End Property

        Friend ReadOnly Property ScrollButtonRootAppearance() As Appearance
            Get
                If Me._scrollButtonAppearance Is Nothing Then Return Nothing
                Return Me._scrollButtonAppearance.RootAppearance
            End Get
        End Property

        Private Sub FillDefaults(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal back As Color, ByVal fore As Color)
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 Then
                appearance.BackColor = back
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If
            If (requestedProps And AppearancePropFlags.ForeColor) <> 0 Then
                appearance.ForeColor = fore
                requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
            End If
            If (requestedProps And AppearancePropFlags.FontData) <> 0 Then
                appearance.FontData.Name = Me.Font.Name
                appearance.FontData.SizeInPoints = Me.Font.SizeInPoints
                requestedProps = requestedProps And Not AppearancePropFlags.FontData
            End If
            If (requestedProps And AppearancePropFlags.BorderColor) <> 0 Then
                appearance.BorderColor = SystemColors.ControlDark
                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
            End If
        End Sub

        ''' <summary>A day: selected or active first, then the look's, then the window colours (trailing days grey).</summary>
        Friend Sub ResolveDayAppearance(ByVal [date] As DateTime, ByVal month As MonthViewMulti.VisibleMonth, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal printing As Boolean)
            Dim info As UltraCalendarInfo = Me.CalendarInfo
            Dim selected As Boolean = info IsNot Nothing AndAlso Me.SelectedDateRanges.Exists([date])
            Dim active As Boolean = info IsNot Nothing AndAlso info.ActiveDay IsNot Nothing AndAlso info.ActiveDay.Date.Date = [date].Date
            Dim trailing As Boolean = month IsNot Nothing AndAlso ([date].Month <> month.Month.MonthNumber)
            If Me.CalendarLook IsNot Nothing Then Me.CalendarLook.ResolveDayAppearance([date], appearance, requestedProps, selected, active, trailing, False, info)
            If [date].Date = DateTime.Today AndAlso (requestedProps And AppearancePropFlags.BorderColor) <> 0 Then
                appearance.BorderColor = Me.TodayBorderColor
                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
            End If
            Me.FillDefaults(appearance, requestedProps, SystemColors.Window, If(trailing, SystemColors.GrayText, SystemColors.WindowText))
        End Sub

        Friend Sub ResolveDayOfWeekHeaderAppearance(ByVal dayOfWeek As DayOfWeekEnum, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal printing As Boolean)
            If Me.CalendarLook IsNot Nothing Then Me.CalendarLook.ResolveDayOfWeekHeaderAppearance(dayOfWeek, appearance, requestedProps)
            Me.FillDefaults(appearance, requestedProps, SystemColors.Window, SystemColors.WindowText)
        End Sub

        Friend Sub ResolveMonthAppearance(ByVal month As MonthViewMulti.VisibleMonth, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Me.FillDefaults(appearance, requestedProps, SystemColors.Window, SystemColors.WindowText)
        End Sub

        Friend Sub ResolveMonthHeaderAppearance(ByVal month As MonthViewMulti.VisibleMonth, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal printing As Boolean)
            Me.FillDefaults(appearance, requestedProps, SystemColors.ActiveCaption, SystemColors.ActiveCaptionText)
        End Sub

        Friend Sub ResolveWeekAppearance(ByVal week As Week, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If Me.CalendarLook IsNot Nothing AndAlso week IsNot Nothing Then Me.CalendarLook.ResolveWeekAppearance(week.WeekNumber, week.Year.YearNumber, appearance, requestedProps)
            Me.FillDefaults(appearance, requestedProps, SystemColors.Window, SystemColors.WindowText)
        End Sub

        Friend Sub ResolveWeekHeaderAppearance(ByVal week As Week, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal printing As Boolean)
            If Me.CalendarLook IsNot Nothing AndAlso week IsNot Nothing Then Me.CalendarLook.ResolveWeekHeaderAppearance(week.WeekNumber, week.Year.YearNumber, appearance, requestedProps)
            Me.FillDefaults(appearance, requestedProps, SystemColors.Window, SystemColors.GrayText)
        End Sub

        Friend Sub ResolveScrollButtonAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If Me.HasScrollButtonAppearance Then Me._scrollButtonAppearance.Appearance.MergeData(appearance, requestedProps)
            Me.FillDefaults(appearance, requestedProps, SystemColors.Control, SystemColors.ControlText)
        End Sub

        Friend Sub ResolveMonthPopupAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If Me.HasMonthPopupAppearance Then Me._monthPopupAppearance.Appearance.MergeData(appearance, requestedProps)
            Me.FillDefaults(appearance, requestedProps, SystemColors.Window, SystemColors.WindowText)
        End Sub

#End Region

#Region "Accessibility"

        Friend Sub AccessibilityNotifyClientsInternal(ByVal accEvent As AccessibleEvents, ByVal childID As Integer)
            Me.AccessibilityNotifyClients(accEvent, childID)
        End Sub

        Private Function FindScrollButton(ByVal direction As ScrollButton) As UIElement
            Dim element As ControlUIElementBase = Me.CalendarControlUIElement()
            If element Is Nothing Then Return Nothing
            For Each child As UIElement In element.ChildElements
                Dim button As MonthViewMulti.MonthScrollButtonUIElement = TryCast(child, MonthViewMulti.MonthScrollButtonUIElement)
                If button IsNot Nothing AndAlso button.ScrollButtonType = direction Then Return button
            Next
            Return Nothing
        End Function

        Friend Function GetMonthScrollButtonAccessibleObject(ByVal direction As ScrollButton) As AccessibleObject
            Dim element As UIElement = Me.FindScrollButton(direction)
            If element Is Nothing Then Return Nothing
            Return element.AccessibilityInstance
        End Function

        Friend ReadOnly Property LeftMonthScrollButtonAccessibleObject() As AccessibleObject
            Get
                Return Me.GetMonthScrollButtonAccessibleObject(ScrollButton.Left)
            End Get
        End Property

        Friend ReadOnly Property RightMonthScrollButtonAccessibleObject() As AccessibleObject
            Get
                Return Me.GetMonthScrollButtonAccessibleObject(ScrollButton.Right)
            End Get
        End Property

        Friend Function GetScrollButtonPreviousAccessibleObject() As AccessibleObject
            Return Me.LeftMonthScrollButtonAccessibleObject
        End Function

        Friend Function GetMonthNextAccessibleObject() As AccessibleObject
            Return Me.RightMonthScrollButtonAccessibleObject
        End Function

        Friend Function GetMonthDownAccessibleObject() As AccessibleObject
            Return Me.RightMonthScrollButtonAccessibleObject
        End Function

        Friend ReadOnly Property ActiveDayAccessibleObject() As AccessibleObject
            Get
                Dim element As ControlUIElementBase = Me.CalendarControlUIElement()
                If element Is Nothing OrElse Me.CalendarInfo Is Nothing OrElse Me.CalendarInfo.ActiveDay Is Nothing Then Return Nothing
                Dim dayElement As UIElement = element.GetDescendant(GetType(MonthViewMulti.DayUIElement), Me.CalendarInfo.ActiveDay)
                If dayElement Is Nothing Then Return Nothing
                Return dayElement.AccessibilityInstance
            End Get
        End Property

#End Region

    End Class

End Namespace

Namespace Infragistics.Win.UltraWinSchedule

    Partial Public MustInherit Class UltraMonthViewMultiBase

        ''' <summary>The first day of the month count months after month/year (before it when count is negative), kept within the calendar's dates.</summary>
        Friend Function AddMonths(ByVal month As Integer, ByVal year As Integer, ByVal count As Integer) As DateTime
            Dim index As Integer = year * 12 + (month - 1) + count
            Dim minIndex As Integer = DateTime.MinValue.Year * 12
            Dim maxIndex As Integer = DateTime.MaxValue.Year * 12 + 11
            If index < minIndex Then index = minIndex
            If index > maxIndex Then index = maxIndex
            Return New DateTime(index \ 12, (index Mod 12) + 1, 1)
        End Function


        ''' <summary>The accessible object of one of the calendar's elements (a day, week, month or scroll button).</summary>
        Friend Overloads Function CreateAccessibilityInstance(ByVal relatedObject As Object) As AccessibleObject
            If TypeOf relatedObject Is MonthViewMulti.DayUIElement Then Return New MonthViewMulti.DayUIElement.DayAccessibleObject(CType(relatedObject, MonthViewMulti.DayUIElement)).AccessibleObject
            If TypeOf relatedObject Is MonthViewMulti.WeekUIElement Then Return New MonthViewMulti.WeekUIElement.WeekAccessibleObject(CType(relatedObject, MonthViewMulti.WeekUIElement)).AccessibleObject
            If TypeOf relatedObject Is MonthViewMulti.MonthUIElement Then Return New MonthViewMulti.MonthUIElement.MonthAccessibleObject(CType(relatedObject, MonthViewMulti.MonthUIElement)).AccessibleObject
            If TypeOf relatedObject Is MonthViewMulti.MonthScrollButtonUIElement Then Return New MonthViewMulti.MonthScrollButtonUIElement.MonthScrollButtonAccessibleObject(CType(relatedObject, MonthViewMulti.MonthScrollButtonUIElement)).AccessibleObject
            Return Nothing
        End Function

    End Class

End Namespace
