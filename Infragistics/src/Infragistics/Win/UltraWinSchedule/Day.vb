Option Strict On
Option Explicit On

Imports Infragistics.Shared.Serialization
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports System.Text
Imports System.Drawing.Design
Imports System.Diagnostics
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinSchedule
	''' <summary>
	''' An object used to represent a calendar day. The Day object stores 
	''' day-specific information such as the appointments, holidays and notes that occur 
	''' on the day.
	''' </summary>
	''' <remarks>The Day object gives access to the date information of a day, the activity that
	''' occurs on it and its enabled, selected and activated state.</remarks>
	''' <seealso cref="Week"/>
	''' <seealso cref="Month"/>
	<Serializable()> _
	Partial Public Class Day
		Inherits Infragistics.Shared.SubObjectBase
		Implements System.Runtime.Serialization.ISerializable
        Implements Infragistics.Shared.ISelectableItem

#Region "Declarations"
		Private Const enabledDefault As Boolean = True

		' Name used for serialization...
		'
		Friend Const Name As String = "Infragistics.Win.UltraWinSchedule"

		' Owning Calendar Info object...
		'
		Private owningCalendarInfo As UltraCalendarInfo = Nothing

		' Owning Month (null if not a month parented day)...
		'
		Private owningMonth As Month = Nothing

        Private dayDate As System.DateTime

		' The appointments that occur on this day.
		'   
		Private dayAppointments As AppointmentsSubsetCollection = Nothing

		' The holidays that occur on this day.
		'  
		Private dayHolidays As HolidaysSubsetCollection = Nothing

		' The notes that occur on this date.
		'  
		Private dayNotes As NotesSubsetCollection = Nothing

		' True to indicate the day can be selected, false otherwise.
		'   
		Private dayEnabled As Boolean

		' Proxy used for selection in the alternate selected date ranges.
		'  
		Private selectableItemProxy As DaySelectableItemProxy = Nothing

		' Indicates whether the initialize event for this day has been fired.
		Private initializeEventInvoked As Boolean = False

#End Region ' Declarations

#Region "Methods"

#Region "Reset"

		''' <summary>
		''' Restores the properties of the day to their default values.
		''' </summary>
		Public Sub Reset()

			' A public Reset keeps the initialize flag as it is, so resetting a day's properties
			' does not raise InitializeDay again for the same instance.
			Me.Reset(False)

		End Sub

		Friend Sub Reset(ByVal resetInitializedFlag As Boolean)
			Me.ResetEnabled()
			Me.ResetTag()

            ' Only the Friend overload with True clears the flag, which lets the event fire again
            ' for this instance.
            If resetInitializedFlag Then
                initializeEventInvoked = False
            End If
		End Sub

#End Region ' Reset

#Region "InitCalendarInfo"

		Friend Sub InitCalendarInfo(ByVal owningCalendarInfo As UltraCalendarInfo, ByVal owningMonth As Month)
			Me.owningCalendarInfo = owningCalendarInfo
			Me.owningMonth = owningMonth
		End Sub

#End Region ' InitCalendarInfo

#Region "Serialization"

		' Deserialization constructor
		' 
		''' <summary>
		''' Deserialization constructor
		''' </summary>
		''' <param name="info"></param>
		''' <param name="context"></param>
		''' <remarks></remarks>
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			' Call Reset() in case a future version serializes additional
			' object categories which are to be reset when deserialization occurs.
			Me.Reset()

			' Reset runs before this loop, so any entry that is absent from the stream keeps its
			' default value.
			Dim serializationEntry As SerializationEntry

			Dim enumerator As SerializationInfoEnumerator = info.GetEnumerator()
			While enumerator.MoveNext()
				serializationEntry = enumerator.Current

				Select Case serializationEntry.Name

					Case "Date"
						' The current field value is passed as the fallback when the entry cannot
						' be read as a Date.
						Me.dayDate = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(serializationEntry, GetType(Date), Me.dayDate), DateTime)

					Case "Enabled"
						Me.dayEnabled = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(serializationEntry, GetType(Boolean), Me.dayEnabled), Boolean)

					Case TagSerializationName
						Me.DeserializeTag(serializationEntry)

					Case Else
						' Not doing anything here. We may add new properties to serialization
						' in future versions of the control, so it is OK to just ignore
						' properties we don't recognize.
						Exit Select

				End Select
			End While


		End Sub

		' Implements ISerializable.GetObjectData
		' 
		''' <summary>
		''' Implements ISerializable.GetObjectData
		''' </summary>
		''' <param name="info"></param>
		''' <param name="context"></param>
		''' <remarks></remarks>
		Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData

			' Enabled is written only when it differs from its default of True. On load, Reset
			' restores True, so the value survives a round trip either way.
			If Me.ShouldSerializeEnabled() Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Enabled", Me.dayEnabled)
			End If

			Me.SerializeTag(info)

			' Date is always written, since it identifies the day and has no default to compare
			' against.
			Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Date", Me.Date)

		End Sub

		''' <summary>
		''' Determines if any of this object's properties are different from the default value.
		''' </summary>
		''' <returns>Boolean</returns>
		Friend Function ShouldSerialize() As Boolean

			' Date is not part of this test, so a day whose Enabled and Tag are at their defaults
			' counts as unchanged.
			Return Me.ShouldSerializeEnabled() OrElse Me.ShouldSerializeTag()

		End Function

#End Region ' Serialization

#End Region ' Methods

#Region "Properties"

#Region "Date Properties"

#Region "DayNumber"

		''' <summary>
		''' The day of the month on which the day occurs.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property DayNumber() As Integer

			Get
                Return Me.dayDate.Day
			End Get

		End Property

#End Region ' DayNumber

#Region "Date"

		''' <summary>
		''' The date the day occurs on.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property [Date]() As Date

			Get
				Return Me.dayDate
			End Get

		End Property

#End Region ' Date

