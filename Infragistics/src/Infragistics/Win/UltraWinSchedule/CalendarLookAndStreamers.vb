' Carries calendar settings and calendar look data through binary serialization, and provides the
' event-enable bookkeeping and change-event arguments used by UltraCalendarLook. The two AllProps
' classes write by passing the SerializationInfo to their owner's SerializationHelper, along with
' the category flags given at construction. They read by walking every SerializationEntry by name
' into Friend fields, which start at the same defaults as the field initializers.
' CalendarLookStreamer stores the owner's per-year YearLook objects as a Count entry followed by
' one entry per year, and exposes what it read as an array. CalendarLookEventManager maps the
' CalendarLookEventIds and CalendarLookEventGroups enums onto the integer-indexed API of
' EventManagerBase.
Option Strict On
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.Serialization
Imports Infragistics.Win.UltraWinSchedule
Imports Infragistics.Shared.Serialization
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinSchedule
#Region "CalendarInfoStreamerAllProps Class"
	''' <summary>
	''' Holds calendar info properties in Friend fields after deserialization. Writing goes through
	''' the owner, so only an instance built with the Friend constructor has anything to write from.
	''' </summary>
	<Serializable()> _
	Public Class CalendarInfoStreamerAllProps
		Implements ISerializable
		''' <summary>
		''' Set only by the Friend constructor. GetObjectData dereferences it, so it must be
		''' non-Nothing whenever this object is serialized.
		''' </summary>
		Private owningCalendarInfo As UltraCalendarInfo = Nothing
		Friend appearances As AppearancesCollection = Nothing
		Friend minDate As Date = UltraCalendarInfo.minDateDefault
		Friend maxDate As Date = UltraCalendarInfo.maxDateDefault
		Friend maxSelectedDays As Integer = 500
		Friend weekRule As System.Globalization.CalendarWeekRule = System.Globalization.CalendarWeekRule.FirstFourDayWeek
		Friend firstDayOfWeek As FirstDayOfWeek = FirstDayOfWeek.Default
		Friend appointments As AppointmentsCollection = Nothing
		Friend holidays As HolidaysCollection = Nothing
		Friend notes As NotesCollection = Nothing
		Friend daysOfWeek As DaysOfWeekCollection = Nothing
		Friend daysOfMonth As DaysOfMonthCollection = Nothing
		Friend daysOfYear As DaysOfYearCollection = Nothing
		Friend monthsOfYear As MonthsOfYearCollection = Nothing
		Friend weeksOfYear As WeeksOfYearCollection = Nothing
		Friend tagValue As Object = Nothing
		Friend calendarInfoStreamer As Infragistics.Win.UltraWinSchedule.CalendarInfoStreamer = Nothing
		Friend selectTypeActivity As SelectType = SelectType.ExtendedAutoDrag
		Friend selectTypeDay As SelectType = SelectType.Extended
		Friend workDayStartTime As Date = UltraCalendarInfo.workDayStartTimeDefault
		Friend workDayEndTime As Date = UltraCalendarInfo.workDayEndTimeDefault
		Friend reminderImage As Image = Nothing
		Friend allowAllDayaEvents As Boolean = True
		Friend appointmentActionsEnabled As Boolean = True
		Friend owners As OwnersCollection = Nothing
		Friend allowRecurringAppointments As Boolean = False
		''' <summary>
		''' Flags passed unchanged to SerializationHelper to choose what gets written. No stream
		''' entry restores them, so a deserialized instance always ends with None.
		''' </summary>
		Private categories As CalendarInfoCategories = CalendarInfoCategories.None
		Friend logicalDayOffset As TimeSpan = TimeSpan.Zero
		Friend logicalDayDuration As TimeSpan = UltraCalendarInfo.defaultLogicalDayDuration

		''' <summary>
		''' Serialization-side constructor: it records the owner and the categories to write, and
		''' leaves every other field at its initializer default.
		''' </summary>
		Friend Sub New(ByVal owningCalendarInfo As UltraCalendarInfo, ByVal categories As CalendarInfoCategories)
			Me.owningCalendarInfo = owningCalendarInfo
			Me.categories = categories
		End Sub
		''' <summary>
		''' Resets every field to the same defaults as the initializers, then overwrites only the
		''' fields whose names appear in the stream. A property absent from the stream keeps its
		''' default, and unrecognized entry names are ignored.
		''' </summary>
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			Me.owningCalendarInfo = Nothing
			Me.appearances = Nothing
			Me.minDate = UltraCalendarInfo.minDateDefault
			Me.maxDate = UltraCalendarInfo.maxDateDefault
			Me.maxSelectedDays = 500
			Me.weekRule = System.Globalization.CalendarWeekRule.FirstFourDayWeek
			Me.firstDayOfWeek = FirstDayOfWeek.Default
			Me.appointments = Nothing
			Me.holidays = Nothing
			Me.notes = Nothing
			Me.daysOfWeek = Nothing
			Me.daysOfMonth = Nothing
			Me.daysOfYear = Nothing
			Me.monthsOfYear = Nothing
			Me.weeksOfYear = Nothing
			Me.tagValue = Nothing
			Me.calendarInfoStreamer = Nothing
            Me.selectTypeActivity = SelectType.ExtendedAutoDrag
            Me.selectTypeDay = SelectType.Extended
            Me.workDayStartTime = UltraCalendarInfo.workDayStartTimeDefault
            Me.workDayEndTime = UltraCalendarInfo.workDayEndTimeDefault
            Me.reminderImage = Nothing
			Me.allowAllDayaEvents = True
            Me.appointmentActionsEnabled = True
            Me.owners = Nothing
            Me.allowRecurringAppointments = False
            Me.categories = CalendarInfoCategories.None
            Me.logicalDayOffset = TimeSpan.Zero
            Me.logicalDayDuration = UltraCalendarInfo.defaultLogicalDayDuration

            ' Entry order does not matter here because each case reads one named entry. If a name
            ' occurs twice, the later entry overwrites the earlier one.
            For Each entry As SerializationEntry In info
                Select Case entry.Name
                    Case "Appearances"
                        ' Each call passes the expected type and the field's current value, and
                        ' the result is cast back with DirectCast. A returned object of another
                        ' type therefore raises InvalidCastException.
                        Me.appearances = DirectCast(Utils.DeserializeProperty(entry, GetType(AppearancesCollection), Me.appearances), AppearancesCollection)
                    Case "AppointmentActionsEnabled"
                        Me.appointmentActionsEnabled = DirectCast(Utils.DeserializeProperty(entry, GetType(Boolean), Me.appointmentActionsEnabled), Boolean)
                    Case "AllowRecurringAppointments"
                        Me.allowRecurringAppointments = DirectCast(Utils.DeserializeProperty(entry, GetType(Boolean), Me.allowRecurringAppointments), Boolean)
                    Case "Appointments"
                        Me.appointments = DirectCast(Utils.DeserializeProperty(entry, GetType(AppointmentsCollection), Me.appointments), AppointmentsCollection)
                    Case "CalendarInfoStreamer"
                        Me.calendarInfoStreamer = DirectCast(Utils.DeserializeProperty(entry, GetType(CalendarInfoStreamer), Me.calendarInfoStreamer), CalendarInfoStreamer)
                    Case "DaysOfWeek"
                        Me.daysOfWeek = DirectCast(Utils.DeserializeProperty(entry, GetType(DaysOfWeekCollection), Me.daysOfWeek), DaysOfWeekCollection)
                    Case "DaysOfMonth"
                        Me.daysOfMonth = DirectCast(Utils.DeserializeProperty(entry, GetType(DaysOfMonthCollection), Me.daysOfMonth), DaysOfMonthCollection)
                    Case "DaysOfYear"
                        Me.daysOfYear = DirectCast(Utils.DeserializeProperty(entry, GetType(DaysOfYearCollection), Me.daysOfYear), DaysOfYearCollection)
                    Case "MonthsOfYear"
                        Me.monthsOfYear = DirectCast(Utils.DeserializeProperty(entry, GetType(MonthsOfYearCollection), Me.monthsOfYear), MonthsOfYearCollection)
                    Case "WeeksOfYear"
                        Me.weeksOfYear = DirectCast(Utils.DeserializeProperty(entry, GetType(WeeksOfYearCollection), Me.weeksOfYear), WeeksOfYearCollection)
                    Case "FirstDayOfWeek"
                        Me.firstDayOfWeek = DirectCast(Utils.DeserializeProperty(entry, GetType(FirstDayOfWeek), Me.firstDayOfWeek), FirstDayOfWeek)
                    Case "Holidays"
                        Me.holidays = DirectCast(Utils.DeserializeProperty(entry, GetType(HolidaysCollection), Me.holidays), HolidaysCollection)
                    Case "MaxDate"
                        Me.maxDate = DirectCast(Utils.DeserializeProperty(entry, GetType(DateTime), Me.maxDate), DateTime)
                    Case "MaxSelectedDays"
                        Me.maxSelectedDays = DirectCast(Utils.DeserializeProperty(entry, GetType(Integer), Me.maxSelectedDays), Integer)
                    Case "MinDate"
                        Me.minDate = DirectCast(Utils.DeserializeProperty(entry, GetType(DateTime), Me.minDate), DateTime)
                    Case "Owners"
                        Me.owners = DirectCast(Utils.DeserializeProperty(entry, GetType(OwnersCollection), Me.owners), OwnersCollection)
                    Case "Notes"
                        Me.notes = DirectCast(Utils.DeserializeProperty(entry, GetType(NotesCollection), Me.notes), NotesCollection)
                    Case "SelectTypeActivity"
                        Me.selectTypeActivity = DirectCast(Utils.DeserializeProperty(entry, GetType(SelectType), Me.selectTypeActivity), SelectType)
                    Case "SelectTypeDay"
                        Me.selectTypeDay = DirectCast(Utils.DeserializeProperty(entry, GetType(SelectType), Me.selectTypeDay), SelectType)
                    Case "Tag"
                        ' Tag is read without an expected type, since it may hold any object.
                        Me.tagValue = Utils.DeserializeObjectProperty(entry)
                    Case "WeekRule"
                        Me.weekRule = DirectCast(Utils.DeserializeProperty(entry, GetType(System.Globalization.CalendarWeekRule), Me.weekRule), System.Globalization.CalendarWeekRule)
                    Case "WorkDayStartTime"
                        Me.workDayStartTime = DirectCast(Utils.DeserializeProperty(entry, GetType(DateTime), Me.workDayStartTime), DateTime)
                    Case "WorkDayEndTime"
                        Me.workDayEndTime = DirectCast(Utils.DeserializeProperty(entry, GetType(DateTime), Me.workDayEndTime), DateTime)
                    Case "ReminderImage"
                        Me.reminderImage = DirectCast(Utils.DeserializeProperty(entry, GetType(Image), Me.reminderImage), Image)
					Case "AllowAllDayEvents"
						Me.allowAllDayaEvents = DirectCast(Utils.DeserializeProperty(entry, GetType(Boolean), Me.allowAllDayaEvents), Boolean)
                    Case "LogicalDayOffset"
                        Me.logicalDayOffset = DirectCast(Utils.DeserializeProperty(entry, GetType(TimeSpan), Me.logicalDayOffset), TimeSpan)
                    Case "LogicalDayDuration"
                        Me.logicalDayDuration = DirectCast(Utils.DeserializeProperty(entry, GetType(TimeSpan), Me.logicalDayDuration), TimeSpan)
                End Select

            Next entry
        End Sub
		''' <summary>
		''' Delegates all writing to the owner, with Me.categories selecting what is written. The
		''' fields filled by the deserialization constructor are not consulted here.
		''' </summary>
		Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
			Me.owningCalendarInfo.SerializationHelper(info, context, Me.categories)
		End Sub

	End Class
#End Region

#Region "CalendarLookEventManager Class"

	''' <summary>
	''' Wraps EventManagerBase so callers can use CalendarLookEventIds and CalendarLookEventGroups
	''' instead of raw integer indexes. Each overload converts with CInt and forwards to the base
	''' manager.
	''' </summary>
	Public Class CalendarLookEventManager
		Inherits EventManagerBase

        Friend Sub New(ByVal owningCalendarLook As UltraCalendarLook)
			' Sizes the base manager with one slot per member of CalendarLookEventIds, so adding
			' an enum member grows the table without further changes.
			MyBase.New(System.Enum.GetValues(GetType(CalendarLookEventIds)).Length)
			Me.calendarLookValue = owningCalendarLook
		End Sub
        <System.ComponentModel.BrowsableAttribute(False)> _
        Public ReadOnly Property CalendarLook() As UltraCalendarLook
			Get
				Return Me.calendarLookValue
			End Get
		End Property

		' returns whether the current event is being invoked.  This is typically
		' used to determine whether an event has been canceled. 
		'
		Public Overloads Function InProgress(ByVal eventid As CalendarLookEventIds) As Boolean
			Return MyBase.InProgress(CInt(eventid))
		End Function

		' returns whether or not the event is enabled. 
		'
		Public Overloads Function IsEnabled(ByVal eventid As CalendarLookEventIds) As Boolean
			Return MyBase.IsEnabled(CInt(eventid))
		End Function

		' enables or disables the specified event
		'
		Public Overloads Sub SetEnabled(ByVal eventid As CalendarLookEventIds, ByVal enabled As Boolean)
			MyBase.SetEnabled(CInt(eventid), enabled)
		End Sub

		' returns the enabled state of an event group
		'
		Public Overloads Function IsEnabled(ByVal group As CalendarLookEventGroups) As Boolean

			' AllEvents reads the base manager's master flag, while the other two groups check the
			' shared index arrays. Any other group value returns False.
			Select Case group
				Case CalendarLookEventGroups.AllEvents : Return Me.AllEventsEnabled
				Case CalendarLookEventGroups.AfterEvents : Return MyBase.IsEnabled(Me.AfterEventIndexes)
				Case CalendarLookEventGroups.BeforeEvents : Return MyBase.IsEnabled(Me.BeforeEventIndexes)
			End Select
			Return False
		End Function

		' enables or disabled an event group
		'
		Public Overloads Sub SetEnabled(ByVal group As CalendarLookEventGroups, ByVal enabled As Boolean)
			' An unrecognized group value changes nothing.
			Select Case group
				Case CalendarLookEventGroups.AllEvents
					Me.AllEventsEnabled = enabled

				Case CalendarLookEventGroups.AfterEvents
					MyBase.SetEnabled(Me.AfterEventIndexes, enabled)

				Case CalendarLookEventGroups.BeforeEvents
					MyBase.SetEnabled(Me.BeforeEventIndexes, enabled)
			End Select
		End Sub

		' array of indexes for specified event group
		'
		Protected ReadOnly Property AfterEventIndexes() As Integer()
			Get
                ' Built lazily on first use and kept in a shared field, so every manager instance
                ' gets the same array. It holds a single element, index 0.
                If CalendarLookEventManager.afterEventIndexArray Is Nothing Then
                    Dim indexes As Integer() = New Integer(0) {}
                    CalendarLookEventManager.afterEventIndexArray = indexes
                End If
                Return CalendarLookEventManager.afterEventIndexArray
			End Get
		End Property

        Protected ReadOnly Property BeforeEventIndexes() As Integer()
            Get
                ' Same lazy, shared pattern as AfterEventIndexes; this array is also a single
                ' element holding index 0.
                If CalendarLookEventManager.beforeEventIndexArray Is Nothing Then
                    Dim indexes As Integer() = New Integer(0) {}
                    CalendarLookEventManager.beforeEventIndexArray = indexes
                End If
                Return CalendarLookEventManager.beforeEventIndexArray
            End Get
        End Property
		''' <summary>
		''' Pairs with DecrementInProgress below. Both forward the id to the base manager as an
		''' integer index.
		''' </summary>
		Friend Overloads Sub IncrementInProgress(ByVal eventid As CalendarLookEventIds)
			MyBase.IncrementInProgress(CInt(eventid))
		End Sub

		Friend Overloads Sub DecrementInProgress(ByVal eventid As CalendarLookEventIds)
			MyBase.DecrementInProgress(CInt(eventid))
		End Sub

		' returns true is the specified event is enabled or if it is an unconditional
		' event which will always be enabled. 
		'
		Public Function CanFireEvent(ByVal eventid As CalendarLookEventIds) As Boolean
			' determine if the event is unconditional
			'
			Select Case eventid
				' Invalidated returns True before any enabled check, so disabling it, or disabling
				' AllEvents, never stops CanFireEvent from allowing it.
				Case CalendarLookEventIds.Invalidated
					Return True
			End Select

			' Every other id defers to its enabled state in the base manager.
			Return IsEnabled(eventid)
		End Function
		Private Shared beforeEventIndexArray As Integer() = Nothing
		Private Shared afterEventIndexArray As Integer() = Nothing
		Private calendarLookValue As UltraCalendarLook
	End Class
