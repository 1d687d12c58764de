Imports System
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization

Namespace Infragistics.Win.UltraWinSchedule

	''' <summary>
	''' UltraScheduleControlBase allows you customize a specified month allowing you completely
	''' control the rendering and selectability. Unlike UltraCalendarInfo, it allows you to programatically
	''' disable certain months from appearing in the UltraScheduleControlBase. Some possible uses
	''' of this might be to disable blackout dates.  If the month is disabled, no user interaction
	''' is allowed.  The settings of an enabled month are propogated down to the underlying day.
	''' Since the default is for all months to be visible, only the months that require alterations 
	''' need to be included in the Months collection.
	''' </summary>
	<Serializable()> _
	Public Class Month
		Inherits SubObjectBase
		Implements ISerializable, ISelectableItem

		' Data members

		' Defaults
		Private Const enabledDefault As Boolean = True

		' Those that correspond to properties
		Private enabledValue As Boolean

		' Others
		' Reference to the owning UltraCalendarInfo
		Private owningCalendarInfo As UltraCalendarInfo = Nothing

		' Reference to the Year object
		Private owningYear As Year = Nothing

		' The actual month of this object i.e. Jan, Feb, etc
		Private monthValue As Integer = 0

		' Collection of Days
		Private days As Day() = New Day(Infragistics.Win.UltraWinSchedule.Month.MAX_DAYS_PER_MONTH - 1) {}

		' References to sub collections
		Private appointmentsSubset As AppointmentsSubsetCollection = Nothing

		''' <summary>
		''' Holidays and notes are built once over calendar dates and never rebuilt, unlike the
		''' appointments subset.
		''' </summary>
		Private holidaysSubset As HolidaysSubsetCollection = Nothing

		Private notesSubset As NotesSubsetCollection = Nothing

		' Reference to the month selectable item proxy
		Private selectableItemProxy As MonthSelectableItemProxy = Nothing

		' Support for intializing the calendar info objects only when it is utilized 
		' (ViewStyle expanded needs to have all objects created. Most other views don't need to have all objects.)
		Private initializeEventInvoked As Boolean = False

		''' <summary>
		''' Constructor
		''' </summary>
		Friend Sub New(owningCalendarInfo As UltraCalendarInfo, owningYear As Year, month As Integer)
			' Day objects and the subset collections are not created here; they are built on first
			' access.
			Me.owningCalendarInfo = owningCalendarInfo
			Me.owningYear = owningYear
			Me.monthValue = month

			' Set properties
			Me.Reset()
		End Sub

		''' <summary>
		''' Reset's the object by setting the properties back to their default values.
		''' </summary>
		Public Sub Reset()
			' Keeps the initialize flags, so resetting properties does not raise InitializeMonth
			' or InitializeDay again.
			Me.Reset(False)
		End Sub

		''' <summary>
		''' Passing True also clears this month's and each created day's initialize flags, so those
		''' events can fire again.
		''' </summary>
		Friend Sub Reset(resetInitializedFlag As Boolean)
			' Reset Enabled
			'
			Me.ResetEnabled()

			' Reset Tag
			'
			Me.ResetTag()

			If resetInitializedFlag Then
				Me.initializeEventInvoked = False
			End If

			' Reset the Days collection
			Me.ResetDays(resetInitializedFlag)
		End Sub

		''' <summary>
		''' Only days already created are reset; empty slots stay empty.
		''' </summary>
		Private Sub ResetDays(resetInitializedFlag As Boolean)
			' Day objects are instantiated on demand when someone asks for them by calling GetDay.
			Dim days As Day() = Me.days
			For i As Integer = 0 To days.Length - 1
				If days(i) IsNot Nothing Then
					days(i).Reset(resetInitializedFlag)

					If resetInitializedFlag Then
						days(i).WasInitializeEventInvoked = False
					End If
				End If
			Next
		End Sub

		''' <summary>
		''' Returns the day, creating it when asked or when its logical day has activity. With
		''' createIfNull False the result can be Nothing.
		''' </summary>
		Friend Function GetDay(day As Integer, createIfNull As Boolean) As Day
			Dim calendar As New System.Globalization.GregorianCalendar()
			' Valid days run from 1 to the Gregorian length of this month. A leap-year February
			' allows 1-29, so 30 throws.
			If day < 1 OrElse day > calendar.GetDaysInMonth(Me.owningYear.YearNumber, Me.monthValue) Then
				Dim message As New System.Text.StringBuilder(100)
				message.Append("Invalid value '")
				message.Append(day)
				message.Append("' supplied for month number.  Must be in the range 1-")
				message.Append(calendar.GetDaysInMonth(Me.owningYear.YearNumber, Me.monthValue).ToString())
				message.Append(".")
				Throw New System.ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_12"), message.ToString())
			End If

			' Instantiate a Day object on demand only if one doesn't already exist for the
			' specified day.
			' 
			If Me.days(day - 1) Is Nothing Then
				Dim tmpDate As DateTime = New DateTime(Me.owningYear.YearNumber, Me.monthValue, day)
				Dim startDate As DateTime = tmpDate, endDate As DateTime = tmpDate
				' The activity check uses the logical day extent, so a shifted day counts activity
				' that spills past midnight.
				Me.owningCalendarInfo.GetLogicalDayExtent(tmpDate, startDate, endDate)

				If createIfNull OrElse Me.owningCalendarInfo.DoesDateRangeHaveActivity(startDate, endDate, True) Then
					Me.days(day - 1) = New Day(Me.owningCalendarInfo, Me, day)
					' Hooking the day's change event lets OnSubObjectPropChanged forward its
					' changes as a Day property change of this month.
					AddHandler Me.days(day - 1).SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If
			End If

			If Me.days(day - 1) IsNot Nothing Then
				' Runs for existing days as well as new ones.
				Me.days(day - 1).VerifyInitializeEventWasInvoked()
			End If

			Return Me.days(day - 1)
		End Function

		''' <summary>
		''' Gets the <see cref="Year"/> object that contains this month.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property Year() As Year
			Get
				Return Me.owningYear
			End Get
		End Property

		''' <summary>
		''' Gets the value that represents the actual month number of this 
		''' <see cref="Month"/> object. For example <b>Jan</b> has a value of 1.  
		''' </summary>
		''' <remarks>This value is readonly.</remarks>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public ReadOnly Property MonthNumber() As Integer
			Get
				Return Me.monthValue
			End Get
		End Property

		''' <summary>
		''' Sizes the days array; no month has more than 31 days.
		''' </summary>
		Friend Const MAX_DAYS_PER_MONTH As Integer = 31

		''' <summary>
		''' Call when this object gets inserted into a collection.
		''' </summary>        
		Friend Sub InitCalendarInfo(owningCalendarInfo As UltraCalendarInfo, owningYear As Year)
			Me.owningCalendarInfo = owningCalendarInfo
			Me.owningYear = owningYear

			For i As Integer = 0 To Me.days.Length - 1
				If Me.days(i) IsNot Nothing Then
					Me.days(i).InitCalendarInfo(owningCalendarInfo, Me)
					AddHandler Me.days(i).SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If
			Next
		End Sub

		''' <summary>
		''' Constructor for internal purposes of deserializing.
		''' </summary>
		Protected Sub New(info As SerializationInfo, context As StreamingContext)
			' Reset first, so anything absent from the stream keeps its default. The owners stay
			' Nothing until InitCalendarInfo.
			Me.Reset()

			Dim entry As SerializationEntry
			'
			Dim enumerator As SerializationInfoEnumerator = info.GetEnumerator()
			While enumerator.MoveNext()
				entry = enumerator.Current

				' Day entries are named by day number (see GetObjectData), so the name parses
				' straight to slot d - 1.
				If entry.ObjectType Is GetType(Day) Then
					days(Integer.Parse(entry.Name) - 1) = CType(Utils.DeserializeProperty(entry, GetType(Day), days(Integer.Parse(entry.Name) - 1)), Day)
				Else
					' Entries are handled independently, so their order in the stream does not
					' matter. Unknown names are ignored.
					Select Case entry.Name
						Case "Enabled"
							enabledValue = CBool(Utils.DeserializeProperty(entry, GetType(Boolean), enabledValue))

						Case "MonthNumber"
							monthValue = CInt(Utils.DeserializeProperty(entry, GetType(Integer), monthValue))

						Case TagSerializationName
							Me.DeserializeTag(entry)
					End Select
				End If
			End While
		End Sub

		''' <summary>
		''' Writes only days that differ from defaults, keyed by DayNumber. Enabled is written only
		''' when not the default, and MonthNumber is always written.
		''' </summary>
		Private Sub GetObjectData(info As SerializationInfo, context As StreamingContext) Implements ISerializable.GetObjectData
			' Serialize days
			' 
			For i As Integer = 0 To Me.days.Length - 1
				If Me.days(i) IsNot Nothing AndAlso Me.days(i).ShouldSerialize() Then
					Utils.SerializeProperty(info, Me.days(i).DayNumber.ToString(), Me.days(i))
				End If
			Next

			' Serialize Enabled property.
			' 
			If Me.ShouldSerializeEnabled() Then
				Utils.SerializeProperty(info, "Enabled", Me.enabledValue)
			End If

			' SerializeTag support. 
			' 
			Me.SerializeTag(info)

			Utils.SerializeProperty(info, "MonthNumber", Me.monthValue)
		End Sub

		' Determines whether we should serialize or not.
		'
		Friend Function ShouldSerialize() As Boolean
			If Me.ShouldSerializeEnabled() OrElse Me.ShouldSerializeTag() Then
				Return True
			End If

			' Determine whether the sub objects have any changes that need
			' to be serialized.
			' 
			For i As Integer = 0 To Me.days.Length - 1
				If Me.days(i) IsNot Nothing AndAlso Me.days(i).ShouldSerialize() Then
					Return True
				End If
			Next

			Return False
		End Function

		''' <summary>
		''' An array of active <see cref="Appointment"/> objects that occur on this month. The active occurrences are based on the time offset, if any.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		<LocalizedDescription("LD_Month_P_Appointments")> _
		<LocalizedCategory("LC_Data")> _
		Public ReadOnly Property Appointments() As AppointmentsSubsetCollection
			Get
				' The cached subset is rebuilt when the calendar's logical day version changes,
				' because the logical offset shifts the month's range. The old subset is disposed
				' before it is dropped.
				If Me.appointmentsSubset IsNot Nothing AndAlso Me.appointmentsSubset.LogicalDayVersion <> Me.owningCalendarInfo.LogicalDayVersion Then
					Me.appointmentsSubset.Dispose()
					Me.appointmentsSubset = Nothing
				End If

				If Me.appointmentsSubset Is Nothing Then
					Dim startDate As DateTime = New DateTime(Me.owningYear.YearNumber, Me.monthValue, 1)
					Dim endDate As DateTime = New DateTime(Me.owningYear.YearNumber, Me.monthValue, Me.DaysInMonth)

					' Shifts the start by the logical offset and moves the end to the end of the
					' last logical day, so the range covers whole logical days.
					If Me.owningCalendarInfo IsNot Nothing AndAlso Me.owningCalendarInfo.IsLogicalDayDifferent Then
						Me.owningCalendarInfo.ApplyLogicalDayOffset(startDate)
						Dim tmpDateTime As DateTime
						Me.owningCalendarInfo.GetLogicalDayExtent(endDate, tmpDateTime, endDate)
					End If

					Me.appointmentsSubset = New AppointmentsSubsetCollection(Me.owningCalendarInfo, _
						startDate, endDate, True)
				End If

				Return Me.appointmentsSubset
			End Get
		End Property

		''' <summary>
		''' An array of <see cref="Holiday"/> objects that belong to this month.
		''' </summary>
		<LocalizedCategory("LC_Data")> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		<LocalizedDescription("LD_Month_P_Holidays")> _
		Public ReadOnly Property Holidays() As HolidaysSubsetCollection
			Get
				If Me.holidaysSubset Is Nothing Then
					Me.holidaysSubset = New HolidaysSubsetCollection(Me.owningCalendarInfo, _
						New DateTime(Me.owningYear.YearNumber, Me.monthValue, 1), _
						New DateTime(Me.owningYear.YearNumber, Me.monthValue, Me.DaysInMonth))
				End If

				Return Me.holidaysSubset
			End Get
		End Property

		''' <summary>
		''' An array of <see cref="Note"/> objects that belong to this month.
		''' </summary>
		<LocalizedDescription("LD_Month_P_Notes")> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		<LocalizedCategory("LC_Data")> _
		Public ReadOnly Property Notes() As NotesSubsetCollection
			Get
				If Me.notesSubset Is Nothing Then
					Me.notesSubset = New NotesSubsetCollection(Me.owningCalendarInfo, _
						New DateTime(Me.owningYear.YearNumber, Me.monthValue, 1), _
						New DateTime(Me.owningYear.YearNumber, Me.monthValue, Me.DaysInMonth))
				End If
				Return Me.notesSubset
			End Get
		End Property


		''' <summary>
		''' The 'Enabled' property specifies whether a <see cref="Month"/> is enabled or not. If it is
		''' enabled, the <see cref="Month"/> will appear along with its corresponding <see cref="Day"/> object. If it is disabled, the <see cref="Month"/> object will not be displayed and
		''' the month will appear as disabled, and the user will be unable to perform a Mouse-Down operation
		''' over the month header area, but will be able to select a range of dates using the
		''' underlying <see cref="Day"/> object. 
		''' </summary>
		''' <remarks>By default, the <b><i>Enabled</i></b> property is set to <b>true</b> which means that the month with all its sub objects will appear as enabled.</remarks>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		<LocalizedCategory("LC_Behavior")> _
		<LocalizedDescription("LD_Month_P_Enabled")> _
		Public Property Enabled() As Boolean
			Get
				Return Me.enabledValue
			End Get
			Set(value As Boolean)
				' Change notification fires only on a real change.
				If value <> Me.enabledValue Then
					Me.enabledValue = value
					Me.NotifyPropChange(PropertyIds.Enabled)
				End If
			End Set
		End Property

		'        
		' shouldSerialize and reset for Enabled
		'        
		Protected Function ShouldSerializeEnabled() As Boolean
			' Non-default values are the ones serialized.
			Return Not enabledDefault.Equals(Me.enabledValue)
		End Function


		<EditorBrowsable(EditorBrowsableState.Never)> _
		Public Sub ResetEnabled()
			' Goes through the property so a change from False raises the notification.
			Me.Enabled = True
		End Sub
		' END SHOULDSERIALIZE AND RESET        


		''' <summary>
		''' If true, indicates that this <see cref="Month"/> has at least one piece of activity, either 
		''' a <see cref="Note"/>, a <see cref="Holiday"/>, or an <see cref="Appointment"/>.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		<Browsable(False)> _
		Public ReadOnly Property HasActivity() As Boolean
			Get
				' Can create the subset collections on first use. OrElse stops at the first
				' collection that is not empty.
				Return Me.Appointments.Count > 0 OrElse Me.Holidays.Count > 0 OrElse Me.Notes.Count > 0
			End Get
		End Property

		''' <summary>
		''' Indicates the number of days that are in this month.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		<Browsable(False)> _
		Public ReadOnly Property DaysInMonth() As Integer
			Get
				Dim calendar As New System.Globalization.GregorianCalendar()

				Return calendar.GetDaysInMonth(Me.owningYear.YearNumber, Me.monthValue)
			End Get
		End Property

		''' <summary>
		''' Returns true if Enabled is true and the IsMonthEnabled method on the owning Year is 
		''' true.
		''' </summary>
		<LocalizedCategory("LC_Behavior")> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		<LocalizedDescription("LD_Month_P_EnabledResolved")> _
		Public ReadOnly Property EnabledResolved() As Boolean
			Get
				' Resolved through the calendar info rather than enabledValue, so the result can
				' differ from Enabled.
				Return Me.owningCalendarInfo.IsMonthEnabled(Me.monthValue, Me.owningYear.YearNumber)
			End Get
		End Property

		''' <summary>
		''' Called when a sub object of this ui element raises a PropChange event.
		''' </summary>
		''' <param name="propChange"></param>
		Protected Overrides Sub OnSubObjectPropChanged(propChange As PropChangeInfo)
			' The type match is exact, so only changes raised by Day itself are forwarded.
			If propChange.Source.GetType() Is GetType(Day) Then
				Me.NotifyPropChange(PropertyIds.Day, propChange)
			End If
		End Sub


		''' <summary>
		''' Provides a text version of this instance.
		''' </summary>
		''' <returns>A <see cref="System.String"/> containing a fully qualified type name.</returns>
		Public Overrides Function ToString() As String
			' MonthNames is zero-based, hence MonthNumber - 1.
			Dim monthName As String = System.Globalization.DateTimeFormatInfo.CurrentInfo.MonthNames(Me.MonthNumber - 1).ToString()
			' Shows the zero-based index, e.g. March gives "Month [2] - March" with the name taken
			' from the current culture.
			Return (Me.GetType().Name & " [" & (Me.MonthNumber - 1).ToString("d1") & "] - " & monthName)
		End Function

#Region "ISelectableItem Interface members"
		''' <summary>
		''' Shared with MonthSelectableItemProxy so both views report the same tab-stop and drag
		''' behaviour.
		''' </summary>
		Friend Shared ReadOnly supportsTabStop As Boolean = True
		Private ReadOnly Property ISelectableItem_IsTabStop() As Boolean Implements ISelectableItem.IsTabStop
			Get
				Return supportsTabStop
			End Get
		End Property

		Friend Shared ReadOnly supportsDragging As Boolean = False
		Private ReadOnly Property ISelectableItem_IsDraggable() As Boolean Implements ISelectableItem.IsDraggable
			Get
				Return supportsDragging
			End Get
		End Property

		Private ReadOnly Property ISelectableItem_IsSelectable() As Boolean Implements ISelectableItem.IsSelectable
			Get
				Return Me.EnabledResolved
			End Get
		End Property

		Private ReadOnly Property ISelectableItem_IsSelected() As Boolean Implements ISelectableItem.IsSelected
			Get
				' A month that is not enabled is never reported selected, whatever the ranges say.
				If Not Me.EnabledResolved Then
					Return False
				End If

				Return Me.IsSelectedHelper(Me.owningCalendarInfo.SelectedDateRanges)
			End Get
		End Property

#End Region 'ISelectableItem Interface members

		''' <summary>
		''' Determines whether <see cref="Month"/> object m1 is is greater than <see cref="Month"/> object m2.
		''' </summary>
		''' <param name="m1">A <see cref="Month"/> object containing a start date colon time.</param>
		''' <param name="m2">A <see cref="Month"/> object containing an end date colon time.</param>
		''' <returns>True if m1 is greater than m2, otherwise false.</returns>
		Public Shared Operator >(m1 As Month, m2 As Month) As Boolean
			' Compares by year, then by month number; days play no part.
			Return (m1.Year.YearNumber > m2.Year.YearNumber OrElse _
				(m1.Year.YearNumber = m2.Year.YearNumber AndAlso m1.MonthNumber > m2.MonthNumber))
		End Operator

		''' <summary>
		''' Determines whether <see cref="Month"/> object m1 is is less than <see cref="Month"/> object m2.
		''' </summary>
		''' <param name="m1">A <see cref="Month"/> object containing a start date colon time.</param>
		''' <param name="m2">A <see cref="Month"/> object containing an end date colon time.</param>
		''' <returns>True if m1 is less than m2, otherwise false.</returns>
		Public Shared Operator <(m1 As Month, m2 As Month) As Boolean
			Return (m1.Year.YearNumber < m2.Year.YearNumber OrElse _
				(m1.Year.YearNumber = m2.Year.YearNumber AndAlso m1.MonthNumber < m2.MonthNumber))
		End Operator

		''' <summary>
		''' Determines whether <see cref="Month"/> object m1 is is less than or equal to <see cref="Month"/> object m2.
		''' </summary>
		''' <param name="m1">A <see cref="Month"/> object containing a start date colon time.</param>
		''' <param name="m2">A <see cref="Month"/> object containing an end date colon time.</param>
		''' <returns>True if m1 is less than or equal than m2, otherwise false.</returns>
		Public Shared Operator <=(m1 As Month, m2 As Month) As Boolean
			' Equal year and month, or strictly earlier.
			Return ((m1.Year.YearNumber = m2.Year.YearNumber AndAlso m1.MonthNumber = m2.MonthNumber) OrElse m1 < m2)
		End Operator

		''' <summary>
		''' Determines whether <see cref="Month"/> object m1 is is greater than or equal to <see cref="Month"/> object m2.
		''' </summary>
		''' <param name="m1">A <see cref="Month"/> object containing a start date colon time.</param>
		''' <param name="m2">A <see cref="Month"/> object containing an end date colon time.</param>
		''' <returns>True if m1 is greater than or equal than m2, otherwise false.</returns>
		Public Shared Operator >=(m1 As Month, m2 As Month) As Boolean
			Return ((m1.Year.YearNumber = m2.Year.YearNumber AndAlso m1.MonthNumber = m2.MonthNumber) OrElse m1 > m2)
		End Operator

		''' <summary>
		''' a reference to the UltraCalendarInfo to which this collection belongs
		''' </summary>
		<Browsable(False), _
		EditorBrowsable(EditorBrowsableState.Never), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property CalendarInfo() As UltraCalendarInfo
			Get
				Return Me.owningCalendarInfo
			End Get
		End Property

		''' <summary>
		''' Determines whether <see cref="Month"/> object m1 is is greater than <see cref="Month"/> object m2.
		''' </summary>
		''' <param name="m1">A <see cref="Month"/> object containing a start date colon time.</param>
		''' <param name="m2">A <see cref="Month"/> object containing an end date colon time.</param>
		''' <returns>True if m1 is greater than m2, otherwise false.</returns>
		Public Shared Function GreaterThan(m1 As Month, m2 As Month) As Boolean
			Return m1 > m2
		End Function

		''' <summary>
		''' Determines whether <see cref="Month"/> object m1 is is greater than or equal to <see cref="Month"/> object m2.
		''' </summary>
		''' <param name="m1">A <see cref="Month"/> object containing a start date colon time.</param>
		''' <param name="m2">A <see cref="Month"/> object containing an end date colon time.</param>
		''' <returns>True if m1 is greater than or equal than m2, otherwise false.</returns>
		Public Shared Function GreaterThanOrEqual(m1 As Month, m2 As Month) As Boolean
			Return m1 >= m2
		End Function

		''' <summary>
		''' Determines whether <see cref="Month"/> object m1 is is less than <see cref="Month"/> object m2.
		''' </summary>
		''' <param name="m1">A <see cref="Month"/> object containing a start date colon time.</param>
		''' <param name="m2">A <see cref="Month"/> object containing an end date colon time.</param>
		''' <returns>True if m1 is less than m2, otherwise false.</returns>
		Public Shared Function LessThan(m1 As Month, m2 As Month) As Boolean
			Return m1 < m2
		End Function

		''' <summary>
		''' Determines whether <see cref="Month"/> object m1 is is less than or equal to <see cref="Month"/> object m2.
		''' </summary>
		''' <param name="m1">A <see cref="Month"/> object containing a start date colon time.</param>
		''' <param name="m2">A <see cref="Month"/> object containing an end date colon time.</param>
		''' <returns>True if m1 is less than or equal than m2, otherwise false.</returns>
		Public Shared Function LessThanOrEqual(m1 As Month, m2 As Month) As Boolean
			Return m1 <= m2
		End Function

		Friend Property WasInitializeEventInvoked() As Boolean
			Get
				Return Me.initializeEventInvoked
			End Get
			Set(value As Boolean)
				Me.initializeEventInvoked = value
			End Set
		End Property

		''' <summary>
		''' The flag is set before firing, so a handler that comes back here does not raise
		''' InitializeMonth twice. With no calendar info nothing fires and the flag stays False.
		''' </summary>
		Friend Sub VerifyInitializeEventWasInvoked()
			If Not Me.initializeEventInvoked AndAlso Me.owningCalendarInfo IsNot Nothing Then
				Me.initializeEventInvoked = True
				Me.owningCalendarInfo.FireInitializeMonth(New InitializeMonthEventArgs(Me))
			End If
		End Sub

