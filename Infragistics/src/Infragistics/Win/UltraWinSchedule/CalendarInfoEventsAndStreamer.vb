#Region "Using directives"
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Infragistics.Shared
#End Region ' Using directives

Namespace Infragistics.Win.UltraWinSchedule

#Region "Infrastructure"

#Region "CalendarInfoEventManager class"

    ''' <summary>
    ''' Class that provides access to the <see cref="CalendarInfoEventIds">events</see> of the ultra calendar.
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">The calendar infrastructure includes an event model that allows you
    ''' control which events are enabled and disabled. In addition, the model allows you to block events from
    ''' being fired and also determine if an event is currently being processed. 
    ''' </p>
    ''' <p class="body">Please refer to the event model documentation for a detailed
    ''' overview of the event model for the Ultra Calendar.</p>
    ''' <p class="body">Please refer to the <see cref="CalendarInfoEventIds">events</see> that are
    ''' available for the <see cref="UltraCalendarInfo"/> control.</p>
    ''' <seealso cref="UltraCalendarInfo.Events"/>
    ''' <seealso cref="CalendarInfoEventIds"/>
    ''' </remarks>
    Public Class CalendarInfoEventManager
        Inherits Infragistics.Shared.EventManagerBase

#Region "Member Vars"

        ''' <summary>
        ''' Set once by the constructor; the manager offers no way to change it afterwards.
        ''' </summary>
        Private _calendarInfo As UltraCalendarInfo

#End Region ' Member Vars

#Region "Constructor"

        ' marked as internal since this class should only be instantiated from within this assembly
        '
        Friend Sub New(ByVal calendarInfo As UltraCalendarInfo)
            ' The group index lists below use ids up to 45, which is within this count.
            MyBase.New(47) ' total number of events
            Me._calendarInfo = calendarInfo
        End Sub

#End Region ' Constructor

#Region "CalendarInfo"

        ''' <summary>
        ''' Returns a reference to the <see cref="UltraCalendarInfo"/> control.
        ''' </summary>
        ''' <remarks>
        ''' <p class="note"><b>Note:</b> calling any properties or methods on the returned
        ''' CalendarInfo object or some of its associated child objects may cause events to be generated.
        ''' </p>
        ''' </remarks>
        <Browsable(False)> _
        Public ReadOnly Property CalendarInfo() As UltraCalendarInfo
            Get
                Return Me._calendarInfo
            End Get
        End Property

#End Region ' CalendarInfo

#Region "InProgress"

        ''' <summary>
        ''' Indicates whether or not a particular event is currently being processed.
        ''' </summary>
        ''' <param name="eventid">Identifies the event whose processing status you wish to obtain</param>
        ''' <remarks>
        ''' <p class="body">This method allows you to determine whether a particular event 
        ''' action is currently being processed.
        ''' Returns true if the specified event is currently being processed; false, if the event action
        ''' is not being processed.</p>
        ''' </remarks>
        ''' <seealso cref="CalendarInfoEventManager.IsEnabled(CalendarInfoEventIds)"/>
        ''' <seealso cref="CalendarInfoEventManager.SetEnabled(CalendarInfoEventIds, Boolean)"/>
        Public Overloads Function InProgress(ByVal eventid As CalendarInfoEventIds) As Boolean
            ' Each wrapper passes the enum's Integer value, which the base class uses as the event
            ' index.
            Return MyBase.InProgress(CInt(eventid))
        End Function

#End Region 'InProgress

#Region "IsEnabled"

        ''' <summary>
        ''' Returns true if the event is enabled and false if it isn't. 
        ''' </summary>
        ''' <param name="eventid">Identifies the event whose status you wish to check</param>
        ''' <remarks>
        ''' <p class="body">This method allows you to determine whether a particular event is
        ''' enabled.
        ''' Returns true if the specified event is enabled; false if it isn't.</p>
        ''' </remarks>
        ''' <seealso cref="CalendarInfoEventManager.SetEnabled(CalendarInfoEventIds, Boolean)"/>
        Public Overloads Function IsEnabled(ByVal eventid As CalendarInfoEventIds) As Boolean
            Return MyBase.IsEnabled(CInt(eventid))
        End Function

#End Region 'IsEnabled

#Region "SetEnabled"

        ''' <summary>
        ''' Disables or enables the specified event
        ''' </summary>
        ''' <param name="eventid">Identifies the event that you wish to enable or disable.</param>
        ''' <param name="enabled">Boolean value indicating whether the event should be enabled or disabled.</param>
        ''' <remarks>
        ''' <p class="body">This method allows you to enable/disable an event notification.</p>
        ''' <p class="body">By default, all events are enabled.</p>
        ''' </remarks>
        ''' <seealso cref="CalendarInfoEventManager.IsEnabled(CalendarInfoEventIds)"/>
        Public Overloads Sub SetEnabled(ByVal eventid As CalendarInfoEventIds, ByVal enabled As Boolean)
            ' Affects only the one id. The group overload below changes several ids at once.
            MyBase.SetEnabled(CInt(eventid), enabled)
        End Sub

        ''' <summary>
        ''' Returns true only if all events in the specified group are enabled
        ''' </summary>
        ''' <param name="group">Identifies the group of events whose status you wish to check</param>
        ''' <remarks>
        ''' <p class="body">This method allows you to determine whether all events in the group are
        ''' enabled.
        ''' Returns true if all events in the specified group are enabled.</p>
        ''' </remarks>
        ''' <seealso cref="CalendarInfoEventManager.SetEnabled(CalendarInfoEventGroups, Boolean)"/>
        Public Overloads Function IsEnabled(ByVal group As CalendarInfoEventGroups) As Boolean
            ' Unrecognised group values return False.
            Select Case group
                Case CalendarInfoEventGroups.AllEvents
                    ' AllEvents uses the base AllEventsEnabled flag rather than an index list.
                    Return Me.AllEventsEnabled

                Case CalendarInfoEventGroups.BeforeEvents
                    ' True only when every id in the Before list is enabled. Ids in neither list
                    ' do not affect the result.
                    Return MyBase.IsEnabled(Me.BeforeEventIndexes)

                Case CalendarInfoEventGroups.AfterEvents
                    Return MyBase.IsEnabled(Me.AfterEventIndexes)
            End Select
            Return False
        End Function

        ''' <summary>
        ''' Enables or disables all events in the specified group
        ''' </summary>
        ''' <param name="group">Identifies the group of events whose status you wish to set</param>
        ''' <param name="enabled">Specifies whether the events in the group should be enabled or disabled</param>
        ''' <remarks>
        ''' <p class="body">This method enables/disables all events belonging to a specified group.</p>
        ''' </remarks>
        ''' <seealso cref="CalendarInfoEventManager.IsEnabled(CalendarInfoEventGroups)"/>
        Public Overloads Sub SetEnabled(ByVal group As CalendarInfoEventGroups, ByVal enabled As Boolean)
            ' Unrecognised group values are ignored, so every event keeps its state.
            Select Case group
                Case CalendarInfoEventGroups.AllEvents
                    Me.AllEventsEnabled = enabled

                Case CalendarInfoEventGroups.BeforeEvents
                    ' Only ids in the Before list change. Ids in neither list keep their state.
                    MyBase.SetEnabled(Me.BeforeEventIndexes, enabled)

                Case CalendarInfoEventGroups.AfterEvents
                    MyBase.SetEnabled(Me.AfterEventIndexes, enabled)
            End Select
        End Sub

        ''' <summary>
        ''' Shared by all instances and built on first use. Callers must not modify the returned
        ''' arrays, because every manager reads the same ones.
        ''' </summary>
        Private Shared cachedBeforeEventIndexes As Integer() = Nothing
        Private Shared cachedAfterEventIndexes As Integer() = Nothing

        ''' <summary>
        ''' Handled internally to perform the bulk enable or disable.
        ''' </summary>
        Protected ReadOnly Property AfterEventIndexes() As Integer()
            Get
                If cachedAfterEventIndexes Is Nothing Then
                    ' The 17 After ids and 18 Before ids do not overlap. Together they cover 35 of
                    ' the 47 ids, so the group setters leave ids 2 to 6, 34, 35, 38, 39, 42, 43
                    ' and 46 untouched.
                    cachedAfterEventIndexes = New Integer() {0, 8, 10, 12, 14, 18, 16, 20, 22, 28, 30, 24, 26, 32, 37, 41, 45}
                End If

                Return cachedAfterEventIndexes
            End Get
        End Property

        ''' <summary>
        ''' Handled internally to perform the bulk enable or disable.
        ''' </summary>
        Protected ReadOnly Property BeforeEventIndexes() As Integer()
            Get
                If cachedBeforeEventIndexes Is Nothing Then
                    ' Same rules as the After list: built once, shared, and disjoint from it.
                    cachedBeforeEventIndexes = New Integer() {1, 7, 9, 11, 13, 17, 15, 19, 21, 27, 29, 23, 25, 31, 33, 36, 40, 44}
                End If

                Return cachedBeforeEventIndexes
            End Get
        End Property

