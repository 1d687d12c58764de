#Region "Imports"

Imports Infragistics.Win.UltraWinSchedule.Serialization
Imports Infragistics.Shared.Serialization
Imports System.ComponentModel
Imports System.Text
Imports System.Globalization
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO

#End Region ' Imports

#Region "AppointmentRecurrence Class"

Namespace Infragistics.Win.UltraWinSchedule

    ''' <summary>
    ''' Represents an appointment pattern.
    ''' </summary>
    <Serializable()> _
    Partial Public Class AppointmentRecurrence
        Inherits Infragistics.Shared.SubObjectBase
        Implements System.Runtime.Serialization.ISerializable
        Implements System.Runtime.Serialization.IDeserializationCallback

        Public Sub New()

            'do nothing - intellisense comment
        End Sub

#Region "Private Const and Readonly Vars"

        Friend Shared ReadOnly defaultId As Guid = Guid.Empty
        Friend Shared ReadOnly defaultOccurrenceDuration As TimeSpan = TimeSpan.Zero
        Friend Shared ReadOnly defaultOccurrenceStartTime As DateTime = DateTime.MinValue
        Friend Shared ReadOnly defaultPatternDayOfMonth As Integer = 0
        Friend Shared ReadOnly defaultPatternDaysOfWeek As RecurrencePatternDaysOfWeek = RecurrencePatternDaysOfWeek.None
        Friend Shared ReadOnly defaultPatternFrequency As RecurrencePatternFrequency = RecurrencePatternFrequency.Weekly
        Friend Shared ReadOnly defaultPatternInterval As Integer = 1
        Friend Shared ReadOnly defaultPatternMonthOfYear As Integer = 0
        Friend Shared ReadOnly defaultPatternOccurrenceOfDayInMonth As RecurrencePatternOccurrenceOfDayInMonth = RecurrencePatternOccurrenceOfDayInMonth.None
        Friend Shared ReadOnly defaultRangeEndDate As DateTime = DateTime.MinValue
        Friend Shared ReadOnly defaultRangeStartDate As DateTime = DateTime.MinValue
        Friend Shared ReadOnly defaultRangeLimit As RecurrenceRangeLimit = RecurrenceRangeLimit.NoLimit
        Friend Shared ReadOnly defaultRangeMaxOccurrences As Integer = 10
        Friend Shared ReadOnly defaultPatternType As RecurrencePatternType = RecurrencePatternType.Explicit
        Friend Shared ReadOnly maxPatternDayOfMonth As Integer = 31
        Friend Shared ReadOnly maxPatternMonthOfYear As Integer = 12
        Friend Shared ReadOnly maxMaxOccurrences As Integer = 999

#End Region ' Private Const and Readonly Vars

#Region "Private Vars"

        Private _id As Guid = defaultId
        Private _occurrenceDuration As TimeSpan = defaultOccurrenceDuration
        Private _occurrenceStartTime As DateTime = defaultOccurrenceStartTime
        Private _patternDayOfMonth As Integer = defaultPatternDayOfMonth
        Private _patternDaysOfWeek As RecurrencePatternDaysOfWeek = defaultPatternDaysOfWeek
        Private _patternFrequency As RecurrencePatternFrequency = defaultPatternFrequency
        Private _patternInterval As Integer = defaultPatternInterval
        Private _patternMonthOfYear As Integer = defaultPatternMonthOfYear
        Private _patternOccurrenceOfDayInMonth As RecurrencePatternOccurrenceOfDayInMonth = defaultPatternOccurrenceOfDayInMonth
        Private _rangeEndDate As DateTime = defaultRangeEndDate
        Private _rangeStartDate As DateTime = defaultRangeStartDate
        Private _rangeLimit As RecurrenceRangeLimit = defaultRangeLimit
        Private _rangeMaxOccurrences As Integer = defaultRangeMaxOccurrences
        Private _rootAppointment As Appointment = Nothing
        Private _patternType As RecurrencePatternType = defaultPatternType
        Private _variances As VariancesCollection = Nothing
        Private _variancesVersion As Integer = 0
        Private isClone As Boolean = False
        Private deserializeDatesAsUniversalTime As Boolean = False
        Private isInVerifyPropertySetting As Boolean = False

#End Region ' Private Vars

#Region "Public Properties"

#Region "Id"

        ''' <summary>
        ''' Gets or sets the ID of this <see cref="AppointmentRecurrence"/>
        ''' </summary>
        ''' <value>
        ''' The GUID that will be used to uniquely identify this <see cref="AppointmentRecurrence"/>.
        ''' </value>
        <LocalizedCategory("LC_Behavior"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        LocalizedDescription("LD_P_AppointmentRecurrence_Id")> _
        Public Property Id() As Guid
            Get
                If Me._id = Guid.Empty Then
                    Me._id = Guid.NewGuid()
                End If
                Return Me._id
            End Get
            Set(ByVal value As Guid)
                Me._id = value
            End Set
        End Property

#End Region ' Id

#Region "OccurrenceDuration"

        ''' <summary>
        ''' Gets or sets the length of time that each occurrence in the associated range will last.
        ''' </summary>
        ''' <value>
        ''' A <see cref="TimeSpan" /> that determines how long each occurrence in the associated
        ''' range will last.
        ''' </value>
        ''' <exception cref="ArgumentOutOfRangeException">
        '''   <para>
        '''      The value is greater than the length of time between the
        '''      <see cref="AppointmentRecurrence.OccurrenceStartTime" /> property and
        '''      the duration of one day (i.e. the end time must be on the
        '''      same day as the start time). A valid range is greater than
        '''      Zero and less than or equal to the time between AppointmentRecurrence.OccurrenceStartTime
        '''      and 11:59 pm. For example, if you set the AppointmentRecurrence.OccurrenceStartTime
        '''      to 5 am the maximum duration would be 18 hours 59 minutes.
        '''   </para>
        ''' </exception>
        ''' <remarks>
        ''' <p class="note">
        ''' <b>Note:</b>&#160;Any change to this value will automatically change the duration of 
        ''' the appointment that is owning the recurrence.
        ''' </p>  
        ''' This <b>timespan</b> value 
        ''' represents a maximum value of less than one day. If you want different days to occur at 
        ''' different times, you must create different <see cref="Appointment" />s and access the 
        ''' pattern via the <see cref="Appointment.EditPattern" /> method of each of the 
        ''' <see cref="Appointment" /> objects, setting different values via <b>OccurrenceStartTime</b>.
        ''' </remarks>
        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_P_AppointmentRecurrence_OccurrenceDuration"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property OccurrenceDuration() As TimeSpan
            Get
                Return Me._occurrenceDuration
            End Get
            Set(ByVal value As TimeSpan)
                If value <> Me._occurrenceDuration Then
                    Me.VerifyPropertySetting(PropertyIds.OccurrenceDuration, value)

                    ' Set value.
                    Me._occurrenceDuration = value

                    ' If root appointment is set, set duration.
                    If Not Me.isClone AndAlso Not Me._rootAppointment Is Nothing Then
                        Dim apptEnd As DateTime = Me.RootAppointment.StartDateTime.Add(Me._occurrenceDuration)
                        Me.RootAppointment.SetDateProperties(Me.RootAppointment.StartDateTime, apptEnd, False)
                    End If

                    ' Notify prop change.
                    Me.NotifyPropChange(PropertyIds.OccurrenceDuration)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeOccurrenceDuration() As Boolean
            Return Me._occurrenceDuration <> defaultOccurrenceDuration
        End Function

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetOccurrenceDuration()
            Me.OccurrenceDuration = defaultOccurrenceDuration
        End Sub

#End Region ' OccurrenceDuration

