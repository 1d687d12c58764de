Imports System.ComponentModel
Imports Infragistics.Shared.Serialization
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinSchedule

	''' <summary>
	''' Represents a single week of a <see cref="Year"/>.
	''' </summary>
	''' <remarks>
	''' <seealso cref="Year"/>
	''' <seealso cref="UltraCalendarInfo"/>
	''' </remarks>
	<Serializable()> _
	Public Class Week
		Inherits Infragistics.Shared.SubObjectBase
		Implements System.Runtime.Serialization.ISerializable, Infragistics.Shared.ISelectableItem

#Region "Factory defaults"
		''' <summary>
		''' Only a non-default Enabled value is serialized. ResetEnabled restores this value.
		''' </summary>
		Const enabledDefault As Boolean = True
#End Region ' Factory defaults

#Region "Private Instance variables"
		Dim m_enabled As Boolean
		Dim m_firstDate As DateTime
		''' <summary>
		''' Never assigned, so it holds DateTime's default. FirstDate treats that value as "not
		''' computed yet".
		''' </summary>
		Private Shared firstDateDefault As DateTime
#End Region ' Private Instance variables

#Region "Instance variables not used directly by serialization"
		''' <summary>
		''' These two are never assigned, so both Week and its proxy report no tab stop and no
		''' dragging.
		''' </summary>
		Friend Shared ReadOnly supportsTabStop As Boolean
		Friend Shared ReadOnly supportsDragging As Boolean

		Private owningCalendarInfo As UltraCalendarInfo = Nothing
		Private owningYear As Year = Nothing
		Private m_week As Integer = 0

		Private m_appointments As AppointmentsSubsetCollection = Nothing
		Private m_holidays As HolidaysSubsetCollection = Nothing
		Private m_notes As NotesSubsetCollection = Nothing

		' Added a way around UltraCalendarInfo, not bumping the week version number
		' when disposing the Week objects thus causing us to return stale week objects
		' when Year.Week(.) indexer of the Year collection is invoked.
		'
		Private weekVersion As Integer = -1

		Private m_weekSelectableItemProxy As WeekSelectableItemProxy = Nothing

        Private m_wasInitializeEventInvoked As Boolean = False
#End Region ' Instance variables not used directly by serialization

#Region "Constructors (Friend)"
		''' <summary>
		''' The week number is checked against the year before anything but the calendar info is
		''' stored. An invalid week throws ArgumentOutOfRangeException.
		''' </summary>
		Friend Sub New(ByVal owningCalendarInfo As UltraCalendarInfo, _
					  ByVal owningYear As Year, ByVal weekNumber As Integer)

			Me.owningCalendarInfo = owningCalendarInfo
			If Not Me.owningCalendarInfo.IsWeekNumberValid(weekNumber, owningYear.YearNumber) Then
				Dim weekDoesNotExist As String = owningCalendarInfo.WeekDoesNotExistErrorString( _
					weekNumber, owningYear.YearNumber)
				Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_49"), _
					weekDoesNotExist)
			End If

			Me.owningYear = owningYear
			Me.m_week = weekNumber
            ' Resets Enabled and Tag but keeps the initialize flag, so InitializeWeek does not
            ' fire again.
            Me.Reset()
		End Sub

        Public Sub Reset()
            Me.Reset(False)
        End Sub

        ''' <summary>
        ''' Passing True also clears the flag, so the next VerifyInitializeEventWasInvoked fires
        ''' InitializeWeek again.
        ''' </summary>
        Friend Sub Reset(ByVal resetInitializedFlag As Boolean)
            Me.ResetEnabled()
            Me.ResetTag()
            If resetInitializedFlag Then
                Me.m_wasInitializeEventInvoked = False
            End If
        End Sub
#End Region ' Constructors (Friend)

