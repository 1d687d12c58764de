' Holds the per-weekday settings of a calendar in two serializable classes: DayOfWeek keeps a
' day's descriptions, enabled and visible flags, work-day flag and working hours, and
' DayOfWeekLook keeps the day's general and header appearances. Both follow one pattern: each
' property has a default, a ShouldSerialize check and a Reset, GetObjectData writes only
' non-default values, and the deserialization constructor resets everything before applying the
' entries present. Setters raise NotifyPropChange only when a value actually changes. An owner
' (UltraCalendarInfo or UltraCalendarLook) is attached by a Friend constructor or an Init method;
' the work-hour setters consult it for logical-day ranges, and appearances are bound to its
' Appearances collection. Nested type converters let a designer recreate each object through its
' public System.DayOfWeek constructor.
#Region "Imports"

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.Drawing.Design
Imports System.Runtime.Serialization
Imports System.Reflection
Imports System.Globalization
Imports System.Text
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports Infragistics.Win

#End Region ' Imports

Namespace Infragistics.Win.UltraWinSchedule

#Region "DayOfWeek Class"

    ''' <summary>
    ''' Settings for one weekday; the day itself is fixed at construction, and all other properties
    ''' can be changed and are persisted only when they differ from their defaults.
    ''' </summary>
    <Serializable(), TypeConverter(GetType(DayOfWeek.DayOfWeekTypeConverter))> _
    Public Class DayOfWeek
        Inherits SubObjectBase
        Implements ISerializable

        ''' <summary>
        ''' Deserialization constructor: defaults are restored first, so any value missing from the
        ''' stream keeps its default, and then each stored entry overwrites its field directly
        ''' without raising change notifications.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

            ' Records whether the stream carried IsWorkDay, because that default depends on the
            ' day, which may be read later in the loop.
            Dim gotIsWorkDay As Boolean = False

            ' Reset runs while _dayOfWeek still holds its field default of Sunday and no owner is
            ' attached, so ResetIsWorkDay sets False here and the work-time setters take the
            ' branch that ignores logical days.
            Me.Reset()

            Dim entry As SerializationEntry

            For Each entry In info
                Select Case entry.Name
                    Case DayOfWeek._serializeTag ' Tag
                        ' The tag is handled by the base class helper, matching SerializeTag in
                        ' GetObjectData.
                        DeserializeTag(entry)
                        Exit Select
                    Case DayOfWeek.serializeLongDesc ' LongDescription
                        Me._longDescription = DirectCast(Utils.DeserializeProperty(entry, GetType(String), Me._longDescription), String)
                        Exit Select
                    Case DayOfWeek.serializeShortDesc ' ShortDescription
                        Me._shortDescription = DirectCast(Utils.DeserializeProperty(entry, GetType(String), Me._shortDescription), String)
                        Exit Select
                    Case DayOfWeek.serializeDayOfWeek ' DayOfWeek
                        ' The stored day is validated before use; a number outside DayOfWeekEnum
                        ' leaves the day at Sunday rather than storing an undefined value.
                        Dim value As Integer = DirectCast(Utils.DeserializeProperty(entry, GetType(DayOfWeekEnum), Me._dayOfWeek), Integer)
                        If System.Enum.IsDefined(GetType(DayOfWeekEnum), value) Then
                            Me._dayOfWeek = CType(value, DayOfWeekEnum)
                        End If
                        Exit Select
                    Case DayOfWeek.serializeEnabled ' Enabled
                        Me._enabled = DirectCast(Utils.DeserializeProperty(entry, GetType(Boolean), Me._enabled), Boolean)
                        Exit Select
                    Case DayOfWeek.serializeVisible ' Visible
                        Me._visible = DirectCast(Utils.DeserializeProperty(entry, GetType(Boolean), Me._visible), Boolean)
                        Exit Select
                    Case DayOfWeek.serializeIsWorkDay ' IsWorkDay
                        gotIsWorkDay = True
                        Me._isWorkDay = DirectCast(Utils.DeserializeProperty(entry, GetType(Boolean), Me._isWorkDay), Boolean)
                        Exit Select

                    Case DayOfWeek.serializeWorkStartTime 'WorkStartTime
                        Me._workDayStartTime = DirectCast(Utils.DeserializeProperty(entry, GetType(DateTime), Me._workDayStartTime), DateTime)
                        Exit Select
                    Case DayOfWeek.serializeWorkEndTime ' WorkEndTime
                        Me._workDayEndTime = DirectCast(Utils.DeserializeProperty(entry, GetType(DateTime), Me._workDayEndTime), DateTime)
                        Exit Select

                    Case Else
                        ' Unknown entry names stop in debug builds and are otherwise ignored, so
                        ' the remaining entries are still read.
                        Debug.Assert(False, "Invalid entry in DayOfWeek de-serializtion constructor")
                        Exit Select
                End Select

            Next entry

            ' Only need to re-calculate this if we didn't get the 'IsWorkDay' value
            '
            If Not gotIsWorkDay Then
                ' Since GetObjectData writes IsWorkDay only when it differs from the day's
                ' default, a missing entry means the default for the deserialized day, e.g. a
                ' Tuesday stream without IsWorkDay ends with True even though Reset set False for
                ' Sunday.
                Me._isWorkDay = IsWorkDayDefault(Me._dayOfWeek)
            End If
        End Sub