#Region "OccurrenceStartTime"

        ''' <summary>
        ''' Gets or sets the start time for each occurrence in the associated range.
        ''' </summary>
        ''' <value>
        ''' A <see cref="DateTime" /> that determines what time of day each occurrence 
        ''' starts.
        ''' </value>
        ''' <remarks>
        ''' This value represents the start time only of each occurrence. To find the 
        ''' start and end time of each occurrence in a given range, use the 
        ''' <see cref="UltraCalendarInfo.GetAppointmentsInRange(DateTime, DateTime)" /> 
        ''' method of the <see cref="UltraCalendarInfo" /> object.
        ''' </remarks>
        ''' <seealso cref="AppointmentRecurrence.OccurrenceDuration" />
        ''' <seealso cref="UltraCalendarInfo.GetAppointmentsInRange(DateTime, DateTime)" />
        <LocalizedDescription("LD_P_AppointmentRecurrence_OccurrenceStartTime"), _
        LocalizedCategory("LC_Behavior"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property OccurrenceStartTime() As DateTime
            Get
                Return Me._occurrenceStartTime
            End Get
            Set(ByVal value As DateTime)
                If value <> Me._occurrenceStartTime Then
                    Me.VerifyPropertySetting(PropertyIds.OccurrenceStartTime, value)

                    Me._occurrenceStartTime = value

                    Me.NotifyPropChange(PropertyIds.OccurrenceStartTime)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeOccurrenceStartTime() As Boolean
            Return Me._occurrenceStartTime <> defaultOccurrenceStartTime
        End Function

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetOccurrenceStartTime()
            Me.OccurrenceStartTime = defaultOccurrenceStartTime
        End Sub

#End Region ' OccurrenceStartTime

#Region "PatternDayOfMonth"

        ''' <summary>
        ''' Gets or sets the day of the month on which this pattern will occur.
        ''' </summary>
        ''' <value>
        ''' This value corresponds with the day of the month (e.g. 10th of March). 
        ''' For the Explicit <see cref="PatternType" />, this will be the absolute
        ''' the day of the month that the pattern will occur. For example, if you
        ''' set the PatternType property to RecurrencePatternType.Explicit,
        ''' PatternFrequency to RecurrencePatternFrequency.Monthly, and this property 
        ''' to The 29th of any month, then the appointment will occur on the 29th of 
        ''' every month. 
        ''' </value>
        ''' <exception cref="ArgumentOutOfRangeException">
        '''   <para>
        '''      The value is less than 1 or greater than 31.
        '''   </para>
        ''' </exception>                        
        <LocalizedDescription("LD_P_AppointmentRecurrence_PatternDayOfMonth"), _
        LocalizedCategory("LC_Behavior"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property PatternDayOfMonth() As Integer
            Get
                Return Me._patternDayOfMonth
            End Get
            Set(ByVal value As Integer)
                If value <> Me._patternDayOfMonth Then
                    Me.VerifyPropertySetting(PropertyIds.PatternDayOfMonth, value)

                    Me._patternDayOfMonth = value

                    Me.NotifyPropChange(PropertyIds.PatternDayOfMonth)
                End If
            End Set
        End Property

        Protected Function ShouldSerializePatternDayOfMonth() As Boolean
            Return Me._patternDayOfMonth <> defaultPatternDayOfMonth
        End Function

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetPatternDayOfMonth()
            Me.PatternDayOfMonth = defaultPatternDayOfMonth
        End Sub

#End Region ' PatternDayOfMonth

#Region "PatternDaysOfWeek"

        ''' <summary>
        ''' Gets or sets day of the week that a Weekly pattern will occur, or the day of
        ''' the week that a Calculated Monthly pattern or Calculated Yearly pattern occurs.
        ''' </summary>
        ''' <value>
        ''' This value determines the day of the week on which a weekly, 
        ''' monthly(if calculated) or yearly(if calculated) pattern will occur.
        ''' </value>
        ''' <seealso cref="RecurrencePatternFrequency"></seealso>
        ''' <seealso cref="PatternType"></seealso>
        ''' <exception cref="ArgumentOutOfRangeException">
        '''   <para>
        '''      This property is invalid.
        '''   </para>
        ''' </exception>                        
        <LocalizedCategory("LC_Behavior"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        LocalizedDescription("LD_P_AppointmentRecurrence_PatternDaysOfWeek")> _
        Public Property PatternDaysOfWeek() As RecurrencePatternDaysOfWeek
            Get
                Return Me._patternDaysOfWeek
            End Get
            Set(ByVal value As RecurrencePatternDaysOfWeek)
                If value <> Me._patternDaysOfWeek Then
                    Me.VerifyPropertySetting(PropertyIds.PatternDaysOfWeek, value)
                    Me._patternDaysOfWeek = value

                    Me.NotifyPropChange(PropertyIds.PatternDaysOfWeek)
                End If
            End Set
        End Property

        Protected Function ShouldSerializePatternDaysOfWeek() As Boolean
            Return Me._patternDaysOfWeek <> defaultPatternDaysOfWeek
        End Function

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetPatternDaysOfWeek()
            Me.PatternDaysOfWeek = defaultPatternDaysOfWeek
        End Sub

#End Region ' PatternDaysOfWeek()

#Region "PatternFrequency"

        ''' <summary>
        ''' Gets or sets the frequency with which the Appointment will occur: Daily, Weekly, Monthly, and Yearly.
        ''' </summary>
        ''' <value>
        ''' Gets or sets the frequency with which the Appointment will occur: Daily, Weekly, Monthly, and Yearly.
        ''' </value>
        ''' <seealso cref="RecurrencePatternFrequency"/>
        ''' <exception cref="ArgumentOutOfRangeException">
        '''   <para>
        '''      The value being set is not defined by the 
        '''      <see cref="RecurrencePatternFrequency"/> 
        '''      enumeration.
        '''   </para>
        ''' </exception>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_P_AppointmentRecurrence_PatternFrequency")> _
        Public Property PatternFrequency() As RecurrencePatternFrequency
            Get
                Return Me._patternFrequency
            End Get
            Set(ByVal Value As RecurrencePatternFrequency)
                If Value <> Me._patternFrequency Then
                    Me.VerifyPropertySetting(PropertyIds.PatternFrequency, Value)
                    Me._patternFrequency = Value

                    Me.NotifyPropChange(PropertyIds.PatternFrequency)
                End If
            End Set
        End Property

        Protected Function ShouldSerializePatternFrequency() As Boolean
            Return Me._patternFrequency <> defaultPatternFrequency
        End Function

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetPatternFrequency()
            Me.PatternFrequency = defaultPatternFrequency
        End Sub

#End Region ' PatternFrequency

#Region "PatternInterval"

        ''' <summary>
        ''' Gets or sets the cyclic interval at which the appointment will occur.
        ''' </summary>
        ''' <value>
        ''' For a pattern which occurs on a <see cref="RecurrencePatternFrequency">daily</see> basis,
        ''' every specified number of days; for a pattern which occurs on a <see cref="RecurrencePatternFrequency">monthly</see>
        ''' basis, every specified number of months; or for a pattern which occurs every <see cref="RecurrencePatternFrequency">year</see>, every 
        ''' specified number of years. For example, if you set this property equal to 3,
        ''' and the <see cref="PatternFrequency"/> value to 
        ''' <see cref="RecurrencePatternFrequency">Monthly</see>, then the pattern will occur every 3 months. 
        ''' This value cannot be less than 1, and can be, at most, 999 for a daily pattern
        ''' or 99 for any other pattern.
        ''' </value>
        ''' <exception cref="ArgumentOutOfRangeException">
        '''   <para>
        '''      The value is less than 1, or greater than 999 for a daily pattern or 99 for any
        '''      other value of the <see cref="PatternFrequency" /> property.
        '''   </para>
        ''' </exception>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        LocalizedDescription("LD_P_AppointmentRecurrence_PatternInterval"), _
        LocalizedCategory("LC_Behavior")> _
        Public Property PatternInterval() As Integer
            Get
                Return Me._patternInterval
            End Get

            Set(ByVal value As Integer)
                If value <> Me._patternInterval Then
                    Me.VerifyPropertySetting(PropertyIds.PatternInterval, value)
                    Me._patternInterval = value

                    Me.NotifyPropChange(PropertyIds.PatternInterval)
                End If
            End Set
        End Property

        Protected Function ShouldSerializePatternInterval() As Boolean
            Return Me._patternInterval <> defaultPatternInterval
        End Function

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetPatternInterval()
            Me.PatternInterval = defaultPatternInterval
        End Sub

#End Region ' PatternInterval

#Region "PatternMonthOfYear"

        ''' <summary>
        ''' Gets or sets the month of the year that this pattern will occur (1 - 12).
        ''' </summary>
        ''' <value>
        ''' This value corresponds with a 1-12 value representing the month of the year 
        ''' (January - December) (e.g. 3 = March). For the Explicit <see cref="PatternType" />, 
        ''' this will be the absolute the month of the year that the Appointment will occur in.        
        ''' </value>
        ''' <exception cref="ArgumentOutOfRangeException">
        '''   <para>
        '''      The value is less than 1 or greater than 12.
        '''   </para>
        ''' </exception>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        LocalizedDescription("LD_P_AppointmentRecurrence_PatternMonthOfYear"), _
        LocalizedCategory("LC_Behavior")> _
        Public Property PatternMonthOfYear() As Integer
            Get
                Return Me._patternMonthOfYear
            End Get
            Set(ByVal Value As Integer)
                If Value <> Me._patternMonthOfYear Then
                    Me.VerifyPropertySetting(PropertyIds.PatternMonthOfYear, Value)
                    Me._patternMonthOfYear = Value

                    Me.NotifyPropChange(PropertyIds.PatternMonthOfYear)
                End If
            End Set
        End Property

        Protected Function ShouldSerializePatternMonthOfYear() As Boolean
            Return Me._patternMonthOfYear <> defaultPatternMonthOfYear
        End Function

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetPatternMonthOfYear()
            Me.PatternMonthOfYear = defaultPatternMonthOfYear
        End Sub

#End Region ' PatternMonthOfYear

#Region "PatternOccurrenceOfDayInMonth"

        ''' <summary>
        ''' For patterns that occur on a day of a month in calculated terms, such as the
        ''' first Sunday of a month, gets or sets which occurrence of the week (Day of Week)
        ''' during a month at which an appointment will occur. See 
        ''' <see cref="PatternType">Pattern Type</see>.
        ''' </summary>
        ''' <value>
        ''' This value specifies which occurrence of the day of the week that a pattern 
        ''' occurs. You can set both the first occurrence and last occurrence.
        ''' </value>                        
        ''' <exception cref="ArgumentOutOfRangeException">
        '''   <para>
        '''      The value being assigned is not a valid <see cref="RecurrencePatternOccurrenceOfDayInMonth"/>
        '''      value.
        '''   </para>
        ''' </exception>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_P_AppointmentRecurrence_PatternOccurrenceOfDayInMonth")> _
        Public Property PatternOccurrenceOfDayInMonth() As RecurrencePatternOccurrenceOfDayInMonth
            Get
                Return Me._patternOccurrenceOfDayInMonth
            End Get
            Set(ByVal value As RecurrencePatternOccurrenceOfDayInMonth)
                If value <> Me._patternOccurrenceOfDayInMonth Then
                    Me.VerifyPropertySetting(PropertyIds.PatternOccurrenceOfDayInMonth, value)
                    Me._patternOccurrenceOfDayInMonth = value

                    Me.NotifyPropChange(PropertyIds.PatternOccurrenceOfDayInMonth)
                End If
            End Set
        End Property

        Protected Function ShouldSerializePatternOccurrenceOfDayInMonth() As Boolean
            Return Me._patternOccurrenceOfDayInMonth <> defaultPatternOccurrenceOfDayInMonth
        End Function

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetPatternOccurrenceOfDayInMonth()
            Me.PatternOccurrenceOfDayInMonth = defaultPatternOccurrenceOfDayInMonth
        End Sub

#End Region ' PatternOccurrenceOfDayInMonth

#Region "PatternType"

        ''' <summary>
        ''' Gets or sets the way to determine the day of a <see cref="PatternFrequency">Monthly</see> 
        ''' or <see cref="PatternFrequency">Yearly</see> pattern. The pattern can be
        ''' specified as an exact date or as a day of a particular week or month.
        ''' </summary>
        ''' <value>
        ''' <p class="body">
        ''' This <b>enumeration</b> a value from the 
        ''' <see cref="RecurrencePatternType" /> Enumeration.
        ''' </p>
        ''' </value>
        ''' <exception cref="ArgumentOutOfRangeException">
        '''   <para>
        '''      The value is specified is not valid. Please see <see cref="RecurrencePatternType" /> for 
        '''      valid values to assign to this property.
        '''   </para>
        ''' </exception>
        <LocalizedDescription("LD_P_AppointmentRecurrence_PatternType"), _
        LocalizedCategory("LC_Behavior"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property PatternType() As RecurrencePatternType
            Get
                Return Me._patternType
            End Get
            Set(ByVal Value As RecurrencePatternType)
                If Value <> Me._patternType Then
                    Me.VerifyPropertySetting(PropertyIds.PatternType, Value)
                    Me._patternType = Value

                    Me.NotifyPropChange(PropertyIds.PatternType)
                End If
            End Set
        End Property

        Protected Function ShouldSerializePatternType() As Boolean
            Return Me._patternType <> defaultPatternType
        End Function

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetPatternType()
            Me.PatternType = defaultPatternType
        End Sub

#End Region ' PatternType()

#Region "RangeEndDate"

        ''' <summary>
        ''' Gets or sets the total duration, expressed as an absolute end date, for which this pattern will occur.
        ''' </summary>
        ''' <value>
        ''' A <see cref="DateTime" /> value that determines the range over which the pattern will occur.
        ''' </value>
        ''' <seealso cref="AppointmentRecurrence.RangeStartDate" />
        ''' <seealso cref="AppointmentRecurrence.RangeLimit" />
        ''' <exception cref="Exception">
        '''   <para>
        '''      The value does not fall between the minimum and maximum dates of the
        '''      <see cref="UltraCalendarInfo" /> that the owning appointment belongs to.
        '''   </para>
        ''' </exception>
        <LocalizedDescription("LD_P_AppointmentRecurrence_RangeEndDate"), _
        LocalizedCategory("LC_Behavior"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property RangeEndDate() As DateTime
            Get

                If Me.RangeLimit <> RecurrenceRangeLimit.LimitByDate Then
                    Me.VerifyRangeEndDate()
                End If

                Return Me._rangeEndDate

            End Get
            Set(ByVal value As DateTime)

                If value <> Me._rangeEndDate Then
                    Dim newValue As DateTime = value.Date

                    Me.VerifyPropertySetting(PropertyIds.RangeEndDate, newValue)

                    Me._rangeEndDate = newValue

                    Me.NotifyPropChange(PropertyIds.RangeEndDate)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeRangeEndDate() As Boolean
            Return Me._rangeEndDate <> defaultRangeEndDate
        End Function

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetRangeEndDate()
            Me.RangeEndDate = defaultRangeEndDate
        End Sub

#End Region ' RangeEndDate 

#Region "RangeLimit"

        ''' <summary>
        ''' Gets or sets the duration, in terms of number of occurrences, end date, or no range limit.
        ''' </summary>
        ''' <value>
        '''  A value from the <see cref="RecurrenceRangeLimit"/> enumeration 
        ''' that determines the duration or occurrences over which the pattern will apply.
        ''' </value>
        ''' <exception cref="ArgumentOutOfRangeException">
        '''   <para>
        '''      The value assigned is not a valid <see cref="RecurrenceRangeLimit" /> value.
        '''   </para>
        ''' </exception>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_P_AppointmentRecurrence_RangeLimit")> _
        Public Property RangeLimit() As RecurrenceRangeLimit
            Get
                Return Me._rangeLimit
            End Get
            Set(ByVal value As RecurrenceRangeLimit)
                If value <> Me._rangeLimit Then
                    Me.VerifyPropertySetting(PropertyIds.RangeLimit, value)
                    Me._rangeLimit = value

                    Me.NotifyPropChange(PropertyIds.RangeLimit)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeRangeLimit() As Boolean
            Return Me._rangeLimit <> defaultRangeLimit
        End Function

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetRangeLimit()
            Me.RangeLimit = defaultRangeLimit
        End Sub

#End Region ' RangeLimit

#Region "RangeMaxOccurrences"

        ''' <summary>
        ''' Gets or sets the number of occurrences that will be generated for this range.
        ''' </summary>
        ''' <value>
        ''' The number of occurrences that will be generated for this range. Value must be
        ''' between 1 and 999.
        ''' </value>
        ''' <exception cref="ArgumentOutOfRangeException">
        '''   <para>
        '''      Only 999 occurrences can be generated for one range.
        '''   </para>
        ''' </exception>
        ''' <remarks>
        ''' An appointment (i.e. occurrence) will be generated only if it fits within the date range 
        ''' set by the <see cref="Infragistics.Win.UltraWinSchedule.UltraCalendarInfo.MinDate"/> and 
        ''' <see cref="Infragistics.Win.UltraWinSchedule.UltraCalendarInfo.MaxDate"/> properties.
        ''' </remarks>
        <LocalizedDescription("LD_P_AppointmentRecurrence_RangeMaxOccurrences"), _
        LocalizedCategory("LC_Behavior"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
         Public Property RangeMaxOccurrences() As Integer
            Get
                Return Me._rangeMaxOccurrences
            End Get
            Set(ByVal value As Integer)
                If value <> Me._rangeMaxOccurrences Then
                    Me.VerifyPropertySetting(PropertyIds.RangeMaxOccurrences, value)
                    Me._rangeMaxOccurrences = value

                    Me.NotifyPropChange(PropertyIds.RangeMaxOccurrences)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeRangeMaxOccurrences() As Boolean
            Return Me._rangeMaxOccurrences <> defaultRangeMaxOccurrences
        End Function

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetRangeMaxOccurrences()
            Me.RangeMaxOccurrences = defaultRangeMaxOccurrences
        End Sub

#End Region ' RangeMaxOccurrences

#Region "RangeStartDate"

        ''' <summary>
        ''' Gets or sets the absolute start date for the range in which this pattern will occur. 
        ''' </summary>
        ''' <value>
        ''' The start <see cref="DateTime"/>.
        ''' </value>    
        ''' <exception cref="Exception">
        '''   <para>
        '''      The value does not fall between the minimum and maximum dates of the
        '''      <see cref="UltraCalendarInfo" /> that the owning appointment belongs to.
        '''   </para>
        ''' </exception>                        
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_P_AppointmentRecurrence_RangeStartDate")> _
        Public Property RangeStartDate() As DateTime
            Get
                Return Me._rangeStartDate
            End Get
            Set(ByVal value As DateTime)

                If value <> Me._rangeStartDate Then
                    Dim newValue As DateTime = value.Date

                    Me.VerifyPropertySetting(PropertyIds.RangeStartDate, newValue)
                    Me._rangeStartDate = newValue

                    Me.VerifyRootAppointmentTimes()

                    Me.NotifyPropChange(PropertyIds.RangeStartDate)
                End If

            End Set
        End Property

        Protected Function ShouldSerializeRangeStartDate() As Boolean
            Return Me._rangeStartDate <> defaultRangeStartDate
        End Function

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetRangeStartDate()
            Me.RangeStartDate = defaultRangeStartDate
        End Sub

#End Region ' RangeStartDate

#Region "RootAppointment"

        ''' <summary>
        ''' Gets the appointment that owns this recurrence.
        ''' </summary>
        ''' <value>
        ''' An <see cref="Appointment"/>.
        ''' </value>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_P_AppointmentRecurrence_RootAppointment")> _
        Public ReadOnly Property RootAppointment() As Appointment
            Get
                Return Me._rootAppointment
            End Get
        End Property

#End Region ' RootAppointment

#Region "Variances"

        ''' <summary>
        ''' Gets the <see cref="VariancesCollection" /> that contains all the variances of this 
        ''' recurring appointment.
        ''' </summary>
        ''' <value>
        ''' <p class="body">
        ''' A read-only <see cref="VariancesCollection" /> object containing a collection of the 
        ''' objects representing all the <see cref="Appointment" />s that vary from the pattern.
        ''' </p>
        ''' </value>    
        Public ReadOnly Property Variances() As VariancesCollection
            Get

                If Me._variances Is Nothing Then
                    Me._variances = New VariancesCollection(Me)
                End If

                Return Me._variances

            End Get
        End Property

#End Region ' Variances

#Region "ReadOnly Public Properties"

#Region "Description"

        ''' <summary>
        ''' Gets a description of the pattern object.
        ''' </summary>
        ''' <value>
        '''   <p class="body">
        '''      A string that represents a friendly description of the pattern.
        '''   </p>
        ''' </value>
        ''' <remarks>
        ''' <p class="note">
        ''' <b>Note:</b>&#160;Any change to the pattern will automatically change the 
        ''' <b>Description</b> that represents the pattern.
        ''' </p>       
        ''' </remarks>
        <LocalizedCategory("LC_Data"), _
        LocalizedDescription("LD_P_AppointmentRecurrence_Description"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) _
        > _
        Public ReadOnly Property Description() As String
            Get

                Dim patternStringBuilder As StringBuilder
                Dim rangeStringBuilder As StringBuilder
                Dim rangeLimitStringBuilder As StringBuilder
                Dim timeStringBuilder As StringBuilder

                patternStringBuilder = New StringBuilder(" ", 50)
                rangeStringBuilder = New StringBuilder(" ", 50)
                rangeLimitStringBuilder = New StringBuilder(" ", 50)
                timeStringBuilder = New StringBuilder(" ", 50)

                Dim monthName As String

                Select Case Me._patternFrequency

                    Case RecurrencePatternFrequency.Daily

                        If Me._patternDaysOfWeek = RecurrencePatternDaysOfWeek.All Then
                            patternStringBuilder.Append("every")

                            If Me._patternInterval = 1 Then
                                patternStringBuilder.Append(" day")
                            Else
                                patternStringBuilder.Append(" ")
                                patternStringBuilder.Append(Me._patternInterval.ToString())
                                patternStringBuilder.Append(" days")
                            End If
                        ElseIf Me._patternDaysOfWeek = RecurrencePatternDaysOfWeek.AllWeekdays Then
                            patternStringBuilder.Append("every weekday")

                        End If

                    Case RecurrencePatternFrequency.Weekly

                        patternStringBuilder.Append("every")

                        If Me._patternInterval > 1 Then
                            patternStringBuilder.Append(" ")
                            patternStringBuilder.Append(Me._patternInterval.ToString())
                            patternStringBuilder.Append(" weeks on")
                        End If

                        patternStringBuilder.Append(" ")
                        patternStringBuilder.Append(GetRecurrencePatternDaysOfWeekString(Me._patternDaysOfWeek))

                    Case RecurrencePatternFrequency.Monthly

                        If Me._patternType = RecurrencePatternType.Explicit Then
                            patternStringBuilder.Append("day ")
                            patternStringBuilder.Append(Me._patternDayOfMonth.ToString())
                        Else
                            patternStringBuilder.Append("the ")
                            patternStringBuilder.Append(Me._patternOccurrenceOfDayInMonth.ToString().ToLower())
                            patternStringBuilder.Append(" ")
                            patternStringBuilder.Append(GetRecurrencePatternDaysOfWeekString(Me._patternDaysOfWeek))
                        End If

                        patternStringBuilder.Append(" of every")

                        If Me._patternInterval = 1 Then
                            patternStringBuilder.Append(" month")
                        Else
                            patternStringBuilder.Append(" ")
                            patternStringBuilder.Append(Me._patternInterval.ToString())
                            patternStringBuilder.Append(" months")
                        End If

                    Case RecurrencePatternFrequency.Yearly
                        monthName = MonthsOfYear(Me._patternMonthOfYear - 1)

                        If Me._patternType = RecurrencePatternType.Explicit Then

                            patternStringBuilder.Append("every ")
                            patternStringBuilder.Append(monthName)
                            patternStringBuilder.Append(" ")
                            patternStringBuilder.Append(Me._patternDayOfMonth.ToString())
                        Else

                            patternStringBuilder.Append("the ")
                            patternStringBuilder.Append(Me._patternOccurrenceOfDayInMonth.ToString().ToLower())
                            patternStringBuilder.Append(" ")
                            patternStringBuilder.Append(GetRecurrencePatternDaysOfWeekString(Me._patternDaysOfWeek))
                            patternStringBuilder.Append(" of ")
                            patternStringBuilder.Append(monthName)
                        End If
                End Select

                rangeStringBuilder.Append("effective ")
                rangeStringBuilder.Append(Me._rangeStartDate.ToShortDateString())

                If Me._rangeLimit <> RecurrenceRangeLimit.NoLimit Then

                    Me.VerifyRangeEndDate()
                    rangeLimitStringBuilder.Append("until ")
                    rangeLimitStringBuilder.Append(Me._rangeEndDate.ToShortDateString())
                Else
                    rangeLimitStringBuilder.Remove(0, rangeLimitStringBuilder.Length)
                End If

                Dim isMidnightAllDayAppt As Boolean = _
                    Me._occurrenceDuration.TotalDays = 1 AndAlso _
                    Me._occurrenceStartTime.Hour = 0 AndAlso Me._occurrenceStartTime.Minute = 0

                If Not isMidnightAllDayAppt Then
                    ' Construct time string.
                    timeStringBuilder.Append("from ")
                    timeStringBuilder.Append(Me._occurrenceStartTime.ToShortTimeString())

                    If Me._occurrenceDuration.TotalDays >= 1 Then
                        timeStringBuilder.Append(" for ")
                        timeStringBuilder.Append(FormatTimeSpan(Me._occurrenceDuration, False))
                    Else
                        timeStringBuilder.Append(" to ")
                        timeStringBuilder.Append(Me._occurrenceStartTime.Add(Me._occurrenceDuration).ToShortTimeString())

                    End If
                Else
                    timeStringBuilder.Remove(0, timeStringBuilder.Length)
                End If

                ' Start builder with 'Occurs'
                Dim descriptionStringBuilder As New StringBuilder("Occurs", 200)

                ' Add pattern.
                If patternStringBuilder.Length > 0 Then
                    descriptionStringBuilder.Append(patternStringBuilder)
                End If

                ' Add range.
                If rangeStringBuilder.Length > 0 Then
                    descriptionStringBuilder.Append(rangeStringBuilder)
                End If

                ' Add range limit.
                If rangeLimitStringBuilder.Length > 0 Then
                    descriptionStringBuilder.Append(rangeLimitStringBuilder)
                End If

                ' Add time.
                If timeStringBuilder.Length > 0 Then
                    descriptionStringBuilder.Append(timeStringBuilder)
                End If

                ' Add period at end.
                descriptionStringBuilder.Append(".")

                Return descriptionStringBuilder.ToString()

            End Get
        End Property

#End Region ' Description

#End Region ' ReadOnly Public Properties

#End Region ' Public Properties

#Region "Protected Methods"

#Region "OnDispose"

        Protected Overrides Sub OnDispose()
            If Me.Variances.Count > 0 Then
                Me.Variances.Clear()

            End If

            MyBase.OnDispose()
        End Sub

#End Region ' OnDispose

#End Region ' Protected Methods

#Region "Public Methods"

#Region "Reset"

        Public Sub Reset()
            ' Reset all properties.
            Me.ResetOccurrenceDuration()
            Me.ResetOccurrenceStartTime()
            Me.ResetPatternDayOfMonth()
            Me.ResetPatternDaysOfWeek()
            Me.ResetPatternFrequency()
            Me.ResetPatternInterval()
            Me.ResetPatternMonthOfYear()
            Me.ResetPatternOccurrenceOfDayInMonth()
            Me.ResetPatternType()
            Me.ResetRangeEndDate()
            Me.ResetRangeLimit()
            Me.ResetRangeMaxOccurrences()
            Me.ResetRangeStartDate()
            Me.ResetTag()

            ' Do not reset the variances collection.

        End Sub

#End Region ' Reset

#Region "ShouldSerialize"

        Public Function ShouldSerialize() As Boolean
            Return _
                ShouldSerializeOccurrenceDuration() OrElse _
                ShouldSerializeOccurrenceStartTime() OrElse _
                ShouldSerializePatternDayOfMonth() OrElse _
                ShouldSerializePatternDaysOfWeek() OrElse _
                ShouldSerializePatternFrequency() OrElse _
                ShouldSerializePatternInterval() OrElse _
                ShouldSerializePatternMonthOfYear() OrElse _
                ShouldSerializePatternOccurrenceOfDayInMonth() OrElse _
                ShouldSerializePatternType() OrElse _
                ShouldSerializeRangeEndDate() OrElse _
                ShouldSerializeRangeLimit() OrElse _
                ShouldSerializeRangeMaxOccurrences() OrElse _
                ShouldSerializeRangeStartDate() OrElse _
                ShouldSerializeTag()
        End Function

#End Region ' ShouldSerialize

#End Region ' Public Methods

#Region "Friend Properties"

#Region "VariancesVersion"

        Friend ReadOnly Property VariancesVersion() As Integer
            Get
                Return Me._variancesVersion
            End Get
        End Property

#End Region ' VariancesVersion

#Region "CalendarInfo"

        Friend ReadOnly Property CalendarInfo() As UltraCalendarInfo
            Get
                Return Me.RootAppointment.CalendarInfo
            End Get
        End Property

#End Region ' CalendarInfo

#Region "EndOfRecurrence"

        Friend ReadOnly Property EndOfRecurrence() As DateTime
            Get
                If Me._rangeLimit = RecurrenceRangeLimit.NoLimit Then
                    Return DateTime.MaxValue
                End If

                Dim d As DateTime = DateTime.MaxValue

                If d.Subtract(Me._occurrenceDuration) < Me._rangeEndDate Then
                    Return DateTime.MaxValue
                End If

                Dim endDate As DateTime = _
                New DateTime( _
                    Me._rangeEndDate.Year, _
                    Me._rangeEndDate.Month, _
                    Me._rangeEndDate.Day, _
                    Me._occurrenceStartTime.Hour, _
                    Me._occurrenceStartTime.Minute, _
                    0 _
                )

                Return endDate.Add(Me._occurrenceDuration)

            End Get
        End Property

#End Region ' EndOfRecurrence

#Region "MaxPatternInterval"

        Friend ReadOnly Property MaxPatternInterval() As Integer
            Get
                If Me._patternFrequency = RecurrencePatternFrequency.Daily Then
                    Return 999
                End If

                Return 99
            End Get
        End Property

#End Region ' MaxPatternInterval

#End Region ' Friend Properties

#Region "Friend Methods"

#Region "InitializeFromAppointment"

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never), _
        Browsable(False)> _
        Public Sub InitializeFromAppointment(ByVal appointment As Appointment)
            If Me._rootAppointment Is appointment Then
                Return
            End If

            If Not Me._rootAppointment Is Nothing Then
                Throw New Exception(SR.GetString("LE_AppointmentRecurrence_CannotAssignToMultipleAppointments"))
            End If

            ' Set root appointment.
            Me._rootAppointment = appointment

            ' Verify appointment times.
            Me.VerifyRootAppointmentTimes()

            ' Initialize property values.
            Me.InitializePropertyValuesFromRootAppointment()
        End Sub

#End Region ' InitializeFromAppointment

#Region "VerifyPropertySetting"

        Private Sub VerifyPropertySetting(ByVal propId As PropertyIds, ByVal propVal As Object)
            ' Check flag.
            If Me.isInVerifyPropertySetting = True Then
                Return
            End If

            Try

                ' Raise flag.
                Me.isInVerifyPropertySetting = True

                Dim tsVal As TimeSpan
                Dim intVal As Integer
                Dim daysOfWeek As RecurrencePatternDaysOfWeek
                Dim tempDuration As TimeSpan
                Dim pattern As RecurrencePatternFrequency
                Dim monthInt As Integer
                Dim bufferedStartDate As DateTime


                ' Switch.
                Select Case propId

                    ' Occurrence Duration.
                    Case PropertyIds.OccurrenceDuration
                        tsVal = TimeSpan.Zero

                        If Not Me.IsOccurrenceDurationValid(DirectCast(propVal, TimeSpan), tsVal) Then
                            Throw New ArgumentOutOfRangeException(SR.GetString("LE_AppointmentRecurrence_OccurrenceDuration_OutOfRange"))
                        End If

                        ' Pattern Day of Month.
                    Case PropertyIds.PatternDayOfMonth
                        intVal = CInt(propVal)

                        If intVal < 1 OrElse intVal > AppointmentRecurrence.maxPatternDayOfMonth Then
                            Throw New ArgumentOutOfRangeException(SR.GetString("LE_AppointmentRecurrence_PatternDayOfMonth_OutOfRange", AppointmentRecurrence.maxPatternDayOfMonth))
                        End If

                        ' Pattern Days of Week.
                    Case PropertyIds.PatternDaysOfWeek

                        If CInt(propVal) < 0 OrElse CInt(propVal) > 127 Then
                            Throw New ArgumentOutOfRangeException
                        End If

                        daysOfWeek = CType(propVal, RecurrencePatternDaysOfWeek)

                        If Me.PatternFrequency = RecurrencePatternFrequency.Daily Then
                            ' Daily, must be all or all weekdays.
                            If daysOfWeek <> RecurrencePatternDaysOfWeek.All AndAlso _
                                daysOfWeek <> RecurrencePatternDaysOfWeek.AllWeekdays Then
                                Throw New Exception(SR.GetString("LE_AppointmentRecurrence_InvalidPatternDaysOfWeekValue_Daily"))
                            End If
                        ElseIf Me.PatternFrequency = RecurrencePatternFrequency.Weekly Then

                            ' Weekly recurring appts must have at least one day of the week specified.
                            If daysOfWeek = RecurrencePatternDaysOfWeek.None Then
                                Throw New Exception(SR.GetString("LE_AppointmentRecurrence_InvalidPatternDaysOfWeekValue_Weekly"))
                            End If

                            ' Verify duration.
                            tempDuration = AppointmentRecurrence.GetShortestDurationFromDaysOfWeek(daysOfWeek)

                            If tempDuration.TotalMinutes < Me._occurrenceDuration.TotalMinutes Then
                                Throw New Exception(SR.GetString("LE_AppointmentRecurrence_PatternDaysOfWeek_DurationCannotExceedFrequency"))
                            End If
                        ElseIf daysOfWeek <> RecurrencePatternDaysOfWeek.All AndAlso _
                            daysOfWeek <> RecurrencePatternDaysOfWeek.AllWeekdays AndAlso _
                            daysOfWeek <> RecurrencePatternDaysOfWeek.AllWeekendDays AndAlso _
                            daysOfWeek <> RecurrencePatternDaysOfWeek.Sunday AndAlso _
                            daysOfWeek <> RecurrencePatternDaysOfWeek.Monday AndAlso _
                            daysOfWeek <> RecurrencePatternDaysOfWeek.Tuesday AndAlso _
                            daysOfWeek <> RecurrencePatternDaysOfWeek.Wednesday AndAlso _
                            daysOfWeek <> RecurrencePatternDaysOfWeek.Thursday AndAlso _
                            daysOfWeek <> RecurrencePatternDaysOfWeek.Friday AndAlso _
                            daysOfWeek <> RecurrencePatternDaysOfWeek.Saturday Then

                            ' Monthly and yearly patterns take a single day or a group of days.
                            Throw New Exception(SR.GetString("LE_AppointmentRecurrence_InvalidPatternDaysOfWeekValue_MonthlyYearly"))
                        End If


                        ' Pattern Frequency.
                    Case PropertyIds.PatternFrequency
                        pattern = CType(propVal, RecurrencePatternFrequency)

                        If Not [Enum].IsDefined(GetType(RecurrencePatternFrequency), propVal) Then
                            Throw New ArgumentOutOfRangeException
                        End If

                        ' Additional validation for daily pattern.
                        If pattern = RecurrencePatternFrequency.Daily Then
                            If Me._patternDaysOfWeek <> RecurrencePatternDaysOfWeek.AllWeekdays Then
                                Me.PatternDaysOfWeek = RecurrencePatternDaysOfWeek.All
                            End If
                        End If

                        ' A weekly pattern needs a day of the week.
                        If pattern = RecurrencePatternFrequency.Weekly AndAlso Me._patternDaysOfWeek = RecurrencePatternDaysOfWeek.None Then
                            If Not Me.RootAppointment Is Nothing Then
                                Me.PatternDaysOfWeek = AppointmentRecurrence.GetRecurrencePatternDaysOfWeekFromDayOfWeek(Me.RangeStartDate.DayOfWeek)
                            Else
                                Me.PatternDaysOfWeek = AppointmentRecurrence.GetRecurrencePatternDaysOfWeekFromDayOfWeek(DateTime.Today.DayOfWeek)
                            End If
                        End If

                        ' Pattern Interval.
                    Case PropertyIds.PatternInterval
                        intVal = CInt(propVal)

                        If intVal < 1 OrElse intVal > Me.MaxPatternInterval Then
                            Throw New ArgumentOutOfRangeException(SR.GetString("LE_AppointmentRecurrence_PatternInterval_OutOfRange", Me.MaxPatternInterval))
                        End If

                        ' Pattern Month of Year.
                    Case PropertyIds.PatternMonthOfYear
                        monthInt = CInt(propVal)

                        If monthInt < 1 OrElse monthInt > AppointmentRecurrence.maxPatternMonthOfYear Then
                            Throw New ArgumentOutOfRangeException(SR.GetString("LE_AppointmentRecurrence_PatternMonthOfYear_OutOfRange", AppointmentRecurrence.maxPatternMonthOfYear))
                        End If

                        ' Pattern Occurrence of Day in Month.
                    Case PropertyIds.PatternOccurrenceOfDayInMonth
                        If Not [Enum].IsDefined(GetType(RecurrencePatternOccurrenceOfDayInMonth), propVal) Then
                            Throw New ArgumentOutOfRangeException
                        End If

                        ' Range End Date.
                    Case PropertyIds.RangeEndDate
                        Dim rangeEnd As DateTime = _
                            DirectCast(propVal, DateTime)

                        If Not Me.IsDateInMinMaxRange(rangeEnd) Then
                            Throw New Exception(SR.GetString("LE_AppointmentRecurrence_InvalidRangeDate", "RangeEndDate"))
                        End If

                        ' Range Limit.
                    Case PropertyIds.RangeLimit
                        If Not [Enum].IsDefined(GetType(RecurrenceRangeLimit), propVal) Then
                            Throw New ArgumentOutOfRangeException
                        End If

                        ' Range Max Occurrences.
                    Case PropertyIds.RangeMaxOccurrences
                        intVal = CInt(propVal)

                        If intVal < 1 OrElse intVal > AppointmentRecurrence.maxMaxOccurrences Then
                            Throw New ArgumentOutOfRangeException(SR.GetString("LE_AppointmentRecurrence_RangeMaxOccurrences_OutOfRange", AppointmentRecurrence.maxMaxOccurrences))
                        End If

                        ' Range Start Date.
                    Case PropertyIds.RangeStartDate
                        bufferedStartDate = CType(propVal, DateTime)

                        If Not Me.IsDateInMinMaxRange(bufferedStartDate) Then
                            Throw New Exception(SR.GetString("LE_AppointmentRecurrence_InvalidRangeDate", "RangeStartDate"))
                        End If


                        ' Pattern type.
                    Case PropertyIds.PatternType
                        If Not [Enum].IsDefined(GetType(RecurrencePatternType), propVal) Then
                            Throw New ArgumentOutOfRangeException
                        End If

                    Case Else
                        ' Do nothing.
                End Select

            Finally
                ' Turn off flag.
                Me.isInVerifyPropertySetting = False
            End Try
        End Sub

#End Region ' VerifyPropertySetting

#Region "InitializePropertyValuesFromRootAppointment"

        Private Sub InitializePropertyValuesFromRootAppointment()
            Me.InitializePropertyValuesFromRootAppointment( _
                PropertyIds.RangeStartDate, True, False)
        End Sub

#End Region ' InitializePropertyValuesFromRootAppointment

#Region "DoesDateRangeHaveActivity"

#Region "Overloaded"

        Friend Function DoesDateRangeHaveActivity(ByVal rangeStartDate As DateTime, ByVal rangeEndDate As DateTime) As Boolean
            Return Me.DoesDateRangeHaveActivity(rangeStartDate, rangeEndDate, True)
        End Function

        Friend Function DoesDateRangeHaveActivity(ByVal rangeStartDate As DateTime, ByVal rangeEndDate As DateTime, ByVal includeHidden As Boolean) As Boolean

            Me.VerifyRangeEndDate()

            Dim hasActivity As Boolean = False

            ' If hidden appointments are excluded and the root appointment is hidden,
            ' the pattern itself has no activity; only the variances are checked.
            If Not includeHidden AndAlso Not Me.RootAppointment.Visible Then
                hasActivity = False
            Else
                hasActivity = Me.AddAppointmentsForDateRange(Nothing, rangeStartDate, rangeEndDate, RecurrenceEngineTaskType.QueryHasActivity)
            End If

            If hasActivity Then
                Return True
            ElseIf Me.Variances.Count = 0 Then
                Return False
            Else
                Dim i As Integer
                Dim variance As Appointment
                Dim startDate As DateTime
                Dim endDate As DateTime

                For i = 0 To Me.Variances.Count - 1

                    variance = Me.Variances(i)

                    startDate = variance.StartDateTime
                    endDate = variance.EndDateTime

                    If UltraCalendarInfo.DoDateRangesIntersect( _
                        startDate, endDate, _
                        rangeStartDate, rangeEndDate) Then

                        If variance.Visible OrElse includeHidden Then
                            Return True
                        End If
                    End If

                Next
            End If

            Return False
        End Function

#End Region ' Overloaded

#End Region ' DoesDateRangeHaveActivity

#Region "AddAppointmentsForDateRange"

        Friend Function AddAppointmentsForDateRange(ByVal list As ArrayList, ByVal rangeStartDate As DateTime, ByVal rangeEndDate As DateTime) As Boolean

            Me.VerifyRangeEndDate()

            Return Me.AddAppointmentsForDateRange(list, rangeStartDate, rangeEndDate, RecurrenceEngineTaskType.PopulateList)

        End Function

#End Region ' AddAppointmentsForDateRange


        Public Function GarviriaGetNextOccurrence(ByVal rangeStartDate As DateTime, ByVal rangeEndDate As DateTime) As DateTime

            Dim taskType As RecurrenceEngineTaskType = RecurrenceEngineTaskType.GetNextOccurrence

            Dim defaultReturnValue As DateTime = DateTime.MaxValue

            ' Remove seconds from start and end dates.
            rangeStartDate = UltraCalendarInfo.RemoveSeconds(rangeStartDate)
            rangeEndDate = UltraCalendarInfo.RemoveSeconds(rangeEndDate)

            ' Switch start and end date if start date comes later in time than end date.
            If rangeStartDate > rangeEndDate Then
                Dim x As DateTime
                x = rangeStartDate
                rangeStartDate = rangeEndDate
                rangeEndDate = x
            End If


            ' End of recurrence. 
            Dim rangeNoLimitEnd As DateTime
            Select Case taskType
                Case RecurrenceEngineTaskType.CalculateRangeEndDate
                    rangeNoLimitEnd = DateTime.MaxValue
                Case Else
                    rangeNoLimitEnd = Me.EndOfRecurrence
            End Select

            Dim endOfRecurrence As DateTime = rangeNoLimitEnd

            ' Ensure requested range intersects range of recurrence.
            If rangeEndDate < Me.RangeStartDate OrElse rangeStartDate > endOfRecurrence Then
                Return defaultReturnValue
            End If

            ' Declare and initialize vars.
            Dim count As Integer = 0
            Dim occurrence As DateTime = Me.GetExactOccurrenceStartDateTime(Me.RangeStartDate.Date)
            Dim nonVarianceAddedToList As Boolean = False

            ' Switch pattern.
            Select Case Me.PatternFrequency

                ' Daily.
                Case RecurrencePatternFrequency.Daily

                    ' Get occurrence interval.
                    Dim occurrenceInterval As Integer
                    If Me.PatternDaysOfWeek = RecurrencePatternDaysOfWeek.All Then
                        occurrenceInterval = Me.PatternInterval
                    Else
                        occurrenceInterval = 1
                    End If

                    ' Get occurrence interval timespan.
                    Dim occurrenceIntervalTs As New TimeSpan(occurrenceInterval, 0, 0, 0)

                    ' Walk through dates.
                    While occurrence <= rangeEndDate

                        ' If all weekdays selected and occurrence falls on weekend day, increment 
                        ' occurrence and continue with next loop iterance.
                        If Me.PatternDaysOfWeek = RecurrencePatternDaysOfWeek.AllWeekdays AndAlso _
                            (occurrence.DayOfWeek = System.DayOfWeek.Saturday OrElse occurrence.DayOfWeek = System.DayOfWeek.Sunday) Then
                            occurrence = occurrence.Add(occurrenceIntervalTs)
                            Continue While
                        End If

                        ' Determine if occurrence is in range.
                        Dim occurrenceInRange As Boolean = Me.IsOccurrenceInRange(occurrence, rangeStartDate, rangeEndDate)


                        ' Increment count.
                        count += 1

                        ' If max count of appointments reached, exit. Exact occurrence start date time is 
                        ' after end of recurrence; exit.
                        If ((Me.RangeLimit = RecurrenceRangeLimit.LimitByNumberOfOccurrences) AndAlso _
                            count > Me.RangeMaxOccurrences) OrElse _
                            ((Me.RangeLimit = RecurrenceRangeLimit.LimitByDate) AndAlso occurrence > endOfRecurrence) OrElse _
                            Not Me.IsDateInMinMaxRange(occurrence) Then
                            Exit While
                        End If

                        ' If occurrence lies in range and has no variance, take it as the result.
                        If occurrenceInRange Then
                            Dim hasVariance As Boolean = Me.HasVariance(occurrence)
                            Dim isVarianceRemoved As Boolean = hasVariance AndAlso Me.Variances(occurrence).IsRemoved

                            nonVarianceAddedToList = Not isVarianceRemoved
                            If Not hasVariance Then
                                defaultReturnValue = occurrence
                            End If

                            ' If only one occurrence is needed, exit.              
                            If taskType = RecurrenceEngineTaskType.GetNextOccurrence Then
                                If nonVarianceAddedToList Then
                                    Return defaultReturnValue
                                End If
                            End If

                        End If

                        ' Add interval to occurrence.
                        occurrence = occurrence.Add(occurrenceIntervalTs)

                    End While

                    ' Weekly.
                Case RecurrencePatternFrequency.Weekly

                    ' Get occurrence interval.
                    Dim occurrenceIntervalTs As New TimeSpan(Me.PatternInterval * 7, 0, 0, 0)

                    ' Walk back from occurrence to sunday.
                    While Not occurrence.DayOfWeek = System.DayOfWeek.Sunday
                        occurrence = occurrence.AddDays(-1)
                    End While

                    ' Walk dates.
                    While occurrence <= rangeEndDate


                        If True Then

                            Dim dayIndex As Integer = 0
                            Dim exitBothLoops As Boolean = False

                            ' Loop thru days of week variable.
                            Dim i As Integer = 1
                            Do While i <= 64

                                ' Get day of week specified by daysOfWeek variable.
                                Dim dayOfWeek As System.DayOfWeek = AppointmentRecurrence.GetDayOfWeekFromRecurrencePatternDaysOfWeek(CType(i, RecurrencePatternDaysOfWeek))

                                ' Calculate the user date.
                                Dim userDate As DateTime

                                If dayIndex = 0 Then
                                    userDate = occurrence
                                Else
                                    userDate = occurrence.AddDays(dayIndex)
                                End If

                                ' If user date is after end of recurrence, exit.
                                If userDate > rangeEndDate Then
                                    exitBothLoops = True
                                    Exit Do
                                End If

                                ' Increment count.
                                dayIndex += 1

                                ' Determine if occurrence is in range.
                                Dim occurrenceInRange As Boolean = Me.IsOccurrenceInRange(userDate, rangeStartDate, rangeEndDate)


                                ' Increment count only when weekly pattern for the current iteration 
                                ' contains the day of week.
                                If (CType(Me.PatternDaysOfWeek, Integer) And i) = i Then

                                    ' If this occurrence is a date that precedes the range start, do not increment count.
                                    If userDate.Date >= Me.RangeStartDate.Date Then
                                        count += 1
                                    End If
                                End If

                                ' If max count of appointments reached, exit.
                                If (Me.RangeLimit = RecurrenceRangeLimit.LimitByNumberOfOccurrences) AndAlso count > Me.RangeMaxOccurrences Then
                                    exitBothLoops = True
                                    Exit Do
                                ElseIf (Me.RangeLimit = RecurrenceRangeLimit.LimitByDate) AndAlso userDate.Date > endOfRecurrence Then
                                    exitBothLoops = True
                                    Exit Do
                                End If

                                ' If date is beyond maximum allowed date, exit without adding appointment.
                                If Not Me.IsDateInMinMaxRange(userDate) Then
                                    exitBothLoops = True
                                    Exit Do
                                End If

                                ' If occurrence lies in range and occurrence has no variance, take it
                                ' as the result.
                                If ((CType(Me.PatternDaysOfWeek, Integer) And i) = i) Then
                                    If occurrenceInRange = True Then

                                        ' Take the occurrence if this range has no variance, or
                                        ' if variance is not marked as removed.
                                        Dim hasVariance As Boolean = Me.HasVariance(userDate)
                                        Dim isVarianceRemoved As Boolean = hasVariance AndAlso Me.Variances(userDate).IsRemoved

                                        nonVarianceAddedToList = Not isVarianceRemoved
                                        If Not hasVariance Then
                                            defaultReturnValue = userDate
                                        End If


                                        ' If only one occurrence is needed, exit.
                                        If taskType = RecurrenceEngineTaskType.GetNextOccurrence Then
                                            If nonVarianceAddedToList Then
                                                Return defaultReturnValue
                                            End If
                                        End If

                                    End If
                                End If

                                i *= 2
                            Loop

                            If exitBothLoops Then
                                Exit While
                            End If
                        End If

                        ' Add interval to occurrence.
                        occurrence = occurrence.Add(occurrenceIntervalTs)

                    End While

                    ' Monthly and Yearly.
                Case RecurrencePatternFrequency.Monthly, RecurrencePatternFrequency.Yearly

                    ' Set boolean flag to indicate whether this is a monthly or yearly pattern.
                    Dim isYearly As Boolean = Me.PatternFrequency = RecurrencePatternFrequency.Yearly

                    ' Set occurrence date to first of the month such that current month of occurrence
                    ' date does not get accidentally skipped.
                    occurrence = New DateTime(occurrence.Year, If(isYearly, 1, occurrence.Month), 1, occurrence.Hour, occurrence.Minute, 0)

                    ' Store valid months for monthly or yearly pattern in array.
                    Dim validMonths As Integer() = New Integer(11) {}
                    Dim i As Integer
                    For i = 0 To 11
                        validMonths(i) = 0
                    Next i
                    validMonths(0) = Me.RangeStartDate.Month
                    For i = 1 To 11
                        validMonths(i) = Me.RangeStartDate.Month + (Me.PatternInterval * i)
                        If validMonths(i) > 12 Then
                            If validMonths(i) Mod 12 = 0 Then
                                validMonths(i) = 12
                            Else
                                Dim wholeYears As Integer
                                wholeYears = validMonths(i) \ 12
                                validMonths(i) = validMonths(i) - (12 * wholeYears)
                            End If
                        End If
                    Next i

                    ' Walk through dates.
                    While occurrence <= rangeEndDate

                        ' Determine if occurrence month is a valid month for monthly or yearly pattern.
                        Dim monthOfOccurrenceIsValid As Boolean = False
                        If isYearly = True Then
                            monthOfOccurrenceIsValid = Me.PatternMonthOfYear = occurrence.Month
                        Else
                            For i = 0 To 11
                                If occurrence.Month = validMonths(i) Then
                                    monthOfOccurrenceIsValid = True
                                    Exit For
                                End If
                            Next i
                        End If

                        ' If month of occurrence is not a valid month, add interval to occurrence and 
                        ' continue with next loop iterance.
                        If Not monthOfOccurrenceIsValid Then
                            occurrence = If(isYearly, occurrence.AddMonths(1), occurrence.AddMonths(Me.PatternInterval))
                            Continue While
                        End If


                        ' Declare occurrence date variable.
                        Dim occurrenceDate As DateTime = occurrence

                        ' Declare variable to store day of month.
                        ' Set to specified pattern day of month or to last date of current month 
                        ' if occurrence has less days in month than specified pattern day of month.
                        Dim dayOfOccurrence As Integer = Me.PatternDayOfMonth
                        dayOfOccurrence = Math.Min(dayOfOccurrence, AppointmentRecurrence.GetTotalNumberOfDaysInMonth(occurrence))

                        ' For explicit monthly pattern, set occurrence date day of month to specified day of month.
                        If isYearly = True Then
                            occurrenceDate = New DateTime(occurrence.Year, Me.PatternMonthOfYear, dayOfOccurrence, occurrence.Hour, occurrence.Minute, 0)
                        Else
                            occurrenceDate = New DateTime(occurrence.Year, occurrence.Month, dayOfOccurrence, occurrence.Hour, occurrence.Minute, 0)
                        End If

                        ' Calculate occurrence date for calculated monthly pattern.
                        If Me.PatternType = RecurrencePatternType.Calculated Then
                            occurrenceDate = AppointmentRecurrence.GetDateByDayOfWeekAndOccurrenceOfDayInMonth(occurrence, Me.PatternDaysOfWeek, Me.PatternOccurrenceOfDayInMonth)
                        End If

                        ' Determine if the occurrence can be satisfied within the range specified by the 
                        ' start and end date of the user's view.
                        Dim occurrenceIsInRange As Boolean = Me.IsOccurrenceInRange(occurrenceDate, rangeStartDate, rangeEndDate)

                        ' Increment count.
                        If occurrenceIsInRange Then
                            count += 1
                        End If

                        ' If max count of appointments reached, exit. Occurrence date is after end of 
                        ' recurrence; exit.
                        If ((Me.RangeLimit = RecurrenceRangeLimit.LimitByNumberOfOccurrences) AndAlso count > Me.RangeMaxOccurrences) OrElse _
                            ((Me.RangeLimit = RecurrenceRangeLimit.LimitByDate) AndAlso occurrenceDate > endOfRecurrence) OrElse _
                            Not Me.IsDateInMinMaxRange(occurrenceDate) Then
                            Exit While
                        End If

                        ' If occurrence lies in range and has no variance, take it as the result.
                        If occurrenceIsInRange Then

                            ' Take the occurrence if this range has no variance, or
                            ' if variance is not marked as removed.
                            Dim hasVariance As Boolean = Me.HasVariance(occurrenceDate)
                            Dim isVarianceRemoved As Boolean = hasVariance AndAlso Me.Variances(occurrenceDate).IsRemoved

                            nonVarianceAddedToList = Not isVarianceRemoved
                            If Not hasVariance Then
                                defaultReturnValue = occurrenceDate
                            End If

                            ' If only one occurrence is needed, exit.
                            If taskType = RecurrenceEngineTaskType.GetNextOccurrence Then
                                If nonVarianceAddedToList Then
                                    Return defaultReturnValue
                                End If
                            End If

                        End If

                        ' Add interval to occurrence.
                        occurrence = If(isYearly, occurrence.AddMonths(1), occurrence.AddMonths(Me.PatternInterval))

                    End While
            End Select

            Return defaultReturnValue
        End Function

        Private Function AddAppointmentsForDateRange(ByVal list As ArrayList, _
            ByVal rangeStartDate As DateTime, ByVal rangeEndDate As DateTime, _
            ByVal task As RecurrenceEngineTaskType) As Boolean

            ' Verify task and list.
            If task = RecurrenceEngineTaskType.PopulateList AndAlso list Is Nothing Then
                Return False
            End If

            ' Remove seconds from start and end dates.
            rangeStartDate = UltraCalendarInfo.RemoveSeconds(rangeStartDate)
            rangeEndDate = UltraCalendarInfo.RemoveSeconds(rangeEndDate)

            ' Return if root appointment is null.
            If Me.RootAppointment Is Nothing Then
                Return False
            End If

            ' Switch start and end date if start date comes later in time than end date.
            If rangeStartDate > rangeEndDate Then
                Dim x As DateTime
                x = rangeStartDate
                rangeStartDate = rangeEndDate
                rangeEndDate = x
            End If

            ' If date ranges are greater than the DateTime number of ticks, DateTime variables 
            ' will overflow. Handle this here.
            If Not Me.CalendarInfo Is Nothing Then

                If rangeEndDate < Me.CalendarInfo.MinDate OrElse rangeStartDate > Me.CalendarInfo.MaxDate Then
                    Return False
                End If

            End If


            ' End of recurrence. 
            Dim rangeNoLimitEnd As DateTime
            Select Case task
                Case RecurrenceEngineTaskType.CalculateRangeEndDate
                    rangeNoLimitEnd = DateTime.MaxValue
                Case Else
                    rangeNoLimitEnd = Me.EndOfRecurrence
            End Select

            Dim endOfRecurrence As DateTime = rangeNoLimitEnd

            ' Ensure requested range intersects range of recurrence.
            If rangeEndDate < Me.RangeStartDate OrElse rangeStartDate > endOfRecurrence Then
                Return False
            End If

            ' Declare and initialize vars.
            Dim count As Integer = 0
            Dim occurrence As DateTime = Me.GetExactOccurrenceStartDateTime(Me.RangeStartDate.Date)
            Dim nonVarianceAddedToList As Boolean = False

            ' Switch pattern.
            Select Case Me.PatternFrequency

                ' Daily.
                Case RecurrencePatternFrequency.Daily

                    ' Get occurrence interval.
                    Dim occurrenceInterval As Integer
                    If Me.PatternDaysOfWeek = RecurrencePatternDaysOfWeek.All Then
                        occurrenceInterval = Me.PatternInterval
                    Else
                        occurrenceInterval = 1
                    End If

                    ' Get occurrence interval timespan.
                    Dim occurrenceIntervalTs As New TimeSpan(occurrenceInterval, 0, 0, 0)

                    ' Walk through dates.
                    While occurrence <= rangeEndDate

                        ' If all weekdays selected and occurrence falls on weekend day, increment 
                        ' occurrence and continue with next loop iterance.
                        If Me.PatternDaysOfWeek = RecurrencePatternDaysOfWeek.AllWeekdays AndAlso _
                            (occurrence.DayOfWeek = System.DayOfWeek.Saturday OrElse occurrence.DayOfWeek = System.DayOfWeek.Sunday) Then
                            occurrence = occurrence.Add(occurrenceIntervalTs)
                            Continue While
                        End If

                        ' Determine if occurrence is in range.
                        Dim occurrenceInRange As Boolean = Me.IsOccurrenceInRange(occurrence, rangeStartDate, rangeEndDate)


                        ' Increment count.
                        count += 1

                        ' If this is the occurrence for which we want to calculate the range end 
                        ' date, return true.
                        If count = Me.RangeMaxOccurrences AndAlso task = RecurrenceEngineTaskType.CalculateRangeEndDate Then
                            Me._rangeEndDate = occurrence
                            Return occurrenceInRange
                        End If

                        ' If max count of appointments reached, exit. Exact occurrence start date time is 
                        ' after end of recurrence; exit.
                        If ((Me.RangeLimit = RecurrenceRangeLimit.LimitByNumberOfOccurrences) AndAlso _
                            count > Me.RangeMaxOccurrences) OrElse _
                            ((Me.RangeLimit = RecurrenceRangeLimit.LimitByDate) AndAlso occurrence > endOfRecurrence) OrElse _
                            Not Me.IsDateInMinMaxRange(occurrence) Then
                            Exit While
                        End If

                        ' If occurrence lies in range and has no variance, add to list. If variance lies
                        ' within range and variance is not removed, add to list.
                        If occurrenceInRange Then
                            Dim hasVariance As Boolean = Me.HasVariance(occurrence)
                            Dim isVarianceRemoved As Boolean = hasVariance AndAlso Me.Variances(occurrence).IsRemoved

                            nonVarianceAddedToList = Not isVarianceRemoved
                            If Not hasVariance AndAlso Not list Is Nothing Then
                                list.Add(GetAppointmentForOccurrence(occurrence))
                            End If

                            ' If only one occurrence is needed, exit.              
                            If task = RecurrenceEngineTaskType.GetNextOccurrence Then
                                If nonVarianceAddedToList Then
                                    Return True
                                End If
                            End If

                            ' If we only wanted one occurrence, and it got added
                            ' to the list, then exit the loop.
                            If task = RecurrenceEngineTaskType.QueryHasActivity Then
                                If nonVarianceAddedToList Then
                                    Return True
                                End If
                            End If

                        End If

                        ' Add interval to occurrence.
                        occurrence = occurrence.Add(occurrenceIntervalTs)

                    End While

                    ' Weekly.
                Case RecurrencePatternFrequency.Weekly

                    ' Get occurrence interval.
                    Dim occurrenceIntervalTs As New TimeSpan(Me.PatternInterval * 7, 0, 0, 0)

                    ' Walk back from occurrence to sunday.
                    While Not occurrence.DayOfWeek = System.DayOfWeek.Sunday
                        occurrence = occurrence.AddDays(-1)
                    End While

                    ' Walk dates.
                    While occurrence <= rangeEndDate


                        If True Then

                            Dim dayIndex As Integer = 0
                            Dim exitBothLoops As Boolean = False

                            ' Loop thru days of week variable.
                            Dim i As Integer = 1
                            Do While i <= 64

                                ' Get day of week specified by daysOfWeek variable.
                                Dim dayOfWeek As System.DayOfWeek = AppointmentRecurrence.GetDayOfWeekFromRecurrencePatternDaysOfWeek(CType(i, RecurrencePatternDaysOfWeek))

                                ' Calculate the user date.
                                Dim userDate As DateTime

                                If dayIndex = 0 Then
                                    userDate = occurrence
                                Else
                                    userDate = occurrence.AddDays(dayIndex)
                                End If

                                ' If user date is after end of recurrence, exit.
                                If userDate > rangeEndDate Then
                                    exitBothLoops = True
                                    Exit Do
                                End If

                                ' Increment count.
                                dayIndex += 1

                                ' Determine if occurrence is in range.
                                Dim occurrenceInRange As Boolean = Me.IsOccurrenceInRange(userDate, rangeStartDate, rangeEndDate)


                                ' Increment count only when weekly pattern for the current iteration 
                                ' contains the day of week.
                                If (CType(Me.PatternDaysOfWeek, Integer) And i) = i Then

                                    ' If this occurrence is a date that precedes the range start, do not increment count.
                                    If userDate.Date >= Me.RangeStartDate.Date Then
                                        count += 1
                                    End If
                                End If

                                ' If this is the occurrence for which we want to calculate the range end 
                                ' date, return true.
                                If count = Me.RangeMaxOccurrences AndAlso task = RecurrenceEngineTaskType.CalculateRangeEndDate Then
                                    Me._rangeEndDate = userDate
                                    Return occurrenceInRange
                                End If

                                ' If max count of appointments reached, exit.
                                If (Me.RangeLimit = RecurrenceRangeLimit.LimitByNumberOfOccurrences) AndAlso count > Me.RangeMaxOccurrences Then
                                    exitBothLoops = True
                                    Exit Do
                                ElseIf (Me.RangeLimit = RecurrenceRangeLimit.LimitByDate) AndAlso userDate.Date > endOfRecurrence Then
                                    exitBothLoops = True
                                    Exit Do
                                End If

                                ' If date is beyond maximum allowed date, exit without adding appointment.
                                If Not Me.IsDateInMinMaxRange(userDate) Then
                                    exitBothLoops = True
                                    Exit Do
                                End If

                                ' If occurrence lies in range and occurrence has no variance, add to 
                                ' list. If variance lies within range and is not removed, add to list.
                                If ((CType(Me.PatternDaysOfWeek, Integer) And i) = i) Then
                                    If occurrenceInRange = True Then

                                        ' Add appointment if this range has no variance, or
                                        ' if variance is not marked as removed.
                                        Dim hasVariance As Boolean = Me.HasVariance(userDate)
                                        Dim isVarianceRemoved As Boolean = hasVariance AndAlso Me.Variances(userDate).IsRemoved

                                        nonVarianceAddedToList = Not isVarianceRemoved
                                        If Not hasVariance AndAlso Not list Is Nothing Then
                                            list.Add(GetAppointmentForOccurrence(userDate))
                                        End If


                                        ' If only one occurrence is needed, exit.
                                        If task = RecurrenceEngineTaskType.GetNextOccurrence Then
                                            If nonVarianceAddedToList Then
                                                Return True
                                            End If
                                        End If


                                        ' If we only wanted one occurrence, and it got added
                                        ' to the list, then exit the loop.
                                        If task = RecurrenceEngineTaskType.QueryHasActivity Then
                                            If nonVarianceAddedToList Then
                                                Return True
                                            End If
                                        End If

                                    End If
                                End If

                                i *= 2
                            Loop

                            If exitBothLoops Then
                                Exit While
                            End If
                        End If

                        ' Add interval to occurrence.
                        occurrence = occurrence.Add(occurrenceIntervalTs)

                    End While

                    ' Monthly and Yearly.
                Case RecurrencePatternFrequency.Monthly, RecurrencePatternFrequency.Yearly

                    ' Set boolean flag to indicate whether this is a monthly or yearly pattern.
                    Dim isYearly As Boolean = Me.PatternFrequency = RecurrencePatternFrequency.Yearly

                    ' Set occurrence date to first of the month such that current month of occurrence
                    ' date does not get accidentally skipped.
                    occurrence = New DateTime(occurrence.Year, If(isYearly, 1, occurrence.Month), 1, occurrence.Hour, occurrence.Minute, 0)

                    ' Store valid months for monthly or yearly pattern in array.
                    Dim validMonths As Integer() = New Integer(11) {}
                    Dim i As Integer
                    For i = 0 To 11
                        validMonths(i) = 0
                    Next i
                    validMonths(0) = Me.RangeStartDate.Month
                    For i = 1 To 11
                        validMonths(i) = Me.RangeStartDate.Month + (Me.PatternInterval * i)
                        If validMonths(i) > 12 Then
                            If validMonths(i) Mod 12 = 0 Then
                                validMonths(i) = 12
                            Else
                                Dim wholeYears As Integer
                                wholeYears = validMonths(i) \ 12
                                validMonths(i) = validMonths(i) - (12 * wholeYears)
                            End If
                        End If
                    Next i

                    ' Walk through dates.
                    While occurrence <= rangeEndDate

                        ' Determine if occurrence month is a valid month for monthly or yearly pattern.
                        Dim monthOfOccurrenceIsValid As Boolean = False
                        If isYearly = True Then
                            monthOfOccurrenceIsValid = Me.PatternMonthOfYear = occurrence.Month
                        Else
                            For i = 0 To 11
                                If occurrence.Month = validMonths(i) Then
                                    monthOfOccurrenceIsValid = True
                                    Exit For
                                End If
                            Next i
                        End If

                        ' If month of occurrence is not a valid month, add interval to occurrence and 
                        ' continue with next loop iterance.
                        If Not monthOfOccurrenceIsValid Then
                            occurrence = If(isYearly, occurrence.AddMonths(1), occurrence.AddMonths(Me.PatternInterval))
                            Continue While
                        End If


                        ' Declare occurrence date variable.
                        Dim occurrenceDate As DateTime = occurrence

                        ' Declare variable to store day of month.
                        ' Set to specified pattern day of month or to last date of current month 
                        ' if occurrence has less days in month than specified pattern day of month.
                        Dim dayOfOccurrence As Integer = Me.PatternDayOfMonth
                        dayOfOccurrence = Math.Min(dayOfOccurrence, AppointmentRecurrence.GetTotalNumberOfDaysInMonth(occurrence))

                        ' For explicit monthly pattern, set occurrence date day of month to specified day of month.
                        If isYearly = True Then
                            occurrenceDate = New DateTime(occurrence.Year, Me.PatternMonthOfYear, dayOfOccurrence, occurrence.Hour, occurrence.Minute, 0)
                        Else
                            occurrenceDate = New DateTime(occurrence.Year, occurrence.Month, dayOfOccurrence, occurrence.Hour, occurrence.Minute, 0)
                        End If

                        ' Calculate occurrence date for calculated monthly pattern.
                        If Me.PatternType = RecurrencePatternType.Calculated Then
                            occurrenceDate = AppointmentRecurrence.GetDateByDayOfWeekAndOccurrenceOfDayInMonth(occurrence, Me.PatternDaysOfWeek, Me.PatternOccurrenceOfDayInMonth)
                        End If

                        ' Determine if the occurrence can be satisfied within the range specified by the 
                        ' start and end date of the user's view.
                        Dim occurrenceIsInRange As Boolean = Me.IsOccurrenceInRange(occurrenceDate, rangeStartDate, rangeEndDate)

                        ' Increment count.
                        If occurrenceDate.Date >= Me.RangeStartDate.Date Then
                            count += 1
                        End If

                        ' If this is the occurrence for which we want to calculate the range end 
                        ' date, return true.
                        If count = Me.RangeMaxOccurrences AndAlso task = RecurrenceEngineTaskType.CalculateRangeEndDate Then
                            Me._rangeEndDate = occurrenceDate
                            Return occurrenceIsInRange
                        End If

                        ' If max count of appointments reached, exit. Occurrence date is after end of 
                        ' recurrence; exit.
                        If ((Me.RangeLimit = RecurrenceRangeLimit.LimitByNumberOfOccurrences) AndAlso count > Me.RangeMaxOccurrences) OrElse _
                            ((Me.RangeLimit = RecurrenceRangeLimit.LimitByDate) AndAlso occurrenceDate > endOfRecurrence) OrElse _
                            Not Me.IsDateInMinMaxRange(occurrenceDate) Then
                            Exit While
                        End If

                        ' If occurrence lies in range and has no variance, add to list. If variance lies
                        ' within range and variance is not removed, add to list.
                        If occurrenceIsInRange Then

                            ' Add appointment if this range has no variance, or
                            ' if variance is not marked as removed.
                            Dim hasVariance As Boolean = Me.HasVariance(occurrenceDate)
                            Dim isVarianceRemoved As Boolean = hasVariance AndAlso Me.Variances(occurrenceDate).IsRemoved

                            nonVarianceAddedToList = Not isVarianceRemoved
                            If Not hasVariance AndAlso Not list Is Nothing Then
                                list.Add(GetAppointmentForOccurrence(occurrenceDate))
                            End If

                            ' If only one occurrence is needed, exit.
                            If task = RecurrenceEngineTaskType.GetNextOccurrence Then
                                If nonVarianceAddedToList Then
                                    Return True
                                End If
                            End If

                            ' If we only wanted one occurrence, and it got added
                            ' to the list, then exit the loop.
                            If task = RecurrenceEngineTaskType.QueryHasActivity Then
                                If nonVarianceAddedToList Then
                                    Return True
                                End If
                            End If

                        End If

                        ' Add interval to occurrence.
                        occurrence = If(isYearly, occurrence.AddMonths(1), occurrence.AddMonths(Me.PatternInterval))

                    End While
            End Select

            If task = RecurrenceEngineTaskType.CalculateRangeEndDate AndAlso _
                Not Me.CalendarInfo Is Nothing Then

                'we must ensure that the results of our attempt to calculate a range end date
                'when a range of occurrences is chosen is within the bounds of the calendar
                'info. Sometimes we are looking for occurrences of dates outside of our calendar
                'info's scope. That's when we should set the generated rangeend date to the
                'maxDate of the calendarInfo.
                If Me._rangeEndDate < Me.CalendarInfo.MinDate OrElse Me._rangeEndDate > Me.CalendarInfo.MaxDate Then
                    Me._rangeEndDate = Me.CalendarInfo.MaxDate
                End If
            End If

            ' Return indicating whether non-variance was added to list.
            Return nonVarianceAddedToList
        End Function

        Private Function HasVariance(ByVal [date] As DateTime) As Boolean
            Return Not Me.Variances([date]) Is Nothing
        End Function

        Private Function IsDateInMinMaxRange(ByVal [date] As DateTime) As Boolean
            If Me.RootAppointment Is Nothing Then
                Return True
            End If

            ' Return if case does not apply.
            If Not Me.CalendarInfo Is Nothing Then

                If [date] < Me.CalendarInfo.MinDate OrElse [date] > Me.CalendarInfo.MaxDate Then
                    Return False
                End If

            End If

            Return True
        End Function

        Private Function GetAppointmentForOccurrence(ByVal [date] As DateTime) As Appointment
            ' Check root appointment.
            If Me.RootAppointment Is Nothing Then
                Return Nothing
            End If

            ' Declare and initialize local appointment var.
            Dim appt As Appointment = Nothing

            ' Check if occurrence is variance.
            If Me.Variances.Count > 0 Then
                appt = Me.Variances([date])
            End If

            ' If occurrence is not a variance, create a clone of the root appointment. 
            If appt Is Nothing Then
                appt = Me.RootAppointment.Clone(False, False)

                ' Initialize occurrence start and end days.
                Dim occurrenceStartDateTime As New DateTime( _
                    [date].Year, [date].Month, [date].Day, _
                    Me.OccurrenceStartTime.Hour, Me.OccurrenceStartTime.Minute, 0, 0)

                Dim occurrenceTimeSpan As TimeSpan = Me.OccurrenceDuration

                ' An all day event starting at midnight ends one minute before the next day.
                If Me._rootAppointment.AllDayEvent AndAlso Me._occurrenceStartTime.Hour = 0 AndAlso Me._occurrenceStartTime.Minute = 0 Then
                    occurrenceTimeSpan = occurrenceTimeSpan.Subtract(New TimeSpan(0, 1, 0))
                End If

                ' Initialize occurrence end date.
                Dim occurrenceEndDateTime As DateTime = occurrenceStartDateTime.Add(occurrenceTimeSpan)

                ' Set appointment start and end date.
                appt.SetDateProperties(occurrenceStartDateTime, occurrenceEndDateTime, True)

                ' Set appointment variances version to pattern variance version.
                appt.VariancesVersion = Me.VariancesVersion

                ' Set recurring appointment root.
                appt.SetRecurringAppointmentRoot(Me.RootAppointment)

            End If

            ' Return appt.
            Return appt
        End Function

        Friend Sub BumpVariancesVersion()
            Me._variancesVersion += 1
        End Sub

        Friend Function Clone() As AppointmentRecurrence
            Dim recurrence As New AppointmentRecurrence
            recurrence.InitializeFrom(Me, True)

            Return recurrence
        End Function

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never), _
        Browsable(False)> _
        Public Sub InitializeFrom(ByVal source As AppointmentRecurrence, ByVal includeRootAppointment As Boolean)
            Me._occurrenceStartTime = source.OccurrenceStartTime
            Me._occurrenceDuration = source.OccurrenceDuration

            Me._patternDayOfMonth = source.PatternDayOfMonth
            Me._patternDaysOfWeek = source.PatternDaysOfWeek
            Me._patternFrequency = source.PatternFrequency
            Me._patternInterval = source.PatternInterval
            Me._patternMonthOfYear = source.PatternMonthOfYear
            Me._patternOccurrenceOfDayInMonth = source.PatternOccurrenceOfDayInMonth

            Me._patternType = source.PatternType

            Me._rangeEndDate = source.RangeEndDate
            Me._rangeLimit = source.RangeLimit
            Me._rangeMaxOccurrences = source.RangeMaxOccurrences
            Me._rangeStartDate = source.RangeStartDate


            Me._id = source.Id

            If includeRootAppointment Then
                Me._rootAppointment = source.RootAppointment
            End If

            Me.VerifyRootAppointmentTimes()

            Me.isClone = True
        End Sub

        Friend Function IsSameAs(ByVal recurrence As AppointmentRecurrence) As Boolean
            If recurrence Is Nothing Then
                Return False
            End If

            Return _
                Me.OccurrenceStartTime = recurrence.OccurrenceStartTime AndAlso _
                Me.OccurrenceDuration = recurrence.OccurrenceDuration AndAlso _
                Me.PatternDayOfMonth = recurrence.PatternDayOfMonth AndAlso _
                Me.PatternDaysOfWeek = recurrence.PatternDaysOfWeek AndAlso _
                Me.PatternFrequency = recurrence.PatternFrequency AndAlso _
                Me.PatternInterval = recurrence.PatternInterval AndAlso _
                Me.PatternMonthOfYear = recurrence.PatternMonthOfYear AndAlso _
                Me.PatternOccurrenceOfDayInMonth = recurrence.PatternOccurrenceOfDayInMonth AndAlso _
                Me.PatternType = recurrence.PatternType AndAlso _
                Me.RangeEndDate = recurrence.RangeEndDate AndAlso _
                Me.RangeLimit = recurrence.RangeLimit AndAlso _
                Me.RangeMaxOccurrences = recurrence.RangeMaxOccurrences AndAlso _
                Me.RangeStartDate = recurrence.RangeStartDate
        End Function

        Private Function IsOccurrenceInRange(ByVal occurrenceDate As DateTime, _
            ByVal rangeStart As DateTime, ByVal rangeEnd As DateTime) As Boolean

            ' Return false if occurrence date is less than range start date.
            If occurrenceDate.Date < Me._rangeStartDate.Date Then
                Return False
            End If

            ' Initialize occurrence start and occurrence end date.
            Dim occurrenceStartDateTime As DateTime = Me.GetExactOccurrenceStartDateTime(occurrenceDate)
            Dim occurrenceEndDateTime As DateTime = occurrenceStartDateTime.Add(Me._occurrenceDuration)

            ' If this is an all day event and the incoming date is an all day 
            ' event, then subtract a minute from the occurrence end date/time.
            If Not Me._rootAppointment Is Nothing Then

                If Me._rootAppointment.AllDayEvent AndAlso _
                    occurrenceStartDateTime.Hour = 0 AndAlso _
                    occurrenceStartDateTime.Minute = 0 AndAlso _
                    Me._occurrenceDuration.TotalDays >= 1 Then
                    occurrenceEndDateTime = occurrenceEndDateTime.Subtract(New TimeSpan(0, 1, 0))
                End If

            End If

            ' Return whether occurrence is in range.
            Return UltraCalendarInfo.DoDateRangesIntersect(occurrenceStartDateTime, _
                occurrenceEndDateTime, rangeStart, rangeEnd)
        End Function

        Private Function GetExactOccurrenceStartDateTime( _
            ByVal occurrenceDate As DateTime) As DateTime

            Return New DateTime( _
                occurrenceDate.Year, occurrenceDate.Month, occurrenceDate.Day, _
                Me._occurrenceStartTime.Hour, Me._occurrenceStartTime.Minute, 0)
        End Function

        Private Function GetExactOccurrenceEndDateTime( _
        ByVal occurrenceDate As DateTime) As DateTime
            Return Me.GetExactOccurrenceStartDateTime(occurrenceDate).Add(Me._occurrenceDuration)
        End Function

        Private Sub VerifyRangeEndDate()
            Me.VerifyRangeEndDate(False)
        End Sub

#Region "VerifyRangeEndDate"

        Private Sub VerifyRangeEndDate(ByVal ignoreRangeLimit As Boolean)
            ' Recalculate the range end date unless it is set explicitly.
            If Me._rangeLimit <> RecurrenceRangeLimit.LimitByDate OrElse ignoreRangeLimit Then
                Call AddAppointmentsForDateRange(Nothing, Me.RangeStartDate, DateTime.MaxValue, RecurrenceEngineTaskType.CalculateRangeEndDate)
            End If
        End Sub

#End Region ' VerifyRangeEndDate

        Private Sub VerifyRootAppointmentTimes()
            If Me._rootAppointment Is Nothing Then
                Return
            End If

            If Me._rangeStartDate = DateTime.MinValue Then
                Return
            End If

            Dim apptStartDateTime As DateTime = New DateTime( _
                Me._rangeStartDate.Year, Me._rangeStartDate.Month, Me._rangeStartDate.Day, _
                Me.OccurrenceStartTime.Hour, Me.OccurrenceStartTime.Minute, 0)

            Dim apptEndDateTime As DateTime = apptStartDateTime.Add(Me.OccurrenceDuration)
            Me._rootAppointment.SetDateProperties(apptStartDateTime, apptEndDateTime, False)
        End Sub

        Friend Function GetNextNonVarianceOccurrence(ByVal rangeStart As DateTime) As Appointment
            If rangeStart < Me.RangeStartDate OrElse rangeStart > Me.EndOfRecurrence Then
                Return Nothing
            End If

            Dim nonVariances As ArrayList = New ArrayList(1) ' One occurence
            Me.AddAppointmentsForDateRange(nonVariances, rangeStart, DateTime.MaxValue, RecurrenceEngineTaskType.GetNextOccurrence)

            If nonVariances.Count = 0 Then
                Return Nothing
            End If

            Dim appt As Appointment = TryCast(nonVariances(0), Appointment)

            Return appt

        End Function

        Friend Function HasConflicts(<System.Runtime.InteropServices.Out()> ByRef conflicts As Integer) As Boolean
            conflicts = 0

            ' Return if root appt is null or calendar info is null
            If Me._rootAppointment Is Nothing OrElse Me._rootAppointment.CalendarInfo Is Nothing Then
                Return False
            End If

            Dim startRange As DateTime = Me.RangeStartDate
            Dim endRange As DateTime = Me.RangeStartDate.AddYears(1)

            Dim calendarInfo As UltraCalendarInfo = Me._rootAppointment.CalendarInfo
            Dim owner As Owner = Me._rootAppointment.Owner

            Dim isNoLimit As Boolean = Me.RangeLimit = RecurrenceRangeLimit.NoLimit

            Dim appts As AppointmentsSubsetCollection = calendarInfo.GetAppointmentsInRange(startRange, endRange, owner)

            ' Loop thru appointments.
            Dim i As Integer
            For i = 0 To appts.Count - 1
                Dim appt As Appointment = appts(i)

                If Not appt.RecurringAppointmentRoot Is Me._rootAppointment AndAlso Me.DoesDateRangeHaveActivity(appt.StartDateTime, appt.EndDateTime) Then
                    conflicts += 1

                    ' A pattern without limit reports the conflict without a count.
                    If isNoLimit Then
                        conflicts = 0
                        Return True
                    End If

                End If
            Next

            If conflicts > 0 Then
                Return True
            Else
                Return False
            End If

        End Function

#End Region ' Friend Methods

#Region "Friend Static Methods"

#Region "GetRecurrencePatternDaysOfWeekFromDayOfWeek"

        Public Shared Function GetRecurrencePatternDaysOfWeekFromDayOfWeek( _
            ByVal dayOfWeek As System.DayOfWeek) As RecurrencePatternDaysOfWeek

            Dim dayOfWeekInt As Integer = CType(dayOfWeek, Integer)
            Dim daysOfWeekInt As Integer = CType(Math.Pow(2, dayOfWeekInt), Integer)

            Return CType(daysOfWeekInt, RecurrencePatternDaysOfWeek)
        End Function

#End Region ' GetRecurrencePatternDaysOfWeekFromDayOfWeek

#Region "GetDayOfWeekFromRecurrencePatternDaysOfWeek"

        Friend Shared Function GetDayOfWeekFromRecurrencePatternDaysOfWeek( _
            ByVal daysOfWeek As RecurrencePatternDaysOfWeek) As System.DayOfWeek
            Select Case daysOfWeek
                Case RecurrencePatternDaysOfWeek.Sunday
                    Return System.DayOfWeek.Sunday
                Case RecurrencePatternDaysOfWeek.Monday
                    Return System.DayOfWeek.Monday
                Case RecurrencePatternDaysOfWeek.Tuesday
                    Return System.DayOfWeek.Tuesday
                Case RecurrencePatternDaysOfWeek.Wednesday
                    Return System.DayOfWeek.Wednesday
                Case RecurrencePatternDaysOfWeek.Thursday
                    Return System.DayOfWeek.Thursday
                Case RecurrencePatternDaysOfWeek.Friday
                    Return System.DayOfWeek.Friday
                Case RecurrencePatternDaysOfWeek.Saturday
                    Return System.DayOfWeek.Saturday
            End Select

            Return System.DayOfWeek.Sunday

        End Function

#End Region ' GetDayOfWeekFromRecurrencePatternDaysOfWeek


#Region "GetOccurrenceOfDayInMonth"

        Friend Shared Function GetOccurrenceOfDayInMonth( _
            ByVal [date] As DateTime) As RecurrencePatternOccurrenceOfDayInMonth

            Dim i As Integer

            ' Get date of first occurrence of the day in month.
            Dim firstOccurrenceOfDayInMonthDate As DateTime = _
                New DateTime([date].Year, [date].Month, 1, 0, 0, 0)

            For i = 1 To 7
                If firstOccurrenceOfDayInMonthDate.DayOfWeek = [date].DayOfWeek Then
                    Exit For
                End If

                firstOccurrenceOfDayInMonthDate = firstOccurrenceOfDayInMonthDate.AddDays(1)
            Next i

            ' Return first if day is first occurrence of the day in month.
            If firstOccurrenceOfDayInMonthDate.Date = [date].Date Then
                Return RecurrencePatternOccurrenceOfDayInMonth.First
            End If

            ' Return second if day is second occurrence of the day in month.
            Dim secondOccurrenceOfDayInMonthDate As DateTime = _
                firstOccurrenceOfDayInMonthDate.Date.AddDays(7)

            If secondOccurrenceOfDayInMonthDate.Month <> [date].Month Then
                Return RecurrencePatternOccurrenceOfDayInMonth.Last
            End If

            If secondOccurrenceOfDayInMonthDate = [date].Date Then
                Return RecurrencePatternOccurrenceOfDayInMonth.Second
            End If

            ' Get date of third occurrence of the day in month and return third if day is third 
            ' occurrence of the day in month.
            Dim thirdOccurrenceOfDayInMonthDate As DateTime = _
                firstOccurrenceOfDayInMonthDate.Date.AddDays(14)

            If thirdOccurrenceOfDayInMonthDate.Month <> [date].Month Then
                Return RecurrencePatternOccurrenceOfDayInMonth.Last
            End If

            If thirdOccurrenceOfDayInMonthDate = [date].Date Then
                Return RecurrencePatternOccurrenceOfDayInMonth.Third
            End If


            ' Get date of fourth occurrence of the day in month and return fourth if day is 
            ' fourth occurrence of the day in month.
            Dim fourthOccurrenceOfDayInMonthDate As DateTime = _
                firstOccurrenceOfDayInMonthDate.Date.AddDays(21)

            If fourthOccurrenceOfDayInMonthDate.Month <> [date].Month Then
                Return RecurrencePatternOccurrenceOfDayInMonth.Last
            End If

            If fourthOccurrenceOfDayInMonthDate = [date].Date Then
                Return RecurrencePatternOccurrenceOfDayInMonth.Fourth
            End If


            ' Return last occurrence of the day in month.
            Return RecurrencePatternOccurrenceOfDayInMonth.Last
        End Function

#End Region ' GetOccurrenceOfDayInMonth

#Region "GetShortestDurationFromDaysOfWeek"

        Friend Shared Function GetShortestDurationFromDaysOfWeek( _
            ByVal daysOfWeek As RecurrencePatternDaysOfWeek) As TimeSpan

            ' Store occurrences within two weeks in array.
            ' Use two weeks as to also catch up items on the first week (days of week are selected later in array).
            Dim occurrences As Boolean() = New Boolean(13) {}
            Dim j As Integer
            For j = 0 To 13
                occurrences(j) = False
            Next j

            ' Store occurrences within one week in array.
            ' Store the choosen days of week for the first week.
            Dim i As Integer
            For i = 0 To 6
                Dim dayInt As Integer = _
                    CType(Math.Pow(2, i), Integer)

                occurrences(i) = (CType(daysOfWeek, Integer) And dayInt) = dayInt
            Next i

            ' Double the days of week from the first week as to also catch up items on second week
            ' such that for example with two day occurrences on 1/1 and 1/7, the shortest duration 
            ' is calculated not between the later 1/7 and the first of the days of week in the following
            ' week but as 6 days between the two.
            For j = 7 To 13
                occurrences(j) = occurrences(j - 7)
            Next j


            ' Loop from sunday to saturday to calculate duration count to day of week count value.
            Dim dayFromInt As Integer = -1
            Dim shortest As Integer = 7
            For j = 0 To 13
                If occurrences(j) = True Then

                    If occurrences(j) = True AndAlso dayFromInt = -1 Then
                        dayFromInt = j

                    ElseIf occurrences(j) = True AndAlso dayFromInt >= 0 Then
                        Dim dayToInt As Integer = j
                        Dim duration As Integer = dayToInt - dayFromInt

                        shortest = Math.Min(shortest, duration)

                        dayFromInt = j
                    End If
                End If
            Next j
            Return New TimeSpan(shortest, 0, 0, 0)
        End Function

#End Region ' GetShortestDurationFromDaysOfWeek

#Region "GetDateByDayOfWeekAndOccurrenceOfDayInMonth"

        Friend Shared Function GetDateByDayOfWeekAndOccurrenceOfDayInMonth( _
            ByVal initialDate As DateTime, _
            ByVal daysOfWeek As RecurrencePatternDaysOfWeek, _
            ByVal occurrence As RecurrencePatternOccurrenceOfDayInMonth) As DateTime

            ' Get total number of days of months.
            Dim daysOfMonths As Integer = AppointmentRecurrence.GetTotalNumberOfDaysInMonth(initialDate)

            ' Create date from initial date.
            Dim date_ As New DateTime(initialDate.Year, initialDate.Month, 1)

            ' If occurrence is set to last, loop from last day of month to first day of month.
            If occurrence <> RecurrencePatternOccurrenceOfDayInMonth.Last Then

                ' If recurrence is specified by day(s) of week, loop from start date over total 
                ' number of days of month.
                ' Return when recurrence day equals day of week.
                If (daysOfWeek <> RecurrencePatternDaysOfWeek.All) AndAlso _
                    (daysOfWeek <> RecurrencePatternDaysOfWeek.None) AndAlso _
                    (daysOfWeek <> RecurrencePatternDaysOfWeek.AllWeekdays) AndAlso _
                    (daysOfWeek <> RecurrencePatternDaysOfWeek.AllWeekendDays) Then

                    ' Get day of week.
                    Dim dayOfWeek As System.DayOfWeek = _
                        AppointmentRecurrence.GetDayOfWeekFromRecurrencePatternDaysOfWeek(daysOfWeek)

                    ' Loop from first to last day.
                    Dim i As Integer = 1
                    While i <= daysOfMonths

                        ' If day of week equals day of week of pattern -and occurrence equals occurrence of 
                        ' pattern, return date. Add one day to date otherwise.
                        If date_.DayOfWeek = dayOfWeek AndAlso _
                            AppointmentRecurrence.GetOccurrenceOfDayInMonth(date_) = occurrence Then
                            Return date_
                        Else
                            date_ = date_.AddDays(1)
                        End If
                        i += 1

                    End While


                    ' If recurrence is not specified by days of week or not specified by day, return initial date 
                    ' on first occurrence.
                ElseIf (daysOfWeek = RecurrencePatternDaysOfWeek.All) OrElse _
                    (daysOfWeek = RecurrencePatternDaysOfWeek.None) Then

                    ' Declare index var.
                    Dim i As Integer = 1

                    ' Return date on first occurrence.
                    Select Case occurrence
                        Case RecurrencePatternOccurrenceOfDayInMonth.First, _
                            RecurrencePatternOccurrenceOfDayInMonth.Second, _
                            RecurrencePatternOccurrenceOfDayInMonth.Third, _
                            RecurrencePatternOccurrenceOfDayInMonth.Fourth
                            i = CInt(occurrence)
                    End Select
                    Return New DateTime(initialDate.Year, initialDate.Month, i)
                Else
                    If (daysOfWeek = RecurrencePatternDaysOfWeek.AllWeekdays) OrElse (daysOfWeek = RecurrencePatternDaysOfWeek.AllWeekendDays) Then
                        ' Declare occurrence count var.
                        Dim dayOccurrenceCount As Integer = 0

                        ' Loop from first to last day of month.
                        Dim i As Integer
                        For i = 1 To daysOfMonths
                            ' Set exit flag.
                            Dim exit_ As Boolean = False

                            ' For RecurrencePatternDaysOfWeek.AllWeekdays, only increment
                            ' the day occurrence counter when the current day of month
                            ' is not a weekend day (Sunday or Saturday).
                            If daysOfWeek = RecurrencePatternDaysOfWeek.AllWeekdays Then
                                If date_.DayOfWeek = System.DayOfWeek.Saturday OrElse date_.DayOfWeek = System.DayOfWeek.Sunday Then
                                    exit_ = True
                                End If
                            End If

                            ' For RecurrencePatternDaysOfWeek.AllWeekendDays, only increment
                            ' the day occurrence counter when the current day of month
                            ' is a weekend day (Sunday or Saturday).
                            If daysOfWeek = RecurrencePatternDaysOfWeek.AllWeekendDays Then
                                If date_.DayOfWeek <> System.DayOfWeek.Saturday AndAlso date_.DayOfWeek <> System.DayOfWeek.Sunday Then
                                    exit_ = True
                                End If
                            End If

                            ' Increment day occurrence count var and check whether day occurrence count 
                            ' equals the corresponded pattern occurrence i.e. if the day occurrence 
                            ' counter is equal with the specified pattern occurrence, i.e. if the 
                            ' user selected the 2nd weekday occurrence, if the day occurrence counter 
                            ' is incrameted to 2.
                            If Not exit_ Then
                                dayOccurrenceCount += 1
                            End If

                            ' If day occurrence count equals occurrence pattern, return date where
                            ' occurrence happens. Add one day to date otherwise.
                            If dayOccurrenceCount = CInt(occurrence) Then
                                Return date_
                            Else
                                date_ = date_.AddDays(1)
                            End If

                        Next i

                    End If
                End If

                ' If recurrence is last, find the last matching day of the month.
            Else

                ' If recurrence is last and recurrence is All, return date as last day of month.
                If daysOfWeek = RecurrencePatternDaysOfWeek.All Then
                    Return New DateTime(initialDate.Year, initialDate.Month, daysOfMonths)
                End If


                ' If recurrence is last and recurrence is AllWeekendDays or AllWeekdays,
                ' loop from last day of month to first day of month.
                ' Return date when occurs on weekday or weekend day.
                If daysOfWeek = RecurrencePatternDaysOfWeek.AllWeekendDays OrElse daysOfWeek = RecurrencePatternDaysOfWeek.AllWeekdays Then
                    Dim i As Integer

                    For i = daysOfMonths To 1 Step -1
                        date_ = New DateTime(initialDate.Year, initialDate.Month, i)

                        If daysOfWeek = RecurrencePatternDaysOfWeek.AllWeekendDays Then
                            If date_.DayOfWeek = System.DayOfWeek.Sunday OrElse date_.DayOfWeek = System.DayOfWeek.Saturday Then
                                Return date_
                            End If

                        Else
                            If date_.DayOfWeek <> System.DayOfWeek.Sunday AndAlso date_.DayOfWeek <> System.DayOfWeek.Saturday Then
                                Return date_
                            End If
                        End If

                    Next i

                    ' If recurrence is specified by days of week, loop from last day of month to 
                    ' first day of month.
                    ' Return date when day of week equals pattern day of week.
                Else

                    ' Declare day of week.
                    Dim j As Integer
                    For j = daysOfMonths To 1 Step -1

                        ' Set date to day count in loop.
                        date_ = New DateTime(initialDate.Year, initialDate.Month, j)
                        Dim dayOfWeek As System.DayOfWeek = AppointmentRecurrence.GetDayOfWeekFromRecurrencePatternDaysOfWeek(daysOfWeek)

                        ' Return date when occurrence equals pattern occurrence.
                        If date_.DayOfWeek = dayOfWeek Then
                            Return date_
                        End If
                    Next j

                End If
            End If

            ' Return date itself.
            Return initialDate
        End Function

#End Region ' GetDateByDayOfWeekAndOccurrenceOfDayInMonth

#Region "GetTotalNumberOfDaysInMonth"

        Friend Shared Function GetTotalNumberOfDaysInMonth(ByVal [date] As DateTime) As Integer
            Dim gregCalendar As New GregorianCalendar()
            Return gregCalendar.GetDaysInMonth([date].Year, [date].Month)
        End Function

#End Region ' GetTotalNumberOfDaysInMonth

#Region "Friend Static Properties"

#Region "DaysOfWeek"

        Friend Shared ReadOnly Property DaysOfWeek() As String()
            Get
                Return System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames
            End Get
        End Property

#End Region ' DaysOfWeek

#Region "MonthNames"

        Friend Shared ReadOnly Property MonthsOfYear() As String()
            Get
                Dim months(11) As String

                Dim monthNames As String() = CultureInfo.CurrentCulture.DateTimeFormat.MonthNames
                Dim i As Integer
                For i = 0 To 11
                    months(i) = monthNames(i)
                Next

                Return months
            End Get
        End Property

#End Region ' MonthNames

#End Region ' Friend Static Properties

#End Region ' Friend Static Methods

#Region "Private Static Methods"

#Region "FormatTimeSpan"

        Friend Shared Function FormatTimeSpan(ByVal timeSpan As TimeSpan, ByVal encloseInParentheses As Boolean) As String
            Dim minutes As Double = timeSpan.TotalMinutes
            Dim hours As Double = Math.Abs(timeSpan.TotalHours)
            Dim days As Double = Math.Abs(timeSpan.TotalDays)
            Dim weeks As Double = Math.Abs(days / 7)
            Dim months As Double = Math.Abs(days / 30)
            Dim decSep As String = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator

            If minutes = 0 Then

                If Not encloseInParentheses Then
                    Return SR.GetString("LOC_ZeroMinutes")
                Else
                    Return String.Format("({0})", SR.GetString("LOC_ZeroMinutes"))
                End If

            End If

            Dim format As String = "f0"
            Dim duration As String = String.Empty

            If IsFormattable(months, format) Then
                duration = If(months > 1.0, SR.GetString("LOC_Months", months.ToString(format)), SR.GetString("LOC_Month", months.ToString(format)))
            ElseIf IsFormattable(weeks, format) Then
                duration = If(weeks > 1.0, SR.GetString("LOC_Weeks", weeks.ToString(format)), SR.GetString("LOC_Week", weeks.ToString(format)))
            ElseIf IsFormattable(days, format) Then
                duration = If(days > 1.0, SR.GetString("LOC_Days", days.ToString(format)), SR.GetString("LOC_Day", days.ToString(format)))
            ElseIf IsFormattable(hours, format) Then
                duration = If(hours > 1.0, SR.GetString("LOC_Hours", hours.ToString(format)), SR.GetString("LOC_Hour", hours.ToString(format)))
            Else
                duration = If(minutes > 1.0, SR.GetString("LOC_Minutes", minutes.ToString(format)), SR.GetString("LOC_Minute", minutes.ToString(format)))
            End If

            If encloseInParentheses Then

                Dim sb As New StringBuilder(10)

                sb.Append("(")
                sb.Append(duration)
                sb.Append(")")

                duration = sb.ToString()

            End If

            Return duration
        End Function

        Private Shared Function IsFormattable(ByVal value As Double, ByRef formatSpecifier As String) As Boolean

            formatSpecifier = "f0"

            Dim ret As Boolean = False

            If value < 1 Then
                Return False
            Else

                ' If is a whole number only, then show as whole number
                If value Mod 1 = 0.0 Then
                    ret = True
                    formatSpecifier = "f0"

                    ' If it is a whole number plus or minus .5, then show with 
                    ' the .5 at the end rather than showing the whole number
                    ' rounded to the nearest whole number
                ElseIf value Mod 0.5 = 0.0 Then
                    ret = True
                    formatSpecifier = "f1"

                    ' If it is a whole number plus or minus .25, then show with 
                    ' the .25 increments
                ElseIf (value Mod 0.25 = 0.0) OrElse _
                     (value Mod 0.75 = 0.0) Then

                    ret = True
                    formatSpecifier = "f2"

                End If
            End If

            Return ret

        End Function

        Friend Shared Function ParseTimeSpan(ByVal value As String, ByRef timeSpan As TimeSpan) As Boolean
            timeSpan = System.TimeSpan.Zero

            If value.IndexOf("minute") > -1 OrElse _
                value.IndexOf("hour") > -1 OrElse _
                value.IndexOf("day") > -1 OrElse _
                value.IndexOf("week") > -1 OrElse _
                value.IndexOf("month") > -1 OrElse _
                value.IndexOf("year") > -1 Then

                ' Remove month/hour/minute string.
                Dim s As String = value

                Dim isMinute As Boolean = False
                Dim isHour As Boolean = False
                Dim isDay As Boolean = False
                Dim isWeek As Boolean = False
                Dim isMonth As Boolean = False
                Dim isYear As Boolean = False

                If value.IndexOf("minute") > -1 Then
                    s = s.Replace("minute", String.Empty)
                    isMinute = True

                ElseIf value.IndexOf("hour") > -1 Then
                    s = s.Replace("hour", String.Empty)
                    isHour = True

                ElseIf value.IndexOf("day") > -1 Then
                    s = s.Replace("day", String.Empty)
                    isDay = True

                ElseIf value.IndexOf("week") > -1 Then
                    s = s.Replace("week", String.Empty)
                    isWeek = True

                ElseIf value.IndexOf("month") > -1 Then
                    s = s.Replace("month", String.Empty)
                    isMonth = True

                ElseIf value.IndexOf("year") > -1 Then
                    s = s.Replace("year", String.Empty)
                    isYear = True

                End If

                ' Remove plural s if present.
                s = s.Replace("s", String.Empty)

                ' Remove empty spaces.
                s = s.Replace(" ", String.Empty)

                ' Convert string to timespan.
                Try

                    Dim tsVal As Double = Convert.ToDouble(s)

                    If isMinute Then
                        timeSpan = System.TimeSpan.FromMinutes(tsVal)

                    ElseIf isHour Then
                        timeSpan = System.TimeSpan.FromHours(tsVal)

                    ElseIf isDay Then
                        timeSpan = System.TimeSpan.FromDays(tsVal)

                    ElseIf isWeek Then
                        timeSpan = System.TimeSpan.FromDays(tsVal * 7)

                    ElseIf isMonth Then
                        timeSpan = System.TimeSpan.FromDays(tsVal * 30)

                    ElseIf isYear Then
                        timeSpan = System.TimeSpan.FromDays(tsVal * 365)

                    End If

                    Return True

                Catch
                    Return False

                End Try

            Else
                Return False

            End If
        End Function

#End Region ' FormatTimeSpan

#Region "GetRecurrencePatternDaysOfWeekString"

        Friend Shared Function GetRecurrencePatternDaysOfWeekString(ByVal patternDaysOfWeek As RecurrencePatternDaysOfWeek) As String
            If patternDaysOfWeek = RecurrencePatternDaysOfWeek.None Then
                Return patternDaysOfWeek.ToString()

            ElseIf patternDaysOfWeek = RecurrencePatternDaysOfWeek.All Then
                Return "day"

            ElseIf patternDaysOfWeek = RecurrencePatternDaysOfWeek.AllWeekdays Then
                Return "weekday"

            ElseIf patternDaysOfWeek = RecurrencePatternDaysOfWeek.AllWeekendDays Then
                Return "weekend day"

            End If
            Dim sb As New StringBuilder(String.Empty, 100)
            Dim daysCount As Integer = 0
            Dim lastDay As Integer = 0
            Dim firstDay As Integer = 0

            Dim i As Integer = 1
            Do While i <= 64

                If (CType(patternDaysOfWeek, Integer) And i) = i Then
                    daysCount += 1
                    lastDay = i

                    If firstDay = 0 Then
                        firstDay = i
                    End If
                End If

                i *= 2
            Loop

            Dim arrDaysOfWeek As String() = AppointmentRecurrence.DaysOfWeek
            Dim dayIndex As Integer = 0
            Dim n As Integer = 1
            Do While n <= 64
                If (CType(patternDaysOfWeek, Integer) And n) = n Then

                    If n <> firstDay AndAlso n <> lastDay Then
                        sb.Append(", ")
                    ElseIf n = lastDay AndAlso daysCount > 1 Then
                        sb.Append(" and ")
                    End If

                    sb.Append(arrDaysOfWeek(dayIndex))
                End If
                dayIndex += 1

                n *= 2
            Loop

            Return sb.ToString()
        End Function

#End Region ' GetRecurrencePatternDaysOfWeekString

#End Region ' Private Static Methods

#Region "ISerializable Implementation"

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            Me._id = AppointmentRecurrence.defaultId
            Me._occurrenceDuration = AppointmentRecurrence.defaultOccurrenceDuration
            Me._occurrenceStartTime = AppointmentRecurrence.defaultOccurrenceStartTime
            Me._patternDayOfMonth = AppointmentRecurrence.defaultPatternDayOfMonth
            Me._patternDaysOfWeek = AppointmentRecurrence.defaultPatternDaysOfWeek
            Me._patternFrequency = AppointmentRecurrence.defaultPatternFrequency
            Me._patternInterval = AppointmentRecurrence.defaultPatternInterval
            Me._patternMonthOfYear = AppointmentRecurrence.defaultPatternMonthOfYear
            Me._patternOccurrenceOfDayInMonth = AppointmentRecurrence.defaultPatternOccurrenceOfDayInMonth
            Me._rangeEndDate = AppointmentRecurrence.defaultRangeEndDate
            Me._rangeStartDate = AppointmentRecurrence.defaultRangeStartDate
            Me._rangeLimit = AppointmentRecurrence.defaultRangeLimit
            Me._rangeMaxOccurrences = AppointmentRecurrence.defaultRangeMaxOccurrences
            Me._rootAppointment = Nothing
            Me._patternType = AppointmentRecurrence.defaultPatternType
            Me._variances = Nothing
            Me._variancesVersion = 0
            Me.isClone = False
            Me.deserializeDatesAsUniversalTime = False
            Me.isInVerifyPropertySetting = False

            Me.Reset()

            Dim entry As SerializationEntry
            For Each entry In info
                Select Case entry.Name
                    Case "Id"
                        Me._id = CType(Utils.DeserializeProperty(entry, GetType(Guid), Me.Id), Guid)

                    Case "DatesAsUniversalTime"
                        Me.deserializeDatesAsUniversalTime = CType(Utils.DeserializeProperty(entry, GetType(Boolean), Me.deserializeDatesAsUniversalTime), Boolean)

                    Case "OccurrenceDuration"
                        Me._occurrenceDuration = CType(Utils.DeserializeProperty(entry, GetType(TimeSpan), Me.OccurrenceDuration), TimeSpan)

                    Case "OccurrenceStartTime"
                        Me._occurrenceStartTime = CType(Utils.DeserializeProperty(entry, GetType(DateTime), Me.OccurrenceStartTime), DateTime)

                    Case "PatternDayOfMonth"
                        Me._patternDayOfMonth = CType(Utils.DeserializeProperty(entry, GetType(Integer), Me._patternDayOfMonth), Integer)

                    Case "PatternDaysOfWeek"
                        Me._patternDaysOfWeek = CType(Utils.DeserializeProperty(entry, GetType(RecurrencePatternDaysOfWeek), Me._patternDaysOfWeek), RecurrencePatternDaysOfWeek)

                    Case "PatternFrequency"
                        Me._patternFrequency = CType(Utils.DeserializeProperty(entry, GetType(RecurrencePatternFrequency), Me._patternFrequency), RecurrencePatternFrequency)

                    Case "PatternInterval"
                        Me._patternInterval = CType(Utils.DeserializeProperty(entry, GetType(Integer), Me._patternInterval), Integer)

                    Case "PatternMonthOfYear"
                        Me._patternMonthOfYear = CType(Utils.DeserializeProperty(entry, GetType(Integer), Me._patternMonthOfYear), Integer)

                    Case "PatternOccurrenceOfDayInMonth"
                        Me._patternOccurrenceOfDayInMonth = CType(Utils.DeserializeProperty(entry, GetType(RecurrencePatternOccurrenceOfDayInMonth), Me._patternOccurrenceOfDayInMonth), RecurrencePatternOccurrenceOfDayInMonth)

                    Case "PatternType"
                        Me._patternType = CType(Utils.DeserializeProperty(entry, GetType(RecurrencePatternType), Me._patternType), RecurrencePatternType)

                    Case "RangeEndDate"
                        Me._rangeEndDate = CType(Utils.DeserializeProperty(entry, GetType(DateTime), Me.RangeEndDate), DateTime)

                    Case "RangeLimit"
                        Me._rangeLimit = CType(Utils.DeserializeProperty(entry, GetType(RecurrenceRangeLimit), Me.RangeLimit), RecurrenceRangeLimit)

                    Case "RangeMaxOccurrences"
                        Me._rangeMaxOccurrences = CType(Utils.DeserializeProperty(entry, GetType(Integer), Me.RangeMaxOccurrences), Integer)

                    Case "RangeStartDate"
                        Me._rangeStartDate = CType(Utils.DeserializeProperty(entry, GetType(DateTime), Me.RangeStartDate), DateTime)

                        Me.VerifyRootAppointmentTimes()

                    Case "Variances"
                        Me._variances = CType(Utils.DeserializeProperty(entry, GetType(VariancesCollection), Me._variances), VariancesCollection)

                        If Not Me._variances Is Nothing Then
                            Me._variances.InitRecurrence(Me)
                        End If

                End Select
            Next

        End Sub

        Private Sub System_Runtime_Serialization_ISerializable_GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, _
            ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData

            Dim saveDatesAsUniversalTime As Boolean = False

            ' If we are serializing a recurrence from within another object
            ' we should use the value for that object.
            If TypeOf context.Context Is Boolean Then
                saveDatesAsUniversalTime = CBool(context.Context)
            End If

            If saveDatesAsUniversalTime Then
                Utils.SerializeProperty(info, "DatesAsUniversalTime", True)
            End If

            Utils.SerializeProperty(info, "Id", Me.Id)

            If Me.ShouldSerializeOccurrenceDuration() Then
                Utils.SerializeProperty(info, "OccurrenceDuration", Me.OccurrenceDuration)
            End If

            If Me.ShouldSerializeOccurrenceStartTime() Then
                Dim occurrenceStartTime As DateTime = Me.OccurrenceStartTime

                If saveDatesAsUniversalTime Then
                    ' A time stored with a year before 1900 is moved to today's date.
                    If occurrenceStartTime.Year < 1900 Then
                        Dim now As DateTime = DateTime.Today
                        Dim default_ As DateTime = New DateTime(now.Year, now.Month, now.Day, occurrenceStartTime.Hour, occurrenceStartTime.Minute, occurrenceStartTime.Second)
                        occurrenceStartTime = default_
                    End If

                    ' Convert the date to UniversalTime if necessary.
                    occurrenceStartTime = occurrenceStartTime.ToUniversalTime()
                End If

                Utils.SerializeProperty(info, "OccurrenceStartTime", occurrenceStartTime)
            End If

            If Me.ShouldSerializePatternDayOfMonth() Then
                Utils.SerializeProperty(info, "PatternDayOfMonth", Me.PatternDayOfMonth)
            End If

            If Me.ShouldSerializePatternDaysOfWeek() Then
                Utils.SerializeProperty(info, "PatternDaysOfWeek", Me.PatternDaysOfWeek)
            End If

            If Me.ShouldSerializePatternFrequency() Then
                Utils.SerializeProperty(info, "PatternFrequency", Me.PatternFrequency)
            End If

            If Me.ShouldSerializePatternInterval() Then
                Utils.SerializeProperty(info, "PatternInterval", Me.PatternInterval)
            End If

            If Me.ShouldSerializePatternMonthOfYear() Then
                Utils.SerializeProperty(info, "PatternMonthOfYear", Me.PatternMonthOfYear)
            End If

            If Me.ShouldSerializePatternOccurrenceOfDayInMonth() Then
                Utils.SerializeProperty(info, "PatternOccurrenceOfDayInMonth", Me.PatternOccurrenceOfDayInMonth)
            End If

            If Me.ShouldSerializePatternType() Then
                Utils.SerializeProperty(info, "PatternType", Me.PatternType)
            End If

            If Me.ShouldSerializeRangeEndDate() Then
                Utils.SerializeProperty(info, "RangeEndDate", Me.RangeEndDate)
            End If

            If Me.ShouldSerializeRangeLimit() Then
                Utils.SerializeProperty(info, "RangeLimit", Me.RangeLimit)
            End If

            If Me.ShouldSerializeRangeMaxOccurrences() Then
                Utils.SerializeProperty(info, "RangeMaxOccurrences", Me.RangeMaxOccurrences)
            End If

            If Me.ShouldSerializeRangeStartDate() Then
                Utils.SerializeProperty(info, "RangeStartDate", Me.RangeStartDate)
            End If

            If Me.Variances.Count > 0 Then
                Utils.SerializeProperty(info, "Variances", Me.Variances)
            End If

            If Me.ShouldSerializeTag() Then
                Me.SerializeTag(info)
            End If

            Me.GetObjectData(info, context)
        End Sub

        Protected Overridable Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)

        End Sub

        Friend Sub InitAppointment(ByVal appointment As Appointment)
            Me._rootAppointment = appointment
        End Sub

        Private Sub OnDeserialization(ByVal sender As Object) Implements IDeserializationCallback.OnDeserialization
            Me.ConvertDeserializedDates()
        End Sub

        Friend Sub ConvertDeserializedDates()
            If Me.deserializeDatesAsUniversalTime Then

                ' If the date was deserialized as universal time, then we need 
                ' to convert to local time.
                '
                If Me.ShouldSerializeOccurrenceStartTime() Then
                    Me._occurrenceStartTime = Me._occurrenceStartTime.ToLocalTime()
                End If

                ' Reset the flag.
                Me.deserializeDatesAsUniversalTime = False
            End If
        End Sub


        Friend Sub Save(ByVal stream As Stream, ByVal serializeDatesAsUniversalTime As Boolean)
            Dim bf As BinaryFormatter = New BinaryFormatter(Nothing, New StreamingContext(StreamingContextStates.Persistence, serializeDatesAsUniversalTime))
            bf.AssemblyFormat = FormatterAssemblyStyle.Simple
            bf.Serialize(stream, Me)
        End Sub

        Public Function Save() As Byte()
            Return Me.Save(False)
        End Function

        Public Function Save(ByVal serializeDatesAsUniversalTime As Boolean) As Byte()
            ' Declare byte array and stream.
            Dim bytes As Byte()

            Using stream As New System.IO.MemoryStream()

                ' Save instance data in stream and get array of bytes.
                Me.Save(stream, serializeDatesAsUniversalTime)
                bytes = stream.ToArray()

            End Using

            ' Return byte array.
            Return bytes

        End Function

        Public Shared Function FromBytes(ByVal bytes As Byte()) As AppointmentRecurrence

            Using m As New System.IO.MemoryStream(bytes)
                Return FromBinary(m)
            End Using

        End Function

        Friend Shared Function FromBinary(ByVal stream As System.IO.Stream) As AppointmentRecurrence
            Dim bf As New BinaryFormatter()
            bf.AssemblyFormat = FormatterAssemblyStyle.Simple
            bf.Binder = New Win.UltraWinSchedule.Serialization.Binder
            Return TryCast(bf.Deserialize(stream), AppointmentRecurrence)
        End Function

#End Region ' ISerialization Implementation

    End Class

End Namespace

#End Region ' AppointmentRecurrence Class
