' Stand-in for the control vendor's Infragistics.Win.UltraWinSchedule.UltraCalendarLook, which is not in the code
' base. Written from its callers in UltraWinSchedule: the component that holds the schedule controls' appearances
' (appointments, days and their headers, holidays, notes, owners, ...) and the per-day, -week, -month and -year
' looks, and resolves a day's, week's or note's appearance from them; only the members they use.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinSchedule

    <ToolboxItem(True), DesignTimeVisible(True)> _
    Public Class UltraCalendarLook
        Inherits Component

        ''' <summary>The look's appearances, by slot.</summary>
        Public Enum CalendarLookAppearanceIndex
            AllDayEventAppearance
            AppointmentAppearance
            DayAppearance
            DayHeaderAppearance
            DayOfWeekHeaderAppearance
            HolidayAppearance
            NoteAppearance
            OwnerHeaderAppearance
            SelectedAppointmentAppearance
            SelectedDayAppearance
            SelectedDayHeaderAppearance
            SelectedHolidayAppearance
            TodayHeaderAppearance
            WeekAppearance
            WeekHeaderAppearance
        End Enum

        ''' <summary>The serialization name of an appearance slot.</summary>
        Public Structure AppearancePropData
            Public ReadOnly Name As String
            Public ReadOnly Index As CalendarLookAppearanceIndex

            Public Sub New(ByVal index As CalendarLookAppearanceIndex)
                Me.Index = index
                Me.Name = index.ToString()
            End Sub
        End Structure

        Private Shared _appearanceProps As AppearancePropData()

        Friend Shared ReadOnly Property AppearanceProps() As AppearancePropData()
            Get
                If _appearanceProps Is Nothing Then
                    Dim values As Array = System.Enum.GetValues(GetType(CalendarLookAppearanceIndex))
                    Dim props(values.Length - 1) As AppearancePropData
                    For i As Integer = 0 To values.Length - 1
                        props(i) = New AppearancePropData(CType(values.GetValue(i), CalendarLookAppearanceIndex))
                    Next
                    _appearanceProps = props
                End If
                Return _appearanceProps
            End Get
        End Property

        Private ReadOnly _owner As Object
        Private _appearances As AppearancesCollection
        Private ReadOnly _holders(System.Enum.GetValues(GetType(CalendarLookAppearanceIndex)).Length - 1) As AppearanceHolder
        Private _viewStyle As ViewStyle = ViewStyle.Standard
        Private _scrollBarLook As Infragistics.Win.UltraWinScrollBar.ScrollBarLook
        Private _daysOfWeekLook As DaysOfWeekLookCollection
        Private _daysOfMonthLook As DaysOfMonthLookCollection
        Private _daysOfYearLook As DaysOfYearLookCollection
        Private _monthsOfYearLook As MonthsOfYearLookCollection
        Private ReadOnly _yearLooks As New Hashtable()
        Private _name As String = String.Empty

        Public Event CalendarLookChanged As CalendarLookChangedEventHandler

        Public Sub New()
        End Sub

        Public Sub New(ByVal container As IContainer)
            container.Add(Me)
        End Sub

        Friend Sub New(ByVal owner As Object)
            Me._owner = owner
        End Sub

#Region "Notification"

        Private Sub OnChanged(ByVal propId As Object)
            RaiseEvent CalendarLookChanged(Me, New CalendarLookChangedEventArgs(New PropChangeInfo(Me, propId, Nothing)))
        End Sub

        Private Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
            RaiseEvent CalendarLookChanged(Me, New CalendarLookChangedEventArgs(New PropChangeInfo(Me, propChange.PropId, propChange)))
        End Sub

        Friend ReadOnly Property IsDesignMode() As Boolean
            Get
                Return Me.DesignMode
            End Get
        End Property

        Public Property Name() As String
            Get
                If Me.Site IsNot Nothing Then Return Me.Site.Name
                Return Me._name
            End Get
            Set(ByVal value As String)
                Me._name = value
            End Set
        End Property

#End Region