#Region "Constructors"
        ''' <summary>
        ''' Public constructor that the nested type converter locates by its single System.DayOfWeek
        ''' parameter; the day is converted by numeric cast, and no owner is attached until
        ''' InitCalendarInfo is called.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub New(ByVal dayOfWeek As System.DayOfWeek)
            Me._dayOfWeek = CType(dayOfWeek, DayOfWeekEnum)
            Me._isWorkDay = IsWorkDayDefault(Me._dayOfWeek)
        End Sub

        ''' <summary>
        ''' Constructor used when an owning UltraCalendarInfo creates its days; the work-day flag
        ''' starts at the day's default, e.g. Saturday gives False and Monday gives True.
        ''' </summary>
        Friend Sub New(ByVal owningCalendarInfo As UltraCalendarInfo, ByVal dayOfWeek As DayOfWeekEnum)
            Me.owningCalendarInfo = owningCalendarInfo
            Me._dayOfWeek = dayOfWeek
            Me._isWorkDay = IsWorkDayDefault(dayOfWeek)
        End Sub

#End Region

#Region "Methods"
#Region "Reset"
        ''' <summary>
        ''' Returns every settable property to its default through the public Reset methods, so each
        ''' property that actually changes raises its own notification. Start time is reset before
        ''' end time, and each work-time setter may adjust the other bound.
        ''' </summary>
        Public Sub Reset()
            Me.ResetLongDescription()
            Me.ResetShortDescription()
            Me.ResetTag()
            Me.ResetEnabled()
            Me.ResetVisible()
            Me.ResetIsWorkDay()
            Me.ResetWorkDayStartTime()
            Me.ResetWorkDayEndTime()
        End Sub

#End Region ' Reset

#Region "ShouldSerialize"
        ''' <summary>
        ''' True when any persisted property differs from its default; the day itself is not
        ''' considered because it is always written and cannot change after construction.
        ''' </summary>
        Public Function ShouldSerialize() As Boolean
            Return Me.ShouldSerializeTag OrElse _
                    Me.ShouldSerializeLongDescription OrElse _
                    Me.ShouldSerializeShortDescription OrElse _
                    Me.ShouldSerializeEnabled OrElse _
                    Me.ShouldSerializeVisible OrElse _
                    Me.ShouldSerializeIsWorkDay OrElse _
                    Me.ShouldSerializeWorkDayStartTime OrElse _
                    Me.ShouldSerializeWorkDayEndTime

        End Function

#End Region ' ShouldSerialize

#End Region ' Methods

#Region "ISerializable Implementation"
        ''' <summary>
        ''' Stream keys; existing serialized data is read by these exact names, so renaming one
        ''' makes older streams hit the Case Else branch.
        ''' </summary>
        Private Const _serializeTag As String = "Tag"
        Private Const serializeLongDesc As String = "LongDescription"
        Private Const serializeShortDesc As String = "ShortDescription"
        ''' <summary>
        ''' This class stores the day under "DayOfTheWeek", while DayOfWeekLook uses "DayOfWeek" for
        ''' the same role.
        ''' </summary>
        Private Const serializeDayOfWeek As String = "DayOfTheWeek"
        Private Const serializeEnabled As String = "Enabled"
        Private Const serializeVisible As String = "Visible"
        Private Const serializeIsWorkDay As String = "IsWorkDay"
        Private Const serializeWorkStartTime As String = "WorkStartTime"
        Private Const serializeWorkEndTime As String = "WorkEndTime"

        ''' <summary>
        ''' Writes the day unconditionally and every other property only when its ShouldSerialize
        ''' check says it differs from its default, which is what lets the deserialization
        ''' constructor rely on Reset for missing values.
        ''' </summary>
        Private Sub System_Runtime_Serialization_ISerializable_GetObjectData(ByVal info As SerializationInfo, _
                                                                        ByVal context As StreamingContext) _
                                                                        Implements ISerializable.GetObjectData

            Utils.SerializeProperty(info, DayOfWeek.serializeDayOfWeek, Me._dayOfWeek)
            Me.SerializeTag(info)
            If Me.ShouldSerializeLongDescription Then
                Utils.SerializeProperty(info, DayOfWeek.serializeLongDesc, Me._longDescription)
            End If
            If Me.ShouldSerializeShortDescription Then
                Utils.SerializeProperty(info, DayOfWeek.serializeShortDesc, Me._shortDescription)
            End If
            If Me.ShouldSerializeEnabled Then
                Utils.SerializeProperty(info, DayOfWeek.serializeEnabled, Me._enabled)
            End If
            If Me.ShouldSerializeVisible Then
                Utils.SerializeProperty(info, DayOfWeek.serializeVisible, Me._visible)
            End If
            If Me.ShouldSerializeIsWorkDay Then
                Utils.SerializeProperty(info, DayOfWeek.serializeIsWorkDay, Me._isWorkDay)
            End If
            If Me.ShouldSerializeWorkDayStartTime Then
                Utils.SerializeProperty(info, DayOfWeek.serializeWorkStartTime, Me._workDayStartTime)
            End If
            If Me.ShouldSerializeWorkDayEndTime Then
                Utils.SerializeProperty(info, DayOfWeek.serializeWorkEndTime, Me._workDayEndTime)
            End If
        End Sub

