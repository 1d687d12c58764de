' Members of UltraWinSchedule's classes that their files in Infragistics call but do not declare: the day's constructor for a
' day of a month, and the ShouldSerialize functions of properties whose value is serialized only when it is not the
' default. Written from the callers in Infragistics.
Namespace Infragistics.Win.UltraWinSchedule

    Partial Public Class Day

        ''' <summary>The day dayNumber (1-based) of month, in the calendar info's days.</summary>
        Friend Sub New(ByVal owningCalendarInfo As UltraCalendarInfo, ByVal owningMonth As Month, ByVal dayNumber As Integer)
            Me.Reset()
            Me.owningCalendarInfo = owningCalendarInfo
            Me.owningMonth = owningMonth
            Me.dayDate = New DateTime(owningMonth.Year.YearNumber, owningMonth.MonthNumber, dayNumber)
        End Sub

    End Class

    Partial Public Class Note

        ''' <summary>Whether Locked differs from its default (False).</summary>
        Protected Function ShouldSerializeLocked() As Boolean
            Return Me.lockedValue <> Note.lockedDefault
        End Function

    End Class

    Partial Public Class Reminder

        ''' <summary>Whether Enabled differs from its default (False).</summary>
        Protected Function ShouldSerializeEnabled() As Boolean
            Return Me._enabled <> Reminder.enabledDefault
        End Function

        ''' <summary>Whether the reminder is snoozed (not the default).</summary>
        Protected Function ShouldSerializeSnoozed() As Boolean
            Return Me._snoozed <> Reminder.snoozedDefault
        End Function

    End Class

    Partial Public Class UltraCalendarInfo

        ''' <summary>
        ''' The defaults UltraCalendarInfo.Members.vb declares Shared but does not set. The range of dates the calendar offers
        ''' (MinDate, MaxDate) runs from 1 January 1753 to 31 December 9998, leaving room on both sides for the date
        ''' arithmetic of the views (logical days, whole weeks and months around a date).
        ''' </summary>
        Shared Sub New()
            UltraCalendarInfo.minDateDefault = New DateTime(1753, 1, 1)
            UltraCalendarInfo.maxDateDefault = New DateTime(9998, 12, 31)
            ' A logical day is a whole calendar day unless set otherwise; the working day is 8:00 to 17:00.
            UltraCalendarInfo.defaultLogicalDayDuration = TimeSpan.FromDays(1)
            UltraCalendarInfo.workDayStartTimeDefault = New DateTime(1, 1, 1, 8, 0, 0)
            UltraCalendarInfo.workDayEndTimeDefault = New DateTime(1, 1, 1, 17, 0, 0)
        End Sub

        ''' <summary>Whether AllowRecurringAppointments differs from its default (False).</summary>
        Protected Function ShouldSerializeAllowRecurringAppointments() As Boolean
            Return Me._allowRecurringAppointments
        End Function

    End Class

End Namespace

Namespace Infragistics.Win.UltraWinSchedule

    Partial Public Class OwnersCollection

        ''' <summary>Reports a change of the collection (the data binding reports the owners it re-read).</summary>
        Friend Overloads Sub NotifyPropChange(ByVal propId As PropertyIds)
            MyBase.NotifyPropChange(propId)
        End Sub

    End Class

End Namespace

Namespace Infragistics.Win.UltraWinSchedule.DayView

    Partial Public Class AppointmentUIElement

        ''' <summary>Measures text word-wrapped to the width of rect in the control's font, and notes whether it fits in rect.</summary>
        Private Sub MeasureAppointmentText(ByVal text As String, ByVal rect As Rectangle)
            Me.wasTextMeasured = True
            Me.appointmentTextRect = rect
            If String.IsNullOrEmpty(text) Then
                Me.textFits = True
                Return
            End If
            If rect.Width <= 0 OrElse rect.Height <= 0 Then
                Me.textFits = False
                Return
            End If
            Dim font As Font = If(Me.Control IsNot Nothing, Me.Control.Font, System.Windows.Forms.Control.DefaultFont)
            Dim measured As Size = TextRenderer.MeasureText(text, font, New Size(rect.Width, Integer.MaxValue), TextFormatFlags.WordBreak Or TextFormatFlags.NoPrefix)
            Me.textFits = measured.Height <= rect.Height AndAlso measured.Width <= rect.Width
        End Sub

    End Class

End Namespace
