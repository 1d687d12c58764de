#Region " Imports "

Imports System.IO
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Runtime.Serialization
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinSchedule
Imports Infragistics.Win.UltraWinSchedule.Serialization

Imports PropertyIds = Infragistics.Win.UltraWinSchedule.PropertyIds

#End Region

#Region " Overview comments "
'
' [ UltraCalendarInfo ]
' The top level object that contains appointment/holiday/day of the week/etc. settings
' along with ultraCalendar-related settings (first day of week, week rule...) maintains
' all year->month->day heirarcy.  All settings are cascaded from here.
'

#End Region

Namespace Infragistics.Win.UltraWinSchedule


    <DefaultEvent("InitializeDay"), _
    ToolboxBitmap(GetType(UltraCalendarInfo)), _
    Designer(GetType(UltraCalendarInfoDesigner)), _
    DefaultProperty("MinDate"), _
    ToolboxItemFilter("System.Windows.Forms")> _
    Partial Public Class UltraCalendarInfo
        Inherits System.ComponentModel.Component
        Implements IUltraLicensedComponent

#Region " Member Variables "

        ' license - forms the root license. Some controls may not have one since
        ' they are part of the root license package
        '
        Private _license As Infragistics.Shared.UltraLicense = Nothing

        ' appearances
        Friend _appearances As AppearancesCollection = Nothing

        ' min/max date
        Private _minDate As DateTime
        Friend Shared minDateDefault As DateTime
        Private _maxDate As DateTime
        Friend Shared maxDateDefault As DateTime

        ' max selected days
        Friend Const maxSelectedDaysDefault As Integer = 500
        Private _maxSelectedDays As Integer = maxSelectedDaysDefault

        ' week rule
        Friend Const weekRuleDefault As System.Globalization.CalendarWeekRule = System.Globalization.CalendarWeekRule.FirstFourDayWeek
        Private _weekRule As System.Globalization.CalendarWeekRule = UltraCalendarInfo.weekRuleDefault

        ' selection type defaults
        Friend Const selectTypeActivityDefault As SelectType = SelectType.ExtendedAutoDrag
        Friend Const selectTypeDayDefault As SelectType = SelectType.Extended

        ' first day of week
        Private _firstDayOfWeek As FirstDayOfWeek
        Friend Shared ReadOnly workDayStartTimeDefault As DateTime
        Friend Shared ReadOnly workDayEndTimeDefault As DateTime

        ' default reminder image
        Private Shared reminderImageDefault As Image

        ' collections
        Private _appointments As AppointmentsCollection = Nothing
        Private _holidays As HolidaysCollection = Nothing
        Private _notes As NotesCollection = Nothing

        ' Days/Weeks
        Private _daysOfWeek As DaysOfWeekCollection = Nothing
        Private _daysOfMonth As DaysOfMonthCollection = Nothing
        Private _daysOfYear As DaysOfYearCollection = Nothing
        Private _monthsOfYear As MonthsOfYearCollection = Nothing
        Private _weeksOfYear As WeeksOfYearCollection = Nothing

        ' Owners
        Private _owners As OwnersCollection
        Private _visibleOwners As VisibleOwnersCollection

        ' This is handed back in the Appointment/Day/Note, etc events so
        ' that the user can set state information that they can use to
        ' determine what the object is.  For example - if the activity is
        ' from a database.
        '
        Private tagValue As Object = Nothing

        ' common events
        Private _eventManager As CalendarInfoEventManager = Nothing

        ' current active day - for UltraDropDownCalendar
        Private _activeDay As Day = Nothing

        ' year hash - held by UltraCalendarInfo
        Private _yearHash As Hashtable = Nothing

        ' numeric key that contains the number of changes to week attribute settings
        Private _weekVersion As Integer = 0

        ' If this is true, there is a number of times when events will not fire
        ' when we reset or load stuff from the designer.  This is because
        ' the ideal time to throw and catch those events is when we reset/load.
        ' That's the moment that they stop being initialized.
        Private loadingDeserializedProps As Boolean = False


        '
        ' Selection-related properties
        '
        Private _selectTypeActivity As SelectType = SelectType.ExtendedAutoDrag
        Private _selectTypeDay As SelectType = SelectType.Extended
        Private _selectedDateRanges As SelectedDateRanges = Nothing

        ' This image is the standard image to be used on reminders
        ' IF you need to set a specific one per day/note, do that
        ' off of the Days/Weeks.
        '
        Private _reminderImage As Image = Nothing

        ' Reminder dialog
        '
        Private _reminderDialog As ReminderDialog = Nothing

        '
        ' Custom controls used by the reminder and recurrence dialogs
        '
        Private customLabel As Label = Nothing
        Private customListView As ListView = Nothing
        ' These track appt, holiday and note selection
        Private _selectedAppointments As SelectedAppointmentsCollection = Nothing
        Private _selectedHolidays As SelectedHolidaysCollection = Nothing
        Private _selectedNotes As SelectedNotesCollection = Nothing
        Private isResettingYears As Boolean = False
        Private _allowAllDayEvents As Boolean = True

        'Data binding
        Private _dataBindingsForAppointments As AppointmentsDataBinding = Nothing
        Private _dataBindingsForOwners As OwnersDataBinding = Nothing


        Private _appointmentActionsEnabled As Boolean = True
        Private _allowRecurringAppointments As Boolean = False
        Private _dataBindingsForNotes As NotesDataBinding = Nothing

        '
        ' Alternate selection
        '
        Private _alternateSelectedDateRanges As SelectedDateRanges = Nothing
        Private _alternateSelectTypeDay As SelectType = SelectType.Extended
        Private _maxAlternateSelectedDays As Integer = 500

        '
        ' Logical day
        '
        ' [ LogicalDayOffset ]
        ' This is the offset from midnight that we consider the logical start of the
        ' day.  The offset will be relative to Midnight so the time can be forward and
        ' backwards
        '
        Private _logicalDayOffset As TimeSpan = TimeSpan.Zero

        '
        ' [ LogicalDayDuration ]
        ' This is the duration that the logical day runs from the offset.  This must be
        ' for at least some period of time.
        '
        Friend Shared ReadOnly defaultLogicalDayDuration As TimeSpan
        Private _logicalDayDuration As TimeSpan = defaultLogicalDayDuration

        '
        ' [ LogicalDayVersion ]
        ' Keeps track of when the appointment calculation manager needs to be reset
        '
        Private _logicalDayVersion As Integer = 0

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Public Sub New()
            ' licensing
            Try
                Me._license = TryCast(System.ComponentModel.LicenseManager.Validate(GetType(UltraCalendarInfo), Me), Infragistics.Shared.UltraLicense)
            Catch ex As System.IO.FileNotFoundException
                ' do not give the user the licensing exception if the license file can't be found
            End Try

            Me.Reset()
        End Sub

        ''' <summary>
        ''' Constructor - used by VC Designer
        ''' </summary>
        ''' <param name="container">Identifies the container.</param>
        Public Sub New(ByVal container As System.ComponentModel.IContainer)
            MyClass.New()

            Me.container = container

            '
            ' Required for Windows.Forms Class Composition Designer support
            '
            If Not Me.container Is Nothing Then
                Me.container.Add(Me)
            End If
        End Sub

#End Region