#Region "Style"

        Public Property ViewStyle() As ViewStyle
            Get
                Return Me._viewStyle
            End Get
            Set(ByVal value As ViewStyle)
                If value = Me._viewStyle Then Return
                Me._viewStyle = value
                Me.OnChanged(PropertyIds.ViewStyle)
            End Set
        End Property

        Public Property ScrollBarLook() As Infragistics.Win.UltraWinScrollBar.ScrollBarLook
            Get
                Return Me._scrollBarLook
            End Get
            Set(ByVal value As Infragistics.Win.UltraWinScrollBar.ScrollBarLook)
                Me._scrollBarLook = value
                Me.OnChanged(PropertyIds.ScrollBarLook)
            End Set
        End Property

#End Region

#Region "Appearances"

        Public ReadOnly Property Appearances() As AppearancesCollection
            Get
                If Me._appearances Is Nothing Then Me._appearances = New AppearancesCollection(Nothing)
                Return Me._appearances
            End Get
        End Property

        Private Function GetAppearance(ByVal index As CalendarLookAppearanceIndex) As AppearanceBase
            If Me._holders(index) Is Nothing Then
                Me._holders(index) = New AppearanceHolder()
                Me._holders(index).Collection = Me.Appearances
            End If
            Return Me._holders(index).Appearance
        End Function

        Private Sub SetAppearance(ByVal index As CalendarLookAppearanceIndex, ByVal value As AppearanceBase)
            If Me._holders(index) Is Nothing Then
                Me._holders(index) = New AppearanceHolder()
                Me._holders(index).Collection = Me.Appearances
            End If
            Me._holders(index).Appearance = value
            Me.OnChanged(index)
        End Sub

        Private Function HasAppearance(ByVal index As CalendarLookAppearanceIndex) As Boolean
            Return Me._holders(index) IsNot Nothing AndAlso Me._holders(index).HasAppearance
        End Function

        Private Sub Merge(ByVal index As CalendarLookAppearanceIndex, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If Me.HasAppearance(index) Then Me._holders(index).Appearance.MergeData(appearance, requestedProps)
        End Sub

        Public Property AllDayEventAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(CalendarLookAppearanceIndex.AllDayEventAppearance)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(CalendarLookAppearanceIndex.AllDayEventAppearance, value)
            End Set
        End Property

        Public ReadOnly Property HasAllDayEventAppearance() As Boolean
            Get
                Return Me.HasAppearance(CalendarLookAppearanceIndex.AllDayEventAppearance)
            End Get
        End Property

        Public Property AppointmentAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(CalendarLookAppearanceIndex.AppointmentAppearance)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(CalendarLookAppearanceIndex.AppointmentAppearance, value)
            End Set
        End Property

        Public ReadOnly Property HasAppointmentAppearance() As Boolean
            Get
                Return Me.HasAppearance(CalendarLookAppearanceIndex.AppointmentAppearance)
            End Get
        End Property

        Public Property DayAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(CalendarLookAppearanceIndex.DayAppearance)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(CalendarLookAppearanceIndex.DayAppearance, value)
            End Set
        End Property

        Public Property DayHeaderAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(CalendarLookAppearanceIndex.DayHeaderAppearance)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(CalendarLookAppearanceIndex.DayHeaderAppearance, value)
            End Set
        End Property

        Public ReadOnly Property HasDayHeaderAppearance() As Boolean
            Get
                Return Me.HasAppearance(CalendarLookAppearanceIndex.DayHeaderAppearance)
            End Get
        End Property

        Public Property HolidayAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(CalendarLookAppearanceIndex.HolidayAppearance)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(CalendarLookAppearanceIndex.HolidayAppearance, value)
            End Set
        End Property

        Public ReadOnly Property HasHolidayAppearance() As Boolean
            Get
                Return Me.HasAppearance(CalendarLookAppearanceIndex.HolidayAppearance)
            End Get
        End Property

        Public Property NoteAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(CalendarLookAppearanceIndex.NoteAppearance)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(CalendarLookAppearanceIndex.NoteAppearance, value)
            End Set
        End Property

        Public ReadOnly Property HasNoteAppearance() As Boolean
            Get
                Return Me.HasAppearance(CalendarLookAppearanceIndex.NoteAppearance)
            End Get
        End Property

        Public Property OwnerHeaderAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(CalendarLookAppearanceIndex.OwnerHeaderAppearance)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(CalendarLookAppearanceIndex.OwnerHeaderAppearance, value)
            End Set
        End Property

        Public ReadOnly Property HasOwnerHeaderAppearance() As Boolean
            Get
                Return Me.HasAppearance(CalendarLookAppearanceIndex.OwnerHeaderAppearance)
            End Get
        End Property

        Public Property SelectedAppointmentAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(CalendarLookAppearanceIndex.SelectedAppointmentAppearance)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(CalendarLookAppearanceIndex.SelectedAppointmentAppearance, value)
            End Set
        End Property

        Public ReadOnly Property HasSelectedAppointmentAppearance() As Boolean
            Get
                Return Me.HasAppearance(CalendarLookAppearanceIndex.SelectedAppointmentAppearance)
            End Get
        End Property

        Public Property SelectedDayAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(CalendarLookAppearanceIndex.SelectedDayAppearance)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(CalendarLookAppearanceIndex.SelectedDayAppearance, value)
            End Set
        End Property

        Public ReadOnly Property HasSelectedDayAppearance() As Boolean
            Get
                Return Me.HasAppearance(CalendarLookAppearanceIndex.SelectedDayAppearance)
            End Get
        End Property

        Public Property SelectedHolidayAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(CalendarLookAppearanceIndex.SelectedHolidayAppearance)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(CalendarLookAppearanceIndex.SelectedHolidayAppearance, value)
            End Set
        End Property

        Public ReadOnly Property HasSelectedHolidayAppearance() As Boolean
            Get
                Return Me.HasAppearance(CalendarLookAppearanceIndex.SelectedHolidayAppearance)
            End Get
        End Property

        Public Property TodayHeaderAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(CalendarLookAppearanceIndex.TodayHeaderAppearance)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(CalendarLookAppearanceIndex.TodayHeaderAppearance, value)
            End Set
        End Property

        Public ReadOnly Property HasTodayHeaderAppearance() As Boolean
            Get
                Return Me.HasAppearance(CalendarLookAppearanceIndex.TodayHeaderAppearance)
            End Get
        End Property

#End Region

#Region "Day, week, month and year looks"

        Public ReadOnly Property DaysOfWeekLook() As DaysOfWeekLookCollection
            Get
                If Me._daysOfWeekLook Is Nothing Then
                    Me._daysOfWeekLook = New DaysOfWeekLookCollection(Me)
                    AddHandler Me._daysOfWeekLook.SubObjectPropChanged, AddressOf Me.OnSubObjectPropChanged
                End If
                Return Me._daysOfWeekLook
            End Get
        End Property

        Public ReadOnly Property DaysOfMonthLook() As DaysOfMonthLookCollection
            Get
                If Me._daysOfMonthLook Is Nothing Then
                    Me._daysOfMonthLook = New DaysOfMonthLookCollection(Me)
                    AddHandler Me._daysOfMonthLook.SubObjectPropChanged, AddressOf Me.OnSubObjectPropChanged
                End If
                Return Me._daysOfMonthLook
            End Get
        End Property

        Public ReadOnly Property DaysOfYearLook() As DaysOfYearLookCollection
            Get
                If Me._daysOfYearLook Is Nothing Then
                    Me._daysOfYearLook = New DaysOfYearLookCollection(Me)
                    AddHandler Me._daysOfYearLook.SubObjectPropChanged, AddressOf Me.OnSubObjectPropChanged
                End If
                Return Me._daysOfYearLook
            End Get
        End Property

        Public ReadOnly Property MonthsOfYearLook() As MonthsOfYearLookCollection
            Get
                If Me._monthsOfYearLook Is Nothing Then
                    Me._monthsOfYearLook = New MonthsOfYearLookCollection(Me)
                    AddHandler Me._monthsOfYearLook.SubObjectPropChanged, AddressOf Me.OnSubObjectPropChanged
                End If
                Return Me._monthsOfYearLook
            End Get
        End Property

        Friend ReadOnly Property YearLookHash() As Hashtable
            Get
                Return Me._yearLooks
            End Get
        End Property

        Public Function YearExists(ByVal year As Integer) As Boolean
            Return Me._yearLooks.ContainsKey(year)
        End Function

        Public Function GetYearLook(ByVal year As Integer) As YearLook
            Dim look As YearLook = TryCast(Me._yearLooks(year), YearLook)
            If look Is Nothing Then
                look = New YearLook(Me, year)
                Me._yearLooks(year) = look
                AddHandler look.SubObjectPropChanged, AddressOf Me.OnSubObjectPropChanged
            End If
            Return look
        End Function

        ''' <summary>The day-of-year slot of a month and day, counted in a leap year (February 29 has its own).</summary>
        Friend Shared Function DayOfYearIndexFromMonthAndDay(ByVal month As Integer, ByVal day As Integer) As Integer
            Return New DateTime(2000, month, day).DayOfYear
        End Function

#End Region

#Region "Resolving"

        Private Shared Sub MergeHolder(ByVal hasIt As Boolean, ByVal appearance As AppearanceBase, ByRef data As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If hasIt Then appearance.MergeData(data, requestedProps)
        End Sub

        ''' <summary>A day's appearance: selected and today first, then the day's own look (of the year, month, day
        ''' of month, day of week), then the look's day appearance.</summary>
        ''' <summary>ResolveDayAppearance, then the defaults the view passes for what is still unresolved.</summary>
        Friend Sub ResolveDayAppearance(ByVal [date] As DateTime, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal selected As Boolean, ByVal active As Boolean, ByVal trailing As Boolean, ByVal alternate As Boolean, ByVal calendarInfo As UltraCalendarInfo, ByVal defaultAppearance As AppearanceData, ByVal owner As Owner)
            Me.ResolveDayAppearance([date], appearance, requestedProps, selected, active, trailing, alternate, calendarInfo, False, owner)
            If requestedProps <> 0 Then AppearanceData.Merge(appearance, defaultAppearance, requestedProps)
        End Sub

        Friend Sub ResolveDayAppearance(ByVal [date] As DateTime, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal selected As Boolean, ByVal active As Boolean, Optional ByVal trailing As Boolean = False, Optional ByVal alternate As Boolean = False, Optional ByVal calendarInfo As UltraCalendarInfo = Nothing, Optional ByVal printing As Boolean = False, Optional ByVal owner As Owner = Nothing)
            If selected Then Me.Merge(CalendarLookAppearanceIndex.SelectedDayAppearance, appearance, requestedProps)
            If owner IsNot Nothing AndAlso owner.HasDayAppearance Then owner.DayAppearance.MergeData(appearance, requestedProps)
            If Me.YearExists([date].Year) Then
                Dim yl As YearLook = Me.GetYearLook([date].Year)
                If yl.HasDayAppearance Then yl.DayAppearance.MergeData(appearance, requestedProps)
            End If
            If Me._daysOfMonthLook IsNot Nothing Then
                Dim dl As DayLook = Me._daysOfMonthLook.GetDayLook([date].Day, False)
                If dl IsNot Nothing AndAlso dl.HasAppearance Then dl.Appearance.MergeData(appearance, requestedProps)
            End If
            If Me._daysOfWeekLook IsNot Nothing Then
                Dim wl As DayOfWeekLook = Me._daysOfWeekLook(CType([date].DayOfWeek, DayOfWeekEnum))
                If wl IsNot Nothing AndAlso wl.HasAppearance Then wl.Appearance.MergeData(appearance, requestedProps)
            End If
            Me.Merge(CalendarLookAppearanceIndex.DayAppearance, appearance, requestedProps)
            If selected Then UltraCalendarLook.ResolveHighlight(appearance, requestedProps)
            If trailing AndAlso (requestedProps And AppearancePropFlags.ForeColor) <> 0 Then
                appearance.ForeColor = SystemColors.GrayText
                requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
            End If
        End Sub

        Friend Sub ResolveDayHeaderAppearance(ByVal [date] As DateTime, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal selected As Boolean, ByVal active As Boolean, Optional ByVal printing As Boolean = False, Optional ByVal calendarInfo As UltraCalendarInfo = Nothing, Optional ByVal defaults As Object = Nothing)
            If [date].Date = DateTime.Today Then Me.Merge(CalendarLookAppearanceIndex.TodayHeaderAppearance, appearance, requestedProps)
            If selected Then Me.Merge(CalendarLookAppearanceIndex.SelectedDayHeaderAppearance, appearance, requestedProps)
            If Me._daysOfWeekLook IsNot Nothing Then
                Dim wl As DayOfWeekLook = Me._daysOfWeekLook(CType([date].DayOfWeek, DayOfWeekEnum))
                If wl IsNot Nothing AndAlso wl.HasHeaderAppearance Then wl.HeaderAppearance.MergeData(appearance, requestedProps)
            End If
            Me.Merge(CalendarLookAppearanceIndex.DayHeaderAppearance, appearance, requestedProps)
            If selected Then UltraCalendarLook.ResolveHighlight(appearance, requestedProps)
        End Sub

        ''' <summary>A selected day or day header not coloured by the look is drawn in the system's highlight colours.</summary>
        Private Shared Sub ResolveHighlight(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 Then
                appearance.BackColor = SystemColors.Highlight
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If
            If (requestedProps And AppearancePropFlags.ForeColor) <> 0 Then
                appearance.ForeColor = SystemColors.HighlightText
                requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
            End If
        End Sub

        Friend Sub ResolveDayOfWeekHeaderAppearance(ByVal dayOfWeek As DayOfWeekEnum, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, Optional ByVal useDefaults As Boolean = True)
            If Me._daysOfWeekLook IsNot Nothing Then
                Dim wl As DayOfWeekLook = Me._daysOfWeekLook(dayOfWeek)
                If wl IsNot Nothing AndAlso wl.HasHeaderAppearance Then wl.HeaderAppearance.MergeData(appearance, requestedProps)
            End If
            Me.Merge(CalendarLookAppearanceIndex.DayOfWeekHeaderAppearance, appearance, requestedProps)
        End Sub

        Friend Sub ResolveWeekAppearance(ByVal weekNumber As Integer, ByVal year As Integer, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, Optional ByVal printing As Boolean = False)
            If Me.YearExists(year) Then
                Dim yl As YearLook = Me.GetYearLook(year)
                If yl.HasAppearance Then yl.Appearance.MergeData(appearance, requestedProps)
            End If
            Me.Merge(CalendarLookAppearanceIndex.WeekAppearance, appearance, requestedProps)
        End Sub

        Friend Sub ResolveWeekHeaderAppearance(ByVal weekNumber As Integer, ByVal year As Integer, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, Optional ByVal defaults As Object = Nothing)
            Me.Merge(CalendarLookAppearanceIndex.WeekHeaderAppearance, appearance, requestedProps)
        End Sub

        Friend Sub ResolveNoteAppearance(ByVal note As Note, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal selected As Boolean, ByVal applyDefaults As Boolean)
            If note IsNot Nothing AndAlso note.HasAppearance Then note.Appearance.MergeData(appearance, requestedProps)
            Me.Merge(CalendarLookAppearanceIndex.NoteAppearance, appearance, requestedProps)
            If applyDefaults AndAlso (requestedProps And AppearancePropFlags.BackColor) <> 0 Then
                appearance.BackColor = Color.FromArgb(255, 255, 192)
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If
        End Sub

#End Region

#Region "Serialization"

        ''' <summary>Writes the look's settings of the categories asked for.</summary>
        Friend Sub SerializationHelper(ByVal info As SerializationInfo, ByVal context As StreamingContext, ByVal categories As CalendarLookCategories)
            If Me._appearances IsNot Nothing AndAlso Me._appearances.Count > 0 Then info.AddValue("Appearances", Me._appearances)
            For i As Integer = 0 To Me._holders.Length - 1
                If Me._holders(i) IsNot Nothing AndAlso Me._holders(i).HasAppearance Then info.AddValue(AppearanceProps(i).Name, Me._holders(i))
            Next
            If Me._scrollBarLook IsNot Nothing Then info.AddValue("ScrollBarLook", Me._scrollBarLook)
        End Sub

#End Region

    End Class

End Namespace
