' Models calendar holidays as serializable sub-objects, keeps them in an owning collection that
' sorts itself lazily, and offers date-range views over that collection. A Holiday stores a
' time-free start date and a day count, and raises property-change notifications that
' HolidaysCollection receives through the handler it attaches on add. Changes to a holiday's dates
' bump the collection's version counter. The collection re-sorts on its next indexed, enumerated
' or copied access only when that version has moved, and each HolidaysSubsetCollection rebuilds
' itself by comparing the same version with the one it last saw. Adds and removals go through the
' owning UltraCalendarInfo, so its before and after events fire and can cancel the change, while
' deserialized holidays are buffered and added only in the deserialization callback.
Option Strict On
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Collections
Imports System.Reflection
Imports System.Globalization
Imports System.Text
Imports System.Runtime.Serialization
Imports System.Windows.Forms
Imports Infragistics.Shared.Serialization

Namespace Infragistics.Win.UltraWinSchedule
#Region "Holiday"
    ''' <summary>
    ''' Represents a holiday.
    ''' </summary>
    <Serializable()> _
    Public Class Holiday
        Inherits Infragistics.Shared.SubObjectBase
        Implements ISerializable, Infragistics.Shared.ISelectableItem, IDeserializationCallback

        ''' <summary>
        ''' Defaults compared by the ShouldSerialize methods and restored by the Reset methods; a
        ''' holiday spans one day unless it is given another count.
        ''' </summary>
        Private Const numberOfDaysDefault As Integer = 1
        Private Const nameDefault As String = "New Holiday"
        Private Const visibleDefault As Boolean = True

#Region "Private Variables"
        ''' <summary>
        ''' Kept without a time part: every writer except the Day setter passes the value through
        ''' Date or RemoveTime, and the Day setter copies Day.Date as given.
        ''' </summary>
        Private startDateValue As DateTime
        Private numberOfDaysValue As Integer
        Private nameValue As String
        Private visibleValue As Boolean
        ''' <summary>
        ''' Nothing until the friend constructor or InitCalendarInfo supplies it; Day, Selected and
        ''' IsSelected all read through it.
        ''' </summary>
        Private owningCalendarInfo As UltraCalendarInfo = Nothing
        ''' <summary>
        ''' Created lazily by the Appearance property or restored by deserialization; HasAppearance
        ''' is False while it is Nothing.
        ''' </summary>
        Private appearanceHolder As AppearanceHolder = Nothing
        ''' <summary>
        ''' Cached result of CalendarInfo.GetDay for startDateValue; the StartDate setter clears it
        ''' so the next Day read fetches the matching day again.
        ''' </summary>
        Private dayValue As Day = Nothing
        ''' <summary>
        ''' Tie-breaker for sorting holidays that share start and end dates; HolidaysCollection
        ''' assigns it from a running counter on each add.
        ''' </summary>
        Private originalIndexValue As Integer = 0
#End Region

        Public Sub New(ByVal startDate As DateTime)
            ' The start date is set here, and the length, name and visibility start at their
            ' defaults. The designer uses this constructor through an InstanceDescriptor marked
            ' incomplete, and then assigns only the serializable properties that differ from them.
            Me.startDateValue = startDate.Date
            Me.numberOfDaysValue = numberOfDaysDefault
            Me.nameValue = nameDefault
            Me.visibleValue = visibleDefault
        End Sub 'New

        ''' <summary>
        ''' Used by HolidaysCollection.Add. Reset runs first to put appearance, name and visibility
        ''' at their defaults and the start at today, and the arguments then overwrite the start and
        ''' the name. Reset leaves the day count alone, so it is assigned here.
        ''' </summary>
        Friend Sub New(ByVal owningCalendarInfo As UltraCalendarInfo, ByVal startDate As DateTime, ByVal numberOfDays As Integer, ByVal name As String)
            Reset()

            Me.owningCalendarInfo = owningCalendarInfo
            Me.startDateValue = UltraCalendarInfo.RemoveTime(startDate)
            ' The absolute value goes straight into the field, not through the NumberOfDays
            ' setter, so no change notification is raised; for example, -3 yields a three-day
            ' holiday.
            Me.numberOfDaysValue = Math.Abs(numberOfDays)
            Me.nameValue = name
        End Sub 'New

        ''' <summary>
        ''' Returns appearance, start date, name and visibility to their defaults through their own
        ''' reset methods, each of which notifies only on a real change. The day count and the tag
        ''' are left as they are. ResetDay and ResetStartDate both set the start to today.
        ''' </summary>
        Public Sub Reset()
            Me.ResetAppearance()
            Me.ResetDay()
            Me.ResetStartDate()
            Me.ResetName()
            Me.ResetVisible()
        End Sub

        ''' <summary>
        ''' True when the appearance, name or visibility differ from their defaults or the tag needs
        ''' saving. The start date and day count are not consulted here.
        ''' </summary>
        Public Function ShouldSerialize() As Boolean
            Return Me.ShouldSerializeAppearance() OrElse Me.ShouldSerializeName() _
                OrElse Me.ShouldSerializeTag() OrElse Me.ShouldSerializeVisible()
        End Function

#Region "Serialization/Deserialization support methods and properties"

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' Reset runs first so that any entry missing from the stream keeps its reset value.
            ' This matters for Name and Visible, which are written only when they differ from
            ' their defaults.
            Me.Reset()

            ' Entries are matched by name and unmatched names are skipped, so extra entries
            ' written by a derived class's GetObjectData do not disturb this loop.
            For Each item As SerializationEntry In info

                Select Case item.Name

                    Case TagSerializationName
                        DeserializeTag(item)

                        Exit Select
                    Case "StartDate"
                        ' The start goes through RemoveTime again, so a stream carrying a time of
                        ' day still yields a time-free start.
                        Me.startDateValue = UltraCalendarInfo.RemoveTime(CType(Utils.DeserializeProperty(item, GetType(DateTime), Me.startDateValue), DateTime))
                        Exit Select
                    Case "Name"
                        Me.nameValue = CType(Utils.DeserializeProperty(item, GetType(String), Me.nameValue), String)
                        Exit Select
                    Case "Visible"
                        Me.visibleValue = CType(Utils.DeserializeProperty(item, GetType(Boolean), Me.visibleValue), Boolean)
                        Exit Select
                    Case "NumberOfDays"
                        Me.numberOfDaysValue = CType(Utils.DeserializeProperty(item, GetType(Int32), Me.numberOfDaysValue), Integer)
                        Exit Select
                    Case "Appearance"
                        ' The restored holder is not yet hooked for change events or tied to the
                        ' calendar's appearance collection; OnDeserialization and InitCalendarInfo
                        ' do that later.
                        Me.appearanceHolder = CType(Utils.DeserializeProperty(item, GetType(AppearanceHolder), Me.appearanceHolder), AppearanceHolder)
                        Exit Select
                    Case "OriginalIndex"
                        ' Reads back the sort tie-breaker; HolidaysCollection.OnDeserialization
                        ' uses it to order buffered holidays before stamping fresh values.
                        Me.originalIndexValue = CType(Utils.DeserializeProperty(item, GetType(Int32), Me.OriginalIndex), Integer)
                        Exit Select
                End Select
            Next item

        End Sub ' New

        Private Sub ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData

            If Me.ShouldSerializeAppearance() Then
                Utils.SerializeProperty(info, "Appearance", Me.appearanceHolder)
            End If

            If Me.ShouldSerializeName() Then
                Utils.SerializeProperty(info, "Name", Me.nameValue)
            End If

            If Me.ShouldSerializeVisible() Then
                Utils.SerializeProperty(info, "Visible", Me.visibleValue)
            End If

            Me.SerializeTag(info)


            ' StartDate, NumberOfDays and OriginalIndex are written unconditionally. Appearance,
            ' Name and Visible are written only when they differ from their defaults.
            Utils.SerializeProperty(info, "StartDate", Me.startDateValue)
            Utils.SerializeProperty(info, "NumberOfDays", Me.numberOfDaysValue)

            Utils.SerializeProperty(info, "OriginalIndex", Me.OriginalIndex)

            ' Runs after the base entries, so a derived class can append its own; in this class
            ' the hook is empty.
            Me.GetObjectData(info, context)
        End Sub ' ISerializable.GetObjectData

        ''' <summary>
        ''' The Appearance property hooks the holder's change event only when it creates the holder
        ''' itself, so a holder restored from the stream is hooked here. Without this, edits to a
        ''' deserialized appearance would not reach OnSubObjectPropChanged.
        ''' </summary>
        Private Sub OnDeserialization(ByVal sender As Object) Implements IDeserializationCallback.OnDeserialization
            If Not Me.appearanceHolder Is Nothing Then
                AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If
        End Sub

        ''' <summary>
        ''' Called for each holiday by HolidaysCollection.InitCalendarInfo. Besides storing the
        ''' owner, it points an existing appearance holder at the owner's Appearances collection; a
        ''' Nothing argument leaves the holder's collection as it was.
        ''' </summary>
        Friend Sub InitCalendarInfo(ByVal calendarInfo As UltraCalendarInfo)
            Me.owningCalendarInfo = calendarInfo

            If Not Me.owningCalendarInfo Is Nothing AndAlso Not Me.appearanceHolder Is Nothing Then
                Me.appearanceHolder.Collection = Me.CalendarInfo.Appearances
            End If
        End Sub

#End Region

        ''' <summary>
        ''' The getter creates and hooks a holder on first use, so merely reading Appearance
        ''' allocates one. While an owner exists, the holder's collection is re-pointed at the
        ''' calendar's Appearances on every read.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public Property Appearance() As AppearanceBase
            Get
                If Me.appearanceHolder Is Nothing Then
                    Me.appearanceHolder = New AppearanceHolder()
                    AddHandler Me.appearanceHolder.SubObjectPropChanged, _
                      Me.SubObjectPropChangeHandler
                End If

                If Not Me.CalendarInfo Is Nothing Then
                    Me.appearanceHolder.Collection = Me.CalendarInfo.Appearances
                End If

                Return Me.appearanceHolder.Appearance
            End Get

            Set(ByVal value As AppearanceBase)
                ' Skips the assignment and its notification only when the holder already holds an
                ' appearance and value is that same object, so reassigning the current appearance
                ' does nothing.
                If Me.appearanceHolder Is Nothing OrElse Not Me.appearanceHolder.HasAppearance OrElse value IsNot Me.appearanceHolder.Appearance Then
                    If Me.appearanceHolder Is Nothing Then
                        Me.appearanceHolder = New AppearanceHolder()

                        AddHandler Me.appearanceHolder.SubObjectPropChanged, _
                          Me.SubObjectPropChangeHandler
                    End If

                    If Not Me.CalendarInfo Is Nothing Then
                        Me.appearanceHolder.Collection = Me.CalendarInfo.Appearances
                    End If

                    Me.appearanceHolder.Appearance = value

                    Me.NotifyPropChange(PropertyIds.Appearance)
                End If
            End Set
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasAppearance() As Boolean
            Get
                ' True only when a holder exists and it reports an appearance; reading Appearance
                ' creates a holder, but this still depends on what that holder reports.
                Return Not (Me.appearanceHolder Is Nothing OrElse Not Me.appearanceHolder.HasAppearance)
            End Get
        End Property

        Protected Function ShouldSerializeAppearance() As Boolean
            ' Needs both an actual appearance and the holder's own ShouldSerialize, so an
            ' appearance the holder reports as not worth saving is left out of GetObjectData.
            Return Me.HasAppearance AndAlso Me.appearanceHolder.ShouldSerialize()
        End Function

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub ResetAppearance()
            ' Notifies only when there was an appearance to reset, so calling this on a fresh
            ' holiday raises nothing.
            If Me.HasAppearance Then
                Me.appearanceHolder.Reset()
                Me.NotifyPropChange(PropertyIds.Appearance)
            End If
        End Sub ' ResetAppearance

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public Property Name() As String
            Get
                Return Me.nameValue
            End Get

            Set(ByVal Value As String)
                ' The shared String.Equals treats Nothing and an empty string as different, so
                ' switching between them still notifies.
                If Not String.Equals(Value, Me.nameValue) Then
                    Me.nameValue = Value
                    Me.NotifyPropChange(PropertyIds.Name)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeName() As Boolean
            ' Any value other than the default, Nothing included, counts as non-default and is
            ' written.
            Return Not String.Equals(Me.nameValue, nameDefault)
        End Function

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Public Sub ResetName()
            Me.Name = nameDefault
        End Sub

        <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
        Public Property Day() As Day
            Get
                ' Resolved lazily. Without an owning calendar info it returns Nothing and caches
                ' nothing, so a read made after the owner is set can still fetch the day.
                If Me.dayValue Is Nothing Then
                    If Me.CalendarInfo Is Nothing Then
                        Return Nothing
                    Else
                        Me.dayValue = Me.CalendarInfo.GetDay(Me.startDateValue, True)
                    End If
                End If

                Return Me.dayValue
            End Get

            Set(ByVal Value As Day)
                If Value Is Nothing Then
                    Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_21"), SR.GetString("LE_ArgumentNullException_9"))
                End If

                ' A different Day object replaces the cache, and the start is copied from
                ' Value.Date directly rather than through the StartDate setter. The change is
                ' therefore announced as Day, which HolidaysCollection treats the same as
                ' StartDate when it invalidates its sort.
                If Not Me.dayValue Is Value OrElse (Me.dayValue Is Nothing AndAlso Me.startDateValue.Date <> Value.Date) Then
                    Me.dayValue = Value
                    Me.startDateValue = Value.Date
                    Me.NotifyPropChange(PropertyIds.Day)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeDay() As Boolean
            ' Never written, because Day is derived from StartDate and GetObjectData stores the
            ' start directly.
            Return False
        End Function

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Public Sub ResetDay()
            ' Same effect as ResetStartDate; the StartDate setter clears the cached day, and the
            ' next Day read fetches the new one.
            Me.StartDate = Date.Today
        End Sub

        <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
        Public Property StartDate() As DateTime
            Get
                Return Me.startDateValue
            End Get

            Set(ByVal Value As DateTime)
                ' Strips the time, so assigning a later hour of the current start day compares
                ' equal and raises nothing.
                Dim val As DateTime = UltraCalendarInfo.RemoveTime(Value)

                If val <> Me.startDateValue Then
                    Me.startDateValue = val
                    ' Drops the cached Day because it belongs to the old date; the next Day read
                    ' asks the calendar info for the new one.
                    Me.dayValue = Nothing
                    Me.NotifyPropChange(PropertyIds.StartDate)
                End If
            End Set
        End Property

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Public Sub ResetStartDate()
            Me.StartDate = Date.Today
        End Sub

        <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Content)> _
        Public Property NumberOfDays() As Integer
            Get
                Return Me.numberOfDaysValue
            End Get

            Set(ByVal Value As Integer)
                ' The range check sits inside the change test, so assigning the current value
                ' never throws. Values below one throw ArgumentOutOfRangeException: 0 or -2 is
                ' rejected, while 3 is stored and announced.
                If Value <> Me.numberOfDaysValue Then

                    If Value < 1 Then
                        Dim sb As New StringBuilder()
                        sb.Append("The value supplied for NumberOfDays must be greater than zero.")
                        Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_9"), sb.ToString())
                    End If

                    Me.numberOfDaysValue = Value
                    Me.NotifyPropChange(PropertyIds.NumberOfDays)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeNumberOfDays() As Boolean
            ' ShouldSerialize does not call this, and GetObjectData writes the day count
            ' unconditionally.
            Return Me.numberOfDaysValue <> numberOfDaysDefault
        End Function

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Public Sub ResetNumberOfDays()
            Me.NumberOfDays = numberOfDaysDefault
        End Sub

        Friend ReadOnly Property EndDate() As DateTime
            Get
                ' Rebuilds the start from year, month and day, which drops any time part, then
                ' adds the count minus one. The result is the last day covered, inclusive: a
                ' one-day holiday ends on its start, and a three-day holiday ends two days later.
                Dim startDate As New DateTime(Me.startDateValue.Year, Me.startDateValue.Month, Me.startDateValue.Day)
                Return startDate.AddDays(Me.numberOfDaysValue - 1)
            End Get
        End Property

        <EditorBrowsableAttribute(EditorBrowsableState.Never), _
         DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property CalendarInfo() As UltraCalendarInfo
            Get
                Return Me.owningCalendarInfo
            End Get
        End Property

        <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden), _
           Browsable(False)> _
        Public ReadOnly Property IsSelected() As Boolean
            Get
                ' Needs an owning calendar info. The answer comes from the calendar's
                ' SelectedHolidays collection, not from any state on the holiday.
                Return Me.owningCalendarInfo.SelectedHolidays.Exists(Me)
            End Get
        End Property


        <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Content)> _
        Public Property Visible() As Boolean
            Get
                Return Me.visibleValue
            End Get

            Set(ByVal Value As Boolean)
                If Me.visibleValue <> Value Then
                    Me.visibleValue = Value
                    Me.NotifyPropChange(PropertyIds.Visible)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeVisible() As Boolean
            Dim defaultValue As Boolean = visibleDefault

            Return Me.visibleValue <> defaultValue
        End Function

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Public Sub ResetVisible()
            Me.Visible = visibleDefault
        End Sub

        ''' <summary>
        ''' Processes the subobject prop change. Allows derived classes to do additional processing if needed
        ''' </summary>
        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)
            ' Relays only changes whose source is this holder's root appearance, wrapped as an
            ' Appearance change; notifications from any other sub-object are dropped here.
            If Me.HasAppearance AndAlso Me.appearanceHolder.RootAppearance Is propChange.Source Then
                Me.NotifyPropChange(PropertyIds.Appearance, propChange)
            End If
        End Sub ' OnSubObjectPropChanged


        Public Sub OffsetDate(ByVal timeChange As TimeSpan)
            Try
                ' Rounds the span to whole days, because the start never carries a time.
                ' Math.Round rounds halves to even: 36 hours (1.5 days) moves the start 2 days, 12
                ' hours (0.5) does not move it, and -30 hours (-1.25) moves it back 1.
                Me.StartDate = Me.startDateValue.AddDays(Math.Round(timeChange.TotalDays))
            Catch e As ArgumentException
                ' An out-of-range result from AddDays surfaces as an ArgumentException and is
                ' rethrown as a general Exception, with the original as its inner exception.
                Throw New Exception(SR.GetString("LE_Exception_10"), e)
            End Try
        End Sub


        <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
        Public Overridable Property Selected() As Boolean
            Get
                Return Me.CalendarInfo.SelectedHolidays.Exists(Me)
            End Get
            Set(ByVal value As Boolean)
                ' Adds or removes only when membership actually changes, so setting the same value
                ' twice has no further effect and this path never adds the holiday to
                ' SelectedHolidays twice.
                If value Then
                    If Not Me.CalendarInfo.SelectedHolidays.Exists(Me) Then
                        Me.CalendarInfo.SelectedHolidays.Add(Me)
                    End If
                Else
                    If Me.CalendarInfo.SelectedHolidays.Exists(Me) Then
                        Me.CalendarInfo.SelectedHolidays.Remove(Me)
                    End If
                End If
            End Set
        End Property


        ''' <summary>
        ''' A hidden holiday cannot be selected through the selection interface, while tab stop and
        ''' dragging are allowed regardless of visibility.
        ''' </summary>
        Private ReadOnly Property ISelectableItem_IsSelectable() As Boolean Implements Infragistics.Shared.ISelectableItem.IsSelectable
            Get
                Return Me.Visible
            End Get
        End Property

        Private ReadOnly Property ISelectableItem_IsTabStop() As Boolean Implements Infragistics.Shared.ISelectableItem.IsTabStop
            Get
                Return True
            End Get
        End Property


        Private ReadOnly Property ISelectableItem_IsDraggable() As Boolean Implements Infragistics.Shared.ISelectableItem.IsDraggable
            Get
                Return True
            End Get
        End Property

        Private ReadOnly Property ISelectableItem_IsSelected() As Boolean Implements Infragistics.Shared.ISelectableItem.IsSelected
            Get
                Return Me.Selected
            End Get
        End Property


        'used for sorting the collection to allow the original insertion point to be kept 
        '   in case two items collide when sorting
        '
        Friend Property OriginalIndex() As Integer
            Get
                Return Me.originalIndexValue
            End Get
            Set(ByVal Value As Integer)
                ' Written by HolidaysCollection.AddHolidayHelper and by deserialization. Setting
                ' it does not bump the collection version, so it only affects a sort that
                ' something else triggers.
                Me.originalIndexValue = Value
            End Set
        End Property


        ''' <summary>
        ''' Empty hook called at the end of ISerializable_GetObjectData; overrides write entries for
        ''' derived state.
        ''' </summary>
        Protected Overridable Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        End Sub

        ''' <summary>
        ''' Lets the designer emit a holiday as a constructor call by converting it to an
        ''' InstanceDescriptor for the public DateTime constructor.
        ''' </summary>
        Public NotInheritable Class HolidayTypeConverter
            Inherits TypeConverter

            Public Sub New()
            End Sub

            Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
                If destinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) Then
                    Return True
                End If
                Return MyBase.CanConvertTo(context, destinationType)
            End Function 'CanConvertTo	

            Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
                If destinationType Is Nothing Then
                    Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_28"))
                End If

                Dim item As Holiday

                If destinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) AndAlso TypeOf value Is Holiday Then
                    item = CType(value, Holiday)

                    Dim valueType As Type = value.GetType()
                    ' The constructor is looked up on the runtime type, so a derived holiday
                    ' without its own DateTime constructor falls through to the base conversion.
                    Dim memInfo As ConstructorInfo = valueType.GetConstructor(New Type() {GetType(DateTime)})

                    If Not memInfo Is Nothing Then
                        ' False marks the descriptor incomplete, so the designer follows the
                        ' constructor call with assignments for the other serializable properties;
                        ' only the start date travels through the constructor.
                        Return New System.ComponentModel.Design.Serialization.InstanceDescriptor(memInfo, New Object() {item.startDateValue}, False)
                    End If
                End If
                Return MyBase.ConvertTo(context, culture, value, destinationType)
            End Function 'ConvertTo	

        End Class

        ''' <summary>
        ''' Exposes one holiday to accessibility clients as a static-text child of a parent
        ''' accessible object, at a fixed position among that parent's children.
        ''' </summary>
        Public Class HolidayAccessibleObject
            Inherits AccessibleObjectWrapper

            Private marshallingControl As Control = Nothing
            Private holiday As Holiday = Nothing
            Private parentObject As AccessibleObject = Nothing
            ''' <summary>
            ''' Position among the parent's children, used by Navigate to find siblings; it is kept
            ''' exactly as passed to the constructor.
            ''' </summary>
            Private index As Integer = -1

            ' Note that we need to support marshalling. The problem is that we will be called
            ' on the Calendar's handler and we need to marshal back to the host calendar.
            Public Sub New(ByVal holiday As Holiday, ByVal marshallingControl As Control, ByVal parent As AccessibleObject, ByVal index As Integer)
                If holiday Is Nothing Then
                    Throw New ArgumentNullException("holiday")
                End If
                If marshallingControl Is Nothing Then
                    Throw New ArgumentNullException("marshallingControl")
                End If
                If parent Is Nothing Then
                    Throw New ArgumentNullException("parent")
                End If
                Me.holiday = holiday
                Me.marshallingControl = marshallingControl
                Me.parentObject = parent
                Me.index = index
            End Sub

            Protected Overrides Function GetMarshallingControl() As Control
                ' Returns the control supplied at construction, which the wrapper base class uses
                ' for marshalling.
                Return marshallingControl
            End Function

            Public Overrides Property Name() As String
                Get
                    Dim baseName As String = MyBase.Name
                    ' A name set on the accessible object takes precedence; a Nothing or empty
                    ' name falls back to the holiday's current name.
                    If Not baseName Is Nothing AndAlso baseName.Length > 0 Then
                        Return baseName
                    Else
                        Return holiday.Name
                    End If
                End Get
                Set(ByVal Value As String)
                    MyBase.Name = Value
                End Set
            End Property

            Public Overrides Function Navigate(ByVal navdir As AccessibleNavigation) As AccessibleObject
                ' Only Next and Previous are handled, by index among the parent's children; every
                ' other direction, and each end of the list, returns Nothing. With three children,
                ' index 0 goes Next to child 1, and index 2 has no Next.
                Select Case navdir
                    Case AccessibleNavigation.Next
                        ' need to make sure not the last item
                        If Me.index < parentObject.GetChildCount() - 1 Then
                            Return parentObject.GetChild(index + 1)
                        End If
                    Case AccessibleNavigation.Previous
                        ' make sure not the first item
                        If Me.index > 0 Then
                            Return parentObject.GetChild(index - 1)
                        End If
                End Select
                Return Nothing
            End Function

            Public Overrides ReadOnly Property Parent() As AccessibleObject
                Get
                    Return parentObject
                End Get
            End Property

            Public Overrides ReadOnly Property Role() As AccessibleRole
                Get
                    Return AccessibleRole.StaticText
                End Get
            End Property

            Public Overrides ReadOnly Property State() As AccessibleStates
                Get
                    Dim states As AccessibleStates = AccessibleStates.None

                    ' Always reports Offscreen and no other state.
                    states = states Or AccessibleStates.Offscreen

                    Return states
                End Get
            End Property

            Public Overrides Property Value() As String
                Get
                    ' Value mirrors the holiday name, and assignments to Value are ignored.
                    Return holiday.Name
                End Get
                Set(ByVal Value As String)
                End Set
            End Property

        End Class
    End Class ' Holiday