#Region " Dispose "


        Friend Sub New(ByVal owner As Object)
            If Nothing Is owner Then
                Throw New ArgumentException(SR.GetString("LE_ArgumentException_38"), SR.GetString("LE_V2_Exception_136"))
            End If

            Dim t As Type = owner.GetType()

            While Not Infragistics.Shared.DisposableObject.HasSamePublicKey(t)
                If GetType(System.ComponentModel.Component) Is t Then
                    Throw New ArgumentException(SR.GetString("LE_ArgumentException_38"), SR.GetString("LE_V2_Exception_136"))
                End If

                If t.IsSubclassOf(GetType(System.ComponentModel.Component)) Then
                    t = t.BaseType
                    Continue While
                End If

                Throw New ArgumentException(SR.GetString("LE_ArgumentException_38"), SR.GetString("LE_V2_Exception_136"))
            End While

            MyClass.Reset()
        End Sub

        ''' <summary>
        ''' [ Dispose() ]
        ''' Dispose of all managed resources here
        ''' </summary>
        ''' <param name="disposing">Indicates if we should dispose of resources.</param>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                ' dispose of license
                If Not Me._license Is Nothing Then
                    Me._license.Dispose()
                    Me._license = Nothing
                End If

                If Not _dataBindingsForAppointments Is Nothing Then
                    RemoveHandler _dataBindingsForAppointments.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    _dataBindingsForAppointments.SetDataBinding(Nothing, Nothing)
                    _dataBindingsForAppointments.BindingContext = Nothing
                    _dataBindingsForAppointments = Nothing
                End If

                If Not _dataBindingsForOwners Is Nothing Then
                    RemoveHandler _dataBindingsForOwners.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    _dataBindingsForOwners.SetDataBinding(Nothing, Nothing)
                    _dataBindingsForOwners.BindingContext = Nothing
                    _dataBindingsForOwners = Nothing
                End If

                If Not _dataBindingsForNotes Is Nothing Then
                    RemoveHandler _dataBindingsForNotes.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    _dataBindingsForNotes.SetDataBinding(Nothing, Nothing)
                    _dataBindingsForNotes.BindingContext = Nothing
                    _dataBindingsForNotes = Nothing
                End If

                If Not _reminderDialog Is Nothing Then
                    _reminderDialog.Dispose()
                    _reminderDialog = Nothing
                End If

                If Not customLabel Is Nothing Then
                    customLabel.Dispose()
                    customLabel = Nothing
                End If

                If Not customListView Is Nothing Then
                    customListView.Dispose()
                    customListView = Nothing
                End If

                ' dispose of other objects
                If Not _appointments Is Nothing Then
                    RemoveHandler _appointments.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    _appointments.Clear()
                    _appointments = Nothing
                End If

                If Not _notes Is Nothing Then
                    RemoveHandler _notes.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    _notes.Clear()
                    _notes = Nothing
                End If

                If Not _holidays Is Nothing Then
                    RemoveHandler _holidays.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    _holidays.Clear()
                    _holidays = Nothing
                End If

                If Not _appearances Is Nothing Then
                    RemoveHandler _appearances.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    _appearances = Nothing
                End If

                If Not _daysOfMonth Is Nothing Then
                    RemoveHandler _daysOfMonth.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    _daysOfMonth = Nothing
                End If

                If Not _daysOfWeek Is Nothing Then
                    RemoveHandler _daysOfWeek.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    _daysOfWeek = Nothing
                End If

                If Not _daysOfYear Is Nothing Then
                    RemoveHandler _daysOfYear.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    _daysOfYear = Nothing
                End If

                If Not _monthsOfYear Is Nothing Then
                    RemoveHandler _monthsOfYear.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    _monthsOfYear = Nothing
                End If

                If Not _weeksOfYear Is Nothing Then
                    RemoveHandler _weeksOfYear.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    _weeksOfYear = Nothing
                End If

                If Not _selectedDateRanges Is Nothing Then
                    RemoveHandler _selectedDateRanges.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    _selectedDateRanges = Nothing
                End If

                If Not _alternateSelectedDateRanges Is Nothing Then
                    RemoveHandler _alternateSelectedDateRanges.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    _alternateSelectedDateRanges = Nothing
                End If

                If Not _selectedAppointments Is Nothing Then
                    RemoveHandler _selectedAppointments.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    _selectedAppointments = Nothing
                End If

                If Not _selectedHolidays Is Nothing Then
                    RemoveHandler _selectedHolidays.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    _selectedHolidays = Nothing
                End If

                If Not _selectedNotes Is Nothing Then
                    RemoveHandler _selectedNotes.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    _selectedNotes = Nothing
                End If

                If Not _owners Is Nothing Then
                    RemoveHandler _owners.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    _owners = Nothing
                End If

                If Not _visibleOwners Is Nothing Then
                    _visibleOwners = Nothing
                End If

                _activeDay = Nothing

                ' dispose of all objects here
                ResetYears()

            End If

            MyBase.Dispose(disposing)

            _isDisposed = True
        End Sub

        Friend ReadOnly Property IsDisposed() As Boolean
            Get
                Return _isDisposed
            End Get
        End Property

        Private _isDisposed As Boolean = False
#End Region

#Region " Properties "

#Region " Public "

        ' class info
        <DesignOnly(True), _
        LocalizedCategory("LC_Design"), _
        Editor(GetType(Infragistics.Shared.AboutDialogEditor), GetType(System.Drawing.Design.UITypeEditor)), _
        LocalizedDescription("LD_UltraCalendarInfo_P_About"), _
        EditorBrowsable(EditorBrowsableState.Never), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        ParenthesizePropertyName(True)> _
        Public ReadOnly Property About() As Object
            Get
                Return Nothing
            End Get
        End Property

        ' type info
        Private ReadOnly Property License() As Infragistics.Shared.UltraLicense Implements IUltraLicensedComponent.License
            Get
                Return Me._license
            End Get
        End Property

        Public Sub Reset()
            Me.ResetActiveDay()
            Me.ResetAppearances()
            Me.ResetAppointments()
            Me.ResetFirstDayOfWeek()
            Me.ResetHolidays()
            Me.ResetMaxDate()
            Me.ResetMaxSelectedDays()
            Me.ResetMinDate()
            Me.ResetNotes()
            Me.ResetSelectTypeActivity()
            Me.ResetSelectTypeDay()
            Me.ResetTag()
            Me.ResetWeekRule()
            Me.ResetReminderImage()
            Me.ResetDaysOfMonth()
            Me.ResetDaysOfWeek()
            Me.ResetDaysOfYear()
            Me.ResetMonthsOfYear()
            Me.ResetWeeksOfYear()
            Me.ResetYears()
            Me.ResetAllowAllDayEvents()
            Me._appointmentActionsEnabled = True
            Me.ResetAllowRecurringAppointments()
            Me.ResetLogicalDayOffset()
            Me.ResetLogicalDayDuration()

        End Sub

        Protected Function ShouldSerialize() As Boolean

            ' We need to make sure to serialize the AppointmentActionsEnabled property, since the UDC isn't always visible
            ' depending on the location of the control
            ' ----------------------------------------------------------------------------------------------------------
            If Me._appointmentActionsEnabled = False OrElse _
                Me.ShouldSerializeAppearances() OrElse _
                Me.ShouldSerializeAppointments() OrElse _
                Me.ShouldSerializeCalendarInfoStreamer() OrElse _
                Me.ShouldSerializeDaysOfWeek() OrElse _
                Me.ShouldSerializeDaysOfMonth() OrElse _
                Me.ShouldSerializeDaysOfYear() OrElse _
                Me.ShouldSerializeMonthsOfYear() OrElse _
                Me.ShouldSerializeWeeksOfYear() OrElse _
                Me.ShouldSerializeFirstDayOfWeek() OrElse _
                Me.ShouldSerializeHolidays() OrElse _
                Me.ShouldSerializeMaxDate() OrElse _
                Me.ShouldSerializeMaxSelectedDays() OrElse _
                Me.ShouldSerializeMinDate() OrElse _
                Me.ShouldSerializeNotes() OrElse _
                Me.ShouldSerializeSelectTypeActivity() OrElse _
                Me.ShouldSerializeSelectTypeDay() OrElse _
                Me.ShouldSerializeTag() OrElse _
                Me.ShouldSerializeWeekRule() OrElse _
                Me.ShouldSerializeReminderImage() OrElse _
                Me.ShouldSerializeAllowAllDayEvents() OrElse _
                Me.ShouldSerializeAllowRecurringAppointments() OrElse _
                Me.ShouldSerializeLogicalDayOffset() OrElse _
                Me.ShouldSerializeLogicalDayDuration() _
                Then
                Return True
            End If

            Return False

        End Function

#Region " Appearances "

        <LocalizedDescription("LD_UltraCalendarInfo_P_Appearances"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
        LocalizedCategory("LC_Appearance")> _
        Public ReadOnly Property Appearances() As AppearancesCollection
            Get
                If Me._appearances Is Nothing Then
                    Me._appearances = New AppearancesCollection(Nothing)
                    AddHandler Me._appearances.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me._appearances
            End Get
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected Function ShouldSerializeAppearances() As Boolean
            If Not Me._appearances Is Nothing AndAlso Me._appearances.Count > 0 Then
                Return True
            End If
            Return False
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAppearances()
            If Not Me._appearances Is Nothing Then
                RemoveHandler Me._appearances.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me._appearances = Nothing
                Me.FireCalendarInfoChangedEventHelper(Nothing, PropertyIds.Appearances)
            End If
        End Sub

#End Region

#Region " Min/Max Date "

        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraCalendarInfo_P_MinDate")> _
        Public Property MinDate() As DateTime
            Get
                Return Me._minDate
            End Get
            Set(ByVal value As DateTime)
                If value <> Me._minDate Then
                    If value > Me._maxDate Then
                        Me._maxDate = value
                    End If
                    Me._minDate = value
                    Me.VerifyActiveDay()
                    Me.FireCalendarInfoChangedEventHelper(Nothing, PropertyIds.MinDate)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeMinDate() As Boolean
            Return Me._minDate <> UltraCalendarInfo.minDateDefault
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetMinDate()
            Me.MinDate = UltraCalendarInfo.minDateDefault
        End Sub

        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraCalendarInfo_P_MaxDate")> _
        Public Property MaxDate() As DateTime
            Get
                Return Me._maxDate
            End Get
            Set(ByVal value As DateTime)
                If value <> Me._maxDate Then
                    If value < Me._minDate Then
                        Me._minDate = value
                    End If
                    Me._maxDate = value
                    Me.VerifyActiveDay()
                    Me.FireCalendarInfoChangedEventHelper(Nothing, PropertyIds.MaxDate)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeMaxDate() As Boolean
            Return Me._maxDate <> UltraCalendarInfo.maxDateDefault
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetMaxDate()
            Me.MaxDate = UltraCalendarInfo.maxDateDefault
        End Sub

#End Region

#Region " MaxSelectedDays "

        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraCalendarInfo_P_MaxSelectedDays")> _
        Public Property MaxSelectedDays() As Integer
            Get
                Return Me._maxSelectedDays
            End Get
            Set(ByVal value As Integer)
                If value <> Me._maxSelectedDays Then
                    If value < 0 Then
                        Dim message As New System.Text.StringBuilder(100)
                        message.Append("The value supplied for MaxSelectedDays must be 0 or greater (0 = unlimited)")
                        Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_40"), message.ToString())
                    End If

                    If Me.EventManager.InProgress(CalendarInfoEventIds.BeforeSelectedDateRangeChange) Then
                        Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_41"))
                    End If

                    If value < Me.SelectedDateRanges.SelectedDaysCount AndAlso value <> 0 Then
                        Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_42"))
                    End If

                    Me._maxSelectedDays = value
                    Me.FireCalendarInfoChangedEventHelper(Nothing, PropertyIds.MaxSelectedDays)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeMaxSelectedDays() As Boolean
            Return Not (Me._maxSelectedDays = maxSelectedDaysDefault)
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetMaxSelectedDays()
            Me.MaxSelectedDays = maxSelectedDaysDefault
        End Sub

#End Region

#Region " WeekRule / FirstDayOfWeek "

        <LocalizedDescription("LD_UltraCalendarInfo_P_WeekRule"), _
        LocalizedCategory("LC_Behavior")> _
        Public Property WeekRule() As System.Globalization.CalendarWeekRule
            Get
                Return Me._weekRule
            End Get
            Set(ByVal value As System.Globalization.CalendarWeekRule)
                If value <> Me._weekRule Then
                    If Not System.Enum.IsDefined(GetType(System.Globalization.CalendarWeekRule), value) Then
                        Throw New ArgumentException()
                    End If
                    Me._weekRule = value
                    Me._weekVersion += 1
                    Me.FireCalendarInfoChangedEventHelper(Nothing, PropertyIds.WeekRule)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeWeekRule() As Boolean
            Return Not (Me._weekRule = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.CalendarWeekRule)
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetWeekRule()
            Me.WeekRule = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.CalendarWeekRule
        End Sub

        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property FirstDayOfWeekResolved() As DayOfWeekEnum
            Get
                If Me._firstDayOfWeek = Global.Infragistics.Win.UltraWinSchedule.FirstDayOfWeek.Default Then
                    Return CType(System.Globalization.DateTimeFormatInfo.CurrentInfo.FirstDayOfWeek, DayOfWeekEnum)
                End If
                Return CType(Me._firstDayOfWeek, DayOfWeekEnum)
            End Get
        End Property

        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_UltraCalendarInfo_P_FirstDayOfWeek")> _
        Public Property FirstDayOfWeek() As FirstDayOfWeek
            Get
                Return Me._firstDayOfWeek
            End Get
            Set(ByVal value As FirstDayOfWeek)
                If value <> Me._firstDayOfWeek Then
                    If Not System.Enum.IsDefined(GetType(FirstDayOfWeek), value) Then
                        Throw New ArgumentException()
                    End If
                    Me._firstDayOfWeek = value
                    Me._weekVersion += 1
                    Me.FireCalendarInfoChangedEventHelper(Nothing, PropertyIds.FirstDayOfWeek)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeFirstDayOfWeek() As Boolean
            Return Not (Me._firstDayOfWeek = Global.Infragistics.Win.UltraWinSchedule.FirstDayOfWeek.Default)
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetFirstDayOfWeek()
            Me.FirstDayOfWeek = Global.Infragistics.Win.UltraWinSchedule.FirstDayOfWeek.Default
        End Sub

#End Region

#Region " Select types "

        <LocalizedDescription("LD_UltraCalendarInfo_P_SelectTypeActivity"), _
        LocalizedCategory("LC_Behavior")> _
        Public Property SelectTypeActivity() As SelectType
            Get
                Return Me._selectTypeActivity
            End Get
            Set(ByVal value As SelectType)
                If value <> Me._selectTypeActivity Then
                    If Not System.Enum.IsDefined(GetType(SelectType), value) Then
                        Throw New ArgumentException()
                    End If

                    If Me.EventManager.InProgress(CalendarInfoEventIds.BeforeSelectedAppointmentsChange) Then
                        Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_43"))
                    End If

                    If Me.EventManager.InProgress(CalendarInfoEventIds.BeforeSelectedNotesChange) Then
                        Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_44"))
                    End If

                    If Me.EventManager.InProgress(CalendarInfoEventIds.BeforeSelectedHolidaysChange) Then
                        Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_45"))
                    End If

                    Me._selectTypeActivity = value
                    Me.FireCalendarInfoChangedEventHelper(Nothing, PropertyIds.SelectTypeActivity)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeSelectTypeActivity() As Boolean
            Return Not (Me._selectTypeActivity = SelectType.ExtendedAutoDrag)
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetSelectTypeActivity()
            Me.SelectTypeActivity = SelectType.ExtendedAutoDrag
        End Sub

        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraCalendarInfo_P_SelectTypeDay")> _
        Public Property SelectTypeDay() As SelectType
            Get
                Return Me._selectTypeDay
            End Get
            Set(ByVal value As SelectType)
                If value <> Me._selectTypeDay Then
                    If Not System.Enum.IsDefined(GetType(SelectType), value) Then
                        Throw New ArgumentException()
                    End If

                    If Me.EventManager.InProgress(CalendarInfoEventIds.BeforeSelectedDateRangeChange) Then
                        Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_46"))
                    End If

                    Select Case value
                        Case SelectType.None
                            If Me.SelectedDateRanges.SelectedDaysCount > 0 Then
                                Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_47"))
                            End If
                        Case SelectType.Single
                            If Me.SelectedDateRanges.SelectedDaysCount > 1 Then
                                Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_48"))
                            End If
                    End Select

                    Me._selectTypeDay = value
                    Me.FireCalendarInfoChangedEventHelper(Nothing, PropertyIds.SelectTypeDay)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeSelectTypeDay() As Boolean
            Return Not (Me._selectTypeDay = SelectType.Extended)
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetSelectTypeDay()
            Me.SelectTypeDay = SelectType.Extended
        End Sub

#End Region

#Region " Appointments / Holidays / Notes "

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        Browsable(False)> _
        Public ReadOnly Property Appointments() As AppointmentsCollection
            Get
                If Me._appointments Is Nothing Then
                    Me._appointments = New AppointmentsCollection(Me)
                    AddHandler Me._appointments.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If Not Me._dataBindingsForAppointments Is Nothing AndAlso Not Me._dataBindingsForAppointments.IsInOnBindingListChanged Then
                    Me._dataBindingsForAppointments.SyncCallback()
                End If

                Return Me._appointments
            End Get
        End Property

        Protected Function ShouldSerializeAppointments() As Boolean
            Return Not Me._appointments Is Nothing AndAlso Me._appointments.Count > 0
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAppointments()
            If Not Me._appointments Is Nothing Then
                Me._appointments.Clear()
                Me.FireCalendarInfoChangedEventHelper(Nothing, PropertyIds.Appointments)
            End If
        End Sub

        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraCalendarInfo_P_AllowAllDayEvents")> _
        Public Property AllowAllDayEvents() As Boolean
            Get
                Return Me._allowAllDayEvents
            End Get
            Set(ByVal value As Boolean)
                If value <> Me._allowAllDayEvents Then
                    Me._allowAllDayEvents = value
                    Me.FireCalendarInfoChangedEventHelper(Nothing, PropertyIds.AllowAllDayEvents)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeAllowAllDayEvents() As Boolean
            Dim defaultValue As Boolean = True
            Return Not (Me._allowAllDayEvents = defaultValue)
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAllowAllDayEvents()
            Me.AllowAllDayEvents = True
        End Sub

        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property Holidays() As HolidaysCollection
            Get
                If Me._holidays Is Nothing Then
                    Me._holidays = New HolidaysCollection(Me)
                    AddHandler Me._holidays.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me._holidays
            End Get
        End Property

        Protected Function ShouldSerializeHolidays() As Boolean
            Return Not Me._holidays Is Nothing AndAlso Me._holidays.Count > 0
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetHolidays()
            If Not Me._holidays Is Nothing Then
                Me._holidays.Clear()
                Me.FireCalendarInfoChangedEventHelper(Nothing, PropertyIds.Holidays)
            End If
        End Sub

        <Browsable(False), _
        LocalizedDescription("LD_UltraCalendarInfo_P_Notes"), _
        LocalizedCategory("LC_Data"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property Notes() As NotesCollection
            Get
                If Me._notes Is Nothing Then
                    Me._notes = New NotesCollection(Me)
                    AddHandler Me._notes.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me._notes
            End Get
        End Property

        Protected Function ShouldSerializeNotes() As Boolean
            Return Not Me._notes Is Nothing AndAlso Me._notes.Count > 0
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetNotes()
            If Not Me._notes Is Nothing Then
                Me._notes.Clear()
                Me.FireCalendarInfoChangedEventHelper(Nothing, PropertyIds.Notes)
            End If
        End Sub

#End Region

#Region " Days / Weeks / Months "

        <LocalizedDescription("LD_UltraCalendarInfo_P_DaysOfWeek"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
        LocalizedCategory("LC_Data")> _
        Public ReadOnly Property DaysOfWeek() As DaysOfWeekCollection
            Get
                If Me._daysOfWeek Is Nothing Then
                    Me._daysOfWeek = New DaysOfWeekCollection(Me)
                    AddHandler Me._daysOfWeek.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me._daysOfWeek
            End Get
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected Function ShouldSerializeDaysOfWeek() As Boolean
            Return Not Me._daysOfWeek Is Nothing AndAlso Me._daysOfWeek.ShouldSerialize()
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetDaysOfWeek()
            If Not Me._daysOfWeek Is Nothing Then
                Me._daysOfWeek.ResetExistingItems()
                Me.FireCalendarInfoChangedEventHelper(Nothing, PropertyIds.DaysOfWeek)
            End If
        End Sub

        <LocalizedDescription("LD_UltraCalendarInfo_P_DaysOfMonth"), _
        LocalizedCategory("LC_Data"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property DaysOfMonth() As DaysOfMonthCollection
            Get
                If Me._daysOfMonth Is Nothing Then
                    Me._daysOfMonth = New DaysOfMonthCollection(Me)
                    AddHandler Me._daysOfMonth.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me._daysOfMonth
            End Get
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected Function ShouldSerializeDaysOfMonth() As Boolean
            Return Not Me._daysOfMonth Is Nothing AndAlso Me._daysOfMonth.ShouldSerialize()
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetDaysOfMonth()
            If Not Me._daysOfMonth Is Nothing Then
                For i As Integer = 1 To Me._daysOfMonth.Count
                    If Me._daysOfMonth.Exists(i) Then
                        Me._daysOfMonth(i).Reset()
                    End If
                Next
                Me.FireCalendarInfoChangedEventHelper(Nothing, PropertyIds.DaysOfMonth)
            End If
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
        LocalizedDescription("LD_UltraCalendarInfo_P_DaysOfYear"), _
        LocalizedCategory("LC_Data")> _
        Public ReadOnly Property DaysOfYear() As DaysOfYearCollection
            Get
                If Me._daysOfYear Is Nothing Then
                    Me._daysOfYear = New DaysOfYearCollection(Me)
                    AddHandler Me._daysOfYear.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me._daysOfYear
            End Get
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected Function ShouldSerializeDaysOfYear() As Boolean
            Return Not Me._daysOfYear Is Nothing AndAlso Me._daysOfYear.ShouldSerialize()
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetDaysOfYear()
            If Not Me._daysOfYear Is Nothing Then
                For i As Integer = 1 To Me.DaysOfYear.Count
                    If Me._daysOfYear.Exists(i) Then
                        Me._daysOfYear(i).Reset()
                    End If
                Next
                Me.FireCalendarInfoChangedEventHelper(Nothing, PropertyIds.DaysOfYear)
            End If
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
        LocalizedDescription("LD_UltraCalendarInfo_P_MonthsOfYear"), _
        LocalizedCategory("LC_Data")> _
        Public ReadOnly Property MonthsOfYear() As MonthsOfYearCollection
            Get
                If Me._monthsOfYear Is Nothing Then
                    Me._monthsOfYear = New MonthsOfYearCollection(Me)
                    AddHandler Me._monthsOfYear.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me._monthsOfYear
            End Get
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected Function ShouldSerializeMonthsOfYear() As Boolean
            Return Not Me._monthsOfYear Is Nothing AndAlso Me._monthsOfYear.ShouldSerialize()
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetMonthsOfYear()
            If Not Me._monthsOfYear Is Nothing Then
                Me._monthsOfYear.ResetExistingItems()
                Me.FireCalendarInfoChangedEventHelper(Nothing, PropertyIds.MonthsOfYear)
            End If
        End Sub

        <LocalizedCategory("LC_Data"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
        LocalizedDescription("LD_UltraCalendarInfo_P_WeeksOfYear")> _
        Public ReadOnly Property WeeksOfYear() As WeeksOfYearCollection
            Get
                If Me._weeksOfYear Is Nothing Then
                    Me._weeksOfYear = New WeeksOfYearCollection(Me)
                    AddHandler Me._weeksOfYear.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me._weeksOfYear
            End Get
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected Function ShouldSerializeWeeksOfYear() As Boolean
            Return Not Me._weeksOfYear Is Nothing AndAlso Me._weeksOfYear.ShouldSerialize()
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetWeeksOfYear()
            If Not Me._weeksOfYear Is Nothing Then
                Me._weeksOfYear.ResetExistingItems()
                Me.FireCalendarInfoChangedEventHelper(Nothing, PropertyIds.WeeksOfYear)
            End If
        End Sub

#End Region

#Region " CalendarInfoStreamer / Years "

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
        EditorBrowsable(EditorBrowsableState.Never), _
        Browsable(False)> _
        Public Property CalendarInfoStreamer() As CalendarInfoStreamer
            Get
                Dim streamer As CalendarInfoStreamer = New CalendarInfoStreamer(Me)
                Return streamer
            End Get
            Set(ByVal value As CalendarInfoStreamer)
                If Not Me._yearHash Is Nothing Then
                    Me.ResetYears()
                    If Not Me._yearHash Is Nothing Then
                        Me._yearHash.Clear()
                    End If
                End If

                If value Is Nothing OrElse value.DeserializedYears Is Nothing Then
                    Exit Property
                End If

                For i As Integer = 0 To value.DeserializedYears.GetUpperBound(0)
                    Me.YearHash.Add(value.DeserializedYears(i).YearNumber.ToString(), value.DeserializedYears(i))
                    value.DeserializedYears(i).InitCalendarInfo(Me)
                    AddHandler value.DeserializedYears(i).SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Next
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeCalendarInfoStreamer() As Boolean
            For Each entry As DictionaryEntry In Me.YearHash
                If CType(entry.Value, Year).ShouldSerialize() Then
                    Return True
                End If
            Next
            Return False
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetYears()
            If Me._yearHash Is Nothing Then
                Exit Sub
            End If

            ' Disable the sub object notifications while resetting
            Me.isResettingYears = True
            Try
                Dim y As Year
                For Each entry As DictionaryEntry In Me._yearHash
                    y = TryCast(entry.Value, Year)
                    If Not y Is Nothing Then
                        y.Reset(True)
                    End If
                Next
            Finally
                Me.isResettingYears = False
            End Try

            If Not Me._activeDay Is Nothing Then
                If Not Me._activeDay.Month Is Nothing Then
                    If Not Me._activeDay.Month.Year Is Nothing Then
                        Me._activeDay.Month.Year.VerifyInitializeEventWasInvoked()
                    End If
                    Me._activeDay.Month.VerifyInitializeEventWasInvoked()
                End If
                Me._activeDay.VerifyInitializeEventWasInvoked()
            End If

            Me.FireCalendarInfoChangedEventHelper(Nothing, PropertyIds.YearsList)
        End Sub

#End Region

#Region " Tag / EventManager "

        <LocalizedCategory("LC_Data"), _
        TypeConverter(GetType(System.ComponentModel.StringConverter)), _
        LocalizedDescription("LD_UltraCalendarInfo_P_Tag")> _
        Public Property Tag() As Object
            Get
                Return Me.tagValue
            End Get
            Set(ByVal value As Object)
                If Not value Is Me.tagValue Then
                    Me.tagValue = value
                    Me.FireCalendarInfoChangedEventHelper(Nothing, PropertyIds.Tag)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeTag() As Boolean
            Return Infragistics.Shared.Serialization.Utils.IsSafelySerializable(Me.Tag)
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetTag()
            Me.Tag = Nothing
        End Sub

        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property EventManager() As CalendarInfoEventManager
            Get
                If Me._eventManager Is Nothing Then
                    Me._eventManager = New CalendarInfoEventManager(Me)
                End If
                Return Me._eventManager
            End Get
        End Property

#End Region

#Region " Selection "

        <Browsable(False), _
        LocalizedDescription("LD_UltraCalendarInfo_P_SelectedDateRanges"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property SelectedDateRanges() As SelectedDateRanges
            Get
                If Me._selectedDateRanges Is Nothing Then
                    Me._selectedDateRanges = New SelectedDateRanges(Me, False)
                    AddHandler Me._selectedDateRanges.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me._selectedDateRanges
            End Get
        End Property

        <Browsable(False), _
        LocalizedDescription("LD_UltraCalendarInfo_P_AlternateSelectedDateRanges"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property AlternateSelectedDateRanges() As SelectedDateRanges
            Get
                If Me._alternateSelectedDateRanges Is Nothing Then
                    Me._alternateSelectedDateRanges = New SelectedDateRanges(Me, True)
                    AddHandler Me._alternateSelectedDateRanges.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me._alternateSelectedDateRanges
            End Get
        End Property

        <LocalizedDescription("LD_UltraCalendarInfo_P_AlternateSelectTypeDay"), _
        LocalizedCategory("LC_Behavior")> _
        Public Property AlternateSelectTypeDay() As SelectType
            Get
                Return Me._alternateSelectTypeDay
            End Get
            Set(ByVal value As SelectType)
                If value <> Me._alternateSelectTypeDay Then
                    If Not System.Enum.IsDefined(GetType(SelectType), value) Then
                        Throw New ArgumentException()
                    End If

                    If Me.EventManager.InProgress(CalendarInfoEventIds.BeforeAlternateSelectedDateRangeChange) Then
                        Throw New NotSupportedException(SR.GetString("LE_UltraCalendarInfo_Exception_AlternateSelectTypeDay_1"))
                    End If

                    Select Case value
                        Case SelectType.None
                            If Me.AlternateSelectedDateRanges.SelectedDaysCount > 0 Then
                                Throw New NotSupportedException(SR.GetString("LE_UltraCalendarInfo_Exception_AlternateSelectTypeDay_2"))
                            End If
                        Case SelectType.Single
                            If Me.AlternateSelectedDateRanges.SelectedDaysCount > 1 Then
                                Throw New NotSupportedException(SR.GetString("LE_UltraCalendarInfo_Exception_AlternateSelectTypeDay_3"))
                            End If
                    End Select

                    Me._alternateSelectTypeDay = value
                    Me.FireCalendarInfoChangedEventHelper(Nothing, PropertyIds.AlternateSelectTypeDay)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeAlternateSelectTypeDay() As Boolean
            Return Not (Me._alternateSelectTypeDay = SelectType.Extended)
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAlternateSelectTypeDay()
            Me.AlternateSelectTypeDay = SelectType.Extended
        End Sub

        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraCalendarInfo_P_AlternateMaxSelectedDays")> _
        Public Property MaxAlternateSelectedDays() As Integer
            Get
                Return Me._maxAlternateSelectedDays
            End Get
            Set(ByVal value As Integer)
                If value <> Me._maxAlternateSelectedDays Then
                    If value < 0 Then
                        Dim message As New System.Text.StringBuilder(100)
                        message.Append("The value supplied for MaxAlternateSelectedDays must be 0 or greater (0 = unlimited)")
                        Throw New ArgumentOutOfRangeException(SR.GetString("LE_UltraCalendarInfo_PropertyName_MaxAlternateSelectedDays"), message.ToString())
                    End If

                    If Me.EventManager.InProgress(CalendarInfoEventIds.BeforeAlternateSelectedDateRangeChange) Then
                        Throw New NotSupportedException(SR.GetString("LE_UltraCalendarInfo_Exception_MaxAlternateSelectedDays_1"))
                    End If

                    If value < Me.AlternateSelectedDateRanges.SelectedDaysCount AndAlso value <> 0 Then
                        Throw New NotSupportedException(SR.GetString("LE_UltraCalendarInfo_Exception_MaxAlternateSelectedDays_2"))
                    End If

                    Me._maxAlternateSelectedDays = value
                    Me.FireCalendarInfoChangedEventHelper(Nothing, PropertyIds.MaxAlternateSelectedDays)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeMaxAlternateSelectedDays() As Boolean
            Return Not (Me._maxAlternateSelectedDays = maxSelectedDaysDefault)
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetMaxAlternateSelectedDays()
            Me.MaxAlternateSelectedDays = maxSelectedDaysDefault
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        Browsable(False)> _
        Public ReadOnly Property SelectedAppointments() As SelectedAppointmentsCollection
            Get
                If Me._selectedAppointments Is Nothing Then
                    Me._selectedAppointments = New SelectedAppointmentsCollection(Me)
                    AddHandler Me._selectedAppointments.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me._selectedAppointments
            End Get
        End Property

        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property SelectedHolidays() As SelectedHolidaysCollection
            Get
                If Me._selectedHolidays Is Nothing Then
                    Me._selectedHolidays = New SelectedHolidaysCollection(Me)
                    AddHandler Me._selectedHolidays.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me._selectedHolidays
            End Get
        End Property

        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property SelectedNotes() As SelectedNotesCollection
            Get
                If Me._selectedNotes Is Nothing Then
                    Me._selectedNotes = New SelectedNotesCollection(Me)
                    AddHandler Me._selectedNotes.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me._selectedNotes
            End Get
        End Property

#End Region

#Region " Reminder image "

        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_UltraCalendarInfo_P_ReminderImage")> _
        Public Property ReminderImage() As Image
            Get
                If Me._reminderImage Is Nothing Then
                    Return reminderImageDefault
                End If
                Return Me._reminderImage
            End Get
            Set(ByVal value As Image)
                If Not Me._reminderImage Is value Then
                    Me._reminderImage = value
                    Me.FireCalendarInfoChangedEventHelper(Nothing, PropertyIds.DefaultReminderImage)
                End If
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetReminderImage()
            Me.ReminderImage = reminderImageDefault
        End Sub

        Protected Function ShouldSerializeReminderImage() As Boolean
            Return Not (Me._reminderImage Is reminderImageDefault)
        End Function

#End Region

#Region " Recurring appointments / Appointment actions "

        <LocalizedDescription("LD_P_UltraCalendarInfo_AllowRecurringAppointments"), _
        LocalizedCategory("LC_Behavior")> _
        Public Property AllowRecurringAppointments() As Boolean
            Get
                Return Me._allowRecurringAppointments
            End Get
            Set(ByVal value As Boolean)
                If value <> Me._allowRecurringAppointments Then
                    Me._allowRecurringAppointments = value
                    Me.FireCalendarInfoChangedEventHelper(Nothing, PropertyIds.AllowRecurringAppointments)
                End If
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAllowRecurringAppointments()
            Me.AllowRecurringAppointments = False
        End Sub

        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraCalendarInfo_P_AppointmentActionsEnabled"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
        DefaultValue(True)> _
        Public Property AppointmentActionsEnabled() As Boolean
            Get
                Return Me._appointmentActionsEnabled
            End Get
            Set(ByVal value As Boolean)
                If value <> Me._appointmentActionsEnabled Then
                    Me._appointmentActionsEnabled = value
                    Me.FireCalendarInfoChangedEventHelper(Nothing, PropertyIds.AppointmentActionsEnabled)
                End If
            End Set
        End Property

#End Region

#Region " Owners "

        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property Owners() As OwnersCollection
            Get
                If Me._owners Is Nothing Then
                    Me._owners = New OwnersCollection(Me)
                    AddHandler Me._owners.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If Not Me._dataBindingsForOwners Is Nothing Then
                    Me._dataBindingsForOwners.SyncCallback()
                End If

                Return Me._owners
            End Get
        End Property

        Protected Function ShouldSerializeOwners() As Boolean
            Return Not Me._owners Is Nothing AndAlso Me._owners.Count > 1
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetOwners()
            If Not Me._owners Is Nothing Then
                Me._owners.Clear()
                Me.FireCalendarInfoChangedEventHelper(Nothing, PropertyIds.Owners)
            End If
        End Sub

        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property VisibleOwners() As VisibleOwnersCollection
            Get
                If Me._visibleOwners Is Nothing Then
                    Me._visibleOwners = New VisibleOwnersCollection(Me)
                End If
                Return Me._visibleOwners
            End Get
        End Property

#End Region

#Region " Logical day "

        <Editor(GetType(LogicalDayOffsetTypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
        LocalizedCategory("LC_Data"), _
        TypeConverter(GetType(LogicalDayOffsetTypeConverter)), _
        LocalizedDescription("LD_UltraCalendarInfo_P_LogicalDayOffset")> _
        Public Property LogicalDayOffset() As TimeSpan
            Get
                Return Me._logicalDayOffset
            End Get
            Set(ByVal value As TimeSpan)
                If value <> Me._logicalDayOffset Then
                    Dim totalMinutes As Integer = CInt(Fix(Math.Abs(value.TotalMinutes)))
                    If totalMinutes > 1439 Then
                        Throw New Exception(SR.GetString("UltraCalendarInfo_Exception_InvalidLogicalDayOffset"))
                    End If

                    Me._logicalDayOffset = TimeSpan.FromMinutes(Math.Floor(value.TotalMinutes))
                    Me.BumpLogicalDayVersion()
                    Me.FireCalendarInfoChangedEventHelper(Nothing, PropertyIds.LogicalDayOffset)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeLogicalDayOffset() As Boolean
            Return Me._logicalDayOffset <> TimeSpan.Zero
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetLogicalDayOffset()
            Me.LogicalDayOffset = TimeSpan.Zero
        End Sub

        <LocalizedCategory("LC_Data"), _
        Editor(GetType(LogicalDayDurationTypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
        TypeConverter(GetType(LogicalDayDurationTypeConverter)), _
        LocalizedDescription("LD_UltraCalendarInfo_P_LogicalDayDuration")> _
        Public Property LogicalDayDuration() As TimeSpan
            Get
                Return Me._logicalDayDuration
            End Get
            Set(ByVal value As TimeSpan)
                If value <> Me._logicalDayDuration Then
                    Dim totalMinutes As Integer = CInt(Fix(value.TotalMinutes))
                    If totalMinutes < 1 OrElse totalMinutes > 1440 Then
                        Throw New Exception(SR.GetString("UltraCalendarInfo_Exception_InvalidLogicalDayDuration"))
                    End If

                    Me._logicalDayDuration = TimeSpan.FromMinutes(Math.Floor(value.TotalMinutes))
                    Me.BumpLogicalDayVersion()
                    Me.FireCalendarInfoChangedEventHelper(Nothing, PropertyIds.LogicalDayDuration)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeLogicalDayDuration() As Boolean
            Return Me._logicalDayDuration <> defaultLogicalDayDuration
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetLogicalDayDuration()
            Me.LogicalDayDuration = defaultLogicalDayDuration
        End Sub

        Friend ReadOnly Property LogicalDayVersion() As Integer
            Get
                Return Me._logicalDayVersion
            End Get
        End Property

#End Region

#End Region

#End Region

#Region " Methods "

#Region " Public "

#Region " Calendar Info Changed handler "
        ' OnSubObjectPropChanged
        Protected Overridable Sub OnSubObjectPropChanged(ByVal propChangeInfo As Infragistics.Shared.PropChangeInfo)

            ' Disable when resetting years
            ' this is so the ActiveDay.InitializeEvents do not fire
            '
            If Me.isResettingYears Then
                Exit Sub
            End If

            ' The way to get the component to set Dirty = True in the ID.
            '
            If Me.DesignMode Then
                Try
                    Dim iccs As System.ComponentModel.Design.IComponentChangeService

                    iccs = TryCast(Me.GetService(GetType(IComponentChangeService)), IComponentChangeService)

                    If Not iccs Is Nothing Then
                        iccs.OnComponentChanged(Me, Nothing, Nothing, Nothing)
                    End If
                Catch
                    ' We won't throw an exception here since it isn't really an issue
                    ' if we can't set the Dirty = True property in the ID
                End Try
            End If

            Dim dow As DayOfWeek

            '
            ' Check if the day is visible/enabled/clickable.  If it isn't then
            ' move the active day if it is set to that day
            '
            If TypeOf (propChangeInfo.Source) Is DaysOfWeekCollection Then

                dow = TryCast(propChangeInfo.FindSource(GetType(DayOfWeek)), DayOfWeek)

                If Not dow Is Nothing Then
                    If Not dow.Visible OrElse Not dow.Enabled Then
                        If Not Me._activeDay Is Nothing Then
                            If CInt(Me._activeDay.Date.DayOfWeek) = CInt(dow.DayOfTheWeek) Then
                                Dim newDay As DateTime = Me._activeDay.Date
                                Me.GetClosestSelectableDate(newDay, _
                                    ClosestDayToReturn.After, _
                                    newDay)
                                Me._activeDay = Me.GetDay(newDay, True)
                            End If ' If dow = ActiveDay.Date.DayOfWeek
                        End If ' If ActiveDay != null
                    End If ' If Not dow.Visible OrElse Not dow.Enabled
                End If ' If Not dow is Nothing
            End If

            '
            ' Event notification.
            '

            If Not Me.CalendarInfoChangedEvent Is Nothing Then
                Dim sourceType As Type = propChangeInfo.Source.GetType()

                If sourceType Is GetType(Year) Then
                    Me.FireCalendarInfoChangedEventHelper _
                        (propChangeInfo, PropertyIds.YearsList)
                ElseIf sourceType Is GetType(AppearancesCollection) Then
                    Me.FireCalendarInfoChangedEventHelper _
                        (propChangeInfo, PropertyIds.Appearances)
                ElseIf sourceType Is GetType(AppointmentsCollection) Then
                    Me.FireCalendarInfoChangedEventHelper _
                        (propChangeInfo, PropertyIds.Appointments)
                ElseIf sourceType Is GetType(HolidaysCollection) Then
                    Me.FireCalendarInfoChangedEventHelper _
                        (propChangeInfo, PropertyIds.Holidays)
                ElseIf sourceType Is GetType(NotesCollection) Then
                    Me.FireCalendarInfoChangedEventHelper _
                        (propChangeInfo, PropertyIds.Notes)
                    ' Handle the Days/Weeks objects
                ElseIf sourceType Is GetType(DaysOfWeekCollection) Then
                    Me.FireCalendarInfoChangedEventHelper _
                        (propChangeInfo, PropertyIds.DaysOfWeek)
                ElseIf sourceType Is GetType(DaysOfMonthCollection) Then
                    Me.FireCalendarInfoChangedEventHelper _
                        (propChangeInfo, PropertyIds.DaysOfMonth)
                ElseIf sourceType Is GetType(DaysOfYearCollection) Then
                    Me.FireCalendarInfoChangedEventHelper _
                        (propChangeInfo, PropertyIds.DaysOfYear)
                ElseIf sourceType Is GetType(MonthsOfYearCollection) Then
                    Me.FireCalendarInfoChangedEventHelper _
                        (propChangeInfo, PropertyIds.MonthsOfYear)
                ElseIf sourceType Is GetType(WeeksOfYearCollection) Then
                    Me.FireCalendarInfoChangedEventHelper _
                        (propChangeInfo, PropertyIds.WeeksOfYear)
                    ' Handle date range change
                ElseIf sourceType Is GetType(SelectedDateRanges) Then
                    Dim id As PropertyIds = If(propChangeInfo.Source Is Me.SelectedDateRanges _
                        , PropertyIds.SelectedDateRanges, PropertyIds.AlternateSelectedDateRanges)
                    Me.FireCalendarInfoChangedEventHelper _
                        (propChangeInfo, id)
                ElseIf sourceType Is GetType(SelectedAppointmentsCollection) Then
                    Me.FireCalendarInfoChangedEventHelper _
                        (propChangeInfo, PropertyIds.SelectedAppointments)
                ElseIf sourceType Is GetType(SelectedHolidaysCollection) Then
                    Me.FireCalendarInfoChangedEventHelper _
                        (propChangeInfo, PropertyIds.SelectedHolidays)
                ElseIf sourceType Is GetType(SelectedNotesCollection) Then
                    Me.FireCalendarInfoChangedEventHelper _
                        (propChangeInfo, PropertyIds.SelectedNotes)
                ElseIf sourceType Is GetType(AppointmentsDataBinding) Then
                    Me.FireCalendarInfoChangedEventHelper _
                        (propChangeInfo, PropertyIds.DataBindingsForAppointments)
                ElseIf sourceType Is GetType(OwnersDataBinding) Then
                    Me.FireCalendarInfoChangedEventHelper _
                        (propChangeInfo, PropertyIds.DataBindingsForOwners)
                ElseIf propChangeInfo.Source Is Me._owners Then
                    Me.FireCalendarInfoChangedEventHelper _
                        (propChangeInfo, PropertyIds.Owners)
                End If
            End If

        End Sub ' OnSubObjectPropChanged

        ' FireCalendarInfoChangedEventHelper
        Private Sub FireCalendarInfoChangedEventHelper(ByVal propChangeInfo As PropChangeInfo, _
            ByVal propId As PropertyIds)

            If Me.loadingDeserializedProps Then
                Exit Sub
            End If

            If Me.CalendarInfoChangedEvent Is Nothing Then
                Exit Sub
            End If

            Dim pci As New PropChangeInfo(Me, propId, propChangeInfo)
            Dim infoArgs As New CalendarInfoChangedEventArgs(pci)

            OnCalendarInfoChanged(infoArgs)

        End Sub ' FireCalendarInfoChangedEventHelper


#End Region

#Region " Get (Day, Month, Year, Week ) "

        Public Function GetDay(ByVal [date] As DateTime, _
            ByVal createIfNull As Boolean) As Day

            Dim day As Day = Me.GetYear([date].Year).GetMonth([date].Month).GetDay([date].Day, createIfNull)

            Return day

        End Function

        Public Function GetYear(ByVal year As Integer) As Year

            Dim y As Year

            '
            ' Create the Year
            '
            If Me.YearHash.ContainsKey(year.ToString) Then
                ' If it is in the Hashtable return it
                y = CType(Me.YearHash.Item(year.ToString), Year)
            Else
                '
                ' If it is not in the hashtable, then create it.
                '
                y = New Year(Me, year)
                Me.YearHash.Add(year.ToString, y)

                ' Need to hook up the subobjectproperty handler for y
                AddHandler y.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            ' INIT EVENTS HERE
            ' Set all the default values for spring as the year is
            ' where we set the values.
            '
            y.VerifyInitializeEventWasInvoked()

            Return y

        End Function

        Public Function GetMonth(ByVal month As Integer, ByVal year As Integer) As Month

            Return Me.GetYear(year).GetMonth(month)

        End Function

        Public Function GetMonth(ByVal month As YearMonthEnum, ByVal year As Integer) As Month

            Return Me.GetYear(year).GetMonth(CInt(month))

        End Function

        Public Function GetMonth(ByVal [date] As DateTime) As Month
            Return Me.GetYear([date].Year).GetMonth([date].Month)
        End Function

        Public Function GetWeek(ByVal week As Integer, ByVal year As Integer) As Week

            Return Me.GetYear(year).GetWeek(week)

        End Function

        Public Function GetWeek(ByVal [date] As DateTime) As Week
            Dim year As Integer = [date].Year
            Dim week As Integer = Me.GetWeekNumberForDate([date], year)

            Return Me.GetYear(year).GetWeek(week)
        End Function

#End Region

#Region " Week calculations "

        Public Function GetDateForFirstDayOfWeek(ByVal [date] As DateTime) As DateTime
            Dim year As Integer
            Dim week As Integer = Me.GetWeekNumberForDate([date], year)
            Return Me.GetDateForFirstDayOfWeek(week, year)
        End Function

        Public Function GetDateForFirstDayOfWeek(ByVal week As Integer, ByVal year As Integer) As DateTime
            If week < 1 OrElse week > 54 Then
                Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_49"), week, SR.GetString("LE_V2_Exception_137"))
            End If

            Dim firstDate As DateTime = Me.GetFirstWeekOfYearDate(year).AddDays(7 * (week - 1))
            Return firstDate
        End Function

        Friend Function IsWeekEnabled(ByVal week As Integer, ByVal year As Integer) As Boolean
            If Not Me._weeksOfYear Is Nothing AndAlso Me._weeksOfYear.Exists(week) AndAlso Not Me.WeeksOfYear(week).Enabled Then
                Return False
            End If

            If Me.YearExists(year) AndAlso Me.GetYear(year).WeekExists(week) AndAlso Not Me.GetWeek(week, year).Enabled Then
                Return False
            End If

            Dim firstDate As DateTime = Me.GetDateForFirstDayOfWeek(week, year)
            For i As Integer = 0 To 6
                If Me.IsDateEnabled(firstDate.AddDays(i)) Then
                    Return True
                End If
            Next

            Return False
        End Function

        Friend Function IsMonthEnabled(ByVal month As Integer, ByVal year As Integer) As Boolean
            If Not Me._monthsOfYear Is Nothing AndAlso Me._monthsOfYear.Exists(month) AndAlso Not Me._monthsOfYear(CType(month, YearMonthEnum)).Enabled Then
                Return False
            End If

            If Me.YearExists(year) AndAlso Me.GetYear(year).MonthExists(month) AndAlso Not Me.GetMonth(month, year).Enabled Then
                Return False
            End If

            Dim currentDate As DateTime = New DateTime(year, month, 1)
            Do While currentDate.Month = month
                If Me.IsDateEnabled(currentDate) Then
                    Return True
                End If
                currentDate = currentDate.AddDays(1)
            Loop

            Return False
        End Function

        Friend Function IsYearEnabled(ByVal year As Integer) As Boolean
            If Me.YearExists(year) AndAlso Not Me.GetYear(year).Enabled Then
                Return False
            End If

            For month As Integer = 1 To 12
                If Me.IsMonthEnabled(month, year) Then
                    Return True
                End If
            Next

            Return False
        End Function

        Friend Function IsDateEnabled(ByVal [date] As DateTime) As Boolean
            If [date] < Me.MinDate OrElse [date] > Me.MaxDate Then
                Return False
            End If

            Dim day As Day = Me.GetDay([date], False)
            If Not day Is Nothing AndAlso Not day.Enabled Then
                Return False
            End If

            If Me.DaysOfWeek.Exists(CInt([date].DayOfWeek)) AndAlso Not Me.DaysOfWeek(CType([date].DayOfWeek, DayOfWeekEnum)).Enabled Then
                Return False
            End If

            Dim week As Integer = Me.GetWeekNumberForDate([date])

            If Me.YearExists([date].Year) Then
                Dim y As Year = Me.GetYear([date].Year)

                If Not y.Enabled Then
                    Return False
                End If

                If y.MonthExists([date].Month) AndAlso Not y.GetMonth([date].Month).Enabled Then
                    Return False
                End If

                If y.WeekExists(week) AndAlso Not y.GetWeek(week).Enabled Then
                    Return False
                End If
            End If

            If Not Me._monthsOfYear Is Nothing AndAlso Me.MonthsOfYear.Exists([date].Month) AndAlso Not Me.MonthsOfYear(CType([date].Month, YearMonthEnum)).Enabled Then
                Return False
            End If

            If Not Me._weeksOfYear Is Nothing AndAlso Me.WeeksOfYear.Exists(week) AndAlso Not Me._weeksOfYear(week).Enabled Then
                Return False
            End If

            If Not Me._daysOfMonth Is Nothing AndAlso Me.DaysOfMonth.Exists([date].Day) AndAlso Not Me.DaysOfMonth([date].Day).Enabled Then
                Return False
            End If

            If Not Me._daysOfYear Is Nothing AndAlso Me.DaysOfYear.Exists([date].Month, [date].Day) AndAlso Not Me.DaysOfYear([date].Month, [date].Day).Enabled Then
                Return False
            End If

            Return True
        End Function

        Friend Function IsDateSelectable(ByVal [date] As DateTime) As Boolean
            If [date] < Me.MinDate OrElse [date] > Me.MaxDate Then
                Return False
            End If

            If Not Me.DaysOfWeek(CType([date].DayOfWeek, DayOfWeekEnum)).Visible OrElse Not Me.IsDateEnabled([date]) Then
                Return False
            End If

            Return True
        End Function

        Private Function YearExists(ByVal year As Integer) As Boolean
            Return Not Me._yearHash Is Nothing AndAlso Me._yearHash.ContainsKey(year.ToString())
        End Function

        Friend Function WeekDoesNotExistErrorString(ByVal week As Integer, ByVal year As Integer) As String
            Dim sb As New System.Text.StringBuilder()
            sb.Append("Week #")
            sb.Append(week)
            sb.Append(" does not exist in year ")
            sb.Append(year)
            sb.Append(" based on the current week rule [")
            sb.Append(Me.WeekRule.ToString())
            sb.Append("] and starting day of week [")
            sb.Append(Me.FirstDayOfWeekResolved.ToString())
            sb.Append("].")
            Return sb.ToString()
        End Function

        Friend Function IsWeekNumberValid(ByVal week As Integer, ByVal year As Integer) As Boolean
            Return week <= Me.LastWeekNumberInYear(year)
        End Function

        Public Function LastWeekNumberInYear(ByVal year As Integer) As Integer
            Dim lastDate As New DateTime(year, 12, 31)

            Do While Me.GetWeekNumberForDate(lastDate) = 1
                lastDate = lastDate.AddDays(-1)
            Loop

            Return Me.GetWeekNumberForDate(lastDate)
        End Function

        Public Function GetFirstWeekOfYearDate(ByVal year As Integer) As DateTime
            Dim rule As System.Globalization.CalendarWeekRule = Me._weekRule
            Dim firstDay As System.DayOfWeek = CType(Me.FirstDayOfWeekResolved, System.DayOfWeek)
            Dim firstDate As New DateTime(year, 1, 1)
            Dim offset As Integer = CInt(firstDate.DayOfWeek) - CInt(firstDay)

            Try
                Select Case rule
                    Case System.Globalization.CalendarWeekRule.FirstFourDayWeek
                        If offset > 3 Then
                            firstDate = firstDate.AddDays(7 - offset)
                        ElseIf offset < -3 Then
                            firstDate = firstDate.AddDays(-(7 + offset))
                        Else
                            firstDate = firstDate.AddDays(-offset)
                        End If

                    Case System.Globalization.CalendarWeekRule.FirstFullWeek
                        If offset > 0 Then
                            firstDate = firstDate.AddDays(7 - offset)
                        ElseIf offset < 0 Then
                            firstDate = firstDate.AddDays(-offset)
                        End If

                    Case Else
                        If offset < 0 Then
                            firstDate = firstDate.AddDays(-(7 + offset))
                        Else
                            firstDate = firstDate.AddDays(-offset)
                        End If
                End Select
            Catch
                If year = 1 Then
                    firstDate = New DateTime(1, 1, 1)
                End If
            End Try

            Return firstDate
        End Function

        Public Function GetWeekNumberForDate(ByVal [date] As DateTime) As Integer
            Dim yearContainingWeek As Integer
            Return Me.GetWeekNumberForDate([date], yearContainingWeek)
        End Function

        Public Function GetWeekNumberForDate(ByVal [date] As DateTime, ByRef yearContainingWeek As Integer) As Integer
            Dim dateYear As Integer = [date].Year
            Dim year As Integer
            Dim firstWeekDate As DateTime
            Dim span As TimeSpan
            Dim maxValue As DateTime = DateTime.MaxValue

            year = If(dateYear = maxValue.Year, [date].Year, [date].Year + 1)
            firstWeekDate = Me.GetFirstWeekOfYearDate(year)

            Do While firstWeekDate > [date]
                year = year - 1
                firstWeekDate = Me.GetFirstWeekOfYearDate(year)
            Loop

            yearContainingWeek = year
            span = [date].Subtract(firstWeekDate)
            Return span.Days \ 7 + 1
        End Function

        Friend Function IsDateFirstDayOfWeek(ByVal [date] As DateTime) As Boolean
            Return CInt(Me.FirstDayOfWeekResolved) = CInt([date].DayOfWeek)
        End Function

        Public Function GetWeekNumberForFirstDayOfMonth(ByVal month As Integer, ByVal year As Integer) As Integer
            Dim firstDate As New DateTime(year, month, 1)
            Return Me.GetWeekNumberForDate(firstDate)
        End Function

        Public Function GetWeekNumberForLastDayOfMonth(ByVal month As Integer, ByVal year As Integer) As Integer
            Dim lastDate As New DateTime(year, month, DateTime.DaysInMonth(year, month))
            Return Me.GetWeekNumberForDate(lastDate)
        End Function

#End Region

#Region " Get Closest(Selectable)Date/Day "
        ' Based on the startDate, it determines the direction
        ' of the next selectable day.
        '
        Public Function GetClosestSelectableDate(ByVal startDate As DateTime, _
            ByVal direction As ClosestDayToReturn, _
            ByRef closestDate As DateTime) As Boolean

            ' If the startDate is selectable, then
            ' return it for after or before.
            '
            If Me.IsDateSelectable(startDate) Then
                If ((direction And ClosestDayToReturn.CurrentDay) = ClosestDayToReturn.CurrentDay) Then
                    closestDate = startDate
                    Return True
                End If
            End If

            ' If after is not in, then stop the operation
            '
            If ((direction And ClosestDayToReturn.BeforeOrAfter) = 0) Then
                Return False
            End If

            ' If the date is before the mindate, then return the min date
            '
            If startDate < _minDate Then
                Return GetClosestSelectableDate(_minDate, ClosestDayToReturn.OnOrAfter, closestDate)
            ElseIf startDate > _maxDate Then
                Return GetClosestSelectableDate(_maxDate, ClosestDayToReturn.OnOrBefore, closestDate)
            End If

            Try
                If ((direction And ClosestDayToReturn.BeforeOrAfter) = ClosestDayToReturn.After) Then
                    Dim currentDate As DateTime = startDate

                    Do
                        currentDate = currentDate.AddDays(1)
                        If Me.IsDateSelectable(currentDate) Then
                            closestDate = currentDate
                            Return True
                        End If
                    Loop While currentDate <= _maxDate

                ElseIf ((direction And ClosestDayToReturn.BeforeOrAfter) = ClosestDayToReturn.Before) Then
                    Dim currentDate As DateTime = startDate

                    Do
                        currentDate = currentDate.AddDays(-1)
                        If Me.IsDateSelectable(currentDate) Then
                            closestDate = currentDate
                            Return True
                        End If
                    Loop While currentDate >= _minDate
                ElseIf ((direction And ClosestDayToReturn.BeforeOrAfter) = ClosestDayToReturn.BeforeOrAfter) Then
                    Dim currentBeforeDate As DateTime = startDate
                    Dim currentAfterDate As DateTime = startDate
                    Dim moreRoomForBefore As Boolean = True
                    Dim moreRoomForAfter As Boolean = True

                    Do
                        moreRoomForBefore = currentBeforeDate <> DateTime.MinValue
                        moreRoomForAfter = currentAfterDate <> DateTime.MaxValue

                        If (moreRoomForBefore) Then
                            currentBeforeDate = currentBeforeDate.AddDays(-1)
                            If Me.IsDateSelectable(currentBeforeDate) Then
                                closestDate = currentBeforeDate
                                Return True
                            End If
                        End If

                        If (moreRoomForAfter) Then
                            currentAfterDate = currentAfterDate.AddDays(1)
                            If (Me.IsDateSelectable(currentAfterDate)) Then
                                closestDate = currentAfterDate
                                Return True
                            End If
                        End If
                    Loop While moreRoomForBefore OrElse moreRoomForAfter
                End If
            Catch ex As ArgumentException
                ' ignore.
            End Try

            Return False
        End Function

        ' Based on the startDate, it determines the direction
        ' of the next selectable day.
        '
        Public Function GetClosestSelectableDay(ByVal [date] As DateTime, _
            ByVal direction As ClosestDayToReturn) As Day

            Dim closestDate As DateTime = DateTime.Today
            Dim gotClosestDay As Boolean = Me.GetClosestSelectableDate([date], direction, closestDate)

            If gotClosestDay Then
                Return Me.GetDay(closestDate, True)
            End If

            Return Nothing
        End Function

        Friend Shared Function RemoveSeconds(ByVal dateTime As DateTime) As DateTime
            Return New DateTime(dateTime.Year, _
                dateTime.Month, _
                dateTime.Day, _
                dateTime.Hour, _
                dateTime.Minute, _
                0)
        End Function

        Friend Shared Function RemoveTime(ByVal dateTime As DateTime) As DateTime
            ' Optimized way to remove time by using the DateTime.Date property.
            ' 
            return dateTime.Date
        End Function

        ' Return a datetime object with the date set to 12/31/2001
        Friend Shared Function RemoveDate(ByVal dateTime As DateTime) As DateTime
            Return New DateTime(2001, 12, 31, dateTime.Hour, dateTime.Minute, 0)
        End Function

        ' This keeps the date and forces the latest time of that day.
        '
        Public Shared Function ForceLatestTimeOfDay(ByVal dateTime As DateTime) As DateTime
            ' We need to use the current date passed in, otherwise we end up
            ' always resetting the date to a fixed date.
            Dim newDateTime As New DateTime(dateTime.Year, dateTime.Month, dateTime.Day, 23, 59, 59)
            Return newDateTime
        End Function

        Public Shared Function ForceEarliestTimeOfDay(ByVal dateTime As DateTime) As DateTime
            ' Optimized way to remove time by using the DateTime.Date property.
            ' 
            return dateTime.Date
        End Function

        Friend Shared Function DoDateRangesIntersect(ByVal rangeStart1 As DateTime, ByVal rangeEnd1 As DateTime, _
                                                     ByVal rangeStart2 As DateTime, ByVal rangeEnd2 As DateTime) As Boolean
            Dim startsInside As Boolean = rangeStart1 >= rangeStart2 AndAlso rangeStart1 <= rangeEnd2
            Dim spansRange As Boolean = rangeStart1 < rangeStart2 AndAlso rangeEnd1 > rangeEnd2
            Dim endsInside As Boolean = rangeEnd1 >= rangeStart2 AndAlso rangeEnd1 <= rangeEnd2

            If Not startsInside AndAlso Not spansRange Then
                Return endsInside
            End If

            Return True
        End Function

#End Region

#Region "Load & Save"
        ' Load
        Public Sub Load(ByVal stream As System.IO.Stream, _
            ByVal categories As CalendarInfoCategories)

            If categories = 0 Then Exit Sub

            Dim bfbs As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
            Dim cis As CalendarInfoStreamerAllProps = Nothing

            ' The serialization results work better using this FormatterAssemblyStyle
            '
            bfbs.AssemblyFormat = System.Runtime.Serialization.Formatters.FormatterAssemblyStyle.Simple

            bfbs.Binder = New Infragistics.Win.UltraWinSchedule.Serialization.Binder()

            cis = TryCast(bfbs.Deserialize(stream), CalendarInfoStreamerAllProps)
            ' The stream may not contain calendar info
            If Not cis Is Nothing Then
                Me.DeSerializationHelper(cis, categories)
            End If

            Me.FireCalendarInfoChangedEventHelper(Nothing, PropertyIds.CalendarInfoStreamer)

        End Sub

        Public Sub Load(ByVal filename As String, _
            ByVal categories As CalendarInfoCategories)

            Dim stream As FileStream = New FileStream(filename, FileMode.Open, FileAccess.Read)
            Try
                Me.Load(stream, categories)
            Finally
                stream.Close()
            End Try

        End Sub

        Public Sub Save(ByVal stream As System.IO.Stream, _
            ByVal categories As CalendarInfoCategories)
            Me.Save(stream, categories, False)
        End Sub

        Public Sub Save(ByVal stream As System.IO.Stream, _
            ByVal categories As CalendarInfoCategories, _
            ByVal serializeDatesAsUniversalTime As Boolean)

            If categories = 0 Then Exit Sub

            Dim cis As New CalendarInfoStreamerAllProps(Me, categories)
            Dim bfbs As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter(Nothing, New StreamingContext(StreamingContextStates.Persistence, serializeDatesAsUniversalTime))

            ' The serialization results work better using this FormatterAssemblyStyle
            '
            bfbs.AssemblyFormat = System.Runtime.Serialization.Formatters.FormatterAssemblyStyle.Simple
            bfbs.Serialize(stream, cis)

        End Sub

        Public Sub Save(ByVal filename As String, _
            ByVal categories As CalendarInfoCategories)
            Me.Save(filename, categories, False)
        End Sub

        Public Sub Save(ByVal filename As String, _
            ByVal categories As CalendarInfoCategories, _
            ByVal serializeDatesAsUniversalTime As Boolean)

            Dim stream As FileStream = New FileStream(filename, FileMode.Create, FileAccess.Write)

            Try
                Me.Save(stream, categories, serializeDatesAsUniversalTime)
            Finally
                stream.Close()
            End Try

        End Sub
        ' End Save

#Region " XML Save / Load "

        ' SaveAsXml
        Public Sub SaveAsXml(ByVal stream As System.IO.Stream, _
            ByVal categories As CalendarInfoCategories)
            Me.SaveAsXml(stream, categories, False)
        End Sub

        Public Sub SaveAsXml(ByVal stream As System.IO.Stream, _
            ByVal categories As CalendarInfoCategories, _
            ByVal serializeDatesAsUniversalTime As Boolean)

            If categories = 0 Then Exit Sub

            Dim cis As New CalendarInfoStreamerAllProps(Me, categories)
            Dim bfbs As New System.Runtime.Serialization.Formatters.Soap.SoapFormatter(Nothing, New StreamingContext(StreamingContextStates.Persistence, serializeDatesAsUniversalTime))

            ' The serialization results work better using this FormatterAssemblyStyle
            '
            bfbs.AssemblyFormat = System.Runtime.Serialization.Formatters.FormatterAssemblyStyle.Simple
            bfbs.Serialize(stream, cis)

        End Sub

        Public Sub SaveAsXml(ByVal filename As String, _
            ByVal categories As CalendarInfoCategories)
            Me.SaveAsXml(filename, categories, False)
        End Sub

        Public Sub SaveAsXml(ByVal filename As String, _
            ByVal categories As CalendarInfoCategories, _
            ByVal serializeDatesAsUniversalTime As Boolean)

            Dim stream As FileStream = New FileStream(filename, FileMode.Create, FileAccess.Write)

            Try
                Me.SaveAsXml(stream, categories, serializeDatesAsUniversalTime)
            Finally
                stream.Close()
            End Try

        End Sub ' SaveAsXml

        ' LoadFromXml
        Public Sub LoadFromXml(ByVal stream As System.IO.Stream, _
            ByVal categories As CalendarInfoCategories)

            If categories = 0 Then Exit Sub

            Dim bfbs As System.Runtime.Serialization.Formatters.Soap.SoapFormatter = New System.Runtime.Serialization.Formatters.Soap.SoapFormatter()
            Dim cis As CalendarInfoStreamerAllProps = Nothing

            ' The serialization results work better using this FormatterAssemblyStyle
            '
            bfbs.AssemblyFormat = System.Runtime.Serialization.Formatters.FormatterAssemblyStyle.Simple


            'Set the Binder for the formatter
            bfbs.Binder = New Infragistics.Win.UltraWinSchedule.Serialization.Binder()

            cis = TryCast(bfbs.Deserialize(stream), CalendarInfoStreamerAllProps)
            ' The stream may not contain calendar info
            If Not cis Is Nothing Then
                Me.DeSerializationHelper(cis, categories)
            End If

            Me.FireCalendarInfoChangedEventHelper(Nothing, PropertyIds.CalendarInfoStreamer)

        End Sub

        Public Sub LoadFromXml(ByVal filename As String, _
            ByVal categories As CalendarInfoCategories)

            Dim stream As FileStream = New FileStream(filename, FileMode.Open, FileAccess.Read)
            Try
                Me.LoadFromXml(stream, categories)
            Finally
                stream.Close()
            End Try

        End Sub ' LoadFromXml

#End Region ' XML Save / Load


#End Region

#Region " Get Sub Ranges "
        Public Function GetAppointmentsInRange(ByVal startDateTime As DateTime, ByVal endDateTime As DateTime) As AppointmentsSubsetCollection
            Return GetAppointmentsInRange(startDateTime, endDateTime, False, True)
        End Function

        ' Added an overload that takes in includeNonVisibleOwners param.
        '
        Public Function GetAppointmentsInRange(ByVal startDateTime As DateTime, ByVal endDateTime As DateTime, ByVal includeNonVisibleOwners As Boolean) As AppointmentsSubsetCollection
            Return GetAppointmentsInRange(startDateTime, endDateTime, includeNonVisibleOwners, True)
        End Function

        ' Added an overload that takes in include visibleOwners param.
        '
        ''' <summary>
        ''' Get the Appointments from the CalendarInfo that are within the given Date Ranges.
        ''' </summary>
        ''' <param name="startDateTime"></param>
        ''' <param name="endDateTime"></param>
        ''' <returns></returns>
        Public Function GetAppointmentsInRange(ByVal startDateTime As DateTime, _
            ByVal endDateTime As DateTime, _
            ByVal includeNonVisibleOwners As Boolean, _
            ByVal includeVisibleOwners As Boolean) _
             As AppointmentsSubsetCollection
            If startDateTime <= endDateTime Then
                Return New AppointmentsSubsetCollection(Me, _
                    startDateTime, _
                    endDateTime, _
                    False, _
                    includeVisibleOwners, _
                    includeNonVisibleOwners, _
                    Nothing)
            End If
            Return New AppointmentsSubsetCollection(Me, _
                endDateTime, _
                startDateTime, _
                False, _
                includeVisibleOwners, _
                includeNonVisibleOwners, _
                Nothing)
        End Function

        Public Function GetAppointmentsInRange(ByVal startDateTime As DateTime, ByVal endDateTime As DateTime, ByVal owner As Owner) As AppointmentsSubsetCollection
            ' When an Owner is passed in, get appointments based on that particular owner.
            '
            If Nothing Is owner Then
                Return Me.GetAppointmentsInRange(startDateTime, endDateTime)
            End If

            Dim owners(0) As Owner
            owners(0) = owner

            Return Me.GetAppointmentsInRange(startDateTime, endDateTime, owners)
        End Function ' GetAppointmentsInRange

        ' Added overload that takes in array of Owners.
        '
        Public Function GetAppointmentsInRange(ByVal startDateTime As DateTime, ByVal endDateTime As DateTime, ByVal owners As Owner()) As AppointmentsSubsetCollection
            If startDateTime <= endDateTime Then
                Return New AppointmentsSubsetCollection(Me, startDateTime, endDateTime, False, True, False, owners)
            End If
            Return New AppointmentsSubsetCollection(Me, endDateTime, startDateTime, False, True, False, owners)
        End Function

        ' Added GetNotesInRange functions on the UltraCalendarInfo.
        '
        Public Function GetNotesInRange(ByVal startDateTime As DateTime, ByVal endDateTime As DateTime) As NotesSubsetCollection
            Return Me.GetNotesInRange(startDateTime, endDateTime, False, True)
        End Function

        ' Added an overload that takes in includeNonVisibleOwners param.
        '
        Public Function GetNotesInRange(ByVal startDateTime As DateTime, ByVal endDateTime As DateTime, ByVal includeNonVisibleOwners As Boolean) As NotesSubsetCollection
            Return Me.GetNotesInRange(startDateTime, endDateTime, includeNonVisibleOwners, True)
        End Function

        ' Added an overload that takes in include visibleOwners param.
        '
        ''' <summary>
        ''' Get the Notes from the CalendarInfo that are within the given Date Ranges.
        ''' </summary>
        ''' <param name="startDateTime"></param>
        ''' <param name="endDateTime"></param>
        ''' <returns></returns>
        Public Function GetNotesInRange(ByVal startDateTime As DateTime, _
                ByVal endDateTime As DateTime, _
                ByVal includeNonVisibleOwners As Boolean, _
                ByVal includeVisibleOwners As Boolean) _
                    As NotesSubsetCollection
            If startDateTime <= endDateTime Then
                Return New NotesSubsetCollection(Me, _
                    startDateTime, _
                    endDateTime, _
                    includeVisibleOwners, _
                    includeNonVisibleOwners, _
                    Nothing)
            End If
            Return New NotesSubsetCollection(Me, _
                endDateTime, _
                startDateTime, _
                includeVisibleOwners, _
                includeNonVisibleOwners, _
                Nothing)
        End Function


        ' Added overload that takes in one Owner.
        '
        Public Function GetNotesInRange(ByVal startDateTime As DateTime, _
                ByVal endDateTime As DateTime, _
                ByVal owner As Owner) As NotesSubsetCollection
            If Nothing Is owner Then
                Return Me.GetNotesInRange(startDateTime, endDateTime)
            End If

            Dim owners(0) As Owner
            owners(0) = owner

            Return Me.GetNotesInRange(startDateTime, _
                endDateTime, _
                owners)
        End Function

        ' Added overload that takes in array of Owners.
        '
        Public Function GetNotesInRange(ByVal startDateTime As DateTime, _
                ByVal endDateTime As DateTime, _
                ByVal owners As Owner()) As NotesSubsetCollection
            If startDateTime <= endDateTime Then
                Return New NotesSubsetCollection(Me, startDateTime, endDateTime, True, False, owners)
            End If
            Return New NotesSubsetCollection(Me, endDateTime, startDateTime, True, False, owners)
        End Function

        ' Added to return Holidays within the supplied date range.
        '
        ''' <summary>
        ''' Get the Holidays from the CalendarInfo that are within the given Date Ranges.
        ''' </summary>
        ''' <param name="startDateTime"></param>
        ''' <param name="endDateTime"></param>
        ''' <returns></returns>
        Public Function GetHolidaysInRange(ByVal startDateTime As DateTime, ByVal endDateTime As DateTime) As HolidaysSubsetCollection
            If startDateTime <= endDateTime Then
                Return New HolidaysSubsetCollection(Me, startDateTime, endDateTime)
            End If
            Return New HolidaysSubsetCollection(Me, endDateTime, startDateTime)
        End Function

#End Region

#Region " Dialogs "

        ' Added DisplayAppointmentDialog method so the user can use it to programmatically
        ' create either a newly create appt dialog or a view the existing appt to edit it.
        '
        ''' <summary>
        ''' Displays the AppointmentDialog for the specified Appointment.
        ''' </summary>
        ''' <param name="appointment">Required parameter specifying the Appointment to display the dialog for.</param>
        Public Sub DisplayAppointmentDialog(ByVal appointment As Appointment)
            If Nothing Is appointment Then
                Throw New ArgumentNullException()
            End If

            Dim apptDialog As AppointmentDialog = Nothing
            Dim existingDialog As AppointmentDialog
            If appointment.apptDialog IsNot Nothing Then
                existingDialog = appointment.apptDialog
            ElseIf appointment.RecurringAppointmentRoot IsNot Nothing AndAlso _
                   appointment.RecurringAppointmentRoot.apptDialog IsNot Nothing Then
                existingDialog = appointment.RecurringAppointmentRoot.apptDialog
            Else
                existingDialog = Nothing
            End If

            If existingDialog Is Nothing OrElse existingDialog.IsDisposed Then
                Dim eventArgs As New DisplayAppointmentDialogEventArgs(appointment, True)
                Me.OnBeforeDisplayAppointmentDialog(eventArgs)
                If eventArgs.Cancel Then
                    Exit Sub
                End If

                If Not appointment.RecurringAppointmentRoot Is Nothing Then
                    If eventArgs.RecurrenceEditType = RecurrenceEditType.UserSelect Then
                        Dim recurrenceEditTypeDialog As RecurrenceEditTypeDialog
                        If customLabel Is Nothing Then
                            recurrenceEditTypeDialog = New RecurrenceEditTypeDialog(appointment, RecurrenceEditTypeDialogType.Open)
                        Else
                            recurrenceEditTypeDialog = New RecurrenceEditTypeDialog(appointment, RecurrenceEditTypeDialogType.Open, customLabel)
                        End If

                        recurrenceEditTypeDialog.ShowDialog()

                        If recurrenceEditTypeDialog.Result = RecurrenceEditTypeDialogResult.None Then
                            Exit Sub
                        End If

                        eventArgs.RecurrenceEditType = CType(recurrenceEditTypeDialog.Result, RecurrenceEditType)
                    End If

                    If eventArgs.RecurrenceEditType = RecurrenceEditType.Series Then
                        appointment = appointment.RecurringAppointmentRoot
                    End If

                End If

                apptDialog = New AppointmentDialog(Me, appointment, True)

                appointment.apptDialog = apptDialog
            Else
                apptDialog = existingDialog
            End If

            ' The AppointmentDialog.ShowDialog does not call Activate on the dialog
            ' when Show is not called. Rather than calling showdialog, just show it modeless
            ' and activate it.
            '
            Try
                If apptDialog.WindowState = FormWindowState.Minimized Then
                    apptDialog.WindowState = FormWindowState.Normal
                End If
                apptDialog.Show()
                apptDialog.Activate()
            Catch
            End Try

        End Sub ' DisplayAppointmentDialog

        ''' <summary>
        ''' Displays the AppointmentDialog for a new Appointment.
        ''' </summary>
        ''' <param name="startDate">Start Date-Time of the Appointment.</param>
        ''' <param name="endDate">End Date-Time of the Appointment.</param>
        ''' <param name="allDayEvent">Determines if the Appointment is an AllDayEvent.</param>
        Public Sub DisplayAppointmentDialog(ByVal startDate As DateTime, ByVal endDate As DateTime, _
            ByVal allDayEvent As Boolean)
            Me.DisplayAppointmentDialog(startDate, endDate, allDayEvent, Nothing)
        End Sub

        ''' <summary>
        ''' Displays the AppointmentDialog for a new Appointment.
        ''' </summary>
        ''' <param name="startDate">Start Date-Time of the Appointment.</param>
        ''' <param name="endDate">End Date-Time of the Appointment.</param>
        ''' <param name="allDayEvent">Determines if the Appointment is an AllDayEvent.</param>
        ''' <param name="owner">Owner of the Appointment.  Default null value will result in the appointment having no owner.</param>
        Public Sub DisplayAppointmentDialog(ByVal startDate As DateTime, ByVal endDate As DateTime, _
                ByVal allDayEvent As Boolean, ByVal owner As Owner)

            Dim appointment As New Appointment(startDate, endDate)
            appointment.AllDayEvent = allDayEvent
            If Not owner Is Nothing Then
                appointment.Owner = owner
            End If


            Dim eventArgs As New DisplayAppointmentDialogEventArgs(appointment, False)
            Me.OnBeforeDisplayAppointmentDialog(eventArgs)
            If eventArgs.Cancel Then
                If Not (Me.Appointments.Contains(eventArgs.Appointment)) Then
                    appointment.Dispose()
                End If
                Exit Sub
            End If

            Try
                Dim apptDialog As New AppointmentDialog(Me, appointment, False)
                apptDialog.Show()
            Catch
            End Try

        End Sub ' DisplayAppointmentDialog

        Private ReadOnly Property ReminderDialog() As ReminderDialog
            Get
                If Me._reminderDialog Is Nothing OrElse Me._reminderDialog.IsDisposed Then
                    If Not Me.customLabel Is Nothing AndAlso Not Me.customListView Is Nothing Then
                        Me._reminderDialog = New ReminderDialog(Me, Me.customLabel, Me.customListView)
                    Else
                        Me._reminderDialog = New ReminderDialog(Me)
                    End If
                End If
                Return Me._reminderDialog
            End Get
        End Property

        Public Sub SetReminderDialogControls(ByVal subjectLabel As Label, ByVal listView As ListView)
            If Not Me.customLabel Is Nothing Then
                Me.customLabel.Dispose()
                Me.customLabel = Nothing
            End If
            Me.customLabel = subjectLabel

            If Not Me.customListView Is Nothing Then
                Me.customListView.Dispose()
                Me.customListView = Nothing
            End If
            Me.customListView = listView
        End Sub

        Friend Sub DisplayReminderDialog(ByVal appointment As Appointment)
            Try
                Dim eventArgs As New CancelableAppointmentEventArgs(appointment)
                Me.OnBeforeDisplayReminderDialog(eventArgs)
                If eventArgs.Cancel Then
                    Exit Sub
                End If

                Me.ReminderDialog.AddAppointmentReminder(appointment)

                If Not Me.ReminderDialog.Visible Then
                    Dim activeForm As System.Windows.Forms.Form = System.Windows.Forms.Form.ActiveForm
                    If Not activeForm Is Nothing AndAlso _
                        (activeForm.Modal OrElse activeForm.WindowState = FormWindowState.Minimized) Then
                        Me._reminderDialog.WindowState = FormWindowState.Minimized
                    Else
                        Me._reminderDialog.WindowState = FormWindowState.Normal
                    End If

                    Me._reminderDialog.Show()
                End If
            Catch
            End Try
        End Sub

