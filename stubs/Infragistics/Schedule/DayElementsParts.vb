' Parts of the day elements of the single month view, the week view and the multi-month view that their files
' (MonthViewSingle/DayUIElement.vb, WeekView/UltraWinScheduleWeekView.vb, MonthViewMulti/UltraMonthViewMultiBase.vb)
' do not hold: the constructors and the area each day keeps for its activities as they are laid out in it.
Namespace Infragistics.Win.UltraWinSchedule.MonthViewSingle

    Partial Public Class DayUIElement

        Friend Sub New(ByVal parent As UIElement, ByVal visiblePosition As Integer, ByVal [date] As DateTime)
            MyBase.New(parent)
            Me.InitDate(visiblePosition, [date])
        End Sub

        ''' <summary>The room left for activities below the day number; the week's layout takes from its top.</summary>
        Friend ReadOnly Property MultiDayActivityArea() As Rectangle
            Get
                If Me._multiDayActivityArea.IsEmpty Then
                    Dim owner As UltraMonthViewSingleBase = DirectCast(Me.Control, UltraMonthViewSingleBase)
                    Dim rect As Rectangle = Me.RectInsideBorders
                    Dim numberHeight As Integer = owner.MeasureString("Wj", Me).Height + owner.DayNumberHeightPadding + 2 * owner.GetDayNumberBorderPaddingConst()
                    Me._multiDayActivityArea = New Rectangle(rect.X, rect.Y + numberHeight, rect.Width, Math.Max(0, rect.Height - numberHeight))
                End If
                Return Me._multiDayActivityArea
            End Get
        End Property

        Friend Sub DecreaseMultiDayActivityAreaHeight(ByVal height As Integer)
            Dim area As Rectangle = Me.MultiDayActivityArea
            Dim used As Integer = Math.Min(height, area.Height)
            Me._multiDayActivityArea = New Rectangle(area.X, area.Y + used, area.Width, area.Height - used)
            If Me._multiDayActivityArea.Height = 0 Then Me._multiDayActivityArea.Height = 0
        End Sub

        ''' <summary>Keeps a note's rectangle inside the day.</summary>
        Private Sub VerifyNoteUIElementRect(ByRef rect As Rectangle)
            ' An edit-mode note may be larger than its day; it is moved (not cut) to stay inside the control.
            Dim bounds As Rectangle = If(Me.ControlElement IsNot Nothing, Me.ControlElement.Rect, Me.RectInsideBorders)
            If rect.Right > bounds.Right Then rect.X = Math.Max(bounds.Left, bounds.Right - rect.Width)
            If rect.Bottom > bounds.Bottom Then rect.Y = Math.Max(bounds.Top, bounds.Bottom - rect.Height)
        End Sub

    End Class

End Namespace

Namespace Infragistics.Win.UltraWinSchedule.WeekView

    Partial Public Class DayUIElement

        Friend Sub New(ByVal parent As UIElement, ByVal [date] As DateTime, ByVal row As Integer, ByVal column As Integer, ByVal position As DaySizeAndPositionInfo)
            MyBase.New(parent)
            Me.ReInitializeElement([date], row, column, position)
        End Sub

        Friend Sub ReInitializeElement(ByVal [date] As DateTime, ByVal row As Integer, ByVal column As Integer, ByVal position As DaySizeAndPositionInfo)
            If Me.m_date <> [date] Then Me.m_day = Nothing
            Me.m_date = [date]
            Me.m_row = row
            Me.col = column
            Me.m_position = position
            Me.m_activityArea = Rectangle.Empty
            Me.m_moreActivityIndicatorVisible = False
            Dim view As UltraMonthViewSingleBase = TryCast(Me.Control, UltraMonthViewSingleBase)
            If view IsNot Nothing Then
                Me.defaultPadding = view.GetDefaultPaddingConst()
                Me.interActivityPadding = view.GetInterActivityPaddingConst()
                Me.horizontalPadding = view.GetDefaultPaddingConst()
            End If
        End Sub

        ''' <summary>The room left for activities below the day's header; laying out an activity takes from its top.</summary>
        Friend ReadOnly Property ActivityArea() As Rectangle
            Get
                If Me.m_activityArea.IsEmpty Then
                    Dim view As UltraMonthViewSingleBase = DirectCast(Me.Control, UltraMonthViewSingleBase)
                    Dim rect As Rectangle = Me.RectInsideBorders
                    Dim header As Integer = view.MeasureString("Wj", Me).Height + view.DayNumberHeightPadding
                    Me.m_activityArea = New Rectangle(rect.X + Me.horizontalPadding, rect.Y + header, Math.Max(0, rect.Width - 2 * Me.horizontalPadding), Math.Max(0, rect.Height - header))
                End If
                Return Me.m_activityArea
            End Get
        End Property

        Friend Sub DecreaseActivityAreaHeight(ByVal height As Integer)
            Dim area As Rectangle = Me.ActivityArea
            Dim used As Integer = Math.Min(height, area.Height)
            Me.m_activityArea = New Rectangle(area.X, area.Y + used, area.Width, area.Height - used)
        End Sub

        ''' <summary>
        ''' Lays the day out: its header (the day number or date) across the top, then, in the room below, the day's
        ''' holidays, appointments and notes (of the owner whose column the day is in), one under another. What does
        ''' not fit shows the more activity indicator.
        ''' </summary>
        Protected Overrides Sub PositionChildElements()
            Dim oldElements As UIElementsCollection = Me.childElementsCollection
            Me.childElementsCollection = Nothing
            Dim view As UltraWeekView = TryCast(Me.Control, UltraWeekView)
            If view Is Nothing OrElse view.CalendarInfo Is Nothing Then Return

            Dim rect As Rectangle = Me.RectInsideBorders
            Dim header As Integer = Math.Max(view.MeasureString("Wj", Me).Height + view.DayNumberHeightPadding, Me.GetImageHeight())
            Me.CreateDayNumberUIElement(oldElements, New Rectangle(rect.X, rect.Y, rect.Width, Math.Min(header, rect.Height)), Me.GetDisplayString())
            Me.m_activityArea = Rectangle.Empty
            Me.m_moreActivityIndicatorVisible = False

            If Not view.DisplayActivityInDay(Me.Date) Then Return
            Dim style As ActivityDisplayStyleEnum = view.ActivityDisplayStyle
            Dim info As UltraCalendarInfo = view.CalendarInfo
            Dim owner As Owner = Me.Owner
            Dim dayStart As DateTime = Me.Date.Date
            Dim dayEnd As DateTime = UltraCalendarInfo.ForceLatestTimeOfDay(dayStart)

            If (style And ActivityDisplayStyleEnum.Holidays) <> ActivityDisplayStyleEnum.None Then
                For Each holidayItem As Holiday In info.GetHolidaysInRange(dayStart, dayEnd)
                    Me.AddHolidayUIElement(oldElements, holidayItem)
                Next
            End If
            If (style And ActivityDisplayStyleEnum.Appointments) <> ActivityDisplayStyleEnum.None Then
                Dim appointments As AppointmentsSubsetCollection = If(owner Is Nothing, info.GetAppointmentsInRange(dayStart, dayEnd), info.GetAppointmentsInRange(dayStart, dayEnd, owner))
                For Each appointmentItem As Appointment In appointments
                    If Me.DoesActivityIncludeThisDay(appointmentItem) Then Me.AddAppointmentUIElement(oldElements, appointmentItem)
                Next
            End If
            If (style And ActivityDisplayStyleEnum.Notes) <> ActivityDisplayStyleEnum.None Then
                Dim notes As NotesSubsetCollection = If(owner Is Nothing, info.GetNotesInRange(dayStart, dayEnd), info.GetNotesInRange(dayStart, dayEnd, owner))
                For Each noteItem As Note In notes
                    Me.AddNoteUIElement(oldElements, noteItem)
                Next
            End If
            If Me.m_moreActivityIndicatorVisible AndAlso Not view.HideMoreActivityIndicator Then Me.AddMoreActivityUIElement()
        End Sub

    End Class