#Region "DayOfWeek"

		''' <summary>
		''' The DayOfWeek object of the calendar info for the day of the week on which the day occurs.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property DayOfWeek() As Infragistics.Win.UltraWinSchedule.DayOfWeek

			Get
				' The calendar info's DaysOfWeek is indexed by System.DayOfWeek, where Sunday is
				' 0, taken from dayDate.
				Return Me.CalendarInfo.DaysOfWeek(Me.dayDate.DayOfWeek)
			End Get

		End Property

#End Region ' DayOfWeek

#Region "DayOfYear"

		''' <summary>
		''' Returns the day of the year for this day (1-365 or 1-366).
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property DayOfYear() As Integer

			Get
				Return Me.dayDate.DayOfYear
			End Get

		End Property

#End Region ' DayOfYear

#Region "Month"

		''' <summary>
		''' Returns the month that owns the day. 
		''' </summary>
		''' <value>Returns nothing for days that aren't parented.</value>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property Month() As Month

			Get
				Return Me.owningMonth
			End Get

		End Property

#End Region ' Month

#Region "Week"

		''' <summary>
		''' The week the day belongs to.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property Week() As Week

			Get
				' This needs InitCalendarInfo to have set owningCalendarInfo first. A detached day
				' has no calendar info to ask.
				Return Me.owningCalendarInfo.GetWeek(Me.dayDate)
			End Get

		End Property

#End Region ' Week

#End Region ' Date Properties

#Region "Appointments"

		''' <summary>
		''' The appointments for this day. This collection contains all appointments that have all or part of their duration within the logical day.
		''' </summary>
		<LocalizedDescription("LD_Day_P_Appointments"), LocalizedCategory("LC_Data"), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property Appointments() As AppointmentsSubsetCollection

			Get
				' Determine if the Appointments collection is no longer valid.
				'
				If Not Me.dayAppointments Is Nothing AndAlso Me.dayAppointments.LogicalDayVersion <> Me.CalendarInfo.LogicalDayVersion Then
					' A cached collection built under an older LogicalDayVersion is disposed and
					' dropped here, so that it is rebuilt for the current logical day. Without
					' this check, a change to the logical day settings would leave the day listing
					' appointments for the old time span.
					Me.dayAppointments.Dispose()
					Me.dayAppointments = Nothing
				End If

				' Determine if the Appointments collection needs to be initialized/refreshed.
				'
				If Me.dayAppointments Is Nothing Then
					Dim logicalDayStartTime As DateTime
					Dim logicalDayEndTime As DateTime


					' The logical day can span times other than midnight to midnight of dayDate.
					' The start and end come back through the two ByRef arguments, and they bound
					' the appointment subset built below.
					Me.CalendarInfo.GetLogicalDayExtent(Me.dayDate, logicalDayStartTime, logicalDayEndTime)

					Me.dayAppointments = New AppointmentsSubsetCollection(Me.owningCalendarInfo, logicalDayStartTime, logicalDayEndTime, False)
				End If


				Return Me.dayAppointments
			End Get

		End Property

#End Region ' Appointments

#Region "Holidays"

		''' <summary>
		''' Holidays that occur on this day.
		''' </summary>
		<LocalizedDescription("LD_Day_P_Holidays"), LocalizedCategory("LC_Data"), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property Holidays() As HolidaysSubsetCollection

			Get
				If Me.dayHolidays Is Nothing Then
					' Both the start and end are dayDate, so the subset covers the calendar date
					' only, not the logical day extent used by Appointments. It is built once and
					' kept, with no version check.
					Me.dayHolidays = New HolidaysSubsetCollection(Me.owningCalendarInfo, Me.dayDate, Me.dayDate)
				End If

				Return Me.dayHolidays
			End Get

		End Property

#End Region ' Holidays