#End Region 'SetEnabled
#Region "Internal methods to increment and decrement the 'inprogress' status of an event"

        ''' <summary>
        ''' Every increment must be matched by a decrement for the same id, or the in-progress count
        ''' stays above where it started.
        ''' </summary>
        Friend Overloads Sub IncrementInProgress(ByVal eventid As CalendarInfoEventIds)
            MyBase.IncrementInProgress(CInt(eventid))
        End Sub

        Friend Overloads Sub DecrementInProgress(ByVal eventid As CalendarInfoEventIds)
            MyBase.DecrementInProgress(CInt(eventid))
        End Sub

#End Region 'Internal methods to increment and decrement the 'inprogress' status of an event
#Region "CanFireEvent"

        ''' <summary>
        ''' Determines if an event can be fired
        ''' </summary>
        ''' <param name="eventid">Identifies the event whose status you wish to obtain</param>
        ''' <returns>Boolean value indicating whether or not the event can be fired.</returns> 
        ''' <remarks>
        ''' <p class="body">This method is used internally whenever an event is fired. For a calendarInfo property
        ''' setting, if the change results in an event with the matching indicator being fired, a
        ''' <see cref="UltraCalendarInfo.CalendarInfoChanged"/> event will not be fired; however, if the event
        ''' indicated is disabled and CalendarInfoChanged is enabled, the CalendarInfoChanged event will be fired.</p>
        ''' <p class="body">Returns true if the specified event is either enabled or the CalendarInfoChange event is
        ''' enabled.</p>
        ''' </remarks>
        ''' <seealso cref="UltraCalendarInfo.CalendarInfoChanged"/>
        Public Function CanFireEvent(ByVal eventid As CalendarInfoEventIds) As Boolean
            ' CalendarInfoChanged always passes, even after SetEnabled has disabled it. Every
            ' other id depends only on IsEnabled, not on InProgress.
            If eventid = CalendarInfoEventIds.CalendarInfoChanged Then
                Return True
            End If
            Return Me.IsEnabled(eventid)
        End Function

#End Region ' CanFireEvent

    End Class
#End Region ' CalendarInfoEventManager class

#Region "CalendarInfoChangedEventArgs class"

    ''' <summary>
    ''' Provides data for the <see cref="UltraCalendarInfo.CalendarInfoChanged"/> event.
    ''' </summary>
    ''' <seealso cref="UltraCalendarInfo.CalendarInfoChanged"/> 
    ''' <seealso cref="CalendarInfoEventManager"/>
    Public Class CalendarInfoChangedEventArgs
        Inherits EventArgs

#Region "Member Variables"
        '
        Private _propChangeInfo As Infragistics.Shared.PropChangeInfo
        '
#End Region ' Member Variables

#Region "Constructor"
        ''' <summary>
        ''' Initializes a new instance of CalendarInfoChangedEventArgs
        ''' </summary>
        ''' <param name="propChangeInfo">Specifies the property change information associated with the event.</param>
        Public Sub New(ByVal propChangeInfo As Infragistics.Shared.PropChangeInfo)
            ' Stored as given; Nothing is not rejected.
            Me._propChangeInfo = propChangeInfo
        End Sub
#End Region ' Constructor

#Region "PropChangeInfo"
        ''' <summary>
        ''' Returns a reference to the <see cref="Infragistics.Shared.PropChangeInfo"/> of the event.
        ''' </summary>
        ''' <seealso cref="Infragistics.Shared.PropChangeInfo"/> 
        Public ReadOnly Property PropChangeInfo() As Infragistics.Shared.PropChangeInfo
            Get
                Return Me._propChangeInfo
            End Get
        End Property

#End Region 'PropChangeInfo
    End Class
#End Region ' CalendarInfoChangedEventArgs

#Region "Event Args"

#Region "InitializeDayEventArgs class"

    ''' <summary>
    ''' Provides data for the <see cref="UltraCalendarInfo.InitializeDay"/> event.
    ''' </summary>
    ''' <seealso cref="UltraCalendarInfo.InitializeDay"/> 
    ''' <seealso cref="CalendarInfoEventManager"/>
    Public Class InitializeDayEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Stored as given and exposed read-only, so a handler works on the Day object itself
        ''' rather than replacing it. The week, month and year arguments below follow the same
        ''' pattern.
        ''' </summary>
        Private _day As Day

        ''' <summary>
        ''' Initializes a new instance of the InitializeDayEventArgs class
        ''' </summary>
        ''' <param name="day">The day that was or is about to be initialized.</param>
        Public Sub New(ByVal day As Day)
            Me._day = day
        End Sub

        ''' <summary>
        ''' Returns a reference to the <see cref="Day"/> object being initialized.
        ''' </summary>
        ''' <seealso cref="UltraCalendarInfo.GetDay"/>
        Public ReadOnly Property Day() As Day
            Get
                Return Me._day
            End Get
        End Property
    End Class
#End Region ' InitializeDayEventArgs class

#Region "InitializeWeekEventArgs object"

    ''' <summary>
    ''' Provides data for the <see cref="UltraCalendarInfo.InitializeWeek"/> event.
    ''' </summary>
    ''' <seealso cref="UltraCalendarInfo.InitializeWeek"/> 
    ''' <seealso cref="CalendarInfoEventManager"/>
    Public Class InitializeWeekEventArgs
        Inherits EventArgs

        Private _week As Week

        ''' <summary>
        ''' Initializes a new instance of the InitializeWeekEventArgs class
        ''' </summary>
        ''' <param name="week">The week that was or is about to be initialized.</param>
        Public Sub New(ByVal week As Week)
            Me._week = week
        End Sub

        ''' <summary>
        ''' Returns a reference to the <see cref="Week"/> object being initialized.
        ''' </summary>
        ''' <seealso cref="UltraCalendarInfo.GetWeek"/>
        Public ReadOnly Property Week() As Week
            Get
                Return Me._week
            End Get
        End Property
    End Class
