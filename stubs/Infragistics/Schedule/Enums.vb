' Stand-in for the control vendor's schedule enums (Infragistics.Win.UltraWinSchedule), which are not in the code
' base. Written from the callers in UltraWinSchedule; only the members they use.

Namespace Infragistics.Win.UltraWinSchedule

    Public Enum SelectType
        [Default]
        None
        [Single]
        SingleAutoDrag
        Extended
        ExtendedAutoDrag
    End Enum

    Public Enum ShowEditorButtons
        [Default]
        Never
        ActiveAndMouseOver
        Always
    End Enum

    <Flags()> Public Enum UltraDayViewState As Long
        [Default] = &H1L
        None = 0
        ActiveOwnerLocked = &H2L
        AppointmentInEdit = &H4L
        AppointmentsSelected = &H8L
        AutoAppointmentCreate = &H10L
        DraggingAppointments = &H20L
        Grouping = &H40L
        NextDayIsInMinMaxRange = &H80L
        PreviousDayIsInMinMaxRange = &H100L
        ResizingAppointment = &H200L
        SelectingTimeSlots = &H400L
        TimeSlotSelected = &H800L
        VisibleDaySelected = &H1000L
    End Enum

    <Flags()> Public Enum RecurrencePatternDaysOfWeek
        None=0
        Sunday=1
        Monday=2
        Tuesday=4
        Wednesday=8
        Thursday=16
        Friday=32
        Saturday=64
        AllWeekdays=62
        AllWeekendDays=65
        All=127
    End Enum

    <Flags()> Public Enum CalendarInfoCategories
        None = 0
        AppearancesCollection = 1
        Appointments = 2
        DaysOfMonth = 4
        DaysOfWeek = 8
        DaysOfYear = 16
        General = 32
        Holidays = 64
        MonthsOfYear = 128
        Notes = 256
        Owners = 512
        WeeksOfYear = 1024
        Years = 2048
    End Enum

    <Flags()> Public Enum CalendarLookCategories
        None = 0
    End Enum

    <Flags()> Public Enum CalendarInfoEventGroups
        AfterEvents = 1
        AllEvents = 3
        BeforeEvents = 2
    End Enum

    <Flags()> Public Enum CalendarComboEventGroups
        AfterEvents = 1
        AllEvents = 3
        BeforeEvents = 2
    End Enum

    <Flags()> Public Enum CalendarLookEventGroups
        AfterEvents = 1
        AllEvents = 3
        BeforeEvents = 2
    End Enum

    <Flags()> Public Enum MonthViewMultiEventGroups
        AfterEvents = 1
        AllEvents = 3
        BeforeEvents = 2
    End Enum

    Public Enum ActivityTypeEnum
        Appointment
        Note
    End Enum

    Public Enum AppointmentActionType
        ExecuteProgram
    End Enum

    Public Enum AppointmentsDataBindingPropertyId
        AllDayEventMember
        AllPropertiesMember
        DataKeyMember
        DescriptionMember
        EndDateTimeMember
        OriginalStartDateTimeMember
        OwnerKeyMember
        RecurrenceIdMember
        RecurrenceMember
        ReminderEnabledMember
        ReminderIntervalMember
        ReminderUnitsMember
        StartDateTimeMember
        SubjectMember
    End Enum

    Public Enum CalendarComboEventIds
        BeforeDropDown
        AfterDropDown
        AfterCloseUp
        ValueChanged
        BeforeMonthScroll
        BeforeDisplayMonthPopup
        AfterMonthScroll
        AfterDisplayMonthPopup
        BeforePerformAction
        AfterPerformAction
        BeforeDateButtonClick
        AfterDateButtonClick
        AfterEnterEditMode
        AfterExitEditMode
        BeforeExitEditMode
        AfterValueChanged
    End Enum

    Public Enum CalendarDetailsBreakMode
        None
    End Enum

    Public Enum CalendarInfoEventIds
        AfterActiveDayChanged
        BeforeActiveDayChanged
        CalendarInfoChanged
        InitializeDay
        InitializeWeek
        InitializeMonth
        InitializeYear
        BeforeSelectedDateRangeChange
        AfterSelectedDateRangeChange
        BeforeSelectedAppointmentsChange
        AfterSelectedAppointmentsChange
        BeforeSelectedNotesChange
        AfterSelectedNotesChange
        BeforeSelectedHolidaysChange
        AfterSelectedHolidaysChange
        BeforeAppointmentAdded
        AfterAppointmentAdded
        BeforeAppointmentRemoved
        AfterAppointmentRemoved
        BeforeNoteAdded
        AfterNoteAdded
        BeforeNoteRemoved
        AfterNoteRemoved
        BeforeHolidayAdded
        AfterHolidayAdded
        BeforeHolidayRemoved
        AfterHolidayRemoved
        BeforeDisplayAppointmentDialog
        AfterCloseAppointmentDialog
        BeforeDisplayReminderDialog
        AfterCloseReminderDialog
        BeforeInvokeAppointmentAction
        AfterInvokeAppointmentAction
        BeforeAlternateSelectedDateRangeChange
        AppointmentDataInitialized
        AppointmentDataError
        BeforeDisplayAppointmentRecurrenceDialog
        AfterCloseAppointmentRecurrenceDialog
        NoteDataInitialized
        NoteDataError
        BeforeRecurringAppointmentDeleted
        AfterRecurringAppointmentDeleted
        OwnerDataInitialized
        OwnerDataError
        ValidateAppointment
        AfterAlternateSelectedDateRangeChange
        ValidateAppointmentRecurrence
    End Enum

    Public Enum CalendarLookEventIds
        Invalidated
    End Enum

    Public Enum CalendarSectionStyle
        DayView
        MonthViewMulti
        MonthViewSingle
        WeekView
    End Enum

    ''' <summary>Which days a search for the closest selectable day may return: flags of the day itself, days after it and days before it.</summary>
    <Flags()> _
    Public Enum ClosestDayToReturn
        CurrentDay = 1
        After = 2
        Before = 4
        BeforeOrAfter = After Or Before
        OnOrAfter = CurrentDay Or After
        OnOrBefore = CurrentDay Or Before
        BeforeOnOrAfter = CurrentDay Or After Or Before
        ClosestDayInFuture = OnOrAfter
        ClosestDayInPast = OnOrBefore
    End Enum


    Public Enum DateButtonAction
        SelectDay
        UseAsDate
    End Enum

    Public Enum DateButtonType
        ActiveDay
        Custom
        MaxDate
        MinDate
        NullDate
        Today
    End Enum

    Public Enum DateHeaderCaptionStyle
        [Default]
        Primary
    End Enum

    Public Enum DateHeaderSection
        CalendarDetails
        Daily
        Monthly
        Weekly
        Yearly
    End Enum

    Public Enum DateSerializationMode
        SerializeDatesAsLocalTime
        SerializeDatesAsUniversalTime
    End Enum

    Public Enum DayDisplayStyleEnum
        Auto
        Automatic = Auto
        Custom
        Full
        Medium
        [Short]
    End Enum

    Public Enum DayOfWeekDisplayStyle
        None = 0
        AllMonths = 1
        FirstRow = 2
        ' The month area's layout names the header on every month this way.
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> AllRows = AllMonths
    End Enum

    Public Enum DaySizeAndPositionInfo
        BottomHalfOfRow
        Normal
        TopHalfOfRow
    End Enum

    Public Enum DayViewColumnScrolling
        [Default]
        None
        ColumnsAcrossGroups
        ColumnsAndGroupsSeparately
        ColumnsWithinGroups
        ColumnsWithinGroupsOnly
        GroupScrollButtonsOnly
        GroupScrollbarOnly
    End Enum

    Public Enum DayViewEventIds
        AfterActiveOwnerChanged
        AfterAppointmentEdited
        AfterAppointmentResized
        AfterAppointmentsDeleted
        AfterAppointmentsMoved
        AfterPerformAction
        AfterScroll
        AfterTimeSlotSelectionChanged
        AppointmentsDragComplete
        BeforeActiveOwnerChanged
        BeforeAppointmentEdited
        BeforeAppointmentResized
        BeforeAppointmentToolTipDisplayed
        BeforeAppointmentsDeleted
        BeforeAppointmentsMoved
        BeforePerformAction
        BeforeScroll
        BeforeTimeSlotSelectionChanged
        InitializeVisibleDay
    End Enum

    Public Enum DayViewGroupingStyle
        ' The callers use None and Disabled for the ungrouped view, so they name the same value as NoGrouping.
        NoGrouping = 0
        DateWithinOwner = 1
        OwnerWithinDate = 2
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> None = 0
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> Disabled = 0
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> Owner = 1
    End Enum

    Public Enum DisplayIntervalUnits
        Days
        Hours
        Minutes
        Months
    End Enum

    Public Enum MemoBreakMode
        NoExtraBreaks
    End Enum

    Public Enum MonthViewMultiEventIds
        BeforeDisplayDayToolTip
        BeforeMonthScroll
        AfterMonthScroll
        VisibleMonthsChanged
        BeforeDisplayMonthPopup
        AfterDisplayMonthPopup
        BeforeDisplayContextMenu
        AfterDisplayContextMenu
        BeforePerformAction
        AfterPerformAction
    End Enum

    Public Enum MonthlyLayoutStyle
        FiveWeeksPerPage
    End Enum

    Public Enum NotePropIds
        All
        DataKey
        [Date]
        Description
        OwnerKey
    End Enum

    Public Enum NotesDataBindingPropertyId
        AllPropertiesMember
        DataKeyMember
        DateMember
        DescriptionMember
        OwnerKeyMember
    End Enum

    Public Enum OwnerBindablePropIds
        All
        EmailAddress
        Key
        Name
        Visible
    End Enum

    Public Enum OwnersDataBindingPropertyId
        AllPropertiesMember
        BackingDataMember
        EmailAddressMember
        KeyMember
        NameMember
        VisibleMember
    End Enum

    Public Enum PropertyIds
        ActiveDay
        ActiveOwner
        AdditionalTimeZoneLabel
        AdditionalTimeZoneUtcOffset
        AdditionalTimeZoneVisible
        AllDayEventAppearance
        AllDayEventAreaAppearance
        AllDayEventMember
        AllPropertiesMember
        AllPropertiesMemberSerializationMode
        AllowAllDayEvents
        AllowColumnResizing
        AllowFocus
        AllowRecurringAppointments
        AlternateMonthAppearance
        AlternateMonthDayAppearance
        AlternateMonthHeaderAppearance
        AlternateSelectTypeDay
        AlternateSelectedDateRanges
        AlternateSelectedDays = AlternateSelectedDateRanges
        Appearance
        Appearances
        Appointment
        AppointmentActionsEnabled
        AppointmentAppearance
        AppointmentEditor
        AppointmentEditorControl
        AppointmentShadowVisible
        Appointments
        AutoAppointmentCreate
        AutoAppointmentDialog
        BindingContext
        BindingContextControl
        BorderStyle
        CalendarAlign
        CalendarDetailsBreakMode
        CalendarDetailsDescriptionAppearance
        CalendarDetailsHeaderAppearance
        CalendarInfo
        CalendarInfoStreamer
        CalendarLook
        CalendarLookStreamer
        ColumnScrolling
        Command
        CompressWeekends
        CreationFilter
        CurrentTimeIndicatorVisible
        CurrentTimeZoneLabel
        DataBindingsForAppointments
        DataBindingsForOwners
        DataKey
        DataKeyMember
        DataMember
        DataSource
        [Date]
        DateButton
        DateButtonAction
        DateButtonCaption
        DateButtonType
        DateHeaderAreaAppearance
        DateHeaderCaptionStyle
        DateHeaderDayAppearance
        DateMember
        DateMembersSerializationMode
        DateRange
        DateTimeFormatInfo
        DateTimeFormatString
        Day
        DayAppearance
        DayHeaderAppearance
        DayLook
        DayOfMonth
        DayOfWeek
        DayOfWeekLook
        DayOfYear
        DayTextFormat
        DaysOfMonth
        DaysOfMonthLook
        DaysOfWeek
        DaysOfYear
        DefaultReminderImage
        Description
        DescriptionMember
        DialogText
        DisplayInterval
        DisplayIntervalUnits
        DrawFilter
        EditAppearance
        EmailAddress
        EmailAddressMember
        Enabled
        EndDate
        EndDateTimeMember
        EndTime
        ExcludeNonWorkingDays
        FirstDayOfWeek
        FirstVisibleTimeSlot
        GroupingStyle
        HeaderAppearance
        HideTimeSlotDescriptorArea
        Holiday
        HolidayAppearance
        Holidays
        IdleTimeBarColor
        IncludeBlankNotesArea
        IncludeCalendarInfoNotesArea
        IncludeDateHeaderArea
        IncludeLinedNotesArea
        Index
        IsWorkDay
        KeyMember
        Locked
        LogicalDayDuration
        LogicalDayOffset
        LongDescription
        MaxAlternateSelectedDays
        MaxDate
        MaxSelectedDays
        MaximumPagesPerDay
        MaximumPagesPerMonth
        MaximumPagesPerWeek
        MaximumVisibleDays
        MemoBreakMode
        MemoFieldLabelAppearance
        MemoFieldValueAppearance
        MemoTitleAppearance
        MinDate
        MinimumColumnWidth
        MinimumVisibleTimeSlots
        Month
        MonthAppearance
        MonthHeaderAppearance
        MonthLook
        MonthOfYear
        MonthPopupAppearance
        MonthlyLayoutStyle
        MonthsOfYear
        MonthsOfYearLook
        Name
        NameMember
        NonWorkingHourAppearance
        NonWorkingHourTimeSlotAppearance
        Note
        NoteAppearance
        Notes
        NotesAreaAppearance
        NotesAreaHeaderAppearance
        NumberOfDays
        OccurrenceDuration
        OccurrenceStartTime
        OriginalStartDateTimeMember
        Owner
        OwnerHeaderAppearance
        OwnerKeyMember
        Owners
        Parameters
        PatternDayOfMonth
        PatternDaysOfWeek
        PatternFrequency
        PatternInterval
        PatternMonthOfYear
        PatternOccurrenceOfDayInMonth
        PatternType
        PreferredColumnWidth
        PreferredInViewColumnCount
        PreferredInViewGroupCount
        PrintRange
        PrintStyle
        RangeEndDate
        RangeLimit
        RangeMaxOccurrences
        RangeStartDate
        RecurrenceIdMember
        RecurrenceMember
        ReminderEnabledMember
        ReminderIntervalMember
        ReminderUnitsMember
        ResizeMode
        ScrollBarLook
        ScrollButtonAppearance
        ScrollbarVisible
        SelectTypeActivity
        SelectTypeDay
        SelectedAppearance
        SelectedAppointmentAppearance
        SelectedAppointments
        SelectedDateRanges
        SelectedDays = SelectedDateRanges
        SelectedHolidayAppearance
        SelectedHolidays
        SelectedNoteAppearance
        SelectedNotes
        SelectedTimeSlotAppearance
        SelectedVisibleDayAppearance
        ShortDescription
        ShowEditorButtons
        ShowOwnerHeader
        SnoozeInterval
        SnoozeIntervalUnits
        SnoozeTime
        Snoozed
        StartDate
        StartDateTimeMember
        StartTime
        SubjectMember
        Tag
        TemplateDateHeaderMonthViewMulti
        TemplateDayView
        TemplateMonthViewMulti
        TemplateMonthViewSingle
        TemplateWeekView
        Text
        TimeSlotDescriptorAppearance
        TimeSlotDescriptorLabelStyle
        TimeSlotInterval
        TimeSlots
        TodayAppearance
        TodayHeaderAppearance
        ToolTip
        TrailingDayAppearance
        TriFoldLayoutStyle
        TriFoldStyleCenter
        TriFoldStyleLeft
        TriFoldStyleRight
        Type
        UseAlternateSelectedDateRanges
        ViewStyle
        Visible
        VisibleDays
        VisibleMember
        Week
        WeekRule
        WeeklyLayoutStyle
        WeeksOfYear
        WeeksOfYearLook
        WorkDayEndTime
        WorkDayStartTime
        WorkingHourAppearance
        WorkingHourTimeSlotAppearance
        YearLook
        YearsList
        StartDateTime
        EndDateTime
        Subject
        Location
        AllDayEvent
        Recurrence
    End Enum

    ''' <summary>What editing an occurrence of a series acts on. The values of Occurrence and Series are those of
    ''' RecurrenceEditTypeDialogResult, which the dialog's answer is cast from.</summary>
    Public Enum RecurrenceEditType
        UserSelect = 0
        Occurrence = 1
        Series = 2
        OccurrenceOnly = 3
        SeriesOnly = 4
    End Enum

    ''' <summary>The answer of the recurrence edit type dialog; cancelling it answers None (Cancel is the same).</summary>
    Public Enum RecurrenceEditTypeDialogResult
        None = 0
        Occurrence = 1
        Series = 2
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> Cancel = None
    End Enum

    Public Enum RecurrenceEditTypeDialogType
        Delete
        Open
    End Enum

    Public Enum RecurrenceEngineTaskType
        CalculateRangeEndDate
        GetNextOccurrence
        PopulateList
        QueryHasActivity
    End Enum

    Public Enum RecurrencePatternFrequency
        Daily
        Monthly
        Weekly
        Yearly
    End Enum

    Public Enum RecurrencePatternOccurrenceOfDayInMonth
        None
        First
        Second
        Third
        Fourth
        Last
    End Enum

    Public Enum RecurrencePatternType
        Calculated
        Explicit
    End Enum

    Public Enum RecurrenceRangeLimit
        LimitByDate
        LimitByNumberOfOccurrences
        NoLimit
    End Enum

    Public Enum ResizeMode
        BaseOnControlSize
        SizeToCalendar
        UseMonthDimensions
        ' The designer offers no sizing handles on the left and top then.
        None
    End Enum

    Public Enum SchedulePlaceHolderType
        DayView
        MonthViewMulti
        MonthViewMultiDateHeader
        MonthViewSingle
        WeekView
    End Enum

    Public Enum SchedulePrintRange
        Selection
    End Enum

    Public Enum SchedulePrintStyle
        CalendarDetails
        Daily
        Memo
        Monthly
        TriFold
        Weekly
        Yearly
    End Enum

    Public Enum SelectableTimeSlotType
        AppointmentResizing
        TimeSlot
        TimeSlotSelection
    End Enum

    Public Enum SnoozeIntervalUnits
        Days
        DaysBefore
        Hours
        HoursBefore
        Minutes
        MinutesBefore
        Months
        MonthsBefore
    End Enum

    Public Enum TimeSlotDescriptorLabelStyle
        [Default]
        Alternating
        EveryTimeSlot
        HourOnly
    End Enum

    Public Enum TimeSlotInterval
        OneMinute = 1
        Minutes5 = 5
        Minutes15 = 15
        FifteenMinutes = 15
        Minutes30 = 30
        SixtyMinutes = 60
    End Enum

    Public Enum TriFoldLayoutStyle
        PagePerDate
    End Enum

    Public Enum TriFoldSectionStyle
        BlankNotesArea
        CalendarInfoNotesArea
        Daily
        LinedNotesArea
        Monthly
        Weekly
        Yearly
    End Enum

    Public Enum UltraDayViewAction
        CreateAppointmentAndEnterEditMode
        DeleteSelectedAppointments
        EndCurrentEditDiscardChanges
        EndCurrentEditSaveChanges
        EnterEditMode
        FirstWorkingHourTimeSlot
        LastWorkingHourTimeSlot
        NextColumn
        NextTimeSlot
        NextTimeSlotForLastSelectedAppointment
        NextVisibleDay
        PageDown
        PageUp
        PreviousColumn
        PreviousTimeSlot
        PreviousTimeSlotForFirstSelectedAppointment
        PreviousVisibleDay
        SameTimeSlotNextColumn
        SameTimeSlotNextDay
        SameTimeSlotPreviousColumn
        SameTimeSlotPreviousDay
        SameTimeSlotsNextDayForSelectedAppointments
        SameTimeSlotsPreviousDayForSelectedAppointments
    End Enum

    Public Enum WeekendDisplayStyleEnum
        Compressed
        Full
    End Enum

    Public Enum WeeklyLayoutStyle
        DayView
        MonthView
        WeekView
    End Enum

    Public Enum YearDisplayStyleEnum
        Auto
        FirstDayOfMonth
        FirstDayOfYear
    End Enum

    Public Enum DayOfWeekEnum
        Sunday
        Monday
        Tuesday
        Wednesday
        Thursday
        Friday
        Saturday
    End Enum

    Public Enum YearMonthEnum
        January=1
        February
        March
        April
        May
        June
        July
        August
        September
        October
        November
        December
    End Enum

