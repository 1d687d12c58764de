#Region "Imports"

Imports System
Imports System.ComponentModel
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports InfragisticsWin = Infragistics.Win

#End Region ' Imports

Namespace Infragistics.Win.UltraWinSchedule


    ''' <summary>
    ''' Value type pairing a unit with a non-negative count. Before units place the reminder ahead
    ''' of the appointment start, and the others place it after. A default instance has interval 0
    ''' and the zero value of SnoozeIntervalUnits.
    ''' </summary>
    Public Structure SnoozeTimeItem
#Region "MemberVars"
        Private _snoozeIntervalUnits As SnoozeIntervalUnits
        Private _interval As Integer
#End Region '	MemberVars
#Region "Private Properties"
        ''' <summary>
        ''' Rebuilt on every read from the current localized strings, so parsing follows the current
        ''' resource culture. The match is not anchored and may start anywhere in the text. The
        ''' interval group accepts digits with an optional fraction after the current culture's
        ''' decimal separator, and no sign.
        ''' </summary>
        Private Shared ReadOnly Property Pattern() As String
            Get
                Dim buff As StringBuilder = New StringBuilder()

                buff.Append("(?<interval>([0-9]([0-9])*)(")
                buff.Append(Regex.Escape(CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator))
                buff.Append("[0-9]+)?)(\s)*")

                buff.Append("(?<unittype>")
                ' Unit strings go in unescaped, so any regex metacharacter in a localized value
                ' becomes pattern syntax. At each position the alternatives are tried in this
                ' order.
                buff.Append(MinuteUnit)
                buff.Append("|")
                buff.Append(HourUnit)
                buff.Append("|")
                buff.Append(DayUnit)
                buff.Append("|")
                buff.Append(WeekUnit)
                buff.Append("|")
                buff.Append(MonthUnit)
                buff.Append(")")
                ' The unit only has to start a word; (\w)* swallows the rest, so plural or
                ' inflected forms still match the singular unit string.
                buff.Append("(\w)*(\s)*")

                ' the after will be empty by default since the match will end with the unit type.
                ' the before will have additional text after the unit type so will always need the before
                ' indicator
                buff.Append("(?<beforeafter>(")
                buff.Append(BeforeIndicator)
                buff.Append(")?)")

                Return buff.ToString()
            End Get
        End Property

        Private Shared ReadOnly Property MinuteUnit() As String
            Get
                Return SR.GetString("ReminderSnoozeTimeMinuteUnit")
            End Get
        End Property

        Private Shared ReadOnly Property HourUnit() As String
            Get
                Return SR.GetString("ReminderSnoozeTimeHourUnit")
            End Get
        End Property

        Private Shared ReadOnly Property DayUnit() As String
            Get
                Return SR.GetString("ReminderSnoozeTimeDayUnit")
            End Get
        End Property

        Private Shared ReadOnly Property WeekUnit() As String
            Get
                Return SR.GetString("ReminderSnoozeTimeWeekUnit")
            End Get
        End Property

        Private Shared ReadOnly Property MonthUnit() As String
            Get
                Return SR.GetString("ReminderSnoozeTimeMonthUnit")
            End Get
        End Property

        Private Shared ReadOnly Property BeforeIndicator() As String
            Get
                Return SR.GetString("ReminderSnoozeTimeBeforeAppointmentIndicator")
            End Get
        End Property

        Private Shared ReadOnly Property DayBeforeStart() As String
            Get
                Return SR.GetString("ReminderSnoozeTimeDayBeforeStart")
            End Get
        End Property

        Private Shared ReadOnly Property DayAfterStart() As String
            Get
                Return SR.GetString("ReminderSnoozeTimeDayAfterStart")
            End Get
        End Property

        Private Shared ReadOnly Property DaysBeforeStart() As String
            Get
                Return SR.GetString("ReminderSnoozeTimeDaysBeforeStart")
            End Get
        End Property

        Private Shared ReadOnly Property DaysAfterStart() As String
            Get
                Return SR.GetString("ReminderSnoozeTimeDaysAfterStart")
            End Get
        End Property

        Private Shared ReadOnly Property HourBeforeStart() As String
            Get
                Return SR.GetString("ReminderSnoozeTimeHourBeforeStart")
            End Get
        End Property

        Private Shared ReadOnly Property HourAfterStart() As String
            Get
                Return SR.GetString("ReminderSnoozeTimeHourAfterStart")
            End Get
        End Property

        Private Shared ReadOnly Property HoursBeforeStart() As String
            Get
                Return SR.GetString("ReminderSnoozeTimeHoursBeforeStart")
            End Get
        End Property

        Private Shared ReadOnly Property HoursAfterStart() As String
            Get
                Return SR.GetString("ReminderSnoozeTimeHoursAfterStart")
            End Get
        End Property

        Private Shared ReadOnly Property MinuteBeforeStart() As String
            Get
                Return SR.GetString("ReminderSnoozeTimeMinuteBeforeStart")
            End Get
        End Property

        Private Shared ReadOnly Property MinuteAfterStart() As String
            Get
                Return SR.GetString("ReminderSnoozeTimeMinuteAfterStart")
            End Get
        End Property

        Private Shared ReadOnly Property MinutesBeforeStart() As String
            Get
                Return SR.GetString("ReminderSnoozeTimeMinutesBeforeStart")
            End Get
        End Property

        Private Shared ReadOnly Property MinutesAfterStart() As String
            Get
                Return SR.GetString("ReminderSnoozeTimeMinutesAfterStart")
            End Get
        End Property

        Private Shared ReadOnly Property WeekBeforeStart() As String
            Get
                Return SR.GetString("ReminderSnoozeTimeWeekBeforeStart")
            End Get
        End Property

        Private Shared ReadOnly Property WeekAfterStart() As String
            Get
                Return SR.GetString("ReminderSnoozeTimeWeekAfterStart")
            End Get
        End Property

        Private Shared ReadOnly Property WeeksBeforeStart() As String
            Get
                Return SR.GetString("ReminderSnoozeTimeWeeksBeforeStart")
            End Get
        End Property

        Private Shared ReadOnly Property WeeksAfterStart() As String
            Get
                Return SR.GetString("ReminderSnoozeTimeWeeksAfterStart")
            End Get
        End Property

        Private Shared ReadOnly Property MonthBeforeStart() As String
            Get
                Return SR.GetString("ReminderSnoozeTimeMonthBeforeStart")
            End Get
        End Property

        Private Shared ReadOnly Property MonthAfterStart() As String
            Get
                Return SR.GetString("ReminderSnoozeTimeMonthAfterStart")
            End Get
        End Property

        Private Shared ReadOnly Property MonthsBeforeStart() As String
            Get
                Return SR.GetString("ReminderSnoozeTimeMonthsBeforeStart")
            End Get
        End Property

        Private Shared ReadOnly Property MonthsAfterStart() As String
            Get
                Return SR.GetString("ReminderSnoozeTimeMonthsAfterStart")
            End Get
        End Property

#End Region ' Private Properties

#Region "Construction"

        ''' <summary>
        ''' A negative interval is stored as 0 here, whereas the Interval setter ignores a negative
        ''' value and keeps the previous one.
        ''' </summary>
        Public Sub New(ByVal snoozeIntervalUnits As SnoozeIntervalUnits, ByVal interval As Integer)
            If (interval >= 0) Then
                Me._interval = interval
            Else
                Me._interval = 0
            End If
            Me._snoozeIntervalUnits = snoozeIntervalUnits
        End Sub

        Public Sub New(ByVal displayIntervalUnits As DisplayIntervalUnits, ByVal interval As Integer)
            If (interval >= 0) Then
                Me._interval = interval
            Else
                Me._interval = 0
            End If

            ' Always yields a Before unit; Minutes and any value not listed map to MinutesBefore.
            Select Case displayIntervalUnits
                Case DisplayIntervalUnits.Days
                    Me._snoozeIntervalUnits = InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.DaysBefore
                Case DisplayIntervalUnits.Hours
                    Me._snoozeIntervalUnits = InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.HoursBefore
                Case DisplayIntervalUnits.Months
                    Me._snoozeIntervalUnits = InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.MonthsBefore
                Case Else
                    Me._snoozeIntervalUnits = InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.MinutesBefore
            End Select
        End Sub
#End Region 'Construction

#Region "Public Properties"

        ''' <summary>
        ''' Defines the unit and before / after relationship for the snooze item.
        ''' For example SnoozeIntervalUnits.HoursBefore.
        ''' </summary>
        Public Property SnoozeIntervalUnits() As SnoozeIntervalUnits
            Get
                Return Me._snoozeIntervalUnits
            End Get
            Set(ByVal value As SnoozeIntervalUnits)
                Me._snoozeIntervalUnits = value
            End Set
        End Property

        ''' <summary>
        ''' Defines how many units of time specified in the SnoozeIntervalUnits are represented (before or after the relevent appointment datetime).
        ''' </summary>
        Public Property Interval() As Integer
            Get
                Return Me._interval
            End Get
            Set(ByVal value As Integer)
                ' Negative values are dropped silently and the current interval stays.
                If (value >= 0) Then
                    Me._interval = value
                End If
            End Set
        End Property