#End Region ' InitializeWeekEventArgs class

#Region "InitializeMonthEventArgs object"

    ''' <summary>
    ''' Provides data for the <see cref="UltraCalendarInfo.InitializeMonth"/> event.
    ''' </summary>
    ''' <seealso cref="UltraCalendarInfo.InitializeMonth"/> 
    ''' <seealso cref="CalendarInfoEventManager"/>
    Public Class InitializeMonthEventArgs
        Inherits EventArgs

        Private _month As Month

        ''' <summary>
        ''' Initializes a new instance of the InitializeMonthEventArgs class
        ''' </summary>
        ''' <param name="month">The month that was or is about to be initialized.</param>
        Public Sub New(ByVal month As Month)
            Me._month = month
        End Sub

        ''' <summary>
        ''' Returns a reference to the <see cref="Month"/> object being initialized.
        ''' </summary>
        ''' <seealso cref="UltraCalendarInfo.GetMonth"/>
        Public ReadOnly Property Month() As Month
            Get
                Return Me._month
            End Get
        End Property
    End Class
#End Region ' InitializeMonthEventArgs class

#Region "InitializeYearEventArgs object"

    ''' <summary>
    ''' Provides data for the <see cref="UltraCalendarInfo.InitializeYear"/> event.
    ''' </summary>
    ''' <seealso cref="UltraCalendarInfo.InitializeYear"/> 
    ''' <seealso cref="CalendarInfoEventManager"/>
    Public Class InitializeYearEventArgs
        Inherits EventArgs

        Private _year As Year

        ''' <summary>
        ''' Initializes a new instance of the InitializeYearEventArgs class
        ''' </summary>
        ''' <param name="year">The year that was or is about to be initialized.</param>
        Public Sub New(ByVal year As Year)
            Me._year = year
        End Sub

        ''' <summary>
        ''' Returns a reference to the <see cref="Year"/> object being initialized.
        ''' </summary>
        ''' <seealso cref="UltraCalendarInfo.GetYear"/>
        Public ReadOnly Property Year() As Year
            Get
                Return Me._year
            End Get
        End Property
    End Class
#End Region ' InitializeYearEventArgs class

#Region "AfterActiveDayChangedEventArgs class"

    ''' <summary>
    ''' Provides data for the <see cref="UltraCalendarInfo.AfterActiveDayChanged"/> event.
    ''' </summary>
    ''' <seealso cref="UltraCalendarInfo.AfterActiveDayChanged"/> 
    ''' <seealso cref="CalendarInfoEventManager"/>
    Public Class AfterActiveDayChangedEventArgs
        Inherits EventArgs

#Region "Member Variables"
        '
        Private newDay As Day
        '
#End Region ' Member Variables

#Region "Constructor"
        ''' <summary>
        ''' Initializes a new instance of AfterActiveDayChangedEventArgs
        ''' </summary>
        ''' <param name="newDay">Specifies the day that caused the event.</param>
        Public Sub New(ByVal newDay As Day)
            ' Stored as given; Nothing is not rejected.
            Me.newDay = newDay
        End Sub
#End Region ' Constructor

#Region "Day"
        ''' <summary>
        ''' Returns a reference to the <see cref="Day"/> that caused the event.
        ''' </summary>
        ''' <seealso cref="Day"/> 
        Public ReadOnly Property Day() As Day
            Get
                Return Me.newDay
            End Get
        End Property

#End Region 'Day
    End Class
#End Region ' AfterActiveDayChangedEventArgs

#Region "BeforeActiveDayChangedEventArgs class"

    ''' <summary>
    ''' Provides data for the <see cref="UltraCalendarInfo.BeforeActiveDayChanged"/> event.
    ''' </summary>
    ''' <seealso cref="UltraCalendarInfo.BeforeActiveDayChanged"/> 
    ''' <seealso cref="CalendarInfoEventManager"/>
    Public Class BeforeActiveDayChangedEventArgs
        Inherits System.ComponentModel.CancelEventArgs

#Region "Member Variables"
        '
        Private newDay As Day
        '
#End Region ' Member Variables

#Region "Constructor"
        ''' <summary>
        ''' Initializes a new instance of BeforeActiveDayChangedEventArgs
        ''' </summary>
        ''' <param name="newDay">Specifies the day that will cause the event.</param>
        Public Sub New(ByVal newDay As Day)
            ' Stored as given. Cancel, inherited from CancelEventArgs, starts False.
            Me.newDay = newDay
        End Sub
#End Region ' Constructor

#Region "Day"
        ''' <summary>
        ''' Returns a reference to the <see cref="Day"/> that will cause the event.
        ''' </summary>
        ''' <seealso cref="Day"/> 
        Public ReadOnly Property Day() As Day
            Get
                Return Me.newDay
            End Get
        End Property

#End Region 'Day
    End Class
#End Region ' BeforeActiveDayChangedEventArgs

#Region "BeforeSelectedNotesEventArgs class"

    ''' <summary>
    ''' Provides data for the <see cref="UltraCalendarInfo.BeforeSelectedNotesChanged"/> event.
    ''' </summary>
    ''' <seealso cref="UltraCalendarInfo.BeforeSelectedNotesChanged"/>
    ''' <seealso cref="CalendarInfoEventManager"/>
    Public Class BeforeSelectedNotesEventArgs
        Inherits System.ComponentModel.CancelEventArgs

        ''' <summary>
        ''' Holds the collection that would become the selection; this class only carries it. Cancel
        ''' starts False.
        ''' </summary>
        Private _newSelectedNotes As SelectedNotesCollection = Nothing

        ''' <summary>
        ''' Initializes a new instance of the BeforeSelectedNotesEventArgs class
        ''' </summary>
        ''' <param name="newSelectedNotes">Indicates the <see cref="SelectedNotesCollection"/> that will be selected
        ''' if the event is not cancelled.</param>
        Public Sub New(ByVal newSelectedNotes As SelectedNotesCollection)
            Me._newSelectedNotes = newSelectedNotes
        End Sub

        ''' <summary>
        ''' Returns a reference to the <see cref="SelectedNotesCollection"/> that will be selected if the event
        ''' is not cancelled.
        ''' </summary>
        Public ReadOnly Property NewSelectedNotes() As SelectedNotesCollection
            Get
                Return Me._newSelectedNotes
            End Get
        End Property
    End Class
#End Region ' BeforeSelectedNotesEventArgs class

#Region "BeforeSelectedHolidaysEventArgs class"

    ''' <summary>
    ''' Provides data for the <see cref="UltraCalendarInfo.BeforeSelectedHolidaysChanged"/> event.
    ''' </summary>
    ''' <seealso cref="UltraCalendarInfo.BeforeSelectedHolidaysChanged"/>
    ''' <seealso cref="CalendarInfoEventManager"/>
    Public Class BeforeSelectedHolidaysEventArgs
        Inherits System.ComponentModel.CancelEventArgs

        Private _newSelectedHolidays As SelectedHolidaysCollection = Nothing

        ''' <summary>
        ''' Initializes a new instance of the BeforeSelectedHolidaysEventArgs class
        ''' </summary>
        ''' <param name="newSelectedHolidays">Indicates the <see cref="SelectedHolidaysCollection"/> that will be selected
        ''' if the event is not cancelled.</param>
        Public Sub New(ByVal newSelectedHolidays As SelectedHolidaysCollection)
            Me._newSelectedHolidays = newSelectedHolidays
        End Sub

        ''' <summary>
        ''' Returns a reference to the <see cref="SelectedHolidaysCollection"/> that will be selected if the event
        ''' is not cancelled.
        ''' </summary>
        Public ReadOnly Property NewSelectedHolidays() As SelectedHolidaysCollection
            Get
                Return Me._newSelectedHolidays
            End Get
        End Property
    End Class