#Region "Notes"

		''' <summary>
		''' Notes attached to this day.
		''' </summary>
		<LocalizedDescription("LD_Day_P_Notes"), LocalizedCategory("LC_Data"), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property Notes() As NotesSubsetCollection

			Get
				If Me.dayNotes Is Nothing Then
                    ' Same single-date range as Holidays. The collection is built on first access
                    ' and reused afterwards.
                    Me.dayNotes = New NotesSubsetCollection(Me.owningCalendarInfo, Me.dayDate, Me.dayDate)
				End If

				Return Me.dayNotes
			End Get

		End Property

#End Region ' Notes

#Region "Enabled"

		''' <summary>
		''' Toggles interactivity. If false, users won't be able to interact with the day.
		''' </summary>
		<LocalizedDescription("LD_Day_P_Enabled"), LocalizedCategory("LC_Behavior"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property [Enabled]() As Boolean

			Get
				Return Me.dayEnabled
			End Get

			Set(ByVal value As Boolean)
				' Assigning the current value returns early, so no property-change notification is
				' sent.
				If value = Me.dayEnabled Then
					Return
				End If

				Me.dayEnabled = value
				Me.NotifyPropChange(PropertyIds.Enabled)
			End Set

		End Property

		Protected Function ShouldSerializeEnabled() As Boolean

			Return Me.dayEnabled <> Day.enabledDefault

		End Function

		''' <summary>
		''' Restores the Enabled to its default value.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetEnabled()

			' Going through the property setter means a reset raises a change notification only
			' when the value actually changes.
			Me.Enabled = Day.enabledDefault

		End Sub

#End Region ' Enabled

#Region "HasActivity"

		''' <summary>
		''' Indicates whether there is any activity on the day
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
		Public ReadOnly Property HasActivity() As Boolean
			Get
				' Evaluating this forces creation of the Appointments, Holidays and Notes
				' collections, each on first access. Short-circuiting stops at the first non-empty
				' one.
				Return (Me.Appointments.Count > 0 OrElse Me.Holidays.Count > 0 OrElse Me.Notes.Count > 0)
			End Get
		End Property

#End Region ' HasActivity

#Region "CalendarInfo"

		''' <summary>
		''' The UltraCalendarInfo object to which the Day object belongs.
		''' </summary>
		<Browsable(False), EditorBrowsable(EditorBrowsableState.Advanced), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property CalendarInfo() As UltraCalendarInfo

			Get
				Return Me.owningCalendarInfo
			End Get

		End Property

#End Region ' CalendarInfo

#Region "EnabledResolved"

		''' <summary>
		''' Returns true if the date is enabled in the calendar info.
		''' </summary>
		<LocalizedDescription("LD_Day_P_EnabledResolved"), LocalizedCategory("LC_Behavior"), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property EnabledResolved() As Boolean

			Get
				' This is resolved by the calendar info from the date, so it can differ from this
				' object's own Enabled value.
				Return Me.CalendarInfo.IsDateEnabled(Me.dayDate)
			End Get

		End Property

#End Region ' EnabledResolved

#Region "Selected"

		''' <summary>
		''' Indicates if the date is currently selected or not. Setting Selected = True will add the day 
		''' to UltraCalendarInfo.SelectedDateRanges; setting it to False removes it.
		''' </summary>
		''' <returns>True if the Day is selected.</returns>
		Public Overridable Property Selected() As Boolean

			Get
				' A day the calendar info reports as disabled always reads as unselected, even if
				' its date lies in SelectedDateRanges.
				If Not Me.EnabledResolved Then
					Return False
				End If

				Return Me.CalendarInfo.SelectedDateRanges.Exists(Me.dayDate)
			End Get

			Set(ByVal value As Boolean)
				If value Then
					' Exists takes the date while Add and Remove take the Day. The Exists guard
					' makes the setter idempotent, so repeated True or False assignments do not
					' add or remove twice.
					If Not Me.CalendarInfo.SelectedDateRanges.Exists(Me.dayDate) Then
						Me.CalendarInfo.SelectedDateRanges.Add(Me)
					End If
				Else
					If Me.CalendarInfo.SelectedDateRanges.Exists(Me.dayDate) Then
						Me.CalendarInfo.SelectedDateRanges.Remove(Me)
					End If
				End If
			End Set

		End Property

#End Region ' Selected

#Region "SelectedInAlternateDateRanges"

		''' <summary>
		''' Indicates if the date is currently selected in the alternatively selected dates or not. 
		''' Setting SelectedInAlternateDateRanges = True will add the day 
		''' to UltraCalendarInfo.AlternateSelectedDateRanges; setting it to False removes it.
		''' </summary>
		''' <returns>True if the Day is selected in the alternatively selected dates.</returns>
		Public Overridable Property SelectedInAlternateDateRanges() As Boolean

			Get
				If Not Me.EnabledResolved Then
					Return False
				End If

				Return Me.CalendarInfo.AlternateSelectedDateRanges.Exists(Me.dayDate)
			End Get

			Set(ByVal value As Boolean)
				If value Then
					' Same guarded add and remove as Selected, but against
					' AlternateSelectedDateRanges.
					If Not Me.CalendarInfo.AlternateSelectedDateRanges.Exists(Me.dayDate) Then
						Me.CalendarInfo.AlternateSelectedDateRanges.Add(Me)
					End If
				Else
					If Me.CalendarInfo.AlternateSelectedDateRanges.Exists(Me.dayDate) Then
						Me.CalendarInfo.AlternateSelectedDateRanges.Remove(Me)
					End If
				End If
			End Set

		End Property

#End Region ' SelectedInAlternateDateRanges

#Region "Activated"

		''' <summary>
		''' Indicates if the current day is the same as the ActiveDay.
		''' </summary>
		''' <remarks><p class="body">Setting Day.Activated makes the Day the ActiveDay.</p></remarks>
		Public Overridable Property Activated() As Boolean

			Get
				Return Me Is Me.CalendarInfo.ActiveDay
			End Get

			Set(ByVal value As Boolean)
				If value AndAlso Me IsNot Me.CalendarInfo.ActiveDay Then
					Me.CalendarInfo.ActiveDay = Me
				End If
			End Set

		End Property

#End Region ' Activated

#End Region ' Properties

#Region "ISelectableItem interface"

        Private ReadOnly Property IsSelectable() As Boolean Implements ISelectableItem.IsSelectable
            Get
                ' The count check uses <=, so a day is still selectable when the count equals the
                ' maximum. For example, with MaxSelectedDays = 7 and 7 days selected, this returns
                ' True. The Min/MaxDate test compares the full DateTime, time of day included.
                Return (Me.CalendarInfo.SelectedDateRanges.SelectedDaysCount <= Me.CalendarInfo.MaxSelectedDays AndAlso _
                        Me.EnabledResolved AndAlso Me.Date <= Me.CalendarInfo.MaxDate AndAlso Me.Date >= Me.CalendarInfo.MinDate)
            End Get
        End Property

        Private ReadOnly Property IsTabStop() As Boolean Implements ISelectableItem.IsTabStop
            Get
                Return Me.supportsTabStop
            End Get
        End Property

        Private ReadOnly Property IsDraggable() As Boolean Implements ISelectableItem.IsDraggable
            Get
                Return Me.supportsDragging
            End Get
        End Property

        Private ReadOnly Property IsSelected() As Boolean Implements ISelectableItem.IsSelected
            Get
                Return Me.Selected
            End Get
        End Property

        Friend Function IsInMinDateMaxDateRange() As Boolean
            ' The time of day is dropped before comparing. A dayDate of 10:30 on the same calendar
            ' day as a midnight MaxDate therefore still counts as in range.
            Dim dt As DateTime = New DateTime(Me.Date.Year, Me.Date.Month, Me.Date.Day)

            Return (dt >= Me.CalendarInfo.MinDate AndAlso dt <= Me.CalendarInfo.MaxDate)
        End Function

#End Region

#Region "Base class overrides"

        ''' <summary>
        ''' Returns a string that represents the current object.
        ''' </summary>
        ''' <returns>A string that represents the current object.</returns>
        ''' <remarks>Reports class name and the date/time of the day.</remarks>
        Public Overrides Function ToString() As String
            ' The "U" format gives the universal full date/time pattern, which presents dayDate
            ' converted to UTC.
            Return Me.GetType().Name & " {Date = " & Me.dayDate.ToString("U") & "}"
        End Function

#End Region

#Region "Internal/Private"

#Region "WasInitializeEventInvoked"

        ''' <summary>
        ''' This property is used to control firing of the initialize event. The flag makes sure
        ''' that the event is fired only once for a given instance of a day object; it is reset
        ''' when the day is reset as part of calendar initialization.
        ''' </summary>
        Friend Property WasInitializeEventInvoked() As Boolean
            Get
                Return Me.initializeEventInvoked
            End Get
            Set(ByVal value As Boolean)
                Me.initializeEventInvoked = value
            End Set
        End Property

        Friend Sub VerifyInitializeEventWasInvoked()
            ' The flag is set before the event fires, so a handler that calls back into this
            ' method does not raise InitializeDay a second time. While no calendar info is
            ' attached, nothing fires and the flag stays False, so the event still fires once
            ' after the day is attached.
            If Me.initializeEventInvoked = False AndAlso Me.owningCalendarInfo IsNot Nothing Then
                Me.initializeEventInvoked = True
                owningCalendarInfo.FireInitializeDay(New InitializeDayEventArgs(Me))
            End If
        End Sub

#End Region

#Region "IsSelectedInControl"

        Public Function IsSelectedInControl(ByVal control As UltraScheduleControlBase) As Boolean
            If control Is Nothing Then
                Return False
            End If

            ' The control decides which selection set counts for it. A Nothing control is treated
            ' as not selected.
            If control.UseAlternateSelectedDateRanges Then
                Return SelectedInAlternateDateRanges
            Else
                Return Selected
            End If
        End Function

#End Region

#Region "AlternateSelectableItem"

        ''' <summary>
        ''' Returns an ISelectableItem interface implementation for the AlternateSelectedDateRanges SelectableItems collection
        ''' </summary>
        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
        Public ReadOnly Property AlternateSelectableItem() As ISelectableItem
            Get
                ' The proxy is created once and then reused, so the alternate selection collection
                ' always sees the same ISelectableItem instance for this day.
                If Me.selectableItemProxy Is Nothing Then
                    Me.selectableItemProxy = New DaySelectableItemProxy(Me)
                End If
                Return Me.selectableItemProxy
            End Get
        End Property

#End Region

#End Region

        ''' <summary>
        ''' These two flags are shared, so Day and DaySelectableItemProxy report the same tab-stop
        ''' and drag behavior.
        ''' </summary>
        Friend Shared ReadOnly supportsTabStop As Boolean = True
        Friend Shared ReadOnly supportsDragging As Boolean = False

    End Class

    ''' <summary>
    ''' This presents a Day to the AlternateSelectedDateRanges selection logic. Limits and the
    ''' selected state are read from the alternate ranges, not from SelectedDateRanges.
    ''' </summary>
    Public Class DaySelectableItemProxy
        Implements ISelectableItem

        Private owningDay As Day = Nothing

        Friend Sub New(ByVal day As Day)
            Me.owningDay = day
        End Sub

        Public ReadOnly Property Day() As Day
            Get
                Return Me.owningDay
            End Get
        End Property

        Private ReadOnly Property IsSelectable() As Boolean Implements ISelectableItem.IsSelectable
            Get
                ' The limit here is MaxAlternateSelectedDays, with the same <= rule as
                ' Day.IsSelectable. For example, 5 alternate days selected with a maximum of 5
                ' still returns True.
                Return (owningDay.CalendarInfo.AlternateSelectedDateRanges.SelectedDaysCount <= owningDay.CalendarInfo.MaxAlternateSelectedDays AndAlso _
                        owningDay.EnabledResolved AndAlso owningDay.Date <= owningDay.CalendarInfo.MaxDate AndAlso owningDay.Date >= owningDay.CalendarInfo.MinDate)
            End Get
        End Property

        Private ReadOnly Property IsTabStop() As Boolean Implements ISelectableItem.IsTabStop
            Get
                Return Infragistics.Win.UltraWinSchedule.Day.supportsTabStop
            End Get
        End Property

        Private ReadOnly Property IsDraggable() As Boolean Implements ISelectableItem.IsDraggable
            Get
                Return Infragistics.Win.UltraWinSchedule.Day.supportsDragging
            End Get
        End Property

        Private ReadOnly Property IsSelected() As Boolean Implements ISelectableItem.IsSelected
            Get
                ' Unlike Day.SelectedInAlternateDateRanges, this does not check EnabledResolved
                ' and reads only whether the date exists in the alternate ranges.
                Return owningDay.CalendarInfo.AlternateSelectedDateRanges.Exists(owningDay.Date)
            End Get
        End Property
    End Class

	''' <summary>
	''' An object used to specify the look of a particular day.
	''' </summary>
	<Serializable(), TypeConverter(GetType(Infragistics.Win.UltraWinSchedule.DayLook.DayLookTypeConverter))> _
	Public Class DayLook
		Inherits Infragistics.Shared.SubObjectBase
		Implements System.Runtime.Serialization.ISerializable

#Region "Declarations"

		Private Const serializeTagEntry As String = "Tag"
		Private Const serializeAppearance As String = "Appearance"
		Private Const serializeHeaderAppearance As String = "HeaderAppearance"
		Private Const serializeDayNumber As String = "DayNumber"

		' Our owning calendar look object...
		' 
		Private owningCalendarLook As UltraCalendarLook = Nothing

		' Specifies if the object has an appearance...
		'
		Private dayAppearance As AppearanceHolder = Nothing
		Private dayHeaderAppearance As AppearanceHolder = Nothing

		Private dayNumberValue As Integer = 0

#End Region ' Declarations

#Region "Methods"

#Region "Constructor(s)"

		''' <summary>
		''' Initializes a new instance of a day look. For this constructor the Infragistics.Win.UltraWinSchedule.DayLook.CalendarLook property is set to Nothing.
		''' </summary>
		''' <param name="dayNumber">A number indicating the day of the week to which the day look pertains.</param>
		Public Sub New(ByVal dayNumber As Integer)
			' CalendarLook stays Nothing until InitCalendarLook attaches an owner. Until then, the
			' appearances have no collection.
			Me.dayNumberValue = dayNumber
		End Sub

		''' <summary>
		''' Initializes an instance of the object with the specified owning CalendarLook.
		''' </summary>
		''' <param name="owningCalendarLook">The CalendarLook object that provides the primary means for setting calendar formatting.</param>
		''' <param name="dayNumber">A number indicating the day of the week to which the day look pertains.</param>
		Friend Sub New(ByVal owningCalendarLook As UltraCalendarLook, ByVal dayNumber As Integer)
			Me.dayNumberValue = dayNumber
			Me.owningCalendarLook = owningCalendarLook

		End Sub

#End Region ' Constructor(s)

#Region "Serialization"

		''' <summary>
		''' Deserialization constructor
		''' </summary>
		''' <param name="info"></param>
		''' <param name="context"></param>
		''' <remarks></remarks>
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			' On a new object the appearance holders are Nothing, so ResetAppearance and
			' ResetHeaderAppearance do nothing here, and only the Tag is reset.
			Me.Reset()
			Dim b As System.Text.StringBuilder

			Dim serializationEntry As SerializationEntry

			Dim enumerator As SerializationInfoEnumerator = info.GetEnumerator()
			While enumerator.MoveNext()
				serializationEntry = enumerator.Current

				Select Case serializationEntry.Name
					Case serializeDayNumber
						Me.dayNumberValue = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(serializationEntry, GetType(Integer), Me.dayNumberValue), Integer)

					Case serializeAppearance
						Me.dayAppearance = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(serializationEntry, GetType(AppearanceHolder), Me.dayAppearance), AppearanceHolder)

					Case serializeHeaderAppearance
						Me.dayHeaderAppearance = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(serializationEntry, GetType(AppearanceHolder), Me.dayHeaderAppearance), AppearanceHolder)

					Case serializeTagEntry
						Me.DeserializeTag(serializationEntry)

					Case Else
                        ' The object being de-serialized has something that we 
                        ' are not expecting. Maybe more serializable members were
                        ' added in a future version.
                        b = New StringBuilder
                        b.Append("Invalid entry in de-serialization constructor." + vbLf + ChrW(13))
                        b.Append("Object being de-serialized:" + Me.GetType().Name + vbLf + ChrW(13))
                        b.Append("Invalid Entry:" + serializationEntry.ObjectType.Name + vbLf + ChrW(13))
				End Select

			End While

		End Sub

		' Implements ISerializable.GetObjectData
		' 
		''' <summary>
		''' Implements ISerializable.GetObjectData
		''' </summary>
		''' <param name="info"></param>
		''' <param name="context"></param>
		''' <remarks></remarks>
		Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData

			' DayNumber is always written because it identifies which day the look applies to.
			' Appearances are written only when they hold settings.
			Infragistics.Shared.Serialization.Utils.SerializeProperty(info, DayLook.serializeDayNumber, Me.dayNumberValue)

			Me.SerializeTag(info)

			If Me.ShouldSerializeAppearance() Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, DayLook.serializeAppearance, Me.dayAppearance)
			End If

			If Me.ShouldSerializeHeaderAppearance() Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, DayLook.serializeHeaderAppearance, Me.dayHeaderAppearance)
			End If

		End Sub