#End Region

#End Region

#Region " Protected "

        ' DeserializationHelper
        Protected Friend Overridable Sub DeSerializationHelper(ByVal cis As CalendarInfoStreamerAllProps, _
            ByVal categories As CalendarInfoCategories)
            If categories = 0 Then Exit Sub

            If 0 <> (categories And CalendarInfoCategories.General) Then
                ' The logical day settings are restored along with the general settings.
                ' 
                Me._logicalDayOffset = cis.logicalDayOffset
                Me._logicalDayDuration = cis.logicalDayDuration
            End If

            ' Don't fire any events while we are loading object state
            ' since we could have a mixed state of stuff until we are done
            Me.loadingDeserializedProps = True
            Try

            ' Appearances
            If 0 <> (categories And CalendarInfoCategories.AppearancesCollection) Then
                If Not Me._appearances Is Nothing Then
                    RemoveHandler _appearances.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Me._appearances = cis.appearances
                If Not cis.appearances Is Nothing Then
                    AddHandler _appearances.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
            End If

            ' Appointments
            If 0 <> (categories And CalendarInfoCategories.Appointments) Then
                If Not Me._appointments Is Nothing Then
                    RemoveHandler _appointments.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Me._appointments = cis.appointments
                If Not cis.appointments Is Nothing Then
                    ' Appointments require the CalendarInfo to load
                    _appointments.InitCalendarInfo(Me)

                    AddHandler _appointments.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
            End If

            ' Years
            ' Years are loaded through the CalendarInfoStreamer
            If 0 <> (categories And CalendarInfoCategories.Years) Then Me.CalendarInfoStreamer = cis.calendarInfoStreamer

            ' Days/Weeks
            ' Load them differently from the other objects. If we don't the data will
            ' not be set into the object.... the pointer will just switch to a different
            ' one.
            ' DaysOfWeek
            If 0 <> (categories And CalendarInfoCategories.DaysOfWeek) Then
                If Not Me._daysOfWeek Is Nothing Then
                    RemoveHandler _daysOfWeek.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Me._daysOfWeek = cis.daysOfWeek
                If Not cis.daysOfWeek Is Nothing Then
                    _daysOfWeek.InitCalendarInfo(Me)
                    AddHandler _daysOfWeek.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
            End If
            ' DaysOfMonth
            If 0 <> (categories And CalendarInfoCategories.DaysOfMonth) Then
                If Not Me._daysOfMonth Is Nothing Then
                    RemoveHandler _daysOfMonth.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Me._daysOfMonth = cis.daysOfMonth
                If Not cis.daysOfMonth Is Nothing Then
                    _daysOfMonth.InitCalendarInfo(Me)
                    AddHandler _daysOfMonth.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
            End If
            ' DaysOfYear
            If 0 <> (categories And CalendarInfoCategories.DaysOfYear) Then
                If Not Me._daysOfYear Is Nothing Then
                    RemoveHandler _daysOfYear.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Me._daysOfYear = cis.daysOfYear
                If Not cis.daysOfYear Is Nothing Then
                    _daysOfYear.InitCalendarInfo(Me)
                    AddHandler _daysOfYear.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
            End If

            ' WeeksOfYear
            If 0 <> (categories And CalendarInfoCategories.WeeksOfYear) Then
                If Not Me._weeksOfYear Is Nothing Then
                    RemoveHandler _weeksOfYear.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Me._weeksOfYear = cis.weeksOfYear
                If Not cis.weeksOfYear Is Nothing Then
                    _weeksOfYear.InitCalendarInfo(Me)
                    AddHandler _weeksOfYear.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
            End If
            ' MonthsOfYear
            If 0 <> (categories And CalendarInfoCategories.MonthsOfYear) Then
                If Not Me._monthsOfYear Is Nothing Then
                    RemoveHandler _monthsOfYear.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Me._monthsOfYear = cis.monthsOfYear
                If Not cis.monthsOfYear Is Nothing Then
                    _monthsOfYear.InitCalendarInfo(Me)
                    AddHandler _monthsOfYear.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
            End If

            ' Holidays
            If 0 <> (categories And CalendarInfoCategories.Holidays) Then
                If Not Me._holidays Is Nothing Then
                    RemoveHandler _holidays.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Me._holidays = cis.holidays
                If Not cis.holidays Is Nothing Then
                    _holidays.InitCalendarInfo(Me)
                    AddHandler _holidays.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
            End If

            ' Notes
            If 0 <> (categories And CalendarInfoCategories.Notes) Then
                If Not Me._notes Is Nothing Then
                    RemoveHandler _notes.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Me._notes = cis.notes
                If Not cis.notes Is Nothing Then
                    _notes.InitCalendarInfo(Me)
                    AddHandler _notes.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
            End If

            ' Owners
            If 0 <> (categories And CalendarInfoCategories.Owners) Then
                If Not Me._owners Is Nothing Then RemoveHandler _owners.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me._owners = cis.owners
                If Not cis.owners Is Nothing Then
                    _owners.InitCalendarInfo(Me)
                    AddHandler _owners.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
            End If


            If 0 <> (categories And CalendarInfoCategories.General) Then
                'Read the properties of the CIS and move them into the local variables
                Me._appointmentActionsEnabled = cis.appointmentActionsEnabled

                Me._allowRecurringAppointments = cis.allowRecurringAppointments

                Me.FirstDayOfWeek = cis.firstDayOfWeek
                Me.MaxDate = cis.maxDate
                Me.MaxSelectedDays = cis.maxSelectedDays
                Me.MinDate = cis.minDate
                Me.SelectTypeActivity = cis.selectTypeActivity
                Me.SelectTypeDay = cis.selectTypeDay
                Me.Tag = cis.tagValue
                Me.WeekRule = cis.weekRule

                Me._reminderImage = cis.reminderImage

                Me._allowAllDayEvents = cis.allowAllDayaEvents
            End If

            Finally
                Me.loadingDeserializedProps = False
            End Try

        End Sub

        ' SerializationHelper
        Protected Friend Overridable Sub SerializationHelper(ByVal info As SerializationInfo, _
            ByVal context As StreamingContext, _
            ByVal categories As CalendarInfoCategories)

            If categories = 0 Then Exit Sub

            If 0 <> (categories And CalendarInfoCategories.General) Then
                If Me.ShouldSerializeLogicalDayOffset Then
                    Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "LogicalDayOffset", Me._logicalDayOffset)
                End If

                If Me.ShouldSerializeLogicalDayDuration Then
                    Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "LogicalDayDuration", Me._logicalDayDuration)
                End If
            End If

            ' Appearances
            If Me.ShouldSerializeAppearances AndAlso 0 <> (categories And CalendarInfoCategories.AppearancesCollection) Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Appearances", Me._appearances)
            End If

            ' Appointments
            If Me.ShouldSerializeAppointments AndAlso 0 <> (categories And CalendarInfoCategories.Appointments) Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Appointments", Me._appointments)
            End If

            ' Years
            If Me.ShouldSerializeCalendarInfoStreamer AndAlso 0 <> (categories And CalendarInfoCategories.Years) Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "CalendarInfoStreamer", Me.CalendarInfoStreamer)
            End If

            ' Days/Weeks
            If Me.ShouldSerializeDaysOfWeek AndAlso 0 <> (categories And CalendarInfoCategories.DaysOfWeek) Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "DaysOfWeek", Me._daysOfWeek)
            End If
            If Me.ShouldSerializeDaysOfMonth AndAlso 0 <> (categories And CalendarInfoCategories.DaysOfMonth) Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "DaysOfMonth", Me._daysOfMonth)
            End If
            If Me.ShouldSerializeDaysOfYear AndAlso 0 <> (categories And CalendarInfoCategories.DaysOfYear) Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "DaysOfYear", Me._daysOfYear)
            End If
            If Me.ShouldSerializeMonthsOfYear AndAlso 0 <> (categories And CalendarInfoCategories.MonthsOfYear) Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "MonthsOfYear", Me._monthsOfYear)
            End If
            If Me.ShouldSerializeWeeksOfYear AndAlso 0 <> (categories And CalendarInfoCategories.WeeksOfYear) Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "WeeksOfYear", Me._weeksOfYear)
            End If


            ' Holidays
            If ShouldSerializeHolidays AndAlso 0 <> (categories And CalendarInfoCategories.Holidays) Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Holidays", Me._holidays)
            End If

            ' Notes
            If ShouldSerializeNotes AndAlso 0 <> (categories And CalendarInfoCategories.Notes) Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Notes", Me._notes)
            End If

            ' Owners
            If Not Me._owners Is Nothing Then
                If Me._owners.ShouldSerialize _
                    AndAlso 0 <> (categories And CalendarInfoCategories.Owners) Then
                    Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Owners", Me._owners)
                End If
            End If


            If 0 <> ((categories) And CalendarInfoCategories.General) Then
                If Not Me._appointmentActionsEnabled Then
                    Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "AppointmentActionsEnabled", Me._appointmentActionsEnabled)
                End If

                If Me._allowRecurringAppointments Then
                    Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "AllowRecurringAppointments", Me._allowRecurringAppointments)
                End If

                If Me.ShouldSerializeFirstDayOfWeek Then
                    Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "FirstDayOfWeek", CInt(Me._firstDayOfWeek))
                End If
                If Me.ShouldSerializeMaxDate Then
                    Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "MaxDate", Me._maxDate)
                End If
                If Me.ShouldSerializeMaxSelectedDays Then
                    Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "MaxSelectedDays", Me._maxSelectedDays)
                End If
                If Me.ShouldSerializeMinDate Then
                    Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "MinDate", Me._minDate)
                End If
                If Me.ShouldSerializeSelectTypeActivity Then
                    Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "SelectTypeActivity", CInt(Me._selectTypeActivity))
                End If
                If Me.ShouldSerializeSelectTypeDay Then
                    Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "SelectTypeDay", CInt(Me._selectTypeDay))
                End If
                If Me.ShouldSerializeTag Then
                    Infragistics.Shared.Serialization.Utils.SerializeObjectProperty(info, "Tag", Me.Tag)
                End If
                If Me.ShouldSerializeWeekRule Then
                    Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "WeekRule", CInt(Me._weekRule))

                End If
                If Me.ShouldSerializeReminderImage Then
                    Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ReminderImage", Me._reminderImage)
                End If

                If Me.ShouldSerializeAllowAllDayEvents Then
                    Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "AllowAllDayEvents", Me._allowAllDayEvents)
                End If


            End If


        End Sub

        ' SerializationHelper