End Namespace

Namespace Infragistics.Win.UltraWinSchedule.CalendarCombo

    <Flags()> Public Enum CalendarComboState As Long
        None = 0
        ActiveDay = &H1L
        ActiveDayIsFirstVisibleDayInMonth = &H2L
        ActiveDayIsLastVisibleDayInMonth = &H4L
        AutoCloseUp = &H8L
        DroppedDown = &H10L
        MonthPopupDisplayed = &H20L
        VisibleMonths = &H40L
    End Enum

    Public Enum CalendarComboAction
        CancelCloseUp
        CloseMonthPopup
        CloseUp
        DropDown
        FirstDayOfMonth
        FirstDayOfMonthKeepSelection
        FirstVisibleDay
        FirstVisibleDayKeepSelection
        FirstVisibleDayOfWeek
        FirstVisibleDayOfWeekKeepSelection
        LastDayOfMonth
        LastDayOfMonthKeepSelection
        LastVisibleDay
        LastVisibleDayKeepSelection
        LastVisibleDayOfWeek
        LastVisibleDayOfWeekKeepSelection
        NextControl
        NextDay
        NextDayKeepSelection
        PreviousControl
        PreviousDay
        PreviousDayKeepSelection
        SameDayInNextMonth
        SameDayInNextMonthKeepSelection
        SameDayInNextWeek
        SameDayInNextWeekKeepSelection
        SameDayInPreviousMonth
        SameDayInPreviousMonthKeepSelection
        SameDayInPreviousWeek
        SameDayInPreviousWeekKeepSelection
        ScrollNext
        ScrollPrevious
        SpinDown
        SpinUp
        ToggleDaySelection
        ToggleDropDown
        UpdateValue
    End Enum