#End Region ' Serialization

#Region "InitCalendarLook"

		Friend Sub InitCalendarLook(ByVal owningCalendarLook As UltraCalendarLook)
			Me.owningCalendarLook = owningCalendarLook

			' Initialize the Appearance and HeaderAppearance collections.
			'
			If Not Me.owningCalendarLook Is Nothing Then
				If Not Me.dayAppearance Is Nothing Then
					' Holders that were deserialized or created before an owner existed have no
					' appearance collection. They are attached to the owner's Appearances here.
					Me.dayAppearance.Collection = Me.CalendarLook.Appearances
				End If

				If Not Me.dayHeaderAppearance Is Nothing Then
					Me.dayHeaderAppearance.Collection = Me.CalendarLook.Appearances
				End If
			End If

		End Sub

#End Region ' InitCalendarLook

#End Region ' Methods

#Region "Properties"

#Region "CalendarLook"

		''' <summary>
		''' The UltraCalendarLook to which the DayLook object belongs.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
		Public ReadOnly Property CalendarLook() As UltraCalendarLook
			Get
				Return Me.owningCalendarLook
			End Get
		End Property

#End Region ' CalendarLook

#Region "Appearance"

		''' <summary>
		''' Used to pass along appearance formatting properties from the DayLook object to the user interface elements of the day (formatted at the day level).
		''' </summary>
		<LocalizedDescription("LD_DayLook_P_Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property Appearance() As AppearanceBase
			Get
				' Create the appearance holder on first use...
				'
				If Me.dayAppearance Is Nothing Then
					' The holder is created on first read, and its change event is hooked so that
					' edits to the appearance reach OnSubObjectPropChanged.
					Me.dayAppearance = New AppearanceHolder
					AddHandler Me.dayAppearance.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				' The collection is reassigned on every read, so a holder created while
				' CalendarLook was Nothing picks up the owner's Appearances once the owner is set.
				If Not Me.CalendarLook Is Nothing Then
					Me.dayAppearance.Collection = Me.CalendarLook.Appearances
				End If

				Return Me.dayAppearance.Appearance
			End Get

			Set(ByVal value As AppearanceBase)
				' Determine if the Appearance has been created AND
				' is different from what is currently in 'Appearance'.
				'
				If Not Me.dayAppearance Is Nothing AndAlso Me.dayAppearance.HasAppearance AndAlso value Is Me.dayAppearance.Appearance Then
					Return
				End If

				If Me.dayAppearance Is Nothing Then
					Me.dayAppearance = New AppearanceHolder
					AddHandler Me.dayAppearance.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If Not Me.CalendarLook Is Nothing Then
					Me.dayAppearance.Collection = Me.CalendarLook.Appearances
				End If

				' The collection is set before the appearance is assigned, so the new value is
				' stored against the owner's Appearances when an owner exists.
				Me.dayAppearance.Appearance = value
				Me.NotifyPropChange(PropertyIds.Appearance)
			End Set
		End Property

#End Region ' Appearance

#Region "HeaderAppearance"

		''' <summary>
		''' Used to pass along appearance formatting properties from the DayLook object to the user interface elements of the header at the top of the day.
		''' </summary>
		<LocalizedDescription("LD_DayLook_P_HeaderAppearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property HeaderAppearance() As AppearanceBase
			Get
				If Me.dayHeaderAppearance Is Nothing Then
					' Same lazy creation and event hook as Appearance, kept separate so the header
					' has its own settings.
					Me.dayHeaderAppearance = New AppearanceHolder
					AddHandler Me.dayHeaderAppearance.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If Not Me.CalendarLook Is Nothing Then
					Me.dayHeaderAppearance.Collection = Me.CalendarLook.Appearances
				End If

				Return Me.dayHeaderAppearance.Appearance
			End Get

			Set(ByVal value As AppearanceBase)
				' Determine if the HeaderAppearance has been created AND
				' is different from what is currently in 'HeaderAppearance'.
				'
				If Not Me.dayHeaderAppearance Is Nothing AndAlso Me.dayHeaderAppearance.HasAppearance AndAlso value Is Me.dayHeaderAppearance.Appearance Then
					Return
				End If

				If Me.dayHeaderAppearance Is Nothing Then
					Me.dayHeaderAppearance = New AppearanceHolder
					AddHandler Me.dayHeaderAppearance.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If Not Me.CalendarLook Is Nothing Then
					Me.dayHeaderAppearance.Collection = Me.CalendarLook.Appearances
				End If

				Me.dayHeaderAppearance.Appearance = value
				Me.NotifyPropChange(PropertyIds.HeaderAppearance)
			End Set
		End Property

#End Region ' HeaderAppearance

#Region "HasAppearance"

		''' <summary>
		''' Returns whether a DayLook object has an appearance.
		''' </summary>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasAppearance() As Boolean
			Get
				' The holder can exist with no appearance in it, for example after a read of
				' Appearance, so both conditions are needed.
				Return Not Me.dayAppearance Is Nothing AndAlso Me.dayAppearance.HasAppearance
			End Get
		End Property

#End Region ' HasAppearance

#Region "HasHeaderAppearance"

		''' <summary>
		''' Returns whether a DayLook object has a header appearance.
		''' </summary>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasHeaderAppearance() As Boolean
			Get
				Return Not Me.dayHeaderAppearance Is Nothing AndAlso Me.dayHeaderAppearance.HasAppearance
			End Get
		End Property

#End Region ' HasHeaderAppearance

#Region "ShouldSerializeXXX Methods"

		Protected Function ShouldSerializeAppearance() As Boolean
			' HasAppearance is tested first, so ShouldSerialize is never called on a Nothing
			' holder.
			Return Me.HasAppearance AndAlso Me.dayAppearance.ShouldSerialize()
		End Function

		Protected Function ShouldSerializeHeaderAppearance() As Boolean
			Return Me.HasHeaderAppearance AndAlso Me.dayHeaderAppearance.ShouldSerialize()
		End Function

#End Region ' ShouldSerializeXXX Methods

#Region "ResetXXX Methods"

		''' <summary>
		''' Restores the Appearance to its default value.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetAppearance()

			If Me.HasAppearance Then
				' A notification is sent only when there was an appearance to reset.
				Me.dayAppearance.Reset()
				Me.NotifyPropChange(PropertyIds.Appearance)
			End If
		End Sub

		''' <summary>
		''' Restores the HeaderAppearance to its default value.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetHeaderAppearance()

			If Me.HasHeaderAppearance Then
				Me.dayHeaderAppearance.Reset()
				Me.NotifyPropChange(PropertyIds.HeaderAppearance)
			End If
		End Sub

#End Region ' ResetXXX Methods

#Region "DayNumber"

		''' <summary>
		''' A number indicating the day of the week to which the day look pertains.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), LocalizedDescription("LD_DayLook_P_DayNumber")> _
		Public ReadOnly Property DayNumber() As Integer

			Get
				Return Me.dayNumberValue
			End Get

		End Property