#End Region ' ISerializable Implementation

#Region "Properties"
#Region "Private Vars"

        ''' <summary>
        ''' Owning calendar info; Nothing for instances built by the public constructor until
        ''' InitCalendarInfo runs, and the work-time setters check for that before using it.
        ''' </summary>
        Private owningCalendarInfo As UltraCalendarInfo = Nothing

        Private _dayOfWeek As DayOfWeekEnum = DayOfWeekEnum.Sunday

        Private _longDescription As String = DayOfWeek.longDescriptionDefault
        Private _shortDescription As String = DayOfWeek.shortDescriptionDefault
        Private _enabled As Boolean = DayOfWeek.enabledDefault
        Private _visible As Boolean = DayOfWeek.visibleDefault
        ''' <summary>
        ''' Placeholder only; every constructor overwrites it with the day's default.
        ''' </summary>
        Private _isWorkDay As Boolean = False
        ''' <summary>
        ''' Work-time defaults are shared with UltraCalendarInfo, and ShouldSerialize and Reset
        ''' compare against the same values.
        ''' </summary>
        Private _workDayStartTime As DateTime = UltraCalendarInfo.workDayStartTimeDefault
        Private _workDayEndTime As DateTime = UltraCalendarInfo.workDayEndTimeDefault

#End Region ' Private Vars

#Region "Default Vals"
        ''' <summary>
        ''' Shared defaults used by the field initializers, the ShouldSerialize checks and the Reset
        ''' methods.
        ''' </summary>
        Private Shared longDescriptionDefault As String = String.Empty
        Private Shared shortDescriptionDefault As String = String.Empty
        Private Shared enabledDefault As Boolean = True
        Private Shared visibleDefault As Boolean = True

#End Region 'Default Vals

#Region "Friend"
        ''' <summary>
        ''' Attaches the owner after construction, e.g. for instances created through the public or
        ''' deserialization constructor; after this the work-time setters can take the logical-day
        ''' branch.
        ''' </summary>
        Friend Sub InitCalendarInfo(ByVal calendarInfo As UltraCalendarInfo)
            Me.owningCalendarInfo = calendarInfo
        End Sub

#End Region 'Friend

#Region "CalendarInfo"
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), EditorBrowsable(EditorBrowsableState.Advanced), Browsable(False)> _
        Public ReadOnly Property CalendarInfo() As UltraCalendarInfo
            Get
                Return owningCalendarInfo
            End Get
        End Property

#End Region 'CalendarInfo

#Region "LongDescription"
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), LocalizedDescription("LD_DayOfWeek_P_LongDescription")> _
        Public Property LongDescription() As String
            Get
                Return _longDescription
            End Get
            Set(ByVal value As String)
                ' String.Equals treats Nothing and an empty string as different, so assigning
                ' Nothing counts as a change and makes ShouldSerializeLongDescription return True,
                ' while LongDescriptionResolved treats both alike.
                If Not String.Equals(value, _longDescription) Then
                    _longDescription = value
                    NotifyPropChange(PropertyIds.LongDescription)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeLongDescription() As Boolean
            Return Not String.Equals(Me._longDescription, DayOfWeek.longDescriptionDefault)
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetLongDescription()
            Me.LongDescription = DayOfWeek.longDescriptionDefault
        End Sub
#End Region ' LongDescription

#Region "LongDescriptionResolved"
        ''' <summary>
        ''' Display text for the day: the stored long description, or when that is Nothing or empty,
        ''' the current culture's full day name, e.g. Monday under an English culture gives
        ''' "Monday".
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property LongDescriptionResolved() As String
            Get
                ' The enum is cast numerically to System.DayOfWeek so the culture lookup can be
                ' used.
                If Me._longDescription Is Nothing OrElse Me._longDescription.Length = 0 Then
                    ' Resolve as CurrentCulture
                    '
                    Return CultureInfo.CurrentCulture.DateTimeFormat.GetDayName(CType(Me._dayOfWeek, System.DayOfWeek))

                End If

                Return Me._longDescription
            End Get
        End Property

#End Region ' LongDescriptionResolved