End Namespace

Namespace Infragistics.Win.UltraWinSchedule.MonthViewMulti

    <Flags()> Public Enum MonthViewMultiState As Long
        None = 0
        ActiveDay = &H1L
        MonthPopupDisplayed = &H2L
        VisibleMonths = &H4L
    End Enum

    Public Enum MonthViewMultiAction
        CloseMonthPopup
        FirstDayOfMonth
        FirstDayOfMonthKeepSelection
        FirstVisibleDay
        FirstVisibleDayKeepSelection
        FirstVisibleDayOfWeek
        FirstVisibleDayOfWeekKeepSelection
        LastDayOfMonth
        LastDayOfMonthKeepSelection
        LastVisibleDay
        LastVisibleDayKeepSelection
        LastVisibleDayOfWeek
        LastVisibleDayOfWeekKeepSelection
        NextControl
        NextDay
        NextDayKeepSelection
        PreviousControl
        PreviousDay
        PreviousDayKeepSelection
        SameDayInNextMonth
        SameDayInNextMonthKeepSelection
        SameDayInNextWeek
        SameDayInNextWeekKeepSelection
        SameDayInPreviousMonth
        SameDayInPreviousMonthKeepSelection
        SameDayInPreviousWeek
        SameDayInPreviousWeekKeepSelection
        ScrollNext
        ScrollPrevious
        ToggleDaySelection
    End Enum

