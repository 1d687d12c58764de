#Region " Imports "

Imports System
Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports System.Runtime.Serialization
Imports System.Text

#End Region

Namespace Infragistics.Win.UltraWinSchedule
	#Region "Year Class"
	
	''' <summary>
	''' A class that represents a visible year on the UltraCalendar.
	''' </summary>
	<Serializable()> _
	Public Class Year
		Inherits Infragistics.Shared.SubObjectBase
		Implements ISerializable

		''' <summary>
		''' Years are enabled unless set otherwise. This also decides when Enabled is serialized.
		''' </summary>
		Private Const enabledDefault As Boolean = True

		Private enabledValue As Boolean

		Private startOfWeekOneValue As DateTime

		''' <summary>
		''' Shared and never assigned. It serves only as the "not computed" marker for
		''' startOfWeekOneValue.
		''' </summary>
		Private Shared startOfWeekOneDefault As DateTime

		''' <summary>
		''' The owning UltraCalendarInfo
		''' </summary>
		Private owningCalendarInfo As UltraCalendarInfo = Nothing

		''' <summary>
		''' The year This object represents.
		''' </summary>
		Private yearValue As Integer = 0

		''' <summary>
		''' Subscript for the months collection is month index, 0=Jan. 11=Dec.
		''' The contained object may be null
		''' </summary>
		Private months As Month() = New Month(11) {}

		''' <summary>
		''' Subscript for the weeks collection is week-1. Range for week is 1-54
		''' The contained object may be null
		''' </summary>
		Private weeks As Week() = New Week(53) {}

		''' <summary>
		''' Sub collection of Appointments representing all appointments in this year. 
		''' This collection will be null until it is referenced for the first time.
		''' <seealso cref="Appointments"/>
		''' </summary>
		Private appointmentsValue As AppointmentsSubsetCollection = Nothing

		''' <summary>
		''' Sub collection of holidays representing all holidays in this year. 
		''' This collection will be null until it is referenced for the first time.
		''' <seealso cref="Holidays"/>
		''' </summary>
		Private holidaysValue As HolidaysSubsetCollection = Nothing

		''' <summary>
		''' Sub collection of notes representing all notes in this year. 
		''' This collection will be null until it is referenced for the first time.
		''' <seealso cref="Notes"/>
		''' </summary>
		Private notesValue As NotesSubsetCollection = Nothing

		'12/15/06 - Calc Startup perf
		'Added code to check for week version chagnes
		''' <summary>
		''' Last week version initialized to -1. "Weeks" array will be 
		''' reset when CalendarInfo.WeekVersion is incremented
		''' </summary>
		Private weekVersion As Integer = -1

		'12/15/06 - Calc Startup perf
		'Added code to check for week version chagnes
		Private lastWeekInYear As Integer = -1


		''' <summary>
		''' The WasInitializeEventInvoked flag is used to determine what needs
		''' to happen when an object is retrieved from the calendar.
		'''  If this value is false, an Initialize event should be invoked before
		''' the object is returned to the user.
		''' </summary>
		'12/11/02 UWC28 - Initialize XXX
		'Added the InitializeXXX events to the UltraCalendarInfo object
		Private wasInitializeEventInvokedValue As Boolean = False

		''' <summary>
		''' Creates a Year object.
		''' </summary>
		''' <param name="owningCalendarInfo">The owning UltraCalendarInfo object.</param>
		''' <param name="year">The year that this object represents.</param>
		Friend Sub New(ByVal owningCalendarInfo As UltraCalendarInfo, _
			ByVal year As Integer)
			' Set the UltraCalendarInfo for this object.
			Me.owningCalendarInfo = owningCalendarInfo

			' Set the year this object represents.
			Me.yearValue = year

			' Set all defaults
			Reset()

			' Set the weekVersion
			UpdateWeekVersionInfo()
		End Sub

		' 12/15/06 - Calc Startup perf
		' Added code to check for week version chagnes
		Private Sub UpdateWeekVersionInfo()
			' Recompute only when the calendar's WeekVersion has moved on. Weeks 1 through the new
			' last week number are kept. Higher weeks lose their handler and their slot, so a
			' dropped week no longer raises changes into this year.
			If Me.weekVersion <> Me.CalendarInfo.WeekVersion Then
				Me.startOfWeekOneValue = Me.CalendarInfo.GetDateForFirstDayOfWeek(1, Me.yearValue)
				Me.lastWeekInYear = Me.CalendarInfo.LastWeekNumberInYear(Me.yearValue)

				' Clear EvntHandlers and references to all weeks outside 
				' the range of previously verified last week number and the 
				' current week version
				Dim i As Integer
				' Index is week-1. For example, if the last week is 52, this clears indexes 52 and
				' 53 (weeks 53 and 54). If the last week is 54, the loop does nothing.
				For i = Me.lastWeekInYear + 1 To 54
					Dim w As Week = Me.weeks(i - 1)
					If Not w Is Nothing Then
						RemoveHandler w.SubObjectPropChanged, Me.SubObjectPropChangeHandler
						Me.weeks(i - 1) = Nothing
					End If
				Next i

				' Record the version only after the clearing, so a later call under the same
				' version leaves every array slot untouched.
				Me.weekVersion = Me.CalendarInfo.WeekVersion

			End If
		End Sub

		''' <summary>
		''' Resets this object to its default values.
		''' </summary>
		Public Sub Reset()
			' Keeps WasInitializeEventInvoked as it is, so resetting properties does not make the
			' Initialize event fire again.
			Reset(False)
		End Sub

		''' <summary>
		''' When resetInitializedFlag is True, this year and every existing month and week fire
		''' their Initialize event again the next time they are fetched.
		''' </summary>
		Friend Sub Reset(ByVal resetInitializedFlag As Boolean)
			' Goes through the Enabled setter, so a change from False raises a property
			' notification.
			ResetEnabled()
			ResetStartOfWeekOne()
			ResetTag()
			'12/11/02 UWC28 - Initialize XXX
			'Added the InitializeXXX events to the UltraCalendarInfo object
			If resetInitializedFlag Then
				Me.wasInitializeEventInvokedValue = False
			End If

			' Reset each contained Month object.
			ResetMonths(resetInitializedFlag)

			' Reset each contained Week object.
			ResetWeeks(resetInitializedFlag)
		End Sub
		''' <summary>
		''' Only months already created are reset; no Month is created here.
		''' </summary>
		Private Sub ResetMonths(ByVal resetInitializedFlag As Boolean)
			Dim i As Integer
			For i = 0 To Me.months.Length - 1
				If Not months(i) Is Nothing Then
					months(i).Reset(resetInitializedFlag)
					If resetInitializedFlag Then
						months(i).WasInitializeEventInvoked = False
					End If
				End If
			Next i
		End Sub
		''' <summary>
		''' Only weeks already created are reset; no Week is created here.
		''' </summary>
		Private Sub ResetWeeks(ByVal resetInitializedFlag As Boolean)
			Dim i As Integer
			For i = 0 To Me.weeks.Length - 1
				If Not weeks(i) Is Nothing Then
					weeks(i).Reset(resetInitializedFlag)
					If resetInitializedFlag Then
						weeks(i).WasInitializeEventInvoked = False
					End If
				End If
			Next i
		End Sub
		''' <summary>
		''' Returns whether the <see cref="Month"/> object for the specified month has already been created.
		''' </summary>
		''' <param name="month">The month relative to this year. Valid values are from 1 to 12, inclusive.</param>
		''' <returns>True if the Month object exists; otherwise false.</returns>
		Friend Function MonthExists( _
			ByVal month As Integer) As Boolean
			' Enforce the month is a valid value.
			If month < 1 OrElse month > 12 Then
				Dim msg As New StringBuilder(100)
				msg.Append("Invalid value '")
				msg.Append(month.ToString())
				msg.Append("' supplied for month number.  Must be in the range 1-12.")

				Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_112"), msg.ToString())
			End If

			' Retrieve the cooresponding element. Remember that the array slement month-1 represents month.
			Return Not Me.months(month - 1) Is Nothing
		End Function
		''' <summary>
		''' Checks only the 1-54 range and does not refresh the week version. It reports the array
		''' as it currently stands.
		''' </summary>
		Friend Function WeekExists( _
			ByVal week As Integer) As Boolean
			' Enforce the week is a valid value.
			If week < 1 OrElse week > 54 Then
				Dim msg As New StringBuilder(100)
				msg.Append("Invalid value '")
				msg.Append(week.ToString())
				msg.Append("' supplied for week number.  Must be in the range 1-54.")

				Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_114"), msg.ToString())
			End If

			' Retrieve the cooresponding element. Remember that the array slement week-1 represents week.
			Return Not Me.weeks(week - 1) Is Nothing
		End Function
		''' <summary>
		''' Returns one of the <see cref="Month"/> objects owned by this year object. If the <see cref="Month"/> object does not exist, this method will create it.
		''' </summary>
		''' <param name="month">The month relative to this year. Valid values are from 1 to 12, inclusive.</param>
		''' <returns>A Month is returned. If it did not already exist (and was therefore created) this method will return a newly created Month. If the month did 
		''' exist, then the existing Month object is returned.</returns>
		Friend Function GetMonth( _
			ByVal month As Integer) As Month
			' Enforce the month is a valid value.
			If month < 1 OrElse month > 12 Then
				Dim msg As New StringBuilder(100)
				msg.Append("Invalid value '")
				msg.Append(month.ToString())
				msg.Append("' supplied for month number.  Must be in the range 1-12.")

				Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_112"), msg.ToString())
			End If

			' Retrieve the cooresponding element. Remember that the array slement month-1 represents month.
			If months(month - 1) Is Nothing Then
				' If it does not exist, create it.
				months(month - 1) = New Month(owningCalendarInfo, Me, month)

				'12/11/02 UWC28 - Initialize XXX
				'Added the InitializeXXX events to the UltraCalendarInfo object
				AddHandler months(month - 1).SubObjectPropChanged, SubObjectPropChangeHandler
			End If

			'12/11/02 UWC28 - Initialize XXX
			'Added the InitializeXXX events to the UltraCalendarInfo object
			' call VerifyInitializeEventWasInvoked so this month object will
			' be initialized if its the first time being returned to the user
			months(month - 1).VerifyInitializeEventWasInvoked()

			' Return the cooresponding element.
			Return months(month - 1)
		End Function

		''' <summary>
		''' Returns a Week object representing the <paramref name="week"/> number of this year.
		''' </summary>
		''' <param name="week">The week relative to this year. Valid values are from 1 to 54, inclusive.</param>
		''' <returns>A Week object representing the requested <paramref name="week"/> is returned.</returns>
		Friend Function GetWeek( _
			ByVal week As Integer) As Week
			' Enforce the week is a valid value.
			If week < 1 OrElse week > 54 Then
				Dim msg As New StringBuilder(100)
				msg.Append("Invalid value '")
				msg.Append(week.ToString())
				msg.Append("' supplied for week number.  Must be in the range 1-54.")

				Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_114"), msg.ToString())
			End If

			' 12/15/06 - Calc Startup perf
			' Added code to check for week version chagnes
			Me.UpdateWeekVersionInfo()

			' Retrieve the coresponding element. Remember that the array slement week-1 represents week.
			If weeks(week - 1) Is Nothing Then
				' Only a missing week can reach this check. The refresh above has already cleared
				' any stored week beyond the last week. A week inside 1-54 but past this year's
				' last week, such as 53 in a 52-week year, is rejected rather than created.
				If week > Me.lastWeekInYear Then
					' If the week is outside the accept range for this 
					' CalendarInfo's WeekVersion
					' throw an error to prevent a re-set of the weeks collection
					' everytime the week version is changed
					Dim formatString As String
					' The calendar builds the message; it is passed as the exception message.
					formatString = CalendarInfo.WeekDoesNotExistErrorString(week, Me.yearValue)

					Throw New ArgumentOutOfRangeException( _
						SR.GetString("LE_ArgumentOutOfRangeException_49"), _
						formatString)
				End If

				' If it does not exist, create it.
				weeks(week - 1) = New Week(owningCalendarInfo, Me, week)

				'12/11/02 UWC28 - Initialize XXX
				'Added the InitializeXXX events to the UltraCalendarInfo object
				AddHandler weeks(week - 1).SubObjectPropChanged, SubObjectPropChangeHandler
			End If

			'12/11/02 UWC28 - Initialize XXX
			'Added the InitializeXXX events to the UltraCalendarInfo object
			' call VerifyInitializeEventWasInvoked so this Week object will
			' be initialized if its the first time being returned to the user
			weeks(week - 1).VerifyInitializeEventWasInvoked()

			' Return the cooresponding element.
			Return weeks(week - 1)
		End Function

		''' <summary>
		''' Deserialization Constructor
		''' </summary>
		''' <param name="info"></param>
		''' <param name="context"></param>
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			' The owner is not known yet, so UpdateWeekVersionInfo is not called here. weekVersion
			' stays -1, and the first refresh after InitCalendarInfo recomputes the week data.
			' That refresh may drop restored weeks beyond the current last week.
			Me.Reset()

			Dim deserMonthNumber As Integer
			Dim enumerator As SerializationInfoEnumerator = info.GetEnumerator()

			While enumerator.MoveNext()
				Dim entry As SerializationEntry = enumerator.Current

				' Month and Week entries are recognised by their type, because their names are
				' bare numbers. All other entries are matched by name, and names not listed are
				' ignored.
				If entry.ObjectType Is GetType(Month) Then

					' Entry names are the 1-based numbers written by GetObjectData, so "3"
					' restores index 2. A name outside 1-12 throws here.
					deserMonthNumber = Int32.Parse(entry.Name) - 1

					Me.months(deserMonthNumber) = _
				  DirectCast(Utils.DeserializeProperty(entry, _
				  GetType(Month), Me.months(deserMonthNumber)), Month)

				ElseIf entry.ObjectType Is GetType(Week) Then

					' Same scheme as months. Names run 1-54 and map to indexes 0-53.
					Dim deserWeekNumber As Integer = Int32.Parse(entry.Name) - 1

					Me.weeks(deserWeekNumber) = _
				  DirectCast(Utils.DeserializeProperty(entry, _
				  GetType(Week), Me.weeks(deserWeekNumber)), Week)

				Else
					Select Case entry.Name
						Case "Enabled"
							Me.enabledValue = DirectCast(Utils.DeserializeProperty(entry, GetType(Boolean), Me.enabledValue), Boolean)
						Case TagSerializationName ' "Tag"
							Me.DeserializeTag(entry)
						Case "YearNumber"
							' Without this entry yearValue stays 0, which is why GetObjectData
							' always writes it.
							Me.yearValue = DirectCast(Utils.DeserializeProperty(entry, GetType(Int32), Me.yearValue), Int32)
					End Select
				End If
			End While

		End Sub
		Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
			' Serialized each non-null month
			Dim i As Integer
			For i = 0 To Me.months.Length - 1
				If Not Me.months(i) Is Nothing AndAlso Me.months(i).ShouldSerialize() Then
					' The key is the 1-based month number, matching the parse in the
					' deserialization constructor.
					Utils.SerializeProperty(info, months(i).MonthNumber.ToString(), months(i))
				End If
			Next i

			' 12/15/06 - Calc Startup perf
			' Added code to check for week version chagnes
			Me.UpdateWeekVersionInfo()

			'Serialized each non-null week
			Dim j As Integer
			' UpdateWeekVersionInfo has just cleared weeks beyond the current last week, so only
			' weeks valid under the current week numbering are written.
			For j = 0 To Me.weeks.Length - 1
				If Not Me.weeks(j) Is Nothing AndAlso Me.weeks(j).ShouldSerialize() Then
					Utils.SerializeProperty(info, weeks(j).WeekNumber.ToString(), weeks(j))
				End If
			Next j

			If Me.ShouldSerializeEnabled() Then
				Utils.SerializeProperty(info, "Enabled", enabledValue)
			End If

			' Serialize the tag property
			Me.SerializeTag(info)

			' Always written, even when nothing else is. The deserialization constructor needs it
			' to restore the year.
			Utils.SerializeProperty(info, "YearNumber", Me.yearValue)
		End Sub
		''' <summary>
		''' True when Enabled or Tag differ from their defaults, or when any existing month has
		''' something to save.
		''' </summary>
		Friend Function ShouldSerialize() As Boolean
			If Me.ShouldSerializeEnabled() OrElse Me.ShouldSerializeTag() Then
				Return True
			End If

			' At least one month is unique, Serialize it.
			Dim i As Integer
			For i = 0 To Me.months.Length - 1
				If Not Me.months(i) Is Nothing AndAlso Me.months(i).ShouldSerialize() Then
					Return True
				End If
			Next i

			Return False
		End Function


		''' <summary>
		''' Restored months and weeks get their owner and their change handler here. The
		''' deserialization constructor attaches neither.
		''' </summary>
		Friend Sub InitCalendarInfo(ByVal owningCalendarInfo As UltraCalendarInfo)
			Me.owningCalendarInfo = owningCalendarInfo
			Dim i As Integer

			' Pass the UltraCalendarInfo reference to any contained Month object
			For i = 0 To Me.months.Length - 1
				If Not Me.months(i) Is Nothing Then
					Me.months(i).InitCalendarInfo(owningCalendarInfo, Me)

					AddHandler Me.months(i).SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If
			Next i

			' Pass the UltraCalendarInfo reference to any contained Week object
			For i = 0 To Me.weeks.Length - 1
				If Not Me.weeks(i) Is Nothing Then
					Me.weeks(i).InitCalendarInfo(owningCalendarInfo, Me)

					AddHandler Me.weeks(i).SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If
			Next i

		End Sub

		''' <summary>
		''' Indicates the UltraCalendarInfo instance this Year object is associated with.
		''' </summary>
		Public ReadOnly Property CalendarInfo() As UltraCalendarInfo
			Get
				Return Me.owningCalendarInfo
			End Get
		End Property

		''' <summary>
		''' Designates the collection of Appointment objects that are within this Year.
		''' </summary>
		''' <remarks><p>This collection contains all appointments within a specific Year. The Appointment objects 
		''' returned in this collection are ordered by start time.</p></remarks>
		<LocalizedCategory("LC_Data"), _
		LocalizedDescription("LD_Year_P_Appointments"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property Appointments() As AppointmentsSubsetCollection
			Get
				' 12/20/07 - BR29797
				' If we already had an appts collection and its LogicalDayVersion
				' is different than the calendar info then dispose the collection
				' so we will be forced to create a new one below with the current
				' values
				If Not Me.appointmentsValue Is Nothing AndAlso _
					Me.appointmentsValue.LogicalDayVersion <> Me.owningCalendarInfo.LogicalDayVersion Then
					' The cached range depends on the logical day offset, so a LogicalDayVersion
					' change forces a rebuild with the current offset.
					Me.appointmentsValue.Dispose()
					Me.appointmentsValue = Nothing
				End If

				If Me.appointmentsValue Is Nothing Then
					' 8/18/08 - Logical Day Support
					Dim startInclusive As DateTime = New DateTime(Me.yearValue, 1, 1)
					Dim endInclusive As DateTime = New DateTime(Me.yearValue, 12, 31)

					' With no owner, the plain calendar-year range is used.
					If Me.owningCalendarInfo IsNot Nothing Then

						If Me.owningCalendarInfo.IsLogicalDayDifferent Then

							Me.owningCalendarInfo.ApplyLogicalDayOffset(startInclusive)

							' 11/17/10 - TFS61340
							' Expanded the range using this method so it only needs to be done once.
							Dim logicalDayStart As DateTime
							' endInclusive is both the input and the output, so only the end of
							' the extent is kept. logicalDayStart is not used.
							Me.owningCalendarInfo.GetLogicalDayExtent(endInclusive, logicalDayStart, endInclusive)
						End If
					End If

					'12/11/02 UWC28 - Initialize XXX
					'Added the InitializeXXX events to the UltraCalendarInfo object
					' implicitly call methods on AppointmentsSubsetCollection 
					' object to ensure that Initialize event is fired for 
					' the day, month, week, year and protion object as 
					' approriate
					Me.appointmentsValue = New AppointmentsSubsetCollection(Me.owningCalendarInfo, startInclusive, endInclusive, True)
				End If
				Return Me.appointmentsValue
			End Get
		End Property

		''' <summary>
		''' Designates the collection of <see cref="Holiday"/> objects within the Year.
		''' </summary>
		<LocalizedCategory("LC_Data"), _
		LocalizedDescription("LD_Year_P_Holidays"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property Holidays() As HolidaysSubsetCollection
			Get
				If Me.holidaysValue Is Nothing Then
					' Built once and reused. Unlike Appointments, this range is not adjusted for
					' the logical day and is not rebuilt on a LogicalDayVersion change.
					Me.holidaysValue = New HolidaysSubsetCollection(Me.owningCalendarInfo, New DateTime(Me.yearValue, 1, 1), New DateTime(Me.yearValue, 12, 31))
				End If
				Return Me.holidaysValue
			End Get
		End Property

		''' <summary>
		''' Designates the collection of <see cref="Note"/> objects contained in the Year.
		''' </summary>
		<LocalizedCategory("LC_Data"), _
		LocalizedDescription("LD_Year_P_Notes"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property Notes() As NotesSubsetCollection
			Get
				If Me.notesValue Is Nothing Then
					' Built once and reused with the plain calendar-year range, as for Holidays.
					Me.notesValue = New NotesSubsetCollection(Me.owningCalendarInfo, New DateTime(Me.yearValue, 1, 1), New DateTime(Me.yearValue, 12, 31))
				End If
				Return Me.notesValue
			End Get
		End Property

		''' <summary>
		''' Specifies whether or not the year is enabled.  If <b>false</b>, all days in the modeled year will be disabled.
		''' </summary>
		''' <remarks>
		''' <p class="note">
		''' <b>Note:</b> This property can be further controlled by specifying whether or seperate months and 
		''' days are enabled.  When conflicts arise the more specific object will handle the request.  
		''' That is, a disabled month within an enabled year will pick up the <b>Enabled</b> property from the 
		''' month object.  On the other hand, disabling the year after a month has been enabled will 
		''' pick up the enabled state from the year object.  The hierarchy is day, month, and finally year.
		''' </p>
		''' </remarks>
		''' <seealso cref="Year.EnabledResolved"/>
		<LocalizedCategory("LC_Behavior"), _
		LocalizedDescription("LD_Year_P_Enabled"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property Enabled() As Boolean
			Get
				Return Me.enabledValue
			End Get
			Set(ByVal value As Boolean)
				' Raises a notification only on an actual change.
				If value <> Me.enabledValue Then
					Me.enabledValue = value

					Me.NotifyPropChange(PropertyIds.Enabled)
				End If
			End Set
		End Property
		''' <summary>
		''' Only the non-default value False is persisted.
		''' </summary>
		Protected Function ShouldSerializeEnabled() As Boolean
			Dim defValue As Boolean = enabledDefault
			Return enabledValue <> defValue
		End Function
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetEnabled()
			Me.Enabled = enabledDefault
		End Sub

		''' <summary>
		''' Specifies this year's relationship to the calendar year. Always represents the actual year.
		''' </summary>
		<LocalizedCategory("LC_Data"), _
		LocalizedDescription("LD_Year_P_YearNumber"), _
	   DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public ReadOnly Property YearNumber() As Integer
			Get
				Return Me.yearValue
			End Get
		End Property
		''' <summary>
		''' YearNumber is always persisted, because restoring a Year depends on it.
		''' </summary>
		Protected Function ShouldSerializeYearNumber() As Boolean
			Return True
		End Function

		''' <summary>
		''' Returns true if there are any appointments, holidays or notes in this year.
		''' </summary>
		''' <seealso cref="UltraCalendarInfo.GetActiveYears"/>
		''' <seealso cref="Month.HasActivity"/>
		''' <seealso cref="Day.HasActivity"/>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasActivity() As Boolean
			Get
				' Reading Count creates each collection on first use. Evaluation stops at the
				' first non-empty one.
				Return Me.Appointments.Count > 0 OrElse _
					Me.Holidays.Count > 0 OrElse _
					Me.Notes.Count > 0
			End Get
		End Property

		''' <summary>
		''' Identifies whether or not this year is a leap year.
		''' </summary>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property IsLeapYear() As Boolean
			Get
				Return Date.IsLeapYear(Me.yearValue)
			End Get
		End Property

		''' <summary>
		''' Returns the date time representing the first day of the first week (according to <see cref="UltraCalendarInfo.WeekVersion"/>) in this year.
		''' </summary>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Friend ReadOnly Property StartOfWeekOne() As DateTime
			Get

				' 12/15/06 - Calc Startup perf
				' Added code to check for week version chagnes
				Me.UpdateWeekVersionInfo()

				' startOfWeekOneDefault is never assigned, so it holds the default DateTime. A
				' value equal to it means "not computed yet", as after ResetStartOfWeekOne.
				If Me.startOfWeekOneValue = startOfWeekOneDefault Then
					Me.startOfWeekOneValue = Me.CalendarInfo.GetDateForFirstDayOfWeek(1, Me.yearValue)
				End If
				Return Me.startOfWeekOneValue
			End Get
		End Property

		<EditorBrowsable(EditorBrowsableState.Never)> _
		Friend Sub ResetStartOfWeekOne()
			Me.startOfWeekOneValue = startOfWeekOneDefault
		End Sub

		''' <summary>
		''' This property resolves the Enabled property through the parent object chain. 
		''' </summary>
		''' <remarks>
		''' The order is Year, Month, Week, Day.
		''' </remarks>
		''' <seealso cref="Year.Enabled"/>
		<LocalizedCategory("LC_Behavior"), _
		LocalizedDescription("LD_Year_P_EnabledResolved"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property EnabledResolved() As Boolean
			Get
				' Resolution is delegated to the owning calendar, so an owner must be set.
				Return Me.CalendarInfo.IsYearEnabled(Me.yearValue)
			End Get
		End Property

		''' <summary>
		''' Internal Raise Property Change Notification
		''' </summary>
		Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)
			' Uses an exact type comparison. A source of a derived or unrelated type raises no
			' notification.
			If propChange.Source.GetType() Is GetType(Month) Then
				Me.NotifyPropChange(PropertyIds.Month, propChange)

			ElseIf propChange.Source.GetType() Is GetType(Week) Then
				Me.NotifyPropChange(PropertyIds.Week, propChange)
			End If
		End Sub

		''' <summary>
		''' Overridden. Returns the name of the object as well as the year number that this object represents.
		''' </summary>
		''' <returns>The string representation of this object.</returns>
		Public Overrides Function ToString() As String
			Return Me.GetType().Name + " {YearNumber = " + Me.YearNumber.ToString() + "}"
		End Function

		'12/11/02 UWC28 - Initialize XXX
		'Added the InitializeXXX events to the UltraCalendarInfo object
		''' <summary>
		''' Gets or sets whether an "Initialize" event has been invoked for this object.
		''' </summary>
		Friend Property WasInitializeEventInvoked() As Boolean
			Get
				Return Me.wasInitializeEventInvokedValue
			End Get
			Set(ByVal Value As Boolean)
				Me.wasInitializeEventInvokedValue = Value
			End Set
		End Property

		'12/11/02 UWC28 - Initialize XXX
		'Added the InitializeXXX events to the UltraCalendarInfo object
		''' <summary>
		''' Fires an "Initialize" event if one hasn't already been 
		''' fired for this object. This ensures that the Initialize event
		''' is fired before the object is returned to the user
		''' </summary>
		Friend Sub VerifyInitializeEventWasInvoked()
			If Not Me.wasInitializeEventInvokedValue Then
				If Not Me.owningCalendarInfo Is Nothing Then
					' The flag is set before the event fires, so a handler that fetches this year
					' again does not fire it a second time. With no owner, nothing fires and the
					' flag stays False, so the event fires on the first call after an owner is
					' set.
					Me.wasInitializeEventInvokedValue = True
					Me.owningCalendarInfo.FireInitializeYear(New InitializeYearEventArgs(Me))
				End If
			End If
		End Sub
	End Class
	
	#End Region

End Namespace
