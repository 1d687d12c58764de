' Represents one time slot of a day view: a start and end time plus three appearances (non-working
' hour, working hour, selected). Each appearance lives in a holder that is created the first time
' its property is read or set, and each new holder is hooked to the slot's property-change
' handler. Index looks the slot up in its parent collection, and IsVisible, EnsureVisible and
' OffsetFromDayStart build on Index and the owning day view, so both links must be set before
' those members are used. Serialization writes appearances only when they need saving, but always
' writes the two times, and then lets derived classes add entries. The time helpers compare only
' hours and minutes, never dates or seconds.
#Region "Imports"

Imports System
Imports System.ComponentModel
Imports System.Runtime.Serialization

Imports System.Security
Imports System.Security.Permissions

Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization

#End Region ' Imports

Namespace Infragistics.Win.UltraWinSchedule

	''' <summary>
	''' Represents a time slot in the <see cref="UltraDayView"/>.
	''' </summary>
	<Serializable()> _
	Public Class TimeSlot
		Inherits Infragistics.Shared.SubObjectBase
		Implements ISerializable

#Region "Member Variables"

		''' <summary>
		''' Only Hour and Minute of these two values are read by ContainsTime and the
		''' GetStart/GetEndDateTimeOnDate helpers, while TimeSpanned subtracts the full values.
		''' </summary>
		Private startTimeValue As DateTime
		Private endTimeValue As DateTime

		' Link back to the day view that owns this.
		'
		Private dayViewValue As UltraDayView = Nothing

		''' <summary>
		''' Nothing means no appearance has been touched yet. HasXxxAppearance is true only when the
		''' holder exists and its HasAppearance is true.
		''' </summary>
		Private nonWorkingHourAppearanceHolder As AppearanceHolder = Nothing
		Private workingHourAppearanceHolder As AppearanceHolder = Nothing
		''' <summary>
		''' PrivateReset does not clear this holder, unlike the other two.
		''' </summary>
		Private selectedAppearanceHolder As AppearanceHolder = Nothing

		''' <summary>
		''' Assigned only through ParentCollection. Index calls IndexOf on it, so Index and every
		''' member built on it fail with a null reference while this is Nothing.
		''' </summary>
		Private timeSlotsCollectionValue As TimeSlotsCollection = Nothing

#End Region ' Member Variables

#Region "Constructor"

        ''' <summary>
        ''' Initializes a new <see cref="TimeSlot"/> instance
        ''' </summary>
        ''' <param name="dayView">The parent <see cref="UltraDayView"/></param>
        ''' <param name="startTime">The start time of the new <see cref="TimeSlot"/></param>
        ''' <param name="endTime">The end time of the new <see cref="TimeSlot"/></param>
        ''' <remarks><p class="body">The TimeSlot class represents a distinct portion of the day. In addition
        ''' to start and end times, the <see cref="AppearanceBase"/> of the portion can be defined via the
        ''' various Appearance properties.</p>
        ''' </remarks>
		Friend Sub New(ByVal dayView As UltraDayView, ByVal startTime As DateTime, ByVal endTime As DateTime)
			' The day view may be Nothing. The appearance members then skip binding their holder
			' to DayView.Appearances.
			Me.dayViewValue = dayView

			Me.startTimeValue = startTime
			Me.endTimeValue = endTime

			Me.PrivateReset()
		End Sub

		''' <summary>
		''' Deserialization constructor. The day view link is not part of the stream, so DayView
		''' stays Nothing until InitControl supplies it.
		''' </summary>
		Protected Sub New(ByVal info As SerializationInfo, _
		  ByVal context As StreamingContext)
			Me.PrivateReset()

			' Entries are matched by name and unknown names are ignored. Each read passes the
			' current field value to DeserializeProperty alongside the entry.
			For Each entry As SerializationEntry In info
				Select Case entry.Name
					Case "NonWorkingHourAppearance"
						Me.nonWorkingHourAppearanceHolder = DirectCast(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.nonWorkingHourAppearanceHolder), AppearanceHolder)
					Case "WorkingHourAppearance"
						Me.workingHourAppearanceHolder = DirectCast(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.workingHourAppearanceHolder), AppearanceHolder)
					Case "SelectedAppearance"
						Me.selectedAppearanceHolder = DirectCast(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.selectedAppearanceHolder), AppearanceHolder)

					Case "StartTime"
						Me.startTimeValue = DirectCast(Utils.DeserializeProperty(entry, GetType(DateTime), Me.startTimeValue), DateTime)
					Case "EndTime"
						Me.endTimeValue = DirectCast(Utils.DeserializeProperty(entry, GetType(DateTime), Me.endTimeValue), DateTime)

					' The tag entry name comes from the base class, which also restores the tag
					' through DeserializeTag.
					Case TagSerializationName
						Me.DeserializeTag(entry)
				End Select
			Next entry
		End Sub

		''' <summary>
		''' The Demand makes callers hold the SerializationFormatter permission before state is
		''' written out.
		''' </summary>
		<System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
		Private Sub ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData

			' Properties
			If Me.ShouldSerializeNonWorkingHourAppearance() Then
				' An appearance entry is written only when ShouldSerializeXxx is true. A missing
				' entry leaves that holder Nothing after the deserialization constructor runs.
				Utils.SerializeProperty(info, "NonWorkingHourAppearance", Me.nonWorkingHourAppearanceHolder)
			End If
			If Me.ShouldSerializeWorkingHourAppearance() Then
				Utils.SerializeProperty(info, "WorkingHourAppearance", Me.workingHourAppearanceHolder)
			End If
			If Me.ShouldSerializeSelectedAppearance() Then
				Utils.SerializeProperty(info, "SelectedAppearance", Me.selectedAppearanceHolder)
			End If

			Me.SerializeTag(info)

			' The times are written unconditionally, so a round trip always restores both
			' StartTime and EndTime.
			Utils.SerializeProperty(info, "StartTime", startTimeValue)
			Utils.SerializeProperty(info, "EndTime", endTimeValue)

			' Notify derived classes of GetObjectData
			'
			Me.GetObjectData(info, context)
		End Sub