#End Region ' DayNumber

#End Region ' Properties

#Region "Reset"

		''' <summary>
		''' Restores the properties of the day look to their default values. For this method, all properties are reset.
		''' </summary>
		Public Sub Reset()

			Me.ResetTag()
			Me.ResetAppearance()
			Me.ResetHeaderAppearance()

		End Sub

#End Region ' Reset

#Region "ShouldSerialize"

		Public Function ShouldSerialize() As Boolean

			Return Me.ShouldSerializeTag() OrElse Me.ShouldSerializeAppearance() OrElse Me.ShouldSerializeHeaderAppearance()

		End Function

#End Region ' ShouldSerialize

#Region "SubObjectPropChangeHandler"

		''' <summary>
		''' Called when any of the child objects (sub-objects) of the object changes. Users typically need not process this, as it is handled internally.
		''' </summary>
		''' <param name="propChange">A PropChangeInfo object containing information specific to the change.</param>
		Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)

			' Determine if this message originated from the appearance.
			'
			If Me.HasAppearance AndAlso propChange.Source Is Me.dayAppearance.RootAppearance Then
				' Changes are routed by comparing the source with each holder's RootAppearance, so
				' a header change reports HeaderAppearance and not Appearance.
				Me.NotifyPropChange(PropertyIds.Appearance, propChange)
			End If

			' Check the header's appearance.
			'
			If Me.HasHeaderAppearance AndAlso propChange.Source Is Me.dayHeaderAppearance.RootAppearance Then
				' This check is independent of the one above, so both notifications fire if the
				' same source matches both holders.
				Me.NotifyPropChange(PropertyIds.HeaderAppearance, propChange)
			End If

		End Sub

#End Region ' SubObjectPropChangeHandler

#Region "Base Class Overrides"

		''' <summary>
		''' Returns a string that represents the current object.
		''' </summary>
		''' <returns>A string that represents the current object.</returns>
		''' <remarks>Returns the object name with the day number appended afterward.</remarks>
		Public Overrides Function ToString() As String
			' The day number is padded to width 3. For example, 5 gives "DayLook[  5]".
			Return "DayLook[" & dayNumberValue.ToString().PadLeft(3) & "]"
		End Function

