' Part of UltraWinSchedule's AppointmentRecurrence (AppointmentRecurrence.vb) that the file calls but does not
' declare: taking the values a recurrence leaves unset from its root appointment, and the check of an occurrence's
' duration against the pattern. Written from the callers in AppointmentRecurrence.vb and the stand-in Appointment.
Namespace Infragistics.Win.UltraWinSchedule

    Partial Public Class AppointmentRecurrence

        ''' <summary>
        ''' Takes values from the root appointment: only propId's, or (includeOtherProperties) all those the root gives
        ''' (the range start date, the occurrences' start time and duration, and the pattern's days of the week, day
        ''' of the month and month of the year). A value already set is kept unless overwriteSetValues.
        ''' </summary>
        Private Sub InitializePropertyValuesFromRootAppointment(ByVal propId As PropertyIds, ByVal includeOtherProperties As Boolean, ByVal overwriteSetValues As Boolean)
            Dim root As Appointment = Me._rootAppointment
            If root Is Nothing Then Return
            Dim start As DateTime = root.StartDateTime

            If includeOtherProperties OrElse propId = PropertyIds.RangeStartDate Then
                If overwriteSetValues OrElse Me._rangeStartDate = defaultRangeStartDate Then
                    Me.SetFromRoot(Me._rangeStartDate, start.Date, PropertyIds.RangeStartDate)
                End If
            End If

            If includeOtherProperties OrElse propId = PropertyIds.OccurrenceStartTime Then
                If overwriteSetValues OrElse Me._occurrenceStartTime = defaultOccurrenceStartTime Then
                    Me.SetFromRoot(Me._occurrenceStartTime, start, PropertyIds.OccurrenceStartTime)
                End If
            End If

            If includeOtherProperties OrElse propId = PropertyIds.OccurrenceDuration Then
                If overwriteSetValues OrElse Me._occurrenceDuration = defaultOccurrenceDuration Then
                    Dim duration As TimeSpan = root.EndDateTime.Subtract(start)
                    If duration <> Me._occurrenceDuration Then
                        Me._occurrenceDuration = duration
                        Me.NotifyPropChange(PropertyIds.OccurrenceDuration)
                    End If
                End If
            End If

            If includeOtherProperties OrElse propId = PropertyIds.PatternDaysOfWeek Then
                If overwriteSetValues OrElse Me._patternDaysOfWeek = defaultPatternDaysOfWeek Then
                    Dim days As RecurrencePatternDaysOfWeek
                    If Me._patternFrequency = RecurrencePatternFrequency.Daily Then
                        days = RecurrencePatternDaysOfWeek.All
                    Else
                        days = AppointmentRecurrence.GetRecurrencePatternDaysOfWeekFromDayOfWeek(start.DayOfWeek)
                    End If
                    If days <> Me._patternDaysOfWeek Then
                        Me._patternDaysOfWeek = days
                        Me.NotifyPropChange(PropertyIds.PatternDaysOfWeek)
                    End If
                End If
            End If

            If includeOtherProperties OrElse propId = PropertyIds.PatternDayOfMonth Then
                If overwriteSetValues OrElse Me._patternDayOfMonth = defaultPatternDayOfMonth Then
                    If start.Day <> Me._patternDayOfMonth Then
                        Me._patternDayOfMonth = start.Day
                        Me.NotifyPropChange(PropertyIds.PatternDayOfMonth)
                    End If
                End If
            End If

            If includeOtherProperties OrElse propId = PropertyIds.PatternMonthOfYear Then
                If overwriteSetValues OrElse Me._patternMonthOfYear = defaultPatternMonthOfYear Then
                    If start.Month <> Me._patternMonthOfYear Then
                        Me._patternMonthOfYear = start.Month
                        Me.NotifyPropChange(PropertyIds.PatternMonthOfYear)
                    End If
                End If
            End If
        End Sub

        Private Sub SetFromRoot(ByRef field As DateTime, ByVal value As DateTime, ByVal propId As PropertyIds)
            If field = value Then Return
            field = value
            Me.NotifyPropChange(propId)
        End Sub

        ''' <summary>The root appointment's times changed (by a move or resize): the series starts and lasts as it does now.</summary>
        Friend Sub OnRootAppointmentDatesChanged()
            If Me.isClone OrElse Me.isInVerifyPropertySetting Then Return
            Me.InitializePropertyValuesFromRootAppointment(PropertyIds.RangeStartDate, False, True)
            Me.InitializePropertyValuesFromRootAppointment(PropertyIds.OccurrenceStartTime, False, True)
            Me.InitializePropertyValuesFromRootAppointment(PropertyIds.OccurrenceDuration, False, True)
        End Sub

        ''' <summary>
        ''' Whether an occurrence may last duration under the pattern: not negative, and not longer than the shortest
        ''' time between two occurrences (so that they cannot overlap). maxDuration is that longest allowed duration.
        ''' </summary>
        Private Function IsOccurrenceDurationValid(ByVal duration As TimeSpan, ByRef maxDuration As TimeSpan) As Boolean
            Dim interval As Integer = Math.Max(1, Me._patternInterval)
            Select Case Me._patternFrequency
                Case RecurrencePatternFrequency.Daily
                    If Me._patternDaysOfWeek = RecurrencePatternDaysOfWeek.AllWeekdays AndAlso interval = 1 Then
                        maxDuration = TimeSpan.FromDays(1)
                    Else
                        maxDuration = TimeSpan.FromDays(interval)
                    End If
                Case RecurrencePatternFrequency.Weekly
                    If Me._patternDaysOfWeek = RecurrencePatternDaysOfWeek.None Then
                        maxDuration = TimeSpan.FromDays(7 * interval)
                    Else
                        maxDuration = AppointmentRecurrence.GetShortestDurationFromDaysOfWeek(Me._patternDaysOfWeek)
                        If interval > 1 AndAlso maxDuration = TimeSpan.FromDays(7) Then maxDuration = TimeSpan.FromDays(7 * interval)
                    End If
                Case RecurrencePatternFrequency.Monthly
                    maxDuration = TimeSpan.FromDays(28 * interval)
                Case Else
                    maxDuration = TimeSpan.FromDays(365 * interval)
            End Select
            Return duration >= TimeSpan.Zero AndAlso duration <= maxDuration
        End Function

    End Class

End Namespace
