Imports Microsoft.Win32
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinSchedule


#Region "TimerServer"

	''' <summary>
	''' This class uses a shared timer to notify attached handlers when the next reminder time is reached. This is a singleton object.
	''' </summary>
	Friend Class TimerServer

#Region "Private Variables"

		''' <summary>
		''' Values are in milliseconds: one minute by default and one second at least.
		''' </summary>
		Private Const intervalDefault As Int32 = 60000
		Private Const intervalMin As Int32 = 1000

		' Use a Windows timer instead of System.Timers.Timer
		Private Shared timer As System.Windows.Forms.Timer = Nothing

		Private Shared nextReminder As DateTime
        ''' <summary>
        ''' MaxValue means no reminder is pending.
        ''' </summary>
        Private Shared nextReminderDefault As DateTime = DateTime.MaxValue
        Private Shared Event TimeElapsed As TimeElapsedEventHandler

#End Region ' Private Variables

#Region "Constructor"

        Shared Sub New()
            ' Use a Windows timer instead of System.Timers.Timer
            timer = Utilities.CreateTimer()
            timer.Interval = intervalDefault

            ' Make the timer not fire
            nextReminder = nextReminderDefault

            ' hook onto the timer event
            AddHandler timer.Tick, AddressOf OnTimerElapsed

            ' register to receive time changed notifications from windows
            AddHandler SystemEvents.TimeChanged, New EventHandler(AddressOf OnSystemTimeChanged)
        End Sub

#End Region ' Constructor

#Region "Public Methods"

		' Any object that wants to be notified of reminders
		' calls this and attaches the timeElapsedHandler
		'
		Public Shared Sub Attach(ByVal reminderTime As DateTime, ByVal timeElapsedHandler As TimeElapsedEventHandler)
			' Only an earlier reminder shortens the wait. The handler is attached in every case,
			' and attaching the same handler twice makes it fire twice.
			If reminderTime < nextReminder Then
				nextReminder = reminderTime
				timer.Interval = GetInterval()
			End If

			' attach the handler
			AddHandler TimerServer.TimeElapsed, timeElapsedHandler

			' if the timer is not enabled, enable it to go off
			If Not timer.Enabled Then
				timer.Enabled = True
			End If
        End Sub

		Public Shared Property NextNotification() As DateTime
			Get
				Return nextReminder
			End Get
			Set(ByVal value As DateTime)
				' A later time is ignored while the timer runs, unless the pending time is
				' MinValue.
				If value >= nextReminder AndAlso nextReminder <> DateTime.MinValue AndAlso timer.Enabled Then Exit Property

				' set the next reminder
				nextReminder = value
				timer.Interval = GetInterval()

				' And if the timer is not enabled, enable it to go off
				If Not timer.Enabled Then
					timer.Enabled = True
				End If
			End Set
		End Property

		' When an object no longer wants to be notified of reminders,
		' it calls this and detaches the timeElapsedHandler
		'
		Public Shared Sub Detach(ByVal timeElapsedHandler As TimeElapsedEventHandler)
			' remove the handler
			RemoveHandler TimerServer.TimeElapsed, timeElapsedHandler

			' if there are no more timer elapsed handlers, turn the timer off
			'
			If TimeElapsedEvent Is Nothing Then
				' Disable the timer, there are no more handlers attached
				'
				timer.Enabled = False

				' Reset nextReminder
				'
                nextReminder = DateTime.MaxValue
            End If
        End Sub

#End Region ' Public Methods

#Region "Private Methods"

		Private Shared Sub OnTimerElapsed(ByVal sender As Object, ByVal e As System.EventArgs)
			' check to see if any handlers want to be notified
			InternalTimeElapsed()
        End Sub

		Private Shared Sub OnSystemTimeChanged(ByVal sender As Object, ByVal e As EventArgs)
			InternalTimeElapsed()
		End Sub

		Private Shared Sub InternalTimeElapsed()
			' If time changed we need to stop the timer first.
			If Not timer.Enabled Then
				Exit Sub
			End If

			' The timer is stopped before handlers run, so a tick cannot re-enter while they work.
			' It restarts only when a future reminder remains.
			timer.Stop()

			If TimeElapsedEvent Is Nothing Then
				Return
			End If

			Dim now As DateTime = DateTime.Now

			If nextReminder <= now Then
				FireTimeElapsedEvent(now)
			End If

			' If the interval changed while we are recalculating then don't start the timer
			If nextReminder > now Then
				' set the new interval and start the timer so we get a call
				' at the appropriate  time
				timer.Interval = GetInterval()
				timer.Start()
			End If
        End Sub

		''' <summary>
		''' The result is clamped between 1000 ms and Int32.MaxValue ms, about 24.8 days. A reminder
		''' 90 s away gives 90000, and a reminder in the past gives 1000.
		''' </summary>
		Private Shared Function GetInterval() As Int32

			Dim interval As Int32 = intervalMin
			Dim ts As TimeSpan = nextReminder.Subtract(DateTime.Now)
			If ts.TotalMilliseconds > Int32.MaxValue Then
				interval = Int32.MaxValue
			ElseIf ts.TotalMilliseconds < intervalMin Then
				interval = intervalMin
			Else
				interval = CInt(ts.TotalMilliseconds)
			End If

			Return interval
        End Function

		Private Shared Sub FireTimeElapsedEvent(ByVal signalTime As DateTime)
            Dim args As New TimeElapsedEventArgs(signalTime)

            RaiseEvent TimeElapsed(Nothing, args)

            ' MinValue means no handler asked for another notification. MaxValue then keeps the
            ' timer stopped.
            If args.NextNotification = DateTime.MinValue Then
				nextReminder = DateTime.MaxValue
            Else
                nextReminder = args.NextNotification
            End If
        End Sub

#End Region ' Private Methods

	End Class

#End Region ' TimerServer

#Region "TimeElapsedEventArgs"

    Friend Class TimeElapsedEventArgs
        Inherits EventArgs

		Private signalTimeValue As DateTime
        ''' <summary>
        ''' MinValue is earlier than any signal time, so the first valid value set is always taken.
        ''' </summary>
        Private nextDueTime As DateTime = DateTime.MinValue

        Friend Sub New(ByVal signalTime As DateTime)
            Me.signalTimeValue = signalTime
        End Sub ' New

		Public Property NextNotification() As DateTime
			Get
				Return Me.nextDueTime
			End Get
			Set(ByVal Value As DateTime)
				' nextdueTime less than signalTime means whoever handled 
				' this event had not set the nextDueTime, hence it is the first
				' handler, hence set the new due time to whatever the picked up value
				' is.
				If Me.nextDueTime < Me.signalTimeValue Then
					' The earliest time after the signal wins. With a signal at 10:00, setting
					' 10:30 and then 10:15 leaves 10:15, while 9:50 is ignored.
					If Value > Me.signalTimeValue Then
						Me.nextDueTime = Value
					End If
				Else
					If Value < Me.nextDueTime AndAlso Value >= Me.signalTimeValue Then
						Me.nextDueTime = Value
					End If
				End If
			End Set
		End Property

		Public ReadOnly Property SignalTime() As DateTime
            Get
                Return Me.signalTimeValue
            End Get
        End Property

    End Class ' TimeElapsedEventArgs

#End Region ' TimeElapsedEventArgs

End Namespace