#End Region

#Region " Friends "

#Region " Activity "

        ' Added DoesDateRangeHaveActivity method in UltraCalendarInfo so users can
        ' check if any days within the specified range have activity.
        '

        ''' <summary>
        ''' Returns a boolean value indicating whether a given Day includes Activity.
        ''' </summary>
        ''' <param name="date">Date of the Day.</param>
        Private Function DoesDayHaveActivityHelper(ByVal [date] As DateTime, ByVal includeHidden As Boolean) As Boolean
            Return Me.DoesDayHaveActivityHelper([date], includeHidden, Nothing, False)
        End Function

        ' Extracted the shared code into a helper method so we can use it in the drag time drag script. 
        '
        Friend Function DoesDayHaveActivityHelper(ByVal [date] As DateTime, ByVal includeHidden As Boolean, ByVal filterByOwners() As Owner, ByVal logicalDay As Boolean) As Boolean
            Dim month As Month = Me.GetMonth([date])

            [date] = [date].Date
            Dim sdt As DateTime = UltraCalendarInfo.ForceEarliestTimeOfDay([date])
            Dim edt As DateTime = UltraCalendarInfo.ForceLatestTimeOfDay([date])

            If logicalDay Then
                Me.GetLogicalDayExtent([date], sdt, edt)
            End If

            For Each appt As Appointment In month.Appointments
                If appt.DoesDateRangeHaveActivity(sdt, edt, includeHidden) Then
                    If Nothing Is filterByOwners OrElse appt.IsAssociatedWithOwners(filterByOwners) Then
                        Return True
                    End If
                End If
            Next

            If logicalDay Then
                sdt = UltraCalendarInfo.ForceEarliestTimeOfDay([date])
                edt = UltraCalendarInfo.ForceLatestTimeOfDay([date])
            End If

            For Each note As Note In month.Notes
                If includeHidden OrElse note.VisibleResolved Then
                    If note.Date = [date] Then
                        If Not filterByOwners Is Nothing Then
                            For Each ownr As Owner In filterByOwners
                                If note.Owner Is ownr Then Return True
                            Next ownr
                        Else
                            Return True
                        End If
                    End If
                End If
            Next

            For Each h As Holiday In month.Holidays
                If includeHidden OrElse h.Visible Then
                    If UltraCalendarInfo.DoDateRangesIntersect(h.StartDate, h.EndDate, sdt, edt) Then
                        Return True
                    End If
                End If
            Next

            Return False
        End Function

        ''' <summary>
        ''' Returns a boolean value indicating whether a given Day includes Activity.
        ''' </summary>
        ''' <param name="startAndEndDate">Date of the Day.  The time portion of the date is used.</param>
        Public Function DoesDateRangeHaveActivity(ByVal startAndEndDate As DateTime) As Boolean
            Return Me.DoesDayHaveActivityHelper(startAndEndDate, True)
        End Function

        ''' <summary>
        ''' Returns a boolean value indicating whether a given date range includes Activity.
        ''' </summary>
        ''' <param name="startDate">Start date of the date range.</param>
        ''' <param name="endDate">End date of the date range.</param>
        Public Function DoesDateRangeHaveActivity(ByVal startDate As DateTime, ByVal endDate As DateTime) As Boolean
            Return Me.DoesDateRangeHaveActivity(startDate, endDate, False)
        End Function

        ''' <summary>
        ''' Returns a boolean value indicating whether a given date range includes Activity.
        ''' </summary>
        ''' <param name="startDateTime">Start Date-Time of the date range.</param>
        ''' <param name="endDateTime">End Date-Time of the date range.</param>
        ''' <param name="useTime">If false, the time portion of the Dates are ignored. If true, they are not ignored.</param>
        Public Function DoesDateRangeHaveActivity(ByVal startDateTime As DateTime, ByVal endDateTime As DateTime, ByVal useTime As Boolean) As Boolean
            Return Me.DoesDateRangeHaveActivityHelper(startDateTime, endDateTime, useTime, True)
        End Function

        Friend Function DoesDateRangeHaveActivityHelper(ByVal startDateTime As DateTime, ByVal endDateTime As DateTime, _
                                                        ByVal useTime As Boolean, ByVal includeHidden As Boolean) As Boolean
            Dim sdt As DateTime
            Dim edt As DateTime
            If startDateTime < endDateTime Then
                sdt = If(useTime, startDateTime, UltraCalendarInfo.ForceEarliestTimeOfDay(startDateTime))
                edt = If(useTime, endDateTime, UltraCalendarInfo.ForceLatestTimeOfDay(endDateTime))
            Else
                sdt = If(useTime, endDateTime, UltraCalendarInfo.ForceEarliestTimeOfDay(endDateTime))
                edt = If(useTime, startDateTime, UltraCalendarInfo.ForceLatestTimeOfDay(startDateTime))
            End If

            If Not Me._appointments Is Nothing AndAlso _
                Me._appointments.DoesDateRangeHaveActivity(sdt, edt, includeHidden) Then
                Return True
            End If



            If Not Me._holidays Is Nothing Then
                For Each h As Holiday In Me._holidays
                    If UltraCalendarInfo.DoDateRangesIntersect(h.StartDate, h.EndDate, sdt, edt) Then
                        If includeHidden OrElse h.Visible Then
                            Return True
                        End If
                    End If
                Next
            End If

            If Not Me._notes Is Nothing Then
                For Each n As Note In Me._notes
                    If n.Date >= sdt AndAlso n.Date <= edt Then
                        ' Honor the Visible property of the note.
                        '
                        If includeHidden OrElse n.Visible Then
                            Return True
                        End If
                    End If
                Next
            End If

            Return False
        End Function

        ''' <summary>
        ''' Returns a boolean value indicating whether a given Day includes Activity.
        ''' </summary>
        ''' <param name="startAndEndDate">Date of the Day.  The time portion of the date is used.</param>
        Friend Function DoesDateRangeHaveVisibleActivity(ByVal startAndEndDate As DateTime) As Boolean
            Return Me.DoesDayHaveActivityHelper(startAndEndDate, False)
        End Function

        ''' <summary>
        ''' Returns a boolean value indicating whether a given date range includes Activity.
        ''' </summary>
        ''' <param name="startDate">Start date of the date range.</param>
        ''' <param name="endDate">End date of the date range.</param>
        Friend Function DoesDateRangeHaveVisibleActivity(ByVal startDate As DateTime, ByVal endDate As DateTime) As Boolean
            Return Me.DoesDateRangeHaveVisibleActivity(startDate, endDate, False)
        End Function

        ''' <summary>
        ''' Returns a boolean value indicating whether a given date range includes Activity.
        ''' </summary>
        ''' <param name="startDateTime">Start Date-Time of the date range.</param>
        ''' <param name="endDateTime">End Date-Time of the date range.</param>
        ''' <param name="useTime">If false, the time portion of the Dates are ignored. If true, they are not ignored.</param>
        Friend Function DoesDateRangeHaveVisibleActivity(ByVal startDateTime As DateTime, ByVal endDateTime As DateTime, ByVal useTime As Boolean) As Boolean
            Return Me.DoesDateRangeHaveActivityHelper(startDateTime, endDateTime, useTime, False)
        End Function