#End Region ' Base Class Overrides

#Region "CLASS: DayLookTypeConverter"

		''' <summary>
		''' This type converter unifies the type with ExpandableObjectConverter and provides custom code serialization.
		''' </summary>
		''' <exclude />
		Public NotInheritable Class DayLookTypeConverter
			Inherits System.ComponentModel.ExpandableObjectConverter

			Public Overloads Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As Type) As Boolean

				' Return true if this type can be converted to an instance descriptor.
				'
				If destinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) Then
					' This makes the type usable by designer code serialization through an
					' InstanceDescriptor.
					Return True
				End If

				Return MyBase.CanConvertTo(context, destinationType)
			End Function

			Public Overloads Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object

				If destinationType Is Nothing Then
					' A Nothing destination type is rejected before any conversion is attempted.
					Throw New System.ArgumentNullException(SR.GetString("LE_ArgumentNullException_28"))
				End If

				If (destinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor)) AndAlso ((TypeOf value Is DayLook)) Then

					Dim look As DayLook = CType(value, DayLook)

					' Only the public Integer constructor is looked up, and only DayNumber is
					' passed to it. The final False marks the descriptor incomplete, so the
					' designer also writes the remaining properties after construction. If the
					' constructor is not found, the base conversion is used instead.
					Dim constructor As System.Reflection.ConstructorInfo = GetType(DayLook).GetConstructor(New Type() {GetType(Integer)})

					If Not constructor Is Nothing Then
						Return New System.ComponentModel.Design.Serialization.InstanceDescriptor(constructor, New Object() {look.DayNumber}, False)
					End If
				End If

				Return MyBase.ConvertTo(context, culture, value, destinationType)
			End Function
		End Class