#End Region


#Region "CalendarLookChangedEventArgs Class"

    ''' <summary>
    ''' Event arguments carrying the PropChangeInfo for a change on a calendar look; the value is
    ''' fixed at construction.
    ''' </summary>
    Public Class CalendarLookChangedEventArgs
        Inherits System.EventArgs

        Friend Sub New(ByVal propChangeInfo As PropChangeInfo)
            Me.propChangeInfoValue = propChangeInfo
        End Sub
        Public ReadOnly Property PropChangeInfo() As PropChangeInfo
            Get
                Return Me.propChangeInfoValue
            End Get
        End Property
        Private propChangeInfoValue As PropChangeInfo
    End Class

#End Region

#Region "CalendarLookStreamer Class"

	''' <summary>
	''' Serializes the owner's YearLookHash as a Count entry plus one YearLook entry per year. On
	''' load it rebuilds the looks into an array, which the owner reads through
	''' DeserializedYearLooks.
	''' </summary>
	<Serializable(), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Class CalendarLookStreamer
		Implements ISerializable

		Private Const serializeCount As String = "Count"

        Private owningCalendarLook As UltraCalendarLook = Nothing
		''' <summary>
		''' Filled only by the deserialization constructor, and stays Nothing on an instance built
		''' for writing.
		''' </summary>
		Private deserializedYearLookArray() As YearLook = Nothing

		' constructor
		'
        Friend Sub New(ByVal owningCalendarLook As UltraCalendarLook)
			Me.owningCalendarLook = owningCalendarLook
		End Sub

		' deserialization constructor
		'
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			' Next free slot in the array, advanced once for each YearLook entry read.
			Dim yearLooksDeserialized As Integer = 0
			For Each entry As SerializationEntry In info
				' YearLook entries are recognized by type rather than by name, because each one is
				' named with look.Year.ToString().
				If entry.ObjectType Is GetType(YearLook) Then
					Dim look As YearLook = DirectCast(Utils.DeserializeProperty(entry, GetType(YearLook), Nothing), YearLook)
					' Depends on Count having been read first, since the array is allocated only
					' when Count is seen. GetObjectData adds Count before any YearLook.
					Me.deserializedYearLookArray(yearLooksDeserialized) = look
					yearLooksDeserialized += 1
				Else
					Select Case entry.Name
						Case serializeCount
							Dim count As Integer = DirectCast(Utils.DeserializeProperty(entry, GetType(Integer), 0), Integer)
							' Count is the size of the owner's hash, which can exceed the number
							' of YearLook entries written. For example, a count of 3 with two
							' written looks leaves slot 2 as Nothing, and a count of 0 yields an
							' empty array.
							Me.deserializedYearLookArray = New YearLook(count - 1) {}
					End Select
				End If
			Next entry
		End Sub

		' This method is only called during serialization, not deserialization
		'
		Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
			' Writes the full hash count, not the number of looks the loop below actually writes.
			Utils.SerializeProperty(info, CalendarLookStreamer.serializeCount, Me.owningCalendarLook.YearLookHash.Count)
			Dim look As YearLook = Nothing
			For Each entry As DictionaryEntry In Me.owningCalendarLook.YearLookHash
				look = TryCast(entry.Value, YearLook)
				' Skips values that are not YearLook and looks whose ShouldSerialize is False.
				' Each kept look is stored under its Year as a string.
				If look IsNot Nothing AndAlso look.ShouldSerialize() = True Then
					Utils.SerializeProperty(info, look.Year.ToString(), look)
				End If
			Next
		End Sub

		' accessor for deserialized YearLooks
		'
		Friend ReadOnly Property DeserializedYearLooks() As YearLook()
			Get
				' Nothing unless this instance came from deserialization, and it may contain
				' Nothing slots when some looks were skipped on write.
				Return deserializedYearLookArray
			End Get
		End Property
	End Class
#End Region


#Region "CalendarLookStreamerAllProps Class"

	''' <summary>
	''' Holds calendar look properties read from a stream. As with CalendarInfoStreamerAllProps,
	''' writing is done by the owner's SerializationHelper for the categories given at construction.
	''' </summary>
	<Serializable()> _
    Public Class CalendarLookStreamerAllProps
        Implements ISerializable

        Private owningCalendarLook As UltraCalendarLook = Nothing
        Friend appearances As AppearancesCollection = Nothing
        ''' <summary>
        ''' One slot per CalendarLookAppearanceIndex member, filled by position from
        ''' UltraCalendarLook.AppearanceProps during deserialization.
        ''' </summary>
        Friend appearanceHolders() As AppearanceHolder = Nothing
        Friend daysOfWeekLook As DaysOfWeekLookCollection = Nothing
        Friend daysOfMonthLook As DaysOfMonthLookCollection = Nothing
        Friend daysOfYearLook As DaysOfYearLookCollection = Nothing
        Friend monthsOfYearLook As MonthsOfYearLookCollection = Nothing
        Friend weeksOfYearLook As WeeksOfYearLookCollection = Nothing
        Friend tagValue As Object = Nothing
        Friend calendarLookStreamer As CalendarLookStreamer = Nothing
        Private categories As CalendarLookCategories = CalendarLookCategories.None
        Friend scrollBarLook As Infragistics.Win.UltraWinScrollBar.ScrollBarLook = Nothing

        Friend Sub New(ByVal owningCalendarLook As UltraCalendarLook, ByVal categories As CalendarLookCategories)

            Me.owningCalendarLook = owningCalendarLook
            Me.categories = categories
            ' The array length equals the enum member count: New AppearanceHolder(size - 1) {}
            ' gives exactly size slots, all Nothing.
            Dim size As Integer = System.Enum.GetValues(GetType(UltraCalendarLook.CalendarLookAppearanceIndex)).Length

            Me.appearanceHolders = New AppearanceHolder(size - 1) {}
        End Sub

        ''' <summary>
        ''' Resets all fields, allocates the appearance holder slots, then reads entries by name.
        ''' Any name not listed falls through to the appearance property lookup.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            Me.owningCalendarLook = Nothing
            Me.appearances = Nothing
            Me.appearanceHolders = Nothing
            Me.daysOfWeekLook = Nothing
            Me.daysOfMonthLook = Nothing
            Me.daysOfYearLook = Nothing
            Me.monthsOfYearLook = Nothing
            Me.weeksOfYearLook = Nothing
            Me.tagValue = Nothing
            Me.calendarLookStreamer = Nothing
            Me.categories = CalendarLookCategories.None
            Me.scrollBarLook = Nothing

            Dim size As Integer = System.Enum.GetValues(GetType(UltraCalendarLook.CalendarLookAppearanceIndex)).Length

            Me.appearanceHolders = New AppearanceHolder(size - 1) {}

            For Each entry As SerializationEntry In info
                Select Case entry.Name
                    Case "Appearances"
                        Me.appearances = DirectCast(Utils.DeserializeProperty(entry, GetType(AppearancesCollection), Me.appearances), AppearancesCollection)
                    Case "CalendarLookStreamer"
                        Me.calendarLookStreamer = DirectCast(Utils.DeserializeProperty(entry, GetType(CalendarLookStreamer), Me.calendarLookStreamer), CalendarLookStreamer)
                    Case "DaysOfWeekLook"
                        Me.daysOfWeekLook = DirectCast(Utils.DeserializeProperty(entry, GetType(DaysOfWeekLookCollection), Me.daysOfWeekLook), DaysOfWeekLookCollection)
                    Case "DaysOfMonthLook"
                        Me.daysOfMonthLook = DirectCast(Utils.DeserializeProperty(entry, GetType(DaysOfMonthLookCollection), Me.daysOfMonthLook), DaysOfMonthLookCollection)
                    Case "DaysOfYearLook"
                        Me.daysOfYearLook = DirectCast(Utils.DeserializeProperty(entry, GetType(DaysOfYearLookCollection), Me.daysOfYearLook), DaysOfYearLookCollection)
                    Case "MonthsOfYearLook"
                        Me.monthsOfYearLook = DirectCast(Utils.DeserializeProperty(entry, GetType(MonthsOfYearLookCollection), Me.monthsOfYearLook), MonthsOfYearLookCollection)
                    Case "WeeksOfYearLook"
                        Me.weeksOfYearLook = DirectCast(Utils.DeserializeProperty(entry, GetType(WeeksOfYearLookCollection), Me.weeksOfYearLook), WeeksOfYearLookCollection)
                    Case "Tag"
                        Me.tagValue = Utils.DeserializeObjectProperty(entry)
                    Case "ScrollBarLook"
                        Me.scrollBarLook = DirectCast(Utils.DeserializeProperty(entry, GetType(Win.UltraWinScrollBar.ScrollBarLook), Me.scrollBarLook), Win.UltraWinScrollBar.ScrollBarLook)
                    ' An unlisted name is matched against UltraCalendarLook.AppearanceProps, and a
                    ' match at position i goes into appearanceHolders(i). AppearanceProps must
                    ' therefore be no longer than the holder array. A name that matches nothing is
                    ' ignored.
                    Case Else
                        Dim found As Boolean = False
                        For i As Integer = 0 To UltraCalendarLook.AppearanceProps.Length - 1
                            ' Set the found flag if found, but don't process
                            ' further.
                            '
                            Dim propData As UltraCalendarLook.AppearancePropData = UltraCalendarLook.AppearanceProps(i)
                            If propData.Name = entry.Name Then
                                ' The value is taken directly rather than through
                                ' Utils.DeserializeProperty, and TryCast leaves the slot Nothing
                                ' if it is not an AppearanceHolder.
                                Me.appearanceHolders(i) = TryCast(entry.Value, AppearanceHolder)
                                found = True
                                Exit For
                            End If
                        Next
                End Select

            Next entry
        End Sub
        ''' <summary>
        ''' Delegates to the owner with the stored categories. owningCalendarLook is Nothing on a
        ''' deserialized instance, so only instances built with the Friend constructor can be
        ''' written.
        ''' </summary>
        Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
            Me.owningCalendarLook.SerializationHelper(info, context, Me.categories)
        End Sub

    End Class
#End Region

End Namespace
