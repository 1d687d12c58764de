' Stand-in for the control vendor's schedule event arguments (Infragistics.Win.UltraWinSchedule) that no file
' holds. Written from the places UltraWinSchedule creates and reads them.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinSchedule

    Public Class AfterActiveOwnerChangedEventArgs
        Inherits EventArgs

        Private _owner As Owner

        Public Sub New(ByVal owner As Owner)
            Me._owner = owner
        End Sub

        Public ReadOnly Property Owner() As Owner
            Get
                Return Me._owner
            End Get
        End Property

    End Class

    Public Class BeforeActiveOwnerChangedEventArgs
        Inherits CancelEventArgs

        Private _newActiveOwner As Owner

        Public Sub New(ByVal newActiveOwner As Owner)
            Me._newActiveOwner = newActiveOwner
        End Sub

        Public ReadOnly Property NewActiveOwner() As Owner
            Get
                Return Me._newActiveOwner
            End Get
        End Property

    End Class

    Public Class AfterAppointmentsMovedEventArgs
        Inherits EventArgs

        Private _appointments As Appointment()

        Public Sub New(ByVal appointments As Appointment())
            Me._appointments = appointments
        End Sub

        Public ReadOnly Property Appointments() As Appointment()
            Get
                Return Me._appointments
            End Get
        End Property

    End Class

    Public Class CancelableAppointmentsEventArgs
        Inherits CancelEventArgs

        Private _appointments As Appointment()

        Public Sub New(ByVal appointments As Appointment())
            Me._appointments = appointments
        End Sub

        Public ReadOnly Property Appointments() As Appointment()
            Get
                Return Me._appointments
            End Get
        End Property

    End Class

    Public Class AfterDayViewPerformActionEventArgs
        Inherits EventArgs

        Private _action As UltraDayViewAction

        Public Sub New(ByVal action As UltraDayViewAction)
            Me._action = action
        End Sub

        Public ReadOnly Property Action() As UltraDayViewAction
            Get
                Return Me._action
            End Get
        End Property

    End Class

    Public Class BeforeDayViewPerformActionEventArgs
        Inherits CancelEventArgs

        Private _action As UltraDayViewAction

        Public Sub New(ByVal action As UltraDayViewAction)
            Me._action = action
        End Sub

        Public ReadOnly Property Action() As UltraDayViewAction
            Get
                Return Me._action
            End Get
        End Property

    End Class

    Public Class AfterMonthViewSinglePerformActionEventArgs
        Inherits EventArgs

        Private _action As MonthViewSingle.UltraMonthViewSingleAction

        Public Sub New(ByVal action As MonthViewSingle.UltraMonthViewSingleAction)
            Me._action = action
        End Sub

        Public ReadOnly Property Action() As MonthViewSingle.UltraMonthViewSingleAction
            Get
                Return Me._action
            End Get
        End Property

    End Class

    Public Class BeforeMonthViewSinglePerformActionEventArgs
        Inherits CancelEventArgs

        Private _action As MonthViewSingle.UltraMonthViewSingleAction

        Public Sub New(ByVal action As MonthViewSingle.UltraMonthViewSingleAction)
            Me._action = action
        End Sub

        Public ReadOnly Property Action() As MonthViewSingle.UltraMonthViewSingleAction
            Get
                Return Me._action
            End Get
        End Property

    End Class

    Public Class AppointmentsDragCompleteEventArgs
        Inherits EventArgs

        Private _cancelled As Boolean

        Public Sub New(ByVal cancelled As Boolean)
            Me._cancelled = cancelled
        End Sub

        Public ReadOnly Property Cancelled() As Boolean
            Get
                Return Me._cancelled
            End Get
        End Property

    End Class

    Public Class BeforeAppointmentResizedEventArgs
        Inherits CancelEventArgs

        Private _appointment As Appointment
        Private _newStartDateTime As DateTime
        Private _newEndDateTime As DateTime

        Public Sub New(ByVal appointment As Appointment, ByVal newStartDateTime As DateTime, ByVal newEndDateTime As DateTime)
            Me._appointment = appointment
            Me._newStartDateTime = newStartDateTime
            Me._newEndDateTime = newEndDateTime
        End Sub

        Public ReadOnly Property Appointment() As Appointment
            Get
                Return Me._appointment
            End Get
        End Property

        Public ReadOnly Property NewStartDateTime() As DateTime
            Get
                Return Me._newStartDateTime
            End Get
        End Property

        Public ReadOnly Property NewEndDateTime() As DateTime
            Get
                Return Me._newEndDateTime
            End Get
        End Property

    End Class

    Public Class BeforeAppointmentToolTipDisplayedEventArgs
        Inherits CancelEventArgs

        Private _appointment As Appointment
        Private _toolTipText As String

        Public Sub New(ByVal appointment As Appointment, ByVal toolTipText As String)
            Me._appointment = appointment
            Me._toolTipText = toolTipText
        End Sub

        Public ReadOnly Property Appointment() As Appointment
            Get
                Return Me._appointment
            End Get
        End Property

        Public Property ToolTipText() As String
            Get
                Return Me._toolTipText
            End Get
            Set(ByVal value As String)
                Me._toolTipText = value
            End Set
        End Property

    End Class

    Public Class BeforeAppointmentsDeletedEventArgs
        Inherits CancelEventArgs

        Private _appointments As Appointment()
        Private _displayPrompt As Boolean

        Public Sub New(ByVal appointments As Appointment(), ByVal displayPrompt As Boolean)
            Me._appointments = appointments
            Me._displayPrompt = displayPrompt
        End Sub

        Public ReadOnly Property Appointments() As Appointment()
            Get
                Return Me._appointments
            End Get
        End Property

        Public Property DisplayPrompt() As Boolean
            Get
                Return Me._displayPrompt
            End Get
            Set(ByVal value As Boolean)
                Me._displayPrompt = value
            End Set
        End Property

        ''' <summary>The same flag under the name the day view uses: whether the delete confirmation is shown.</summary>
        Public Property DisplayPromptMsg() As Boolean
            Get
                Return Me._displayPrompt
            End Get
            Set(ByVal value As Boolean)
                Me._displayPrompt = value
            End Set
        End Property

    End Class

    Public Class BeforeTimeSlotSelectionChangedEventArgs
        Inherits CancelEventArgs

        Private _currentSelection As SelectedTimeSlotRange
        Private _newSelection As SelectedTimeSlotRange

        Public Sub New(ByVal currentSelection As SelectedTimeSlotRange, ByVal newSelection As SelectedTimeSlotRange)
            Me._currentSelection = currentSelection
            Me._newSelection = newSelection
        End Sub

        Public ReadOnly Property CurrentSelection() As SelectedTimeSlotRange
            Get
                Return Me._currentSelection
            End Get
        End Property

        Public ReadOnly Property NewSelection() As SelectedTimeSlotRange
            Get
                Return Me._newSelection
            End Get
        End Property

    End Class

    Public Class DayOfWeekHeaderClickedEventArgs
        Inherits EventArgs

        Private _control As UltraScheduleControlBase
        Private _dayOfWeek As Object

        Public Sub New(ByVal control As UltraScheduleControlBase, ByVal dayOfWeek As Object)
            Me._control = control
            Me._dayOfWeek = dayOfWeek
        End Sub

        Public ReadOnly Property Control() As UltraScheduleControlBase
            Get
                Return Me._control
            End Get
        End Property

        Public ReadOnly Property DayOfWeek() As Object
            Get
                Return Me._dayOfWeek
            End Get
        End Property

    End Class

    Public Class VisibleDayEventArgs
        Inherits EventArgs

        Private _visibleDay As VisibleDay

        Public Sub New(ByVal visibleDay As VisibleDay)
            Me._visibleDay = visibleDay
        End Sub

        Public ReadOnly Property VisibleDay() As VisibleDay
            Get
                Return Me._visibleDay
            End Get
        End Property

    End Class

    Public Class BeforeDayViewScrollEventArgs
        Inherits CancelEventArgs

        Private _timeSlot As TimeSlot
        Private _date As DateTime
        Private _owner As Owner
        Private _scrollType As DayViewScrollType

        Public Sub New(ByVal timeSlot As TimeSlot)
            Me._timeSlot = timeSlot
            Me._scrollType = DayViewScrollType.TimeSlot
        End Sub

        Public Sub New(ByVal [date] As DateTime, ByVal owner As Owner, ByVal scrollType As DayViewScrollType)
            Me._date = [date]
            Me._owner = owner
            Me._scrollType = scrollType
        End Sub

        Public ReadOnly Property TimeSlot() As TimeSlot
            Get
                Return Me._timeSlot
            End Get
        End Property

        Public ReadOnly Property [Date]() As DateTime
            Get
                Return Me._date
            End Get
        End Property

        Public ReadOnly Property Owner() As Owner
            Get
                Return Me._owner
            End Get
        End Property

        Public ReadOnly Property ScrollType() As DayViewScrollType
            Get
                Return Me._scrollType
            End Get
        End Property

    End Class

    Public Class AfterDayViewScrollEventArgs
        Inherits EventArgs

        Private _timeSlot As TimeSlot
        Private _date As DateTime
        Private _owner As Owner
        Private _scrollType As DayViewScrollType

        Public Sub New(ByVal timeSlot As TimeSlot)
            Me._timeSlot = timeSlot
            Me._scrollType = DayViewScrollType.TimeSlot
        End Sub

        Public Sub New(ByVal [date] As DateTime, ByVal owner As Owner, ByVal scrollType As DayViewScrollType)
            Me._date = [date]
            Me._owner = owner
            Me._scrollType = scrollType
        End Sub

        Public ReadOnly Property TimeSlot() As TimeSlot
            Get
                Return Me._timeSlot
            End Get
        End Property

        Public ReadOnly Property [Date]() As DateTime
            Get
                Return Me._date
            End Get
        End Property

        Public ReadOnly Property Owner() As Owner
            Get
                Return Me._owner
            End Get
        End Property

        Public ReadOnly Property ScrollType() As DayViewScrollType
            Get
                Return Me._scrollType
            End Get
        End Property

    End Class

    Public Enum DayViewScrollType
        TimeSlot
        Column
        Group
    End Enum

End Namespace
