#Region " Imports "

Imports System.Windows.Forms

#End Region

Namespace Infragistics.Win

#Region " ScrollButtonUIElement "
    ''' <summary>
    ''' The auto-repeat timer and its bookkeeping are Shared, so at most one ScrollButtonUIElement
    ''' repeats at a time; starting a timer on any instance stops the one already running.
    ''' </summary>
    Public Class ScrollButtonUIElement
        Inherits ButtonUIElementBase

#Region " Scrollbar static members "
        ''' <summary>
        ''' Created by StartTimer and disposed by StopTimer, always under SyncLock
        ''' GetType(ScrollButtonUIElement); Nothing means no button is repeating.
        ''' </summary>
        Private Shared systemTimer As System.Threading.Timer = Nothing
        ''' <summary>
        ''' A new object for each StartTimer, passed as the timer state; a callback whose state is
        ''' not this exact instance comes from a stopped or replaced timer and is ignored.
        ''' </summary>
        Private Shared TimerIdentification As Object = Nothing
        ''' <summary>
        ''' Result of the last BeginInvoke; a tick is skipped while the click it queued has not run
        ''' on the UI thread yet.
        ''' </summary>
        Private Shared lastAsyncResult As IAsyncResult = Nothing
        ''' <summary>
        ''' Taken with TryEnter, so overlapping timer callbacks drop their tick instead of waiting
        ''' for it.
        ''' </summary>
        Private Shared TimerSynchronization As New Object
#End Region

#Region " Private Variables "

        Private _scrollButtonType As Windows.Forms.ScrollButton
        ''' <summary>
        ''' Milliseconds between repeated clicks; used as the timer period.
        ''' </summary>
        Private autoFireInterval As Integer = 250
        Private fillScrollArrow As Boolean = True
        Private _autoScrollEnabled As Boolean = True
        ''' <summary>
        ''' Milliseconds from the press to the first repeated click; used as the timer due time.
        ''' </summary>
        Private _initialAutoRepeatDelay As Integer = 250
        ''' <summary>
        ''' When True, each tick is marshaled with a blocking Invoke and the TryEnter and
        ''' BeginInvoke throttling is skipped.
        ''' </summary>
        Private _priorityScrolling As Boolean = False

#End Region

#Region " Constructor "

        Public Sub New(ByVal parent As UIElement, ByVal scrollButtonType As Windows.Forms.ScrollButton)
            MyBase.New(parent)
            Me._scrollButtonType = scrollButtonType
        End Sub

        ''' <summary>
        ''' The initial delay keeps its default of 250 ms here.
        ''' </summary>
        Public Sub New(ByVal parent As UIElement, ByVal scrollButtonType As Windows.Forms.ScrollButton, ByVal autoFireRepeatInterval As Integer)
            MyBase.New(parent)
            Me.autoFireInterval = autoFireRepeatInterval
            Me._scrollButtonType = scrollButtonType
        End Sub

        Public Sub New(ByVal parent As UIElement, ByVal scrollButtonType As Windows.Forms.ScrollButton, ByVal autoFireRepeatInterval As Integer, ByVal initialAutoRepeatDelay As Integer)
            MyBase.New(parent)
            Initialize(scrollButtonType, autoFireRepeatInterval, initialAutoRepeatDelay)
        End Sub

#End Region

#Region " Overrides "

        Protected Overridable ReadOnly Property DrawsImageBackground() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overrides Sub PositionChildElements()
            ' leave it up to the subclass to parent the ui elements.
        End Sub

        ''' <summary>
        ''' A timer tick also comes through here: with the left button down it fires the click, and
        ''' in hover mode a running timer clicks through PerformClick.
        ''' </summary>
        Protected Overrides Sub OnClick()
            If Me.leftButtonDown AndAlso MyBase.Enabled Then
                Me.FireClickEvent()
            ElseIf Me.AutoScrollOnMouseEnter AndAlso Me.IsTimerActive Then
                Me.PerformClick()
            End If

            MyBase.OnClick()

            ' A click handler may disable the button; the timer then stops and the capture is
            ' released so repeating does not go on.
            If Not MyBase.Enabled Then
                Me.StopTimer()
            End If
        End Sub

        Protected Overrides Function OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs, _
            ByVal adjustableArea As Boolean, _
            ByRef captureMouseForElement As Infragistics.Win.UIElement) As Boolean


            ' In hover mode pressing does nothing, because repeating is driven by mouse enter and
            ' leave.
            If Me.AutoScrollOnMouseEnter Then
                Return False
            End If

            Dim retVal As Boolean = MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)

            If e.Button = Windows.Forms.MouseButtons.Left AndAlso retVal Then
                If Me.CanClickButton Then

                    ' Repeating starts only if the base took the capture. The first click fires on
                    ' the press itself; with the default 250 ms values, clicks come at 0, 250, 500
                    ' ms and so on.
                    If Not captureMouseForElement Is Nothing AndAlso Me.AutoScrollEnabled Then
                        Me.OnClick()
                        Me.StartTimer()
                    End If

                End If
            End If

            Return retVal
        End Function 'OnMouseDown

        Protected Overrides Function OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
            Dim result As Boolean

            If Not Me.AutoScrollEnabled Then
                result = MyBase.OnMouseUp(e)
            Else
                Me.ResetButtonState()
                result = MyBase.OnMouseUp(e)
                ' Every release stops the timer in auto-scroll mode, which also ends the capture
                ' if this element holds it.
                Me.StopTimer()

                ' Don't pass it up so that it does not terminate the capture
                result = True
            End If

            Return result
        End Function

        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            If MyBase.ButtonStyle = UIElementButtonStyle.WindowsXPCommandButton Then
                drawParams.DrawXPStyleArrowIndicator(Me._scrollButtonType, Me.ButtonState, MyBase.Rect)

            Else

                ' The last argument draws an outlined arrow when DrawFilledScrollArrow is False.
                drawParams.DrawArrowIndicator(Me._scrollButtonType, MyBase.Rect, MyBase.Rect.Size, MyBase.ButtonState, MyBase.ButtonStyle, MyBase.ButtonType, Me.BaseArrowSizeOnSystemSize, False, Not Me.DrawFilledScrollArrow)
            End If
        End Sub 'DrawForeground

        Protected Overrides Function DrawTheme(ByRef drawParams As UIElementDrawParams) As Boolean
            Return XPThemes.ScrollBar.DrawScrollButton(Me._scrollButtonType, drawParams, Me.Rect, drawParams.InvalidRect, Me.ButtonState)
        End Function 'DrawTheme


        ''' <summary>
        ''' Subclasses override this to size the arrow from the element instead of the system size.
        ''' </summary>
        Protected Overridable ReadOnly Property BaseArrowSizeOnSystemSize() As Boolean
            Get
                Return True
            End Get
        End Property

