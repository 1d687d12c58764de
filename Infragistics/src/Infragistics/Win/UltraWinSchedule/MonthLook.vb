' Stores settings for each month of the year. MonthLook holds three appearance holders and a
' days-of-month look collection. MonthOfYear holds an enabled flag and long and short descriptions
' that fall back to the culture's month names. Two twelve-slot, base-1 collections are keyed by
' YearMonthEnum; they build each item from its slot index and re-raise every item change under one
' property id. Owners are attached after construction through InitCalendarLook or
' InitCalendarInfo. Serialization writes only non-default values plus the month, and the type
' converters rebuild an object at design time from its month alone.
#Region " Imports "

Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports System.Globalization
Imports System.Reflection
Imports System.Runtime.Serialization
Imports System.Text


Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization

#End Region ' Imports

Namespace Infragistics.Win.UltraWinSchedule


#Region " MonthLook Class "

	''' <summary>
	''' Appearance settings for a single month. The month is fixed at construction and also fixes
	''' the item's slot in MonthsOfYearLookCollection.
	''' </summary>
	<Serializable(), TypeConverter(GetType(MonthLook.MonthLookTypeConverter))> _
	Public Class MonthLook
		Inherits SubObjectBase
		Implements ISerializable

		''' <summary>
		''' Entry names shared by GetObjectData and the deserialization constructor. Renaming one
		''' means entries saved under the old name are no longer recognized when read back.
		''' </summary>
		Private Const _serializeTag As String = "Tag"
		Private Const serializeAppearance As String = "Appearance"
		Private Const serializeDayAppearance As String = "DayAppearance"
		Private Const serializeHeaderAppearance As String = "HeaderAppearance"
		Private Const serializeMonth As String = "Month"
		Private Const serializeDaysOfMonth As String = "DaysOfMonth"

		''' <summary>
		''' Used by MonthsOfYearLookCollection.CreateSubObject. It binds the owner at once, so the
		''' appearance getters can point their holders at the owner's Appearances collection.
		''' </summary>
		Friend Sub New(ByVal owningCalendarLook As UltraCalendarLook, ByVal month As YearMonthEnum)
			Me._month = month
			Me.owningCalendarLook = owningCalendarLook
		End Sub
		''' <summary>
		''' The constructor that MonthLookTypeConverter emits into designer code. The owner stays
		''' Nothing until InitCalendarLook is called.
		''' </summary>
		Public Sub New(ByVal month As YearMonthEnum)
			Me._month = month
		End Sub

		''' <summary>
		''' Starts from defaults, then applies each recognized entry by name. The order of entries
		''' in the stream does not matter.
		''' </summary>
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			Me.Reset()
			Dim entry As SerializationEntry
			Dim infoEnum As SerializationInfoEnumerator = info.GetEnumerator()

			While infoEnum.MoveNext

				entry = infoEnum.Current
				Dim monthVal As Integer

				Select Case entry.Name
					Case MonthLook.serializeDaysOfMonth
						' DeserializeProperty receives the current field value as its fallback.
						Me._daysOfMonth = CType(Utils.DeserializeProperty(entry, GetType(DaysOfMonthLookCollection), Me._daysOfMonth), DaysOfMonthLookCollection)
					Case MonthLook.serializeMonth
						' The month is read as an integer and applied only if YearMonthEnum
						' defines it. Any other stored number leaves _month at its field default
						' of January.
						monthVal = CInt(Utils.DeserializeProperty(entry, GetType(YearMonthEnum), Me._month))
						If System.Enum.IsDefined(GetType(YearMonthEnum), monthVal) Then
							Me._month = CType(monthVal, YearMonthEnum)
						End If
					Case MonthLook.serializeAppearance
						Me._appearance = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me._appearance), AppearanceHolder)
					Case MonthLook.serializeDayAppearance
						Me._dayAppearance = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me._dayAppearance), AppearanceHolder)
					Case MonthLook.serializeHeaderAppearance
						Me._headerAppearance = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me._headerAppearance), AppearanceHolder)
					Case _serializeTag
						Me.DeserializeTag(entry)
					' An unrecognized entry does not stop deserialization; the loop moves on to
					' the next entry.
					Case Else
						Dim sb As New StringBuilder
						sb.Append("Invalid entry in de-serialization constructor." & Microsoft.VisualBasic.ControlChars.Lf & Microsoft.VisualBasic.ControlChars.Cr)
						sb.Append("Object being de-serialized:" & Me.GetType.Name & Microsoft.VisualBasic.ControlChars.Lf & Microsoft.VisualBasic.ControlChars.Cr)
						sb.Append("Invalid Entry:" & entry.ObjectType.Name & Microsoft.VisualBasic.ControlChars.Lf & Microsoft.VisualBasic.ControlChars.Cr)
				End Select

			End While
		End Sub

		''' <summary>
		''' Month is always written, because it decides which slot the object fills when read back.
		''' The appearances and the days collection are written only when their ShouldSerialize
		''' checks report a non-default value, which keeps untouched months small.
		''' </summary>
		Private Sub System_Runtime_Serialization_ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
			Utils.SerializeProperty(info, serializeMonth, Me._month)
			Me.SerializeTag(info)

			If Me.ShouldSerializeAppearance Then
				Utils.SerializeProperty(info, serializeAppearance, Me._appearance)
			End If

			If Me.ShouldSerializeDayAppearance Then
				Utils.SerializeProperty(info, serializeDayAppearance, Me._dayAppearance)
			End If

			If Me.ShouldSerializeHeaderAppearance Then
				Utils.SerializeProperty(info, serializeHeaderAppearance, Me._headerAppearance)
			End If

			If Me.ShouldSerializeDaysOfMonth Then
				Utils.SerializeProperty(info, serializeDaysOfMonth, Me._daysOfMonth)
			End If
		End Sub

		''' <summary>
		''' Called by MonthsOfYearLookCollection.InitializeSubObject to attach or re-attach the
		''' owner. Holders that already exist are pointed at the new owner's shared Appearances
		''' collection, so appearances they reference resolve against the correct owner.
		''' </summary>
		Friend Sub InitCalendarLook(ByVal owningCalendarLook As UltraCalendarLook)
			Me.owningCalendarLook = owningCalendarLook

			If (Not (Me.owningCalendarLook Is Nothing)) Then

				If (Not (Me._appearance Is Nothing)) Then
					Me._appearance.Collection = Me.CalendarLook.Appearances
				End If

				If (Not (Me._dayAppearance Is Nothing)) Then
					Me._dayAppearance.Collection = Me.CalendarLook.Appearances
				End If

				If (Not (Me._headerAppearance Is Nothing)) Then
					Me._headerAppearance.Collection = Me.CalendarLook.Appearances
				End If


			End If

			' The days collection is updated even when the owner is Nothing, so it is detached
			' together with this object.
			If (Not (Me._daysOfMonth Is Nothing)) Then
				Me._daysOfMonth.InitCalendarLook(Me.CalendarLook)
			End If

		End Sub

		''' <summary>
		''' Nothing for instances made with the public constructor, until InitCalendarLook runs.
		''' </summary>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public ReadOnly Property CalendarLook() As UltraCalendarLook
			Get
				Return Me.owningCalendarLook
			End Get
		End Property

		#Region " Appearance "

		''' <summary>
		''' Reading this property creates the holder on first use and subscribes to it, so the read
		''' allocates. Collection is reassigned on every read, so the holder always follows the
		''' current owner.
		''' </summary>
		<LocalizedDescription("LD_MonthLook_P_Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public Property Appearance() As AppearanceBase
			Get
				If Me._appearance Is Nothing Then
					Me._appearance = New AppearanceHolder
					AddHandler Me._appearance.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If Not Me.CalendarLook Is Nothing Then
					Me._appearance.Collection = Me.CalendarLook.Appearances
				End If

				Return Me._appearance.Appearance
			End Get
			Set(ByVal Value As AppearanceBase)
				' The assignment is skipped only when a holder exists, already holds an
				' appearance, and Value is that same instance. Assigning the same object twice
				' therefore raises one notification.
				If Me._appearance Is Nothing _
				OrElse Me._appearance.HasAppearance = False _
				OrElse Not (Value Is Me._appearance.Appearance) Then

					If Me._appearance Is Nothing Then
						Me._appearance = New AppearanceHolder
						AddHandler Me._appearance.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					If Not Me.CalendarLook Is Nothing Then
						Me._appearance.Collection = Me.CalendarLook.Appearances
					End If

					Me._appearance.Appearance = Value

					NotifyPropChange(PropertyIds.Appearance)
				End If
			End Set
		End Property

		''' <summary>
		''' Lets callers test for a set appearance without calling the Appearance getter, which
		''' would create a holder.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
		Public ReadOnly Property HasAppearance() As Boolean
			Get
				Return Not Me._appearance Is Nothing AndAlso Me._appearance.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializeAppearance() As Boolean
			' HasAppearance runs first, so a Nothing holder is never dereferenced.
			Return Me.HasAppearance AndAlso Me._appearance.ShouldSerialize()
		End Function
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetAppearance()
			' Raises a notification only when something was actually set.
			If Me.HasAppearance Then
				Me._appearance.Reset()
				NotifyPropChange(PropertyIds.Appearance)
			End If
		End Sub

		#End Region '  Appearance 

		#Region " DayAppearance "

		''' <summary>
		''' Same lazy-holder pattern as Appearance, using its own holder and the DayAppearance
		''' property id.
		''' </summary>
		<LocalizedDescription("LD_MonthLook_P_DayAppearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public Property DayAppearance() As AppearanceBase
			Get
				If Me._dayAppearance Is Nothing Then
					Me._dayAppearance = New AppearanceHolder
					AddHandler Me._dayAppearance.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If Not Me.CalendarLook Is Nothing Then
					Me._dayAppearance.Collection = Me.CalendarLook.Appearances
				End If

				Return Me._dayAppearance.Appearance
			End Get
			Set(ByVal Value As AppearanceBase)
				If Me._dayAppearance Is Nothing _
				OrElse Me._dayAppearance.HasAppearance = False _
				OrElse Not (Value Is Me._dayAppearance.Appearance) Then

					If Me._dayAppearance Is Nothing Then
						Me._dayAppearance = New AppearanceHolder
						AddHandler Me._dayAppearance.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					If Not Me.CalendarLook Is Nothing Then
						Me._dayAppearance.Collection = Me.CalendarLook.Appearances
					End If
					Me._dayAppearance.Appearance = Value

					NotifyPropChange(PropertyIds.DayAppearance)
				End If
			End Set
		End Property

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
		Public ReadOnly Property HasDayAppearance() As Boolean
			Get
				Return Not Me._dayAppearance Is Nothing AndAlso Me._dayAppearance.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializeDayAppearance() As Boolean
			Return Me.HasDayAppearance AndAlso Me._dayAppearance.ShouldSerialize()
		End Function
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetDayAppearance()
			' A month whose day appearance was never set neither resets nor notifies.
			If Me.HasDayAppearance Then
				Me._dayAppearance.Reset()
				NotifyPropChange(PropertyIds.DayAppearance)
			End If
		End Sub

		#End Region ' DayAppearance 

		#Region " HeaderAppearance "

		''' <summary>
		''' Same lazy-holder pattern as Appearance, using its own holder and the HeaderAppearance
		''' property id.
		''' </summary>
		<LocalizedDescription("LD_MonthLook_P_HeaderAppearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public Property HeaderAppearance() As AppearanceBase
			Get
				If Me._headerAppearance Is Nothing Then
					Me._headerAppearance = New AppearanceHolder
					AddHandler Me._headerAppearance.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If Not Me.CalendarLook Is Nothing Then
					Me._headerAppearance.Collection = Me.CalendarLook.Appearances
				End If
				Return Me._headerAppearance.Appearance
			End Get
			Set(ByVal Value As AppearanceBase)
				If Me._headerAppearance Is Nothing _
				OrElse Me._headerAppearance.HasAppearance = False _
				OrElse Not (Value Is Me._headerAppearance.Appearance) Then

					If Me._headerAppearance Is Nothing Then
						Me._headerAppearance = New AppearanceHolder
						AddHandler Me._headerAppearance.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					If Not Me.CalendarLook Is Nothing Then
						Me._headerAppearance.Collection = Me.CalendarLook.Appearances
					End If
					Me._headerAppearance.Appearance = Value

					NotifyPropChange(PropertyIds.HeaderAppearance)
				End If
			End Set
		End Property

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
		Public ReadOnly Property HasHeaderAppearance() As Boolean
			Get
				Return Not Me._headerAppearance Is Nothing AndAlso Me._headerAppearance.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializeHeaderAppearance() As Boolean
			Return Me.HasHeaderAppearance AndAlso Me._headerAppearance.ShouldSerialize()
		End Function
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetHeaderAppearance()
			If Me.HasHeaderAppearance Then
				Me._headerAppearance.Reset()
				NotifyPropChange(PropertyIds.HeaderAppearance)
			End If
		End Sub

		#End Region ' HeaderAppearance 

		#Region " Month "

		''' <summary>
		''' Read-only. MonthsOfYearLookCollection.GetSubObjectPosition returns it as this object's
		''' slot, so it must stay unchanged after construction.
		''' </summary>
		<LocalizedDescription("LD_MonthLook_P_Month"), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property [Month]() As YearMonthEnum
			Get
				Return Me._month
			End Get
		End Property

		#End Region ' Month

		''' <summary>
		''' Each appearance and days-of-month reset does nothing when that part was never set. Only
		''' parts that held values raise change notifications.
		''' </summary>
		Public Sub Reset()
			Me.ResetTag()
			Me.ResetAppearance()
			Me.ResetDayAppearance()
			Me.ResetHeaderAppearance()
			Me.ResetDaysOfMonth()
		End Sub

		''' <summary>
		''' MonthsOfYearLookCollection.ShouldSerializeSubObject calls this to decide whether to
		''' write the month at all. It is True as soon as any one part differs from its default.
		''' </summary>
		Public Function ShouldSerialize() As Boolean
			Return Me.ShouldSerializeTag _
				OrElse Me.ShouldSerializeAppearance _
				OrElse Me.ShouldSerializeDayAppearance _
				OrElse Me.ShouldSerializeHeaderAppearance _
				OrElse Me.ShouldSerializeDaysOfMonth()
		End Function

		''' <summary>
		''' Finds which part changed by comparing the source with each holder's RootAppearance, then
		''' with the days collection. It re-raises the change under the matching property id and
		''' keeps the original propChange attached. The first match wins; a source that matches none
		''' is not forwarded.
		''' </summary>
		Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)

			If (Me.HasAppearance = True AndAlso propChange.Source Is Me._appearance.RootAppearance) Then
				Me.NotifyPropChange(PropertyIds.Appearance, propChange)

			ElseIf (Me.HasDayAppearance = True AndAlso propChange.Source Is Me._dayAppearance.RootAppearance) Then
				Me.NotifyPropChange(PropertyIds.DayAppearance, propChange)

			ElseIf (Me.HasHeaderAppearance = True AndAlso propChange.Source Is Me._headerAppearance.RootAppearance) Then
				Me.NotifyPropChange(PropertyIds.HeaderAppearance, propChange)

			ElseIf (propChange.Source Is Me._daysOfMonth) Then
				Me.NotifyPropChange(PropertyIds.DaysOfMonthLook, propChange)

			End If

		End Sub

		#Region " DaysOfMonth "

		''' <summary>
		''' Created on first access with the current owner, which may be Nothing, and subscribed so
		''' that its changes reach OnSubObjectPropChanged.
		''' </summary>
		<Browsable(False), EditorBrowsable(EditorBrowsableState.Advanced)> _
		Friend ReadOnly Property DaysOfMonth() As DaysOfMonthLookCollection
			Get
				If Me._daysOfMonth Is Nothing Then
					Me._daysOfMonth = New DaysOfMonthLookCollection(Me.CalendarLook)
					AddHandler Me._daysOfMonth.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				Return Me._daysOfMonth
			End Get
		End Property

		Friend Function ShouldSerializeDaysOfMonth() As Boolean
			' Checks for Nothing first, so a month whose days were never touched does not allocate
			' the collection.
			Return Not Me._daysOfMonth Is Nothing AndAlso Me._daysOfMonth.ShouldSerialize
		End Function
		Friend Sub ResetDaysOfMonth()
			If Not Me._daysOfMonth Is Nothing Then
				Me._daysOfMonth.Reset()
			End If
		End Sub

		#End Region ' DaysOfMonth

		Public Overrides Function ToString() As String
			' The month's integer is left-padded to two characters, so a value of 3 appears as "
			' 3" and single- and two-digit months line up. The name comes from the current
			' culture.
			Return String.Format("MonthLook [{0}] - {1}", CInt(Me._month).ToString.PadLeft(2), CultureInfo.CurrentCulture.DateTimeFormat.GetMonthName(Me._month))
		End Function

		''' <summary>
		''' A Nothing holder or collection means the part is unset. The getters create them on first
		''' access.
		''' </summary>
		Private _appearance As AppearanceHolder = Nothing
		Private _dayAppearance As AppearanceHolder = Nothing
		Private _headerAppearance As AppearanceHolder = Nothing
		Private _month As YearMonthEnum = YearMonthEnum.January
		Private _daysOfMonth As DaysOfMonthLookCollection = Nothing
		Private owningCalendarLook As UltraCalendarLook = Nothing


		''' <summary>
		''' Lets the designer serializer write a MonthLook as a constructor call.
		''' </summary>
		Public NotInheritable Class MonthLookTypeConverter
			Inherits ExpandableObjectConverter

			Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
				If destinationType Is GetType(InstanceDescriptor) Then
					Return True
				End If

				Return MyBase.CanConvertTo(context, destinationType)
			End Function

			''' <summary>
			''' Builds an InstanceDescriptor for New(YearMonthEnum) with this object's month.
			''' Passing False marks the description as incomplete, so the serializer still writes
			''' the remaining properties after the constructor call.
			''' </summary>
			Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As [Object], ByVal destinationType As Type) As [Object]
				If destinationType Is Nothing Then
					' A Nothing destination type is rejected before any type test.
					Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_28"))
				End If

				If destinationType Is GetType(InstanceDescriptor) AndAlso TypeOf value Is MonthLook Then
					Dim look As MonthLook = CType(value, MonthLook)
					Dim constructor As ConstructorInfo = GetType(MonthLook).GetConstructor(New Type() {GetType(YearMonthEnum)})

					If (Not constructor Is Nothing) Then
						Return New InstanceDescriptor(constructor, New Object() {look._month}, False)
					End If
				End If

				Return MyBase.ConvertTo(context, culture, value, destinationType)
			End Function
		End Class
	End Class

#End Region ' MonthLook Class

#Region " MonthOfYear Class "

	''' <summary>
	''' Per-month settings with an Enabled flag and text descriptions. Empty descriptions resolve to
	''' the culture's own month names.
	''' </summary>
	<Serializable(), TypeConverter(GetType(MonthOfYear.MonthOfYearTypeConverter))> _
		Public Class MonthOfYear
		Inherits SubObjectBase
		Implements ISerializable

		Private Const enabledDefault As Boolean = True
		''' <summary>
		''' Entry names shared by GetObjectData and the deserialization constructor.
		''' </summary>
		Private Const _serializeTag As String = "Tag"
		Private Const serializeEnabled As String = "Enabled"
		Private Const serializeLongDesc As String = "LongDescription"
		Private Const serializeShortDesc As String = "ShortDescription"
		Private Const serializeMonthOfYear As String = "MonthOfTheYear"

		''' <summary>
		''' Used by MonthsOfYearCollection.CreateSubObject, which passes the month that matches the
		''' slot index.
		''' </summary>
		Friend Sub New(ByVal owningCalendarInfo As UltraCalendarInfo, ByVal monthOfTheYear As YearMonthEnum)
			Me.owningCalendarInfo = owningCalendarInfo
			Me._monthOfYear = monthOfTheYear
		End Sub

		''' <summary>
		''' The constructor that MonthOfYearTypeConverter emits into designer code.
		''' </summary>
		Public Sub New(ByVal monthOfTheYear As YearMonthEnum)
			Me._monthOfYear = monthOfTheYear
		End Sub


		''' <summary>
		''' Each helper assigns through its property setter, so a notification fires only for a
		''' value that actually changes.
		''' </summary>
		Public Sub Reset()
			Me.ResetTag()
			Me.ResetEnabled()
			Me.ResetLongDescription()
			Me.ResetShortDescription()
		End Sub

		''' <summary>
		''' Only rebinds the owner; this type has no child objects to pass it on to.
		''' </summary>
		Friend Sub InitCalendarInfo(ByVal calendarInfo As UltraCalendarInfo)
			Me.owningCalendarInfo = calendarInfo
		End Sub

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False), EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public ReadOnly Property CalendarInfo() As Infragistics.Win.UltraWinSchedule.UltraCalendarInfo
			Get
				Return Me.owningCalendarInfo
			End Get
		End Property

		''' <summary>
		''' MonthsOfYearCollection.ShouldSerializeSubObject calls this to skip months left at their
		''' defaults.
		''' </summary>
		Public Function ShouldSerialize() As Boolean
			Return Me.ShouldSerializeTag OrElse Me.ShouldSerializeEnabled _
				OrElse Me.ShouldSerializeLongDescription OrElse Me.ShouldSerializeShortDescription
		End Function
		#Region " Serialization "

		''' <summary>
		''' Sets every field to its default and resets before reading, so any entry missing from the
		''' stream keeps its default. The Select has no Case Else, so unknown names are ignored.
		''' </summary>
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			Me.owningCalendarInfo = Nothing
			Me._monthOfYear = YearMonthEnum.January
			Me._enabled = True
			Me._longDescription = MonthOfYear.longDescriptionDefault
			Me._shortDescription = MonthOfYear.shortDescriptionDefault
			Me.Reset()
			Dim entry As SerializationEntry
			Dim infoEnum As SerializationInfoEnumerator = info.GetEnumerator()
			While infoEnum.MoveNext

				entry = infoEnum.Current
				Dim monthVal As Integer
				Select Case entry.Name
					Case MonthOfYear._serializeTag
						Me.DeserializeTag(entry)
					Case MonthOfYear.serializeEnabled
						Me._enabled = CType(Utils.DeserializeProperty(entry, GetType(Boolean), Me._enabled), Boolean)
					Case MonthOfYear.serializeLongDesc
						Me._longDescription = CType(Utils.DeserializeProperty(entry, GetType(String), Me._longDescription), String)
					Case MonthOfYear.serializeShortDesc
						Me._shortDescription = CType(Utils.DeserializeProperty(entry, GetType(String), Me._shortDescription), String)
					Case MonthOfYear.serializeMonthOfYear
						monthVal = CInt(Utils.DeserializeProperty(entry, GetType(YearMonthEnum), Me._monthOfYear))

						' A stored number that YearMonthEnum does not define leaves the month at
						' January.
						If System.Enum.IsDefined(GetType(YearMonthEnum), monthVal) Then
							Me._monthOfYear = CType(monthVal, YearMonthEnum)
						End If
				End Select
			End While
		End Sub

		''' <summary>
		''' Enabled and the descriptions are written only when they differ from their defaults. The
		''' month is always written so the reader can restore the object's slot.
		''' </summary>
		Private Sub System_Runtime_Serialization_ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData

			If Me.ShouldSerializeEnabled Then
				Utils.SerializeProperty(info, MonthOfYear.serializeEnabled, Me._enabled)
			End If

			Me.SerializeTag(info)

			If Me.ShouldSerializeLongDescription Then
				Utils.SerializeProperty(info, MonthOfYear.serializeLongDesc, Me._longDescription)
			End If

			If Me.ShouldSerializeShortDescription Then
				Utils.SerializeProperty(info, MonthOfYear.serializeShortDesc, Me._shortDescription)
			End If

			Utils.SerializeProperty(info, MonthOfYear.serializeMonthOfYear, Me._monthOfYear)

		End Sub
		#End Region ' Serialization

		#Region " Enabled "

		<LocalizedDescription("LD_MonthOfYear_P_Enabled"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property Enabled() As Boolean
			Get
				Return Me._enabled
			End Get

			Set(ByVal Value As Boolean)
				' Assigning the current value raises no notification.
				If Value <> Me._enabled Then
					Me._enabled = Value
					NotifyPropChange(PropertyIds.Enabled)
				End If
			End Set
		End Property

		Protected Function ShouldSerializeEnabled() As Boolean
			' Written only when False, because True is the default.
			Return Me._enabled <> True
		End Function
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetEnabled()
			Me.Enabled = True
		End Sub

		#End Region ' Enabled

		#Region " LongDescription "

		<LocalizedDescription("LD_MonthOfYear_P_LongDescription"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property LongDescription() As String
			Get
				Return Me._longDescription
			End Get

			Set(ByVal Value As String)
				' The shared String.Equals treats Nothing and String.Empty as different. Assigning
				' Nothing over the default empty string therefore counts as a change, and
				' ShouldSerializeLongDescription then returns True.
				If Not String.Equals(Value, Me._longDescription) Then
					Me._longDescription = Value
					Me.NotifyPropChange(PropertyIds.LongDescription)
				End If
			End Set
		End Property
		Protected Function ShouldSerializeLongDescription() As Boolean

			Return Not String.Equals(Me._longDescription, MonthOfYear.longDescriptionDefault)
		End Function
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetLongDescription()
			Me.LongDescription = MonthOfYear.longDescriptionDefault
		End Sub

		''' <summary>
		''' Custom text wins when it is non-empty. Nothing or empty falls back to the current
		''' culture's full month name.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
		Public ReadOnly Property LongDescriptionResolved() As String
			Get
				If Me._longDescription Is Nothing OrElse Me._longDescription.Length = 0 Then
					Return CultureInfo.CurrentCulture.DateTimeFormat.GetMonthName(Me.MonthOfTheYear)
				Else
					Return Me._longDescription
				End If
			End Get
		End Property

		#End Region ' LongDescription

		#Region " ShortDescription "

		<LocalizedDescription("LD_MonthOfYear_P_ShortDescription"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property ShortDescription() As String
			Get
				Return Me._shortDescription
			End Get

			Set(ByVal Value As String)
				' Same comparison rule as LongDescription: Nothing and String.Empty count as
				' different values.
				If Not String.Equals(Value, Me._shortDescription) Then

					Me._shortDescription = Value

					Me.NotifyPropChange(PropertyIds.ShortDescription)
				End If
			End Set
		End Property

		Protected Function ShouldSerializeShortDescription() As Boolean
			Return Not String.Equals(Me._shortDescription, MonthOfYear.shortDescriptionDefault)
		End Function
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetShortDescription()
			Me.ShortDescription = MonthOfYear.shortDescriptionDefault
		End Sub

		''' <summary>
		''' Custom text wins when it is non-empty. Nothing or empty falls back to the current
		''' culture's abbreviated month name.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
		Public ReadOnly Property ShortDescriptionResolved() As String
			Get
				If _shortDescription Is Nothing OrElse _shortDescription.Length = 0 Then
					Return CultureInfo.CurrentCulture.DateTimeFormat.GetAbbreviatedMonthName(Me.MonthOfTheYear)
				Else
					Return _shortDescription
				End If
			End Get
		End Property

		#End Region ' ShortDescription

		#Region " MonthOfTheYear "
		''' <summary>
		''' Read-only. MonthsOfYearCollection.GetSubObjectPosition uses it as the item's slot.
		''' </summary>
		<LocalizedDescription("LD_MonthOfYear_P_MonthOfTheYear"), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property MonthOfTheYear() As YearMonthEnum
			Get
				Return Me._monthOfYear
			End Get
		End Property

		#End Region ' MonthOfTheYear

		Public Overrides Function ToString() As String
			' Uses the resolved description, so a month with no custom text shows the culture's
			' month name.
			Return String.Format("MonthOfYear [{0}] - {1}", CInt(Me.MonthOfTheYear).ToString.PadLeft(2), Me.LongDescriptionResolved)
		End Function

		''' <summary>
		''' Both defaults are empty strings, and the Resolved properties treat empty as "use the
		''' culture name".
		''' </summary>
		Private Shared longDescriptionDefault As String = String.Empty
		Private Shared shortDescriptionDefault As String = String.Empty


		Private owningCalendarInfo As UltraCalendarInfo = Nothing
		Private _monthOfYear As YearMonthEnum = YearMonthEnum.January
		Private _enabled As Boolean = True
		Private _longDescription As String = MonthOfYear.longDescriptionDefault
		Private _shortDescription As String = MonthOfYear.shortDescriptionDefault


		''' <summary>
		''' Emits a New(YearMonthEnum) call for designer code, the same way MonthLookTypeConverter
		''' does.
		''' </summary>
		Public NotInheritable Class MonthOfYearTypeConverter
			Inherits ExpandableObjectConverter
			Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
				If destinationType Is GetType(InstanceDescriptor) Then
					Return True
				End If

				Return MyBase.CanConvertTo(context, destinationType)
			End Function

			Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As [Object], ByVal destinationType As Type) As [Object]
				If destinationType Is Nothing Then
					Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_28"))
				End If

				' Only the month goes into the constructor arguments; False leaves Enabled and the
				' descriptions to be written as separate property assignments.
				If destinationType Is GetType(InstanceDescriptor) AndAlso TypeOf value Is MonthOfYear Then
					Dim monthOfYr As MonthOfYear = CType(value, MonthOfYear)
					Dim constructor As ConstructorInfo = GetType(MonthOfYear).GetConstructor(New Type() {GetType(YearMonthEnum)})

					If (Not constructor Is Nothing) Then
						Return New InstanceDescriptor(constructor, New Object() {monthOfYr._monthOfYear}, False)
					End If
				End If

				Return MyBase.ConvertTo(context, culture, value, destinationType)
			End Function
		End Class

	End Class

#End Region ' MonthOfYear Class

	#Region " MonthsOfYearCollection Class "

	''' <summary>
	''' A fixed array of twelve MonthOfYear items that raises change notifications on behalf of its
	''' owner.
	''' </summary>
	<Serializable()> _
	Public Class MonthsOfYearCollection
		Inherits UltraScheduleInfoArray
		Implements ISerializable

		#Region " Constructors "

		Friend Sub New(ByVal owningCalendarInfo As UltraCalendarInfo)
			MyBase.New(owningCalendarInfo, MonthsOfYearCollection.NumberOfMonths)
			' With base 1, the Item overloads pass the month's integer value straight through as
			' the slot index.
			Me.ArrayBase = 1
		End Sub

		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
		End Sub

		#End Region ' Constructors

		#Region " Indexed Properties "

		''' <summary>
		''' Casts the enum to its integer and uses it as the index. GetItem is called with True in
		''' both overloads.
		''' </summary>
		Default Public Overloads ReadOnly Property Item(ByVal index As YearMonthEnum) As MonthOfYear
			Get
				Return CType(Me.GetItem(CType(index, Integer), True), MonthOfYear)
			End Get
		End Property

		Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As MonthOfYear
			Get
				Return CType(Me.GetItem(index, True), MonthOfYear)
			End Get
		End Property
		#End Region ' Indexed Properties

		''' <summary>
		''' Turns the slot index back into a month, so each item's MonthOfTheYear matches its
		''' position.
		''' </summary>
		Protected Overrides Function CreateSubObject(ByVal index As Integer) As SubObjectBase
			Return New MonthOfYear(Me.CalendarInfo, CType(index, YearMonthEnum))
		End Function

		''' <summary>
		''' Called with the owning calendar info; it rebinds the item's owner.
		''' </summary>
		Protected Overrides Sub InitializeSubObject(ByVal subObject As SubObjectBase, ByVal owningCalendarInfo As UltraCalendarInfo)
			Dim monthOfYr As MonthOfYear = TryCast(subObject, MonthOfYear)

			If Not monthOfYr Is Nothing Then
				monthOfYr.InitCalendarInfo(owningCalendarInfo)
			End If
		End Sub

		''' <summary>
		''' Every item change is re-raised under the single MonthOfYear id, with the item's own
		''' propChange attached.
		''' </summary>
		Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
			Me.NotifyPropChange(PropertyIds.MonthOfYear, propChange)
		End Sub
		''' <summary>
		''' A change to the array itself raises the same id without inner change details.
		''' </summary>
		Protected Overrides Sub ArrayChanged()
			Me.NotifyPropChange(PropertyIds.MonthOfYear)
		End Sub

		''' <summary>
		''' The inverse of CreateSubObject: an item's position is the integer value of its month.
		''' </summary>
		Protected Overrides Function GetSubObjectPosition(ByVal subObject As SubObjectBase) As Integer
			Dim monthOfYr As MonthOfYear = TryCast(subObject, MonthOfYear)

			Return CType(monthOfYr.MonthOfTheYear, Integer)
		End Function

		''' <summary>
		''' Shadows the base method, so For Each yields MonthOfYear items without a cast.
		''' </summary>
		Public Shadows Function GetEnumerator() As MonthOfYearEnumerator
			Return New MonthOfYearEnumerator(Me)
		End Function

		Protected Overrides Function ShouldSerializeSubObject(ByVal subObject As SubObjectBase) As Boolean
			' Items that are Nothing or left at their defaults are left out of serialized data.
			Return Not subObject Is Nothing AndAlso DirectCast(subObject, MonthOfYear).ShouldSerialize()
		End Function

		Protected Overrides Sub ResetSubItem(ByVal subObject As SubObjectBase)
			Dim monthOfYr As MonthOfYear = TryCast(subObject, MonthOfYear)

			If Not monthOfYr Is Nothing Then
				monthOfYr.Reset()
			End If
		End Sub

		''' <summary>
		''' A typed overload that delegates to the base copy.
		''' </summary>
		Public Shadows Sub CopyTo(ByVal array() As MonthOfYear, ByVal index As Integer)
			MyBase.CopyTo(array, index)
		End Sub

		''' <summary>
		''' The slot count passed to the base constructor.
		''' </summary>
		Private Const NumberOfMonths As Integer = 12
	End Class

	''' <summary>
	''' Typed enumerator over MonthsOfYearCollection. Current casts the base enumerator's current
	''' item.
	''' </summary>
	Public Class MonthOfYearEnumerator
		Inherits DisposableObjectEnumeratorBase

		Friend Sub New(ByVal months As MonthsOfYearCollection)
			MyBase.New(months)
		End Sub

		Public Shadows ReadOnly Property Current() As MonthOfYear
			Get
				Return CType(CType(Me, IEnumerator).Current, MonthOfYear)
			End Get
		End Property
	End Class

	#End Region ' MonthsOfYearCollection Class

	#Region " MonthsOfYearLookCollection Class "

	''' <summary>
	''' A fixed array of twelve MonthLook items. It follows the same pattern as
	''' MonthsOfYearCollection, but is owned by a calendar look.
	''' </summary>
	<Serializable()> _
	Public Class MonthsOfYearLookCollection
		Inherits UltraScheduleLookArray
		Implements ISerializable

		#Region " Constructors "

		Friend Sub New(ByVal owningCalendarLook As UltraCalendarLook)
			MyBase.New(owningCalendarLook, MonthsOfYearLookCollection.numberOfMonths)
			' Base 1, so the Item overloads use the month's integer value directly as the slot
			' index.
			Me.ArrayBase = 1
		End Sub

		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
		End Sub

		#End Region ' Constructors

		#Region " Indexed Properties "

		Default Public Overloads ReadOnly Property Item(ByVal month As YearMonthEnum) As MonthLook
			Get
				Return CType(Me.GetItem(CType(month, Integer), True), MonthLook)
			End Get
		End Property

		Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As MonthLook
			Get
				Return CType(Me.GetItem(index, True), MonthLook)
			End Get
		End Property
		#End Region ' Indexed Properties

		''' <summary>
		''' Builds a MonthLook bound to the current owner for the month matching the slot.
		''' </summary>
		Protected Overrides Function CreateSubObject(ByVal index As Integer) As SubObjectBase
			Return New MonthLook(Me.CalendarLook, CType(index, YearMonthEnum))
		End Function


		''' <summary>
		''' Through MonthLook.InitCalendarLook, this also re-points the item's appearance holders
		''' and days collection at the new owner.
		''' </summary>
		Protected Overrides Sub InitializeSubObject(ByVal subObject As SubObjectBase, ByVal owningCalendarLook As UltraCalendarLook)
			Dim month As MonthLook = TryCast(subObject, MonthLook)

			If Not month Is Nothing Then
				month.InitCalendarLook(owningCalendarLook)
			End If
		End Sub

		''' <summary>
		''' All item changes bubble up under the single MonthLook id, with the original change
		''' attached.
		''' </summary>
		Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
			Me.NotifyPropChange(PropertyIds.MonthLook, propChange)
		End Sub

		Protected Overrides Sub ArrayChanged()
			Me.NotifyPropChange(PropertyIds.MonthLook)
		End Sub
		''' <summary>
		''' An item's position is the integer value of its Month, which mirrors CreateSubObject.
		''' </summary>
		Protected Overrides Function GetSubObjectPosition(ByVal subObject As SubObjectBase) As Integer
			Dim look As MonthLook = TryCast(subObject, MonthLook)

			Return CInt(look.Month)
		End Function


		Public Shadows Function GetEnumerator() As MonthLookEnumerator
			Return New MonthLookEnumerator(Me)
		End Function


		Protected Overrides Function ShouldSerializeSubObject(ByVal subObject As SubObjectBase) As Boolean
			' Only months that have a set appearance, tag or days data are serialized.
			Return Not subObject Is Nothing AndAlso DirectCast(subObject, MonthLook).ShouldSerialize()
		End Function

		''' <summary>
		''' Resets each MonthLook through MonthLook.Reset, which notifies only for parts that were
		''' set.
		''' </summary>
		Protected Overrides Sub ResetSubItem(ByVal subObject As SubObjectBase)
			Dim look As MonthLook = TryCast(subObject, MonthLook)

			If Not look Is Nothing Then
				look.Reset()
			End If
		End Sub

		Public Shadows Sub CopyTo(ByVal array() As MonthLook, ByVal index As Integer)
			MyBase.CopyTo(array, index)
		End Sub

		Private Const numberOfMonths As Integer = 12
	End Class

	''' <summary>
	''' Typed enumerator over MonthsOfYearLookCollection. Current casts the base enumerator's
	''' current item to MonthLook.
	''' </summary>
	Public Class MonthLookEnumerator
		Inherits DisposableObjectEnumeratorBase

		Friend Sub New(ByVal months As MonthsOfYearLookCollection)
			MyBase.New(months)
		End Sub

		Public Shadows ReadOnly Property Current() As MonthLook
			Get
				Return CType(CType(Me, IEnumerator).Current, MonthLook)
			End Get
		End Property
	End Class

	#End Region ' MonthsOfYearLookCollection Class

End Namespace