#End Region ' Constructor

#Region "Operations"

		''' <summary>
		''' Acts only when HasXxxAppearance is true. It unhooks the handler from the appearance's
		''' SubObjectPropChanged event and then drops the holder, so the next property read creates
		''' a fresh one.
		''' </summary>
		Private Sub PrivateReset()
			If Me.HasNonWorkingHourAppearance Then
				RemoveHandler Me.nonWorkingHourAppearanceHolder.Appearance.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				Me.nonWorkingHourAppearanceHolder = Nothing
			End If
			If Me.HasWorkingHourAppearance Then
				RemoveHandler Me.workingHourAppearanceHolder.Appearance.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				Me.workingHourAppearanceHolder = Nothing
			End If
		End Sub

#End Region ' Operations

#Region "Methods"

		' Scrolls this time slot into view.
		'
		Public Sub EnsureVisible(ByVal forceIntoFirstVisibleTimeSlot As Boolean)
			' Passes this slot's Index to the day view, which needs both DayView and
			' ParentCollection to be set.
			Me.DayView.EnsureTimeSlotVisible(Me.Index, forceIntoFirstVisibleTimeSlot)
		End Sub

#End Region ' Methods

#Region "Properties"

#Region "Public Read/Write Properties"

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property DayView() As UltraDayView
			Get
				' Nothing until the constructor or InitControl assigns it.
				Return Me.dayViewValue
			End Get
		End Property

		''' <summary>
		''' End time of the time slot.
		''' </summary>
		<LocalizedCategory("LC_Data"), _
			LocalizedDescription("LD_TimeSlot_P_EndTime"), _
			DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		  Public ReadOnly Property EndTime() As DateTime
			Get
				Return Me.endTimeValue
			End Get
		End Property

		''' <summary>
		''' The index position of this <b>TimeSlot</b> in its <see cref="TimeSlotsCollection"/>. (Read Only)
		''' </summary>
		<LocalizedCategory("LC_Data"), _
		LocalizedDescription("LD_TimeSlot_P_Index"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property Index() As Int32
			Get
				' The position is not cached. It is looked up in the parent collection on every
				' read, so it follows inserts and removals.
				Return Me.ParentCollection.IndexOf(Me)
			End Get
		End Property

        ''' <summary>
        ''' Indicates whether this <b>TimeSlot</b> lies within the currently visible range of its <see cref="UltraDayView"/>.
        ''' </summary>
		<LocalizedDescription("LD_TimeSlot_P_IsVisible"), _
		LocalizedCategory("LC_Data"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property IsVisible() As Boolean
			Get
				' Visible when Index lies in the half-open window [first, first + total). For
				' example, with FirstVisibleTimeSlotIndex 4 and TotalVisibleTimeSlots 10, indexes
				' 4 through 13 are visible and 14 is not.
				Return (Me.Index >= Me.DayView.FirstVisibleTimeSlotIndex) AndAlso _
					(Me.Index < Me.DayView.FirstVisibleTimeSlotIndex + Me.DayView.TotalVisibleTimeSlots)
			End Get

		End Property

		''' <summary>
		''' Represents the appearance properties for a <b>TimeSlot</b> outside the working hours.
		''' </summary>
		<LocalizedDescription("LD_TimeSlot_P_NonWorkingHourAppearance"), _
		LocalizedCategory("LC_Appearance"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Property NonWorkingHourAppearance() As AppearanceBase
			Get
				' Reading the property creates the holder and hooks it, so a plain read has a side
				' effect. Every read also re-binds the holder to the current day view's
				' Appearances collection.
				If Me.nonWorkingHourAppearanceHolder Is Nothing Then
					Me.nonWorkingHourAppearanceHolder = New AppearanceHolder()
					AddHandler Me.nonWorkingHourAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If
				If Not Me.DayView Is Nothing Then
					Me.nonWorkingHourAppearanceHolder.Collection = Me.DayView.Appearances
				End If
				Return Me.nonWorkingHourAppearanceHolder.Appearance
			End Get

			Set(ByVal Value As AppearanceBase)
				' The assignment is skipped only when a holder already holds an appearance and
				' Value is that same reference. In every other case, including assigning into an
				' empty holder, the holder is bound, set, and a property change is raised.
				If (Me.nonWorkingHourAppearanceHolder Is Nothing) OrElse Not Me.nonWorkingHourAppearanceHolder.HasAppearance OrElse Value IsNot Me.nonWorkingHourAppearanceHolder.Appearance Then

					If Me.nonWorkingHourAppearanceHolder Is Nothing Then
						Me.nonWorkingHourAppearanceHolder = New AppearanceHolder()
						AddHandler Me.nonWorkingHourAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					If Not Me.DayView Is Nothing Then
						Me.nonWorkingHourAppearanceHolder.Collection = Me.DayView.Appearances
					End If
					Me.nonWorkingHourAppearanceHolder.Appearance = Value

					Me.NotifyPropChange(PropertyIds.NonWorkingHourAppearance)
				End If
			End Set
		End Property

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasNonWorkingHourAppearance() As Boolean
			Get
				' Checks the holder without creating it, unlike the property getter, so callers
				' can test for an appearance without side effects.
				Return Not (Me.nonWorkingHourAppearanceHolder Is Nothing) AndAlso Me.nonWorkingHourAppearanceHolder.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializeNonWorkingHourAppearance() As Boolean
			' Both conditions are needed: an appearance must exist, and the holder itself must
			' report that it has something worth saving.
			Return Me.HasNonWorkingHourAppearance AndAlso Me.nonWorkingHourAppearanceHolder.ShouldSerialize()
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetNonWorkingHourAppearance()
			' When no appearance exists, nothing is reset and no change notification is raised.
			If Me.HasNonWorkingHourAppearance Then
				Me.nonWorkingHourAppearanceHolder.Reset()

				Me.NotifyPropChange(PropertyIds.NonWorkingHourAppearance)

			End If
		End Sub

		''' <summary>
		''' Represents the appearance of a <b>TimeSlot</b> when it is selected.
		''' </summary>
		<LocalizedDescription("LD_TimeSlot_P_SelectedAppearance"), _
		       LocalizedCategory("LC_Appearance"), _
				DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Property SelectedAppearance() As AppearanceBase
			Get
				' Follows the same lazy creation and re-binding as NonWorkingHourAppearance.
				If Me.selectedAppearanceHolder Is Nothing Then
					Me.selectedAppearanceHolder = New AppearanceHolder()
					AddHandler Me.selectedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If
				If Not Me.DayView Is Nothing Then
					Me.selectedAppearanceHolder.Collection = Me.DayView.Appearances
				End If
				Return Me.selectedAppearanceHolder.Appearance
			End Get

			Set(ByVal Value As AppearanceBase)
				' The skip rule is the same as for NonWorkingHourAppearance, but the change is
				' reported under PropertyIds.SelectedAppearance.
				If (Me.selectedAppearanceHolder Is Nothing) OrElse Not Me.selectedAppearanceHolder.HasAppearance OrElse Value IsNot Me.selectedAppearanceHolder.Appearance Then
					If Me.selectedAppearanceHolder Is Nothing Then
						Me.selectedAppearanceHolder = New AppearanceHolder()
						AddHandler Me.selectedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					If Not Me.DayView Is Nothing Then
						Me.selectedAppearanceHolder.Collection = Me.DayView.Appearances
					End If
					Me.selectedAppearanceHolder.Appearance = Value

					Me.NotifyPropChange(PropertyIds.SelectedAppearance)
				End If
			End Set
		End Property

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasSelectedAppearance() As Boolean
			Get
				Return Not (Me.selectedAppearanceHolder Is Nothing) AndAlso Me.selectedAppearanceHolder.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializeSelectedAppearance() As Boolean
			' Gates the SelectedAppearance entry in ISerializable_GetObjectData.
			Return Me.HasSelectedAppearance AndAlso Me.selectedAppearanceHolder.ShouldSerialize()
		End Function

		<EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
		Public Sub ResetSelectedAppearance()
			If Me.HasSelectedAppearance Then
				' Resets the holder's appearance, and the notification lets listeners react to the
				' cleared value.
				Me.selectedAppearanceHolder.Reset()
				Me.NotifyPropChange(PropertyIds.SelectedAppearance)
			End If
		End Sub

		''' <summary>
		''' Start time of the time slot.
		''' </summary>
		<LocalizedCategory("LC_Data"), _
			LocalizedDescription("LD_TimeSlot_P_StartTime"), _
			DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		  Public ReadOnly Property StartTime() As DateTime
			Get
				Return Me.startTimeValue
			End Get
		End Property

		''' <summary>
		''' Represents the appearance of a <b>TimeSlot</b> within the working hours.
		''' </summary>
		<LocalizedDescription("LD_TimeSlot_P_WorkingHourAppearance"), _
		       LocalizedCategory("LC_Appearance"), _
			   DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Property WorkingHourAppearance() As AppearanceBase
			Get
				' Reading creates and hooks the holder if needed, the same as the other appearance
				' getters.
				If Me.workingHourAppearanceHolder Is Nothing Then
					Me.workingHourAppearanceHolder = New AppearanceHolder()

					AddHandler Me.workingHourAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If
				If Not Me.DayView Is Nothing Then
					Me.workingHourAppearanceHolder.Collection = Me.DayView.Appearances
				End If
				Return Me.workingHourAppearanceHolder.Appearance
			End Get

			Set(ByVal Value As AppearanceBase)
				' Skipped only when the identical appearance is already held. Otherwise the value
				' is stored and PropertyIds.WorkingHourAppearance is raised.
				If (Me.workingHourAppearanceHolder Is Nothing) OrElse Not Me.workingHourAppearanceHolder.HasAppearance OrElse Value IsNot Me.workingHourAppearanceHolder.Appearance Then

					If Me.workingHourAppearanceHolder Is Nothing Then
						Me.workingHourAppearanceHolder = New AppearanceHolder()
						AddHandler Me.workingHourAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					If Not Me.DayView Is Nothing Then
						Me.workingHourAppearanceHolder.Collection = Me.DayView.Appearances
					End If
					Me.workingHourAppearanceHolder.Appearance = Value

					Me.NotifyPropChange(PropertyIds.WorkingHourAppearance)
				End If
			End Set
		End Property

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasWorkingHourAppearance() As Boolean
			Get
				Return Not (Me.workingHourAppearanceHolder Is Nothing) AndAlso Me.workingHourAppearanceHolder.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializeWorkingHourAppearance() As Boolean
			' Gates the WorkingHourAppearance entry when serializing.
			Return Me.HasWorkingHourAppearance AndAlso Me.workingHourAppearanceHolder.ShouldSerialize()
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetWorkingHourAppearance()
			' Does nothing, and sends no notification, when no working-hour appearance exists.
			If Me.HasWorkingHourAppearance Then
				Me.workingHourAppearanceHolder.Reset()

				Me.NotifyPropChange(PropertyIds.WorkingHourAppearance)

			End If
		End Sub

#End Region ' Public Read/Write Properties

#Region "Internal Properties"

		''' <summary>
		''' Set by collection-side code with no checks. Index depends on it.
		''' </summary>
		Friend Property ParentCollection() As TimeSlotsCollection
			Get
				Return Me.timeSlotsCollectionValue
			End Get
			Set(ByVal New_Value As TimeSlotsCollection)
				Me.timeSlotsCollectionValue = New_Value
			End Set
		End Property

		' The offset indicates the offset of the time slot from the top of the day.
		'
		Friend ReadOnly Property TimeSpanned() As TimeSpan
			Get
				' Worked example: a slot from 9:00 to 9:29 gives 29 minutes, and the added minute
				' makes 30, matching a 30-minute slot whose end time is its last minute.
				Dim ts As TimeSpan = endTimeValue.Subtract(startTimeValue)
				' add a minute to indicate the entire span of the last minute as well
				ts = ts.Add(New TimeSpan(0, 1, 0))

				Return ts
			End Get
		End Property

		''' <summary>
		''' Index 0 is always at zero offset. Later slots are placed from the interval and the
		''' values found in workStart and workEnd after GetTotalTimeSlots.
		''' </summary>
		Friend ReadOnly Property OffsetFromDayStart() As TimeSpan
			Get
				Dim offset As TimeSpan = TimeSpan.Zero

				If 0 = Me.Index Then
					offset = New TimeSpan(0, 0, 0)
				Else
					' calculate the original total time slots, before the work hour changes
					'
					Dim view As UltraDayView = Me.DayView
					' The interval is treated as a number of minutes in the TimeSpan constructors
					' below.
					Dim timeSlotInterval As Int32 = CType(view.TimeSlotInterval, Int32)
					Dim workStart As Int32 = 0
					Dim workEnd As Int32 = 0

					' Get the work hour
					view.GetTotalTimeSlots(workStart, workEnd)

					' When both values equal the interval, slots are evenly spaced. For example,
					' with interval 30 and Index 3 the offset is 90 minutes.
					If (workStart = timeSlotInterval) AndAlso (workEnd = timeSlotInterval) Then
						offset = New TimeSpan(0, timeSlotInterval * Me.Index, 0)
					Else
						' Otherwise slot 1 starts at workStart and each later slot adds one
						' interval. For example, with workStart 45, interval 30 and Index 3, the
						' offset is 45 + 60 = 105 minutes.
						Dim os As Int32 = workStart + timeSlotInterval * (Me.Index - 1)
						offset = New TimeSpan(0, os, 0)
					End If
				End If

				Return offset
			End Get
		End Property

#End Region ' Internal Properties

#End Region ' Properties

#Region "Methods"

		''' <summary>
		''' Re-links the slot to a day view, for instance one created by the deserialization
		''' constructor, which leaves DayView unset.
		''' </summary>
		Friend Sub InitControl(ByVal dayView As UltraDayView)
			Me.dayViewValue = dayView
		End Sub

		''' <summary>
		''' Compares minutes of the day, inclusive at both ends. For a 9:00–9:29 slot, 9:29 gives
		''' 569, which is within 540..569 and matches, while 9:30 gives 570 and does not.
		''' </summary>
		Friend Function ContainsTime(ByVal hour As Int32, ByVal minute As Int32) As Boolean
			Dim totalMinutes As Int32 = hour * 60 + minute
			Return (totalMinutes >= startTimeValue.Hour * 60 + startTimeValue.Minute) AndAlso (totalMinutes <= endTimeValue.Hour * 60 + endTimeValue.Minute)
		End Function

		''' <summary>
		''' Takes the year, month and day from the argument and the hour and minute from StartTime,
		''' with seconds set to zero. For example, 9:00 on a given date yields 9:00:00 on that date.
		''' </summary>
		Friend Function GetStartDateTimeOnDate(ByVal [date] As DateTime) As DateTime
			Return New DateTime([date].Year, [date].Month, [date].Day, Me.startTimeValue.Hour, Me.startTimeValue.Minute, 0)
		End Function

		''' <summary>
		''' Same as GetStartDateTimeOnDate but uses EndTime, so a slot ending at 9:29 yields 9:29:00
		''' on the given date.
		''' </summary>
		Friend Function GetEndDateTimeOnDate(ByVal [date] As DateTime) As DateTime
			Return New DateTime([date].Year, [date].Month, [date].Day, Me.endTimeValue.Hour, Me.endTimeValue.Minute, 0)
		End Function

		''' <summary>
		''' Hook for derived classes, called last from ISerializable_GetObjectData after the base
		''' entries are written. It adds nothing here.
		''' </summary>
		Protected Overridable Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
		End Sub

#End Region ' Methods

	End Class

End Namespace