#End Region ' CLASS: DayLookTypeConverter

	End Class

	''' <summary>
	''' An object used to specify a day of the calendar month by date number.
	''' </summary>
	<Serializable()> _
	 <TypeConverter(GetType(Infragistics.Win.UltraWinSchedule.DayOfMonth.DayOfMonthTypeConverter))>
	Public Class DayOfMonth
		Inherits Infragistics.Shared.SubObjectBase
		Implements System.Runtime.Serialization.ISerializable

#Region "Declarations"

		Private Const enabledDefault As Boolean = True
		Private Const minDayNumber As Integer = 1
		Private Const maxDayNumber As Integer = 31

		Private Const serializeTagEntry As String = "Tag"
		Private Const serializeEnabled As String = "Enabled"
		Private Const serializeDayNumber As String = "DayNumber"

		' The owningCalendarInfo object that created (and owns) this object. The 
		' owningCalendarInfo is responsible for maintaining event notification.
		'
		Private owningCalendarInfo As UltraCalendarInfo = Nothing

		' Identifies whether the day number is available or not.
		'
		Private enabledValue As Boolean = True

		' The day number.
		' 
		Private dayNumberValue As Integer = 1

#End Region ' Declarations

#Region "Methods"

#Region "Constructor"

		''' <summary>
		''' Initializes a new instance of a day of month object.
		''' </summary>
		''' <param name="dayNumber">An integer indicating the day of the month. </param>
		''' <remarks></remarks>
		Public Sub New(ByVal dayNumber As Integer)
			' Values above 31 throw here.
			If dayNumber > maxDayNumber Then
				Throw New System.ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_8"))
			End If

			Me.dayNumberValue = dayNumber
		End Sub

		Friend Sub New(ByVal owningCalendarInfo As UltraCalendarInfo, ByVal dayNumber As Integer)

			' The day number must be between 1 and 31.
			'
			If dayNumber < minDayNumber OrElse dayNumber > maxDayNumber Then
				Throw New System.ArgumentOutOfRangeException(SR.GetString("LER_Exception_365"), dayNumber, SR.GetString("LER_Exception_364", minDayNumber, maxDayNumber))
			End If

			Me.owningCalendarInfo = owningCalendarInfo
			Me.dayNumberValue = dayNumber

		End Sub

#End Region ' Constructor

#Region "Reset"

		''' <summary>
		''' Restores the properties of the day of month to their default values.
		''' </summary>
		Public Sub Reset()

			Me.ResetTag()
			Me.ResetEnabled()

		End Sub

#End Region ' Reset

#Region "InitCalendarInfo"

		Friend Sub InitCalendarInfo(ByVal calendarInfo As UltraCalendarInfo)
			' Set the owning calendar info for the DayOfMonth object.
			'
			Me.owningCalendarInfo = calendarInfo

		End Sub

#End Region ' InitCalendarInfo

#End Region ' Methods

#Region "Properties"

#Region "CalendarInfo"

		''' <summary>
		''' The UltraCalendarInfo object to which the object belongs.
		''' </summary>
		<Browsable(False), EditorBrowsable(EditorBrowsableState.Advanced), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property CalendarInfo() As UltraCalendarInfo
			Get
				Return Me.owningCalendarInfo
			End Get
		End Property