End Namespace

Namespace Infragistics.Win.UltraWinSchedule.MonthViewSingle

    <Flags()> Public Enum UltraMonthViewSingleState As Long
        None = 0
        ActiveDayExists = &H1L
        ActiveDayIsFirstVisibleDay = &H2L
        ActiveDayIsFirstVisibleDayInWeek = &H4L
        ActiveDayIsLastVisibleDay = &H8L
        ActivityInEditMode = &H10L
        ActivityIsLocked = &H20L
        ActivityIsSelected = &H40L
        AllowAppointmentDialog = &H80L
        AutoAppointmentDialogEnabled = &H100L
        ' The key mappings test under these names what CurrentState sets under the others.
        Day = ActiveDayExists
        DayFirstInWeek = &H400L
        DayIsSaturday = &H800L
        DayIsSelected = &H1000L
        DayIsSunday = &H2000L
        EditModeActivityIsAppointment = &H4000L
        EditModeActivityIsNote = &H8000L
        IsDayObject = &H10000L
        IsInEditMode = ActivityInEditMode
        NextDayInMinMaxRange = &H40000L
        NextDayIsInMinMaxRange = NextDayInMinMaxRange
        NoSelectedActivities = &H100000L
        NoteInEditMode = &H200000L
        PivotItemIsActivity = &H400000L
        PivotItemIsDay = &H800000L
        PreviousDayInMinMaxRange = &H1000000L
        PreviousDayIsInMinMaxRange = PreviousDayInMinMaxRange
        SelectedAppointments = &H4000000L
    End Enum

    Public Enum UltraMonthViewSingleAction
        AddNewAppointment
        DisplayAppointmentDialog
        EnterEditMode
        ExitEditModeAndCancelChanges
        ExitEditModeAndSaveChanges
        FirstDayInWeek
        LastDayInWeek
        NextActivityByTab
        NextDay
        PreviousActivityByTab
        PreviousDay
        RemoveSelectedActivities
        SameDayOfWeekInNextWeek
        SameDayOfWeekInPreviousWeek
        ScrollDownByLargeChange
        ScrollUpByLargeChange
        ToggleDaySelection
    End Enum