#End Region 'Holiday

#Region "HolidaysCollection"
    ''' <summary>
    ''' Collection of holidays.
    ''' </summary>
    <Serializable()> _
    Public Class HolidaysCollection
        Inherits Infragistics.Shared.SubObjectsCollectionBase
        Implements ISerializable, IComparer, IDeserializationCallback

#Region "Member Variables"

        ''' <summary>
        ''' Nothing when built with the capacity constructor. Add and Remove raise their events
        ''' through it, so it must be set before they are used.
        ''' </summary>
        Private owningCalendarInfo As UltraCalendarInfo = Nothing
        ''' <summary>
        ''' Starting capacity for the list; deserialization can raise it from the saved Count.
        ''' </summary>
        Private initialCapacityValue As Integer = 50
        ''' <summary>
        ''' Bumped on every add, remove and clear and on each date change of a member. Sort and
        ''' HolidaysSubsetCollection compare against it to detect stale state.
        ''' </summary>
        Private collectionVersion As Integer = 1
        ''' <summary>
        ''' Starts unequal to collectionVersion, so the first Sort really sorts.
        ''' </summary>
        Private sortVersion As Integer = -1
        ''' <summary>
        ''' Holidays read from a stream wait here until OnDeserialization adds them.
        ''' </summary>
        Private deserializedItems As ArrayList = Nothing
        ''' <summary>
        ''' Source of OriginalIndex values. Starting at Int32.MinValue gives the whole integer range
        ''' before the counter stops at Int32.MaxValue.
        ''' </summary>
        Private internalCounter As Integer = Int32.MinValue