#End Region

#Region " Auto Repeat Scrolling "

        ''' <summary>
        ''' Escape must not cancel the capture while a button is repeating.
        ''' </summary>
        Public Overrides ReadOnly Property CancelCaptureOnEscape() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' When the capture is lost any other way the timer has to stop, or it would keep clicking.
        ''' </summary>
        Protected Overrides Sub OnCaptureAborted()
            Me.StopTimer()

            MyBase.OnCaptureAborted()
        End Sub

        ' Implements the auto-repeat scroll feature
        '
        Private Sub StartTimer()
            ' first make sure it isn't currently running
            Me.StopTimer()

            ' Same lock as StopTimer and ResetScrollButtonDelay, so the identity and the timer
            ' change together as seen by them.
            SyncLock GetType(ScrollButtonUIElement)
                ' The identity is set before the timer exists, so even the first callback carries
                ' a matching state.
                ScrollButtonUIElement.TimerIdentification = New Object

                ' create a new dedicated timer and start it. This
                ' timer runs in a seperate thread (non ui)
                ScrollButtonUIElement.systemTimer = New System.Threading.Timer( _
                    New System.Threading.TimerCallback(AddressOf SystemTimerCallback), _
                    ScrollButtonUIElement.TimerIdentification, _
                    Me._initialAutoRepeatDelay, Me.autoFireInterval)
            End SyncLock
        End Sub

        ''' <summary>
        ''' A click queued with BeginInvoke can run after StopTimer; this check drops it.
        ''' </summary>
        Private Sub TimerClick()
            ' make sure the up and down arrows are still active
            If Not IsTimerActive Then
                Return
            End If

            ' now click it
            Me.OnClick()

        End Sub

        ''' <summary>
        ''' Runs on a thread-pool thread. If the control is missing or disposed, the timer stops
        ''' without touching the capture.
        ''' </summary>
        Private Sub SystemTimerCallback(ByVal state As Object)

            Dim ctl As Control = Me.Control

            Dim shouldStop As Boolean = False

            If ctl Is Nothing OrElse ctl.IsDisposed OrElse ctl.Disposing Then
                shouldStop = True
            End If

            If shouldStop Then
                StopTimer(False)
                Return
            End If

            ' In priority mode Invoke calls this method again on the UI thread. There
            ' InvokeRequired is False, so the disposal and identity checks run again before the
            ' click, and the timer thread blocks until it is done.
            If Me._priorityScrolling Then
                If state IsNot ScrollButtonUIElement.TimerIdentification Then
                    Return
                End If

                If ctl.InvokeRequired Then
                    ctl.Invoke(New System.Threading.TimerCallback(AddressOf SystemTimerCallback), New Object() {state})
                Else
                    Me.TimerClickHelper()
                End If

                ' in priority scrolling mode, don't even bother with the other logic
                ' to synchronize. control.Invoke ensures that the Click gets fired on 
                ' the UI thread and thats the only thing that matters.
                Return
            End If

            ' Prevent reentrancy if TimerClickHelper starts the processing of wm_paint
            ' Rather than enter the reentrant code, just wait until the first timer click 
            ' is processed by the main thread and until that is complete, disregard additional
            ' timer clicks. If we don't do this, then we can swamp the message queue with a bunch
            ' of clicks before the first one is successfully processed.
            ' 
            If Not System.Threading.Monitor.TryEnter(ScrollButtonUIElement.TimerSynchronization) Then
                Return
            End If

            ' From here until Finally the lock is held, so every Return below releases it.
            Try

                ' Checked under the lock, so a tick from a timer replaced meanwhile is dropped.
                If state IsNot ScrollButtonUIElement.TimerIdentification Then
                    Return
                End If

                ' if the last BeginInvoke is not completed yet, do nothing
                If ScrollButtonUIElement.lastAsyncResult IsNot Nothing AndAlso Not ScrollButtonUIElement.lastAsyncResult.IsCompleted Then
                    Return
                End If

                ' Use BeginInvoke instead of Invoke because BeginInvoke is asynchronous. Invoke waits 
                ' until the method call has been processed by the main UI thread.
                '
                If ctl.InvokeRequired Then
                    ' BeginInvoke returns at once; the next tick looks at lastAsyncResult to avoid
                    ' stacking clicks.
                    ScrollButtonUIElement.lastAsyncResult = ctl.BeginInvoke(New MethodInvoker(AddressOf Me.TimerClickHelper))
                Else
                    TimerClickHelper()
                End If

            Finally
                System.Threading.Monitor.Exit(ScrollButtonUIElement.TimerSynchronization)
            End Try
        End Sub

        ''' <summary>
        ''' Runs on the UI thread. While the pointer is off the button, ticks do nothing but the
        ''' timer keeps running, so repeating resumes when the pointer comes back.
        ''' </summary>
        Private Sub TimerClickHelper()
            Me.VerifyMouseOverButton()

            If (Me.ButtonState And UIElementButtonState.MouseOver) <> UIElementButtonState.MouseOver Then
                Return
            End If

            ' Get rid of the auto repeat (scroll) timer if the mouse is no longer down.
            '
            If (System.Windows.Forms.Control.MouseButtons And System.Windows.Forms.MouseButtons.Left) = 0 AndAlso Me.HasCapture Then
                ' The left button is up while this element still holds the capture, so the capture
                ' flags are cleared and no click fires.
                Me.ResetCaptureFlags()
                Return
            End If

            ' Use the TimerClick method which checks for the timer active
            ' state.
            '
            Me.TimerClick()
        End Sub

        ''' <summary>
        ''' Ending the capture is the default.
        ''' </summary>
        Private Sub StopTimer()
            Me.StopTimer(True)
        End Sub

        ''' <summary>
        ''' The capture is released only if a timer was running and terminateCapture is True; with
        ''' no timer this returns without touching the capture.
        ''' </summary>
        Private Sub StopTimer(ByVal terminateCapture As Boolean)
            SyncLock GetType(ScrollButtonUIElement)

                If ScrollButtonUIElement.systemTimer IsNot Nothing Then
                    ' The identity is cleared before Dispose, so a callback already under way
                    ' fails its identity check.
                    ScrollButtonUIElement.TimerIdentification = Nothing
                    ScrollButtonUIElement.systemTimer.Dispose()
                    ScrollButtonUIElement.systemTimer = Nothing

                    If Not terminateCapture Then
                        Return
                    End If

                Else
                    Return
                End If

            End SyncLock

            ' This runs outside the lock and ends the capture only if this element holds it.
            Dim controlElement As ControlUIElementBase = Me.ControlElement

            If controlElement IsNot Nothing AndAlso controlElement.ElementWithMouseCapture Is Me Then
                controlElement.TerminateCapture()
            End If

        End Sub

        ''' <summary>
        ''' True while any instance's timer runs, not only this one's; it is read without the lock.
        ''' </summary>
        Private ReadOnly Property IsTimerActive() As Boolean
            Get
                Return ScrollButtonUIElement.systemTimer IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Restarts the running shared timer with this instance's values, so the next tick again
        ''' waits the full initial delay.
        ''' </summary>
        Private Sub ResetScrollButtonDelay()
            SyncLock GetType(ScrollButtonUIElement)

                If ScrollButtonUIElement.systemTimer IsNot Nothing Then
                    ScrollButtonUIElement.systemTimer.Change(Me._initialAutoRepeatDelay, Me.autoFireInterval)
                End If

            End SyncLock
        End Sub

        ''' <summary>
        ''' Despite the name, this is the repeat interval, not the initial delay; a changed value
        ''' restarts a running timer.
        ''' </summary>
        Public Property AutoRepeatDelay() As Integer
            Get
                Return Me.autoFireInterval
            End Get
            Set(ByVal Value As Integer)
                If Me.autoFireInterval = Value Then
                    Return
                End If

                Me.autoFireInterval = Value

                Me.ResetScrollButtonDelay()

            End Set
        End Property

        ''' <summary>
        ''' Read on every tick, so a change takes effect at the next tick.
        ''' </summary>
        Public Property PriorityScrolling() As Boolean
            Get
                Return Me._priorityScrolling
            End Get
            Set(ByVal Value As Boolean)

                Me._priorityScrolling = Value

            End Set
        End Property

        Public Property InitialAutoRepeatDelay() As Integer
            Get
                Return Me._initialAutoRepeatDelay
            End Get
            Set(ByVal Value As Integer)

                Me._initialAutoRepeatDelay = Value

                ' Don't call ResetScrollButtonDelay here because the property has 
                ' no effect on the currently running timer.

            End Set
        End Property

        ''' <summary>
        ''' Read on mouse down, mouse up and double-click; turning it off does not stop a running
        ''' timer.
        ''' </summary>
        Public Property AutoScrollEnabled() As Boolean
            Get
                Return Me._autoScrollEnabled
            End Get
            Set(ByVal Value As Boolean)
                If Me._autoScrollEnabled = Value Then
                    Return
                End If

                Me._autoScrollEnabled = Value
            End Set
        End Property

        ''' <summary>
        ''' No invalidation while this element is drawing.
        ''' </summary>
        Public Overridable Property DrawFilledScrollArrow() As Boolean
            Get
                Return Me.fillScrollArrow
            End Get
            Set(ByVal Value As Boolean)
                If Value = Me.fillScrollArrow Then
                    Return
                End If

                Me.fillScrollArrow = Value

                ' we don't want to invalidate if the display object is being drawn.
                If Not Me.IsDrawing Then
                    Me.Invalidate()
                End If
            End Set
        End Property

#End Region

#Region " New Properties and Methods "

        ''' <summary>
        ''' The setter does not invalidate; the arrow changes on the next paint.
        ''' </summary>
        Public Property ScrollButtonType() As Windows.Forms.ScrollButton
            Get
                Return Me._scrollButtonType
            End Get
            Set(ByVal Value As Windows.Forms.ScrollButton)
                Me._scrollButtonType = Value
            End Set
        End Property 'ScrollButtonType

        ''' <summary>
        ''' Initializes the ScrollButtonUIElement
        ''' </summary>
        ''' <param name="scrollButtonType">Direction of the button</param>
        ''' <param name="autoFireRepeatInterval">Number of milliseconds between auto-repeat clicks</param>
        ''' <param name="initialAutoRepeatDelay">Number of milliseconds before the first tick occurs</param>
        Public Sub Initialize(ByVal scrollButtonType As Windows.Forms.ScrollButton, ByVal autoFireRepeatInterval As Integer, ByVal initialAutoRepeatDelay As Integer)
            ' A running timer keeps its old values; only the next StartTimer uses these.
            Me.autoFireInterval = autoFireRepeatInterval
            Me._scrollButtonType = scrollButtonType
            Me._initialAutoRepeatDelay = initialAutoRepeatDelay
        End Sub

        ''' <summary>
        ''' While auto-scrolling with the left button down the double-click is swallowed, because
        ''' the press already clicked and started repeating.
        ''' </summary>
        Protected Overrides Sub OnDoubleClick(ByVal adjustableArea As Boolean)
            If Me.AutoScrollEnabled AndAlso Me.leftButtonDown Then
                Return
            End If

            MyBase.OnDoubleClick(adjustableArea)
        End Sub

        ''' <summary>
        ''' Subclasses return True to repeat while the pointer is over the button: the timer starts
        ''' on enter, stops on leave, and presses are ignored.
        ''' </summary>
        Protected Overridable ReadOnly Property AutoScrollOnMouseEnter() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overrides Sub OnMouseEnter()
            MyBase.OnMouseEnter()

            If Me.AutoScrollOnMouseEnter Then
                Me.StartTimer()
            End If
        End Sub

        Protected Overrides Sub OnMouseLeave()
            If Me.AutoScrollOnMouseEnter Then
                Me.StopTimer()
            End If

            MyBase.OnMouseLeave()
        End Sub

#End Region

    End Class 'ScrollButtonUIElement

#End Region ' ScrollButtonUIElement

End Namespace