#End Region ' BeforeSelectedHolidaysEventArgs class

#Region "BeforeSelectedAppointmentsEventArgs class"

    ''' <summary>
    ''' Provides data for the <see cref="UltraCalendarInfo.BeforeSelectedAppointmentsChanged"/> event.
    ''' </summary>
    ''' <seealso cref="UltraCalendarInfo.BeforeSelectedAppointmentsChanged"/>
    ''' <seealso cref="CalendarInfoEventManager"/>
    Public Class BeforeSelectedAppointmentsEventArgs
        Inherits System.ComponentModel.CancelEventArgs

        Private _newSelectedAppointments As SelectedAppointmentsCollection = Nothing

        ''' <summary>
        ''' Initializes a new instance of the BeforeSelectedAppointmentsEventArgs class
        ''' </summary>
        ''' <param name="newSelectedAppointments">Indicates the <see cref="SelectedAppointmentsCollection"/> that will be selected
        ''' if the event is not cancelled.</param>
        Public Sub New(ByVal newSelectedAppointments As SelectedAppointmentsCollection)
            Me._newSelectedAppointments = newSelectedAppointments
        End Sub

        ''' <summary>
        ''' Returns a reference to the <see cref="SelectedAppointmentsCollection"/> that will be selected
        ''' if the event is not cancelled.
        ''' </summary>
        Public ReadOnly Property NewSelectedAppointments() As SelectedAppointmentsCollection
            Get
                Return Me._newSelectedAppointments
            End Get
        End Property
    End Class
#End Region ' BeforeSelectedAppointmentsEventArgs class

#Region "CancelableNoteEventArgs object"

    ''' <summary>
    ''' Provides data for the <see cref="UltraCalendarInfo.BeforeNoteActivate"/> event.
    ''' </summary>
    ''' <seealso cref="UltraCalendarInfo.BeforeNoteActivate"/>
    ''' <seealso cref="CalendarInfoEventManager"/>
    Public Class CancelableNoteEventArgs
        Inherits System.ComponentModel.CancelEventArgs

        Private _note As Note = Nothing

        ''' <summary>
        ''' Initializes a new instance of the CancelableNoteEventArgs class
        ''' </summary>
        ''' <param name="note">The note object that will be activated by the event.</param>
        Public Sub New(ByVal note As Note)
            Me._note = note
        End Sub

        ''' <summary>
        ''' Returns a reference to the <see cref="Note"/> object that will be activated by the event.
        ''' </summary>
        Public ReadOnly Property Note() As Note
            Get
                Return Me._note
            End Get
        End Property
    End Class
#End Region ' CancelableNoteEventArgs object

#Region "CancelableHolidayEventArgs object"

    ''' <summary>
    ''' Provides data for the <see cref="UltraCalendarInfo.BeforeHolidayActivate"/> event.
    ''' </summary>
    ''' <seealso cref="UltraCalendarInfo.BeforeHolidayActivate"/>
    ''' <seealso cref="CalendarInfoEventManager"/>
    Public Class CancelableHolidayEventArgs
        Inherits System.ComponentModel.CancelEventArgs

        Private _holiday As Holiday = Nothing

        ''' <summary>
        ''' Initializes a new instance of the CancelableHolidayEventArgs class
        ''' </summary>
        ''' <param name="holiday">The <see cref="Holiday"/> object that will be activated by the event.</param>
        Public Sub New(ByVal holiday As Holiday)
            Me._holiday = holiday
        End Sub

        ''' <summary>
        ''' Returns a reference to the <see cref="Holiday"/> object that will be activated by the event.
        ''' </summary>
        Public ReadOnly Property Holiday() As Holiday
            Get
                Return Me._holiday
            End Get
        End Property
    End Class
#End Region ' CancelableHolidayEventArgs object

#Region "NoteEventArgs object"

    ''' <summary>
    ''' Provides data for the <see cref="UltraCalendarInfo.AfterNoteActivate"/> event.
    ''' </summary>
    ''' <seealso cref="UltraCalendarInfo.AfterNoteActivate"/>
    ''' <seealso cref="CalendarInfoEventManager"/>
    Public Class NoteEventArgs
        Inherits EventArgs

        Private _note As Note = Nothing

        ''' <summary>
        ''' Initializes a new instance of the NoteEventArgs class
        ''' </summary>
        ''' <param name="note">The note associated with the event.</param>
        Public Sub New(ByVal note As Note)
            Me._note = note
        End Sub

        ''' <summary>
        ''' Returns a reference to the <see cref="Note"/> object associated with the event.
        ''' </summary>
        Public ReadOnly Property Note() As Note
            Get
                Return Me._note
            End Get
        End Property
    End Class
#End Region ' NoteEventArgs object

#Region "HolidayEventArgs object"

    ''' <summary>
    ''' Provides data for the <see cref="UltraCalendarInfo.AfterHolidayActivate"/> event.
    ''' </summary>
    ''' <seealso cref="UltraCalendarInfo.AfterHolidayActivate"/>
    ''' <seealso cref="CalendarInfoEventManager"/>
    Public Class HolidayEventArgs
        Inherits EventArgs

        Private _holiday As Holiday = Nothing

        ''' <summary>
        ''' Initializes a new instance of the HolidayEventArgs class
        ''' </summary>
        ''' <param name="holiday">The <see cref="Holiday"/> object associated with the event.</param>
        Public Sub New(ByVal holiday As Holiday)
            Me._holiday = holiday
        End Sub

        ''' <summary>
        ''' Returns a reference to the <see cref="Holiday"/> object associated with the event.
        ''' </summary>
        Public ReadOnly Property Holiday() As Holiday
            Get
                Return Me._holiday
            End Get
        End Property
    End Class
#End Region ' HolidayEventArgs object

#Region "BeforeSelectedDateRangeChangeEventArgs class"

    ''' <summary>
    ''' Provides data for the <see cref="UltraCalendarInfo.BeforeSelectedDateRangesChanged"/> event.
    ''' </summary>
    ''' <seealso cref="UltraCalendarInfo.BeforeSelectedDateRangesChanged"/>
    ''' <seealso cref="CalendarInfoEventManager"/>
    Public Class BeforeSelectedDateRangeChangeEventArgs
        Inherits System.ComponentModel.CancelEventArgs

#Region "Member Variables"

        Private _newSelectedDateRanges As SelectedDateRanges = Nothing
        ''' <summary>
        ''' Read-only for handlers; reports whether the requested ranges went past MaxSelectedDays.
        ''' </summary>
        Private _wasMaxSelectedDaysExceeded As Boolean = False
        ''' <summary>
        ''' Unlike the other two values, this one is writable, so a handler can change whether the
        ''' error message is shown.
        ''' </summary>
        Private _displayMaxSelectedDaysErrorMsg As Boolean = False