#Region "IsSelectedInControl, IsSelectedHelper, AlternateSelectableItem"

		''' <summary>
		''' Returns True if the month is selected in the <b>control</b> passed in. Since an <see cref="UltraScheduleControlBase"/> doesn't maintain
		''' its own separate copies of the selection ranges, this member provides a way to find out whether a
		''' month is selected in a particular control or not. A null <b>control</b> returns False.
		''' </summary>
		''' <param name="control">UltraScheduleControlBase object that this function checks for the selection ranges from.</param>
		''' <returns>True if the Month is selected in the specified control.</returns>
		Public Function IsSelectedInControl(control As UltraScheduleControlBase) As Boolean
			If control Is Nothing Then
				Return False
			End If

			' The control decides which of the calendar's two shared range sets applies.
			If control.UseAlternateSelectedDateRanges Then
				Return Me.IsSelectedHelper(Me.owningCalendarInfo.AlternateSelectedDateRanges)
			Else
				Return Me.IsSelectedHelper(Me.owningCalendarInfo.SelectedDateRanges)
			End If
		End Function

		''' <summary>
		''' True only if every day of the month is in the ranges. For example, April checks 30 days,
		''' and one missing day gives False.
		''' </summary>
		Friend Function IsSelectedHelper(dateRanges As SelectedDateRanges) As Boolean
			Dim currentMonth As Integer = Me.MonthNumber
			Dim dt As DateTime = New DateTime(Me.Year.YearNumber, currentMonth, 1)
			' The loop stops once AddDays crosses into the next month, so month length needs no
			' separate lookup.
			While dt.Month = currentMonth
				If Not dateRanges.Exists(dt, False) Then
					Return False
				End If
				dt = dt.AddDays(1)
			End While

			Return True
		End Function

		''' <summary>
		''' This property returns a <see cref="Infragistics.Shared.ISelectableItem"/> interface object which provides
		''' an alternate persistant view of the object. Selection on this interface object is different than
		''' the selection in the actual object.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		<Browsable(False)> _
		Public ReadOnly Property AlternateSelectableItem() As ISelectableItem
			Get
				' Created on first access and reused, so callers always get the same proxy
				' instance.
				If Me.selectableItemProxy Is Nothing Then
					Me.selectableItemProxy = New MonthSelectableItemProxy(Me)
				End If
				Return selectableItemProxy
			End Get
		End Property

#End Region ' IsSelectedInControl, IsSelectedHelper, AlternateSelectableItem

	End Class

#Region "MonthSelectableItemProxy Interface"

	''' <summary>
	''' Implements <see cref="Infragistics.Shared.ISelectableItem"/> interface and serves as a persisted alternate selectable item object. It determines the selection based on the
	''' underlying object's selection. The CalendarInfo.AlternateSelectedDateRanges collection is used to
	''' determine whether underlying objects is selected or not.
	''' </summary>
	Public Class MonthSelectableItemProxy
		Implements ISelectableItem

		' Reference to the Month object
		Private owningMonth As Month = Nothing

		''' <summary>
		''' Constructor.
		''' </summary>
		Friend Sub New(month As Month)
			Me.owningMonth = month
		End Sub

#Region "Month"

		''' <summary>
		''' Returns the underlying Month object.
		''' </summary>
		Public ReadOnly Property Month() As Month
			Get
				Return Me.owningMonth
			End Get
		End Property