#End Region

#Region " Reparenting / Recurrence "

        Friend Function ReparentAppointment(ByVal appointment As Appointment, ByVal destination As UltraCalendarInfo) As Boolean
            If appointment Is Nothing OrElse appointment.Disposed Then
                Return False
            End If

            If destination Is Nothing Then
                Return False
            End If

            If destination Is Me Then
                Return False
            End If

            Dim restoreAppearances As Boolean = False
            Dim wasSelected As Boolean = appointment.Selected

            Try
                appointment.IsBeingReparented = True

                If Not appointment.apptDialog Is Nothing Then
                    appointment.apptDialog.Close()
                End If

                If Not appointment.reminderDialog Is Nothing Then
                    appointment.reminderDialog.Close()
                End If

                appointment.SetAppearancesCollection(Nothing)

                Me.Appointments.Remove(appointment)

                If Me.Appointments.Contains(appointment) Then
                    restoreAppearances = True
                    Return False
                End If

                appointment.ClearCalendarInfo()

                destination.Appointments.Add(appointment)

                If Not destination.Appointments.Contains(appointment) Then
                    appointment = Me.Appointments.Add(appointment)

                    If wasSelected Then
                        appointment.Selected = wasSelected
                    End If

                    restoreAppearances = True
                    Return False
                End If

                Return True
            Catch ex As Exception
                restoreAppearances = True

                If Not Me.Appointments.Contains(appointment) AndAlso Not destination.Appointments.Contains(appointment) Then
                    appointment = Me.Appointments.Add(appointment)

                    If wasSelected Then
                        appointment.Selected = wasSelected
                    End If
                End If
            Finally
                If restoreAppearances Then
                    appointment.SetAppearancesCollection(Me.Appearances)
                End If

                appointment.IsBeingReparented = False

                If appointment.HasReminder Then
                    appointment.CheckTimer()
                End If
            End Try

            Return False
        End Function

        Friend Function DeleteRecurringAppointment(ByVal appointment As Appointment) As Boolean
            If Not appointment.RecurringAppointmentRoot Is Nothing AndAlso Not appointment.RecurringAppointmentRoot.Recurrence Is Nothing Then
                Dim eventArgs As New BeforeRecurringAppointmentDeletedEventArgs(appointment, RecurrenceEditType.UserSelect)
                Me.FireBeforeRecurringAppointmentDeleted(eventArgs)

                If eventArgs.Cancel Then
                    Return False
                End If

                Dim editType As RecurrenceEditType = eventArgs.RecurrenceEditType
                Dim recurrenceEditTypeDialog As RecurrenceEditTypeDialog

                If editType = RecurrenceEditType.UserSelect Then
                    If customLabel Is Nothing Then
                        recurrenceEditTypeDialog = New RecurrenceEditTypeDialog(appointment, RecurrenceEditTypeDialogType.Delete)
                    Else
                        recurrenceEditTypeDialog = New RecurrenceEditTypeDialog(appointment, RecurrenceEditTypeDialogType.Delete, customLabel)
                    End If

                    recurrenceEditTypeDialog.ShowDialog()

                    If recurrenceEditTypeDialog.Result = RecurrenceEditTypeDialogResult.None Then
                        Return False
                    End If

                    editType = If(recurrenceEditTypeDialog.Result = RecurrenceEditTypeDialogResult.Occurrence, _
                        RecurrenceEditType.Occurrence, RecurrenceEditType.Series)
                End If

                Dim deletedAppointment As Appointment = appointment
                Dim wasVariance As Boolean = False
                Dim seriesDeleted As Boolean = False

                If editType = RecurrenceEditType.Occurrence Then
                    wasVariance = appointment.IsVariance
                    appointment.IsRemoved = True
                Else
                    Dim root As Appointment = appointment.RecurringAppointmentRoot
                    deletedAppointment = root

                    If Not root Is Nothing Then
                        seriesDeleted = True
                        root.Recurrence = Nothing
                        Me.Appointments.Remove(root)
                    End If
                End If

                Me.FireAfterRecurringAppointmentDeleted(New AfterRecurringAppointmentDeletedEventArgs(deletedAppointment, wasVariance, seriesDeleted))
            End If

            Return True
        End Function