#Region "Constructors (Protected)"
		''' <summary>
		''' Members are reset first, so entries missing from the stream keep their defaults. Unknown
		''' entry names are ignored. The owning calendar info and year stay Nothing until
		''' InitCalendarInfo is called.
		''' </summary>
		Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
			Me.owningCalendarInfo = Nothing
			Me.owningYear = Nothing
			Me.m_week = 0
			Me.m_appointments = Nothing
			Me.m_holidays = Nothing
			Me.m_notes = Nothing
			Me.weekVersion = -1
			Me.m_weekSelectableItemProxy = Nothing
            Me.m_wasInitializeEventInvoked = False
			Me.Reset()

			Dim infoEnum As Runtime.Serialization.SerializationInfoEnumerator = info.GetEnumerator()
			While infoEnum.MoveNext
				Dim entry As Runtime.Serialization.SerializationEntry = infoEnum.Current

				Select Case entry.Name
					Case "Enabled"
						Me.m_enabled = CBool(Utils.DeserializeProperty(entry, GetType(Boolean), Me.m_enabled))
						Exit Select
					Case TagSerializationName
						Me.DeserializeTag(entry)
						Exit Select
					Case "WeekNumber"
						Me.m_week = CInt(Utils.DeserializeProperty(entry, GetType(Integer), Me.m_week))
						Exit Select
				End Select
			End While
		End Sub
#End Region ' Constructors (Protected)

#Region "Serialization (ISerializable)"

		''' <summary>
		''' Enabled is written only when it differs from the default. WeekNumber is always written,
		''' so deserialization can restore which week this is.
		''' </summary>
		Private Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData

			If Me.ShouldSerializeEnabled Then
				Utils.SerializeProperty(info, "Enabled", Me.m_enabled)
			End If

			Me.SerializeTag(info)

			Utils.SerializeProperty(info, "WeekNumber", Me.m_week)
		End Sub
#End Region ' Serialization (ISerializable)

#Region "Internal methods for serialization"
		''' <summary>
		''' Must run after deserialization and before any member that reads the calendar info or
		''' year, such as FirstDate, Appointments or EnabledResolved.
		''' </summary>
		Friend Sub InitCalendarInfo(ByVal owningCalendarInfo As UltraCalendarInfo, ByVal owningYear As Year)
			Me.owningCalendarInfo = owningCalendarInfo
			Me.owningYear = owningYear
		End Sub
		''' <summary>
		''' WeekNumber is left out on purpose, so a week holding only default values does not need
		''' to be stored.
		''' </summary>
		Friend Function ShouldSerialize() As Boolean
			Return Me.ShouldSerializeEnabled() OrElse Me.ShouldSerializeTag()
		End Function
#End Region ' Internal methods for serialization

#Region "Public properties"

#Region "Data Properties"

		<LocalizedCategory("LC_Data") _
		, LocalizedDescription("LD_Week_P_Appointments") _
		, DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) _
		> _
		Public ReadOnly Property Appointments() As AppointmentsSubsetCollection
			Get
				' The Date for a week can change, so take that into account
				' when verifying the version.
				'
				If Me.m_appointments IsNot Nothing AndAlso Me.m_appointments.LogicalDayVersion <> Me.owningCalendarInfo.LogicalDayVersion Then
					Me.m_appointments.Dispose()
					Me.m_appointments = Nothing
				End If


				If Me.m_appointments Is Nothing Then
					' Added ability for the logical day to span midnight. Now calculate the first
					' date after applying the logical day offset.
					'
					Dim fd As DateTime = Me.FirstDate, ld As DateTime = Me.LastDate
					If Not Me.owningCalendarInfo Is Nothing AndAlso Me.owningCalendarInfo.IsLogicalDayDifferent Then
						Me.owningCalendarInfo.ApplyLogicalDayOffset(fd)

						Me.owningCalendarInfo.GetLogicalDayExtent(ld, Nothing, ld)
					End If

					' Since we return the collection to the user, set the last parameter (subsetForExternalUse)
					' to true so it doesn't mess with our caches.
					'
					Me.m_appointments = New AppointmentsSubsetCollection(Me.owningCalendarInfo, fd, ld, True)
				End If

				return Me.m_appointments
			End Get
		End Property

		<LocalizedDescription("LD_Week_P_Holidays") _
		, LocalizedCategory("LC_Data") _
		, DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) _
		> _
		Public ReadOnly Property Holidays() As HolidaysSubsetCollection
			Get
				' Created on first access and kept. Unlike Appointments, no version check rebuilds
				' it.
				if Me.m_holidays Is Nothing Then
					Me.m_holidays = New HolidaysSubsetCollection(Me.owningCalendarInfo, _
													Me.FirstDate, Me.LastDate)
				End If

				Return Me.m_holidays
			End Get
		End Property

		<LocalizedCategory("LC_Data") _
		, LocalizedDescription("LD_Week_P_Notes") _
		, DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) _
		> _
		Public ReadOnly Property Notes() As NotesSubsetCollection
			Get
				if Me.m_notes Is Nothing Then
					Me.m_notes = New NotesSubsetCollection(Me.owningCalendarInfo, _
													Me.FirstDate, Me.LastDate)
				End If

				Return Me.m_notes
			End Get
		End Property
#End Region ' Data Properties

#Region "Behavioral Properties"

		''' <summary>
		''' A boolean property that specifies whether the week of a year is enabled or not.
		''' </summary>
		''' <remarks>
		''' <para class="body">Returns or sets a flag to detemine whether the particular week can display appointments, recurring entities, notes and holidays or not. By default, all the weeks are enabled.</para>
		''' <para class="note"><b>Note:</b> It is not possible to disable a week if all the dayws in the week has been marked as disabled using <see cref="Day.Enabled"/> or <see cref="UltraCalendarInfo.DisabledDateRanges"/> or <see cref="Month.Enabled"/>.</para>
		''' <seealso cref="Year.WeekCount"/>
		''' <seealso cref="Month.Enabled "/>
		''' <seealso cref="Day.Enabled "/>
		''' </remarks>
		<LocalizedCategory("LC_Behavior") _
		, LocalizedDescription("LD_Week_P_Enabled") _
		, DesignerSerializationVisibility(DesignerSerializationVisibility.Visible) _
		> _
		Public Property Enabled() As Boolean
			Get
				Return Me.m_enabled
			End Get
			Set(ByVal value As Boolean)
				' Raises the change notification only on a real change, so setting the same value
				' is silent.
				If value <> Me.m_enabled Then
					Me.m_enabled = value
					Me.NotifyPropChange(PropertyIds.Enabled)
				End If
			End Set
		End Property

        Protected Function ShouldSerializeEnabled() As Boolean
            Return (Me.m_enabled <> Week.enabledDefault)
        End Function
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetEnabled()
            Me.Enabled = Week.enabledDefault
        End Sub
#End Region ' Behavioral Properties

#Region "Other Properties"


		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) _
		, Browsable(False) _
		> _
		Public ReadOnly Property WeekNumber() As Integer
			Get
				Return Me.m_week
			End Get
		End Property

		<Browsable(False) _
		, DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) _
		> _
		Public ReadOnly Property HasActivity() As Boolean
			Get
				' May create all three collections. The OrElse chain stops at the first non-empty
				' one.
				Return Me.Appointments.Count > 0 _
						OrElse Me.Holidays.Count > 0 _
						OrElse Me.Notes.Count > 0
			End Get
		End Property

		' Properties to determine first date and the last date of the week.
		<Browsable(False) _
		, DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) _
		> _
		Public ReadOnly Property FirstDate() As DateTime
			Get
				' Recomputes when the calendar info's week version differs from the stored one, or
				' when no first date has been computed yet.
				If Me.weekVersion <> Me.owningCalendarInfo.WeekVersion OrElse Me.m_firstDate = Week.firstDateDefault Then
					Me.m_firstDate = Me.owningCalendarInfo.GetDateForFirstDayOfWeek(Me.m_week, Me.owningYear.YearNumber)
				End If

				Return Me.m_firstDate
			End Get
		End Property

		<Browsable(False) _
		, DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) _
		> _
		Public ReadOnly Property LastDate() As DateTime
			Get
				' The range is seven days, inclusive. For example, a first date on the 1st gives a
				' last date on the 7th.
				Return Me.FirstDate.AddDays(6)
			End Get
		End Property

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) _
		, LocalizedCategory("LC_Behavior") _
		, LocalizedDescription("LD_Week_P_EnabledResolved") _
		> _
		Public ReadOnly Property EnabledResolved() As Boolean
			Get
				' Comes from the calendar info for this week and year, not from Enabled alone.
				Return Me.owningCalendarInfo.IsWeekEnabled(Me.m_week, Me.owningYear.YearNumber)
			End Get
		End Property

		''' <summary>
		''' Returns year to which the week belongs.
		''' </summary>
		''' <remarks>
		''' <seealso cref="Year"/>
		''' </remarks>
		Public ReadOnly Property Year() As Year
			Get
				Return Me.owningYear
			End Get
		End Property

#Region "ISelectableItem"

		' ISelectableItem proprties
		'
		Private ReadOnly Property _IsTabStop() As Boolean Implements Infragistics.Shared.ISelectableItem.IsTabStop
			Get
				Return Week.supportsTabStop
			End Get
		End Property
		Private ReadOnly Property _IsDraggable() As Boolean Implements Infragistics.Shared.ISelectableItem.IsDraggable
			Get
				Return Week.supportsDragging
			End Get
		End Property
		Private ReadOnly Property _IsSelectable() As Boolean Implements Infragistics.Shared.ISelectableItem.IsSelectable
			Get
				Return Me.EnabledResolved
			End Get
		End Property

		Private ReadOnly Property _IsSelected() As Boolean Implements Infragistics.Shared.ISelectableItem.IsSelected
			Get
				' A week that is not enabled never reports itself selected, even when all its days
				' fall in the selected ranges.
				If Not Me.EnabledResolved Then
					Return False
				End If

				' Return true, if all the days of the week are in the selected ranges collection
				Return Me.IsSelectedHelper(Me.owningCalendarInfo.SelectedDateRanges)
			End Get
		End Property

#End Region ' ISelectableItem

#End Region ' Other Properties

#End Region ' Public properties

#Region "Public Methods"
		Public Overrides Function ToString() As String
			Return Me.GetType().Name & " {" + "WeekNumber = " + Me.WeekNumber.ToString() + "}"
		End Function

        Friend Property WasInitializeEventInvoked() As Boolean
            Get
                Return Me.m_wasInitializeEventInvoked
            End Get
            Set(ByVal Value As Boolean)
                Me.m_wasInitializeEventInvoked = Value
            End Set
        End Property

        ''' <summary>
        ''' Fires InitializeWeek at most once until the flag is cleared. The flag is set before
        ''' firing, so a handler that touches the week does not fire the event again. With no
        ''' calendar info, for example right after deserialization, nothing fires and the flag stays
        ''' False.
        ''' </summary>
        Friend Sub VerifyInitializeEventWasInvoked()
            If Me.m_wasInitializeEventInvoked = False Then
                If Not Me.owningCalendarInfo Is Nothing Then
                    Me.m_wasInitializeEventInvoked = True
                    Me.owningCalendarInfo.FireInitializeWeek(New InitializeWeekEventArgs(Me))
                End If
            End If
        End Sub


		' Added ability to determinie if the week is selected and take UseAlternateSelectedDateRanges
		' property into account.
		'
		Public Function IsSelectedInControl(ByVal control As UltraScheduleControlBase) As Boolean
			' A Nothing control yields False instead of throwing.
			If Nothing Is control Then
				Return False
			End If
			If control.UseAlternateSelectedDateRanges Then
				Return Me.IsSelectedHelper(Me.owningCalendarInfo.AlternateSelectedDateRanges)
			Else
				Return Me.IsSelectedHelper(Me.owningCalendarInfo.SelectedDateRanges)
			End If
		End Function

		''' <summary>
		''' Returns True only when all seven days starting at the first date are in the ranges. The
		''' first missing day returns False.
		''' </summary>
		Friend Function IsSelectedHelper(ByVal selectedDateRanges As SelectedDateRanges) As Boolean
			' Return true, if all the days of the week are in the selected ranges collection
			Dim currentDate As DateTime = Me.FirstDate

			Dim i As Integer
			For i = 0 To 6
				If Not selectedDateRanges.Exists(currentDate, False) Then
					' Not selected as one of the dates is not among the collection.
					'
					Return False
				End If
				' Go to the next date.
				'
				currentDate = currentDate.AddDays(1)
			Next i
			Return True
		End Function
#End Region ' Public Methods

		Friend ReadOnly Property CalendarInfo() As UltraCalendarInfo
			Get
				Return Me.owningCalendarInfo
			End Get
		End Property

#Region "AlternateSelectableItem"

		<Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
		Public ReadOnly Property AlternateSelectableItem() As Infragistics.Shared.ISelectableItem
			Get
				' Built on first access. The same proxy instance is returned afterward.
				If Nothing Is Me.m_weekSelectableItemProxy Then
					Me.m_weekSelectableItemProxy = New WeekSelectableItemProxy(Me)
				End If

				Return Me.m_weekSelectableItemProxy
			End Get
		End Property

#End Region ' AlternateSelectableItem

	End Class ' Week


	''' <summary>
	''' Exposes the same week for selection, but checks AlternateSelectedDateRanges instead of
	''' SelectedDateRanges.
	''' </summary>
	Public Class WeekSelectableItemProxy
		Implements Infragistics.Shared.ISelectableItem

#Region "Constructor"

		Friend Sub New(ByVal owningWeek As Week)
			Me.m_week = owningWeek
		End Sub

#End Region ' Constructor

#Region "Member Vars"

		Private m_week As Week = Nothing

#End Region ' Member Vars

#Region "Public Props"

		Public ReadOnly Property Week() As Week
			Get
				Return Me.m_week
			End Get
		End Property

#End Region ' Public Props

#Region "ISelectableItem Methods"

		Private ReadOnly Property _IsTabStop() As Boolean Implements Infragistics.Shared.ISelectableItem.IsTabStop
			Get
				Return Infragistics.Win.UltraWinSchedule.Week.supportsTabStop
			End Get
		End Property

		Private ReadOnly Property _IsDraggable() As Boolean Implements Infragistics.Shared.ISelectableItem.IsDraggable
			Get
				Return Infragistics.Win.UltraWinSchedule.Week.supportsDragging
			End Get
		End Property

		Private ReadOnly Property _IsSelectable() As Boolean Implements Infragistics.Shared.ISelectableItem.IsSelectable
			Get
				Return Me.m_week.EnabledResolved
			End Get
		End Property

		Private ReadOnly Property _IsSelected() As Boolean Implements Infragistics.Shared.ISelectableItem.IsSelected
			Get
				If Not Me.m_week.EnabledResolved Then
					Return False
				End If

				Return Me.m_week.IsSelectedHelper(Me.m_week.CalendarInfo.AlternateSelectedDateRanges)
			End Get
		End Property

#End Region ' ISelectableItem Methods

	End Class ' WeekSelectableItemProxy

End Namespace ' Namespace Infragistics.Win.UltraWinSchedule