#End Region ' Member Variables

#Region "Constructor"

        ''' <summary>
        ''' Initializes a new instance of the BeforeSelectedDateRangeChangeEventArgs class
        ''' </summary>
        ''' <param name="newSelectedDateRanges">Indicates the <see cref="SelectedDateRanges"/> collection of <see cref="ISelectableDateRange"/> objects that will be selected
        ''' if the event is not cancelled.</param>
        ''' <param name="wasMaxSelectedDaysExceeded">Indicates whether the requested selection would exceed the <see cref="UltraCalendarInfo.MaxSelectedDays"/></param>
        ''' <param name="displayMaxSelectedDaysErrorMsg">Returns or sets a value that determines whether or not to display an 
        ''' error message when the <see cref="UltraCalendarInfo.MaxSelectedDays"/> property is exceeded by a user interaction or programmatically. 
        ''' </param>
        Public Sub New(ByVal newSelectedDateRanges As SelectedDateRanges, ByVal wasMaxSelectedDaysExceeded As Boolean, ByVal displayMaxSelectedDaysErrorMsg As Boolean)
            Me._newSelectedDateRanges = newSelectedDateRanges
            Me._wasMaxSelectedDaysExceeded = wasMaxSelectedDaysExceeded
            Me._displayMaxSelectedDaysErrorMsg = displayMaxSelectedDaysErrorMsg
        End Sub

#End Region ' Constructor

#Region "Properties"

#Region "NewSelectedDateRanges"

        ''' <summary>
        ''' Returns a reference to the <see cref="SelectedDateRanges"/> collection of <see cref="ISelectableDateRange"/> objects that will be selected or navigated to if the event is not cancelled.
        ''' </summary>
        ''' <seealso cref="SelectedDateRanges"/>
        ''' <seealso cref="ISelectableDateRange"/>
        Public ReadOnly Property NewSelectedDateRanges() As SelectedDateRanges
            Get
                Return Me._newSelectedDateRanges
            End Get
        End Property

#End Region ' NewSelectedDateRanges

#Region "WasMaxSelectedDaysExceeded"

        ''' <summary>
        ''' Returns a reference to a value that determines whether or not the <see cref="UltraCalendarInfo.MaxSelectedDays"/> was exceeded by the selection change.
        ''' </summary>
        ''' <seealso cref="UltraCalendarInfo.MaxSelectedDays"/>
        ''' <seealso cref="UltraCalendarInfo.BeforeSelectedDateRangesChanged"/>
        Public ReadOnly Property WasMaxSelectedDaysExceeded() As Boolean
            Get
                Return Me._wasMaxSelectedDaysExceeded
            End Get
        End Property

#End Region ' WasMaxSelectedDaysExceeded

#Region "DisplayMaxSelectedDaysErrorMsg"

        ''' <summary>
        ''' Returns or sets a value that determines whether or not to display an 
        ''' error message when the <see cref="UltraCalendarInfo.MaxSelectedDays">MaxSelectedDays</see> property is exceeded by a user interaction or programmatically. 
        ''' </summary>
        ''' <seealso cref="UltraCalendarInfo.MaxSelectedDays"/>
        ''' <seealso cref="UltraCalendarInfo.BeforeSelectedDateRangesChanged"/>
        Public Property DisplayMaxSelectedDaysErrorMsg() As Boolean
            Get
                Return Me._displayMaxSelectedDaysErrorMsg
            End Get
            Set(ByVal value As Boolean)
                Me._displayMaxSelectedDaysErrorMsg = value
            End Set
        End Property

#End Region ' DisplayMaxSelectedDaysErrorMsg

#End Region ' Properties

    End Class
#End Region ' BeforeSelectedDateRangeChangeEventArgs class

#Region "DisplayAppointmentDialogEventArgs class"

    ''' <summary>
    ''' Provides data for the <see cref="UltraCalendarInfo.DisplayAppointmentDialog"/> event.
    ''' </summary>
    ''' <seealso cref="UltraCalendarInfo.DisplayAppointmentDialog"/> 
    ''' <seealso cref="CalendarInfoEventManager"/>
    Public Class DisplayAppointmentDialogEventArgs
        Inherits CancelableAppointmentEventArgs

#Region "Member Variables"
        Private _isExistingAppointment As Boolean
        ''' <summary>
        ''' Default for the two-argument constructor, which passes this field back into Initialize.
        ''' </summary>
        Private _recurrenceEditType As RecurrenceEditType = Infragistics.Win.UltraWinSchedule.RecurrenceEditType.UserSelect
#End Region ' Member Variables

#Region "Constructor"

        ''' <summary>
        ''' Initializes a new instance of the DisplayAppointmentDialogEventArgs class
        ''' </summary>
        ''' <param name="appointment">The appointment associated with the event.</param>
        ''' <param name="isExistingAppointment">Indicates whether or not the event was the result of displaying the Appointment dialog for an
        ''' newly created appointment or an existing one.</param>
        ''' <remarks>
        ''' <p class="body">An appointment is passed to this method and accessed through this classes' 
        ''' constructor. If a null is passed in for the appointment, the constructor will throw an ArgumentNullException.
        ''' </p>
        ''' </remarks>
        Public Sub New(ByVal appointment As Appointment, ByVal isExistingAppointment As Boolean)
            ' MyBase.New must be the first statement in a Visual Basic constructor, so the base
            ' receives the appointment before the Nothing check can run.
            MyBase.New(appointment)
            If appointment Is Nothing Then
                Throw New System.ArgumentNullException()
            Else
                ' Passes the field's current value, which keeps the UserSelect default.
                Initialize(isExistingAppointment, Me._recurrenceEditType)
            End If
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the DisplayAppointmentDialogEventArgs class
        ''' </summary>
        ''' <param name="appointment">The appointment associated with the event.</param>
        ''' <param name="isExistingAppointment">Indicates whether or not the event was the result of displaying the Appointment dialog for an
        ''' newly created appointment or an existing one.</param>
        ''' <param name="recurrenceEditType">Determines whether to edit the occurrence or the entire series.</param>
        ''' <remarks>
        ''' <p class="body">An appointment is passed to this method and accessed through this classes' 
        ''' constructor. If a null is passed in for the appointment, the constructor will throw an ArgumentNullException.
        ''' </p>
        ''' </remarks>
        Public Sub New(ByVal appointment As Appointment, ByVal isExistingAppointment As Boolean, ByVal recurrenceEditType As RecurrenceEditType)
            ' Same ordering as above: the base receives the appointment before the Nothing check.
            MyBase.New(appointment)
            If appointment Is Nothing Then
                Throw New System.ArgumentNullException()
            Else
                Initialize(isExistingAppointment, recurrenceEditType)
            End If
        End Sub

        ''' <summary>
        ''' Assigns both values together. It can be called again from inside this assembly on an
        ''' existing instance.
        ''' </summary>
        Friend Sub Initialize(ByVal isExistingAppointment As Boolean, ByVal recurrenceEditType As RecurrenceEditType)
            Me._isExistingAppointment = isExistingAppointment
            Me._recurrenceEditType = recurrenceEditType
        End Sub

#End Region ' Constructor

