Imports System
Imports System.Text
Imports System.Diagnostics
Imports System.Globalization
Imports System.Reflection
Imports System.ComponentModel
Imports Infragistics.Shared.Serialization

Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.IO
Imports System.Runtime.Serialization.Formatters
Imports System.Collections.Generic

Imports Infragistics.Shared
Imports System.ComponentModel.Design.Serialization
Imports System.Windows.Forms

Namespace Infragistics.Win.UltraWinSchedule

	''' <summary>
	''' A Note represents a dated text entry of the schedule data.
	''' </summary>
	<System.Serializable(), TypeConverter(GetType(Note.NoteTypeConverter))> _
	Partial Public Class Note
		Inherits Infragistics.Shared.SubObjectBase
		Implements ISerializable
		Implements Infragistics.Shared.ISelectableItem, IEditableActivity, ICloneable, IDeserializationCallback, IDataBoundItem

		#Region "New Constructors"

		''' <summary>
		''' Initializes a new instance of <see cref="Note"/> with the specified <paramref name="date"/>.
		''' </summary>
		Public Sub New(ByVal [date] As Date)
			' Date.Date drops the time of day, so the stored date is midnight of the given day. No
			' calendar info is attached, so the Day getter returns Nothing until InitCalendarInfo
			' supplies one or a Day is assigned directly.
			Me.dateValue = [date].Date
		End Sub

		''' <summary>
		''' Stores the date through UltraCalendarInfo.RemoveTime, the same normalization that the
		''' Date setter, the bound Date getter and the deserialization constructor apply, so the
		''' date field is always kept in one form.
		''' </summary>
		Friend Sub New(ByVal owningCalendarInfo As UltraCalendarInfo, ByVal [date] As Date)
			Debug.Assert(Not (owningCalendarInfo Is Nothing))
			Me.owningCalendarInfo = owningCalendarInfo
			Me.dateValue = UltraCalendarInfo.RemoveTime([date])
		End Sub

		''' <summary>
		''' The description goes straight into the field and skips the Description setter. A Nothing
		''' argument is therefore kept as Nothing rather than turned into an empty string, and
		''' nothing is written to a data source or notified.
		''' </summary>
		Friend Sub New(ByVal owningCalendarInfo As UltraCalendarInfo, ByVal [date] As Date, ByVal description As String)
			Debug.Assert(Not (owningCalendarInfo Is Nothing))
			Me.owningCalendarInfo = owningCalendarInfo
			Me.dateValue = UltraCalendarInfo.RemoveTime([date])
			Me.descriptionValue = description
		End Sub

		''' <summary>
		''' Reset runs before owningCalendarInfo and the list object are assigned. Each Reset method
		''' goes through a setter that calls BoundPropertySet, and that call does nothing while
		''' CalendarInfo or BindingListObject is Nothing, so building the note never writes defaults
		''' back into the bound row.
		''' </summary>
		Friend Sub New(ByVal owningCalendarInfo As UltraCalendarInfo, ByVal listIndex As Integer, ByVal listObject As Object)
			System.GC.SuppressFinalize(Me)

			Me.Reset()

			Me.owningCalendarInfo = owningCalendarInfo
			Me.bindingListIndexValue = listIndex
			Me.bindingListObjectValue = listObject
		End Sub

		''' <summary>
		''' Each reset goes through its public setter. On a note that is already bound and attached,
		''' a reset therefore raises change notifications and writes the default value to the
		''' matching data-source member.
		''' </summary>
		Public Sub Reset()
			Me.ResetAppearance()
			Me.ResetDescription()
			Me.ResetTag()
			Me.ResetLocked()
			Me.ResetVisible()
			Me.ResetDay()
			Me.ResetOwnerKey()
			Me.ResetDataKey()
		End Sub

		''' <summary>
		''' The terms are joined with OrElse, so the first True stops the chain. Because
		''' ShouldSerializeDay always returns True, the whole expression is True whenever evaluation
		''' reaches it.
		''' </summary>
		Public Function ShouldSerialize() As Boolean
			Return Me.ShouldSerializeAppearance() OrElse _
				Me.ShouldSerializeLocked() OrElse _
				Me.ShouldSerializeTag() OrElse _
				Me.ShouldSerializeVisible() OrElse _
				Me.ShouldSerializeDescription() OrElse _
				Me.ShouldSerializeDay()
		End Function

		#End Region 'New Constructors

		#Region "Serialization related"

		''' <summary>
		''' These strings are the entry names in SerializationInfo. The Day value is written under
		''' "Date", and the deserialization constructor matches on the same constants, so renaming
		''' one breaks reading of streams written under the old name.
		''' </summary>
		Private Const serializeAppearance As String = "Appearance"
		Private Const _serializeTag As String = "Tag"
		Private Const serializeDescription As String = "Description"
		Private Const serializeLocked As String = "Locked"
		Private Const serializeVisible As String = "Visible"
		Private Const serializeDay As String = "Date"

		''' <summary>
		''' Every field is set explicitly and then Reset runs, so entries missing from the stream
		''' keep their defaults. Reset cannot write to a data source here because owningCalendarInfo
		''' is still Nothing. The note comes back detached, and InitCalendarInfo must be called
		''' before calendar-dependent members such as Day, Owner or Selected can resolve.
		''' </summary>
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

			Me.owningCalendarInfo = Nothing
			Me.appearanceHolderValue = Nothing
			Me.dayValue = Nothing
			Me.dateValue = dateDefault
			Me.descriptionValue = descriptionDefault
			Me.lockedValue = lockedDefault
			Me.visibleValue = visibleDefault
			Me.editModeControl = Nothing
			Me.editorContext = Nothing
			Me.bindingListIndexValue = -1
			Me.bindingListObjectValue = Nothing
			Me.isBeingRemovedValue = False
			Me.dataKeyValue = Nothing
			' Every data-binding dirty bit starts set, so the first read of each bound property
			' consults the data source once the note is bound.
			Me.bindingDirtyProps = NotePropIds.All
			Me.usedAllProperties = False
			Me.originalIndexValue = 0
			Me.isInBoundPropertyGet = False

			Me.Reset()

			Dim e As SerializationEntry
			Dim enumerator As SerializationInfoEnumerator = info.GetEnumerator()
			' Entries are matched by name in whatever order the stream holds them. Names not
			' listed here are skipped silently, so extra entries written by a derived class's
			' GetObjectData do not disturb the base fields.
			While (enumerator.MoveNext())
				e = enumerator.Current
				Select Case e.Name
					Case "OriginalIndex"
						Me.originalIndexValue = DirectCast(Utils.DeserializeProperty(e, GetType(Integer), Me.OriginalIndex), Integer)

					Case serializeAppearance
						Me.appearanceHolderValue = CType(Utils.DeserializeProperty(e, GetType(AppearanceHolder), Me.appearanceHolderValue), AppearanceHolder)

					Case _serializeTag
						Me.DeserializeTag(e)

					Case serializeDescription
						Me.descriptionValue = DirectCast(Utils.DeserializeProperty(e, GetType(String), Me.descriptionValue), String)

					Case serializeLocked
						Me.lockedValue = DirectCast(Utils.DeserializeProperty(e, GetType(Boolean), Me.lockedValue), Boolean)

					Case serializeVisible
						Me.visibleValue = DirectCast(Utils.DeserializeProperty(e, GetType(Boolean), Me.visibleValue), Boolean)

					Case serializeDay
						' reset the cached value
						Me.dayValue = Nothing

						' Deserialized dates get the same RemoveTime normalization as dates passed
						' to the constructors.
						Me.dateValue = UltraCalendarInfo.RemoveTime(DirectCast(Utils.DeserializeProperty(e, GetType(Date), Me.dateValue), Date))
					Case "OwnerKey"
						Me.ownerKeyValue = DirectCast(Utils.DeserializeProperty(e, GetType(String), Me.ownerKeyValue), String)
					Case "DataKey"
						' DataKey is read as Object, so whatever key type was serialized comes
						' back with its own type.
						Me.dataKeyValue = Utils.DeserializeProperty(e, GetType(Object), Me.dataKeyValue)
				End Select
			End While
		End Sub

		''' <summary>
		''' Optional entries are written only when their ShouldSerialize check passes. The Date
		''' entry is always written because ShouldSerializeDay returns True, OriginalIndex and
		''' DataKey are written unconditionally, and OwnerKey is written only when it is non-empty.
		''' The derived-class hook runs last, after all base entries.
		''' </summary>
		Private Sub ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
			If (Me.ShouldSerializeAppearance()) Then
				Utils.SerializeProperty(info, serializeAppearance, Me.appearanceHolderValue)
			End If
			If (Me.ShouldSerializeLocked()) Then
				Utils.SerializeProperty(info, serializeLocked, Me.lockedValue)
			End If
			If (Me.ShouldSerializeVisible()) Then
				Utils.SerializeProperty(info, serializeVisible, Me.visibleValue)
			End If
			Me.SerializeTag(info)
			If (Me.ShouldSerializeDescription()) Then
				Utils.SerializeProperty(info, serializeDescription, Me.descriptionValue)
			End If
			If (Me.ShouldSerializeDay()) Then
				Utils.SerializeProperty(info, serializeDay, Me.dateValue)
			End If
			Utils.SerializeProperty(info, "OriginalIndex", Me.OriginalIndex)

			' OwnerKey is read through its property. A pending bound owner key is therefore pulled
			' in first, and a linked Owner's current Key takes precedence over the stored key
			' text.
			Dim currentOwnerKey As String = Me.OwnerKey
			If Not currentOwnerKey Is Nothing AndAlso currentOwnerKey.Length > 0 Then
				Utils.SerializeProperty(info, "OwnerKey", currentOwnerKey)
			End If

			' The data key is always serialized so that other notes can
			' reference this note by its key.
			Utils.SerializeProperty(info, "DataKey", Me.dataKeyValue)

			' Derived classes append their entries after the base entries. Because the
			' deserialization constructor skips unknown names, their data has to be read back by
			' their own constructors.
			Me.GetObjectData(info, context)
		End Sub 'GetObjectData 

		''' <summary>
		''' Lets derived classes add their own data during serialization.
		''' </summary>
		Protected Overridable Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
		End Sub

		<EditorBrowsable(EditorBrowsableState.Advanced), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property CalendarInfo As UltraCalendarInfo
			Get
				' Returns Nothing for notes built with the public constructor or by
				' deserialization until InitCalendarInfo or InitializeFrom sets the calendar info.
				Return Me.owningCalendarInfo
			End Get
		End Property

		''' <summary>
		''' The deserialization constructor assigns the appearance holder without subscribing to it.
		''' This callback runs once the whole object graph is deserialized and attaches the handler,
		''' so later appearance changes reach OnSubObjectPropChanged.
		''' </summary>
		Private Sub IDeserializationCallback_OnDeserialization(ByVal sender As Object) Implements IDeserializationCallback.OnDeserialization
			If Not Me.appearanceHolderValue Is Nothing Then
				AddHandler Me.appearanceHolderValue.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If
		End Sub

		#End Region 'Serialization related


		#Region "Owning ScheduleControl"

		''' <summary>
		''' Sets the owning calendar info object.
		''' </summary>
		Friend Sub InitCalendarInfo(ByVal calendarInfo As UltraCalendarInfo)
			' Re-points an existing appearance holder at the calendar's Appearances collection.
			' The cached dayValue and ownerValue are left untouched.
			Me.owningCalendarInfo = calendarInfo

			If Not Me.owningCalendarInfo Is Nothing AndAlso Not Me.appearanceHolderValue Is Nothing Then
				Me.appearanceHolderValue.Collection = Me.owningCalendarInfo.Appearances
			End If
		End Sub

		#End Region 'Owning ScheduleControl

		#Region "Sub-Object Tracking Related"

		''' <summary>
		''' Two kinds of notification are handled. From the linked owner, only a Key change is acted
		''' on: the stored key is updated, and every owner notification returns without raising a
		''' note change. From the appearance, only changes whose source is the holder's root
		''' appearance are re-raised as an Appearance change, with the original info nested inside.
		''' </summary>
		Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)
			If Not Me.ownerValue Is Nothing AndAlso propChange.Source Is Me.ownerValue Then
				' Keep the ownerKey in sync with the Owner key.
				' 
				If TypeOf propChange.PropId Is Infragistics.Shared.SubObjectBase.NotifyId _
					AndAlso CType(propChange.PropId, Infragistics.Shared.SubObjectBase.NotifyId) = Infragistics.Shared.SubObjectBase.NotifyId.Key Then
					Me.ownerKeyValue = Me.ownerValue.Key
				End If
				Return
			End If

			If Me.HasAppearance AndAlso Me.appearanceHolderValue.RootAppearance Is propChange.Source Then
				Me.NotifyPropChange(PropertyIds.Appearance, propChange)
			End If
		End Sub

		#End Region


		#Region "Appearance"

		''' <summary>
		''' Reading this property creates the holder on first use and subscribes to it. Because of
		''' that side effect, HasAppearance checks the holder's HasAppearance rather than whether
		''' the holder merely exists.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property Appearance As AppearanceBase
			Get
				If Me.appearanceHolderValue Is Nothing Then
					Me.appearanceHolderValue = New AppearanceHolder
					AddHandler Me.appearanceHolderValue.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If Not Me.CalendarInfo Is Nothing Then
					' On every read the holder is pointed at the current calendar's Appearances
					' collection, so a note moved to another calendar info picks up that
					' calendar's collection.
					Me.appearanceHolderValue.Collection = Me.CalendarInfo.Appearances
				End If

				Return Me.appearanceHolderValue.Appearance
			End Get
			Set(ByVal Value As AppearanceBase)
				' The setter acts when there is no holder, the holder has no appearance, or a
				' different object is assigned. Reassigning the appearance object already held,
				' compared by reference, raises no notification.
				If Me.appearanceHolderValue Is Nothing OrElse Not Me.appearanceHolderValue.HasAppearance OrElse Value IsNot Me.appearanceHolderValue.Appearance Then
					If Me.appearanceHolderValue Is Nothing Then
						Me.appearanceHolderValue = New AppearanceHolder
						AddHandler Me.appearanceHolderValue.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					If Not Me.CalendarInfo Is Nothing Then
						Me.appearanceHolderValue.Collection = Me.CalendarInfo.Appearances
					End If

					Me.appearanceHolderValue.Appearance = Value

					Me.NotifyPropChange(PropertyIds.Appearance)
				End If
			End Set
		End Property

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
		Public ReadOnly Property HasAppearance As Boolean
			Get
				' HasAppearance never allocates a holder, so other members use it for checks that
				' must not create one as a side effect.
				Return Not Me.appearanceHolderValue Is Nothing AndAlso Me.appearanceHolderValue.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializeAppearance() As Boolean

			' An appearance is persisted only when the holder exists, reports an appearance, and
			' its own ShouldSerialize agrees.
			Return Me.HasAppearance AndAlso Me.appearanceHolderValue.ShouldSerialize()
		End Function

		<EditorBrowsable(EditorBrowsableState.Never)> _
		Public Sub ResetAppearance()
			' A note without an appearance gets no reset and no notification.
			If Me.HasAppearance Then
				Me.appearanceHolderValue.Reset()
				Me.NotifyPropChange(PropertyIds.Appearance)
			End If
		End Sub

		#End Region 'Appearance

		#Region "Locked"

		Private Const lockedDefault As Boolean = False

		''' <summary>
		''' Determines whether a Note can be edited.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property Locked As Boolean
			Get
				Return Me.lockedValue
			End Get
			Set(ByVal value As Boolean)
				' The notification is raised only when the value actually changes. ResetLocked
				' relies on this, so resetting an unlocked note is silent.
				If Me.lockedValue <> value Then
					Me.lockedValue = value
					Me.NotifyPropChange(PropertyIds.Locked)
				End If
			End Set
		End Property

		''' <summary>
		''' Resets <see cref="Note.Locked"/> property's value.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetLocked()
			Me.Locked = lockedDefault
		End Sub

		''' <summary>
		''' Returns true if a Note is in a read-only mode. Reads also the parameters of the Owner object.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property LockedResolved As Boolean
			Get
				' AndAlso binds tighter than OrElse, so this is lockedValue OrElse (an owner
				' exists AndAlso that owner is Locked). With lockedValue False and a locked owner
				' the result is True. When no owner is assigned but a calendar info is set, Owner
				' returns the UnassignedOwner, so that owner's Locked flag applies.
				Return (Me.lockedValue OrElse Not Me.Owner Is Nothing AndAlso Me.Owner.Locked)
			End Get
		End Property

		#End Region 'Locked

		#Region "Visible"

		Private Const visibleDefault As Boolean = True

		''' <summary>
		''' Determines whether a Note is visible.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property Visible As Boolean
			Get
				Return Me.visibleValue
			End Get
			Set(ByVal value As Boolean)
				If Me.visibleValue <> value Then
					Me.visibleValue = value
					Me.NotifyPropChange(PropertyIds.Visible)
				End If
			End Set
		End Property

		Protected Function ShouldSerializeVisible() As Boolean
			' Only False is persisted, because True is the default.
			Return (Me.visibleValue <> visibleDefault)
		End Function

		''' <summary>
		''' Resets <see cref="Note.Visible"/> property's value.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetVisible()
			Me.Visible = visibleDefault
		End Sub

		#End Region 'Visible

		#Region "Description"

		''' <summary>
		''' A Shared field rather than a constant, holding String.Empty. It also serves as the
		''' comparison value for ShouldSerializeDescription.
		''' </summary>
		Private Shared descriptionDefault As String = String.Empty
		''' <summary>
		''' Specifies the note description.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property Description As String
			Get
				' The bound member is read only while the Description dirty bit is set. A
				' successful read clears the bit and replaces the cached field, so later reads use
				' the field until DirtyItem marks everything dirty again. Because ignoreDBNull is
				' False, a DBNull value makes BoundPropertyGet raise a data error, unless the note
				' was filled from the all-properties member. It then returns False, so the bit
				' stays set and the next read tries again.
				Dim boundValue As Object = Nothing
				If Me.IsBoundPropertyValueDirty(NotePropIds.Description) AndAlso Me.BoundPropertyGet(NotesDataBindingPropertyId.DescriptionMember, GetType(String), boundValue, False) Then
					Me.UndirtyBoundPropertyValue(NotePropIds.Description)
					Me.descriptionValue = DirectCast(boundValue, String)
				End If
				Return Me.descriptionValue
			End Get
			Set(ByVal Value As String)
				' Assigning Nothing is treated as assigning an empty string, so the setter never
				' stores Nothing.
				If Value Is Nothing Then
					Value = String.Empty
				End If

				' The comparison is ordinal and case-sensitive. On a change, the value is written
				' to the bound member before listeners are notified, so handlers already see the
				' data source updated.
				If Not String.Equals(Value, Me.descriptionValue) Then
					Me.descriptionValue = Value
					Me.BoundPropertySet(NotePropIds.Description, Value)
					Me.NotifyPropChange(Infragistics.Win.UltraWinSchedule.PropertyIds.Description)
				End If
			End Set
		End Property

		Protected Function ShouldSerializeDescription() As Boolean
			' The value is read through the property, so a pending bound description is pulled
			' from the data source before the comparison.
			Return Not String.Equals(Me.Description, descriptionDefault)
		End Function

		''' <summary>
		''' Resets <see cref="Note.Description"/> property's value.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetDescription()
			Me.Description = descriptionDefault
		End Sub

		#End Region 'Description

		#Region "Day & Date"

		''' <summary>
		''' Cached Day object for dateValue. It is cleared whenever the date changes, and the Day
		''' getter resolves it again on demand.
		''' </summary>
		Private dayValue As Day = Nothing
		Private dateValue As Date = dateDefault
		''' <summary>
		''' A Shared initializer runs once, when the type is initialized. The default date is
		''' therefore the day the Note type was first used, not the current day, and ResetDay
		''' compares against that fixed value.
		''' </summary>
		Private Shared dateDefault As DateTime = DateTime.Today

		''' <summary>
		''' Gets or sets the Day object of the Note.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Property Day As Day
			Get
				' The Day is looked up from dateValue directly, not through the Date getter, so
				' reading Day does not pull a pending bound date. Without a calendar info the
				' getter returns Nothing and caches nothing.
				If (Me.dayValue Is Nothing) Then
					If (Me.CalendarInfo Is Nothing) Then
						Return Nothing
					End If

					Me.dayValue = Me.CalendarInfo.GetDay(Me.dateValue, True)
				End If

				Return Me.dayValue
			End Get
			Set(ByVal value As Day)
				' Nothing is rejected, so a Day cannot be cleared through this setter. Assigning a
				' Date clears the cache instead.
				If value Is Nothing Then
					Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_21"), SR.GetString("LE_ArgumentNullException_9"))
				End If

				If (Me.dayValue IsNot value) OrElse ( _
					 Me.dayValue Is Nothing AndAlso Me.dateValue <> value.Date) Then
					' The date is taken from the Day with its time dropped. Unlike the Date
					' setter, this setter neither writes to a bound date member nor raises a Date
					' notification; it raises only Day.
					Me.dayValue = value
					Me.dateValue = value.Date.Date
					Me.NotifyPropChange(PropertyIds.Day)
				End If
			End Set
		End Property

		Protected Function ShouldSerializeDay() As Boolean
			' Always True, so the date is written on every serialization and ShouldSerialize as a
			' whole always reports True.
			Return True
		End Function

		''' <summary>
		''' Resets <see cref="Note.Day"/> property's value.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetDay()
			' The comparison reads the Date property, which may pull a bound date. The Date setter
			' already clears the cached Day and raises a Date notification; this method
			' additionally raises Day.
			If Me.Date <> dateDefault Then
				Me.Date = dateDefault
				Me.dayValue = Nothing
				Me.NotifyPropChange(PropertyIds.Day)
			End If
		End Sub

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property IsSelected As Boolean
			Get
				' Requires a calendar info, because membership is looked up in its SelectedNotes
				' collection.
				Return Me.owningCalendarInfo.SelectedNotes.Exists(Me)
			End Get
		End Property

		''' <summary>
		''' Specifies the date of a Note.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Property [Date] As DateTime
			Get
				' Works like the Description getter. The bound date is converted through
				' ConvertDateTimeHelper in BoundPropertyGet, turned to local time in UTC mode, and
				' then normalized with RemoveTime before it replaces the field.
				Dim boundValue As Object = Nothing
				If Me.IsBoundPropertyValueDirty(NotePropIds.Date) AndAlso Me.BoundPropertyGet(NotesDataBindingPropertyId.DateMember, GetType(Date), boundValue, False) Then
					Me.UndirtyBoundPropertyValue(NotePropIds.Date)
					Me.dateValue = UltraCalendarInfo.RemoveTime(DirectCast(boundValue, Date))
				End If
				Return Me.dateValue
			End Get
			Set(ByVal Value As Date)
				' The value is normalized before the comparison, so only a change in the
				' normalized date clears the Day cache, writes to the data source and notifies.
				Value = UltraCalendarInfo.RemoveTime(Value)
				If Value <> Me.dateValue Then
					Me.dateValue = Value
					Me.dayValue = Nothing

					Me.BoundPropertySet(NotePropIds.Date, Value)

					Me.NotifyPropChange(PropertyIds.Date)
				End If
			End Set
		End Property

		''' <summary>
		''' Moves the note date.
		''' </summary>
		''' <param name="timeChange">Specifies the time interval which adds to the Date property value.</param>
		Public Sub OffsetDate(ByVal timeChange As TimeSpan)
			Try
				' Only whole days are moved. Math.Round uses banker's rounding, so a 36-hour span
				' (1.5 days) moves the note 2 days, a 12-hour span (0.5) moves it 0 days, and 2.5
				' days moves it 2. A result outside the DateTime range makes AddDays throw an
				' ArgumentOutOfRangeException, which is caught as an ArgumentException and
				' rethrown wrapped with a localized message.
				Me.Date = Me.dateValue.AddDays(Math.Round(timeChange.TotalDays))
			Catch ex As ArgumentException
				Throw New Exception(SR.GetString("LE_Exception_13"), ex)
			End Try
		End Sub

		#End Region ' Day & Date

		#Region "Selected"

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Overridable Property Selected As Boolean
			Get
				' Requires a calendar info. The setter checks membership before calling Add or
				' Remove, so assigning the current state again neither duplicates the note nor
				' tries to remove it twice.
				Return Me.CalendarInfo.SelectedNotes.Exists(Me)
			End Get
			Set(ByVal value As Boolean)
				If value Then
					If Not Me.CalendarInfo.SelectedNotes.Exists(Me) Then
						Me.CalendarInfo.SelectedNotes.Add(Me)
					End If
				Else
					If Me.CalendarInfo.SelectedNotes.Exists(Me) Then
						Me.CalendarInfo.SelectedNotes.Remove(Me)
					End If
				End If
			End Set
		End Property

		#End Region ' Selected

		#Region "ISelectableItem Interface Implementation"

		Private ReadOnly Property ISelectableItem_IsSelectable As Boolean Implements Infragistics.Shared.ISelectableItem.IsSelectable
			Get
				' A note is selectable only when neither it nor its owner is locked and its own
				' Visible flag is set. The owner's visibility is not considered here, unlike
				' VisibleResolved.
				Return Not Me.LockedResolved AndAlso Visible
			End Get
		End Property

		Private ReadOnly Property ISelectableItem_IsTabStop As Boolean Implements Infragistics.Shared.ISelectableItem.IsTabStop
			Get
				Return True
			End Get
		End Property

		Private ReadOnly Property ISelectableItem_IsDraggable As Boolean Implements Infragistics.Shared.ISelectableItem.IsDraggable
			Get
				Return True
			End Get
		End Property

		Private ReadOnly Property ISelectableItem_IsSelected As Boolean Implements Infragistics.Shared.ISelectableItem.IsSelected
			Get
				Return Me.Selected
			End Get
		End Property

		#End Region

		#Region "ICloneable Interface Implementation"

		Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
			Return Me.Clone()
		End Function

		''' <summary>
		''' Make a copy of this note object.
		''' </summary>
		Friend Function Clone() As Note
			' Date and Description are read through their properties, so pending bound values are
			' included. The clone gets its own holder from AppearanceHolder.Clone and subscribes
			' its own handler. Binding list index and object, cached Day and Owner, edit state and
			' OriginalIndex are not copied, so the clone starts unbound with list index -1.
			Dim newNote As New Note(Me.CalendarInfo, Me.Date, Me.Description)

			If Not Me.appearanceHolderValue Is Nothing Then
				newNote.appearanceHolderValue = Me.appearanceHolderValue.Clone()
				AddHandler newNote.appearanceHolderValue.SubObjectPropChanged, newNote.SubObjectPropChangeHandler
			End If

			newNote.lockedValue = Me.Locked
			newNote.visibleValue = Me.Visible
			newNote.tagValue = Me.Tag

			' Only the key text is copied. The clone resolves its Owner object from that key the
			' first time Owner is read.
			newNote.ownerKeyValue = Me.OwnerKey

			newNote.dataKeyValue = Me.DataKey

			Return newNote
		End Function

		#End Region ' ICloneable Interface Implementation

		#Region "Friend methods and properties"

		''' <summary>
		''' Carried through serialization and InitializeFrom; nothing else in this class changes it.
		''' </summary>
		Friend Property OriginalIndex As Integer
			Get
				Return Me.originalIndexValue
			End Get
			Set(ByVal value As Integer)
				Me.originalIndexValue = value
			End Set
		End Property

		''' <summary>
		''' Returns true if the note description contains a line feed.
		''' </summary>
		Friend ReadOnly Property IsDescriptionMultiline As Boolean
			Get
				' Only line feed characters count. "a\r\nb" is multiline because of its LF, while
				' "a\rb" is not.
				Dim val As String = Me.Description
				Dim i As Integer
				For i = 0 To val.Length - 1
					If val(i) = ControlChars.Lf Then
						Return True
					End If
				Next i
				Return False
			End Get
		End Property

		#End Region 'Friend methods and properties

		#Region "IEditableActivity Interface Implementation"

		Private ReadOnly Property IEditableActivity_ActivityType As ActivityTypeEnum Implements IEditableActivity.ActivityType
			Get
				Return ActivityTypeEnum.Note
			End Get
		End Property

		Private ReadOnly Property IEditableActivity_IsInEditMode As Boolean Implements IEditableActivity.IsInEditMode
			Get
				' Edit mode means an edit-mode control has been stored through EditModeControl;
				' clearing that property ends it.
				Return Not (Me.editModeControl Is Nothing)
			End Get
		End Property

		Private ReadOnly Property IEditableActivity_IsReadOnly As Boolean Implements IEditableActivity.IsReadOnly
			Get
				Return Me.LockedResolved
			End Get
		End Property

		Private Sub IEditableActivity_ResolveAppearance(ByVal infoProvider As IEmbeddableEditorOwner, ByRef resolvedAppearance As AppearanceData, ByRef requestedProps As AppearancePropFlags) Implements IEditableActivity.ResolveAppearance
			' With no provider the ByRef arguments are left exactly as passed in.
			If infoProvider Is Nothing Then
				Return
			End If

			' Edit mode is taken from the provider rather than from editModeControl, so the
			' provider decides which appearance applies.
			Dim inEditMode As Boolean = infoProvider.IsActivityInEditMode(Me)
			infoProvider.ResolveEditAppearance(Me, inEditMode, resolvedAppearance, requestedProps)
		End Sub

		Private Property IEditableActivity_EditModeControl As UltraScheduleControlBase Implements IEditableActivity.EditModeControl
			Get
				Return Me.editModeControl
			End Get
			Set(ByVal value As UltraScheduleControlBase)
				Me.editModeControl = value
			End Set
		End Property

		Private Property IEditableActivity_EditorContext As Object Implements IEditableActivity.EditorContext
			Get
				' Opaque storage for the control; the note itself never reads or changes this
				' value.
				Return Me.editorContext
			End Get
			Set(ByVal value As Object)
				Me.editorContext = value
			End Set
		End Property

		#End Region ' IEditableActivity Interface Implementation

		#Region "Owner"

		''' <summary>
		''' Gets or sets the owner of the Note.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
		Public Property Owner As Owner
			Get
				' A pending bound owner key is synced first. A lookup runs only when no owner is
				' cached, a key is present, and the owners collection's VersionOwnerKeys differs
				' from the version recorded at the last attempt, so an unknown key is not searched
				' again until that collection changes. When nothing resolves, the UnassignedOwner
				' is returned while a calendar info exists. The result is Nothing only when there
				' is no calendar info and no cached owner.
				Me.OwnerKeyGetHelper()

				If Me.ownerValue Is Nothing Then
					Dim calInfo As UltraCalendarInfo = Me.CalendarInfo
					If calInfo IsNot Nothing Then
						If Me.ownerKeyValue IsNot Nothing AndAlso Me.ownerKeyValue.Length > 0 AndAlso calInfo.Owners.VersionOwnerKeys <> Me.ownersCollectionVersion Then
							Me.ownersCollectionVersion = calInfo.Owners.VersionOwnerKeys

							If Me.ownerKeyValue IsNot Nothing AndAlso Me.ownerKeyValue.Length > 0 Then
								Dim index As Integer = calInfo.Owners.IndexOf(Me.ownerKeyValue)
								If index >= 0 Then
									Me.ownerValue = calInfo.Owners(index)
									' The stored key is replaced with the found owner's Key, and
									' the owner is subscribed to so that a later key rename is
									' mirrored by OnSubObjectPropChanged.
									Me.ownerKeyValue = Me.ownerValue.Key
									AddHandler Me.ownerValue.SubObjectPropChanged, Me.SubObjectPropChangeHandler
									Return Me.ownerValue
								End If
							End If
						End If

						Return calInfo.Owners.UnassignedOwner
					End If
				End If

				Return Me.ownerValue
			End Get
			Set(ByVal value As Owner)
				' The comparison uses the resolved Owner, so assigning the UnassignedOwner to a
				' note that has no owner is a no-op. An owner from another calendar info is
				' rejected. This path does not write to a bound owner-key member; only the
				' OwnerKey setter does.
				If Me.Owner IsNot value Then
					Dim calInfo As UltraCalendarInfo = Me.CalendarInfo
					If calInfo IsNot Nothing AndAlso value IsNot Nothing AndAlso calInfo IsNot value.CalendarInfo Then
						Throw New ArgumentException("Can't assign an Owner from a different CalendarInfo.")
					End If

					Me.InternalSetOwner(value)
					Me.NotifyPropChange(PropertyIds.Owner)
				End If
			End Set
		End Property

		''' <summary>
		''' Unsubscribes from the old owner before anything else. Nothing or an unassigned owner
		''' clears both the key and the cached owner, and any other owner is stored with its key and
		''' subscribed to. No notification or data-source write happens here.
		''' </summary>
		Friend Sub InternalSetOwner(ByVal newOwner As Owner)
			If newOwner IsNot Me.ownerValue Then
				If Me.ownerValue IsNot Nothing Then
					RemoveHandler Me.ownerValue.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If newOwner Is Nothing OrElse newOwner.IsUnassigned Then
					Me.ownerKeyValue = Nothing
					Me.ownerValue = Nothing
					Return
				End If

				Me.ownerKeyValue = newOwner.Key
				Me.ownerValue = newOwner
				AddHandler Me.ownerValue.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If
		End Sub

		''' <summary>
		''' Gets or sets the key of the owner of the Note.
		''' </summary>
		Public Property OwnerKey As String
			Get
				' A linked owner's Key wins over the stored key text, and the getter never returns
				' Nothing, returning an empty string instead. It does not try to resolve an owner
				' from the key.
				Me.OwnerKeyGetHelper()

				If Me.ownerValue IsNot Nothing Then
					Return Me.ownerValue.Key
				End If

				Dim key As String = If(Me.ownerKeyValue Is Nothing, String.Empty, Me.ownerKeyValue)
				Return key
			End Get
			Set(ByVal value As String)
				If Not String.Equals(Me.OwnerKey, value) Then
					' The "{unassigned_owner}" marker is stored as Nothing. The cached owner is
					' then dropped so the next Owner read resolves again, and the stored value is
					' written to the bound member, where Nothing becomes DBNull.
					If value = "{unassigned_owner}" Then
						Me.ownerKeyValue = Nothing
					Else
						Me.ownerKeyValue = value
					End If

					Me.OwnerKeySetHelper()
					Me.BoundPropertySet(NotePropIds.OwnerKey, Me.ownerKeyValue)
					Me.NotifyPropChange(PropertyIds.Owner)
				End If
			End Set
		End Property

		''' <summary>
		''' Resets <see cref="Note.OwnerKey"/> property's value.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Never)> _
		Public Sub ResetOwnerKey()
			' The getter returns an empty string, never Nothing, and String.Equals treats "" and
			' Nothing as different. The setter body therefore always runs here: it clears the key,
			' drops any cached owner, writes DBNull to a bound owner member and raises an Owner
			' notification.
			Me.OwnerKey = Nothing
		End Sub

		''' <summary>
		''' Returns true if the Note and its Owner are visible.
		''' </summary>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property VisibleResolved As Boolean
			Get
				' A hidden note is never visible. Otherwise the owner decides, which is the
				' UnassignedOwner when no owner is set but a calendar info exists. Only when Owner
				' is Nothing does the note's own flag decide alone.
				If Not Me.visibleValue Then
					Return False
				End If

				Dim noteOwner As Owner = Me.Owner
				Return noteOwner Is Nothing OrElse noteOwner.Visible
			End Get
		End Property

		''' <summary>
		''' A Nothing array means no filter and returns True, while an empty array returns False. A
		''' note whose Owner is Nothing matches a Nothing entry or an unassigned entry. A note with
		''' an owner matches the same instance or, if both are unassigned, any unassigned entry.
		''' Example: a note resolving to the UnassignedOwner checked against {Nothing} returns
		''' False, because Nothing entries are skipped for notes that have an owner.
		''' </summary>
		Friend Function IsAssociatedWithOwners(ByVal owners As Owner()) As Boolean
			If owners Is Nothing Then
				Return True
			End If

			Dim noteOwner As Owner = Me.Owner
			For i As Integer = 0 To owners.Length - 1
				If noteOwner Is Nothing Then
					If owners(i) Is Nothing OrElse owners(i).IsUnassigned Then
						Return True
					End If
				ElseIf owners(i) IsNot Nothing Then
					If owners(i) Is noteOwner Then
						Return True
					End If

					If owners(i).IsUnassigned AndAlso noteOwner.IsUnassigned Then
						Return True
					End If
				End If
			Next i

			Return False
		End Function

		''' <summary>
		''' A Nothing owner becomes a Nothing array, which means no filter, so the result is True.
		''' </summary>
		Friend Function IsAssociatedWithOwner(ByVal owner As Owner) As Boolean
			If owner Is Nothing Then
				Return Me.IsAssociatedWithOwners(Nothing)
			End If

			Dim owners(0) As Owner
			owners(0) = owner
			Return Me.IsAssociatedWithOwners(owners)
		End Function

		Private Sub OwnerKeyGetHelper()
			' With ignoreDBNull True, a DBNull value leaves BoundPropertyGet returning False with
			' boundValue set to DBNull.Value. That case is caught here too, clears the dirty bit
			' and stores the unassigned marker. A failed read of any other kind leaves the bit
			' set, so the next read retries.
			If Me.IsBoundPropertyValueDirty(NotePropIds.OwnerKey) Then
				Dim boundValue As Object = Nothing
				If Me.BoundPropertyGet(NotesDataBindingPropertyId.OwnerKeyMember, GetType(String), boundValue, True) OrElse boundValue Is DBNull.Value Then
					Me.UndirtyBoundPropertyValue(NotePropIds.OwnerKey)

					If boundValue IsNot DBNull.Value Then
						Me.ownerKeyValue = DirectCast(boundValue, String)
					Else
						Me.ownerKeyValue = "{unassigned_owner}"
					End If

					Me.OwnerKeySetHelper()
				End If
			End If
		End Sub

		Private Sub OwnerKeySetHelper()
			' Setting the recorded version to 0 makes the next Owner read search again, unless the
			' owners collection's version is itself 0.
			Me.ownersCollectionVersion = 0

			If Me.ownerValue IsNot Nothing Then
				RemoveHandler Me.ownerValue.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				Me.ownerValue = Nothing
			End If
		End Sub

		#End Region ' Owner

		#Region "Data binding"

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property BindingListIndex As Integer
			Get
				' -1 means no binding list row has been assigned.
				Return Me.bindingListIndexValue
			End Get
		End Property

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
		Public ReadOnly Property BindingListObject As Object
			Get
				Return Me.bindingListObjectValue
			End Get
		End Property

		''' <summary>
		''' Gets or sets the key that identifies the Note in the data source.
		''' </summary>
		Public Property DataKey As Object
			Get
				Dim boundValue As Object = Nothing
				' ignoreDBNull is True, so a DBNull key returns False without raising a data
				' error. The field and the dirty bit are then left unchanged, and the next read
				' tries again.
				If Me.IsBoundPropertyValueDirty(NotePropIds.DataKey) AndAlso Me.BoundPropertyGet(NotesDataBindingPropertyId.DataKeyMember, GetType(Object), boundValue, True) Then
					Me.UndirtyBoundPropertyValue(NotePropIds.DataKey)
					Me.dataKeyValue = boundValue
				End If
				Return Me.dataKeyValue
			End Get
			Set(ByVal value As Object)
				' The comparison is by reference. A newly boxed value equal to the stored one,
				' such as a new boxed 5 replacing a boxed 5, still counts as a change and is
				' written and notified.
				If value IsNot Me.dataKeyValue Then
					Me.dataKeyValue = value
					Me.BoundPropertySet(NotePropIds.DataKey, value)
					Me.NotifyPropChange(PropertyIds.DataKey)
				End If
			End Set
		End Property

		''' <summary>
		''' Resets <see cref="Note.DataKey"/> property's value.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Never)> _
		Public Sub ResetDataKey()
			Me.DataKey = Nothing
		End Sub

		Friend Sub OnThisObjectChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)
			' Property descriptor 0 holds the whole note as the byte array that Save produces;
			' DirtyItem reads the same descriptor back through FromBytes. Nothing is written while
			' the note is being removed, unbound, detached or disposed.
			If Not Me.Disposed AndAlso Me.CalendarInfo IsNot Nothing AndAlso Me.BindingListObject IsNot Nothing AndAlso Not Me.IsBeingRemoved Then
				Dim dataBinding As NotesDataBinding = Me.CalendarInfo.DataBindingsForNotes
				Dim descriptor As PropertyDescriptor = dataBinding.PropertyDescriptors(0)

				If descriptor IsNot Nothing Then
					' Read the bound values before the note is saved.
					Dim currentDate As Date = Me.Date
					Dim currentDescription As String = Me.Description
					Dim currentOwnerKey As String = Me.OwnerKey
					Dim currentDataKey As Object = Me.DataKey

					' Wiring is switched off and BeginEdit brackets the write. The Finally block
					' restores both even if Save or SetValue throws.
					dataBinding.WireDataSource(False)
					DataBindingsBase.BeginEdit(Me.BindingListObject)
					Try
						' This uses the all-properties member's own date mode, which is separate
						' from DateMembersSerializationMode used for individual date members.
						If dataBinding.AllPropertiesMemberSerializationMode = DateSerializationMode.SerializeDatesAsUniversalTime Then
							descriptor.SetValue(Me.BindingListObject, Me.Save(True))
						Else
							descriptor.SetValue(Me.BindingListObject, Me.Save(False))
						End If

						' After the full save, the fields match what was written, so every dirty
						' bit is cleared and later reads skip the data source.
						Me.UndirtyBoundPropertyValue(NotePropIds.All)
					Finally
						DataBindingsBase.EndEdit(Me.BindingListObject)
						dataBinding.WireDataSource(True)
					End Try
				End If
			End If
		End Sub

		''' <summary>
		''' Set from outside this class. While it is True, BoundPropertyGet, BoundPropertySet and
		''' OnThisObjectChanged leave the data source alone.
		''' </summary>
		Friend Property IsBeingRemoved As Boolean
			Get
				Return Me.isBeingRemovedValue
			End Get
			Set(ByVal value As Boolean)
				Me.isBeingRemovedValue = value
			End Set
		End Property

		Friend Function IsBoundPropertyValueDirty(ByVal notePropId As NotePropIds) As Boolean
			' True only when every bit in the argument is set. After
			' UndirtyBoundPropertyValue(Description), checking All returns False even if the other
			' bits remain set.
			Return (Me.bindingDirtyProps And notePropId) = notePropId
		End Function

		Friend Sub UndirtyBoundPropertyValue(ByVal notePropId As NotePropIds)
			' Clears only the bits given; the others keep their state.
			Me.bindingDirtyProps = Me.bindingDirtyProps And Not notePropId
		End Sub

		Private Property IDataBoundItem_ListObject As Object Implements IDataBoundItem.ListObject
			Get
				Return Me.bindingListObjectValue
			End Get
			Set(ByVal value As Object)
				Me.bindingListObjectValue = value
			End Set
		End Property

		Private Property IDataBoundItem_ListIndex As Integer Implements IDataBoundItem.ListIndex
			Get
				Return Me.bindingListIndexValue
			End Get
			Set(ByVal value As Integer)
				Me.bindingListIndexValue = value
			End Set
		End Property

		''' <summary>
		''' Runs when the bound row changes. If descriptor 0 holds bytes, they are deserialized and
		''' copied in while this note keeps its calendar info and binding, and usedAllProperties
		''' suppresses data errors for the individual members. All dirty bits are then set so
		''' individual members override on the next reads. Invalid rows return False before the
		''' collection-changed and note notifications.
		''' </summary>
		Private Function IDataBoundItem_DirtyItem(ByVal checkValidity As Boolean) As Boolean Implements IDataBoundItem.DirtyItem
			Me.usedAllProperties = False

			If Not Me.Disposed AndAlso Me.CalendarInfo IsNot Nothing AndAlso Me.BindingListObject IsNot Nothing Then
				Dim dataBinding As NotesDataBinding = Me.CalendarInfo.DataBindingsForNotes
				Dim descriptor As PropertyDescriptor = dataBinding.PropertyDescriptors(0)

				If descriptor IsNot Nothing Then
					Dim value As Object = descriptor.GetValue(Me.BindingListObject)
					If value IsNot DBNull.Value Then
						' A non-DBNull value in descriptor 0 must be a Byte array, otherwise
						' DirectCast throws. Unreadable bytes make FromBytes return Nothing, and
						' the copy is skipped.
						Dim source As Note = FromBytes(DirectCast(value, Byte()))
						If source IsNot Nothing Then
							Me.InitializeFrom(source, True, False)
							Me.usedAllProperties = True
						End If
					End If
				End If
			End If

			' Requires a calendar info even when the note is unbound, because the event is raised
			' on it unconditionally.
			Me.CalendarInfo.OnNoteDataInitialized(New NoteDataInitializedEventArgs(Me))

			Me.bindingDirtyProps = NotePropIds.All

			If checkValidity AndAlso Not Me.DirtyItemValidateHelper() Then
				Return False
			End If

			Me.CalendarInfo.Notes.CollectionChanged()
			Me.NotifyPropChange(PropertyIds.Note)
			Return True
		End Function

		Private Function IDataBoundItem_CloneItem() As Object Implements IDataBoundItem.CloneItem
			Return Me.Clone()
		End Function

		''' <summary>
		''' Descriptors 1 and 2 must not hold DBNull in a bound row, and unmapped descriptors are
		''' skipped. An unbound or detached note always counts as valid.
		''' </summary>
		Private Function DirtyItemValidateHelper() As Boolean
			If Not Me.Disposed AndAlso Me.CalendarInfo IsNot Nothing AndAlso Me.BindingListObject IsNot Nothing Then
				Dim dataBinding As NotesDataBinding = Me.CalendarInfo.DataBindingsForNotes
				Dim descriptor As PropertyDescriptor = dataBinding.PropertyDescriptors(1)
				Dim value As Object

				If descriptor IsNot Nothing Then
					value = descriptor.GetValue(Me.BindingListObject)
					If value Is DBNull.Value Then
						Return False
					End If
				End If

				descriptor = dataBinding.PropertyDescriptors(2)
				If descriptor IsNot Nothing Then
					value = descriptor.GetValue(Me.BindingListObject)
					If value Is DBNull.Value Then
						Return False
					End If
				End If
			End If

			Return True
		End Function

		''' <summary>
		''' afterSerializationCopy True keeps this note's calendar info and binding data, which
		''' DirtyItem needs because a freshly deserialized source has neither. Values are read
		''' through the source's properties, so a source without a calendar info gives a Nothing Day
		''' and this note re-resolves its Day later. The cached owner is dropped and the version
		''' reset, so Owner resolves again from the copied key. No notifications are raised.
		''' </summary>
		Friend Sub InitializeFrom(ByVal source As Note, ByVal afterSerializationCopy As Boolean, ByVal copyBindingInformation As Boolean)
			If Not afterSerializationCopy Then
				Me.owningCalendarInfo = source.owningCalendarInfo
			End If

			If Me.appearanceHolderValue IsNot Nothing Then
				RemoveHandler Me.appearanceHolderValue.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If

			If source.appearanceHolderValue Is Nothing Then
				' A source with no holder leaves this note with none, which clears any appearance
				' it had.
				Me.appearanceHolderValue = source.appearanceHolderValue
			Else
				Me.appearanceHolderValue = source.appearanceHolderValue.Clone()
				AddHandler Me.appearanceHolderValue.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If

			Me.dateValue = source.Date
			Me.descriptionValue = source.Description
			Me.dayValue = source.Day
			Me.lockedValue = source.lockedValue
			Me.visibleValue = source.visibleValue
			Me.editModeControl = source.editModeControl
			Me.editorContext = source.editorContext
			Me.ownerKeyValue = source.OwnerKey
			Me.ownersCollectionVersion = 0

			If Me.ownerValue IsNot Nothing Then
				RemoveHandler Me.ownerValue.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				Me.ownerValue = Nothing
			End If

			If Not afterSerializationCopy Then
				If copyBindingInformation Then
					Me.bindingListIndexValue = source.bindingListIndexValue
					Me.bindingListObjectValue = source.bindingListObjectValue
					Me.bindingDirtyProps = source.bindingDirtyProps
					Me.usedAllProperties = source.usedAllProperties
				End If
			End If

			Me.dataKeyValue = source.DataKey
			Me.originalIndexValue = source.originalIndexValue
			Me.tagValue = source.tagValue
		End Sub

		Friend Function BoundPropertyGet(ByVal currentPropertyId As NotesDataBindingPropertyId, ByVal type As Type, ByRef boundValue As Object, ByVal ignoreDBNull As Boolean) As Boolean
			' Returns True only when a non-DBNull value was read and converted. boundValue is
			' DBNull.Value only for the ignoreDBNull case and Nothing otherwise.
			boundValue = Nothing

			' Re-entrancy guard: if descriptor access or conversion reads another bound property
			' of this note, the nested call returns False instead of recursing.
			If Me.isInBoundPropertyGet Then
				Return False
			End If

			Try
				Me.isInBoundPropertyGet = True

				If Not Me.Disposed AndAlso Me.CalendarInfo IsNot Nothing AndAlso Me.BindingListObject IsNot Nothing AndAlso Not Me.IsBeingRemoved Then
					Dim dataBinding As NotesDataBinding = Me.CalendarInfo.DataBindingsForNotes
					' Descriptors are indexed by the member id's integer value. An unmapped member
					' gives a Nothing descriptor, which returns False without raising an error.
					Dim descriptor As PropertyDescriptor = dataBinding.PropertyDescriptors(CInt(currentPropertyId))
					Dim errorText As String = SR.GetString("LE_Note_NoteDataError")
					Dim memberName As String = String.Empty

					If descriptor IsNot Nothing Then
						memberName = descriptor.Name

						Dim value As Object = Nothing
						Try
							value = descriptor.GetValue(Me.BindingListObject)
						Catch
							' Any exception from reading the row is swallowed and reported only as
							' a False result.
							Return False
						End Try

						If value IsNot DBNull.Value OrElse ignoreDBNull Then
							If value IsNot DBNull.Value Then
								If type Is GetType(Date) Then
									boundValue = dataBinding.ConvertDateTimeHelper(value, type)

									' In UTC mode, date members are stored as universal time and
									' converted to local time on read. BoundPropertySet applies
									' the reverse conversion.
									If dataBinding.DateMembersSerializationMode = DateSerializationMode.SerializeDatesAsUniversalTime AndAlso boundValue IsNot Nothing AndAlso TypeOf boundValue Is Date Then
										boundValue = DirectCast(boundValue, Date).ToLocalTime()
									End If
								Else
									boundValue = dataBinding.ConvertHelper(value, type)
								End If

								Return True
							End If

							boundValue = DBNull.Value
							Return False
						End If

						Dim args As NoteDataErrorEventArgs
						' DBNull without ignoreDBNull is reported as a data error unless the note
						' was filled from the all-properties member. Once a message box is shown,
						' ShowErrorMessageBox is turned off, so later errors raise only the event.
						If Not Me.usedAllProperties Then
							args = New NoteDataErrorEventArgs(Me, currentPropertyId, dataBinding.ShowErrorMessageBox, memberName, boundValue, errorText)
							Me.CalendarInfo.OnNoteDataError(args)

							If args.ShowMessageBox Then
								dataBinding.ShowErrorMessageBox = False
								System.Windows.Forms.MessageBox.Show(errorText, SR.GetString("LE_Note_NoteDataError_MessageBox_Title"))
							End If
						End If
					End If
				End If

				Return False
			Finally
				' Cleared in Finally so an exception cannot leave the guard stuck and block all
				' later reads.
				Me.isInBoundPropertyGet = False
			End Try
		End Function

		''' <summary>
		''' Writes one member. Dates are converted to universal time in UTC mode, and Nothing is
		''' stored as DBNull. The written property's dirty bit is cleared so the next read uses the
		''' field. Wiring and BeginEdit are undone in Finally even if SetValue throws.
		''' </summary>
		Friend Sub BoundPropertySet(ByVal propertyId As NotePropIds, ByVal newValue As Object)
			If Not Me.Disposed AndAlso Me.CalendarInfo IsNot Nothing AndAlso Me.BindingListObject IsNot Nothing AndAlso Not Me.IsBeingRemoved Then
				Dim dataBinding As NotesDataBinding = Me.CalendarInfo.DataBindingsForNotes
				Dim memberId As NotesDataBindingPropertyId = GetMemberIdFromNotePropId(propertyId)
				Dim descriptor As PropertyDescriptor = dataBinding.PropertyDescriptors(CInt(memberId))

				If descriptor IsNot Nothing Then
					dataBinding.WireDataSource(False)
					DataBindingsBase.BeginEdit(Me.BindingListObject)
					Try
						If dataBinding.DateMembersSerializationMode = DateSerializationMode.SerializeDatesAsUniversalTime AndAlso newValue IsNot Nothing AndAlso TypeOf newValue Is Date Then
							newValue = DirectCast(newValue, Date).ToUniversalTime()
						End If

						If newValue Is Nothing Then
							newValue = DBNull.Value
						End If

						descriptor.SetValue(Me.BindingListObject, newValue)
						Me.UndirtyBoundPropertyValue(propertyId)
					Finally
						DataBindingsBase.EndEdit(Me.BindingListObject)
						dataBinding.WireDataSource(True)
					End Try
				End If
			End If
		End Sub

		''' <summary>
		''' Description maps to DescriptionMember, and so on. All and any value not listed map to
		''' AllPropertiesMember.
		''' </summary>
		Private Shared Function GetMemberIdFromNotePropId(ByVal propertyId As NotePropIds) As NotesDataBindingPropertyId
			Select Case propertyId
				Case NotePropIds.DataKey
					Return NotesDataBindingPropertyId.DataKeyMember
				Case NotePropIds.Date
					Return NotesDataBindingPropertyId.DateMember
				Case NotePropIds.Description
					Return NotesDataBindingPropertyId.DescriptionMember
				Case NotePropIds.OwnerKey
					Return NotesDataBindingPropertyId.OwnerKeyMember
				Case NotePropIds.All
					Return NotesDataBindingPropertyId.AllPropertiesMember
			End Select

			Return NotesDataBindingPropertyId.AllPropertiesMember
		End Function

		#End Region ' Data binding

		#Region "Save and Load"

		''' <summary>
		''' Creates a Note from a stream written by <see cref="Note.Save(Stream)"/>.
		''' </summary>
		Public Shared Function FromBinary(ByVal stream As Stream) As Note
			' Types are resolved through the schedule Serialization.Binder with simple assembly
			' names. Any deserialization failure, or a root object that is not a Note, yields
			' Nothing instead of an exception.
			Dim formatter As New BinaryFormatter()
			formatter.AssemblyFormat = FormatterAssemblyStyle.Simple
			formatter.Binder = New Infragistics.Win.UltraWinSchedule.Serialization.Binder()

			Try
				Return TryCast(formatter.Deserialize(stream), Note)
			Catch
				Return Nothing
			End Try
		End Function

		''' <summary>
		''' Creates a Note from a stream written by <see cref="Note.SaveAsXml(Stream)"/>.
		''' </summary>
		Public Shared Function FromXML(ByVal stream As Stream) As Note
			' The SOAP counterpart of FromBinary, with the same binder, assembly style and
			' Nothing-on-failure behaviour.
			Dim formatter As New SoapFormatter()
			formatter.AssemblyFormat = FormatterAssemblyStyle.Simple
			formatter.Binder = New Infragistics.Win.UltraWinSchedule.Serialization.Binder()

			Try
				Return TryCast(formatter.Deserialize(stream), Note)
			Catch
				Return Nothing
			End Try
		End Function

		''' <summary>
		''' Creates a Note from a byte array returned by <see cref="Note.Save()"/>.
		''' </summary>
		Public Shared Function FromBytes(ByVal bytes As Byte()) As Note
			' The MemoryStream is built outside the Try, so a Nothing byte array throws
			' ArgumentNullException from its constructor instead of returning Nothing.
			Dim stream As New MemoryStream(bytes)

			Try
				Return FromBinary(stream)
			Catch
				Return Nothing
			Finally
				stream.Close()
			End Try
		End Function

		Public Sub Save(ByVal stream As Stream)
			Me.Save(stream, False)
		End Sub

		Public Sub Save(ByVal stream As Stream, ByVal serializeDatesAsUniversalTime As Boolean)
			' The flag travels as the StreamingContext's additional state;
			' ISerializable_GetObjectData does not read it itself and only passes the context on
			' to the derived hook. No binder is set when writing; FromBinary supplies one when
			' reading.
			Dim formatter As New BinaryFormatter(Nothing, New StreamingContext(StreamingContextStates.Persistence, serializeDatesAsUniversalTime))
			formatter.AssemblyFormat = FormatterAssemblyStyle.Simple
			formatter.Serialize(stream, Me)
		End Sub

		Public Sub SaveAsXml(ByVal stream As Stream)
			Me.SaveAsXml(stream, False)
		End Sub

		Public Sub SaveAsXml(ByVal stream As Stream, ByVal serializeDatesAsUniversalTime As Boolean)
			Dim formatter As New SoapFormatter(Nothing, New StreamingContext(StreamingContextStates.Persistence, serializeDatesAsUniversalTime))
			formatter.AssemblyFormat = FormatterAssemblyStyle.Simple
			formatter.Serialize(stream, Me)
		End Sub

		''' <summary>
		''' This byte form is what FromBytes, DirtyItem and OnThisObjectChanged exchange through
		''' descriptor 0.
		''' </summary>
		Public Function Save() As Byte()
			Return Me.Save(False)
		End Function

		Public Function Save(ByVal serializeDatesAsUniversalTime As Boolean) As Byte()
			Dim stream As New MemoryStream()

			Try
				Me.Save(stream, serializeDatesAsUniversalTime)
				' Any serialization failure returns Nothing, and the stream is closed either way.
				Return stream.ToArray()
			Catch
				Return Nothing
			Finally
				stream.Close()
			End Try
		End Function

		#End Region ' Save and Load

		#Region "Private Variables"

		''' <summary>
		''' Holds Nothing, an owner key, or the "{unassigned_owner}" marker set by
		''' OwnerKeyGetHelper.
		''' </summary>
		Private ownerKeyValue As String
		''' <summary>
		''' Cached resolved owner. Whenever it is set, this note is subscribed to its change events,
		''' and every path that clears it unsubscribes first.
		''' </summary>
		Private ownerValue As Owner
		''' <summary>
		''' VersionOwnerKeys value seen at the last lookup attempt; 0 forces a new search.
		''' </summary>
		Private ownersCollectionVersion As Integer

		Private owningCalendarInfo As UltraCalendarInfo = Nothing
		Private appearanceHolderValue As AppearanceHolder = Nothing

		Private descriptionValue As String = descriptionDefault
		Private lockedValue As Boolean = False
		Private visibleValue As Boolean = True

		Private editModeControl As UltraScheduleControlBase = Nothing
		' The control stores the editor in the note.
		'
		Private editorContext As Object = Nothing

		' DataBindings related members
		Private bindingListIndexValue As Integer = -1
		Private bindingListObjectValue As Object = Nothing

		' Set while the note is being removed from the data source so that
		' the removal does not write back into the data source.
		Private isBeingRemovedValue As Boolean = False

		' Key used by other notes to reference this note.
		'
		Private dataKeyValue As Object = Nothing

		''' <summary>
		''' Bit set of bound properties whose data-source value has not yet been read into the
		''' fields.
		''' </summary>
		Private bindingDirtyProps As NotePropIds = NotePropIds.All

		' Set to true when all properties were initialized through DirtyItem;
		' while it is true no data error is raised for a missing property.
		'
		Private usedAllProperties As Boolean = False

		Private originalIndexValue As Integer = 0

		''' <summary>
		''' Set only for the duration of BoundPropertyGet.
		''' </summary>
		Private isInBoundPropertyGet As Boolean = False

		#End Region ' Private Variables

		#Region "Private Constants"

		Friend Shared ReadOnly EDIT_MODE_RECT_WIDTH As Integer = 200
		Friend Shared ReadOnly EDIT_MODE_RECT_HEIGHT As Integer = 100
		Friend Shared ReadOnly MAX_TOOLTIPTEXT_LENGTH As Integer = 1024

		#End Region

		''' <summary>
		''' Provides a conversion for the purposes of design-time code serialization.
		''' </summary>
		Public NotInheritable Class NoteTypeConverter
			Inherits TypeConverter

			Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
				' Designer code generation can ask for an InstanceDescriptor for any Note.
				If destinationType Is GetType(InstanceDescriptor) Then
					Return True
				End If

				Return MyBase.CanConvertTo(context, destinationType)
			End Function

			Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
				' A Nothing destination type is rejected before any conversion is attempted.
				If destinationType Is Nothing Then
					Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_28"))
				End If

				If destinationType Is GetType(InstanceDescriptor) AndAlso TypeOf (value) Is Note Then
					Dim sourceNote As Note = CType(value, Note)
					' Looks up a DateTime constructor on the value's runtime type. For a derived
					' type without one, ci is Nothing and conversion falls to the base converter.
					' isComplete False tells the designer that the constructor call alone does not
					' restore the note, so its other properties are serialized as well.
					Dim ci As ConstructorInfo = value.GetType().GetConstructor(New Type() {GetType(DateTime)})
					If Not ci Is Nothing Then
						Return New InstanceDescriptor(ci, New Object() {sourceNote.dateValue}, False)
					End If
				End If

				Return MyBase.ConvertTo(context, culture, value, destinationType)
			End Function 'ConvertTo 
		End Class

		''' <summary>
		''' Provides information about the note when in accessible mode.
		''' </summary>
		Public Class NoteAccessibleObject
			Inherits AccessibleObjectWrapper

			Private marshallingControl As System.Windows.Forms.Control = Nothing
			Private noteValue As Note = Nothing
			Private parentObject As AccessibleObject = Nothing
			Private index As Integer = -1

			''' <summary>
			''' All three references are required. index is this note's position among the parent's
			''' children, and Navigate steps from it.
			''' </summary>
			Public Sub New(ByVal note As Note, ByVal marshallingControl As System.Windows.Forms.Control, ByVal parent As AccessibleObject, ByVal index As Integer)
				If note Is Nothing Then
					Throw New ArgumentNullException("note")
				End If

				If marshallingControl Is Nothing Then
					Throw New ArgumentNullException("marshallingControl")
				End If

				If parent Is Nothing Then
					Throw New ArgumentNullException("parent")
				End If

				Me.noteValue = note
				Me.marshallingControl = marshallingControl
				Me.parentObject = parent
				Me.index = index
			End Sub

			Protected Overrides Function GetMarshallingControl() As System.Windows.Forms.Control
				Return Me.marshallingControl
			End Function

			Public Overrides Property Name As String
				Get
					' An explicitly assigned name wins; otherwise the note's Description serves as
					' the accessible name.
					Dim baseName As String = MyBase.Name
					If Not baseName Is Nothing AndAlso baseName.Length > 0 Then
						Return baseName
					End If

					Return Me.noteValue.Description
				End Get
				Set(ByVal value As String)
					MyBase.Name = value
				End Set
			End Property

			''' <summary>
			''' Only Previous and Next are handled, by stepping through the parent's children. At
			''' index 0, Previous returns Nothing, and with 3 children, Next from index 2 returns
			''' Nothing; every other direction returns Nothing too.
			''' </summary>
			Public Overrides Function Navigate(ByVal navdir As AccessibleNavigation) As AccessibleObject
				Select Case navdir
					Case AccessibleNavigation.Previous
						If Me.index > 0 Then
							Return Me.parentObject.GetChild(Me.index - 1)
						End If
					Case AccessibleNavigation.Next
						If Me.index < Me.parentObject.GetChildCount() - 1 Then
							Return Me.parentObject.GetChild(Me.index + 1)
						End If
				End Select

				Return Nothing
			End Function

			Public Overrides ReadOnly Property Parent As AccessibleObject
				Get
					Return Me.parentObject
				End Get
			End Property

			Public Overrides ReadOnly Property Role As AccessibleRole
				Get
					Return AccessibleRole.Text
				End Get
			End Property

			Public Overrides ReadOnly Property State As AccessibleStates
				Get
					' The state is always Offscreen and nothing else.
					Dim result As AccessibleStates = AccessibleStates.None

					result = result Or AccessibleStates.Offscreen

					Return result
				End Get
			End Property

			Public Overrides Property Value As String
				Get
					Return Me.noteValue.Description
				End Get
				Set(ByVal value As String)
					' Assigning goes through the Description setter, so Nothing becomes an empty
					' string and a bound note writes the value to its data source.
					Me.noteValue.Description = value
				End Set
			End Property

		End Class

	End Class
End Namespace