#End Region ' Member Variables

        ' do not allow public instantiation
        Friend Sub New(ByVal initialCapacity As Integer)
            Me.initialCapacityValue = initialCapacity

        End Sub ' New

        Friend Sub New(ByVal owningCalendarInfo As UltraCalendarInfo)
            Me.owningCalendarInfo = owningCalendarInfo
        End Sub 'New


#Region "Serialization/Deserialization support methods and properties"

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

            ' An entry whose type is Holiday or a subclass is taken as an item whatever its name;
            ' other entries are matched by name.
            For Each item As SerializationEntry In info
                If item.ObjectType Is GetType(Holiday) OrElse item.ObjectType.IsSubclassOf(GetType(Holiday)) Then
                    ' Holidays are only collected here. Handler wiring and sort bookkeeping happen
                    ' in OnDeserialization, after the object graph has been deserialized.
                    Dim holiday As Holiday = CType(Utils.DeserializeProperty(item, GetType(Holiday), Nothing), Holiday)

                    If Not holiday Is Nothing Then

                        If Me.deserializedItems Is Nothing Then
                            Me.deserializedItems = New ArrayList(Me.initialCapacityValue)
                        End If

                        Me.deserializedItems.Add(holiday)
                    End If
                Else
                    Select Case item.Name
                        Case "Count"
                            ' Count can only raise the capacity: a saved Count of 80 gives 80,
                            ' while a Count of 10 keeps 50.
                            Me.initialCapacityValue = Math.Max(Me.initialCapacityValue, CType(Utils.DeserializeProperty(item, GetType(Integer), Me.initialCapacityValue), Integer))
                            Exit Select
                        Case TagSerializationName
                            DeserializeTag(item)
                            Exit Select
                    End Select
                End If
            Next item

        End Sub ' New

        Private Sub ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData

            ' Writes Count, then each holiday with its index as the entry name. Me(i) sorts first,
            ' so holidays are written in sorted order, and the reading side identifies items by
            ' type rather than by these names.
            Utils.SerializeProperty(info, "Count", Me.Count)

            For i As Integer = 0 To Me.Count - 1
                Utils.SerializeProperty(info, i.ToString(), Me(i))
            Next i

            Me.SerializeTag(info)
        End Sub ' ISerializable.GetObjectData