#Region "IsExistingAppointment"

        ''' <summary>
        ''' Returns a boolean value indicating whether the event was the result of displaying the Appointment dialog for an
        ''' newly created appointment or an existing one.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body"> If False, the event was fired when the user chooses to change the properties of an existing appointment by:
        ''' <ol class="body">
        ''' <li>Invoking the <see cref="AppointmentLayoutContainer">context menu with Properties item</see></li>
        ''' <li>Double-clicking an appointment</li>
        ''' </ol>
        ''' </p>
        ''' <p class="body">Conversely, this value returns true when:
        ''' <ol class="body">
        ''' <li> The end user creates a new appointment using the <see cref="UltraCalendarInfo.DoubleClickAction">
        ''' DoubleClickAction</see></li>
        ''' <li> The end user invokes the <see cref="MonthsAppointmentArea">context menu with New item</see></li>
        ''' <li>Programatically creates a new Appointment by calling the <see cref="UltraCalendarLookAndFeel.ShowNewAppointmentDialog"/> method.</li>
        ''' </ol>
        ''' </p>
        ''' </remarks>
        Public ReadOnly Property IsExistingAppointment() As Boolean
            Get
                Return Me._isExistingAppointment
            End Get
        End Property

#End Region ' IsExistingAppointment

#Region "RecurrenceEditType"

        ''' <summary>
        ''' Determines whether to edit the occurrence or entire series.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">If the current appointment's <see cref="Appointment.RecurrencePattern"/> is Nothing, meaning that the appointment is not recurring, set this property to <see cref ="RecurrenceEditType.SeriesOnly"/> when you are programmatically showing the Appointment Dialog.</p>
        ''' <p class="body">If the current appointment is recurring, and you only want to edit the occurrence, set this value to <see cref ="RecurrenceEditType.OccurrenceOnly"/>.</p>
        ''' <p class="body">If the current appointment is recurring, and you want to edit the entire series, set this value to <see cref ="RecurrenceEditType.SeriesOnly"/>.</p>
        ''' </remarks>
        ''' <seealso cref="UltraCalendarLookAndFeel.ShowAppointmentDialog"/>
        Public Property RecurrenceEditType() As RecurrenceEditType
            Get
                Return Me._recurrenceEditType
            End Get
            Set(ByVal value As RecurrenceEditType)
                ' Writable, so a handler can switch between editing the occurrence and editing the
                ' series before the dialog uses the value.
                Me._recurrenceEditType = value
            End Set
        End Property

#End Region ' RecurrenceEditType

    End Class
#End Region ' DisplayAppointmentDialogEventArgs 

#Region "ValidateAppointmentEventArgs class"

    ''' <summary>
    ''' Provides data for the <see cref="UltraCalendarInfo.ValidateAppointmentDialog"/> event.
    ''' </summary>
    ''' <seealso cref="UltraCalendarInfo.ValidateAppointmentDialog"/> 
    ''' <seealso cref="CalendarInfoEventManager"/>
    Public Class ValidateAppointmentEventArgs
        Inherits System.EventArgs

#Region "Member Variables"
        '
        Private _closeDialog As Boolean
        Private _appointment As Appointment
        Private _originalAppointment As Appointment
        ''' <summary>
        ''' Changes are saved unless a handler sets this to False.
        ''' </summary>
        Private _saveChanges As Boolean = True
        ''' <summary>
        ''' Empty unless a handler supplies text.
        ''' </summary>
        Private _message As String = String.Empty
        '
#End Region ' Member Variables

#Region "Constructor"
        ''' <summary>
        ''' Initializes a new instance of ValidateAppointmentEventArgs
        ''' </summary>
        ''' <param name="appointment">The Appointment being edited.</param>
        ''' <param name="originalAppointment">A copy of original Appointment.</param>
        ''' <param name="closeDialog">Indicates whether or not the Appointment dialog will close.</param>
        ''' <remarks>
        ''' <p class="body">Both <paramref name="appointment"/> and <paramref name="originalAppointment"/> are passed to this method and 
        ''' accessed through this classes' constructor. If a null is passed in for <paramref name="appointment"/>, the constructor will throw an ArgumentNullException.</p>
        ''' </remarks>
        Public Sub New(ByVal appointment As Appointment, ByVal originalAppointment As Appointment, ByVal closeDialog As Boolean)
            ' Only appointment is checked; originalAppointment may be Nothing.
            If appointment Is Nothing Then
                Throw New System.ArgumentNullException()
            Else
                Me._closeDialog = closeDialog
                Me._appointment = appointment
                Me._originalAppointment = originalAppointment
            End If
        End Sub
#End Region ' Constructor

#Region "SaveChanges"

        ''' <summary>
        ''' Specifies whether or not to save the changes to the Appointment dialog.
        ''' </summary>
        Public Property SaveChanges() As Boolean
            Get
                Return Me._saveChanges
            End Get
            Set(ByVal value As Boolean)
                ' Set to False to reject the edit. Message then supplies the text shown to the
                ' user.
                Me._saveChanges = value
            End Set
        End Property

#End Region 'SaveChanges

#Region "CloseDialog"

        ''' <summary>
        ''' Indicates whether or not the Appointment dialog will be closed. 
        ''' </summary>
        Public Property CloseDialog() As Boolean
            Get
                Return Me._closeDialog
            End Get
            Set(ByVal value As Boolean)
                ' Starts with the value passed to the constructor; a handler may override it.
                Me._closeDialog = value
            End Set
        End Property

#End Region 'CloseDialog

#Region "OriginalAppointment"

        ''' <summary>
        ''' Returns a reference to the original <see cref="Appointment"/> being edited.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">If you change the original appointment, you will need to grab a new copy of the Appointment and
        ''' set the <see cref="ValidateAppointmentEventArgs.Appointment"/> property with the updated copy.</p>
        ''' </remarks>
        Public ReadOnly Property OriginalAppointment() As Appointment
            Get
                Return Me._originalAppointment
            End Get
        End Property

#End Region 'OriginalAppointment

#Region "Appointment"

        ''' <summary>
        ''' Returns a reference to the copy of the <see cref="Appointment"/> being edited.
        ''' </summary>
        Public ReadOnly Property Appointment() As Appointment
            Get
                Return Me._appointment
            End Get
        End Property

#End Region 'Appointment

#Region "Message"

        ''' <summary>
        ''' Returns a reference to the message box that will display if data validation fails.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">If data validation fails (that is, the <see cref="ValidateAppointmentEventArgs.SaveChanges"/> is set to False,)
        ''' the string set to Message will be placed in a message box that will inform the user of what occured.</p>
        ''' </remarks>
        Public Property Message() As String
            Get
                Return Me._message
            End Get
            Set(ByVal value As String)
                Me._message = value
            End Set
        End Property

#End Region 'Message
    End Class
#End Region ' ValidateAppointmentEventArgs

#Region "AppointmentDataInitializedEventArgs class"

    ''' <summary>
    ''' Provides data for the AppointmentDataInitialized event.
    ''' </summary>
    Public Class AppointmentDataInitializedEventArgs
        Inherits EventArgs

        Private _appointment As Appointment

        ''' <summary>
        ''' Instances are created only inside this assembly; the appointment is stored as given.
        ''' </summary>
        Friend Sub New(ByVal appointment As Appointment)
            Me._appointment = appointment
        End Sub

        ''' <summary>
        ''' Returns a reference to the Appointment object to which data has been bound.
        ''' </summary>
        Public ReadOnly Property Appointment() As Appointment
            Get
                Return Me._appointment
            End Get
        End Property
    End Class
#End Region