#End Region ' CalendarInfo

#Region "GetHashCode"

		''' <summary>
		''' Returns the hash code of the object, which is its day number.
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Overrides Function GetHashCode() As Integer

			' The hash is the day number itself, for example 1 to 31 for a number that passed the
			' Friend constructor's check.
			Return Me.dayNumberValue

		End Function

#End Region ' GetHashCode

#Region "DayNumber"

		''' <summary>
		''' Integer indicating the day of the month.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property DayNumber() As Integer

			Get
				Return Me.dayNumberValue
			End Get

		End Property

#End Region ' DayNumber

		Public Function ShouldSerialize() As Boolean

			Return Me.ShouldSerializeTag() OrElse Me.ShouldSerializeEnabled()

		End Function

#Region "Serialization"

		''' <summary>
		''' Deserialization constructor
		''' </summary>
		''' <param name="info"></param>
		''' <param name="context"></param>
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			' Call Reset() in case a future version serializes additional
			' object categories which are to be reset when deserialization occurs.
			Me.Reset()

			Dim serializationEntry As SerializationEntry

			Dim enumerator As SerializationInfoEnumerator = info.GetEnumerator()
			While enumerator.MoveNext()
				serializationEntry = enumerator.Current

				Select Case serializationEntry.Name
					Case DayOfMonth.serializeTagEntry
						Me.DeserializeTag(serializationEntry)

					Case DayOfMonth.serializeEnabled
						' The current value is the fallback when the entry cannot be read as a
						' Boolean.
						Me.enabledValue = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(serializationEntry, GetType(Boolean), Me.enabledValue), Boolean)

					Case DayOfMonth.serializeDayNumber
						Me.dayNumberValue = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(serializationEntry, GetType(Integer), Me.dayNumberValue), Integer)

					Case Else
                        ' Not doing anything here. We may add new properties to serialization
                        ' in future versions of the control, so it is OK to just ignore
                        ' properties we don't recognize.
                        Exit Select
				End Select

			End While

		End Sub

		''' <summary>
		''' Implements ISerializable.GetObjectData
		''' </summary>
		''' <param name="info"></param>
		Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData

			If Me.ShouldSerializeEnabled() Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, DayOfMonth.serializeEnabled, Me.enabledValue)
			End If

			Me.SerializeTag(info)

			' DayNumber is always written because it identifies the day of the month. Enabled is
			' written only when it is False.
			Infragistics.Shared.Serialization.Utils.SerializeProperty(info, DayOfMonth.serializeDayNumber, Me.dayNumberValue)

		End Sub

#End Region ' Serialization

#Region "Enabled"

		''' <summary>
		''' Indicates if the day is available or not.
		''' </summary>
		''' <remarks>When Enabled is set to False, the user is 
		''' not permitted to interact with the day.</remarks>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property Enabled() As Boolean

			Get
				Return Me.enabledValue
			End Get

			Set(ByVal value As Boolean)
				If value = Me.enabledValue Then
					Return
				End If

				Me.enabledValue = value
				Me.NotifyPropChange(PropertyIds.Enabled)
			End Set

		End Property

		Protected Function ShouldSerializeEnabled() As Boolean

			' Only a value of False differs from the default, so only a disabled day writes
			' Enabled.
			Return Me.enabledValue <> DayOfMonth.enabledDefault

		End Function

		''' <summary>
		''' Restores the Enabled to its default value.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetEnabled()

			Me.Enabled = DayOfMonth.enabledDefault

		End Sub

#End Region ' Enabled

#End Region ' Properties

#Region "Base Class Overrides"

		''' <summary>
		''' Returns a string that represents the current object.
		''' </summary>
		''' <returns>A string that represents the current object.</returns>
		''' <remarks>Returns the object name with the number appended afterward.</remarks>
		Public Overrides Function ToString() As String
			' The number is padded to width 2. For example, 7 gives "DayOfMonth[ 7]".
			Return Me.GetType().Name & "[" & dayNumberValue.ToString().PadLeft(2) & "]"
		End Function

#End Region ' Base Class Overrides

#Region "CLASS: DayOfMonthTypeConverter"

		''' <summary>
		''' This type converter unifies the type with ExpandableObjectConverter and provides custom code serialization.
		''' </summary>
		''' <exclude />
		Public NotInheritable Class DayOfMonthTypeConverter
			Inherits System.ComponentModel.ExpandableObjectConverter

			Public Overloads Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As Type) As Boolean

				' Return true if this type can be converted to an instance descriptor.
				'
				If destinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) Then
					Return True
				End If

				Return MyBase.CanConvertTo(context, destinationType)
			End Function

			Public Overloads Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object

				If destinationType Is Nothing Then
					Throw New System.ArgumentNullException(SR.GetString("LE_ArgumentNullException_28"))
				End If

				If (destinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor)) AndAlso ((TypeOf value Is DayOfMonth)) Then

                    Dim dayItem As DayOfMonth = CType(value, DayOfMonth)

                    Dim constructor As System.Reflection.ConstructorInfo = GetType(DayOfMonth).GetConstructor(New Type() {GetType(Integer)})

                    If (Not constructor Is Nothing) Then
                        ' The nested converter can read the private dayNumberValue directly. It is
                        ' the only constructor argument, so Enabled and Tag are left for the
                        ' designer to write separately, because the descriptor is marked
                        ' incomplete.
                        Return New System.ComponentModel.Design.Serialization.InstanceDescriptor(constructor, New Object() {dayItem.dayNumberValue}, False)
                    End If
                End If

                Return MyBase.ConvertTo(context, culture, value, destinationType)
            End Function
		End Class

#End Region ' CLASS: DayOfMonthTypeConverter

	End Class

End Namespace