#End Region

#Region " Logical day helpers "

        Friend Sub ApplyLogicalDayOffset(ByRef [date] As DateTime)
            Dim offset As TimeSpan = Me.LogicalDayOffset
            Dim totalMinutes As Double = Math.Abs(offset.TotalMinutes)

            If totalMinutes < 1 Then
                Exit Sub
            End If

            [date] = [date].Add(offset)
        End Sub

        Friend Sub GetLogicalDayExtent(ByVal [date] As DateTime, ByRef startDateTime As DateTime, ByRef endDateTime As DateTime)
            Me.GetLogicalDayExtent([date], startDateTime, endDateTime, True)
        End Sub

        Friend Sub GetLogicalDayExtent(ByVal [date] As DateTime, ByRef startDateTime As DateTime, ByRef endDateTime As DateTime, ByVal adjustEndDateTime As Boolean)
            [date] = [date].Date
            startDateTime = [date]
            Me.ApplyLogicalDayOffset(startDateTime)
            endDateTime = startDateTime.Add(Me.LogicalDayDuration)

            If adjustEndDateTime Then
                endDateTime = endDateTime.AddMinutes(-1)
            End If
        End Sub

        Friend Sub BumpLogicalDayVersion()
            If Me._logicalDayVersion = Integer.MaxValue Then
                Me._logicalDayVersion = 0
                Exit Sub
            End If

            Me._logicalDayVersion += 1
        End Sub

        Friend Shared Sub PopulateListWithAppointmentTimes(ByVal calendarInfo As UltraCalendarInfo, ByVal times As ArrayList)
            Dim baseTime As DateTime = New DateTime(2005, 1, 1, 0, 0, 0)
            Dim i As Integer

            If calendarInfo Is Nothing OrElse Not calendarInfo.IsLogicalDayDifferent Then
                For i = 0 To 47
                    times.Add(baseTime.ToString(AppointmentDialog.TimeFormatString))
                    baseTime = baseTime.AddMinutes(30)
                Next
                Exit Sub
            End If

            Dim logicalStart As DateTime = baseTime
            Dim logicalEnd As DateTime = baseTime
            calendarInfo.GetLogicalDayExtent(baseTime, logicalStart, logicalEnd, False)

            Dim offset As TimeSpan = calendarInfo.LogicalDayOffset
            Dim increment As Double = 0
            Dim startTime As DateTime = If(offset <= TimeSpan.Zero, baseTime, baseTime.Add(offset))
            Dim currentTime As DateTime = startTime

            For j As Integer = 0 To 47
                currentTime = currentTime.AddMinutes(increment)
                times.Add(currentTime.ToString(AppointmentDialog.TimeFormatString))

                If j = 0 AndAlso startTime.Minute Mod 30 <> 0 Then
                    increment = 30 - startTime.Minute Mod 30
                Else
                    increment = 30
                End If

                If currentTime.AddMinutes(increment) >= logicalEnd Then
                    Exit For
                End If
            Next

            If offset < TimeSpan.Zero Then
                startTime = logicalStart
                currentTime = startTime
                increment = 0

                For k As Integer = 0 To 47
                    currentTime = currentTime.AddMinutes(increment)
                    times.Add(currentTime.ToString(AppointmentDialog.TimeFormatString))

                    If k = 0 AndAlso startTime.Minute Mod 30 <> 0 Then
                        increment = 30 - startTime.Minute Mod 30
                    Else
                        increment = 30
                    End If

                    If currentTime.AddMinutes(increment) >= baseTime Then
                        Exit Sub
                    End If
                Next
            End If
        End Sub

        Friend Function IsTimeInLogicalDay(ByVal dateTime As DateTime) As Boolean
            If Not Me.IsLogicalDayDifferent Then
                Return True
            End If

            Dim dayStart As DateTime = dateTime.Date
            Dim dayEnd As DateTime = dateTime.Date
            Me.GetLogicalDayExtent(dateTime.Date, dayStart, dayEnd, True)

            Return dateTime >= dayStart AndAlso dateTime <= dayEnd
        End Function

        Friend Function DoesDateIntersectWithAnyLogicalDay(ByVal dateToTest As DateTime) As Boolean
            Dim testDate As DateTime = dateToTest.Date
            Dim dayStart As DateTime = testDate
            Dim dayEnd As DateTime = testDate
            Me.GetLogicalDayExtent(testDate, dayStart, dayEnd, False)

            Dim duration As TimeSpan = dayEnd.Subtract(dayStart)
            If duration = defaultLogicalDayDuration Then
                Return True
            End If

            If dateToTest >= dayStart AndAlso dateToTest <= dayEnd Then
                Return True
            End If

            Dim previousStart As DateTime = dayStart.AddDays(-1)
            Dim previousEnd As DateTime = dayEnd.AddDays(-1)
            If dateToTest >= previousStart AndAlso dateToTest <= previousEnd Then
                Return True
            End If

            Dim nextStart As DateTime = dayStart.AddDays(1)
            Dim nextEnd As DateTime = dayEnd.AddDays(1)
            If dateToTest >= nextStart AndAlso dateToTest <= nextEnd Then
                Return True
            End If

            Return False
        End Function

        Friend Function DoesDateRangeIntersectWithAnyLogicalDay(ByVal startDate As DateTime, ByVal endDate As DateTime) As Boolean
            Dim duration As TimeSpan = Me.LogicalDayDuration
            If duration = defaultLogicalDayDuration Then
                Return True
            End If

            If endDate.Subtract(startDate).Duration() > duration Then
                Return True
            End If

            Return Me.DoesDateIntersectWithAnyLogicalDay(startDate) OrElse Me.DoesDateIntersectWithAnyLogicalDay(endDate)
        End Function

#End Region

#End Region

#End Region

#Region " Events "

#Region " Public "

#Region " Active Day Changed "

        ''' <summary>
        ''' Event fired before ActiveDay changes.  Use for validation.  This event is cancelable.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_E_BeforeActiveDayChanged")> _
        Public Event BeforeActiveDayChanged As BeforeActiveDayChangedEventHandler

        ''' <summary>
        ''' Event fired after TheActiveDay changes.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_E_AfterActiveDayChanged")> _
        Public Event AfterActiveDayChanged As AfterActiveDayChangedEventHandler
#End Region

        ' Used to store all the properties that the CalendarInfoChanged event is fired for
        ' stores all the important data about the property that changed and the object
        ' that it happened to. Both of these can be gathered from the PropChangeInfo object
        ' that the is return by the PropChangeInfo.PropertyId and the PropId.Source
        ''' <summary>
        ''' Event fired when a property is modified on either this object or a sub object.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_E_CalendarInfoChanged")> _
        Public Event CalendarInfoChanged As CalendarInfoChangedEventHandler

#Region " OnInitialize"
        ''' <summary>
        ''' Event fired when a Day is accessed for the first time, allowing
        ''' initialization of its default values.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_E_InitializeDay")> _
        Public Event InitializeDay As InitializeDayEventHandler

        ''' <summary>
        ''' Event fired when a Week is accessed for the first time, allowing
        ''' initialization of its default values.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_E_InitializeWeek")> _
        Public Event InitializeWeek As InitializeWeekEventHandler

        ''' <summary>
        ''' Event fired when a Month is accessed for the first time, allowing
        ''' initialization of its default values.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_E_InitializeMonth")> _
        Public Event InitializeMonth As InitializeMonthEventHandler

        ''' <summary>
        ''' Event fired when a Year is accessed for the first time, allowing
        ''' initialization of its default values.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_E_InitializeYear")> _
        Public Event InitializeYear As InitializeYearEventHandler

#End Region

#Region " Appointments "

        ''' <summary>
        ''' Occurs just before the “ New Appointment” or the “ Edit
        ''' Appointment” dialog is displayed.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_E_event")> _
        Public Event BeforeDisplayAppointmentDialog As DisplayAppointmentDialogEventHandler

        ''' <summary>
        ''' Occurs when the user clicks on the save button within the
        ''' appointment dialog. The dialog will close normally if no
        ''' listeners cancel the event.
        ''' </summary>
        Public Event ValidateAppointment As ValidateAppointmentEventHandler

        ''' <summary>
        ''' Occurs when the “ New Appointment” dialog or “ Edit
        ''' Appointment” dialog are closed either via save or cancel.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_E_AfterCloseAppointmentDialog")> _
        Public Event AfterCloseAppointmentDialog As AppointmentEventHandler

        ''' <summary>
        ''' Occurs just before the reminder dialog is displayed upon an
        ''' appointment’s reminder elapsing.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_E_BeforeDisplayReminderDialog")> _
        Public Event BeforeDisplayReminderDialog As CancelableAppointmentEventHandler

        ''' <summary>
        ''' Occurs when the reminder dialog is closed.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_E_AfterCloseReminderDialog")> _
        Public Event AfterCloseReminderDialog As System.EventHandler

        ''' <summary>
        ''' Occurs just before an action is invoked on the selected
        ''' appointment.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_E_BeforeInvokeAppointmentAction")> _
        Public Event BeforeInvokeAppointmentAction As CancelableAppointmentEventHandler

        ''' <summary>
        ''' Occurs after an action has been invoked on the selected
        ''' appointment.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_E_AfterInvokeAppointmentAction")> _
        Public Event AfterInvokeAppointmentAction As AppointmentEventHandler

#End Region

#Region " Selection "

        ''' <summary>
        ''' Occurs before the selection changes for the Notes.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_E_BeforeSelectedNotesChange")> _
        Public Event BeforeSelectedNotesChange As BeforeSelectedNotesChangeEventHandler

        ''' <summary>
        ''' Occurs after the selection changes for the Notes.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_E_AfterSelectedNotesChange")> _
        Public Event AfterSelectedNotesChange As System.EventHandler

        ''' <summary>
        ''' Occurs before the selection changes for the Appointments.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_E_BeforeSelectedAppointmentsChange")> _
        Public Event BeforeSelectedAppointmentsChange As BeforeSelectedAppointmentsChangeEventHandler

        ''' <summary>
        ''' Occurs after the selection changes for the Appointments.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_E_AfterSelectedAppointmentsChange")> _
        Public Event AfterSelectedAppointmentsChange As System.EventHandler

        ''' <summary>
        ''' Occurs before the selection changes for the Holidays.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_E_BeforeSelectedHolidaysChange")> _
        Public Event BeforeSelectedHolidaysChange As BeforeSelectedHolidaysChangeEventHandler

        ''' <summary>
        ''' Occurs after the selection changes for the Holidays.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_E_AfterSelectedHolidaysChange")> _
        Public Event AfterSelectedHolidaysChange As System.EventHandler


#End Region

#Region " Collections "

        ''' <summary>
        ''' Event fired before added to the collection.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_E_BeforeAppointmentAdded")> _
        Public Event BeforeAppointmentAdded As CancelableAppointmentEventHandler

        ''' <summary>
        ''' Event fired after added to the collection.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_E_AfterAppointmentAdded")> _
        Public Event AfterAppointmentAdded As AppointmentEventHandler

        ''' <summary>
        ''' Event fired before removed from the collection.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_E_BeforeAppointmentRemoved")> _
        Public Event BeforeAppointmentRemoved As CancelableAppointmentEventHandler

        ''' <summary>
        ''' Event fired after removed from the collection.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_E_AfterAppointmentRemoved")> _
        Public Event AfterAppointmentRemoved As System.EventHandler


        ''' <summary>
        ''' Event fired before added to the collection.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_E_BeforeHolidayAdded")> _
        Public Event BeforeHolidayAdded As CancelableHolidayEventHandler

        ''' <summary>
        ''' Event fired after added to the collection.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_E_AfterHolidayAdded")> _
        Public Event AfterHolidayAdded As HolidayEventHandler

        ''' <summary>
        ''' Event fired before removed from the collection.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_E_BeforeHolidayRemoved")> _
        Public Event BeforeHolidayRemoved As CancelableHolidayEventHandler

        ''' <summary>
        ''' Event fired after removed from the collection.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_E_AfterHolidayRemoved")> _
        Public Event AfterHolidayRemoved As System.EventHandler

        ''' <summary>
        ''' Event fired before added to the collection.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_E_BeforeNoteAdded")> _
        Public Event BeforeNoteAdded As CancelableNoteEventHandler

        ''' <summary>
        ''' Event fired after added to the collection.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_E_AfterNoteAdded")> _
        Public Event AfterNoteAdded As NoteEventHandler

        ''' <summary>
        ''' Event fired before removed from the collection.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_E_BeforeNoteRemoved")> _
        Public Event BeforeNoteRemoved As CancelableNoteEventHandler

        ''' <summary>
        ''' Event fired after removed from the collection.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_E_AfterNoteRemoved")> _
        Public Event AfterNoteRemoved As System.EventHandler


        ' fired on daterange changes
        <LocalizedDescription("LD_UltraCalendarInfo_E_BeforeSelectedDateRangeChange")> _
        Public Event BeforeSelectedDateRangeChange As BeforeSelectedDateRangeChangeEventHandler
        <LocalizedDescription("LD_UltraCalendarInfo_E_AfterSelectedDateRangeChange")> _
        Public Event AfterSelectedDateRangeChange As System.EventHandler


#End Region

#Region " Data Binding "

        ''' <summary>
        ''' Event fired when Appointment Data Binding has been initialized.
        ''' </summary>
        ''' <remarks>
        ''' i.e. An AppointmentsDataBinding has been added and the data source
        ''' has been populated.
        ''' </remarks>
        <LocalizedDescription("LD_UltraCalendarInfo_E_AppointmentDataInitialized")> _
        Public Event AppointmentDataInitialized As AppointmentDataInitializedEventHandler

        ''' <summary>
        ''' Event fired when Owner Data Binding has been initialized.
        ''' </summary>
        ''' <remarks>
        ''' i.e. An OwnersDataBinding has been added and the data source
        ''' has been populated.
        ''' </remarks>
        <LocalizedDescription("LD_UltraCalendarInfo_E_OwnerDataInitialized")> _
        Public Event OwnerDataInitialized As OwnerDataInitializedEventHandler

        ''' <summary>
        ''' Event fired when an error occurs during the getting or setting
        ''' of Appointment data from or to a data source.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_E_AppointmentDataError")> _
        Public Event AppointmentDataError As AppointmentDataErrorEventHandler

        ''' <summary>
        ''' Event fired when an error occurs during the getting or setting
        ''' of Owner data from or to a data source.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_E_OwnerDataError")> _
        Public Event OwnerDataError As OwnerDataErrorEventHandler