#Region "OwnerDataInitializedEventArgs class"

    ''' <summary>
    ''' Provides data for the OwnerDataInitialized event.
    ''' </summary>
    Public Class OwnerDataInitializedEventArgs
        Inherits EventArgs

        Private _owner As Owner

        ''' <summary>
        ''' Instances are created only inside this assembly; the owner is stored as given.
        ''' </summary>
        Friend Sub New(ByVal owner As Owner)
            Me._owner = owner
        End Sub

        ''' <summary>
        ''' Returns a reference to the Owner object to which data has been bound.
        ''' </summary>
        Public ReadOnly Property Owner() As Owner
            Get
                Return Me._owner
            End Get
        End Property
    End Class
#End Region

#Region "DataErrorEventArgs Classes"

#Region "DataErrorEventArgsBase class"

    ''' <summary>
    ''' Provides data for various DataError events.
    ''' </summary>
    Public Class DataErrorEventArgsBase
        Inherits EventArgs

#Region "Member Variables"

        Private _showMessageBox As Boolean
        ''' <summary>
        ''' These initializers run before the constructor body, which always overwrites them.
        ''' Passing Nothing for memberName or message therefore leaves those properties Nothing.
        ''' </summary>
        Private _memberName As String = String.Empty
        Private _boundValue As Object = Nothing
        Private _message As String = String.Empty

#End Region ' Member Variables

#Region "Constructor"

        ''' <summary>
        ''' Friend, so data-error arguments are created only inside this assembly.
        ''' </summary>
        Friend Sub New(ByVal showMessageBox As Boolean, ByVal memberName As String, ByVal boundValue As Object, ByVal message As String)
            Me._showMessageBox = showMessageBox
            Me._memberName = memberName
            Me._boundValue = boundValue
            Me._message = message
        End Sub

#End Region

#Region "Properties"

#Region "ShowMessageBox"

        ''' <summary>
        ''' Returns or sets whether or not a message box is displayed when exceptions occur when binding 
        ''' Appointment data.
        ''' </summary>
        ''' <remarks> 
        ''' <p class="body">By default, if an exception is generated when binding appointment data to the calendar
        ''' (e.g. invalid data-type conversion), a messagebox is displayed which contains the exception
        ''' information. If this property is set to false, no message box will be displayed. 
        ''' This provides the programmer the ability to handle the notification manually. <i>No matter what the
        ''' value of this property is set to, an exception will be thrown</i> </p>
        ''' <p class="body">Using the DataError event, you can access the Message property that contains the 
        ''' exception information, allowing you to manage it more efficiently.</p>
        ''' </remarks>
        Public Property ShowMessageBox() As Boolean
            Get
                Return Me._showMessageBox
            End Get
            Set(ByVal value As Boolean)
                ' Writable so a handler can suppress the message box and report the error itself.
                Me._showMessageBox = value
            End Set
        End Property

#End Region

#Region "MemberName"

        ''' <summary>
        ''' Returns the name of the member to which data was bound when the DataError event was triggered.
        ''' </summary>
        Public ReadOnly Property MemberName() As String
            Get
                Return Me._memberName
            End Get
        End Property

#End Region 'MemberName

#Region "BoundValue"

        ''' <summary>
        ''' Returns a reference to the value of the member when the DataError event was triggered.
        ''' </summary>
        Public ReadOnly Property BoundValue() As Object
            Get
                Return Me._boundValue
            End Get
        End Property

#End Region 'BoundValue

#Region "Message"

        ''' <summary>
        ''' Returns or sets the error message associated with this DataError event.
        ''' </summary>
        ''' <remarks> 
        ''' <p class="body">This string contains the exception message that is triggering this  
        ''' event and can be used to identify the exception condition.</p>
        ''' </remarks>
        Public Property Message() As String
            Get
                Return Me._message
            End Get
            Set(ByVal value As String)
                ' Writable so a handler can replace the text before it is shown.
                Me._message = value
            End Set
        End Property

#End Region 'Message

#End Region ' Properties
    End Class

#End Region ' DataErrorEventArgsBase class

#Region "AppointmentDataErrorEventArgs class"

    ''' <summary>
    ''' Provides data for the DataError events.
    ''' </summary>
    Public Class AppointmentDataErrorEventArgs
        Inherits DataErrorEventArgsBase

#Region "Member Variables"

        Private _appointment As Appointment
        ''' <summary>
        ''' The only constructor always overwrites this default.
        ''' </summary>
        Private _propertyId As AppointmentsDataBindingPropertyId = AppointmentsDataBindingPropertyId.StartDateTimeMember

#End Region ' Member Variables

#Region "Constructor"

        Friend Sub New( _
            ByVal appointment As Appointment, _
            ByVal propertyId As AppointmentsDataBindingPropertyId, _
            ByVal showMessageBox As Boolean, _
            ByVal memberName As String, _
            ByVal boundValue As Object, _
            ByVal message As String)
            MyBase.New(showMessageBox, memberName, boundValue, message)
            Me._appointment = appointment
            Me._propertyId = propertyId
        End Sub

#End Region ' Constructor

#Region "Properties"
#Region "Appointment"

        ''' <summary>
        ''' Returns a reference to the <see cref="Appointment"/> that corresponds to the error.
        ''' </summary>
        Public ReadOnly Property Appointment() As Appointment
            Get
                Return Me._appointment
            End Get
        End Property

#End Region ' Appointment

#Region "PropertyId"

        ''' <summary>
        ''' Returns the Calendar's Appointment object property that corresponds to the bound table column that generated the error. 
        ''' </summary>
        ''' <seealso cref="AppointmentsDataBindingPropertyId"/>
        ''' <seealso cref="UltraCalendarInfo.AppointmentsDataBindingPropertyId"/>
        Public ReadOnly Property PropertyId() As AppointmentsDataBindingPropertyId
            Get
                Return Me._propertyId
            End Get
        End Property

#End Region ' PropertyId
#End Region ' Properties
    End Class

#End Region ' AppointmentDataErrorEventArgs Class

#Region "OwnerDataErrorEventArgs class"

    ''' <summary>
    ''' Provides data for the DataError events.
    ''' </summary>
    Public Class OwnerDataErrorEventArgs
        Inherits DataErrorEventArgsBase

#Region "Member Variables"

        Private _owner As Owner
        ''' <summary>
        ''' The only constructor always overwrites this default.
        ''' </summary>
        Private _propertyId As OwnersDataBindingPropertyId = OwnersDataBindingPropertyId.KeyMember

#End Region ' Member Variables

#Region "Constructor"

        Friend Sub New( _
            ByVal owner As Owner, _
            ByVal propertyId As OwnersDataBindingPropertyId, _
            ByVal showMessageBox As Boolean, _
            ByVal memberName As String, _
            ByVal boundValue As Object, _
            ByVal message As String)
            MyBase.New(showMessageBox, memberName, boundValue, message)
            Me._owner = owner
            Me._propertyId = propertyId
        End Sub

#End Region ' Constructor

#Region "Properties"
#Region "Owner"

        ''' <summary>
        ''' Returns a reference to the <see cref="Owner"/> that corresponds to the error.
        ''' </summary>
        Public ReadOnly Property Owner() As Owner
            Get
                Return Me._owner
            End Get
        End Property

#End Region ' Owner