End Namespace

Namespace Infragistics.Win.UltraWinSchedule.MonthViewMulti

    Partial Public Class DayUIElement

        ''' <summary>The day shows whole, not cut off by its parent (a month at the control's edge).</summary>
        Friend ReadOnly Property IsFullyVisible() As Boolean
            Get
                If Me.Parent Is Nothing Then Return True
                Return Me.Parent.Rect.Contains(Me.Rect)
            End Get
        End Property

        ''' <summary>A left button press on the day makes it the calendar info's active day and, where days can be
        ''' selected, the selected day (selected first: a view that follows the active day reads the selection).</summary>
        Protected Overrides Function OnMouseDown(ByVal e As MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            If e.Button <> MouseButtons.Left Then Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
            If Me.monthViewControl.SelectTypeDay <> SelectType.None Then Me.monthViewControl.SelectItem(Me.Day, True, True)
            Me.monthViewControl.CalendarInfo.ActiveDay = Me.Day
            Return True
        End Function

    End Class

End Namespace

Namespace Infragistics.Win.UltraWinSchedule.MonthViewSingle

    Partial Public Class WeekUIElement

        ' The width of the more activity indicator's image (MoreActivityIndicator.vb draws it 20 pixels wide).
        Private Const MoreActivityIndicatorWidth As Integer = 20

        ''' <summary>
        ''' Cuts an activity's rect short where it ends in a day that shows the more activity indicator, so that it
        ''' stops before the indicator instead of running under it.
        ''' </summary>
        Private Sub AdjustActivityRect(ByRef rect As Rectangle, ByVal defaultPadding As Integer)
            For Each child As UIElement In Me.ChildElements
                Dim dayElement As DayUIElement = TryCast(child, DayUIElement)
                If dayElement Is Nothing OrElse Not dayElement.MoreActivityIndicatorVisible Then Continue For
                If rect.Right > dayElement.Rect.Left AndAlso rect.Right <= dayElement.Rect.Right Then
                    Dim limit As Integer = dayElement.Rect.Right - MoreActivityIndicatorWidth - defaultPadding
                    If rect.Right > limit Then rect.Width = Math.Max(0, limit - rect.Left)
                    Exit For
                End If
            Next
        End Sub

    End Class

End Namespace

Namespace Infragistics.Win.UltraWinSchedule.WeekView

    Partial Public Class DayUIElement

        ''' <summary>Keeps a note's (edit-mode, possibly enlarged) rect inside the control.</summary>
        Private Sub VerifyNoteUIElementRect(ByRef rect As Rectangle)
            ' An edit-mode note may be larger than its day; it is moved (not cut) to stay inside the control.
            Dim bounds As Rectangle = If(Me.ControlElement IsNot Nothing, Me.ControlElement.Rect, Me.RectInsideBorders)
            If rect.Right > bounds.Right Then rect.X = Math.Max(bounds.Left, bounds.Right - rect.Width)
            If rect.Bottom > bounds.Bottom Then rect.Y = Math.Max(bounds.Top, bounds.Bottom - rect.Height)
        End Sub

    End Class

End Namespace