#Region "ShortDescription"
        ''' <summary>
        ''' Same pattern as LongDescription: notification only on a real change, and Nothing is
        ''' distinct from the empty default.
        ''' </summary>
        <LocalizedDescription("LD_DayOfWeek_P_ShortDescription"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property ShortDescription() As String
            Get
                Return Me._shortDescription
            End Get
            Set(ByVal value As String)
                If Not String.Equals(value, Me._shortDescription) Then
                    Me._shortDescription = value
                    NotifyPropChange(PropertyIds.ShortDescription)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeShortDescription() As Boolean
            Return Not String.Equals(Me._shortDescription, DayOfWeek.shortDescriptionDefault)
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetShortDescription()
            Me.ShortDescription = DayOfWeek.shortDescriptionDefault
        End Sub
#End Region ' ShortDescription

#Region "ShortDescriptionResolved"
        ''' <summary>
        ''' Like LongDescriptionResolved but falls back to the culture's abbreviated name, e.g.
        ''' "Mon" under an English culture.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property ShortDescriptionResolved() As String
            Get
                If Me._shortDescription Is Nothing OrElse Me._shortDescription.Length = 0 Then
                    ' Resolve as CurrentCulture
                    '
                    Return CultureInfo.CurrentCulture.DateTimeFormat.GetAbbreviatedDayName(CType(Me._dayOfWeek, System.DayOfWeek))

                End If

                Return Me._shortDescription
            End Get
        End Property

#End Region ' ShortDescriptionResolved

#Region "DayOfTheWeek"
        ''' <summary>
        ''' Read-only: only the constructors and deserialization set the day.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), LocalizedDescription("LD_DayOfWeek_P_DayOfTheWeek")> _
        Public ReadOnly Property DayOfTheWeek() As DayOfWeekEnum
            Get
                Return Me._dayOfWeek
            End Get
        End Property

#End Region ' DayOfTheWeek

#Region "Enabled"
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), LocalizedDescription("LD_DayOfWeek_P_Enabled")> _
        Public Property Enabled() As Boolean
            Get
                Return Me._enabled
            End Get
            Set(ByVal value As Boolean)
                ' Notification is raised only when the value actually flips.
                If Me._enabled <> value Then
                    Me._enabled = value
                    Me.NotifyPropChange(PropertyIds.Enabled)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeEnabled() As Boolean
            Return Me._enabled <> DayOfWeek.enabledDefault
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetEnabled()
            Me.Enabled = DayOfWeek.enabledDefault
        End Sub

#End Region ' Enabled

#Region "Visible"
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), LocalizedDescription("LD_DayOfWeek_P_Visible")> _
        Public Property Visible() As Boolean
            Get
                Return Me._visible
            End Get
            Set(ByVal value As Boolean)
                If Me._visible <> value Then
                    Me._visible = value
                    Me.NotifyPropChange(PropertyIds.Visible)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeVisible() As Boolean
            Return Me._visible <> DayOfWeek.visibleDefault
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetVisible()
            Me.Visible = DayOfWeek.visibleDefault
        End Sub


#End Region ' Visible

#Region "IsWorkDay"
        ''' <summary>
        ''' The default is per day (False for Saturday and Sunday, True otherwise), so a Saturday
        ''' set to True is persisted while a Monday set to True is not.
        ''' </summary>
        <LocalizedDescription("LD_DayOfWeek_P_IsWorkDay")> _
        Public Property IsWorkDay() As Boolean
            Get
                Return Me._isWorkDay
            End Get
            Set(ByVal value As Boolean)
                If Me._isWorkDay <> value Then
                    Me._isWorkDay = value
                    Me.NotifyPropChange(PropertyIds.IsWorkDay)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Compares against the default for this instance's day rather than a fixed constant.
        ''' </summary>
        Protected Function ShouldSerializeIsWorkDay() As Boolean
            Return Me._isWorkDay <> DayOfWeek.IsWorkDayDefault(Me._dayOfWeek)
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetIsWorkDay()
            Me.IsWorkDay = DayOfWeek.IsWorkDayDefault(Me._dayOfWeek)
        End Sub

#End Region ' IsWorkDay

#End Region ' Properties

#Region "ToString"
        ''' <summary>
        ''' Formats the day number with at least one digit and the resolved long description, e.g. a
        ''' day with value 3 and LongDescription "Midweek" gives "DayOfWeek [3] - Midweek".
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format("DayOfWeek [{0}] - {1}", CInt(Me.DayOfTheWeek).ToString("d1"), Me.LongDescriptionResolved)
        End Function
#End Region ' ToString

#Region "Private Sub IsWorkDayDefault"
        ''' <summary>
        ''' Default work-day rule: Saturday and Sunday are not work days and every other value is.
        ''' </summary>
        Private Shared Function IsWorkDayDefault(ByVal dayOfWeek As DayOfWeekEnum) As Boolean
            Select Case dayOfWeek
                Case DayOfWeekEnum.Sunday, DayOfWeekEnum.Saturday
                    Return False
                Case Else
                    Return True
            End Select
        End Function
#End Region ' Private Sub IsWorkDayDefault

#Region "WorkDay Start & End Time"


#Region "WorkDayStartTime"
        <TypeConverter(GetType(TimeTypeConverter)), _
            EditorAttribute(GetType(TimeUIEditorDropdown), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property WorkDayStartTime() As DateTime
            Get
                Return Me._workDayStartTime
            End Get
            Set(ByVal value As DateTime)
                ' The value is normalized by RemoveDate before comparison and storage, so values
                ' that normalize to the stored start time cause no change or notification.
                Dim d As DateTime = UltraCalendarInfo.RemoveDate(value)

                If d <> Me._workDayStartTime Then
                    Dim owningCalendarInfo As UltraCalendarInfo = Me.CalendarInfo
                    ' The logical-day rules apply only when an owner is attached and reports
                    ' IsLogicalDayDifferent; otherwise the plain ordering rule below is used.
                    Dim differentLogicalDay As Boolean = (Not owningCalendarInfo Is Nothing AndAlso owningCalendarInfo.IsLogicalDayDifferent)
                    If differentLogicalDay Then

                        ' Change the time ranges relative to the today. If today is within the logical day range, get the 
                        ' start and end of the logical day that today falls in. Otherwise, get the first logical day range.

                        ' If the start time falls outside of the logical day range, then we will set it to the logical day 
                        ' start time.

                        Dim today As DateTime = DateTime.Today

                        ' Starts at today and is passed to GetLogicalDayExtent with
                        ' endOfLogicalDay; its value after that call supplies the fallback start
                        ' time.
                        Dim startOfLogicalDay As DateTime = today
                        Dim endOfLogicalDay As DateTime = Nothing

                        owningCalendarInfo.GetLogicalDayExtent(today, startOfLogicalDay, endOfLogicalDay)
                        ' A start time that falls in no logical day is replaced by the start of
                        ' the logical day found for today; in this branch the end time is left
                        ' unchanged.
                        If Not owningCalendarInfo.DoesDateIntersectWithAnyLogicalDay(d) Then
                            d = UltraCalendarInfo.RemoveDate(startOfLogicalDay)
                        End If
                    Else
                        ' Set the WorkDayEndTime to the start time if this will make the new range is invalid.
                        If d > Me._workDayEndTime Then
                            ' Keeps start no later than end when no logical-day rules apply, e.g.
                            ' end 17:00 and a new start of 18:00 leave both at 18:00. The end is
                            ' changed through its field, so only the start-time change is
                            ' announced.
                            Me._workDayEndTime = d
                        End If

                    End If

                    Me._workDayStartTime = d
                    ' notify of prop change
                    Me.NotifyPropChange(PropertyIds.WorkDayStartTime)
                End If
            End Set
        End Property

        Public Function ShouldSerializeWorkDayStartTime() As Boolean
            Return Me._workDayStartTime <> UltraCalendarInfo.workDayStartTimeDefault
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetWorkDayStartTime()
            ' Goes through the setter, so resetting the start may also raise the end time or, with
            ' logical days active, replace the value.
            Me.WorkDayStartTime = UltraCalendarInfo.workDayStartTimeDefault
        End Sub

#End Region ' WorkDayStartTime

#Region "WorkDayEndTime"
        <EditorAttribute(GetType(TimeUIEditorDropdown), GetType(System.Drawing.Design.UITypeEditor)), _
            TypeConverter(GetType(TimeTypeConverter))> _
        Public Property WorkDayEndTime() As DateTime
            Get
                Return Me._workDayEndTime
            End Get
            Set(ByVal value As DateTime)
                ' remove the date from the value
                Dim d As DateTime = UltraCalendarInfo.RemoveDate(value)

                ' Comparison uses the normalized value, so no notification is raised when the end
                ' time does not change.
                If d <> Me._workDayEndTime Then
                    Dim owningCalendarInfo As UltraCalendarInfo = Me.CalendarInfo
                    Dim differentLogicalDay As Boolean = (Not owningCalendarInfo Is Nothing AndAlso owningCalendarInfo.IsLogicalDayDifferent)
                    If differentLogicalDay Then

                        ' Change the time ranges relative to the today. If today is within the logical day range, get the 
                        ' start and end of the logical day that today falls in. Otherwise, get the first logical day range.

                        ' If the end time falls outside of the logical day range, then we will set it to the logical day 
                        ' end time.
                        Dim today As DateTime = DateTime.Today

                        ' Starts at today and is passed to GetLogicalDayExtent with
                        ' startOfLogicalDay; its value after that call supplies the fallback end
                        ' time.
                        Dim endOfLogicalDay As DateTime = today
                        Dim startOfLogicalDay As DateTime = Nothing

                        owningCalendarInfo.GetLogicalDayExtent(today, startOfLogicalDay, endOfLogicalDay)
                        ' An end time that falls in no logical day is replaced by the end of the
                        ' logical day found for today; the start time is left unchanged in this
                        ' branch.
                        If Not owningCalendarInfo.DoesDateIntersectWithAnyLogicalDay(d) Then
                            d = UltraCalendarInfo.RemoveDate(endOfLogicalDay)
                        End If
                    Else
                        ' Set the WorkDayStartTime to the end time if this will make the new range is invalid.
                        If d < Me._workDayStartTime Then
                            ' Mirror of the start-time rule, e.g. start 09:00 and a new end of
                            ' 08:00 leave both at 08:00, with only the end-time change announced.
                            Me._workDayStartTime = d
                        End If
                    End If

                    Me._workDayEndTime = d

                    ' notify of prop change
                    Me.NotifyPropChange(PropertyIds.WorkDayEndTime)
                End If
            End Set
        End Property

        Public Function ShouldSerializeWorkDayEndTime() As Boolean
            Return Me._workDayEndTime <> UltraCalendarInfo.workDayEndTimeDefault
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetWorkDayEndTime()
            ' Routed through the setter, so the reset may also lower the start time to keep the
            ' range ordered.
            Me.WorkDayEndTime = UltraCalendarInfo.workDayEndTimeDefault
        End Sub

#End Region ' WorkDayEndTime

#End Region ' WorkDay Start & End Time

#Region "DayOfWeekTypeConverter"

        ''' <summary>
        ''' Lets designer code generation recreate a DayOfWeek by calling its public
        ''' System.DayOfWeek constructor; all other conversions are left to
        ''' ExpandableObjectConverter.
        ''' </summary>
        Public NotInheritable Class DayOfWeekTypeConverter
            Inherits ExpandableObjectConverter

#Region "CanConvertTo"

            ''' <summary>
            ''' Advertises InstanceDescriptor support so designers ask this converter for
            ''' construction code.
            ''' </summary>
            Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean
                If destinationType Is GetType(InstanceDescriptor) Then
                    Return True
                End If
                Return MyBase.CanConvertTo(context, destinationType)

            End Function

#End Region ' Canconvertto

#Region "ConvertTo"
            Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
                If destinationType Is Nothing Then
                    ' A null destination type is rejected before any conversion is attempted.
                    Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_28"))
                End If

                If destinationType Is GetType(InstanceDescriptor) AndAlso TypeOf value Is DayOfWeek Then
                    Dim myObjectIDic As DayOfWeek = DirectCast(value, DayOfWeek)
                    ' Looks up the public constructor taking only a System.DayOfWeek; if it is not
                    ' found, the base conversion handles the request.
                    Dim ctor As ConstructorInfo = GetType(DayOfWeek).GetConstructor(New Type() {GetType(System.DayOfWeek)})
                    If Not ctor Is Nothing Then
                        ' The descriptor is marked incomplete, so the designer also persists the
                        ' remaining properties separately after the constructor call.
                        Return New InstanceDescriptor(ctor, New Object() {CType(myObjectIDic._dayOfWeek, System.DayOfWeek)}, False)
                    End If
                End If

                Return MyBase.ConvertTo(context, culture, value, destinationType)
            End Function
#End Region ' ConvertTo

        End Class

#End Region ' DayOfWeekTypeConverter

    End Class

#End Region ' DayOfWeek

#Region "DayOfWeekLook Class"

    ''' <summary>
    ''' Appearance settings for one weekday: a general appearance and a header appearance, each kept
    ''' in a lazily created AppearanceHolder bound to the owning look's appearance collection.
    ''' </summary>
    <Serializable(), TypeConverter(GetType(DayOfWeekLook.DayOfWeekLookTypeConverter))> _
    Public Class DayOfWeekLook
        Inherits SubObjectBase
        Implements ISerializable

#Region "Constructors"
        ''' <summary>
        ''' Public constructor used by the nested type converter; no owner is attached until
        ''' InitCalendarLook is called.
        ''' </summary>
        Public Sub New(ByVal dayOfWeek As System.DayOfWeek)
            Me._dayOfWeek = CType(dayOfWeek, DayOfWeekEnum)
        End Sub

        Friend Sub New(ByVal owningCalendarLook As UltraCalendarLook, ByVal dayOfWeek As DayOfWeekEnum)
            Me._dayOfWeek = dayOfWeek
            Me.owningCalendarLook = owningCalendarLook
        End Sub

#End Region ' Constructors

#Region "ISerializable Implementation"

        ''' <summary>
        ''' Deserialization constructor: resets to defaults, then applies each stored entry
        ''' directly; unlike DayOfWeek, the stored day number is not validated here, and unknown
        ''' entries are skipped without stopping.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

            Me.Reset()

            Dim entry As SerializationEntry
            Dim sb As StringBuilder

            For Each entry In info
                Select Case entry.Name
                    Case DayOfWeekLook.serializeDayOfWeek
                        ' VB Select Case branches do not fall through, so these cases need no Exit
                        ' Select.
                        Me._dayOfWeek = DirectCast(Utils.DeserializeProperty(entry, GetType(DayOfWeekEnum), Me._dayOfWeek), DayOfWeekEnum)
                    Case DayOfWeekLook.serializeAppearance
                        Me._appearance = DirectCast(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me._appearance), AppearanceHolder)
                    Case DayOfWeekLook.serializeHeaderAppearance
                        Me._headerAppearance = DirectCast(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me._headerAppearance), AppearanceHolder)
                    Case DayOfWeekLook._serializeTag
                        Me.DeserializeTag(entry)
                    Case Else
                        sb = New StringBuilder()
                        sb.Append("Invalid entry in de-serialization constructor." & vbLf & vbCr)
                        sb.Append("Object being de-serialized:" & Me.GetType().Name & vbLf & vbCr)
                        sb.Append("Invalid Entry:" & entry.ObjectType.Name & vbLf & vbCr)

                        Exit Select
                End Select
            Next entry

        End Sub

        ''' <summary>
        ''' Stream keys that must stay stable for existing data to be read back.
        ''' </summary>
        Private Const _serializeTag As String = "Tag"
        Private Const serializeAppearance As String = "Appearance"
        Private Const serializeHeaderAppearance As String = "HeaderAppearance"
        Private Const serializeDayOfWeek As String = "DayOfWeek"

        Private Sub System_Runtime_Serialization_ISerializable_GetObjectData(ByVal info As SerializationInfo, _
                                                                        ByVal context As StreamingContext) _
                                                                        Implements ISerializable.GetObjectData

            ' The day is written as an Integer and always present; tag and appearances are written
            ' only when set.
            Utils.SerializeProperty(info, DayOfWeekLook.serializeDayOfWeek, CInt(Me._dayOfWeek))
            Me.SerializeTag(info)
            If Me.ShouldSerializeAppearance Then
                Utils.SerializeProperty(info, DayOfWeekLook.serializeAppearance, Me._appearance)
            End If
            If Me.ShouldSerializeHeaderAppearance Then
                Utils.SerializeProperty(info, DayOfWeekLook.serializeHeaderAppearance, Me._headerAppearance)
            End If
        End Sub

#End Region ' ISerializable Implementation

#Region "Private Vars"
        Private owningCalendarLook As UltraCalendarLook = Nothing
        ''' <summary>
        ''' Holders are created on first access to Appearance or HeaderAppearance and remain Nothing
        ''' until then, which HasAppearance and HasHeaderAppearance rely on.
        ''' </summary>
        Private _appearance As AppearanceHolder = Nothing
        Private _headerAppearance As AppearanceHolder = Nothing
        Private _dayOfWeek As DayOfWeekEnum = DayOfWeekEnum.Sunday
#End Region ' Private Vars

#Region "Friend Methods"

#Region "InitCalendarLook"
        ''' <summary>
        ''' Attaches the owning look and rebinds any existing holders to its Appearances collection,
        ''' which matters for holders that were created or deserialized before an owner existed.
        ''' </summary>
        Friend Sub InitCalendarLook(ByVal owningCalendarLook As UltraCalendarLook)
            Me.owningCalendarLook = owningCalendarLook

            If Not Me.owningCalendarLook Is Nothing Then
                If Not Me._appearance Is Nothing Then
                    Me._appearance.Collection = Me.CalendarLook.Appearances
                End If
                If Not Me._headerAppearance Is Nothing Then
                    Me._headerAppearance.Collection = Me.CalendarLook.Appearances
                End If
            End If
        End Sub

#End Region ' InitCalendarLook

#End Region ' Friend Methods

#Region "Properties"

#Region "CalendarLook"
        <EditorBrowsable(EditorBrowsableState.Advanced), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property CalendarLook() As UltraCalendarLook
            Get
                Return Me.owningCalendarLook
            End Get
        End Property
#End Region ' CalendarLook

#Region "Appearance"

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), LocalizedDescription("LD_DayOfWeekLook_P_Appearance")> _
        Public Property Appearance() As AppearanceBase
            Get
                ' Reading the property creates the holder on demand and subscribes the base class
                ' change handler, so later edits to the appearance flow into
                ' OnSubObjectPropChanged.
                If Me._appearance Is Nothing Then
                    Me._appearance = New AppearanceHolder
                    AddHandler Me._appearance.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                ' The collection is reassigned on every access so the holder follows the current
                ' owner.
                If Not Me.CalendarLook Is Nothing Then
                    Me._appearance.Collection = CalendarLook.Appearances
                End If

                Return Me._appearance.Appearance
            End Get
            Set(ByVal Value As AppearanceBase)
                ' Assigning the appearance object already held is a no-op with no notification;
                ' this applies only when the holder already has an appearance.
                If Not Me._appearance Is Nothing AndAlso _
                    Me._appearance.HasAppearance AndAlso _
                    Value Is Me._appearance.Appearance Then
                    ' do nothing, the same appearance object was set
                    Exit Property
                End If

                If Me._appearance Is Nothing Then
                    Me._appearance = New AppearanceHolder
                    AddHandler Me._appearance.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If Not Me.CalendarLook Is Nothing Then
                    Me._appearance.Collection = CalendarLook.Appearances
                End If

                ' The holder takes the new appearance and the property change is announced even
                ' when Value is Nothing.
                Me._appearance.Appearance = Value
                Me.NotifyPropChange(PropertyIds.Appearance)

            End Set
        End Property

        ''' <summary>
        ''' Checks for an appearance without creating the holder, unlike the Appearance getter.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasAppearance() As Boolean
            Get
                Return Not Me._appearance Is Nothing AndAlso Me._appearance.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Persisted only when a holder exists, has an appearance, and the holder reports something
        ''' worth serializing.
        ''' </summary>
        Protected Function ShouldSerializeAppearance() As Boolean
            Return Me.HasAppearance AndAlso Me._appearance.ShouldSerialize
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAppearance()
            ' Reset does nothing and raises no notification when there is no appearance to clear.
            If Me.HasAppearance Then
                Me._appearance.Reset()
                Me.NotifyPropChange(PropertyIds.Appearance)
            End If
        End Sub

#End Region ' Appearance

#Region "HeaderAppearance"

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), LocalizedDescription("LD_DayOfWeekLook_P_HeaderAppearance")> _
        Public Property HeaderAppearance() As AppearanceBase
            Get

                ' Same lazy creation and handler hookup as Appearance, for the header.
                If Me._headerAppearance Is Nothing Then
                    Me._headerAppearance = New AppearanceHolder
                    AddHandler Me._headerAppearance.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If Not Me.CalendarLook Is Nothing Then
                    Me._headerAppearance.Collection = CalendarLook.Appearances
                End If

                Return Me._headerAppearance.Appearance
            End Get
            Set(ByVal Value As AppearanceBase)
                ' Setting the header appearance object already held changes nothing and raises no
                ' notification.
                If Not Me._headerAppearance Is Nothing AndAlso _
                    Me._headerAppearance.HasAppearance AndAlso _
                    Value Is Me._headerAppearance.Appearance Then
                    ' Value is the same object, don't do anything
                    Exit Property
                End If

                If Me._headerAppearance Is Nothing Then
                    Me._headerAppearance = New AppearanceHolder
                    AddHandler Me._headerAppearance.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If Not Me.CalendarLook Is Nothing Then
                    Me._headerAppearance.Collection = CalendarLook.Appearances
                End If

                ' The holder is first bound to the owner's collection, when there is one, so the
                ' assigned appearance resolves against it.
                Me._headerAppearance.Appearance = Value
                Me.NotifyPropChange(PropertyIds.HeaderAppearance)
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property HasHeaderAppearance() As Boolean
            Get
                ' Does not allocate the holder, so it is safe to call from serialization checks.
                Return Not Me._headerAppearance Is Nothing AndAlso Me._headerAppearance.HasAppearance
            End Get
        End Property

        Protected Function ShouldSerializeHeaderAppearance() As Boolean
            Return Me.HasHeaderAppearance AndAlso Me._headerAppearance.ShouldSerialize
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetHeaderAppearance()
            ' Only an existing header appearance is reset and announced.
            If Me.HasHeaderAppearance Then
                Me._headerAppearance.Reset()
                Me.NotifyPropChange(PropertyIds.HeaderAppearance)
            End If
        End Sub