#End Region ' Month

#Region "ISelectableItem Interface members"

		Private ReadOnly Property ISelectableItem_IsTabStop() As Boolean Implements ISelectableItem.IsTabStop
			Get
				Return Infragistics.Win.UltraWinSchedule.Month.supportsTabStop
			End Get
		End Property

		Private ReadOnly Property ISelectableItem_IsDraggable() As Boolean Implements ISelectableItem.IsDraggable
			Get
				Return Infragistics.Win.UltraWinSchedule.Month.supportsDragging
			End Get
		End Property

		Private ReadOnly Property ISelectableItem_IsSelectable() As Boolean Implements ISelectableItem.IsSelectable
			Get
				Return Me.owningMonth.EnabledResolved
			End Get
		End Property

		Private ReadOnly Property ISelectableItem_IsSelected() As Boolean Implements ISelectableItem.IsSelected
			Get
				' Differs from Month's own IsSelected only by checking
				' AlternateSelectedDateRanges.
				If Not Me.owningMonth.EnabledResolved Then
					Return False
				End If

				Return Me.owningMonth.IsSelectedHelper(Me.owningMonth.CalendarInfo.AlternateSelectedDateRanges)
			End Get
		End Property

#End Region 'ISelectableItem Interface members
	End Class

#End Region ' MonthSelectableItemProxy Interface
End Namespace