#End Region ' Properties

#Region "Public Methods"

#Region "Explicit conversion from String to SnoozeTimeItem"
        'Assume that the string was created by calling 'ToString' method, because of possible variations
        ''' <summary>
        ''' Returns a SnoozeTimeItem structure for valid string representation of a SnoozeTimeItem; otherwise an exception is thrown.
        ''' </summary>
        ''' <param name="snooze">A String containing a SnoozeTimeItem to convert.</param>
        ''' <returns>A SnoozeTimeItem instance</returns>
        Public Shared Narrowing Operator CType(ByVal snooze As String) As SnoozeTimeItem
            ' IgnoreCase affects the match, and the unit comparisons below also ignore case, so a
            ' captured unit that differs in case from the resource string still reaches its branch.
            Dim re As New Regex(Pattern, RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            Dim match As Match = Nothing

            ' Regex.Match throws ArgumentNullException for Nothing; this reports it as
            ' InvalidCastException with the input as the message argument.
            Try
                match = re.Match(snooze)
            Catch ex As Exception
                Throw New InvalidCastException(SR.GetString("LER_Exception_366", snooze), ex)
            End Try

            If match.Success Then
                ' Stays Minutes when the captured unit equals none of the five strings.
                Dim units As SnoozeIntervalUnits = InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.Minutes
                ' The conversion throws OverflowException for a value beyond Int32.MaxValue;
                ' that exception is not turned into InvalidCastException. A fraction is truncated.
                Dim interval As Double = Double.Parse(match.Groups("interval").Value, CultureInfo.CurrentCulture)
                Dim intervalValue As Integer = CInt(Math.Truncate(interval))
                ' Any text captured by beforeafter marks the item as Before; without the indicator
                ' the After variant is chosen.
                Dim beforeAppointment As Boolean = match.Groups("beforeafter").Length > 0
                Dim [unit] As String = match.Groups("unittype").Value

                ' Handle case where 12 hours is represented as ".5 day".
                If String.Equals([unit], DayUnit, StringComparison.CurrentCultureIgnoreCase) AndAlso interval = 0.5 Then
                    [unit] = HourUnit
                    intervalValue = 12
                End If

                If String.Equals([unit], MinuteUnit, StringComparison.CurrentCultureIgnoreCase) Then
                    If (beforeAppointment) Then
                        units = InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.MinutesBefore
                    Else
                        units = InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.Minutes
                    End If
                ElseIf String.Equals([unit], HourUnit, StringComparison.CurrentCultureIgnoreCase) Then
                    If (beforeAppointment) Then
                        units = InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.HoursBefore
                    Else
                        units = InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.Hours
                    End If
                ElseIf String.Equals([unit], DayUnit, StringComparison.CurrentCultureIgnoreCase) Then
                    If (beforeAppointment) Then
                        units = InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.DaysBefore
                    Else
                        units = InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.Days
                    End If
                ElseIf String.Equals([unit], WeekUnit, StringComparison.CurrentCultureIgnoreCase) Then
                    If (beforeAppointment) Then
                        units = InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.DaysBefore
                    Else
                        units = InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.Days
                    End If
                    ' Weeks have no unit of their own and are stored as days, so "3 weeks" becomes
                    ' Days with interval 21. The multiplication throws OverflowException above
                    ' 306,783,378 weeks.
                    intervalValue *= 7
                ElseIf String.Equals([unit], MonthUnit, StringComparison.CurrentCultureIgnoreCase) Then
                    If (beforeAppointment) Then
                        units = InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.MonthsBefore
                    Else
                        units = InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.Months
                    End If
                End If
                Return New SnoozeTimeItem(units, intervalValue)
            End If

            Throw New InvalidCastException(SR.GetString("LER_Exception_366", snooze))
        End Operator

        ''' <summary>
        ''' Returns the display interval units and interval to use for the snooze values.
        ''' </summary>
        ''' <param name="displayUnits">When the call returns will contain the interval units to use for display.</param>
        ''' <param name="interval">When the call returns will containe hte interval to use for display.</param>
        Public Sub GetDisplayIntervals(ByRef displayUnits As DisplayIntervalUnits, ByRef interval As Integer)
            ' The before/after distinction is dropped and only the magnitude unit is reported.
            ' Weeks never appear because they are stored as days.
            interval = Me._interval

            Select Case Me._snoozeIntervalUnits
                Case InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.Months, InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.MonthsBefore
                    displayUnits = DisplayIntervalUnits.Months
                Case InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.Days, InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.DaysBefore
                    displayUnits = DisplayIntervalUnits.Days
                Case InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.Hours, InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.HoursBefore
                    displayUnits = DisplayIntervalUnits.Hours
                Case Else
                    displayUnits = DisplayIntervalUnits.Minutes
            End Select
        End Sub

        ''' <summary>
        ''' Returns the date time at which a reminder should be displayed given the associated appointment's start date time.
        ''' </summary>
        ''' <param name="date">The associated appointments start date.</param>
        ''' <returns></returns>
        Public Function GetReminderTimeFromDate(ByVal [date] As Date) As Date
            Dim dt As Date

            Dim isBefore As Boolean = False
            ' Before units subtract the interval from the start and the others add it. Any unit
            ' not listed below is treated as minutes.
            Select Case Me._snoozeIntervalUnits
                Case InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.MinutesBefore, InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.HoursBefore, InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.DaysBefore, InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.MonthsBefore
                    isBefore = True
            End Select

            Select Case Me._snoozeIntervalUnits
                Case InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.Months, InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.MonthsBefore
                    ' AddMonths clamps to the end of a shorter month, so March 31 with 1
                    ' MonthsBefore gives the last day of February. Every Add call throws
                    ' ArgumentOutOfRangeException if the result leaves the Date range.
                    dt = [date].AddMonths(Me._interval * (If(isBefore, -1, 1)))
                Case InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.Days, InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.DaysBefore
                    dt = [date].AddDays(Me._interval * (If(isBefore, -1, 1)))
                Case InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.Hours, InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.HoursBefore
                    dt = [date].AddHours(Me._interval * (If(isBefore, -1, 1)))
                Case Else
                    dt = [date].AddMinutes(Me._interval * (If(isBefore, -1, 1)))
            End Select

            Return dt
        End Function

        ''' <summary>
        ''' Returns the time representation as a human like string representation.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>The method will yield " 5 minutes after appointment start" or " 5 minutes before appointment start".</remarks>
        Public Overrides Function ToString() As String
            ' The default "r" contains no G, so the stored unit is kept; see ToString(format).
            Return ToString("r")
        End Function

        ''' <summary>
        ''' Returns a formatted string indicating the time value.
        ''' </summary>
        ''' <param name="format">May contain either 'r' (for rounding) or 'g' for granular</param>
        ''' <returns>If 'g' is specified then passed in time interval is represented as a string
        ''' otherwise the largest unit interval that is evenly divisible into the time interval is 
        ''' chosen. For example if 'g' is passed in then 120 minutes will be returned as "120 minutes after appt.".
        ''' If 'r' is passed in then "120 minutes"
        ''' will be represented as "2 hours after appt."</returns>
        ''' <remarks>The method will yield " 5 minutes after appointment start" or " 5 minutes before appointment start".</remarks>
        Public Overloads Function ToString(ByVal format As String) As String
            Dim round As Boolean = True
            Dim isBefore As Boolean
            Dim myUnit As SnoozeIntervalUnits = Me._snoozeIntervalUnits
            Dim myInterval As Integer = Me._interval

            Dim s As String = String.Empty

            Select Case myUnit
                Case InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.MinutesBefore, InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.HoursBefore, InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.DaysBefore, InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.MonthsBefore
                    isBefore = True
                Case Else
                    isBefore = False
            End Select

            ' Unit rollup below runs only when the format contains G, in any case; every other
            ' format, including the default "r", prints the stored unit and count. A format of
            ' Nothing throws NullReferenceException here.
            If format.ToUpper(CultureInfo.CurrentCulture).IndexOf("G") <> -1 Then
                round = False
            End If

            ' round the format 
            If Not round Then
                ' Each step rolls up only when the count divides evenly: 1500 minutes
                ' become 25 hours and stay there; 90 minutes stay 90 minutes.
                If myUnit = InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.Minutes OrElse myUnit = InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.MinutesBefore Then
                    If myInterval >= 60 AndAlso myInterval Mod 60 = 0 Then
                        myUnit = If(isBefore, InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.HoursBefore, InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.Hours)
                        myInterval = myInterval \ 60
                    End If
                End If

                If myUnit = InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.Hours OrElse myUnit = InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.HoursBefore Then
                    ' Strictly greater, so 24 hours stays "24 hours" while 48 hours become 2 days.
                    If myInterval > 24 AndAlso myInterval Mod 24 = 0 Then
                        myUnit = If(isBefore, InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.DaysBefore, InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.Days)
                        myInterval = myInterval \ 24
                    End If
                End If

                If myUnit = InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.Days OrElse myUnit = InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.DaysBefore Then
                    ' Months count as 30 days, so 45 days become 1 month.
                    If myInterval >= 30 Then
                        myUnit = If(isBefore, InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.MonthsBefore, InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.Months)
                        myInterval = myInterval \ 30
                    ElseIf myInterval >= 7 Then
                        ' VB / is floating division and Math.Round rounds half to even. So 7 to 10
                        ' days round to 1 and print the singular week text with 1. From 11 days
                        ' the count is the rounded value, so 20 days give 3.
                        If (Math.Round(CDbl(myInterval / 7))) < 1.5 Then
                            s = String.Format(If(isBefore, WeekBeforeStart, WeekAfterStart), 1)
                        Else
                            s = String.Format(If(isBefore, WeeksBeforeStart, WeeksAfterStart), CInt(Math.Round(CDbl(myInterval / 7))))
                        End If
                        ' The week text returns here and skips the Select below.
                        Return s
                    End If
                End If
            End If

            ' Units outside the eight listed here leave the result empty.
            Select Case myUnit
                Case InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.Days, InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.DaysBefore
                    ' The singular text is chosen only for exactly 1, and 0 uses the plural. The
                    ' count is still passed to the singular format.
                    If myInterval <> 1 Then
                        s = String.Format(If(isBefore, DaysBeforeStart, DaysAfterStart), myInterval)
                    Else
                        s = String.Format(If(isBefore, DayBeforeStart, DayAfterStart), myInterval)
                    End If
                Case InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.Minutes, InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.MinutesBefore
                    If myInterval <> 1 Then
                        s = String.Format(If(isBefore, MinutesBeforeStart, MinutesAfterStart), myInterval)
                    Else
                        s = String.Format(If(isBefore, MinuteBeforeStart, MinuteAfterStart), myInterval)
                    End If
                Case InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.Months, InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.MonthsBefore
                    If myInterval <> 1 Then
                        s = String.Format(If(isBefore, MonthsBeforeStart, MonthsAfterStart), myInterval)
                    Else
                        s = String.Format(If(isBefore, MonthBeforeStart, MonthAfterStart), myInterval)
                    End If

                Case InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.Hours, InfragisticsWin.UltraWinSchedule.SnoozeIntervalUnits.HoursBefore
                    ' Tests the stored interval, not the rolled-up one. Only an item stored as 12
                    ' hours prints as half a day, while 720 minutes rolled up to 12 hours print as
                    ' 12 hours. The 0.5 is formatted with the current culture.
                    If Me._interval = 12 Then
                        s = String.Format(If(isBefore, DaysBeforeStart, DaysAfterStart), 0.5)
                    ElseIf myInterval <> 1 Then
                        s = String.Format(If(isBefore, HoursBeforeStart, HoursAfterStart), myInterval)
                    Else
                        s = String.Format(If(isBefore, HourBeforeStart, HourAfterStart), myInterval)
                    End If
            End Select

            Return s
        End Function

#End Region ' Explicit conversion from String to SnoozeTimeItem

#End Region ' Public Methods 
    End Structure 'SnoozeTimeItem

End Namespace 'Infragistics.Win.UltraWinSchedule