#End Region

        ''' <summary>
        ''' Event fired before the dialog is displayed.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_E_BeforeDisplayAppointmentRecurrenceDialog")> _
        Public Event BeforeDisplayAppointmentRecurrenceDialog As DisplayAppointmentRecurrenceDialogEventHandler

        ''' <summary>
        ''' Event fired when the dialog was closed.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_E_AfterCloseAppointmentRecurrenceDialog")> _
        Public Event AfterCloseAppointmentRecurrenceDialog As AppointmentEventHandler

        ''' <summary>
        ''' Event fired before the recurring appointment is deleted.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_E_BeforeRecurringAppointmentDeleted")> _
        Public Event BeforeRecurringAppointmentDeleted As BeforeRecurringAppointmentDeletedEventHandler

        ''' <summary>
        ''' Event fired after the recurring appointment is deleted.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_E_AfterRecurringAppointmentDeleted")> _
        Public Event AfterRecurringAppointmentDeleted As AfterRecurringAppointmentDeletedEventHandler


        ''' <summary>
        ''' Event fired when Notes Data Binding has been initialized.
        ''' </summary>
        ''' <remarks>
        ''' i.e. A Notes Data Binding has been added and the data source
        ''' has been populated.
        ''' </remarks>
        <LocalizedDescription("LD_UltraCalendarInfo_E_NoteDataInitialized")> _
        Public Event NoteDataInitialized As NoteDataInitializedEventHandler

        ''' <summary>
        ''' Event fired when an error occurs during the getting or setting
        ''' of Note data from or to a data source.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_E_NoteDataError")> _
        Public Event NoteDataError As NoteDataErrorEventHandler

        ' fired on date range change
        <LocalizedDescription("LD_UltraCalendarInfo_E_BeforeAlternateSelectedDateRangeChange")> _
        Public Event BeforeAlternateSelectedDateRangeChange As BeforeSelectedDateRangeChangeEventHandler
        <LocalizedDescription("LD_UltraCalendarInfo_E_AfterAlternateSelectedDateRangeChange")> _
        Public Event AfterAlternateSelectedDateRangeChange As System.EventHandler

        <LocalizedDescription("LD_UltraCalendarInfo_E_ValidateAppointmentRecurrence")> _
        Public Event ValidateAppointmentRecurrence As ValidateAppointmentRecurrenceEventHandler
#End Region

#Region " Properties/Events that supported the UltraDropDownCalendar "
        Private container As System.ComponentModel.IContainer

#End Region

#Region " Friends "

#Region " Active Day "

        ''' <summary>
        ''' ActiveDay is currently used in conjunction with UltraDropDownCalendar. It
        ''' stores the current date that is being viewed.  It can also be used to handle
        ''' the dates that have 'expanded.'
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        BrowsableAttribute(False)> _
        Public Property ActiveDay() As Day
            Get

                If Me._activeDay Is Nothing Then
                    Me._activeDay = Me.GetClosestSelectableDay(DateTime.Today, ClosestDayToReturn.BeforeOnOrAfter)
                End If
                Return Me._activeDay

            End Get

            Set(ByVal value As Day)
                If Me._activeDay Is value Then
                    Exit Property
                End If
                If value Is Nothing Then
                    Throw New ArgumentNullException
                End If

                If Not value Is Nothing Then
                    If Not value.EnabledResolved Then
                        value = Me.GetClosestSelectableDay(value.Date, ClosestDayToReturn.BeforeOnOrAfter)
                    End If
                End If

                ' Get the appropriate event args and fire the event
                '
                Dim eventArgs As BeforeActiveDayChangedEventArgs = New BeforeActiveDayChangedEventArgs(value)
                Me.OnBeforeActiveDayChanged(eventArgs)

                If Not eventArgs.Cancel Then
                    Me._activeDay = value
                    Me.FireCalendarInfoChangedEventHelper(Nothing, PropertyIds.ActiveDay)
                    Dim eventArgs2 As AfterActiveDayChangedEventArgs = New AfterActiveDayChangedEventArgs(value)
                    Me.OnAfterActiveDayChanged(eventArgs2)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Reset the ActiveDay to the Empty State.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetActiveDay()
            Me._activeDay = Nothing
            Me.FireCalendarInfoChangedEventHelper(Nothing, PropertyIds.ActiveDay)
        End Sub ' ResetActiveDay

#End Region

#Region " Min/MaxDate "

        ' This code verifies that the active day is within the minDate and maxDate
        ' range. If it is not, then it fixes it.
        ' It is called whenever the minDate and maxDate are changed.
        '
        ' If the ActiveDay is outside a range, then go to the closest day within
        ' min and max date.
        '
        Private Sub VerifyActiveDay()
            If Not Me._activeDay Is Nothing Then
                Dim currentDate As DateTime = Me.ActiveDay.Date

                If currentDate < Me.MinDate Then
                    Me.GetClosestSelectableDate(Me.MinDate, ClosestDayToReturn.OnOrAfter, currentDate)
                ElseIf currentDate > Me.MaxDate Then
                    Me.GetClosestSelectableDate(Me.MaxDate, ClosestDayToReturn.OnOrBefore, currentDate)
                End If
                If currentDate <> Me.ActiveDay.Date Then
                    Me.ActiveDay = Me.GetDay(currentDate, True)
                End If
            End If
        End Sub ' VerifyActiveDay

#End Region

#Region " YearHash"

        ' This hashtable is a way to store all the years in a key-value pair
        ' It was like the progressive cache in UltraDate.
        '
        Friend ReadOnly Property YearHash() As Hashtable
            Get
                If Me._yearHash Is Nothing Then
                    Me._yearHash = New Hashtable(20)
                End If
                Return Me._yearHash
            End Get
        End Property

#End Region

#Region " Week changed counter "
        ' in addition to the GetVersion counter, store separate one for week-
        ' related changes (FirstDayOfWeek, WeekRule)
        Friend ReadOnly Property WeekVersion() As Integer
            Get
                Return Me._weekVersion
            End Get
        End Property
#End Region

#Region " Event Handlers "

        ' Event Handler
        ' This is used to get the Property changes from the different
        ' subobjects so we can fire off a CalendarInfoChanged event that will
        ' include notifications on all of the sub object property changes.
        '
        Protected ReadOnly Property SubObjectPropChangeHandler() As SubObjectPropChangeEventHandler
            Get
                If Me._subObjectPropChangeHandler Is Nothing Then
                    Me._subObjectPropChangeHandler = New SubObjectPropChangeEventHandler(AddressOf Me.OnSubObjectPropChanged)
                End If
                Return Me._subObjectPropChangeHandler
            End Get
        End Property

        Private _subObjectPropChangeHandler As SubObjectPropChangeEventHandler = Nothing

#End Region

#Region " Event raisers "

        ' To indicate that the event is an internally-used event, the name of the
        ' raiser method starts with "FireXXX".
        '

        Friend Sub FireValidateAppointment(ByVal e As ValidateAppointmentEventArgs)
            Me.OnValidateAppointment(e)
        End Sub ' FireValidateAppointment

        Friend Sub FireAfterCloseAppointmentDialog(ByVal appointment As Appointment)
            Dim eventArgReceiver As AppointmentEventArgs = New AppointmentEventArgs(appointment)
            Me.OnAfterCloseAppointmentDialog(eventArgReceiver)
        End Sub


#End Region

#End Region

#End Region


        ''' <summary>
        ''' Fires the InitializeDay event
        ''' </summary>
        ''' <param name="e">InitializeDayEventArgs object</param>
        Friend Sub FireInitializeDay(ByVal e As InitializeDayEventArgs)
            Me.OnInitializeDay(e)
        End Sub

        ''' <summary>
        ''' Fires the InitializeMonth event
        ''' </summary>
        ''' <param name="e">InitializeMonthEventArgs object</param>
        Friend Sub FireInitializeMonth(ByVal e As InitializeMonthEventArgs)
            Me.OnInitializeMonth(e)
        End Sub

        ''' <summary>
        ''' Fires the InitializeWeek event
        ''' </summary>
        ''' <param name="e">InitializeWeekEventArgs object</param>
        Friend Sub FireInitializeWeek(ByVal e As InitializeWeekEventArgs)
            Me.OnInitializeWeek(e)
        End Sub

        ''' <summary>
        ''' Fires the InitializeYear event
        ''' </summary>
        ''' <param name="e">InitializeYearEventArgs object</param>
        Friend Sub FireInitializeYear(ByVal e As InitializeYearEventArgs)
            Me.OnInitializeYear(e)
        End Sub

        Friend Sub FireAfterCloseReminderDialog()
            ' Simply pass in the base System.EventArgs object instead of creating a new 
            ' subclass just for firing this event.
            '
            Dim eventArgReceiver As System.EventArgs = New System.EventArgs
            Me.OnAfterCloseReminderDialog(eventArgReceiver)
        End Sub

        Friend Sub FireBeforeInvokeAppointmentAction(ByVal e As CancelableAppointmentEventArgs)
            Me.OnBeforeInvokeAppointmentAction(e)
        End Sub

        Friend Sub FireAfterInvokeAppointmentAction(ByVal e As AppointmentEventArgs)
            Me.OnAfterInvokeAppointmentAction(e)
        End Sub

        Friend Sub FireBeforeSelectedNotesChange(ByVal e As BeforeSelectedNotesEventArgs)
            Me.OnBeforeSelectedNotesChange(e)
        End Sub

        Friend Sub FireAfterSelectedNotesChange(ByVal e As System.EventArgs)
            Me.OnAfterSelectedNotesChange(e)
        End Sub

        Friend Sub FireBeforeSelectedAppointmentsChange(ByVal e As BeforeSelectedAppointmentsEventArgs)
            Me.OnBeforeSelectedAppointmentsChange(e)
        End Sub

        Friend Sub FireAfterSelectedAppointmentsChange(ByVal e As System.EventArgs)
            Me.OnAfterSelectedAppointmentsChange(e)
        End Sub

        Friend Sub FireBeforeSelectedHolidaysChange(ByVal e As BeforeSelectedHolidaysEventArgs)
            Me.OnBeforeSelectedHolidaysChange(e)
        End Sub

        Friend Sub FireAfterSelectedHolidaysChange(ByVal e As System.EventArgs)
            Me.OnAfterSelectedHolidaysChange(e)
        End Sub

        Friend Sub FireBeforeAppointmentAdded(ByVal e As CancelableAppointmentEventArgs)
            Me.OnBeforeAppointmentAdded(e)
        End Sub

        Friend Sub FireAfterAppointmentAdded(ByVal e As AppointmentEventArgs)
            Me.OnAfterAppointmentAdded(e)
        End Sub

        Friend Sub FireBeforeAppointmentRemoved(ByVal e As CancelableAppointmentEventArgs)
            Me.OnBeforeAppointmentRemoved(e)
        End Sub

        Friend Sub FireAfterAppointmentRemoved(ByVal e As System.EventArgs)
            Me.OnAfterAppointmentRemoved(e)
        End Sub

        Friend Sub FireBeforeNoteAdded(ByVal e As CancelableNoteEventArgs)
            Me.OnBeforeNoteAdded(e)
        End Sub

        Friend Sub FireAfterNoteAdded(ByVal e As NoteEventArgs)
            Me.OnAfterNoteAdded(e)
        End Sub

        Friend Sub FireBeforeNoteRemoved(ByVal e As CancelableNoteEventArgs)
            Me.OnBeforeNoteRemoved(e)
        End Sub

        Friend Sub FireAfterNoteRemoved(ByVal e As System.EventArgs)
            Me.OnAfterNoteRemoved(e)
        End Sub

        Friend Sub FireBeforeHolidayAdded(ByVal e As CancelableHolidayEventArgs)
            Me.OnBeforeHolidayAdded(e)
        End Sub

        Friend Sub FireAfterHolidayAdded(ByVal e As HolidayEventArgs)
            Me.OnAfterHolidayAdded(e)
        End Sub

        Friend Sub FireBeforeHolidayRemoved(ByVal e As CancelableHolidayEventArgs)
            Me.OnBeforeHolidayRemoved(e)
        End Sub

        Friend Sub FireAfterHolidayRemoved(ByVal e As System.EventArgs)
            Me.OnAfterHolidayRemoved(e)
        End Sub

        Friend Sub FireBeforeSelectedDateRangeChange(ByVal e As BeforeSelectedDateRangeChangeEventArgs)
            Me.OnBeforeSelectedDateRangeChange(e)
        End Sub

        Friend Sub FireAfterSelectedDateRangeChange(ByVal e As System.EventArgs)
            Me.OnAfterSelectedDateRangeChange(e)
        End Sub

        Friend Sub FireAfterCloseAppointmentRecurrenceDialog(ByVal appointment As Appointment)
            Dim eventArgReceiver As AppointmentEventArgs = New AppointmentEventArgs(appointment)
            Me.OnAfterCloseAppointmentRecurrenceDialog(eventArgReceiver)
        End Sub

        Friend Sub FireBeforeDisplayAppointmentRecurrenceDialog(ByVal args As DisplayAppointmentRecurrenceDialogEventArgs)
            Me.OnBeforeDisplayAppointmentRecurrenceDialog(args)
        End Sub

        Friend Sub FireBeforeRecurringAppointmentDeleted(ByVal e As BeforeRecurringAppointmentDeletedEventArgs)
            Me.OnBeforeRecurringAppointmentDeleted(e)
        End Sub

        Friend Sub FireAfterRecurringAppointmentDeleted(ByVal e As AfterRecurringAppointmentDeletedEventArgs)
            Me.OnAfterRecurringAppointmentDeleted(e)
        End Sub

        Friend Sub FireBeforeAlternateSelectedDateRangeChange(ByVal e As BeforeSelectedDateRangeChangeEventArgs)
            Me.OnBeforeAlternateSelectedDateRangeChange(e)
        End Sub

        Friend Sub FireAfterAlternateSelectedDateRangeChange(ByVal e As System.EventArgs)
            Me.OnAfterAlternateSelectedDateRangeChange(e)
        End Sub

        Friend Sub FireValidateAppointmentRecurrence(ByVal e As ValidateAppointmentRecurrenceEventArgs)
            Me.OnValidateAppointmentRecurrence(e)
        End Sub