End Namespace

Namespace Infragistics.Win.UltraWinSchedule.WeekView

    <Flags()> Public Enum UltraWeekViewState As Long
        ActiveDayExists = &H1L
        ActivityInEditMode = &H2L
        ActivityIsLocked = &H4L
        AllowNextDay = &H8L
        AllowPreviousDay = &H10L
        AutoAppointmentDialogEnabled = &H20L
        AutoAppointmentDialogTrue = &H40L
        ' The key mappings test under these names what CurrentState sets under the others.
        Day = ActiveDayExists
        DayFirst = &H100L
        DoesNotHaveSelectedActivities = &H200L
        EditingAppointment = &H400L
        EditingNote = &H800L
        FirstDayShown = &H1000L
        FirstRowOfDay = &H2000L
        IsInEditMode = ActivityInEditMode
        LastDayShown = &H8000L
        NextDayIsInMinMaxRange = AllowNextDay
        NoSelectedActivities = &H20000L
        NoteInEditMode = &H40000L
        PivotIsDay = &H80000L
        PivotIsNote = &H100000L
        PivotItemIsActivity = &H200000L
        PivotItemIsDay = &H400000L
        PreviousDayIsInMinMaxRange = AllowPreviousDay
        SecondRowOfDay = &H1000000L
        SelectedAppointmentIsLocked = &H2000000L
        SelectedAppointments = &H4000000L
        SelectedDays = &H8000000L
    End Enum

    Public Enum UltraWeekViewAction
        AddNewAppointment
        DayToTheLeft
        DayToTheRight
        DisplayAppointmentDialog
        EnterEditMode
        ExitEditModeAndCancelChanges
        ExitEditModeAndSaveChanges
        FirstDayInWeek
        LastDayInWeek
        NextActivityByTab
        NextDay
        PreviousActivityByTab
        PreviousDay
        RemoveSelectedActivities
        ScrollDownByLargeChange
        ScrollUpByLargeChange
        ToggleDaySelection
    End Enum

End Namespace

Namespace Infragistics.Win.UltraWinSchedule

    ''' <summary>The first day of the week: a day, or Default for the culture's.</summary>
    Public Enum FirstDayOfWeek
        Sunday = 0
        Monday = 1
        Tuesday = 2
        Wednesday = 3
        Thursday = 4
        Friday = 5
        Saturday = 6
        [Default] = 7
    End Enum

End Namespace