#Region "PropertyId"

        ''' <summary>
        ''' Returns the Calendar's Owner object property that corresponds to the bound table column that generated the error. 
        ''' </summary>
        ''' <seealso cref="OwnersDataBindingPropertyId"/>
        ''' <seealso cref="UltraCalendarInfo.OwnersDataBindingPropertyId"/>
        Public ReadOnly Property PropertyId() As OwnersDataBindingPropertyId
            Get
                Return Me._propertyId
            End Get
        End Property

#End Region ' PropertyId
#End Region ' Properties
    End Class

#End Region ' OwnerDataErrorEventArgs Class

#Region "Note Event Args"

#Region "NoteDataInitializedEventArgs class"

    ''' <summary>
    ''' Provides data for the NoteDataInitialized event.
    ''' </summary>
    Public Class NoteDataInitializedEventArgs
        Inherits NoteEventArgs

        ''' <summary>
        ''' Adds no members; it reuses NoteEventArgs, so the note is reached through the Note
        ''' property.
        ''' </summary>
        Friend Sub New(ByVal note As Note)
            MyBase.New(note)
        End Sub
    End Class
#End Region

#Region "NoteDataErrorEventArgs object"

    ''' <summary>
    ''' Provides data for the DataError events.
    ''' </summary>
    Public Class NoteDataErrorEventArgs
        Inherits DataErrorEventArgsBase

#Region "Member Variables"

        Private _note As Note
        ''' <summary>
        ''' The only constructor always overwrites this default.
        ''' </summary>
        Private _propertyId As NotesDataBindingPropertyId = NotesDataBindingPropertyId.AllPropertiesMember

#End Region ' Member Variables

#Region "Constructor"

        Friend Sub New( _
            ByVal note As Note, _
            ByVal propertyId As NotesDataBindingPropertyId, _
            ByVal showMessageBox As Boolean, _
            ByVal memberName As String, _
            ByVal boundValue As Object, _
            ByVal message As String)
            MyBase.New(showMessageBox, memberName, boundValue, message)
            Me._note = note
            Me._propertyId = propertyId
        End Sub

#End Region ' Constructor

#Region "Properties"
#Region "Note"

        ''' <summary>
        ''' Returns a reference to the <see cref="Note"/> that corresponds to the error.
        ''' </summary>
        Public ReadOnly Property Note() As Note
            Get
                Return Me._note
            End Get
        End Property

#End Region ' Note

#Region "PropertyId"

        ''' <summary>
        ''' Returns the Calendar's Note object property that corresponds to the bound table column that generated the error. 
        ''' </summary>
        Public ReadOnly Property PropertyId() As NotesDataBindingPropertyId
            Get
                Return Me._propertyId
            End Get
        End Property

#End Region ' PropertyId
#End Region ' Properties
    End Class
#End Region

#End Region ' Note Event Args

#End Region ' DataErrorEventArgs Classes

#Region "CalendarInfoStreamer Class"

    ''' <summary>
    ''' Class that implements ISerializable interface for UltraCalendar. We need a separate class
    ''' to implement ISerializable because we we want to serialize collection properties into a 
    ''' single SerializationInfo instance. This class lets us do that.    
    ''' </summary>
    <Serializable()> _
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Class CalendarInfoStreamer
        Implements System.Runtime.Serialization.ISerializable

        ''' <summary>
        ''' Nothing on instances made by the deserialization constructor, which does not set it.
        ''' GetObjectData then writes no entries.
        ''' </summary>
        Private owningCalendarInfo As UltraCalendarInfo = Nothing

        Friend Sub New(ByVal owningCalendarInfo As UltraCalendarInfo)
            Me.owningCalendarInfo = owningCalendarInfo
        End Sub

#Region "Private Member Variables to help deserialize the objects"

        ''' <summary>
        ''' Stays Nothing until the count entry is read.
        ''' </summary>
        Private _deserializedYears As Year() = Nothing

#End Region ' Private Member Variables to help deserialize the objects

#Region "Serialization Support"

        ''' <summary>
        ''' Used for deserialization of the stream. Do not call this method directly as it will be called automatically during
        ''' deserialization.
        ''' </summary>        
        Protected Sub New(ByVal info As SerializationInfo, _
                          ByVal context As StreamingContext)
            ' Getting the Enumerator for the SerializationInfo.
            '
            Dim deserializedYearsIndex As Integer = 0
            ' Entries are visited in the order GetObjectData added them.
            Dim infoEnumerator As System.Runtime.Serialization.SerializationInfoEnumerator = info.GetEnumerator()

            ' Iterating through the SerializationInfo enumerator to deserialize the objects present in it.
            '
            While infoEnumerator.MoveNext()
                Dim currentEntry As System.Runtime.Serialization.SerializationEntry = infoEnumerator.Current

                ' Deserializing the Year objects present in the SerializationInfo instance.
                '
                If currentEntry.ObjectType Is GetType(Year) Then
                    ' Years are recognised by entry type, not by name. The names written by
                    ' GetObjectData are never read back.
                    Dim year As Year = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(currentEntry, GetType(Year), Nothing), Year)
                    ' Requires the count entry to have been read first, so the array exists, and
                    ' at most count year entries. GetObjectData writes count before any year.
                    Me._deserializedYears(deserializedYearsIndex) = year
                    deserializedYearsIndex += 1
                Else
                    ' Deserializing the count of Year objects to be deserialized
                    '
                    Select Case currentEntry.Name
                        Case "count"
                            Dim count As Integer = CInt(Infragistics.Shared.Serialization.Utils.DeserializeProperty(currentEntry, GetType(Integer), 0))
                            ' A count of 0 gives New Year(-1) {}, an empty array. Count covers
                            ' every year in YearHash, including ones not written, so trailing
                            ' slots can stay Nothing. For example, 3 years with 2 written gives 3
                            ' slots, the last one Nothing.
                            Me._deserializedYears = New Year(count - 1) {}
                        ' Any other entry name is ignored.
                        Case Else
                    End Select
                End If
            End While
        End Sub

        ''' <summary>
        ''' Returns values in a Hashtable that needs to be used to resupply the CalendarInfo object during deserialization.
        ''' </summary>
        Private Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
            ' With no calendar nothing is written, and loading that data leaves DeserializedYears
            ' Nothing.
            If Me.owningCalendarInfo Is Nothing Then
                Return
            End If

            ' Written before the years so the loader can size its array before any year arrives.
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "count", Me.owningCalendarInfo.YearHash.Count)

            For Each entry As DictionaryEntry In Me.owningCalendarInfo.YearHash
                ' Years whose ShouldSerialize returns False are skipped, but they were still
                ' counted above.
                If CType(entry.Value, Year).ShouldSerialize() Then
                    ' Each entry name is the year number as text. Names must differ within one
                    ' SerializationInfo.
                    Infragistics.Shared.Serialization.Utils.SerializeProperty(info, CType(entry.Value, Year).YearNumber.ToString(), CType(entry.Value, Year))
                End If
            Next
        End Sub

#End Region ' Serialization Support

#Region "Internal Properties"


        ''' <summary>
        ''' Nothing when no count entry was read; otherwise it may contain Nothing slots, as
        ''' described for the count entry.
        ''' </summary>
        Friend ReadOnly Property DeserializedYears() As Year()
            Get
                Return Me._deserializedYears
            End Get
        End Property

#End Region ' Internal Properties
    End Class

#End Region ' CalendarInfoStreamer Class

#End Region ' Event Args

#End Region ' Infrastructure

End Namespace