#Region " On event methods "

        Protected Overridable Sub OnCalendarInfoChanged(ByVal e As CalendarInfoChangedEventArgs)
            If Me.CalendarInfoChangedEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.CalendarInfoChanged) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.CalendarInfoChanged)
            Try
                RaiseEvent CalendarInfoChanged(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.CalendarInfoChanged)
            End Try
        End Sub

        Protected Overridable Sub OnInitializeDay(ByVal e As InitializeDayEventArgs)
            If Me.InitializeDayEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.InitializeDay) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.InitializeDay)
            Try
                RaiseEvent InitializeDay(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.InitializeDay)
            End Try
        End Sub

        Protected Overridable Sub OnInitializeWeek(ByVal e As InitializeWeekEventArgs)
            If Me.InitializeWeekEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.InitializeWeek) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.InitializeWeek)
            Try
                RaiseEvent InitializeWeek(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.InitializeWeek)
            End Try
        End Sub

        Protected Overridable Sub OnInitializeMonth(ByVal e As InitializeMonthEventArgs)
            If Me.InitializeMonthEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.InitializeMonth) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.InitializeMonth)
            Try
                RaiseEvent InitializeMonth(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.InitializeMonth)
            End Try
        End Sub

        Protected Overridable Sub OnInitializeYear(ByVal e As InitializeYearEventArgs)
            If Me.InitializeYearEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.InitializeYear) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.InitializeYear)
            Try
                RaiseEvent InitializeYear(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.InitializeYear)
            End Try
        End Sub

        Protected Overridable Sub OnAfterActiveDayChanged(ByVal e As AfterActiveDayChangedEventArgs)
            If Me.AfterActiveDayChangedEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.AfterActiveDayChanged) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.AfterActiveDayChanged)
            Try
                RaiseEvent AfterActiveDayChanged(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.AfterActiveDayChanged)
            End Try
        End Sub

        Protected Overridable Sub OnBeforeActiveDayChanged(ByVal e As BeforeActiveDayChangedEventArgs)
            If Me.BeforeActiveDayChangedEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.BeforeActiveDayChanged) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.BeforeActiveDayChanged)
            Try
                RaiseEvent BeforeActiveDayChanged(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.BeforeActiveDayChanged)
            End Try
        End Sub

        Protected Overridable Sub OnBeforeDisplayAppointmentDialog(ByVal e As DisplayAppointmentDialogEventArgs)
            If Me.BeforeDisplayAppointmentDialogEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.BeforeDisplayAppointmentDialog) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.BeforeDisplayAppointmentDialog)
            Try
                RaiseEvent BeforeDisplayAppointmentDialog(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.BeforeDisplayAppointmentDialog)
            End Try
        End Sub

        Protected Overridable Sub OnAfterCloseAppointmentDialog(ByVal e As AppointmentEventArgs)
            If Me.AfterCloseAppointmentDialogEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.AfterCloseAppointmentDialog) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.AfterCloseAppointmentDialog)
            Try
                RaiseEvent AfterCloseAppointmentDialog(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.AfterCloseAppointmentDialog)
            End Try
        End Sub

        Protected Overridable Sub OnBeforeDisplayAppointmentRecurrenceDialog(ByVal e As DisplayAppointmentRecurrenceDialogEventArgs)
            If Me.BeforeDisplayAppointmentRecurrenceDialogEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.BeforeDisplayAppointmentRecurrenceDialog) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.BeforeDisplayAppointmentRecurrenceDialog)
            Try
                RaiseEvent BeforeDisplayAppointmentRecurrenceDialog(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.BeforeDisplayAppointmentRecurrenceDialog)
            End Try
        End Sub

        Protected Overridable Sub OnAfterCloseAppointmentRecurrenceDialog(ByVal e As AppointmentEventArgs)
            If Me.AfterCloseAppointmentRecurrenceDialogEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.AfterCloseAppointmentRecurrenceDialog) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.AfterCloseAppointmentRecurrenceDialog)
            Try
                RaiseEvent AfterCloseAppointmentRecurrenceDialog(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.AfterCloseAppointmentRecurrenceDialog)
            End Try
        End Sub

        Protected Overridable Sub OnBeforeDisplayReminderDialog(ByVal e As CancelableAppointmentEventArgs)
            If Me.BeforeDisplayReminderDialogEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.BeforeDisplayReminderDialog) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.BeforeDisplayReminderDialog)
            Try
                RaiseEvent BeforeDisplayReminderDialog(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.BeforeDisplayReminderDialog)
            End Try
        End Sub

        Protected Overridable Sub OnAfterCloseReminderDialog(ByVal e As System.EventArgs)
            If Me.AfterCloseReminderDialogEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.AfterCloseReminderDialog) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.AfterCloseReminderDialog)
            Try
                RaiseEvent AfterCloseReminderDialog(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.AfterCloseReminderDialog)
            End Try
        End Sub

        Protected Overridable Sub OnBeforeInvokeAppointmentAction(ByVal e As CancelableAppointmentEventArgs)
            If Me.BeforeInvokeAppointmentActionEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.BeforeInvokeAppointmentAction) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.BeforeInvokeAppointmentAction)
            Try
                RaiseEvent BeforeInvokeAppointmentAction(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.BeforeInvokeAppointmentAction)
            End Try
        End Sub

        Protected Overridable Sub OnAfterInvokeAppointmentAction(ByVal e As AppointmentEventArgs)
            If Me.AfterInvokeAppointmentActionEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.AfterInvokeAppointmentAction) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.AfterInvokeAppointmentAction)
            Try
                RaiseEvent AfterInvokeAppointmentAction(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.AfterInvokeAppointmentAction)
            End Try
        End Sub

        Protected Overridable Sub OnBeforeSelectedNotesChange(ByVal e As BeforeSelectedNotesEventArgs)
            If Me.BeforeSelectedNotesChangeEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.BeforeSelectedNotesChange) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.BeforeSelectedNotesChange)
            Try
                RaiseEvent BeforeSelectedNotesChange(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.BeforeSelectedNotesChange)
            End Try
        End Sub

        Protected Overridable Sub OnAfterSelectedNotesChange(ByVal e As System.EventArgs)
            If Me.AfterSelectedNotesChangeEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.AfterSelectedNotesChange) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.AfterSelectedNotesChange)
            Try
                RaiseEvent AfterSelectedNotesChange(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.AfterSelectedNotesChange)
            End Try
        End Sub

        Protected Overridable Sub OnBeforeSelectedHolidaysChange(ByVal e As BeforeSelectedHolidaysEventArgs)
            If Me.BeforeSelectedHolidaysChangeEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.BeforeSelectedHolidaysChange) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.BeforeSelectedHolidaysChange)
            Try
                RaiseEvent BeforeSelectedHolidaysChange(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.BeforeSelectedHolidaysChange)
            End Try
        End Sub

        Protected Overridable Sub OnAfterSelectedHolidaysChange(ByVal e As System.EventArgs)
            If Me.AfterSelectedHolidaysChangeEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.AfterSelectedHolidaysChange) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.AfterSelectedHolidaysChange)
            Try
                RaiseEvent AfterSelectedHolidaysChange(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.AfterSelectedHolidaysChange)
            End Try
        End Sub

        Protected Overridable Sub OnBeforeSelectedAppointmentsChange(ByVal e As BeforeSelectedAppointmentsEventArgs)
            If Me.BeforeSelectedAppointmentsChangeEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.BeforeSelectedAppointmentsChange) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.BeforeSelectedAppointmentsChange)
            Try
                RaiseEvent BeforeSelectedAppointmentsChange(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.BeforeSelectedAppointmentsChange)
            End Try
        End Sub

        Protected Overridable Sub OnAfterSelectedAppointmentsChange(ByVal e As System.EventArgs)
            If Me.AfterSelectedAppointmentsChangeEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.AfterSelectedAppointmentsChange) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.AfterSelectedAppointmentsChange)
            Try
                RaiseEvent AfterSelectedAppointmentsChange(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.AfterSelectedAppointmentsChange)
            End Try
        End Sub

        Protected Overridable Sub OnBeforeAppointmentAdded(ByVal e As CancelableAppointmentEventArgs)
            If Me.BeforeAppointmentAddedEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.BeforeAppointmentAdded) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.BeforeAppointmentAdded)
            Try
                RaiseEvent BeforeAppointmentAdded(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.BeforeAppointmentAdded)
            End Try
        End Sub

        Protected Overridable Sub OnAfterAppointmentAdded(ByVal e As AppointmentEventArgs)
            If Me.AfterAppointmentAddedEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.AfterAppointmentAdded) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.AfterAppointmentAdded)
            Try
                RaiseEvent AfterAppointmentAdded(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.AfterAppointmentAdded)
            End Try
        End Sub

        Protected Overridable Sub OnBeforeAppointmentRemoved(ByVal e As CancelableAppointmentEventArgs)
            If Me.BeforeAppointmentRemovedEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.BeforeAppointmentRemoved) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.BeforeAppointmentRemoved)
            Try
                RaiseEvent BeforeAppointmentRemoved(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.BeforeAppointmentRemoved)
            End Try
        End Sub

        Protected Overridable Sub OnAfterAppointmentRemoved(ByVal e As System.EventArgs)
            If Me.AfterAppointmentRemovedEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.AfterAppointmentRemoved) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.AfterAppointmentRemoved)
            Try
                RaiseEvent AfterAppointmentRemoved(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.AfterAppointmentRemoved)
            End Try
        End Sub

        Protected Overridable Sub OnBeforeNoteAdded(ByVal e As CancelableNoteEventArgs)
            If Me.BeforeNoteAddedEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.BeforeNoteAdded) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.BeforeNoteAdded)
            Try
                RaiseEvent BeforeNoteAdded(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.BeforeNoteAdded)
            End Try
        End Sub

        Protected Overridable Sub OnAfterNoteAdded(ByVal e As NoteEventArgs)
            If Me.AfterNoteAddedEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.AfterNoteAdded) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.AfterNoteAdded)
            Try
                RaiseEvent AfterNoteAdded(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.AfterNoteAdded)
            End Try
        End Sub

        Protected Overridable Sub OnBeforeNoteRemoved(ByVal e As CancelableNoteEventArgs)
            If Me.BeforeNoteRemovedEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.BeforeNoteRemoved) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.BeforeNoteRemoved)
            Try
                RaiseEvent BeforeNoteRemoved(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.BeforeNoteRemoved)
            End Try
        End Sub

        Protected Overridable Sub OnAfterNoteRemoved(ByVal e As System.EventArgs)
            If Me.AfterNoteRemovedEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.AfterNoteRemoved) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.AfterNoteRemoved)
            Try
                RaiseEvent AfterNoteRemoved(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.AfterNoteRemoved)
            End Try
        End Sub

        Protected Overridable Sub OnBeforeHolidayAdded(ByVal e As CancelableHolidayEventArgs)
            If Me.BeforeHolidayAddedEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.BeforeHolidayAdded) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.BeforeHolidayAdded)
            Try
                RaiseEvent BeforeHolidayAdded(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.BeforeHolidayAdded)
            End Try
        End Sub

        Protected Overridable Sub OnAfterHolidayAdded(ByVal e As HolidayEventArgs)
            If Me.AfterHolidayAddedEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.AfterHolidayAdded) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.AfterHolidayAdded)
            Try
                RaiseEvent AfterHolidayAdded(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.AfterHolidayAdded)
            End Try
        End Sub

        Protected Overridable Sub OnBeforeHolidayRemoved(ByVal e As CancelableHolidayEventArgs)
            If Me.BeforeHolidayRemovedEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.BeforeHolidayRemoved) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.BeforeHolidayRemoved)
            Try
                RaiseEvent BeforeHolidayRemoved(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.BeforeHolidayRemoved)
            End Try
        End Sub

        Protected Overridable Sub OnAfterHolidayRemoved(ByVal e As System.EventArgs)
            If Me.AfterHolidayRemovedEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.AfterHolidayRemoved) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.AfterHolidayRemoved)
            Try
                RaiseEvent AfterHolidayRemoved(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.AfterHolidayRemoved)
            End Try
        End Sub

        Protected Overridable Sub OnBeforeSelectedDateRangeChange(ByVal e As BeforeSelectedDateRangeChangeEventArgs)
            If Me.BeforeSelectedDateRangeChangeEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.BeforeSelectedDateRangeChange) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.BeforeSelectedDateRangeChange)
            Try
                RaiseEvent BeforeSelectedDateRangeChange(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.BeforeSelectedDateRangeChange)
            End Try
        End Sub

        Protected Overridable Sub OnAfterSelectedDateRangeChange(ByVal e As System.EventArgs)
            If Me.AfterSelectedDateRangeChangeEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.AfterSelectedDateRangeChange) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.AfterSelectedDateRangeChange)
            Try
                RaiseEvent AfterSelectedDateRangeChange(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.AfterSelectedDateRangeChange)
            End Try
        End Sub

        Protected Overridable Sub OnValidateAppointment(ByVal e As ValidateAppointmentEventArgs)
            If Me.ValidateAppointmentEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.ValidateAppointment) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.ValidateAppointment)
            Try
                RaiseEvent ValidateAppointment(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.ValidateAppointment)
            End Try
        End Sub

        Protected Overridable Sub OnBeforeRecurringAppointmentDeleted(ByVal e As BeforeRecurringAppointmentDeletedEventArgs)
            If e Is Nothing Then
                Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_59"), SR.GetString("LE_ArgumentNullException_69"))
            End If

            If Me.BeforeRecurringAppointmentDeletedEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.BeforeRecurringAppointmentDeleted) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.BeforeRecurringAppointmentDeleted)
            Try
                RaiseEvent BeforeRecurringAppointmentDeleted(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.BeforeRecurringAppointmentDeleted)
            End Try
        End Sub

        Protected Overridable Sub OnAfterRecurringAppointmentDeleted(ByVal e As AfterRecurringAppointmentDeletedEventArgs)
            If e Is Nothing Then
                Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_59"), SR.GetString("LE_ArgumentNullException_69"))
            End If

            If Me.AfterRecurringAppointmentDeletedEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.AfterRecurringAppointmentDeleted) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.AfterRecurringAppointmentDeleted)
            Try
                RaiseEvent AfterRecurringAppointmentDeleted(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.AfterRecurringAppointmentDeleted)
            End Try
        End Sub

        Protected Overridable Sub OnValidateAppointmentRecurrence(ByVal e As ValidateAppointmentRecurrenceEventArgs)
            If Me.ValidateAppointmentRecurrenceEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.ValidateAppointmentRecurrence) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.ValidateAppointmentRecurrence)
            Try
                RaiseEvent ValidateAppointmentRecurrence(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.ValidateAppointmentRecurrence)
            End Try
        End Sub

        Protected Overridable Sub OnBeforeAlternateSelectedDateRangeChange(ByVal e As BeforeSelectedDateRangeChangeEventArgs)
            If Me.BeforeAlternateSelectedDateRangeChangeEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.BeforeAlternateSelectedDateRangeChange) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.BeforeAlternateSelectedDateRangeChange)
            Try
                RaiseEvent BeforeAlternateSelectedDateRangeChange(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.BeforeAlternateSelectedDateRangeChange)
            End Try
        End Sub

        Protected Overridable Sub OnAfterAlternateSelectedDateRangeChange(ByVal e As System.EventArgs)
            If Me.AfterAlternateSelectedDateRangeChangeEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.AfterAlternateSelectedDateRangeChange) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.AfterAlternateSelectedDateRangeChange)
            Try
                RaiseEvent AfterAlternateSelectedDateRangeChange(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.AfterAlternateSelectedDateRangeChange)
            End Try
        End Sub

#End Region

#Region "IsDesignMode"

        '  The DesignMode property is a protected
        '  instance property of the System.ComponentModel.Component class,
        '  therefore the IsDesignMode property was required.
        '  The value is only True when the object is sited in a designer.
        '  In all other cases, the property returns false.
        ' 
        Friend ReadOnly Property IsDesignMode() As Boolean
            Get
                Return Me.DesignMode()
            End Get
        End Property

        Friend Shadows ReadOnly Property DesignMode() As Boolean
            Get
                Return MyBase.DesignMode
            End Get
        End Property

#End Region


#Region "NextDay/PreviousDayIsInMinMaxRange"

        ' next day is in min-max range
        Friend ReadOnly Property NextDayIsInMinMaxRange() As Boolean
            Get
                If Not Me.ActiveDay Is Nothing Then

                    ' unmodified date
                    Dim activeDayDate As DateTime = Me.ActiveDay.Date

                    ' Use GetClosestSelectableDate to find the next selectable day.
                    ' 
                    Dim nextDay As DateTime = activeDayDate
                    Return Me.GetClosestSelectableDate(activeDayDate, ClosestDayToReturn.After, nextDay)
                End If

                Return False
            End Get
        End Property

        ' previous day is in min-max range
        Friend ReadOnly Property PreviousDayIsInMinMaxRange() As Boolean
            Get
                If Not Me.ActiveDay Is Nothing Then

                    ' unmodified date
                    Dim activeDayDate As DateTime = Me.ActiveDay.Date

                    ' Use GetClosestSelectableDate to find the previous selectable day.
                    ' 
                    Dim prevDay As DateTime = activeDayDate
                    Return Me.GetClosestSelectableDate(activeDayDate, ClosestDayToReturn.Before, prevDay)

                End If

                Return False
            End Get
        End Property

#End Region

        ' Added a way to determine if the logical day is different than the entire day.
        ' 
        Friend ReadOnly Property IsLogicalDayDifferent() As Boolean
            Get
                Return Me.LogicalDayOffset <> TimeSpan.Zero OrElse Me.LogicalDayDuration <> UltraCalendarInfo.defaultLogicalDayDuration
            End Get
        End Property

#Region " Data binding "

#Region " Appointment Data Binding "

        ''' <summary>
        ''' A collection of AppointmentDataBinding objects which are used to bind Appointment objects to a Data Source.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_P_DataBindingsForAppointments"), _
        LocalizedCategory("LC_Data"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property DataBindingsForAppointments() As AppointmentsDataBinding
            Get
                If Me._dataBindingsForAppointments Is Nothing Then
                    Me._dataBindingsForAppointments = New AppointmentsDataBinding(Me)
                    AddHandler _dataBindingsForAppointments.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me._dataBindingsForAppointments
            End Get

        End Property

        ''' <summary>
        ''' Check to determine if any settings are worth serializing
        ''' </summary>
        Protected Function ShouldSerializeDataBindingsForAppointments() As Boolean
            Return Not Me._dataBindingsForAppointments Is Nothing AndAlso Me._dataBindingsForAppointments.ShouldSerialize()
        End Function ' ShouldSerializeDataBindingsForAppointments()

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetDataBindingsForAppointments()
            If Not Me._dataBindingsForAppointments Is Nothing Then
                Me._dataBindingsForAppointments.Reset()
            End If
        End Sub

#End Region

#Region " Owner Data Binding "

        ''' <summary>
        ''' A collection of OwnerDataBinding objects which are used to bind Owner objects to a Data Source.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalendarInfo_P_DataBindingsForOwners"), _
        LocalizedCategory("LC_Data"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property DataBindingsForOwners() As OwnersDataBinding
            Get
                If Me._dataBindingsForOwners Is Nothing Then
                    Me._dataBindingsForOwners = New OwnersDataBinding(Me)
                    AddHandler _dataBindingsForOwners.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me._dataBindingsForOwners
            End Get

        End Property

        ''' <summary>
        ''' Check to determine if any settings are worth serializing
        ''' </summary>
        Protected Function ShouldSerializeDataBindingsForOwners() As Boolean
            Return Not Me._dataBindingsForOwners Is Nothing AndAlso Me._dataBindingsForOwners.ShouldSerialize()
        End Function ' ShouldSerializeDataBindingsForOwners()

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetDataBindingsForOwners()
            If Not Me._dataBindingsForOwners Is Nothing Then
                Me._dataBindingsForOwners.Reset()
            End If
        End Sub

#End Region

#Region " Note Data Binding "

        ''' <summary>
        ''' A collection of NoteDataBinding objects which are used to bind Note objects to a Data Source.
        ''' </summary>
        <LocalizedDescription("UltraCalendarInfo_P_DataBindingsForNotes"), _
        LocalizedCategory("LC_Data"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property DataBindingsForNotes() As NotesDataBinding
            Get
                If Me._dataBindingsForNotes Is Nothing Then
                    Me._dataBindingsForNotes = New NotesDataBinding(Me)
                    AddHandler _dataBindingsForNotes.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me._dataBindingsForNotes
            End Get
        End Property

        ''' <summary>
        ''' Check to determine if any settings are worth serializing
        ''' </summary>
        Protected Function ShouldSerializeDataBindingsForNotes() As Boolean
            Return Not Me._dataBindingsForNotes Is Nothing AndAlso Me._dataBindingsForNotes.ShouldSerialize()
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetDataBindingsForNotes()
            If Not Me._dataBindingsForNotes Is Nothing Then
                Me._dataBindingsForNotes.Reset()
            End If
        End Sub

#End Region

#End Region

#Region " Protected "

#Region " Data Initialized "
        ''' <summary>
        ''' Fired when Appointment Data Binding has been initialized.
        ''' i.e. An AppointmentsDataBinding has been added and the data source
        ''' has been populated.
        ''' </summary>
        Protected Friend Overridable Sub OnAppointmentDataInitialized(ByVal e As AppointmentDataInitializedEventArgs)
            If Me.AppointmentDataInitializedEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.AppointmentDataInitialized) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.AppointmentDataInitialized)
            Try
                RaiseEvent AppointmentDataInitialized(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.AppointmentDataInitialized)
            End Try

        End Sub 'OnAppointmentDataInitialized

        ''' <summary>
        ''' Fired when Owner Data Binding has been initialized.
        ''' i.e. An Owner DataBinding has been added and the data source
        ''' has been populated.
        ''' </summary>
        Protected Friend Overridable Sub OnOwnerDataInitialized(ByVal e As OwnerDataInitializedEventArgs)
            If Me.OwnerDataInitializedEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.OwnerDataInitialized) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.OwnerDataInitialized)
            Try
                ' Raise the event.
                RaiseEvent OwnerDataInitialized(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.OwnerDataInitialized)
            End Try
        End Sub 'OnOwnerDataInitialized

        ''' <summary>
        ''' Fired when Note Data Binding has been initialized.
        ''' </summary>
        Protected Friend Overridable Sub OnNoteDataInitialized(ByVal e As NoteDataInitializedEventArgs)
            If Me.NoteDataInitializedEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.NoteDataInitialized) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.NoteDataInitialized)
            Try
                RaiseEvent NoteDataInitialized(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.NoteDataInitialized)
            End Try
        End Sub 'OnNoteDataInitialized

#End Region

#Region " Data Error "

        ''' <summary>
        ''' Fired when an error occurs during the getting or setting
        ''' of Appointment data from or to a data source.
        ''' </summary>
        Protected Friend Overridable Sub OnAppointmentDataError(ByVal e As AppointmentDataErrorEventArgs)
            If Me.AppointmentDataErrorEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.AppointmentDataError) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.AppointmentDataError)
            Try
                RaiseEvent AppointmentDataError(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.AppointmentDataError)
            End Try

        End Sub 'OnAppointmentDataError

        ''' <summary>
        ''' Fired when an error occurs during the getting or setting
        ''' of Owner data from or to a data source.
        ''' </summary>
        Protected Friend Overridable Sub OnOwnerDataError(ByVal e As OwnerDataErrorEventArgs)
            If Me.OwnerDataErrorEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.OwnerDataError) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.OwnerDataError)
            Try
                RaiseEvent OwnerDataError(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.OwnerDataError)
            End Try

        End Sub 'OnOwnerDataError

        ''' <summary>
        ''' Fired when an error occurs during the getting or setting
        ''' of Note data from or to a data source.
        ''' </summary>
        Protected Friend Overridable Sub OnNoteDataError(ByVal e As NoteDataErrorEventArgs)
            If Me.NoteDataErrorEvent Is Nothing Then
                Exit Sub
            End If

            If Not Me.EventManager.CanFireEvent(CalendarInfoEventIds.NoteDataError) Then
                Return
            End If
            Me.EventManager.IncrementInProgress(CalendarInfoEventIds.NoteDataError)
            Try
                RaiseEvent NoteDataError(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(CalendarInfoEventIds.NoteDataError)
            End Try
        End Sub 'OnNoteDataError

#End Region

#End Region

#Region " Public shared methods "

        ''' <summary>
        ''' Generates a string containing an iCalendar formatted version of an Appointment.
        ''' </summary>
        ''' <param name="appointment">Appointment to export to iCalendar.</param>
        ''' <returns>Returns the appointment exported in iCalendar format.</returns>
        Public Shared Function ExportICalendar(ByVal appointment As Appointment) As String
            Dim builder As New System.Text.StringBuilder

            Appointment.AppendICalendarHeader(builder)
            appointment.AppendAppointment(builder)
            Appointment.AppendICalendarFooter(builder)

            Return builder.ToString()
        End Function

        ''' <summary>
        ''' Writes an appointment in iCalendar format to a stream.
        ''' </summary>
        ''' <param name="appointment">Appointment to export to iCalendar.</param>
        ''' <param name="stream">Stream to write Appointment to.</param>
        Public Shared Sub ExportICalendar(ByVal appointment As Appointment, ByVal stream As System.IO.Stream)
            Dim iCalendar As String
            iCalendar = UltraCalendarInfo.ExportICalendar(appointment)
            Dim bytes As Byte() = New System.Text.UTF8Encoding(False).GetBytes(iCalendar)
            stream.Write( _
                bytes, _
                0, _
                bytes.Length)
        End Sub

        ''' <summary>
        ''' Generates a string containing an iCalendar formatted version of an array of Appointments.
        ''' </summary>
        ''' <param name="appointments">Array of Appointments to export to iCalendar.</param>
        ''' <returns>Returns the appointments exported in iCalendar format.</returns>
        Public Shared Function ExportICalendar(ByVal appointments() As Appointment) As String
            Dim builder As New System.Text.StringBuilder

            Appointment.AppendICalendarHeader(builder)

            Dim appt As Appointment
            For Each appt In appointments
                appt.AppendAppointment(builder)
            Next

            Appointment.AppendICalendarFooter(builder)

            Return builder.ToString()
        End Function

        ''' <summary>
        ''' Writes an array of appointments in iCalendar format to a stream.
        ''' </summary>
        ''' <param name="appointments"> Array of Appointments to export to iCalendar.</param>
        ''' <param name="stream">Stream to write Appointment to.</param>
        Public Shared Sub ExportICalendar(ByVal appointments() As Appointment, ByVal stream As System.IO.Stream)
            Dim iCalendar As String
            iCalendar = UltraCalendarInfo.ExportICalendar(appointments)
            Dim bytes As Byte() = New System.Text.UTF8Encoding(False).GetBytes(iCalendar)
            stream.Write( _
                bytes, _
                0, _
                bytes.Length)
        End Sub

#End Region

    End Class ' UltraCalendarInfo

End Namespace