#End Region ' HeaderAppearance

#Region "DayOfWeek"
        <LocalizedDescription("LD_DayOfWeekLook_P_DayOfWeek"), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property DayOfWeek() As DayOfWeekEnum
            Get
                Return Me._dayOfWeek
            End Get
        End Property
#End Region ' DayOfWeek

#End Region ' Properties

#Region "Methods"

#Region "Reset"
        ''' <summary>
        ''' Clears tag and both appearances; the day itself is kept.
        ''' </summary>
        Public Sub Reset()
            Me.ResetTag()
            Me.ResetAppearance()
            Me.ResetHeaderAppearance()

        End Sub
#End Region ' Reset

#Region "ShouldSerialize"
        ''' <summary>
        ''' True when the tag or either appearance needs persisting.
        ''' </summary>
        Public Function ShouldSerialize() As Boolean
            Return Me.ShouldSerializeTag OrElse _
                Me.ShouldSerializeAppearance OrElse _
                Me.ShouldSerializeHeaderAppearance

        End Function

#End Region ' ShouldSerialize

#Region "SubObjectChangeHandler"

        ''' <summary>
        ''' Translates a change in a held appearance into a notification carrying this object's
        ''' property id, matching by the holder's root appearance. The two checks are independent,
        ''' so if both holders share one root appearance, both ids are raised.
        ''' </summary>
        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
            If Me.HasAppearance Then

                If propChange.Source Is Me._appearance.RootAppearance Then
                    Me.NotifyPropChange(PropertyIds.Appearance, propChange)
                End If

            End If

            If Me.HasHeaderAppearance Then

                If propChange.Source Is Me._headerAppearance.RootAppearance Then
                    Me.NotifyPropChange(PropertyIds.HeaderAppearance, propChange)
                End If

            End If
        End Sub

#End Region ' SubObjectChangeHandler

#End Region ' Methods

#Region "ToString"
        ''' <summary>
        ''' Always shows the culture's full day name, since this class has no custom description,
        ''' e.g. Monday with value 1 under an English culture gives "DayOfWeekLook [1] - Monday".
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format("DayOfWeekLook [{0}] - {1}", CInt(Me._dayOfWeek).ToString("d1"), CultureInfo.CurrentCulture.DateTimeFormat.GetDayName(CType(Me._dayOfWeek, System.DayOfWeek)))
        End Function
