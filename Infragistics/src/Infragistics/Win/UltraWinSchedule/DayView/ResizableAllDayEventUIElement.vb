Imports System
Imports System.Drawing
Imports System.Diagnostics
Imports Infragistics.Shared
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinSchedule.DayView
	''' <summary>
	''' An all-day event element whose left and right edges can be dragged to change an
	''' appointment's dates. Holidays always fall through to the base behaviour.
	''' </summary>
	Public Class ResizableAllDayEventUIElement
		Inherits AdjustableUIElement

		#Region "Constructor"

		Public Sub New(ByVal parent As UIElement, ByVal allDayEvent As Object)
			MyBase.New(parent, True, False)

			Me.Initialize(allDayEvent)
		End Sub

		#End Region

		#Region "Base class overrides"

        '''<exclude/>
		Public Overrides Function PointInAdjustableArea(ByVal point As System.Drawing.Point) As Boolean
			' you can't  resize a holiday
			If TypeOf Me.dayEvent Is Holiday Then
				Return False
			End If
			Return Me.PointInLeftAdjustableArea(point) OrElse Me.PointInRightAdjustableArea(point)
		End Function

		Protected Function PointInLeftAdjustableArea(ByVal point As Point) As Boolean

			' you can't  resize a holiday
			If TypeOf Me.dayEvent Is Holiday Then
				Return False
			End If

			' The hot zone spans 3 pixels either side of the edge, inclusive. A left edge at 50
			' accepts X from 47 to 53, partly outside the element.
			If point.X >= Me.Rect.Left - 3 AndAlso point.X <= Me.Rect.Left + 3 Then
				If point.Y >= Me.Rect.Top AndAlso point.Y <= Me.Rect.Bottom Then
					Return True
				End If
			End If

			Return False
		End Function

		Protected Function PointInRightAdjustableArea(ByVal point As Point) As Boolean

			' you can't  resize a holiday
			If TypeOf Me.dayEvent Is Holiday Then
				Return False
			End If

			If point.X >= Me.Rect.Right - 3 AndAlso point.X <= Me.Rect.Right + 3 Then
				If point.Y >= Me.Rect.Top AndAlso point.Y <= Me.Rect.Bottom Then
					Return True
				End If
			End If

			Return False
		End Function

        '''<exclude/>
        Public Overrides ReadOnly Property Adjustable() As Boolean
            Get
                Return True
            End Get
        End Property

        '''<exclude/>
        Public Overrides Function GetAdjustableCursor(ByVal point As System.Drawing.Point) As System.Windows.Forms.Cursor
            Return Cursors.SizeWE
        End Function

        '''<exclude/>
        Protected Overrides Sub OnCaptureAborted()
			Dim view As UltraDayView = TryCast(Me.Control, UltraDayView)
			If Not view Is Nothing AndAlso Not view.allDayEventResizeInfo Is Nothing Then
				' Escape or lost capture puts the appointment's original dates back.
				view.allDayEventResizeInfo.RestoreOriginalAppointmentInfo()
				view.allDayEventResizeInfo = Nothing
			End If
		End Sub

		''' <summary>
		''' Gets a value indicating whether capture should be auto-cancelled when escape key is hit.
		''' </summary>
		''' <remarks>
		''' <p class="body">Doesn't apply to drag areas.</p>
		''' </remarks>
		Public Overrides ReadOnly Property CancelCaptureOnEscape() As Boolean
			Get
				Return True
			End Get
		End Property

		#End Region ' Base class overrides

		#Region "Properties"

		#Region "Internal Properties"

        '''<exclude/>
        Public ReadOnly Property IsRightResize() As Boolean
            Get
                ' Resize state lives on the view, not the element, so it survives the element
                ' being recycled during layout.
                Return Not Me.DayView Is Nothing AndAlso Not Me.DayView.allDayEventResizeInfo Is Nothing AndAlso Me.DayView.allDayEventResizeInfo.IsRightResize
            End Get
        End Property

        '''<exclude/>
        Public ReadOnly Property IsLeftResize() As Boolean
            Get
                Return Not Me.DayView Is Nothing AndAlso Not Me.DayView.allDayEventResizeInfo Is Nothing AndAlso Me.DayView.allDayEventResizeInfo.IsLeftResize
            End Get
        End Property

        '''<exclude/>
        Public ReadOnly Property IsResizing() As Boolean
            Get
                ' This is a reference comparison. Only the element showing the appointment under
                ' resize reports True.
                Return Not Me.DayView Is Nothing AndAlso Not Me.DayView.allDayEventResizeInfo Is Nothing AndAlso Me.DayView.allDayEventResizeInfo.AppointmentBeingResized Is Me.Appointment
            End Get
        End Property

		Friend ReadOnly Property Appointment() As Appointment
			Get
				Return TryCast(Me.dayEvent, Appointment)
			End Get
		End Property

        '''<exclude/>
        Friend ReadOnly Property DayView() As UltraDayView
            Get
                Return TryCast(MyBase.Control, UltraDayView)
            End Get
        End Property
		#End Region ' Internal Properties

		#End Region ' Properties

		#Region "Methods"

		#Region "Overridden methods"

		#Region "OnMouseDown"

		Protected Overrides Function OnMouseDown(ByVal args As System.Windows.Forms.MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean

			' you can't  resize a holiday
			If TypeOf Me.dayEvent Is Holiday Then
				Return MyBase.OnMouseDown(args, adjustableArea, captureMouseForElement)
			End If

			Dim view As UltraDayView = TryCast(Me.Control, UltraDayView)

			' AS 8/31/04 UWC254
			' If the mouse down was in the adjustable area (e.g. when the activity
			' was already selected) and the activity is being edited, exit edit mode
			' so the user can drag the selected activity.
			'
			If adjustableArea AndAlso view IsNot Nothing AndAlso view.EditorInfoProvider.IsActivityInEditMode(Me.Appointment) Then
				' An appointment in edit mode leaves edit mode before the drag starts.
				view.EditorInfoProvider.ExitEditMode(True)
			End If

			If args.Button = MouseButtons.Left Then

				If adjustableArea Then

					Dim appt As Appointment = Me.Appointment

					If appt Is Nothing Then
						Return MyBase.OnMouseDown(args, adjustableArea, captureMouseForElement)
					End If

					' capture the mouse for this ui element. It gives us some important things:
					' 1) MouseMove events will come to this ui element instead of the parent ui elements
					' 2) The mouse will be limited to the control that the ui element is a part of.
					captureMouseForElement = Me

					Dim startDate As DateTime = DateTime.MinValue
					Dim direction As ResizeDirection = ResizeDirection.Undefined

					Dim point As System.Drawing.Point = New Point(args.X, args.Y)

					' On narrow elements both zones can contain the point, and the right edge
					' wins.
					If Me.PointInRightAdjustableArea(point) Then
						direction = ResizeDirection.Right
						startDate = Me.Appointment.EndDateTime.Date
					Else
						direction = ResizeDirection.Left
						startDate = Me.Appointment.StartDateTime.Date
					End If


					' find out which day the mouse is over so we can
					' determine what day to start the resizing on
					Dim day As VisibleDay = view.GetVisibleDayFromPoint(args.X, args.Y)

					If day Is Nothing Then
						Return MyBase.OnMouseDown(args, adjustableArea, captureMouseForElement)
					End If

					' save the start day so we know when we can send
					' any events
					view.allDayEventResizeInfo = New AllDayEventResizeInfo(appt, direction)
					' Seeding with the pressed day means no resize fires until the mouse crosses
					' into another day.
					view.allDayEventResizeInfo.LastResizeDate = day.Date.Date

					Return True

				End If
			End If

			Return MyBase.OnMouseDown(args, adjustableArea, captureMouseForElement)
		End Function

		#End Region ' OnMouseDown

		#Region "OnMouseMove"

		Protected Overrides Sub OnMouseMove(ByVal args As System.Windows.Forms.MouseEventArgs)

			' you can't  resize a holiday
			If TypeOf Me.dayEvent Is Holiday OrElse Not Me.IsResizing Then
                MyBase.OnMouseMove(args)
                Return
            End If

            Dim view As UltraDayView = TryCast(Me.Control, UltraDayView)
            Dim dayUnderMouse As VisibleDay = view.GetVisibleDayFromPoint(args.X, args.Y)

            If dayUnderMouse Is Nothing Then
                Return
            End If

            Dim currDay As DateTime = dayUnderMouse.Date

            Dim currDate As DateTime = currDay.Date

            ' While grouped, moves over another owner's columns are ignored. A point with no owner
            ' under it is still accepted.
            If view.GroupingStyle <> DayViewGroupingStyle.None Then
                Dim mouseOwner As Owner = view.GetOwnerFromPoint(args.X, args.Y)

                If Not mouseOwner Is Nothing AndAlso mouseOwner IsNot Me.Appointment.Owner Then
                    Return
                End If
            End If

            ' Events fire only when the mouse enters a different day.
            If currDate.Date <> Me.DayView.allDayEventResizeInfo.LastResizeDate Then
                Dim appt As Appointment = Me.Appointment

                Dim start As DateTime = If(Me.IsLeftResize, currDate.Date, appt.StartDateTime)
                ' The end is exclusive. Dropping the right edge on a day sets the end to midnight
                ' of the following day.
                Dim [end] As DateTime = If(Me.IsRightResize, currDate.Date.AddDays(1), appt.EndDateTime)

                'Determine what start and end times need to be assigned if a time shift occurs.
                '
				Dim info As UltraCalendarInfo = view.CalendarInfo
                ' With a shifted logical day, the moved edge takes the logical day's boundary
                ' instead of plain midnight.
                If info.IsLogicalDayDifferent Then
                    Dim ignoredDate As DateTime = Nothing
                    If Me.IsLeftResize Then
                        info.GetLogicalDayExtent(currDate, start, ignoredDate, False)
                    Else
                        info.GetLogicalDayExtent(currDate, ignoredDate, [end], False)
                    End If
                End If

                Dim e As New BeforeAppointmentResizedEventArgs(appt, start, [end])

                ' Handlers may cancel. The values assigned afterwards are the ones computed here,
                ' and only the dragged edge is changed.
                view.FireEvent(Win.UltraWinSchedule.DayViewEventIds.BeforeAppointmentResized, e)

                If Not e.Cancel Then
                    If Me.IsRightResize Then
                        appt.EndDateTime = [end]
                    Else
                        appt.StartDateTime = start
                    End If

                    Dim ae As New Win.UltraWinSchedule.AppointmentEventArgs(appt)

                    view.FireEvent(Win.UltraWinSchedule.DayViewEventIds.AfterAppointmentResized, ae)

                    ' Layout is rebuilt at once so the event grows or shrinks while dragging.
                    view.UIElement.DirtyChildElements(True)
                End If
            End If

            ' This is updated even when the resize was cancelled, so the same day is not retried
            ' until the mouse leaves it and returns.
            Me.DayView.allDayEventResizeInfo.LastResizeDate = dayUnderMouse.Date.Date
        End Sub

		#End Region ' OnMouseMove

		#Region "OnMouseUp"

		Protected Overrides Function OnMouseUp(ByVal args As System.Windows.Forms.MouseEventArgs) As Boolean

			' you can't  resize a holiday
			If TypeOf Me.dayEvent Is Holiday Then
				Call MyBase.OnMouseUp(args)
				Return False
			End If

			Dim view As UltraDayView = TryCast(Me.Control, UltraDayView)

			If Not view Is Nothing Then
				If Not view Is Nothing AndAlso Not view.allDayEventResizeInfo Is Nothing Then
					Dim appt As Appointment = Me.Appointment

					' see if the appt should be set to all-day
					If appt.StartDateTime = appt.StartDateTime.Date AndAlso appt.EndDateTime = appt.EndDateTime.Date Then
						If appt.AllDayEvent = False Then
							appt.AllDayEvent = True

						End If
					End If

					' Clearing the resize info ends IsResizing for every element. The manager is
					' marked dirty so rows are recomputed.
					view.allDayEventResizeInfo = Nothing

					view.AllDayEventManager.Dirty = True

					view.UIElement.DirtyChildElements(True)
				End If
			End If

			Return MyBase.OnMouseUp(args)
		End Function

		#End Region ' OnMouseUp

		#End Region ' Overridden methods

		#End Region ' Methods

		#Region "Non-serialized Member Variables"

		Private dayEvent As Object = Nothing

		#End Region ' Non-serialized Member Variables

		#Region "Internal Methods"

		#Region "Initialize"

        '''<exclude/>
        Public Sub Initialize(ByVal allDayEvent As Object)
			Me.dayEvent = allDayEvent

			' An element recycled for the appointment under resize takes capture again, so a drag
			' survives the rebuild triggered in OnMouseMove.
			If Me.IsResizing Then
				Me.ControlElement.CaptureMouseForElement(Me)
			End If
		End Sub

		#End Region ' Initialize

		#End Region ' Internal Methods

	End Class

End Namespace