#End Region ' Serialization/Deserialization support methods and properties

        Friend ReadOnly Property Version() As Integer
            Get
                Return Me.collectionVersion
            End Get
        End Property

        ' Bumps the collection version.
        Private Sub CollectionChanged()
            ' Wraps to Int32.MinValue instead of incrementing past Int32.MaxValue, which would
            ' raise OverflowException under Visual Basic's default overflow checking. Readers of
            ' Version only look for a change of value.
            If Me.collectionVersion = Int32.MaxValue Then
                Me.collectionVersion = Int32.MinValue
            Else
                Me.collectionVersion += 1
            End If
        End Sub ' CollectionChanged


        ' Initializes the CalendarInfo for the holiday
        Friend Sub InitCalendarInfo(ByVal calendarInfo As UltraCalendarInfo)
            ' Stores the owner and passes it to each holiday so their appearance holders join the
            ' owner's Appearances collection. For Each here goes through the shadowing
            ' GetEnumerator, which sorts first.
            Me.owningCalendarInfo = calendarInfo

            For Each holiday As Holiday In Me
                holiday.InitCalendarInfo(calendarInfo)
            Next holiday
        End Sub

        Default Public Shadows ReadOnly Property Item(ByVal index As Integer) As Holiday
            Get
                ' Indexes refer to sorted order, so a holiday's index can change after any add or
                ' remove, and after any change to its StartDate or NumberOfDays.
                Me.Sort()
                Return CType(MyBase.GetItem(index), Holiday)
            End Get
        End Property


        ' Returns something descriptive about a particular instance of this class
        Public Overrides Function ToString() As String
            Return "Count: " & Me.Count.ToString()
        End Function


        <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
        Protected Overrides ReadOnly Property InitialCapacity() As Integer
            Get
                Return Me.initialCapacityValue
            End Get
        End Property


        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property CalendarInfo() As UltraCalendarInfo
            Get
                Return Me.owningCalendarInfo
            End Get
        End Property


        ' Returns a holiday.
        Public Overloads Function Add(ByVal startDate As DateTime, ByVal name As String) As Holiday
            ' Creates a one-day holiday.
            Return Me.Add(startDate, 1, name)
        End Function


        ' Returns a holiday.
        Public Overloads Function Add(ByVal startDate As DateTime, ByVal numberOfDays As Integer, _
          ByVal name As String) As Holiday
            ' Needs an owning calendar info, because the events below are raised through it. The
            ' holiday is built before the cancelable event so that handlers can inspect it.
            Dim holiday As New Holiday(Me.owningCalendarInfo, startDate, numberOfDays, name)

            ' Raises the BeforeHolidayAdded event.
            Dim e As New CancelableHolidayEventArgs(holiday)
            Me.owningCalendarInfo.FireBeforeHolidayAdded(e)

            If e.Cancel Then
                ' A cancelled holiday is disposed and never enters the collection, and the caller
                ' receives Nothing.
                holiday.Dispose()
                Return Nothing
            End If

            Me.AddHolidayHelper(holiday)


            ' Raises the AfterHolidayAdded event.
            Dim hol_e As New HolidayEventArgs(holiday)
            ' The after event fires only once the holiday is in the collection and the change has
            ' been announced.
            Me.owningCalendarInfo.FireAfterHolidayAdded(hol_e)

            Return holiday
        End Function


        ' Adds a holiday to the collection
        Friend Function AddHolidayHelper(ByVal Holiday As Holiday) As Integer
            ' Hooking the holiday's change event lets OnSubObjectPropChanged see date edits and
            ' invalidate the sort. OnDeserialization also adds through this helper and so skips
            ' the before and after events.
            AddHandler Holiday.SubObjectPropChanged, Me.SubObjectPropChangeHandler

            ' InternalAdd's result is returned as is. Since no sort has run yet, it can differ
            ' from the holiday's later position through Item, which sorts.
            Dim i As Integer = Me.InternalAdd(Holiday)

            ' Stamps an increasing tie-breaker, so holidays with equal start and end stay in
            ' insertion order after sorting.
            Holiday.OriginalIndex = Me.internalCounter

            If Me.internalCounter < Int32.MaxValue Then
                Me.internalCounter += 1
            End If

            ' Bumping the version makes the next sorted access re-sort and makes every subset
            ' rebuild.
            Me.CollectionChanged()

            Me.NotifyPropChange(PropertyIds.Holiday)

            Return i
        End Function

        ' Clears all holidays from the collection.
        Public Sub Clear()
            ' Unlike Remove, this raises no before or after events, cannot be cancelled and leaves
            ' selection alone. Each holiday is unhooked and disposed before the list is emptied.
            For i As Integer = 0 To Me.Count - 1
                RemoveHandler Me(i).SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me(i).Dispose()
            Next i

            Me.InternalClear()

            Me.CollectionChanged()

            Me.NotifyPropChange(PropertyIds.Holiday)
        End Sub


        ' Removes the holiday specified by the index parameter from the collection. 
        Public Sub RemoveAt(ByVal index As Integer)
            ' The index counts sorted order, and the removal goes through Remove, so its events
            ' and cancellation apply.
            Me.Remove(Me(index))
        End Sub

        ' Removes the specified holiday from the collection. 
        Public Sub Remove(ByVal value As Holiday)
            If value Is Nothing Then
                Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_5"))
            End If

            ' Raises the BeforeHolidayRemoved event.
            Dim e As New CancelableHolidayEventArgs(value)
            ' Cancelling leaves the holiday in place, still hooked and undisposed, and nothing
            ' further happens.
            Me.owningCalendarInfo.FireBeforeHolidayRemoved(e)

            If e.Cancel Then
                Return
            End If
            ' Deselects first so SelectedHolidays does not keep a holiday about to be disposed; an
            ' already disposed holiday is not queried.
            If Not value.Disposed AndAlso value.Selected Then
                value.Selected = False
            End If
            RemoveHandler value.SubObjectPropChanged, Me.SubObjectPropChangeHandler

            ' remove the item before disposing
            Me.InternalRemove(value)
            value.Dispose()

            Me.CollectionChanged()

            Me.NotifyPropChange(PropertyIds.Holiday)

            ' Raises the AfterHolidayRemoved event.
            Dim hol_e As New EventArgs
            ' The after event carries plain EventArgs; the removed holiday, now disposed, is not
            ' passed along.
            Me.owningCalendarInfo.FireAfterHolidayRemoved(hol_e)
        End Sub


        ' Returns the holiday enumerator for the collection.
        Public Shadows Function GetEnumerator() As HolidayEnumerator
            ' Sorts first, so enumeration follows the same order as Item and IndexOf.
            Me.Sort()

            Return New HolidayEnumerator(Me)
        End Function

        Public Overrides ReadOnly Property IsReadOnly() As Boolean
            Get
                Return False
            End Get
        End Property


        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChangeInfo As Infragistics.Shared.PropChangeInfo)
            ' PropId is typed Object; ids of any other type bypass the Select below and leave the
            ' version unchanged.
            Dim propId As Object = propChangeInfo.PropId

            If TypeOf propId Is PropertyIds Then
                Dim id As PropertyIds = CType(propId, PropertyIds)

                Select Case id
                    ' A change of StartDate, Day or NumberOfDays invalidates the sort order and the
                    ' date subsets. Every change is still relayed upward as a Holiday change.
                    Case PropertyIds.StartDate, PropertyIds.Day, PropertyIds.NumberOfDays
                        Me.CollectionChanged()
                        Exit Select
                    Case Else
                        Exit Select
                End Select ' switch (id)
            End If 'TypeOf

            Me.NotifyPropChange(PropertyIds.Holiday, propChangeInfo)
        End Sub ' OnSubObjectPropChanged


        Private Function IComparerCompare(ByVal x As Object, ByVal y As Object) As Integer _
         Implements IComparer.Compare
            ' Nothing sorts before any holiday, and two Nothings are equal.
            If x Is Nothing AndAlso y Is Nothing Then
                Return 0
            End If
            If x Is Nothing Then
                Return -1
            End If
            If y Is Nothing Then
                Return 1
            End If

            ' Two non-Holiday arguments both cast to Nothing and compare equal at the identity
            ' test below, while exactly one non-Holiday argument throws.
            Dim h1 As Holiday = TryCast(x, Holiday)
            Dim h2 As Holiday = TryCast(y, Holiday)

            If h1 Is h2 Then
                Return 0
            End If
            If h1 Is Nothing OrElse h2 Is Nothing Then
                Throw New ArgumentException(SR.GetString("LE_ArgumentException_11"))
            End If

            ' order by start date
            If h1.StartDate < h2.StartDate Then
                Return -1
            End If
            If h1.StartDate > h2.StartDate Then
                Return 1
            End If

            ' With equal starts, the later end sorts first, so longer holidays come before shorter
            ' ones: of two holidays starting the same day, a three-day one precedes a one-day one.
            If h1.EndDate < h2.EndDate Then
                Return 1
            End If
            If h1.EndDate > h2.EndDate Then
                Return -1
            End If

            ' Full ties keep insertion order through the counter stamped by AddHolidayHelper.
            Return h1.OriginalIndex.CompareTo(h2.OriginalIndex)
        End Function


        Friend Sub Sort()
            ' Skips the work until something bumps collectionVersion, so repeated indexed reads
            ' cost only this comparison.
            If Me.sortVersion = Me.collectionVersion Then
                Return
            End If

            ' Sorts the base list with this collection's Compare.
            List.Sort(Me)

            Me.sortVersion = Me.collectionVersion
        End Sub ' Sort


        ' Copies the entire collection to a one-dimensional array.
        Public Overrides Sub CopyTo(ByVal array As System.Array, ByVal index As Integer)
            ' Sorts first so the copy follows Item order.
            Me.Sort()

            MyBase.CopyTo(array, index)
        End Sub 'CopyTo	


        Protected Overrides Function CreateArray() As Object()
            ' An upper bound of Count - 1 gives exactly Count slots, and an empty collection
            ' yields an empty Holiday array.
            Return New Holiday(Me.Count - 1) {}
        End Function

        Public Overrides Property All() As Object()
            Get
                Me.Sort()

                Return MyBase.All
            End Get
            Set(ByVal Value As Object())
                ' The array view is read-only; assigning it throws.
                Throw New NotSupportedException()
            End Set
        End Property


        Public Overrides Function IndexOf(ByVal obj As Object) As Integer
            ' Make sure that the collection is sorted before finding the index of an item.
            Me.Sort()

            Return Me.List.IndexOf(obj)
        End Function


        ' Copies the entire collection to a one-dimensional array.
        Public Overloads Sub CopyTo(ByVal array() As Holiday, ByVal index As Integer)
            ' The cast binds the call to the base collection's CopyTo instead of this overload,
            ' which would otherwise call itself.
            DirectCast(Me, Infragistics.Shared.DisposableObjectCollectionBase).CopyTo(array, index)
        End Sub 'CopyTo