#End Region ' ToString

#Region "DayOfWeekLookTypeConverter"
        ''' <summary>
        ''' Designer support matching DayOfWeekTypeConverter: emits a call to the public
        ''' System.DayOfWeek constructor and leaves the appearances to be persisted separately.
        ''' </summary>
        Public NotInheritable Class DayOfWeekLookTypeConverter
            Inherits ExpandableObjectConverter

#Region "CanConvertTo"

            Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean
                If destinationType Is GetType(InstanceDescriptor) Then
                    Return True
                End If
                Return MyBase.CanConvertTo(context, destinationType)

            End Function

#End Region ' Canconvertto

#Region "ConvertTo"
            Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
                If destinationType Is Nothing Then
                    ' A null destination type is rejected before any conversion is attempted.
                    Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_28"))
                End If

                If destinationType Is GetType(InstanceDescriptor) AndAlso TypeOf value Is DayOfWeekLook Then
                    Dim myObjectIDic As DayOfWeekLook = DirectCast(value, DayOfWeekLook)
                    ' Finds the public single-argument constructor; if it is absent, the base
                    ' converter handles the request.
                    Dim ctor As ConstructorInfo = GetType(DayOfWeekLook).GetConstructor(New Type() {GetType(System.DayOfWeek)})
                    If Not ctor Is Nothing Then
                        ' Passed as incomplete so the designer also serializes the appearance
                        ' properties after construction.
                        Return New InstanceDescriptor(ctor, New Object() {CType(myObjectIDic._dayOfWeek, System.DayOfWeek)}, False)
                    End If
                End If
                Return MyBase.ConvertTo(context, culture, value, destinationType)
            End Function
#End Region ' ConvertTo

        End Class
#End Region ' DayOfWeekLookTypeConverter

    End Class

#End Region ' DayOfWeekLook Class

End Namespace