#Region "IDeserializationCallback"

        Private Sub OnDeserialization(ByVal sender As Object) Implements IDeserializationCallback.OnDeserialization
            If Not Me.deserializedItems Is Nothing Then

                ' Orders the buffered holidays with this collection's comparer, using their
                ' restored OriginalIndex for ties. AddHolidayHelper then stamps fresh tie-breakers
                ' in that order, so the saved insertion order survives the round trip.
                Me.deserializedItems.Sort(Me)

                For Each o As Object In Me.deserializedItems
                    ' Holidays are added without the before and after events, and the collection's
                    ' owner stays Nothing until InitCalendarInfo runs.
                    Me.AddHolidayHelper(TryCast(o, Holiday))
                Next o

                ' Clearing the buffer means a second callback adds nothing.
                Me.deserializedItems = Nothing
            End If
        End Sub
#End Region 'IDeserializationCallback
    End Class ' HolidaysCollection

    ''' <summary>
    ''' Enumerator for the HolidaysCollection
    ''' </summary>
    Public Class HolidayEnumerator
        Inherits Infragistics.Shared.DisposableObjectEnumeratorBase

        ''' <summary>
        ''' Accepts either the full collection or the selected holidays; Current casts whatever the
        ''' base enumerator yields to Holiday.
        ''' </summary>
        Friend Sub New(ByVal holidays As HolidaysCollection)
            MyBase.New(holidays)
        End Sub ' New

        Friend Sub New(ByVal holidays As SelectedHolidaysCollection)
            MyBase.New(holidays)
        End Sub ' New

        Public Shadows ReadOnly Property Current() As Holiday
            Get
                Return CType(DirectCast(Me, IEnumerator).Current, Holiday)
            End Get
        End Property
    End Class
#End Region 'HolidaysCollection

#Region "HolidaySubsetCollection"

    ''' <summary>
    ''' HolidaysSubsetCollection class.
    ''' </summary>
    Public Class HolidaysSubsetCollection
        Inherits Infragistics.Shared.SubObjectsCollectionBase

        Private subsetStartDate As DateTime
        Private subsetEndDate As DateTime
        ''' <summary>
        ''' Must be set, because every refresh reads its Holidays collection.
        ''' </summary>
        Private owningCalendarInfo As UltraCalendarInfo = Nothing
        Private initialCapacityValue As Integer = 50
        ''' <summary>
        ''' Starts at 0 while HolidaysCollection's version starts at 1, so the first access always
        ''' fills the subset.
        ''' </summary>
        Private holidaysCollectionVersion As Integer = 0

        Friend Sub New(ByVal owningCalendarInfo As UltraCalendarInfo, ByVal subsetStartDate As DateTime, ByVal subsetEndDate As DateTime)
            Me.owningCalendarInfo = owningCalendarInfo
            Me.subsetStartDate = UltraCalendarInfo.ForceEarliestTimeOfDay(subsetStartDate)
            Me.subsetEndDate = UltraCalendarInfo.ForceLatestTimeOfDay(subsetEndDate)
        End Sub 'New

        Public Overrides ReadOnly Property Count() As Integer
            Get
                ' Refreshes first, so the count reflects the calendar's current holidays.
                Me.VerifyCollectionIsUpToDate()

                Return MyBase.Count
            End Get
        End Property

        Private Sub VerifyCollectionIsUpToDate()
            ' Rebuilds from scratch whenever the owner's holidays have changed in any way,
            ' including date edits that can move a holiday into or out of the range. Visibility is
            ' not considered, so hidden holidays are included.
            If Me.holidaysCollectionVersion <> Me.owningCalendarInfo.Holidays.Version Then
                Me.InternalClear()

                ' Enumerating the owner's collection sorts it first, so the subset keeps the same
                ' order.
                For Each holiday As Holiday In Me.owningCalendarInfo.Holidays
                    If UltraCalendarInfo.DoDateRangesIntersect(holiday.StartDate, holiday.EndDate, Me.subsetStartDate, Me.subsetEndDate) Then
                        Me.InternalAdd(holiday)
                    End If
                Next holiday
                ' Recorded after the rebuild; membership stays fixed until the owner's version
                ' moves again.
                Me.holidaysCollectionVersion = Me.owningCalendarInfo.Holidays.Version
            End If
        End Sub ' VerifyCollectionIsUpToDate


        ' Removes the holiday specified by the index parameter from the collection. 
        Public Sub RemoveAt(ByVal index As Integer)
            ' The indexer brings the subset up to date first, so the index counts the holidays it
            ' holds now.
            Dim item As Holiday = Me(index)

            ' The removal goes through the owner's collection, so its before event can cancel and
            ' its after event fires.
            Me.owningCalendarInfo.Holidays.Remove(item)

            ' A removal cancelled in BeforeHolidayRemoved leaves the holiday undisposed, and in
            ' the subset as in the calendar info.
            If item.Disposed Then
                ' Removing by index is valid here because the index was just read from this same
                ' list, and nothing refreshed the list in between.
                Me.InternalRemove(index)
            End If
        End Sub

        ' Removes the specified holiday from the collection and from the owning UltraCalendarInfo.
        ' 
        Public Overloads Sub Remove(ByVal value As Holiday)
            ' Refreshes before removing so the holiday, if it lies in range, is present in the
            ' local list to be taken out.
            Me.VerifyCollectionIsUpToDate()

            Me.owningCalendarInfo.Holidays.Remove(value)

            If value.Disposed Then
                Me.InternalRemove(value)
            End If
        End Sub


        Default Public Shadows ReadOnly Property Item(ByVal index As Integer) As Holiday
            Get
                Me.VerifyCollectionIsUpToDate()

                Return CType(MyBase.GetItem(index), Holiday)
            End Get
        End Property


        ' Returns something descriptive about a particular instance of this class
        Public Overrides Function ToString() As String
            Return "Count: " & Me.Count.ToString()
        End Function

        <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
        Protected Overrides ReadOnly Property InitialCapacity() As Integer
            Get
                Return Me.initialCapacityValue
            End Get
        End Property

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property CalendarInfo() As UltraCalendarInfo
            Get
                Return Me.owningCalendarInfo
            End Get
        End Property

        ' Clears all holidays from the collection.
        Public Sub Clear()
            Me.VerifyCollectionIsUpToDate()


            ' Counts down because each Me(i) refreshes the subset after the previous removal.
            ' Whether that removal succeeded or was cancelled, the indices below it still name
            ' holidays not yet visited.
            For i As Integer = Me.Count - 1 To 0 Step -1
                Me.owningCalendarInfo.Holidays.Remove(Me(i))
            Next i

            Me.InternalClear()
        End Sub


        ' Returns the holiday enumerator for the collection.
        Public Shadows Function GetEnumerator() As HolidaySubsetEnumerator
            ' Refreshes first, so the enumerator walks current membership in sorted order.
            Me.VerifyCollectionIsUpToDate()

            Return New HolidaySubsetEnumerator(Me)
        End Function

        Public Overrides ReadOnly Property IsReadOnly() As Boolean
            Get
                Return True
            End Get
        End Property


        Public Overrides Sub CopyTo(ByVal array As System.Array, ByVal index As Integer)
            Me.VerifyCollectionIsUpToDate()

            MyBase.CopyTo(array, index)
        End Sub 'CopyTo	


        Protected Overrides Function CreateArray() As Object()
            ' Sized to Count, and an empty subset yields an empty array.
            Return New Holiday(Me.Count - 1) {}
        End Function

        Public Overrides Property All() As Object()
            Get
                Me.VerifyCollectionIsUpToDate()

                Return MyBase.All
            End Get
            Set(ByVal Value As Object())
                Throw New NotSupportedException()
            End Set
        End Property


        Public Overrides Function IndexOf(ByVal obj As Object) As Integer
            ' Make sure that the collection is up to date before finding the index of an item.
            Me.VerifyCollectionIsUpToDate()

            Return List.IndexOf(obj)
        End Function


        ' Copies the entire collection to a one-dimensional array.
        Public Overloads Sub CopyTo(ByVal array() As Holiday, ByVal index As Integer)
            ' As in HolidaysCollection, the cast keeps this overload from calling itself.
            DirectCast(Me, Infragistics.Shared.DisposableObjectCollectionBase).CopyTo(array, index)
        End Sub 'CopyTo
    End Class ' HolidaysSubsetCollection


    ''' <summary>
    ''' Enumerator for the HolidaysSubsetCollection
    ''' </summary>
    Public Class HolidaySubsetEnumerator
        Inherits Infragistics.Shared.DisposableObjectEnumeratorBase
        ''' <summary>
        ''' Current casts each item from the base enumerator to Holiday; GetEnumerator has already
        ''' refreshed the subset.
        ''' </summary>
        Friend Sub New(ByVal HolidaysSubset As HolidaysSubsetCollection)
            MyBase.New(HolidaysSubset)
        End Sub ' New

        Public Shadows ReadOnly Property Current() As Holiday
            Get
                Return CType(DirectCast(Me, IEnumerator).Current, Holiday)
            End Get
        End Property
    End Class
#End Region 'HolidaySubsetCollection
End Namespace
